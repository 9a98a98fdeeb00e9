' Wraps a SOAP web service as a client class: each remote operation has a blocking call that
' returns the service's string reply, and a pair of asynchronous methods that report completion
' through an event. Synchronous calls pass the operation name and an argument array to the base
' Invoke and cast the first result. Asynchronous calls hand a lazily created callback to
' InvokeAsync, and that callback repackages the completion data into a per-operation event-args
' class whose Result rethrows failures. The endpoint comes from application settings in the
' constructor, and a flag shared by the Url and UseDefaultCredentials properties decides whether
' default credentials follow later URL changes.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace dk.selrolia.adeptwebservice
    
    ''' <summary>
    ''' Each operation below carries its own SOAP action and request and response namespaces, and
    ''' requests are sent with exactly those values, so they must agree with this binding's
    ''' namespace and the service's own description.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached completion callbacks, one per operation; each is created on first use by its
        ''' Async method and reused by every later call of that operation.
        ''' </summary>
        Private TestEmailOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SoftwareCheckOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UNInstalledSetupOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InstalledSetupOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InstalledOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterNowOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SendEmailOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the credentials choice must no longer change automatically: set by the
        ''' UseDefaultCredentials setter, and by the constructor when the first URL is not local; it
        ''' stays false only after the constructor itself switched default credentials on for a
        ''' local URL.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowed setter below, so its credentials check
            ' reads the base URL as it was before the configured endpoint replaces it.
            Me.Url = My.MySettings.Default.ProjectDoctor2003_dk_selrolia_adeptwebservice_Service1
            ' A local endpoint (localhost on port 1024 or above) gets default credentials, and the
            ' flag stays false so a later move to a non-local URL can take them away again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the credentials are left as the base class has them, and
                ' marking the choice explicit stops the Url setter from ever changing them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that changing the endpoint can also undo the automatic credentials
        ''' choice made by the constructor.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are dropped only when all three hold: the current URL is
                ' local, the credentials were set automatically rather than by a caller, and the
                ' new URL is not local. Example: built with a localhost URL on port 8080, then
                ' pointed at another host, the first two checks pass, the third passes, and
                ' UseDefaultCredentials becomes false.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly; going through Me.UseDefaultCredentials
                    ' would set the explicit flag and freeze the choice.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned only after the check, because the check must read the previous URL, not
                ' the new one.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Hides the base property so that any assignment by a caller, true or false, is remembered
        ''' as explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From here on the Url setter leaves credentials alone, even when moving away from
                ' a local endpoint.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event TestEmailCompleted As TestEmailCompletedEventHandler
        
        '''<remarks/>
        Public Event SoftwareCheckCompleted As SoftwareCheckCompletedEventHandler
        
        '''<remarks/>
        Public Event UNInstalledSetupCompleted As UNInstalledSetupCompletedEventHandler
        
        '''<remarks/>
        Public Event InstalledSetupCompleted As InstalledSetupCompletedEventHandler
        
        '''<remarks/>
        Public Event InstalledCompleted As InstalledCompletedEventHandler
        
        '''<remarks/>
        Public Event RegisterNowCompleted As RegisterNowCompletedEventHandler
        
        '''<remarks/>
        Public Event SendEmailCompleted As SendEmailCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TestEmail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestEmail() As String
            ' The operation takes no parameters, so an empty array is sent; Invoke returns the
            ' decoded reply values with the return value first.
            Dim results() As Object = Me.Invoke("TestEmail", New Object(-1) {})
            ' A reply with no value comes back as Nothing, and CType passes that through
            ' unchanged.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub TestEmailAsync()
            ' Forwards with no user state, so the completion event's UserState is Nothing.
            Me.TestEmailAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub TestEmailAsync(ByVal userState As Object)
            ' The delegate is built once and kept in its field, so repeated calls reuse it instead
            ' of creating a new one each time.
            If (Me.TestEmailOperationCompleted Is Nothing) Then
                Me.TestEmailOperationCompleted = AddressOf Me.OnTestEmailOperationCompleted
            End If
            ' Returns at once; when the request finishes the base class calls the cached callback
            ' with the results, any error, the cancelled flag and this user state.
            Me.InvokeAsync("TestEmail", New Object(-1) {}, Me.TestEmailOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Turns the base class's untyped completion argument into the typed TestEmailCompleted
        ''' event for subscribers.
        ''' </summary>
        Private Sub OnTestEmailOperationCompleted(ByVal arg As Object)
            ' TestEmailCompletedEvent is the hidden delegate field behind the event; with no
            ' subscriber the outcome, including any error, is dropped and no args object is built.
            If (Not (Me.TestEmailCompletedEvent) Is Nothing) Then
                ' The base class hands this callback an InvokeCompletedEventArgs, so the cast
                ' succeeds.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results are passed on unread; any error surfaces only when a handler reads
                ' Result.
                RaiseEvent TestEmailCompleted(Me, New TestEmailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SoftwareCheck", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SoftwareCheck() As String
            ' Same empty-argument request as TestEmail; only the operation name differs, and it
            ' must match the SOAP method name above.
            Dim results() As Object = Me.Invoke("SoftwareCheck", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SoftwareCheckAsync()
            Me.SoftwareCheckAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SoftwareCheckAsync(ByVal userState As Object)
            ' Each operation has its own callback field, so SoftwareCheckCompleted fires only for
            ' calls started here.
            If (Me.SoftwareCheckOperationCompleted Is Nothing) Then
                Me.SoftwareCheckOperationCompleted = AddressOf Me.OnSoftwareCheckOperationCompleted
            End If
            Me.InvokeAsync("SoftwareCheck", New Object(-1) {}, Me.SoftwareCheckOperationCompleted, userState)
        End Sub
        
        Private Sub OnSoftwareCheckOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to SoftwareCheckCompleted the completion passes silently.
            If (Not (Me.SoftwareCheckCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SoftwareCheckCompleted(Me, New SoftwareCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UNInstalledSetup", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UNInstalledSetup(ByVal Reason As String, ByVal Country As String) As String
            ' Arguments go in declared order, Reason then Country; Invoke maps them to this
            ' method's parameters by position, so reordering the array would swap the values sent.
            Dim results() As Object = Me.Invoke("UNInstalledSetup", New Object() {Reason, Country})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub UNInstalledSetupAsync(ByVal Reason As String, ByVal Country As String)
            ' Forwards both arguments unchanged, with Nothing as the user state.
            Me.UNInstalledSetupAsync(Reason, Country, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UNInstalledSetupAsync(ByVal Reason As String, ByVal Country As String, ByVal userState As Object)
            If (Me.UNInstalledSetupOperationCompleted Is Nothing) Then
                Me.UNInstalledSetupOperationCompleted = AddressOf Me.OnUNInstalledSetupOperationCompleted
            End If
            ' The array must keep the same order as in the synchronous call, Reason before
            ' Country.
            Me.InvokeAsync("UNInstalledSetup", New Object() {Reason, Country}, Me.UNInstalledSetupOperationCompleted, userState)
        End Sub
        
        Private Sub OnUNInstalledSetupOperationCompleted(ByVal arg As Object)
            ' Builds the typed event only when UNInstalledSetupCompleted has a subscriber.
            If (Not (Me.UNInstalledSetupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UNInstalledSetupCompleted(Me, New UNInstalledSetupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/InstalledSetup", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InstalledSetup() As String
            ' No parameters are sent; the reply's first value is returned as a String.
            Dim results() As Object = Me.Invoke("InstalledSetup", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub InstalledSetupAsync()
            Me.InstalledSetupAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub InstalledSetupAsync(ByVal userState As Object)
            ' Lazily creates and caches the InstalledSetup callback on the first asynchronous
            ' call.
            If (Me.InstalledSetupOperationCompleted Is Nothing) Then
                Me.InstalledSetupOperationCompleted = AddressOf Me.OnInstalledSetupOperationCompleted
            End If
            Me.InvokeAsync("InstalledSetup", New Object(-1) {}, Me.InstalledSetupOperationCompleted, userState)
        End Sub
        
        Private Sub OnInstalledSetupOperationCompleted(ByVal arg As Object)
            ' With no InstalledSetupCompleted subscriber the result is discarded.
            If (Not (Me.InstalledSetupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InstalledSetupCompleted(Me, New InstalledSetupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Installed", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Installed() As String
            ' Same pattern as the other parameterless operations: empty argument array, first
            ' result cast to String.
            Dim results() As Object = Me.Invoke("Installed", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub InstalledAsync()
            Me.InstalledAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub InstalledAsync(ByVal userState As Object)
            ' The callback is created on the first InstalledAsync call and reused after that.
            If (Me.InstalledOperationCompleted Is Nothing) Then
                Me.InstalledOperationCompleted = AddressOf Me.OnInstalledOperationCompleted
            End If
            Me.InvokeAsync("Installed", New Object(-1) {}, Me.InstalledOperationCompleted, userState)
        End Sub
        
        Private Sub OnInstalledOperationCompleted(ByVal arg As Object)
            ' Raises InstalledCompleted only when a handler is attached.
            If (Not (Me.InstalledCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InstalledCompleted(Me, New InstalledCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RegisterNow", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegisterNow(ByVal Name As String, ByVal HeardFrom As String, ByVal emailAdd As String, ByVal wishNews As String, ByVal CompanyName As String, ByVal Comments As String, ByVal YourFunction As String, ByVal Country As String) As String
            ' Eight values are passed in parameter order; this array and the method signature must
            ' change together if the operation's parameters change.
            Dim results() As Object = Me.Invoke("RegisterNow", New Object() {Name, HeardFrom, emailAdd, wishNews, CompanyName, Comments, YourFunction, Country})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RegisterNowAsync(ByVal Name As String, ByVal HeardFrom As String, ByVal emailAdd As String, ByVal wishNews As String, ByVal CompanyName As String, ByVal Comments As String, ByVal YourFunction As String, ByVal Country As String)
            ' Forwards all eight values with Nothing as the user state.
            Me.RegisterNowAsync(Name, HeardFrom, emailAdd, wishNews, CompanyName, Comments, YourFunction, Country, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RegisterNowAsync(ByVal Name As String, ByVal HeardFrom As String, ByVal emailAdd As String, ByVal wishNews As String, ByVal CompanyName As String, ByVal Comments As String, ByVal YourFunction As String, ByVal Country As String, ByVal userState As Object)
            If (Me.RegisterNowOperationCompleted Is Nothing) Then
                Me.RegisterNowOperationCompleted = AddressOf Me.OnRegisterNowOperationCompleted
            End If
            ' Same argument order as the synchronous call, with the cached callback and the
            ' caller's user state added.
            Me.InvokeAsync("RegisterNow", New Object() {Name, HeardFrom, emailAdd, wishNews, CompanyName, Comments, YourFunction, Country}, Me.RegisterNowOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegisterNowOperationCompleted(ByVal arg As Object)
            ' Wraps the completion into RegisterNowCompletedEventArgs only when a handler is
            ' attached.
            If (Not (Me.RegisterNowCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterNowCompleted(Me, New RegisterNowCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SendEmail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendEmail(ByVal password As String, ByVal FromEMail As String, ByVal FromName As String, ByVal ToEmail As String, ByVal ToName As String, ByVal Message As String) As String
            ' The password travels as an ordinary string parameter in the request, in declared
            ' order with the sender, recipient and message.
            Dim results() As Object = Me.Invoke("SendEmail", New Object() {password, FromEMail, FromName, ToEmail, ToName, Message})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SendEmailAsync(ByVal password As String, ByVal FromEMail As String, ByVal FromName As String, ByVal ToEmail As String, ByVal ToName As String, ByVal Message As String)
            ' Forwards all six values with Nothing as the user state.
            Me.SendEmailAsync(password, FromEMail, FromName, ToEmail, ToName, Message, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SendEmailAsync(ByVal password As String, ByVal FromEMail As String, ByVal FromName As String, ByVal ToEmail As String, ByVal ToName As String, ByVal Message As String, ByVal userState As Object)
            If (Me.SendEmailOperationCompleted Is Nothing) Then
                Me.SendEmailOperationCompleted = AddressOf Me.OnSendEmailOperationCompleted
            End If
            ' The callback is cached in SendEmailOperationCompleted after the first call; the
            ' argument order matches SendEmail.
            Me.InvokeAsync("SendEmail", New Object() {password, FromEMail, FromName, ToEmail, ToName, Message}, Me.SendEmailOperationCompleted, userState)
        End Sub
        
        Private Sub OnSendEmailOperationCompleted(ByVal arg As Object)
            ' Without a SendEmailCompleted subscriber the reply, and any failure, is not reported.
            If (Not (Me.SendEmailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendEmailCompleted(Me, New SendEmailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Exposes the base cancel under a public signature; the base class uses userState to
            ' find the pending call started with the same state object.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL names a service on this machine on port 1024 or above; the
        ''' constructor and the Url setter use it to switch default credentials on and off.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A string that is not an absolute URI makes this constructor throw
            ' UriFormatException, which then leaves the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Example: a localhost URL on port 8080 gives true; the same host with no port uses
            ' the scheme default, 80 for http, and gives false, as does port 8080 on any other
            ' host name, including a numeric loopback address.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestEmailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply values from the base class, kept by reference; element 0 is the operation's return
        ''' value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so code outside this assembly cannot create one; error, cancellation flag and
        ''' user state go to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws before the results are touched: a TargetInvocationException wrapping the
                ' call's error if it failed, or an InvalidOperationException if it was cancelled.
                Me.RaiseExceptionIfNecessary
                ' Read only after that check, since a failed or cancelled call need not have
                ' usable results.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SoftwareCheckCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the SoftwareCheck reply values; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result on a failed or cancelled call throws here rather than returning a
                ' value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UNInstalledSetupCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the UNInstalledSetup reply values; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows the call's failure or cancellation before any value is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InstalledSetupCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the InstalledSetup reply values; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows the call's failure or cancellation before any value is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InstalledCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the Installed reply values; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Handlers get the error by reading Result, which throws here when the call failed
                ' or was cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegisterNowCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the RegisterNow reply values; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows a failed or cancelled registration call instead of returning its
                ' result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SendEmailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the SendEmail reply values; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws on a failed or cancelled send, so a handler must read Result inside its
                ' own error handling.
                Me.RaiseExceptionIfNecessary
                ' Only reached after a successful call; the reply's first value is returned as a
                ' String.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
