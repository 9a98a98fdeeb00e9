' Stands in for the part of Project 2003 that reads enterprise plans from, and republishes to, the
' Project Server database (SQL Server, reached here through System.Data.SqlClient with the
' process config's appSettings "ProjectServerConnection"). Work columns there are thousandths of a
' minute; the plan keeps minutes.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Reflection
Imports Microsoft.Office.Interop.MSProject

''' <summary>Optional-argument helper shared by the host types.</summary>
Friend Module HostArgs
    ''' <summary>True when an optional argument was passed (neither Nothing nor Missing.Value).</summary>
    Friend Function Given(ByVal value As Object) As Boolean
        Return value IsNot Nothing AndAlso Not TypeOf value Is Missing
    End Function
End Module

''' <summary>
''' The host's appSettings as read when first asked (Application does so when it starts). Mono's
''' web service client replaces the process's configuration system on its first call, after which
''' ConfigurationManager.AppSettings is empty, so the host keeps what it read before add-ins run.
''' </summary>
Public Module HostConfig
    Public ReadOnly AppSettings As New Specialized.NameValueCollection(ConfigurationManager.AppSettings)
End Module

Friend Module ServerDatabase

    ''' <summary>An appSettings value of the host's config, or Nothing.</summary>
    Friend Function Setting(ByVal key As String) As String
        Return HostConfig.AppSettings(key)
    End Function

    Private Function Connect() As SqlConnection
        Dim connectionString As String = Setting("ProjectServerConnection")
        If String.IsNullOrEmpty(connectionString) Then Throw New InvalidOperationException("The config has no appSettings ""ProjectServerConnection"": Project cannot reach the Project Server database.")
        Dim connection As New SqlConnection(connectionString)
        connection.Open()
        Return connection
    End Function

    Private Function Command(ByVal connection As SqlConnection, ByVal sql As String, ByVal ParamArray parameters() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, connection)
        For i As Integer = 0 To parameters.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(parameters(i)), parameters(i + 1))
        Next
        Return cmd
    End Function

    Private Function ToDate(ByVal value As Object) As Date
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return Date.MinValue
        If TypeOf value Is Date Then Return CDate(value)
        Return Date.Parse(CStr(value), CultureInfo.InvariantCulture)
    End Function

    Private Function ToNumber(ByVal value As Object) As Double
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return 0
        Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
    End Function

    Private Function ToText(ByVal value As Object) As String
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Thousandths of a minute, as the database stores work, to minutes.</summary>
    Private Function Minutes(ByVal value As Object) As Double
        Return ToNumber(value) / 1000
    End Function

    ''' <summary>Reads the plan PROJ_NAME = name with its tasks, resources, assignments and daily actuals.</summary>
    Friend Function LoadPlan(ByVal app As Application, ByVal name As String, ByVal openReadOnly As Boolean) As Project
        Using connection As SqlConnection = Connect()
            Dim plan As Project = Nothing
            Using reader As SqlDataReader = Command(connection,
                    "SELECT PROJ_ID, PROJ_NAME, PROJ_INFO_START_DATE, PROJ_INFO_FINISH_DATE FROM MSP_PROJECTS WHERE PROJ_NAME = @name",
                    "@name", name).ExecuteReader()
                If reader.Read() Then
                    plan = New Project(app, ToText(reader(1)), Convert.ToInt32(reader(0)), ToDate(reader(2)), ToDate(reader(3)), openReadOnly, False)
                End If
            End Using
            If plan Is Nothing Then Throw New System.IO.FileNotFoundException("The project ""<>\" & name & """ is not in the Project Server database.", "<>\" & name)
            Dim projectId As Integer = plan.DatabaseProjectUniqueID

            Dim tasksByUid As New Dictionary(Of Integer, Task)
            ' Only each task's unique ID, name, summary and milestone flags and dates are read,
            ' and task links are not read at all, so durations, predecessors, calendars and custom
            ' fields stay unset in this stub, whereas Project loads them with the plan.
            Using reader As SqlDataReader = Command(connection,
                    "SELECT TASK_UID, TASK_ID, TASK_NAME, TASK_IS_SUMMARY, TASK_IS_MILESTONE, TASK_START_DATE, TASK_FINISH_DATE " &
                    "FROM MSP_TASKS WHERE PROJ_ID = @proj ORDER BY TASK_ID",
                    "@proj", projectId).ExecuteReader()
                While reader.Read()
                    Dim tsk As New Task(plan, Convert.ToInt32(reader(0)), ToText(reader(2)), ToNumber(reader(3)) <> 0, ToNumber(reader(4)) <> 0, ToDate(reader(5)), ToDate(reader(6)))
                    plan.Tasks.AddLoaded(tsk)
                    tasksByUid(tsk.UniqueID) = tsk
                End While
            End Using

            Using reader As SqlDataReader = Command(connection,
                    "SELECT RES_UID, RES_ID, RES_NAME, RES_EUID FROM MSP_RESOURCES WHERE PROJ_ID = @proj ORDER BY RES_ID",
                    "@proj", projectId).ExecuteReader()
                While reader.Read()
                    plan.Resources.AddLoaded(New Resource(plan, Convert.ToInt32(reader(0)), ToText(reader(2)), CInt(ToNumber(reader(3)))))
                End While
            End Using

            Dim assignmentsByUid As New Dictionary(Of Integer, Assignment)
            ' Each assignment gets only its dates and the four actual-work totals here; its
            ' planned work, units and costs, which Project loads with an assignment, are not read.
            Using reader As SqlDataReader = Command(connection,
                    "SELECT ASSN_UID, TASK_UID, RES_UID, ASSN_START_DATE, ASSN_FINISH_DATE, ASSN_ACT_WORK, ASSN_ACT_WORK_PROTECTED, " &
                    "ASSN_ACT_OVT_WORK, ASSN_ACT_OVT_WORK_PROTECTED FROM MSP_ASSIGNMENTS WHERE PROJ_ID = @proj ORDER BY ASSN_UID",
                    "@proj", projectId).ExecuteReader()
                While reader.Read()
                    Dim tsk As Task = Nothing
                    If Not tasksByUid.TryGetValue(Convert.ToInt32(reader(1)), tsk) Then Continue While
                    Dim res As Resource = plan.Resources.ByUniqueId(Convert.ToInt32(reader(2)))
                    If res Is Nothing Then Continue While
                    Dim asg As New Assignment(tsk, res, Convert.ToInt32(reader(0)), ToDate(reader(3)), ToDate(reader(4)))
                    asg.LoadField(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork, Minutes(reader(5)))
                    asg.LoadField(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected, Minutes(reader(6)))
                    asg.LoadField(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork, Minutes(reader(7)))
                    asg.LoadField(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected, Minutes(reader(8)))
                    tsk.Assignments.AddLoaded(asg)
                    assignmentsByUid(asg.UniqueID) = asg
                End While
            End Using

            Using reader As SqlDataReader = Command(connection,
                    "SELECT AssignmentUniqueID, AssignmentTimeStart, AssignmentTimeActualWork, AssignmentTimeActualWorkProtected, " &
                    "AssignmentTimeActualOvertimeWork, AssignmentTimeActualOvertimeWorkProtected " &
                    "FROM MSP_VIEW_PROJ_ASSN_TP_BY_DAY WHERE ProjectUniqueID = @proj ORDER BY AssignmentUniqueID, AssignmentTimeStart",
                    "@proj", projectId).ExecuteReader()
                While reader.Read()
                    Dim asg As Assignment = Nothing
                    If Not assignmentsByUid.TryGetValue(Convert.ToInt32(reader(0)), asg) Then Continue While
                    Dim day As Date = ToDate(reader(1)).Date
                    asg.LoadDay(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork, day, Minutes(reader(2)))
                    asg.LoadDay(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected, day, Minutes(reader(3)))
                    asg.LoadDay(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork, day, Minutes(reader(4)))
                    asg.LoadDay(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected, day, Minutes(reader(5)))
                End While
            End Using
            Return plan
        End Using
    End Function

    ''' <summary>
    ''' Makes the user named userName (MSP_WEB_RESOURCES.RES_NAME) the manager (WRES_ID_MGR) of
    ''' every web assignment of the plan PROJ_ID = projectId. Returns how many rows changed.
    ''' </summary>
    Friend Function SetManager(ByVal projectId As Integer, ByVal userName As String) As Integer
        Using connection As SqlConnection = Connect()
            Dim managerId As Object = Command(connection,
                "SELECT WRES_ID FROM MSP_WEB_RESOURCES WHERE RES_NAME = @user", "@user", userName).ExecuteScalar()
            If managerId Is Nothing OrElse TypeOf managerId Is DBNull Then Throw New InvalidOperationException("The user '" & userName & "' is not a Project Server user, so the assignments cannot be republished.")
            Return Command(connection,
                "UPDATE MSP_WEB_ASSIGNMENTS SET WRES_ID_MGR = @mgr WHERE WPROJ_ID IN (SELECT WPROJ_ID FROM MSP_WEB_PROJECTS WHERE PROJ_ID = @proj)",
                "@mgr", Convert.ToInt32(managerId), "@proj", projectId).ExecuteNonQuery()
        End Using
    End Function

End Module
