' Stands in for Microsoft.Office.Core (Office's shared type library): the host's command bars, and
' the buttons and popups an add-in puts on them. Kept in memory; a host draws them itself and
' listens to Changed to redraw.
Namespace Microsoft.Office.Core

    ''' <summary>The kinds of control Controls.Add can make.</summary>
    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    ''' <summary>All the host's command bars, found by name.</summary>
    Public Class CommandBars
        Implements IEnumerable

        Private ReadOnly bars As New List(Of CommandBar)

        ''' <summary>
        ''' Not in Office: raised after any change to any bar (a control added or deleted, or a
        ''' control's caption, visibility, … set), so a host can redraw its menus.
        ''' </summary>
        Public Event Changed As EventHandler

        ''' <summary>Adds a bar (the host makes its own, e.g. "Menu Bar").</summary>
        Public Function Add(Optional ByVal Name As Object = Nothing) As CommandBar
            Dim barName As String = If(HostArgs.Given(Name), CStr(Name), "Custom " & (bars.Count + 1))
            Dim bar As New CommandBar(Me, barName)
            bars.Add(bar)
            OnChanged()
            Return bar
        End Function

        ''' <summary>A bar by its name (any case) or its 1-based position.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    For Each bar As CommandBar In bars
                        If String.Equals(bar.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return bar
                    Next
                    Throw New ArgumentException("There is no command bar named '" & CStr(Index) & "'.")
                End If
                Dim position As Integer = Convert.ToInt32(Index)
                If position < 1 OrElse position > bars.Count Then Throw New ArgumentOutOfRangeException("Index", "There is no command bar " & position & ".")
                Return bars(position - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return bars.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return bars.ToArray().GetEnumerator()
        End Function

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>One command bar, e.g. the "Menu Bar".</summary>
    Public Class CommandBar
        Private ReadOnly barsValue As CommandBars
        Private ReadOnly controlsValue As CommandBarControls
        Private nameValue As String
        Private visibleValue As Boolean = True

        Friend Sub New(ByVal bars As CommandBars, ByVal name As String)
            barsValue = bars
            nameValue = name
            controlsValue = New CommandBarControls(bars)
        End Sub

        Public Property Name As String
            Get
                Return nameValue
            End Get
            Set(ByVal value As String)
                nameValue = value
                barsValue.OnChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return visibleValue
            End Get
            Set(ByVal value As Boolean)
                visibleValue = value
                barsValue.OnChanged()
            End Set
        End Property

        Public ReadOnly Property Controls As CommandBarControls
            Get
                Return controlsValue
            End Get
        End Property
    End Class

    ''' <summary>The controls of a bar or of a popup, numbered from 1.</summary>
    Public Class CommandBarControls
        Implements IEnumerable

        Private ReadOnly barsValue As CommandBars
        Private ReadOnly items As New List(Of CommandBarControl)

        ''' <summary>Not in Office: raised after a control is added to or deleted from this collection.</summary>
        Public Event Changed As EventHandler

        Friend Sub New(ByVal bars As CommandBars)
            barsValue = bars
        End Sub

        ''' <summary>
        ''' Adds a control: a CommandBarButton for msoControlButton (also when Type is left out), a
        ''' CommandBarPopup for msoControlPopup. Before is the 1-based position to insert at; Id and
        ''' Temporary are accepted and ignored (nothing is saved here).
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing,
                            Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing,
                            Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim kind As MsoControlType = MsoControlType.msoControlButton
            If HostArgs.Given(Type) Then kind = CType(Convert.ToInt32(Type), MsoControlType)
            Dim control As CommandBarControl
            Select Case kind
                Case MsoControlType.msoControlButton
                    control = New CommandBarButton(Me, barsValue)
                Case MsoControlType.msoControlPopup
                    control = New CommandBarPopup(Me, barsValue)
                Case Else
                    Throw New NotSupportedException("The stand-in makes buttons and popups only, not control type " & CInt(kind) & ".")
            End Select
            If HostArgs.Given(Parameter) Then control.SetParameterQuietly(CStr(Parameter))
            Dim position As Integer = items.Count
            If HostArgs.Given(Before) Then
                position = Convert.ToInt32(Before) - 1
                If position < 0 OrElse position > items.Count Then Throw New ArgumentOutOfRangeException("Before", "There is no position " & (position + 1) & " to insert before.")
            End If
            items.Insert(position, control)
            RaiseEvent Changed(Me, EventArgs.Empty)
            barsValue.OnChanged()
            Return control
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        ''' <summary>A control by its 1-based position, or by its caption (any case, ampersands ignored).</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then
                    Dim wanted As String = CStr(Index).Replace("&", "")
                    For Each control As CommandBarControl In items
                        If String.Equals(control.Caption.Replace("&", ""), wanted, StringComparison.OrdinalIgnoreCase) Then Return control
                    Next
                    Throw New ArgumentException("There is no control captioned '" & CStr(Index) & "'.")
                End If
                Dim position As Integer = Convert.ToInt32(Index)
                If position < 1 OrElse position > items.Count Then Throw New ArgumentOutOfRangeException("Index", "There is no control " & position & " (there are " & items.Count & ").")
                Return items(position - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.ToArray().GetEnumerator()
        End Function

        Friend Function IndexOf(ByVal control As CommandBarControl) As Integer
            Return items.IndexOf(control)
        End Function

        Friend Sub Remove(ByVal control As CommandBarControl)
            If items.Remove(control) Then
                RaiseEvent Changed(Me, EventArgs.Empty)
                barsValue.OnChanged()
            End If
        End Sub
    End Class

    ''' <summary>What buttons and popups share.</summary>
    Public MustInherit Class CommandBarControl
        Private parentControls As CommandBarControls
        Protected ReadOnly Bars As CommandBars
        Private captionValue As String = ""
        Private tagValue As String = ""
        Private parameterValue As String = ""
        Private descriptionValue As String = ""
        Private visibleValue As Boolean = True
        Private enabledValue As Boolean = True
        Private beginGroupValue As Boolean = False

        Friend Sub New(ByVal parent As CommandBarControls, ByVal bars As CommandBars)
            parentControls = parent
            Me.Bars = bars
        End Sub

        Public MustOverride ReadOnly Property Type As MsoControlType

        Public Property Caption As String
            Get
                Return captionValue
            End Get
            Set(ByVal value As String)
                captionValue = If(value, "")
                Bars.OnChanged()
            End Set
        End Property

        Public Property Tag As String
            Get
                Return tagValue
            End Get
            Set(ByVal value As String)
                tagValue = If(value, "")
                Bars.OnChanged()
            End Set
        End Property

        Public Property Parameter As String
            Get
                Return parameterValue
            End Get
            Set(ByVal value As String)
                parameterValue = If(value, "")
                Bars.OnChanged()
            End Set
        End Property

        Friend Sub SetParameterQuietly(ByVal value As String)
            parameterValue = If(value, "")
        End Sub

        Public Property DescriptionText As String
            Get
                Return descriptionValue
            End Get
            Set(ByVal value As String)
                descriptionValue = If(value, "")
                Bars.OnChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return visibleValue
            End Get
            Set(ByVal value As Boolean)
                visibleValue = value
                Bars.OnChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return enabledValue
            End Get
            Set(ByVal value As Boolean)
                enabledValue = value
                Bars.OnChanged()
            End Set
        End Property

        Public Property BeginGroup As Boolean
            Get
                Return beginGroupValue
            End Get
            Set(ByVal value As Boolean)
                beginGroupValue = value
                Bars.OnChanged()
            End Set
        End Property

        ''' <summary>The 1-based position in its parent's Controls (0 once deleted).</summary>
        Public ReadOnly Property Index As Integer
            Get
                If parentControls Is Nothing Then Return 0
                Return parentControls.IndexOf(Me) + 1
            End Get
        End Property

        ''' <summary>Removes the control from its parent's Controls.</summary>
        Public Sub Delete(Optional ByVal Temporary As Object = Nothing)
            If parentControls Is Nothing Then Throw New InvalidOperationException("The control '" & captionValue & "' was already deleted.")
            Dim parent As CommandBarControls = parentControls
            parentControls = Nothing
            parent.Remove(Me)
        End Sub

        ''' <summary>Does what a click does.</summary>
        Public Overridable Sub Execute()
        End Sub
    End Class

    ''' <summary>A menu item or toolbar button.</summary>
    Public Class CommandBarButton
        Inherits CommandBarControl

        ''' <summary>Raised when the button is clicked (Execute).</summary>
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal parent As CommandBarControls, ByVal bars As CommandBars)
            MyBase.New(parent, bars)
        End Sub

        Public Overrides ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlButton
            End Get
        End Property

        ''' <summary>Raises Click, as a click on the button does.</summary>
        Public Overrides Sub Execute()
            Dim cancelDefault As Boolean = False
            RaiseEvent Click(Me, cancelDefault)
        End Sub
    End Class

    ''' <summary>A menu that opens a list of further controls.</summary>
    Public Class CommandBarPopup
        Inherits CommandBarControl

        Private ReadOnly controlsValue As CommandBarControls

        Friend Sub New(ByVal parent As CommandBarControls, ByVal bars As CommandBars)
            MyBase.New(parent, bars)
            controlsValue = New CommandBarControls(bars)
        End Sub

        Public Overrides ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlPopup
            End Get
        End Property

        Public ReadOnly Property Controls As CommandBarControls
            Get
                Return controlsValue
            End Get
        End Property
    End Class

End Namespace
