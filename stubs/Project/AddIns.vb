' Stands in for Project's COM add-in manager: the registry list of add-ins (here appSettings keys
' "AddIn:<ProgId>" whose value is the assembly path relative to Project.exe), loading them, and
' calling IDTExtensibility2 in Project's order.
Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports Extensibility

Namespace StandIn.ProjectApp

    ''' <summary>One add-in as the host knows it; passed to the add-in as OnConnection's AddInInst.</summary>
    Public Class COMAddIn
        Public ReadOnly Property ProgId As String
        Public ReadOnly Property Path As String
        ''' <summary>The add-in's Connect object once created.</summary>
        Public Property [Object] As Object
        Public Property Connect As Boolean
        Public Property LoadError As String = ""

        Public Sub New(ByVal progId As String, ByVal path As String)
            Me.ProgId = progId
            Me.Path = path
        End Sub

        Public ReadOnly Property Description As String
            Get
                Return ProgId
            End Get
        End Property
    End Class

    Public Class AddInManager
        Private ReadOnly addIns As New List(Of COMAddIn)

        ''' <summary>Raised with a line to show the user (loading failures and the like).</summary>
        Public Event Message(ByVal text As String)

        Public ReadOnly Property Items As COMAddIn()
            Get
                Return addIns.ToArray()
            End Get
        End Property

        ''' <summary>The add-ins the config names, in the config's order.</summary>
        Public Shared Function Registered() As List(Of COMAddIn)
            Dim found As New List(Of COMAddIn)
            Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
            For Each key As String In HostConfig.AppSettings.AllKeys
                If key.StartsWith("AddIn:", StringComparison.OrdinalIgnoreCase) Then
                    Dim value As String = HostConfig.AppSettings(key)
                    Dim fullPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(baseDir, value.Replace("\"c, System.IO.Path.DirectorySeparatorChar)))
                    found.Add(New COMAddIn(key.Substring("AddIn:".Length), fullPath))
                End If
            Next
            Return found
        End Function

        ''' <summary>Loads each registered add-in and calls OnConnection(app, ext_cm_Startup, …), then OnStartupComplete on each connected one.</summary>
        Public Sub StartAll(ByVal application As Object)
            For Each addIn As COMAddIn In Registered()
                addIns.Add(addIn)
                Try
                    If Not File.Exists(addIn.Path) Then Throw New FileNotFoundException("There is no file " & addIn.Path & ".", addIn.Path)
                    Assembly.LoadFrom(addIn.Path)
                    addIn.Object = Create(addIn)
                    Dim extensibility As IDTExtensibility2 = TryCast(addIn.Object, IDTExtensibility2)
                    If extensibility Is Nothing Then Throw New InvalidCastException("The class made for " & addIn.ProgId & " does not implement IDTExtensibility2.")
                    Dim custom As System.Array = New Object() {}
                    extensibility.OnConnection(application, ext_ConnectMode.ext_cm_Startup, addIn, custom)
                    addIn.Connect = True
                Catch ex As Exception
                    addIn.LoadError = Unwrap(ex).Message
                    Report("The COM add-in " & addIn.ProgId & " could not be loaded: " & Unwrap(ex).Message, Unwrap(ex))
                End Try
            Next
            CallConnected("OnStartupComplete", Sub(extensibility, custom) extensibility.OnStartupComplete(custom))
        End Sub

        ''' <summary>OnBeginShutdown on each connected add-in, then OnDisconnection(ext_dm_HostShutdown) on each.</summary>
        Public Sub StopAll()
            CallConnected("OnBeginShutdown", Sub(extensibility, custom) extensibility.OnBeginShutdown(custom))
            CallConnected("OnDisconnection", Sub(extensibility, custom) extensibility.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom))
            For Each addIn As COMAddIn In addIns
                addIn.Connect = False
            Next
        End Sub

        ''' <summary>Calls one IDTExtensibility2 method on each connected add-in; a failure is reported and the others still get the call.</summary>
        Private Sub CallConnected(ByVal method As String, ByVal callIt As Action(Of IDTExtensibility2, System.Array))
            For Each addIn As COMAddIn In addIns
                If Not addIn.Connect Then Continue For
                Try
                    callIt(DirectCast(addIn.Object, IDTExtensibility2), New Object() {})
                Catch ex As Exception
                    Report(method & " of " & addIn.ProgId & " failed: " & Unwrap(ex).Message, Unwrap(ex))
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Makes the add-in's class as COM would, by ProgId (CreateObject); should that fail, by
        ''' looking for the class with that ProgId attribute in the loaded assembly.
        ''' </summary>
        Private Function Create(ByVal addIn As COMAddIn) As Object
            Try
                Return Interaction.CreateObject(addIn.ProgId)
            Catch ex As Exception
                Console.Error.WriteLine("Project stand-in: CreateObject(""" & addIn.ProgId & """) failed (" & ex.Message & "); looking for the ProgId in " & addIn.Path)
            End Try
            Dim full As String = System.IO.Path.GetFullPath(addIn.Path)
            For Each loaded As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim location As String = ""
                Try
                    location = loaded.Location
                Catch ex As Exception
                End Try
                If Not String.Equals(location, full, StringComparison.Ordinal) Then Continue For
                For Each candidate As Type In loaded.GetExportedTypes()
                    Dim progId As Runtime.InteropServices.ProgIdAttribute = candidate.GetCustomAttribute(Of Runtime.InteropServices.ProgIdAttribute)()
                    If progId IsNot Nothing AndAlso String.Equals(progId.Value, addIn.ProgId, StringComparison.OrdinalIgnoreCase) Then Return Activator.CreateInstance(candidate)
                Next
            Next
            Throw New TypeLoadException("No class has the ProgId " & addIn.ProgId & ".")
        End Function

        Private Shared Function Unwrap(ByVal ex As Exception) As Exception
            While TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing
                ex = ex.InnerException
            End While
            Return ex
        End Function

        ''' <summary>One line for the user (the Message event); the line and the exception's details on stderr.</summary>
        Private Sub Report(ByVal text As String, ByVal ex As Exception)
            Console.Error.WriteLine("Project stand-in: " & text & Environment.NewLine & ex.ToString())
            RaiseEvent Message(text.Replace(Environment.NewLine, " "))
        End Sub
    End Class

End Namespace
