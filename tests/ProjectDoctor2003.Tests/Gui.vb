Imports System.Collections.Concurrent
Imports System.Linq
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs the tests' window work on one UI thread and answers the modal windows it opens: each
''' message box or dialog that shows takes the next queued answer; one with no answer queued is
''' closed with OK (a message box) or Cancel (a dialog) and counted as unexpected.
''' </summary>
Public Module Gui
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Unexpected As New List(Of String)
    Private ReadOnly answers As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private uiThread As Thread
    Private busy As Boolean
    Private ReadOnly answered As New HashSet(Of Form)

    ''' <summary>Runs the action on the UI thread and waits for it; its exception is thrown here.</summary>
    Public Sub Run(ByVal action As Action)
        If uiThread Is Nothing Then
            uiThread = New Thread(AddressOf Pump) With {.IsBackground = True}
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim
        work.Add(Sub()
                     Try
                         action()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("The UI work did not finish.")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Forgets earlier messages and answers and closes every open window.</summary>
    Public Sub Reset()
        Run(Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    f.Close()
                    f.Dispose()
                Next
            End Sub)
        Messages.Clear()
        Unexpected.Clear()
        answers.Clear()
        answered.Clear()
    End Sub

    ''' <summary>Queues answers for the modal windows to come, in order.</summary>
    Public Sub Answer(ByVal ParamArray handlers() As KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
        For Each h As KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)) In handlers
            answers.Enqueue(h)
        Next
    End Sub

    ''' <summary>An answer that presses the given button of a message box.</summary>
    Public Function Reply(ByVal result As DialogResult) As KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))
        Return New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(AddressOf IsMessageBox, Sub(f) f.DialogResult = result)
    End Function

    ''' <summary>An answer for a dialog of type T: the action fills it and presses its buttons.</summary>
    Public Function Dialog(Of T As Form)(ByVal action As Action(Of T)) As KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))
        Return New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T, Sub(f) action(CType(f, T)))
    End Function

    Public Function IsMessageBox(ByVal f As Form) As Boolean
        Return f.GetType().Name = "MessageBoxForm"
    End Function

    ''' <summary>The text of a message box form.</summary>
    Public Function MessageText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function

    Private Sub Pump()
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, AddressOf AnswerModal
        timer.Start()
        For Each action As Action In work.GetConsumingEnumerable()
            action()
        Next
    End Sub

    Private Sub AnswerModal(ByVal sender As Object, ByVal e As EventArgs)
        ' An answer runs after this tick returns, since a dialog's buttons may open message boxes
        ' of their own, which the next ticks answer. Each window is answered once.
        If busy Then Exit Sub
        Dim modal As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f))
        If modal Is Nothing Then Exit Sub
        busy = True
        answered.Add(modal)
        If IsMessageBox(modal) Then Messages.Add(MessageText(modal))
        Dim act As Action(Of Form)
        If answers.Count > 0 AndAlso answers.Peek().Key(modal) Then
            act = answers.Dequeue().Value
        Else
            Unexpected.Add(If(IsMessageBox(modal), MessageText(modal), modal.Text))
            act = Sub(f) f.DialogResult = If(IsMessageBox(f), DialogResult.OK, DialogResult.Cancel)
        End If
        modal.BeginInvoke(New Action(Sub()
                                         busy = False
                                         act(modal)
                                     End Sub))
    End Sub
End Module
