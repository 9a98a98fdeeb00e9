Imports System.Data.SqlClient
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Web
Imports System.ComponentModel
Imports System.Security.Principal

''' <summary>
''' Shares one SQL connection, an optional transaction and the signed-in user across the program,
''' and holds the data helpers that use them. RunCommand, GetDataTable, RunScalar and getDataReader
''' each call OpenConnection before running a command unless a transaction is active; all but
''' getDataReader call CloseConnection afterwards. Many functions only build SQL text over the msp_
''' tables for callers to run. ExecutePds signs on over HTTP with LogonToProjectServer, keeps the
''' returned cookie in sCookie, and sends the XML request with it. A background worker polls the
''' installation service every ten seconds, and errors go to Error_Handler, which writes to the
''' event log.
''' </summary>
Module GlobalData
#Region "Variables"
    Friend ProjectDoctorOn As Boolean = False
    Friend strProgram As String = "MSProjectDoctor"
    Friend objmsp As Msp
    ''' <summary>
    ''' When True, the data helpers reuse Transaction and leave the connection open. OpenConnection
    ''' begins a new transaction on each open while this is set, and CloseConnection disposes it and
    ''' clears the flag.
    ''' </summary>
    Friend bTransactionEnabled As Boolean = False
    Friend Transaction As SqlClient.SqlTransaction
    Friend strADODB As String = ""
    ''' <summary>
    ''' This single connection is shared by every helper. OpenConnection closes and reopens it with
    ''' a freshly built connection string each time it is called.
    ''' </summary>
    Friend cnDB As New SqlConnection
    Friend BConnected As Boolean = False
    Friend tool As Tools = Nothing
    Friend OpenSm As OpenSmart = Nothing
    Friend versionNumber As String = "1.0.0.5"

    ''' <summary>
    ''' LogonToProjectServer fills this, and ExecutePds passes it along. It is reset to empty after
    ''' a failed logon.
    ''' </summary>
    Dim sCookie As String
    ''' <summary>
    ''' SetUserName fills this. It ends up as the resource name, the configured project user name or
    ''' the text "Not in Project Server".
    ''' </summary>
    Friend UserName As String = ""
    ''' <summary>
    ''' This is set only when the resource lookup in SetUserResName finds a row; otherwise it keeps
    ''' its earlier value.
    ''' </summary>
    Friend UserResEUID As Integer = 0
#End Region
#Region "PDS"

    Private WithEvents backgroundWorker1 As BackgroundWorker
    ''' <summary>
    ''' Takes the text of the root's last child when that child is named Cookie, and the first
    ''' child's text otherwise. Any exception, such as a root without children, yields an empty
    ''' string, which LogonToProjectServer then rejects because it is shorter than ten characters.
    ''' </summary>
    Private Function GetLogonStatus(ByVal XMLDoc As XmlDocument) As String
        Dim RetVal As String = ""

        Try
            Dim RootNode As XmlNode = XMLDoc.DocumentElement
            If RootNode.LastChild.Name.Equals("Cookie") Then
                RetVal = RootNode.LastChild.InnerText
            Else
                RetVal = RootNode.FirstChild.InnerText
            End If
        Catch ex As Exception
            ' No status code returned - Windows NT Logon Security Issue. Return a blank logon status
        End Try
        Return RetVal
    End Function


#End Region
#Region "Timesheet"

    ''' <summary>
    ''' Calls installed() every ten seconds until it returns True or cancellation is requested. On
    ''' success it cancels its own worker, so DoWork reports the run as cancelled. The returned
    ''' value stays 0.
    ''' </summary>
    Private Function ReportInstalled(ByVal bw As BackgroundWorker) As Integer
        Dim i As Integer = 0
        Dim installedflag As Boolean = True
        Try

            While Not backgroundWorker1.CancellationPending
                installedflag = installed()
                If installedflag Then
                    ' CancelAsync sets CancellationPending, which DoWork checks after this
                    ' function returns so it can set e.Cancel.
                    backgroundWorker1.CancelAsync()
                    Exit While
                End If
                System.Threading.Thread.Sleep(10000)

            End While
        Catch ex As Exception

        End Try

        Return i
    End Function

    ''' <summary>
    ''' Runs on the worker thread. The result is stored in e.Result, but it is marked cancelled
    ''' whenever cancellation was requested, including the self-cancel on success.
    ''' </summary>
    Private Sub backgroundWorker1_DoWork(ByVal sender As Object, _
    ByVal e As DoWorkEventArgs) Handles backgroundWorker1.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        e.Result = ReportInstalled(worker)
        If worker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Each call replaces the field with a new worker. Assigning to the WithEvents field is what
    ''' wires the DoWork handler to the new worker.
    ''' </summary>
    Friend Sub StartInstalledReport()
        backgroundWorker1 = New System.ComponentModel.BackgroundWorker
        backgroundWorker1.WorkerSupportsCancellation = True
        backgroundWorker1.RunWorkerAsync(2000)
    End Sub
#End Region

    ''' <summary>
    ''' Logs on again on every call, then sends the request with the new cookie. Loading the text
    ''' into an XmlDocument means malformed XML fails here and is returned as "ERROR:" plus the
    ''' parser message. A failed logon returns just "ERROR", with no colon.
    ''' </summary>
    Friend Function ExecutePds(ByVal txtMethodDetail As String) As String
        Dim RetStr As String = ""
        Dim AuthResult As Integer = LogonToProjectServer()
        If AuthResult = 1 Then
            Try
                Dim ws As New PDSService.PDS
                ' The service address is the configured project URL followed by "/PDS.wsdl".
                ws.Url = My.Settings.ProjectURL & "/PDS.wsdl"
                ws.Credentials = CredentialCache.DefaultCredentials
                Dim oPDSReqMsg As New XmlDocument
                oPDSReqMsg.LoadXml(txtMethodDetail)
                RetStr = ws.SoapXMLRequest(sCookie, oPDSReqMsg.InnerXml)
            Catch ex As Exception
                RetStr = "ERROR:" & ex.Message
            Finally
                ' This runs after every request, whether it succeeded or failed.
                MyCertificateValidation.DefaultValidate = False
            End Try
        Else
            RetStr = "ERROR"
        End If
        Return RetStr
    End Function

    ''' <summary>
    ''' Returns 1 on success and 0 on failure, after showing a message box. The trusted setting
    ''' chooses integrated sign-on; otherwise the user name and password are escaped and sent as
    ''' query parameters. Success needs a status text of at least ten characters. For example, a
    ''' four-character status is shown to the user as the logon status, and sCookie is cleared.
    ''' </summary>
    Private Function LogonToProjectServer() As Integer
        Dim moCookieJar As New CookieContainer
        Dim sLogonUrl As String
        If My.Settings.ProjectTrusted Then
            sLogonUrl = My.Settings.ProjectURL & "/LgnIntAu.asp"
        Else
            sLogonUrl = My.Settings.ProjectURL & "/LgnPsAu.asp" & "?un=" & Uri.EscapeDataString(My.Settings.ProjectUserName) & "&pwd=" & Uri.EscapeDataString(My.Settings.ProjectPassword)
        End If

        Dim HttpWRequest As HttpWebRequest = _
          DirectCast(WebRequest.Create(sLogonUrl), HttpWebRequest)

        HttpWRequest.CookieContainer = moCookieJar
        HttpWRequest.Credentials = CredentialCache.DefaultCredentials
        ' This sets a process-wide certificate policy before the request goes out, so it also
        ' affects every later HTTPS call in the process.
        ServicePointManager.CertificatePolicy = New MyCertificateValidation
        Try
            Dim HttpWResponse As HttpWebResponse = _
            DirectCast(HttpWRequest.GetResponse(), HttpWebResponse)
            Dim oLogonResponseDoc As New XmlDocument
            ' The response is closed even when parsing fails. The XmlException is then caught by
            ' the outer handler.
            Try
                oLogonResponseDoc.Load(HttpWResponse.GetResponseStream())
            Finally
                HttpWResponse.Close()
            End Try
            sCookie = GetLogonStatus(oLogonResponseDoc)
            If sCookie.Length < 10 Then
                System.Windows.Forms.MessageBox.Show("Microsoft Project Server logon failed. " & Chr(13) & Chr(10) & "Logon Status = " & sCookie, System.Windows.Forms.Application.ProductName)
                sCookie = ""
                Return 0
            End If
        Catch wex As WebException

            Dim msg As String
            ' For failures with no HTTP reply, such as a name lookup or connect error, Response is
            ' Nothing. Otherwise the reply URI is added to the message.
            If IsNothing(wex.Response) Then
                msg = "Logon Exception Occurred,:" & wex.Message
            Else
                msg = "Logon Exception Occurred:" & wex.Message & vbCrLf & _
                   wex.Response.ResponseUri.AbsoluteUri
            End If
            msg = msg & vbCrLf & " If this problem keep coming you can login by inserting the database information by clicking the Database setting..."
            System.Windows.Forms.MessageBox.Show(msg, System.Windows.Forms.Application.ProductName)
            Return 0
        Catch xex As XmlException
            System.Windows.Forms.MessageBox.Show("Microsoft Project Server logon failed. " & Chr(13) & Chr(10) & "Logon Status = " & xex.Message, System.Windows.Forms.Application.ProductName)
            Return 0

        End Try
        Return 1

    End Function

    Friend Function getUser() As String
        Dim objWID As WindowsIdentity = _
        WindowsIdentity.GetCurrent()
        Return objWID.Name
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal; for example,
    ''' it's becomes it''s. Nothing becomes an empty string.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Clears the checkout flag on every project checked out under UserName. RunCommand reports
    ''' failures by returning False, and that result is ignored here.
    ''' </summary>
    Public Sub checkprojectsin()
        Try
            Dim sql As String = "update msp_projects set proj_checkedout = 0 where (proj_checkedout = 1) and (Proj_Checkoutby = '" & SqlText(UserName) & "')"
            RunCommand(sql)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' In PDS mode the configured project user name is used and no database lookup is made.
    ''' Otherwise a backslash after the first character marks a Windows account, matched against
    ''' wres_nt_account, and any other value is matched against RES_NAME. The first matching row
    ''' supplies both the EUID and the display name.
    ''' </summary>
    Private Sub SetUserResName()
        Try
            Dim sqlText As String = ""
            If My.Settings.PDSSetting Then
                UserName = My.Settings.ProjectUserName
                Exit Sub
            End If

            If UserName.IndexOf("\") > 0 Then
                ' The local variable sqlText hides the module's SqlText function, so the function
                ' must be called through its module name.
                sqlText = "select isnull(Res_EUID,0) as Res_EUID,res_name from msp_web_resources where wres_nt_account = '" & GlobalData.SqlText(GlobalData.UserName) & "'"
            Else
                sqlText = "select isnull(Res_EUID,0) as Res_EUID,res_name from msp_web_resources where RES_NAME = '" & GlobalData.SqlText(GlobalData.UserName) & "'"
            End If
            Dim dt As DataTable = GetDataTable(sqlText)
            ' Select with no filter returns every row. If GetDataTable returned Nothing, this line
            ' throws, and the catch below logs the error.
            Dim dtrows() As DataRow = dt.Select
            If dtrows.Length > 0 Then
                UserResEUID = CInt(dtrows(0)(0))
                UserName = CStr(dtrows(0)(1))
            Else
                UserName = "Not in Project Server"
            End If

        Catch ex As Exception
            Error_Handler(ex, "SetUserResName", False)
        End Try


    End Sub

    ''' <summary>
    ''' Returns True after the command runs and False on any exception, with nothing logged. Outside
    ''' transaction mode the Finally block closes the connection on both paths. QueryString is
    ''' passed ByRef but is never changed.
    ''' </summary>
    Friend Function RunCommand(ByRef QueryString As String, Optional ByVal className As String = "", Optional ByVal methodName As String = "") As Boolean

        Try
            Dim cmdDB As New SqlCommand

            If bTransactionEnabled = True Then
                cmdDB.Transaction = Transaction
            Else
                OpenConnection()
            End If
            cmdDB.CommandType = CommandType.Text
            cmdDB.CommandText = QueryString
            cmdDB.Connection = cnDB

            cmdDB.ExecuteNonQuery()

        Catch ex As Exception
            Return False
        Finally

            If bTransactionEnabled = False Then CloseConnection()

        End Try

        Return True

    End Function

    ''' <summary>
    ''' The connection is left open because the reader needs it. It stays open until the next
    ''' OpenConnection or CloseConnection call, and either of those also closes the reader. Returns
    ''' Nothing after logging when the command fails.
    ''' </summary>
    Friend Function getDataReader(ByVal CommandString As String, Optional ByVal className As String = "", Optional ByVal methodName As String = "") As SqlClient.SqlDataReader

        Dim cmdDB As New SqlClient.SqlCommand

        Try

            cmdDB.CommandText = CommandString

            If bTransactionEnabled = True Then
                cmdDB.Transaction = Transaction
            Else
                OpenConnection()
            End If
            cmdDB.Connection = cnDB

            Return cmdDB.ExecuteReader

        Catch ex As Exception

            Error_Handler(ex, className & ":" & methodName, False)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' UserName is cleared first, so the Windows account is always read again before the resource
    ''' lookup runs.
    ''' </summary>
    Public Sub SetUserName()
        Try
            UserName = ""
            If UserName.Equals("") Then UserName = getUser
            If Not UserName.Equals("") Then
                SetUserResName()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Disposing an uncommitted SqlTransaction rolls it back. The transaction helpers never close
    ''' the connection themselves, so any work not committed by the caller is undone here, and
    ''' transaction mode is switched off.
    ''' </summary>
    Friend Sub CloseConnection()
        Try

            If bTransactionEnabled = True Then
                Transaction.Dispose()
                bTransactionEnabled = False
            End If

            If cnDB.State <> System.Data.ConnectionState.Closed Then cnDB.Close()

        Catch ex As Exception

            Error_Handler(ex, "Global:CloseConnection", False)

        End Try


    End Sub

#Region "Dealing with webService "

    ''' <summary>
    ''' Returns SQL text only. ResEUID is inserted as given, so it must be numeric text.
    ''' </summary>
    Public Function getProjectsql(ByVal ResEUID As String) As String


        Dim strSQL As String = "select * from MSP_WEB_PROJECTS where WRES_ID = (SELECT WRES_ID from MSP_WEB_RESOURCES where RES_EUID= " & ResEUID & ") "
        Return strSQL

    End Function
    'Update projects database to update the WRES_ID
    'only project manager who is assigned can get acces to save the project in project databases

    Public Function SetProjectOwner(ByVal ResEUID As String, ByVal projectID As String) As Boolean
        ' Uses parameters for both values. If no resource has the EUID, the subquery yields NULL
        ' and WRES_ID is set to NULL. Returns True whenever the statement runs without error, even
        ' if no project row matched. It opens and closes the connection itself, whatever the
        ' transaction flag says.
        Dim Success As Boolean = False
        Try

            Dim strSQL As String = "update MSP_WEB_PROJECTS set WRES_ID = (SELECT WRES_ID from MSP_WEB_RESOURCES where RES_EUID= @ResEUID) WHERE PROJ_ID=@projectID"

            OpenConnection()
            Dim dbCmd As New SqlCommand(strSQL, cnDB)
            dbCmd.Parameters.AddWithValue("@ResEUID", ResEUID)
            dbCmd.Parameters.AddWithValue("@projectID", projectID)

            dbCmd.ExecuteNonQuery()
            Success = True

        Catch ex As Exception
            Success = False
        Finally
            CloseConnection()

        End Try
        Return Success
    End Function

    ''' <summary>
    ''' The result is True on every path; only the saved setting changes. An "OK" reply from the
    ''' service is stored, so later calls make no remote request. The request waits up to 60
    ''' seconds.
    ''' </summary>
    Public Function installed() As Boolean
        installed = True
        Try

            If Not (My.Settings.Installed) Then
                Dim oack As String = ""

                Dim AdeptWebService As New dk.selrolia.adeptwebservice.Service1
                AdeptWebService.Timeout = 60000
                oack = AdeptWebService.Installed
                If oack.Equals("OK") Then
                    My.Settings.Installed = True
                    My.Settings.Save()
                End If
            End If

        Catch ex As Exception
            installed = True
        End Try

    End Function
    Public Sub installedSetup()
        Try

            Dim AdeptWebService As New dk.selrolia.adeptwebservice.Service1
            AdeptWebService.Timeout = 5000
            ' This call is synchronous with a five-second limit, and any failure is ignored.
            AdeptWebService.InstalledSetup()

        Catch ex As Exception
        End Try
    End Sub


    'Mark the database as Uninstalled
    Public Sub UninstalledSetup(ByVal Rason As String, ByVal Country As String)
        Try


            Dim AdeptWebService As New dk.selrolia.adeptwebservice.Service1
            AdeptWebService.Timeout = 5000
            ' The Async call returns without waiting for the service, so only errors raised while
            ' starting the call reach this catch.
            AdeptWebService.UNInstalledSetupAsync(Rason, Country)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Any difference between the server's string and versionNumber, in either direction, triggers
    ''' the download message. showmsg only controls whether the up-to-date notice appears. Any
    ''' failure, including a timeout after 15 seconds, shows the cannot-connect message.
    ''' </summary>
    Public Sub CheckForUpdate(ByVal showmsg As Boolean)
        Try
            Dim AdeptWebService As New dk.selrolia.adeptwebservice.Service1
            AdeptWebService.Timeout = 15000
            'Check for the version number on the update server
            If AdeptWebService.SoftwareCheck.Equals(versionNumber) Then
                If showmsg Then MsgBox("Your software is UpToDate.")
            Else
                MsgBox("There is a newer software please, download it from www.fabrikam.example and then downloads. (Remember to uninstall the previous version first. )")
            End If

        Catch ex As Exception
            MsgBox("Fabrikam server cannot be connected, please try later.")
        End Try
    End Sub
#End Region


#Region "Common Functions"
    ''' <summary>
    ''' Splits on hyphens and reverses the parts, so DD-MM-YYYY becomes YYYYMMDD. Parts are not
    ''' padded, so 1-2-YYYY gives YYYY21. With fewer than three parts the indexing throws before the
    ''' reassignment, and the input comes back unchanged after logging.
    ''' </summary>
    Public Function convertToDataTabelDate(ByVal EuropeanDate As String) As String

        convertToDataTabelDate = EuropeanDate
        'change form dd-mm-yyyy to yyyymmdd
        Try
            If EuropeanDate <> "" Then

                Dim asValues() As String = convertToDataTabelDate.Split("-")
                convertToDataTabelDate = asValues(2) & asValues(1) & asValues(0)

            End If
        Catch ex As Exception
            Error_Handler(ex, "Global:convertToDataTabelDate", False)
        End Try
    End Function

    ''' <summary>
    ''' Maps 1 through 7 to two-letter day names starting with Sunday, matching VB's default weekday
    ''' numbering. For example, 3 becomes case 2, which is "Tu". Any other value is returned as its
    ''' number in text.
    ''' </summary>
    Public Function getDaybynumber(ByVal thisvalue As Integer) As String

        Dim retval As String = ""

        Select Case thisvalue - 1
            Case 0
                retval = "Su"
            Case 1
                retval = "Mo"
            Case 2
                retval = "Tu"
            Case 3
                retval = "We"
            Case 4
                retval = "Th"
            Case 5
                retval = "Fr"
            Case 6
                retval = "Sa"
            Case Else
                retval = thisvalue
        End Select
        Return retval

    End Function
    ''' <summary>
    ''' With Monday as the first day, DatePart gives Monday 1 through Sunday 7. The date then moves
    ''' back by weekday minus one days: a Wednesday (3) moves back 2, and a Sunday (7) moves back 6
    ''' to the Monday before it. The time of day is kept.
    ''' </summary>
    Public Function FindMonday(ByVal CurrDate As Date) As Date
        Try
            Dim intWeekday As Integer
            Dim intDateBump As Integer

            'Current weekday number of given date
            intWeekday = DatePart(DateInterval.Weekday, _
                                  CurrDate, FirstDayOfWeek.Monday, _
                                  FirstWeekOfYear.Jan1)

            'Dates to remove or subtract to get to last Monday
            intDateBump = 1 - intWeekday

            'Get last Monday
            CurrDate = DateAdd(DateInterval.Day, _
                               intDateBump, CurrDate)
        Catch ex As Exception

        End Try
        Return CurrDate
    End Function

#End Region

#Region "View Function "
    ''' <summary>
    ''' Builds SQL for the resource whose WRES_ID is recorded as the owner of the given project.
    ''' </summary>
    Friend Function getPM(ByVal PID As Integer) As String

        Dim strp As String = "SELECT  RES_EUID,Res_name from MSP_WEB_RESOURCES where WRES_ID=(select WRES_ID from MSP_WEB_PROJECTS where Proj_ID=" & PID & ")"
        Return strp
    End Function
    ''' <summary>
    ''' Builds SQL for members of security group 4 who can log in and count toward the license,
    ''' ordered by name.
    ''' </summary>
    Friend Function getAllPM() As String

        Dim strp As String = "select R.RES_EUID,R.RES_NAME from MSP_WEB_SECURITY_GROUPS G INNER JOIN MSP_WEB_SECURITY_GROUP_MEMBERS GM ON (G.WSEC_GRP_ID=(select WSEC_GRP_ID from MSP_WEB_SECURITY_GROUPS where WSEC_GRP_ID =4) "
        strp = strp & " and G.WSEC_GRP_GUID=GM.WSEC_GRP_GUID) INNER JOIN MSP_WEB_RESOURCES R ON (GM.WRES_GUID=R.WRES_GUID and R.WRES_CAN_LOGIN=1 and R.WRES_COUNT_LICENSE=1) order by R.RES_NAME"
        Return strp
    End Function
    ''' <summary>
    ''' Builds SQL for a project's work rows that overlap the range: a row is kept when start is on
    ''' or before WWORK_FINISH and finish is on or after WWORK_START. Dates are written as
    ''' zero-padded yyyymmdd, so month 3, day 7 gives "…0307". wd is an inclusive day count, so
    ''' equal start and finish gives 1. The optional filters apply only when greater than zero, and
    ''' cleanUpDataTable relies on these column names.
    ''' </summary>
    Friend Function getTimephasedataApproved(ByVal DBUniqeID As Integer, ByVal start As Date, ByVal finish As Date, Optional ByVal TaskUIID As Integer = 0, Optional ByVal RES_UIID As Integer = 0) As String

        Dim strSel As String = "select distinct   WRES_ID_MGR,r.Res_Name,task_Name,WWORK_TYPE,res_EUID,task_UID,WASSN_ACTUALS_PENDING,WASSN_UPDATE_STATUS, WWORK_START,WWORK_FINISH,   datediff(day, WWORK_START, WWORK_FINISH)+1 as wd,"
        strSel = strSel & " WWORK_VALUE / 60000 as WWORK_VALUE,   PROJ_ID,p.WPROJ_ID from "

        strSel = strSel & " MSP_WEB_WORK w,MSP_WEB_RESOURCES r, MSP_WEB_ASSIGNMENTS a,MSP_WEB_PROJECTS p where  a.WPROJ_ID = p.WPROJ_ID and   a.WASSN_ID = w.WASSN_ID and   r.WRES_ID = a.WRES_ID and WASSN_DELETED_IN_PROJ=0 and p.PROJ_ID= " & DBUniqeID
        strSel = strSel & " and   w.WWORK_TYPE <>0 and   ('" & start.Year & IIf(start.Month < 10, "0" & start.Month, CStr(start.Month)) & IIf(start.Day < 10, "0" & start.Day, CStr(start.Day)) & "' <= WWORK_FINISH and '" & finish.Year & IIf(finish.Month < 10, "0" & finish.Month, CStr(finish.Month)) & IIf(finish.Day < 10, "0" & finish.Day, CStr(finish.Day)) & "'>= WWORK_START) "
        If TaskUIID > 0 Then strSel = strSel & " and task_UID=" & TaskUIID
        If RES_UIID > 0 Then strSel = strSel & " and RES_EUID=" & RES_UIID
        strSel = strSel & " order by   WWORK_START"
        Return strSel


    End Function

    Friend Function getTimephasedatainMSP(ByVal wField As String, ByVal Proj_ID As Integer, ByVal Task_UID As Integer, ByVal RES_UID As Integer, ByVal sDate As Date, ByVal fDate As Date) As String

        ' wField is inserted as a column expression exactly as given.
        Dim strSel As String = "select  " & wField & ",AssignmentTimeStart from msp_Assignments inner join MSP_VIEW_PROJ_ASSN_TP_BY_DAY on proj_ID=ProjectUniqueID and AssignmentUniqueID=ASSN_UID "
        strSel = strSel & " where task_UID=" & Task_UID & " and msp_Assignments.RES_UID=(select RES_UID from MSP_resources where res_ID =" & RES_UID & " and proj_ID=" & Proj_ID & ")  "
        strSel = strSel & " and proj_ID= " & Proj_ID
        ' A day's row finishes during that day, so the range runs to the start of the next day.
        fDate = DateAdd(DateInterval.Day, 1, fDate)
        strSel = strSel & " and (AssignmentTimeStart>='" & sDate.Year & IIf(sDate.Month < 10, "0" & sDate.Month, sDate.Month) & IIf(sDate.Day < 10, "0" & sDate.Day, sDate.Day) & "' and AssignmentTimeFinish <='" & fDate.Year & IIf(fDate.Month < 10, "0" & fDate.Month, fDate.Month) & IIf(fDate.Day < 10, "0" & fDate.Day, fDate.Day) & "')"


        If Not EventLog.Exists(strProgram) Then
            EventLog.CreateEventSource(strProgram, strProgram)
        End If
        ' Every call writes the built SQL to the event log as an Error entry.
        EventLog.WriteEntry(strProgram, strSel, EventLogEntryType.Error)

        Return strSel


    End Function

#End Region

    ''' <summary>
    ''' Returns -1 when the command throws, after logging without a message box. Otherwise it
    ''' returns ExecuteScalar's result, which is Nothing when there are no rows and DBNull when the
    ''' first value is NULL.
    ''' </summary>
    Friend Function RunScalar(ByVal CommandString As String, Optional ByVal className As String = "", Optional ByVal methodName As String = "") As Object
        Dim RetVal As Object = -1

        Dim cmdDB As New SqlCommand

        Try
            cmdDB.CommandText = CommandString
            cmdDB.Connection = cnDB


            If bTransactionEnabled = True Then
                cmdDB.Transaction = Transaction
            Else
                OpenConnection()
            End If
            RetVal = cmdDB.ExecuteScalar()

        Catch ex As Exception

            Error_Handler(ex, "Global:RunScalar", False)

        Finally

            If bTransactionEnabled = False Then CloseConnection()

            cmdDB.Dispose()

        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Builds SQL only; the integer arguments are concatenated straight into the text.
    ''' </summary>
    Friend Function getResEUIDByResID(ByVal Proj_ID As Integer, ByVal RES_ID As Integer) As String
        Dim strRES_UID As String = " select RES_EUID from MSP_RESOURCES where PROJ_ID=" & Proj_ID & " and RES_ID=" & RES_ID
        Return strRES_UID
    End Function
    Friend Function getWRES_IDBYRES_EUID(ByVal RES_EUID As Integer) As String
        Dim strWRES_ID As String = "select WRES_ID from MSP_WEB_RESOURCES where RES_EUID=" & RES_EUID
        Return strWRES_ID
    End Function

    Friend Function getResNameBYWRES_ID(ByVal WRES_ID As Integer) As String
        Dim strRES_NAME As String = "select RES_NAME from MSP_WEB_RESOURCES where WRES_ID=" & WRES_ID
        Return strRES_NAME
    End Function

    ''' <summary>
    ''' Splits each multi-day row into one row per day. For a row with wd 3 starting on day D, the
    ''' row itself becomes D to D with wd 1, and copies are added for D+1 and D+2. Each copy carries
    ''' the same WWORK_VALUE. The rows are taken as a snapshot before the loop, so added rows are
    ''' not split again. An error stops the split silently, and rows already added stay.
    ''' </summary>
    Friend Sub cleanUpDataTable(ByVal ApprovedPWAData As DataTable)
        Try
            Dim dRows() As DataRow = ApprovedPWAData.Select
            For k As Integer = 0 To dRows.Length - 1
                Dim originalrow As DataRow = dRows(k)
                Dim wd As Integer = CInt(originalrow("wd"))
                Dim StartDay As Date = CDate(originalrow("WWORK_START"))
                Dim FirstDay As Date = CDate(originalrow("WWORK_START"))
                ' A row whose wd is 0 or 1 is still rewritten to wd 1, and its finish date is left
                ' unchanged.
                originalrow("wd") = 1
                For i As Integer = 1 To wd - 1
                    StartDay = DateAdd(DateInterval.Day, i, FirstDay)
                    If i = 1 Then originalrow("WWORK_FINISH") = originalrow("WWORK_START")
                    Dim row As DataRow
                    row = ApprovedPWAData.NewRow
                    row("WRES_ID_MGR") = originalrow("WRES_ID_MGR")
                    row("Res_NAme") = originalrow("Res_NAme")
                    row("task_Name") = originalrow("task_Name")
                    row("WWORK_TYPE") = originalrow("WWORK_TYPE")
                    row("res_EUID") = originalrow("res_EUID")
                    row("task_UID") = originalrow("task_UID")

                    row("WWORK_START") = StartDay
                    row("WWORK_FINISH") = StartDay

                    row("WASSN_ACTUALS_PENDING") = originalrow("WASSN_ACTUALS_PENDING")
                    row("WASSN_UPDATE_STATUS") = originalrow("WASSN_UPDATE_STATUS")
                    row("WWORK_VALUE") = originalrow("WWORK_VALUE")
                    row("PROJ_ID") = originalrow("PROJ_ID")
                    row("WPROJ_ID") = originalrow("WPROJ_ID")
                    row("wd") = 1
                    ApprovedPWAData.Rows.Add(row)
                Next
            Next
            ' All original and added rows are marked as unchanged.
            ApprovedPWAData.AcceptChanges()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the first result table, or Nothing on failure, so callers must check for Nothing. On
    ''' error it shows a message box through Error_Handler and also writes the SQL text to the event
    ''' log. Outside transaction mode the connection is closed on both paths.
    ''' </summary>
    Friend Function GetDataTable(ByVal CommandString As String, Optional ByVal className As String = "", Optional ByVal methodName As String = "") As DataTable
        Dim cmdDB As New SqlCommand
        Dim myDataSet As New DataSet
        Dim myAdapter As New SqlDataAdapter
        Dim DataTabelOK As New DataTable

        Try
            cmdDB.CommandText = CommandString

            cmdDB.Connection = cnDB

            If bTransactionEnabled = True Then
                cmdDB.Transaction = Transaction
            Else
                OpenConnection()
            End If

            myAdapter.SelectCommand = cmdDB
            myAdapter.Fill(myDataSet)

            DataTabelOK = myDataSet.Tables(0)

        Catch ex As Exception
            Error_Handler(ex, className & ":" & methodName)
            If Not EventLog.Exists(strProgram) Then
                EventLog.CreateEventSource(strProgram, strProgram)
            End If
            EventLog.WriteEntry(strProgram, CommandString, EventLogEntryType.Error)

            DataTabelOK = Nothing

        Finally

            cmdDB.Dispose()
            myAdapter.Dispose()

            If bTransactionEnabled = False Then CloseConnection()
        End Try


        Return DataTabelOK

    End Function

    ''' <summary>
    ''' Rebuilds a SQL-login connection string from the settings on every call and always closes and
    ''' reopens the connection. This also ends any open reader and any transaction it was carrying.
    ''' An empty database name throws an ApplicationException that is swallowed, so the method
    ''' returns False with no message and the caller's command then fails on a closed connection.
    ''' </summary>
    Public Function OpenConnection() As Boolean
        Dim RetVal As Boolean = False

        Try
            If My.Settings.DatabaseName.Length = 0 Then
                Throw New ApplicationException
            Else


                strADODB = "Data Source=" & My.Settings.MachineName & ";Initial Catalog=" & My.Settings.DatabaseName & ";User ID=" & My.Settings.DbUserName & ";password=" & My.Settings.DbPassword & ";"

                If IsNothing(cnDB) Then
                    cnDB = New SqlConnection
                End If

                If cnDB.State <> ConnectionState.Closed Then
                    cnDB.Close()
                End If

                If cnDB.State <> ConnectionState.Open Then
                    cnDB.ConnectionString = strADODB
                    cnDB.Open()
                    ' The new transaction belongs to the freshly opened connection; the previous
                    ' one went away when the connection closed.
                    If bTransactionEnabled = True Then
                        Transaction = cnDB.BeginTransaction
                    End If
                End If
            End If
            RetVal = True
        Catch ee As ApplicationException

        Catch ex As Exception
            Error_Handler(ex, "Global:OpenConnection", False)

        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Shows a message box only when show is True, then writes the location, message, source and
    ''' stack trace to the program's event log. The function never assigns a result, so it returns
    ''' False.
    ''' </summary>
    Friend Function Error_Handler(ByVal err As Exception, ByVal strPosition As String, Optional ByVal show As Boolean = True) As Boolean
        If show = True Then message(err.Message, " In:" & strPosition)

        Dim msglog As String = ""
        msglog = msglog & "Location:" & strPosition & vbCrLf & vbCrLf
        msglog = msglog & "Message:" & err.Message & vbCrLf & vbCrLf

        msglog = msglog & "Source:" & err.Source & vbCrLf & vbCrLf
        msglog = msglog & "Stack:" & err.StackTrace & vbCrLf

        If Not EventLog.Exists(strProgram) Then
            EventLog.CreateEventSource(strProgram, strProgram)
        End If
        EventLog.WriteEntry(strProgram, msglog, EventLogEntryType.Error)

    End Function

    Friend Sub message(ByVal strMsg As String, Optional ByVal where As String = "")
        ' where is appended directly, so callers include their own leading text, such as " In:".
        MsgBox(strMsg & where, MsgBoxStyle.OkOnly, strProgram)
    End Sub

End Module
