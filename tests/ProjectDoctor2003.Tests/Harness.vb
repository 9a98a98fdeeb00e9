Imports System.IO
Imports System.Linq
Imports Microsoft.Office.Core
Imports MSProject = Microsoft.Office.Interop.MSProject
Imports StandIn
Imports StandIn.ProjectApp
Imports Xunit

' The tests share one add-in state (its module and settings), so none run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the stand-in servers once on the tests' ports, gives each test a fresh store and the
''' add-in's settings pointing at them, and starts the add-in as the Project stand-in does.
''' </summary>
Friend Module Harness
    Public Const SqlPort As Integer = 14339
    Public Const HttpPort As Integer = 8389
    Public ReadOnly Outbox As String = Path.Combine(Path.GetTempPath(), "msp-doctor-tests-outbox-" & SqlPort)
    Public Host As AddInManager
    Public Options As ServerOptions
    Private started As Boolean

    ''' <summary>A fresh store and outbox, default settings with the database set, no open windows.</summary>
    Public Sub Fresh()
        If Not started Then
            ' The host config is read before any web service call empties it (see HostConfig).
            Dim hostSettings As Integer = HostConfig.AppSettings.Count
            Options = New ServerOptions With {.SqlPort = SqlPort, .HttpPort = HttpPort, .OutboxPath = Outbox,
                                              .StorePath = Path.Combine(Path.GetTempPath(), "msp-doctor-tests-" & SqlPort & ".db")}
            StandIn.Program.Start(Options)
            started = True
        End If
        StandIn.Program.StartSql(SqlPort)
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        Options.LatestVersion = "1.0.0.5"
        Store.Reset()
        For Each mail As String In Directory.GetFiles(Outbox)
            File.Delete(mail)
        Next
        Gui.Reset()
        ' The defaults come back by dropping the tests' user.config (Mono's Reset empties strings).
        For Each userConfig As String In Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories)
            If userConfig.Contains("ProjectDoctor2003.Tests") Then File.Delete(userConfig)
        Next
        settings.Reload()
        ' ScanFilter's default comes from the Project stand-in's config, as for a user; Mono's
        ' provider looks for it beside the entry program, which the test host does not give.
        Dim projectConfig = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(New System.Configuration.ExeConfigurationFileMap With {.ExeConfigFilename = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Project.exe.config")}, System.Configuration.ConfigurationUserLevel.None)
        settings.ScanFilter = CType(projectConfig.GetSection("applicationSettings/ProjectDoctor2003.My.MySettings"), System.Configuration.ClientSettingsSection).Settings.Get("ScanFilter").Value.ValueXml.InnerText
        settings.MachineName = "127.0.0.1," & SqlPort
        settings.DatabaseName = "ProjectServer"
        settings.DbUserName = "MsprojectServerUser"
        settings.DbPassword = "Pds#2003"
        settings.ProjectURL = "http://127.0.0.1:" & HttpPort & "/ProjectServer"
        ' Mono's settings provider reads the application-scoped values from the entry program's
        ' config, which here is the test host's, so the web services' addresses are set here.
        settings("ProjectDoctor2003_PDSService_PDS") = settings.ProjectURL & "/PDS.wsdl"
        settings("ProjectDoctor2003_dk_selrolia_adeptwebservice_Service1") = "http://127.0.0.1:" & HttpPort & "/Service.asmx"
        ' Past the first load's Register dialog; the nags come when ScanCount reaches 30.
        settings.RegisterCount = 30
        ' Reported already, so no background save runs beside the tests' own.
        settings.Installed = True
        settings.Save()
        ProjectDoctor2003.GlobalData.UserName = ""
        ProjectDoctor2003.GlobalData.BConnected = False
        ProjectDoctor2003.GlobalData.tool = Nothing
        ProjectDoctor2003.GlobalData.OpenSm = Nothing
        ProjectDoctor2003.GlobalData.ProjectDoctorOn = False
    End Sub

    ''' <summary>The add-in's settings (My.Settings).</summary>
    Public ReadOnly Property Settings As Global.ProjectDoctor2003.My.MySettings
        Get
            Return Global.ProjectDoctor2003.My.MySettings.Default
        End Get
    End Property

    ''' <summary>Project with the add-in connected, as Project.exe starts it (on the UI thread).</summary>
    Public Function StartProject() As MSProject.Application
        Dim app As MSProject.Application = Nothing
        Gui.Run(Sub()
                    app = New MSProject.Application
                    Host = New AddInManager
                    Host.StartAll(app)
                End Sub)
        Return app
    End Function

    ''' <summary>Project with the add-in and the plan Alpha.Published open.</summary>
    Public Function StartWithAlpha() As MSProject.Application
        Dim app As MSProject.Application = StartProject()
        Gui.Run(Sub() app.FileOpen("<>\Alpha.Published", False))
        Return app
    End Function

    ''' <summary>The add-in's menu item under "MSP Doctor" (and a popup such as "&amp;About").</summary>
    Public Function MenuItem(ByVal app As MSProject.Application, ByVal ParamArray captions() As String) As CommandBarControl
        Dim controls As CommandBarControls = app.CommandBars("Menu Bar").Controls
        Dim found As CommandBarControl = Nothing
        For Each caption As String In New String() {"MSP Doctor"}.Concat(captions)
            found = Nothing
            For i As Integer = 1 To controls.Count
                If controls(i).Caption = caption Then found = controls(i)
            Next
            If found Is Nothing Then Return Nothing
            If TypeOf found Is CommandBarPopup Then controls = CType(found, CommandBarPopup).Controls
        Next
        Return found
    End Function

    ''' <summary>Clicks a menu item of the add-in, on the UI thread.</summary>
    Public Sub Click(ByVal app As MSProject.Application, ByVal ParamArray captions() As String)
        Dim button As CommandBarButton = CType(MenuItem(app, captions), CommandBarButton)
        Gui.Run(Sub() button.Execute())
    End Sub

    ''' <summary>The open window of type T.</summary>
    Public Function Window(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().LastOrDefault()
    End Function

    ''' <summary>Calls a private member of the add-in's code.</summary>
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Return target.GetType().GetMethod(name, flags).Invoke(target, args)
    End Function

    ''' <summary>Clicks a grid cell with the mouse, as the user does.</summary>
    Public Sub ClickCell(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal row As Integer, ByVal col As Integer)
        Gui.Run(Sub()
                    For y As Integer = 0 To grid.Height - 1
                        For x As Integer = 0 To grid.Width - 1 Step 4
                            Dim hit = grid.HitTest(x, y)
                            If hit.Row = row AndAlso hit.Col = col Then
                                CallPrivate(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
                                Exit Sub
                            End If
                        Next
                    Next
                    Throw New ArgumentException("The cell " & row & "," & col & " is not on screen.")
                End Sub)
    End Sub

    ''' <summary>A private field of the add-in's code.</summary>
    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Return target.GetType().GetField(name, flags).GetValue(target)
    End Function
End Module
