' Wraps one remote SOAP RPC operation, which sends a cookie string and an XML string and returns a
' string, as both a blocking call and an event-based asynchronous call. The constructor loads the
' endpoint from application settings and decides whether to use default credentials. The shadowed
' Url and UseDefaultCredentials properties share a private flag. Credentials chosen automatically
' for a local endpoint are dropped when the endpoint moves away, but credentials set by the caller
' are kept. Asynchronous calls go through InvokeAsync, come back through a private callback, and
' reach subscribers as SoapXMLRequestCompleted with a typed result.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PDSService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="CMainSoapBinding", [Namespace]:="http://tempuri.org/wsdl/")>  _
    Public Class PDS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback, created on the first asynchronous call and reused by every later
        ''' one.
        ''' </summary>
        Private SoapXMLRequestOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while UseDefaultCredentials still holds the value the constructor picked for
        ''' a local endpoint; any explicit assignment sets it true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.ProjectDoctor2003.My.MySettings.Default.ProjectDoctor2003_PDSService_PDS
            ' A localhost endpoint on port 1024 or above gets the current user's credentials
            ' automatically, marked as not chosen by the caller; any other endpoint leaves
            ' credentials unchanged and marks them as fixed, so later Url changes will not touch
            ' them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only when all three conditions hold: the old endpoint is
                ' local, the constructor chose the credentials, and the new endpoint is not local;
                ' setting UseDefaultCredentials beforehand keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Recording an explicit choice stops the Url setter from resetting credentials
                ' later.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event SoapXMLRequestCompleted As SoapXMLRequestCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://tempuri.org/action/CMain.SoapXMLRequest", RequestNamespace:="http://tempuri.org/message/", ResponseNamespace:="http://tempuri.org/message/")>  _
        Public Function SoapXMLRequest(ByVal sCookie As String, ByVal sXML As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> String
            ' Invoke serialises both arguments in order as RPC parameters and returns the decoded
            ' return values, the first of which is the Result element.
            Dim results() As Object = Me.Invoke("SoapXMLRequest", New Object() {sCookie, sXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SoapXMLRequestAsync(ByVal sCookie As String, ByVal sXML As String)
            Me.SoapXMLRequestAsync(sCookie, sXML, Nothing)
        End Sub
        
        Public Overloads Sub SoapXMLRequestAsync(ByVal sCookie As String, ByVal sXML As String, ByVal userState As Object)
            If (Me.SoapXMLRequestOperationCompleted Is Nothing) Then
                Me.SoapXMLRequestOperationCompleted = AddressOf Me.OnSoapXMLRequestOperationCompleted
            End If
            Me.InvokeAsync("SoapXMLRequest", New Object() {sCookie, sXML}, Me.SoapXMLRequestOperationCompleted, userState)
        End Sub
        
        Private Sub OnSoapXMLRequestOperationCompleted(ByVal arg As Object)
            ' With no subscribers the completion is dropped, so an asynchronous result can only be
            ' read through the event.
            If (Not (Me.SoapXMLRequestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors and cancellation are not thrown here; they travel inside the event
                ' arguments and surface when Result is read.
                RaiseEvent SoapXMLRequestCompleted(Me, New SoapXMLRequestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A malformed non-empty URL makes the Uri constructor throw instead of returning
            ' false.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' For example, a localhost URL with port 8080 returns true, while one with no port
            ' takes the http default of 80 and returns false; any other host name, including a
            ' loopback IP address, returns false.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SoapXMLRequestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend restricts construction to this assembly, where the values come from the
        ''' InvokeCompletedEventArgs of a finished call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result rethrows the call's exception, or throws if the call was
                ' cancelled, before the results array is touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub SoapXMLRequestCompletedEventHandler(ByVal sender As Object, ByVal e As SoapXMLRequestCompletedEventArgs)
    
End Namespace
