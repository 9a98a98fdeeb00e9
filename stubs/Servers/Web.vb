' Stand-in for the web side of Project Server 2003 and for the vendor's registration/update web
' service, as the add-in calls them: the logon pages LgnIntAu.asp and LgnPsAu.asp, the PDS SOAP
' endpoint PDS.wsdl (GetLoginInformation, ProjectsStatus, ProjectsCheckin) and Service.asmx
' (Installed, InstalledSetup, UNInstalledSetup, SoftwareCheck, RegisterNow, SendEmail).
' One HttpListener on http://127.0.0.1:{HttpPort}/ with one handler thread. Requests are matched
' on the last path segment, so any base path works. Answers come from the store and the options.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Threading
Imports System.Xml

Namespace StandIn

    Public Class WebServer

        Private Const SoapEnvelopeNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
        Private Const SoapEncodingNs As String = "http://schemas.xmlsoap.org/soap/encoding/"
        Private Const PdsNs As String = "http://tempuri.org/message/"
        Private Const VendorNs As String = "http://tempuri.org/"

        ' PDS <STATUS> values of this stand-in; 0 is success.
        Private Const StatusBadRequest As Integer = 1   ' sXML is not a request known here
        Private Const StatusNoSession As Integer = 2    ' the cookie belongs to no logon
        Private Const StatusDenied As Integer = 3       ' the user may not do this (to this project)

        ''' <summary>A request the SOAP endpoints cannot take; answered with a soap:Client fault.</summary>
        Private Class ClientFault
            Inherits Exception
            Public Sub New(ByVal message As String)
                MyBase.New(message)
            End Sub
        End Class

        Private ReadOnly options As ServerOptions
        Private ReadOnly listener As New HttpListener
        Private ReadOnly sessions As New Dictionary(Of String, Integer)   ' logon cookie -> WRES_ID
        Private worker As Thread

        Public Sub New(ByVal options As ServerOptions)
            Me.options = options
            listener.Prefixes.Add("http://127.0.0.1:" & options.HttpPort & "/")
        End Sub

        Public Sub Start()
            listener.Start()
            worker = New Thread(AddressOf Serve)
            worker.IsBackground = True
            worker.Start()
        End Sub

        Public Sub [Stop]()
            listener.Close()
            If worker IsNot Nothing Then worker.Join()
            worker = Nothing
        End Sub

        Private Sub Serve()
            While True
                Dim context As HttpListenerContext
                Try
                    context = listener.GetContext()
                Catch ex As HttpListenerException
                    Exit While
                Catch ex As ObjectDisposedException
                    Exit While
                Catch ex As InvalidOperationException
                    Exit While
                End Try
                Try
                    Handle(context)
                Catch ex As Exception
                    Console.Error.WriteLine("web stand-in: " & context.Request.Url.ToString() & ": " & ex.ToString())
                    Try
                        Send(context, 500, "text/plain", ex.Message)
                    Catch
                    End Try
                End Try
            End While
        End Sub

        Private Sub Handle(ByVal context As HttpListenerContext)
            Dim segments() As String = context.Request.Url.AbsolutePath.Split("/"c)
            Select Case segments(segments.Length - 1).ToLowerInvariant()
                Case "lgnintau.asp"
                    ' The integrated-logon page logs on as the account running this process, taken
                    ' from Environment.UserName, so every caller gets a session for that one user;
                    ' the real page instead identifies the calling user through Windows
                    ' authentication of the HTTP request.
                    Logon(context, Environment.UserName, Nothing, True)
                Case "lgnpsau.asp"
                    Logon(context, context.Request.QueryString("un"), context.Request.QueryString("pwd"), False)
                Case "pds.wsdl"
                    Soap(context, AddressOf Pds)
                Case "service.asmx"
                    Soap(context, AddressOf Vendor)
                Case Else
                    Send(context, 404, "text/plain", "Not found")
            End Select
        End Sub

#Region "Logon pages"

        ''' <summary>Answers a logon page: a Reply ending in Cookie, or a Reply whose first child is a non-zero status.</summary>
        Private Sub Logon(ByVal context As HttpListenerContext, ByVal name As String, ByVal password As String, ByVal trusted As Boolean)
            Dim wresId As Object = Store.Scalar( _
                "SELECT WRES_ID FROM MSP_WEB_RESOURCES WHERE RES_NAME = @name AND WRES_CAN_LOGIN = 1" & _
                " AND (@trusted = 1 OR WRES_PASSWORD = @password)", _
                "@name", If(name, ""), "@trusted", If(trusted, 1, 0), "@password", If(password, ""))
            Dim xml As String
            If wresId Is Nothing OrElse IsDBNull(wresId) Then
                xml = "<Reply><STATUS>1</STATUS></Reply>"
            Else
                Dim cookie As String = Guid.NewGuid().ToString("N")
                sessions(cookie) = Convert.ToInt32(wresId)
                xml = "<Reply><STATUS>0</STATUS>" & El("UserName", UserName(sessions(cookie))) & El("Cookie", cookie) & "</Reply>"
            End If
            Send(context, 200, "text/xml; charset=utf-8", "<?xml version=""1.0"" encoding=""utf-8""?>" & xml)
        End Sub

#End Region

#Region "SOAP"

        ''' <summary>Reads a SOAP 1.1 request, hands the Body's element to the operation and answers its
        ''' response element in an envelope, or a fault.</summary>
        Private Sub Soap(ByVal context As HttpListenerContext, ByVal operation As Func(Of XmlElement, String))
            If context.Request.HttpMethod <> "POST" Then
                Send(context, 405, "text/plain", "POST a SOAP request")
                Return
            End If
            Dim code As String = "Client"
            Dim message As String
            Try
                Dim doc As New XmlDocument
                doc.Load(context.Request.InputStream)
                Dim ns As New XmlNamespaceManager(doc.NameTable)
                ns.AddNamespace("soap", SoapEnvelopeNs)
                Dim request As XmlElement = TryCast(doc.SelectSingleNode("/soap:Envelope/soap:Body/*", ns), XmlElement)
                If request Is Nothing Then Throw New ClientFault("No SOAP 1.1 envelope with a request in its Body")
                Send(context, 200, "text/xml; charset=utf-8", Envelope(operation(request)))
                Return
            Catch ex As XmlException
                message = "Malformed XML: " & ex.Message
            Catch ex As ClientFault
                message = ex.Message
            Catch ex As Exception
                Console.Error.WriteLine("web stand-in: " & ex.ToString())
                code = "Server"
                message = ex.Message
            End Try
            Send(context, 500, "text/xml; charset=utf-8", Envelope( _
                "<soap:Fault><faultcode>soap:" & code & "</faultcode><faultstring>" & Esc(message) & "</faultstring></soap:Fault>"))
        End Sub

        Private Shared Function Envelope(ByVal body As String) As String
            Return "<?xml version=""1.0"" encoding=""utf-8""?>" & _
                "<soap:Envelope xmlns:soap=""" & SoapEnvelopeNs & """ xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""" & _
                " xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><soap:Body>" & body & "</soap:Body></soap:Envelope>"
        End Function

        ''' <summary>The text of the request's child element of that local name; Nothing when absent.</summary>
        Private Shared Function Arg(ByVal request As XmlElement, ByVal name As String) As String
            For Each node As XmlNode In request.ChildNodes
                If node.NodeType = XmlNodeType.Element AndAlso node.LocalName = name Then
                    If CType(node, XmlElement).GetAttribute("nil", "http://www.w3.org/2001/XMLSchema-instance") = "true" Then Return Nothing
                    Return node.InnerText
                End If
            Next
            Return Nothing
        End Function

#End Region

#Region "PDS"

        ''' <summary>CMain.SoapXMLRequest(sCookie, sXML), RPC/encoded: returns Result, a PDS Reply.</summary>
        Private Function Pds(ByVal request As XmlElement) As String
            If request.LocalName <> "SoapXMLRequest" OrElse request.NamespaceURI <> PdsNs Then
                Throw New ClientFault("Unknown method {" & request.NamespaceURI & "}" & request.LocalName)
            End If
            Dim result As String = PdsReply(Arg(request, "sCookie"), Arg(request, "sXML"))
            Return "<m:SoapXMLRequestResponse xmlns:m=""" & PdsNs & """ soap:encodingStyle=""" & SoapEncodingNs & """>" & _
                "<Result xsi:type=""xsd:string"">" & Esc(result) & "</Result></m:SoapXMLRequestResponse>"
        End Function

        Private Function PdsReply(ByVal cookie As String, ByVal sXml As String) As String
            Dim user As Integer
            If cookie Is Nothing OrElse Not sessions.TryGetValue(cookie, user) Then Return Reply(StatusNoSession)
            Dim method As XmlElement = Nothing
            Try
                Dim doc As New XmlDocument
                doc.LoadXml(If(sXml, ""))
                method = TryCast(doc.SelectSingleNode("/Request/*"), XmlElement)
            Catch ex As XmlException
            End Try
            If method Is Nothing Then Return Reply(StatusBadRequest)
            Select Case method.Name
                Case "GetLoginInformation" : Return GetLoginInformation(user)
                Case "ProjectsStatus" : Return ProjectsStatus(user)
                Case "ProjectsCheckin" : Return ProjectsCheckin(user, method)
                Case Else : Return Reply(StatusBadRequest)
            End Select
        End Function

        Private Shared Function Reply(ByVal status As Integer, Optional ByVal content As String = "") As String
            Return "<Reply><HRESULT>0</HRESULT><STATUS>" & status & "</STATUS>" & content & "</Reply>"
        End Function

        ''' <summary>The SQL Server login of the database, for administrators and project managers.</summary>
        Private Function GetLoginInformation(ByVal user As Integer) As String
            If Not (MemberOf(user, 1) OrElse MemberOf(user, 4)) Then Return Reply(StatusDenied)
            Dim password As Object = Store.Scalar("SELECT LOGIN_PASSWORD FROM SQL_LOGINS WHERE LOGIN_NAME = @login", "@login", "MsprojectServerUser")
            Return Reply(0, "<GetLoginInformation>" & El("UserName", UserName(user)) & El("DB", options.DatabaseName) & _
                El("SVR", "127.0.0.1," & options.SqlPort) & El("Password", password) & "</GetLoginInformation>")
        End Function

        ''' <summary>The published projects. Reply, ProjectsStatus and Project nest so that
        ''' DataSet.ReadXml makes the projects its third table.</summary>
        Private Function ProjectsStatus(ByVal user As Integer) As String
            Dim projects As DataTable = Store.Table( _
                "SELECT p.PROJ_ID, p.PROJ_NAME," & _
                " CASE WHEN p.PROJ_CHECKEDOUT <> 0 THEN 1 ELSE 0 END AS CHECKED_OUT," & _
                " CASE WHEN p.PROJ_CHECKEDOUT <> 0 THEN p.PROJ_CHECKOUTBY ELSE '' END AS CHECKED_OUT_BY," & _
                " CASE WHEN w.WRES_ID = @user OR @admin = 1 THEN 1 ELSE 0 END AS USER_WRITE" & _
                " FROM MSP_PROJECTS p JOIN MSP_WEB_PROJECTS w ON w.PROJ_ID = p.PROJ_ID" & _
                " WHERE p.PROJ_VERSION IS NOT NULL ORDER BY p.PROJ_ID", _
                "@user", user, "@admin", If(MemberOf(user, 1), 1, 0))
            Dim xml As New System.Text.StringBuilder("<ProjectsStatus>")
            For Each row As DataRow In projects.Rows
                xml.Append("<Project>").Append(El("ProjectID", row("PROJ_ID"))).Append(El("ProjectName", row("PROJ_NAME"))) _
                   .Append(El("ProjectCheckedout", row("CHECKED_OUT"))).Append(El("ProjectCheckedoutBy", row("CHECKED_OUT_BY"))) _
                   .Append(El("ProjectUserWrite", row("USER_WRITE"))).Append("</Project>")
            Next
            Return Reply(0, xml.Append("</ProjectsStatus>").ToString())
        End Function

        ''' <summary>Checks in the projects the user has checked out; with Forced=1 an administrator
        ''' checks in anyone's. STATUS is non-zero when any of them could not be checked in.</summary>
        Private Function ProjectsCheckin(ByVal user As Integer, ByVal method As XmlElement) As String
            Dim ids As XmlNodeList = method.SelectNodes("Project/ProjectID")
            If ids.Count = 0 Then Return Reply(StatusBadRequest)
            Dim forcedNode As XmlNode = method.SelectSingleNode("Forced")
            Dim forced As Boolean = forcedNode IsNot Nothing AndAlso forcedNode.InnerText.Trim() = "1" AndAlso MemberOf(user, 1)
            Dim status As Integer = 0
            For Each id As XmlNode In ids
                Dim projectId As Integer
                If Not Integer.TryParse(id.InnerText.Trim(), projectId) Then
                    status = StatusBadRequest
                ElseIf Store.Execute( _
                        "UPDATE MSP_PROJECTS SET PROJ_CHECKEDOUT = 0, PROJ_CHECKOUTBY = ''" & _
                        " WHERE PROJ_ID = @id AND PROJ_VERSION IS NOT NULL AND PROJ_CHECKEDOUT <> 0" & _
                        " AND (PROJ_CHECKOUTBY = @name OR @forced = 1)", _
                        "@id", projectId, "@name", UserName(user), "@forced", If(forced, 1, 0)) = 0 Then
                    status = StatusDenied
                End If
            Next
            Return Reply(status)
        End Function

        Private Shared Function UserName(ByVal user As Integer) As String
            Return Convert.ToString(Store.Scalar("SELECT RES_NAME FROM MSP_WEB_RESOURCES WHERE WRES_ID = @user", "@user", user))
        End Function

        Private Shared Function MemberOf(ByVal user As Integer, ByVal groupId As Integer) As Boolean
            Return Convert.ToInt64(Store.Scalar( _
                "SELECT COUNT(*) FROM MSP_WEB_RESOURCES r" & _
                " JOIN MSP_WEB_SECURITY_GROUP_MEMBERS m ON m.WRES_GUID = r.WRES_GUID" & _
                " JOIN MSP_WEB_SECURITY_GROUPS g ON g.WSEC_GRP_GUID = m.WSEC_GRP_GUID" & _
                " WHERE r.WRES_ID = @user AND g.WSEC_GRP_ID = @group", "@user", user, "@group", groupId)) > 0
        End Function

#End Region

#Region "Vendor service"

        ''' <summary>Service1's operations, document/literal wrapped in http://tempuri.org/.</summary>
        Private Function Vendor(ByVal request As XmlElement) As String
            Dim op As String = request.LocalName
            If request.NamespaceURI <> VendorNs Then Throw New ClientFault("Unknown operation {" & request.NamespaceURI & "}" & op)
            Dim result As String
            Select Case op
                Case "Installed", "InstalledSetup", "UNInstalledSetup"
                    Store.Execute("INSERT INTO INSTALLATIONS (EVENT, REASON, COUNTRY, REPORTED) VALUES (@event, @reason, @country, @now)", _
                        "@event", op, "@reason", Arg(request, "Reason"), "@country", Arg(request, "Country"), "@now", Stamp())
                    result = "OK"
                Case "SoftwareCheck"
                    result = options.LatestVersion
                Case "RegisterNow"
                    result = Guid.NewGuid().ToString()
                    Store.Execute("INSERT INTO REGISTRATIONS (REG_GUID, NAME, HEARD_FROM, EMAIL, WISH_NEWS, COMPANY, COMMENTS, TITLE, COUNTRY, REGISTERED)" & _
                        " VALUES (@guid, @name, @heard, @email, @news, @company, @comments, @title, @country, @now)", _
                        "@guid", result, "@name", Arg(request, "Name"), "@heard", Arg(request, "HeardFrom"), _
                        "@email", Arg(request, "emailAdd"), "@news", Arg(request, "wishNews"), "@company", Arg(request, "CompanyName"), _
                        "@comments", Arg(request, "Comments"), "@title", Arg(request, "YourFunction"), "@country", Arg(request, "Country"), _
                        "@now", Stamp())
                Case "SendEmail"
                    WriteMail(Arg(request, "FromName"), Arg(request, "FromEMail"), Arg(request, "ToName"), Arg(request, "ToEmail"), Arg(request, "Message"))
                    result = "OK"
                Case Else
                    Throw New ClientFault("Unknown operation " & op)
            End Select
            Return "<" & op & "Response xmlns=""" & VendorNs & """><" & op & "Result>" & Esc(result) & "</" & op & "Result></" & op & "Response>"
        End Function

        Private Shared Function Stamp() As String
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Writes the message as an RFC 822 file into the outbox instead of sending it.</summary>
        Private Sub WriteMail(ByVal fromName As String, ByVal fromAddress As String, ByVal toName As String, ByVal toAddress As String, ByVal body As String)
            Dim sent As DateTimeOffset = DateTimeOffset.Now
            Dim mail As String = _
                "From: " & Mailbox(fromName, fromAddress) & vbCrLf & _
                "To: " & Mailbox(toName, toAddress) & vbCrLf & _
                "Subject: " & Words("Message from " & If(String.IsNullOrEmpty(fromName), fromAddress, fromName)) & vbCrLf & _
                "Date: " & sent.ToString("ddd, dd MMM yyyy HH:mm:ss ", CultureInfo.InvariantCulture) & sent.ToString("zzz", CultureInfo.InvariantCulture).Replace(":", "") & vbCrLf & _
                "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf & "Content-Transfer-Encoding: 8bit" & vbCrLf & _
                vbCrLf & If(body, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf) & vbCrLf
            Directory.CreateDirectory(options.OutboxPath)
            Dim target As String = Path.Combine(options.OutboxPath, sent.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture) & "-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".eml")
            File.WriteAllText(target, mail, New System.Text.UTF8Encoding(False))
        End Sub

        ''' <summary>"Name" &lt;address&gt;, with line breaks taken out so no header can be added.</summary>
        Private Shared Function Mailbox(ByVal name As String, ByVal address As String) As String
            address = "<" & OneLine(address).Trim() & ">"
            If String.IsNullOrEmpty(OneLine(name).Trim()) Then Return address
            Return Words(name, True) & " " & address
        End Function

        ''' <summary>Header text: an RFC 2047 encoded word when not plain ASCII, else as is (or quoted).</summary>
        Private Shared Function Words(ByVal text As String, Optional ByVal quoted As Boolean = False) As String
            text = OneLine(text).Trim()
            For Each c As Char In text
                If AscW(c) > 126 Then Return "=?utf-8?B?" & Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(text)) & "?="
            Next
            If quoted Then Return """" & text.Replace("\", "\\").Replace("""", "\""") & """"
            Return text
        End Function

        Private Shared Function OneLine(ByVal text As String) As String
            Return If(text, "").Replace(vbCr, " ").Replace(vbLf, " ")
        End Function

#End Region

        ''' <summary>An element with the value as escaped text (DBNull and Nothing give an empty one).</summary>
        Private Shared Function El(ByVal name As String, ByVal value As Object) As String
            Return "<" & name & ">" & Esc(Convert.ToString(value, CultureInfo.InvariantCulture)) & "</" & name & ">"
        End Function

        Private Shared Function Esc(ByVal text As String) As String
            Return SecurityElement.Escape(If(text, ""))
        End Function

        Private Shared Sub Send(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal text As String)
            Dim bytes() As Byte = New System.Text.UTF8Encoding(False).GetBytes(text)
            context.Response.StatusCode = status
            context.Response.ContentType = contentType
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        End Sub

    End Class

End Namespace
