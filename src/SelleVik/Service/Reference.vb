Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SelleVik.Service

    ''' <summary>
    ''' SOAP client for the licensing service. Each operation has a blocking form that returns the
    ''' reply text and an Async form whose result arrives through the matching Completed event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://licensing.example/")>
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Holds the callback that InvokeAsync gets for GetWebServiceVersion. It stays Nothing
        ''' until the first Async call, and after that the same delegate is reused. The base class
        ''' calls it with an InvokeCompletedEventArgs once a reply, a fault or a cancellation has
        ''' arrived.
        ''' </summary>
        Private GetWebServiceVersionOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Callback for ActivateTrial completions. ActivateTrialAsync fills it on first use and is
        ''' the only code that reads it.
        ''' </summary>
        Private ActivateTrialOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Callback for Activate completions. Each operation has its own field, so each reply is
        ''' sent to its own Completed event.
        ''' </summary>
        Private ActivateOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Callback for IsUpgradeAvailable completions, created on the first
        ''' IsUpgradeAvailableAsync call.
        ''' </summary>
        Private IsUpgradeAvailableOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Callback for UpgradeLocation completions, created on the first UpgradeLocationAsync
        ''' call.
        ''' </summary>
        Private UpgradeLocationOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Callback for SendMessage completions, created on the first SendMessageAsync call.
        ''' </summary>
        Private SendMessageOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Callback for TestSum completions, created on the first TestSumAsync call.
        ''' </summary>
        Private TestSumOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' This is True once the caller has chosen UseDefaultCredentials, or when the endpoint was
        ''' not local at construction. The Url setter relies on it.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Builds a client for the endpoint named in settings without sending any request, so an
        ''' unreachable address only shows up on the first call. An address that is not an absolute
        ''' URI is different: the local-address check below throws during construction.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' The endpoint address is read from application settings, so it can be changed without
            ' rebuilding.
            Me.Url = My.MySettings.Default.SolmeMex_SelleVik_Service_Service
            ' For a local endpoint, default credentials are switched on but recorded as not chosen
            ' explicitly, so a later Url change may switch them off again. For any other endpoint,
            ' the flag is set to True, which stops the Url setter from ever touching credentials.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through the shadowed setter below, which sets
                ' useDefaultCredentialsSetExplicitly to True. That is why the next line must come
                ' after it. If the two lines were swapped, the flag would end up True, and a later
                ' move to a remote Url would leave default credentials on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Nothing in this class ever sets the flag back to False. From here on, the Url
                ' setter leaves credentials alone for the lifetime of this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows hides the base Url rather than overriding it. This logic therefore runs only
        ''' through a reference typed as Service. A caller holding the object as
        ''' SoapHttpClientProtocol reaches the base setter directly and skips the credential check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' This runs before the new value is stored, so MyBase.Url is still the old
                ' address. Default credentials are turned off only when three things hold: the old
                ' address was local, the credentials were switched on automatically rather than by
                ' the caller, and the new address is not local. A caller's own choice is never
                ' overridden.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true) _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false)) _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' MyBase is written here, not Me.UseDefaultCredentials, so the flag stays
                    ' False. Going through Me would mark the choice as explicit and stop later
                    ' address changes from being handled. Example: old address is localhost port
                    ' 8080, new address is another host, flag is False. All three tests pass, so
                    ' credentials go off. The setter never switches them back on, so returning to
                    ' a local address later leaves them off.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new value is stored last so the check above can still read the previous
                ' address from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Like Url, this hides the base member. Setting credentials through a base-typed reference
        ''' changes them without setting the flag, so the Url setter may still clear them later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Setting this property, even to its current value, counts as an explicit choice.
                ' After that, changing Url no longer alters credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Raised only from OnGetWebServiceVersionOperationCompleted. The blocking
        ''' GetWebServiceVersion never raises it. Handlers run wherever the base class posts the
        ''' callback, normally the synchronization context that was current when the Async call was
        ''' made.
        ''' </summary>
        Public Event GetWebServiceVersionCompleted As GetWebServiceVersionCompletedEventHandler

        ''' <summary>
        ''' Raised once for each finished ActivateTrialAsync call. It carries that call's userState
        ''' back, so a handler can tell overlapping calls apart.
        ''' </summary>
        Public Event ActivateTrialCompleted As ActivateTrialCompletedEventHandler

        ''' <summary>
        ''' Raised once for each finished ActivateAsync call. When the call failed, Error is set and
        ''' Result is not usable.
        ''' </summary>
        Public Event ActivateCompleted As ActivateCompletedEventHandler

        ''' <summary>
        ''' Raised once for each finished IsUpgradeAvailableAsync call, only when a handler is
        ''' attached.
        ''' </summary>
        Public Event IsUpgradeAvailableCompleted As IsUpgradeAvailableCompletedEventHandler

        ''' <summary>
        ''' Raised once for each finished UpgradeLocationAsync call, only when a handler is
        ''' attached.
        ''' </summary>
        Public Event UpgradeLocationCompleted As UpgradeLocationCompletedEventHandler

        ''' <summary>
        ''' Raised once for each finished SendMessageAsync call, only when a handler is attached.
        ''' </summary>
        Public Event SendMessageCompleted As SendMessageCompletedEventHandler

        ''' <summary>
        ''' Raised once for each finished TestSumAsync call, only when a handler is attached.
        ''' </summary>
        Public Event TestSumCompleted As TestSumCompletedEventHandler

        ''' <summary>
        ''' The SOAP action and namespaces must match the server exactly. Parameters are sent as
        ''' literal, wrapped elements named after the method.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/GetWebServiceVersion", RequestNamespace:="http://licensing.example/", ResponseNamespace:="http://licensing.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function GetWebServiceVersion() As String
            ' New Object(-1) {} is a zero-length argument array, since this operation takes no
            ' parameters. The reply value is the first element of the results.
            Dim results() As Object = Me.Invoke("GetWebServiceVersion", New Object(-1) {})
            ' By this point Invoke has already thrown for any transport error or SOAP fault, so
            ' the array holds the deserialized reply. CType is needed because the array is typed
            ' Object.
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Sends Nothing as userState. Without a distinct state object, CancelAsync has no way to
        ''' single out this call from others pending on the same instance.
        ''' </summary>
        Public Overloads Sub GetWebServiceVersionAsync()
            Me.GetWebServiceVersionAsync(Nothing)
        End Sub

        Public Overloads Sub GetWebServiceVersionAsync(ByVal userState As Object)
            ' The completion delegate is created on first use and reused for every later call on
            ' this instance.
            If (Me.GetWebServiceVersionOperationCompleted Is Nothing) Then
                Me.GetWebServiceVersionOperationCompleted = AddressOf Me.OnGetWebServiceVersionOperationCompleted
            End If
            ' Returns at once while the request runs in the background. The outcome, including any
            ' failure, comes back through the callback.
            Me.InvokeAsync("GetWebServiceVersion", New Object(-1) {}, Me.GetWebServiceVersionOperationCompleted, userState)
        End Sub

        Private Sub OnGetWebServiceVersionOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the result is dropped, and so is any error or
            ' cancellation.
            If (Not (Me.GetWebServiceVersionCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes an InvokeCompletedEventArgs here, carrying the results,
                ' error, cancel flag and caller state.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array is passed on by reference, so the event argument's Result
                ' reads the same element 0 that the blocking form returns.
                RaiseEvent GetWebServiceVersionCompleted(Me, New GetWebServiceVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends the license text as the only parameter and returns the reply text unchanged. This
        ''' class does not read or check the reply, so its meaning lies with the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/ActivateTrial", RequestNamespace:="http://licensing.example/", ResponseNamespace:="http://licensing.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function ActivateTrial(ByVal license As String) As String
            ' The argument array is matched to this method's parameters by position, so its order
            ' must follow the signature.
            Dim results() As Object = Me.Invoke("ActivateTrial", New Object() {license})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Form without a state object. The outcome is visible only through ActivateTrialCompleted.
        ''' </summary>
        Public Overloads Sub ActivateTrialAsync(ByVal license As String)
            Me.ActivateTrialAsync(license, Nothing)
        End Sub

        ''' <summary>
        ''' Same pattern as GetWebServiceVersionAsync: create the callback lazily, then call
        ''' InvokeAsync with the license packed in a one-element argument array.
        ''' </summary>
        Public Overloads Sub ActivateTrialAsync(ByVal license As String, ByVal userState As Object)
            If (Me.ActivateTrialOperationCompleted Is Nothing) Then
                Me.ActivateTrialOperationCompleted = AddressOf Me.OnActivateTrialOperationCompleted
            End If
            Me.InvokeAsync("ActivateTrial", New Object() {license}, Me.ActivateTrialOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Same dispatch as the GetWebServiceVersion callback, but it raises
        ''' ActivateTrialCompleted. With no handler attached, a failed activation goes unnoticed.
        ''' </summary>
        Private Sub OnActivateTrialOperationCompleted(ByVal arg As Object)
            If (Not (Me.ActivateTrialCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ActivateTrialCompleted(Me, New ActivateTrialCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same shape as ActivateTrial. On the wire, the two differ only in SOAP action and wrapper
        ''' element name, so the choice of method alone decides which operation the server receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/Activate", RequestNamespace:="http://licensing.example/", ResponseNamespace:="http://licensing.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function Activate(ByVal license As String) As String
            Dim results() As Object = Me.Invoke("Activate", New Object() {license})
            Return CType(results(0), String)
        End Function

        Public Overloads Sub ActivateAsync(ByVal license As String)
            Me.ActivateAsync(license, Nothing)
        End Sub

        ''' <summary>
        ''' Packs the license the same way as the blocking Activate, so both forms send identical
        ''' request bodies.
        ''' </summary>
        Public Overloads Sub ActivateAsync(ByVal license As String, ByVal userState As Object)
            If (Me.ActivateOperationCompleted Is Nothing) Then
                Me.ActivateOperationCompleted = AddressOf Me.OnActivateOperationCompleted
            End If
            Me.InvokeAsync("Activate", New Object() {license}, Me.ActivateOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Forwards the completion data to ActivateCompleted unchanged; this method does not look
        ''' at the reply.
        ''' </summary>
        Private Sub OnActivateOperationCompleted(ByVal arg As Object)
            If (Not (Me.ActivateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ActivateCompleted(Me, New ActivateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The answer comes back as text rather than a Boolean, so the caller must compare or parse
        ''' it. Name comes before version in the argument array, matching the parameter order.
        ''' Swapping them would send each value under the other's element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/IsUpgradeAvailable", RequestNamespace:="http://licensing.example/", ResponseNamespace:="http://licensing.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function IsUpgradeAvailable(ByVal addInName As String, ByVal addInVersion As String) As String
            Dim results() As Object = Me.Invoke("IsUpgradeAvailable", New Object() {addInName, addInVersion})
            Return CType(results(0), String)
        End Function

        Public Overloads Sub IsUpgradeAvailableAsync(ByVal addInName As String, ByVal addInVersion As String)
            Me.IsUpgradeAvailableAsync(addInName, addInVersion, Nothing)
        End Sub

        Public Overloads Sub IsUpgradeAvailableAsync(ByVal addInName As String, ByVal addInVersion As String, ByVal userState As Object)
            If (Me.IsUpgradeAvailableOperationCompleted Is Nothing) Then
                Me.IsUpgradeAvailableOperationCompleted = AddressOf Me.OnIsUpgradeAvailableOperationCompleted
            End If
            ' Uses the same two values in the same order as the blocking form.
            Me.InvokeAsync("IsUpgradeAvailable", New Object() {addInName, addInVersion}, Me.IsUpgradeAvailableOperationCompleted, userState)
        End Sub

        Private Sub OnIsUpgradeAvailableOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsUpgradeAvailableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsUpgradeAvailableCompleted(Me, New IsUpgradeAvailableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes only the add-in name, with no version. The returned text is passed on without any
        ''' check of its content or format.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/UpgradeLocation", RequestNamespace:="http://licensing.example/", ResponseNamespace:="http://licensing.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function UpgradeLocation(ByVal addInName As String) As String
            Dim results() As Object = Me.Invoke("UpgradeLocation", New Object() {addInName})
            Return CType(results(0), String)
        End Function

        Public Overloads Sub UpgradeLocationAsync(ByVal addInName As String)
            Me.UpgradeLocationAsync(addInName, Nothing)
        End Sub

        Public Overloads Sub UpgradeLocationAsync(ByVal addInName As String, ByVal userState As Object)
            If (Me.UpgradeLocationOperationCompleted Is Nothing) Then
                Me.UpgradeLocationOperationCompleted = AddressOf Me.OnUpgradeLocationOperationCompleted
            End If
            ' Packs the name alone, matching the single parameter of the blocking form.
            Me.InvokeAsync("UpgradeLocation", New Object() {addInName}, Me.UpgradeLocationOperationCompleted, userState)
        End Sub

        Private Sub OnUpgradeLocationOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpgradeLocationCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpgradeLocationCompleted(Me, New UpgradeLocationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The reply is returned as text with no interpretation here. Any meaning of cmd and its
        ''' two messages is decided by the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/SendMessage", RequestNamespace:="http://licensing.example/", ResponseNamespace:="http://licensing.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function SendMessage(ByVal cmd As String, ByVal msg1 As String, ByVal msg2 As String) As String
            Dim results() As Object = Me.Invoke("SendMessage", New Object() {cmd, msg1, msg2})
            Return CType(results(0), String)
        End Function

        Public Overloads Sub SendMessageAsync(ByVal cmd As String, ByVal msg1 As String, ByVal msg2 As String)
            Me.SendMessageAsync(cmd, msg1, msg2, Nothing)
        End Sub

        Public Overloads Sub SendMessageAsync(ByVal cmd As String, ByVal msg1 As String, ByVal msg2 As String, ByVal userState As Object)
            If (Me.SendMessageOperationCompleted Is Nothing) Then
                Me.SendMessageOperationCompleted = AddressOf Me.OnSendMessageOperationCompleted
            End If
            ' As in the blocking form, the array order is cmd, msg1, msg2, and it must stay in
            ' step with the signature.
            Me.InvokeAsync("SendMessage", New Object() {cmd, msg1, msg2}, Me.SendMessageOperationCompleted, userState)
        End Sub

        Private Sub OnSendMessageOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendMessageCompleted(Me, New SendMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The two Integers are boxed into the Object array. Nothing here adds them, so any range
        ''' limit or overflow in the sum is left to the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licensing.example/TestSum", RequestNamespace:="http://licensing.example/", ResponseNamespace:="http://licensing.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function TestSum(ByVal number1 As Integer, ByVal number2 As Integer) As String
            ' The reply comes back as text, not as a number, so callers compare it as a string.
            Dim results() As Object = Me.Invoke("TestSum", New Object() {number1, number2})
            Return CType(results(0), String)
        End Function

        Public Overloads Sub TestSumAsync(ByVal number1 As Integer, ByVal number2 As Integer)
            Me.TestSumAsync(number1, number2, Nothing)
        End Sub

        Public Overloads Sub TestSumAsync(ByVal number1 As Integer, ByVal number2 As Integer, ByVal userState As Object)
            If (Me.TestSumOperationCompleted Is Nothing) Then
                Me.TestSumOperationCompleted = AddressOf Me.OnTestSumOperationCompleted
            End If
            ' Boxes the two Integers in parameter order, as the blocking form does.
            Me.InvokeAsync("TestSum", New Object() {number1, number2}, Me.TestSumOperationCompleted, userState)
        End Sub

        Private Sub OnTestSumOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestSumCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestSumCompleted(Me, New TestSumCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' userState identifies which pending call to cancel. It must be the same object passed to
        ''' the Async method.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' If the cancelled call still reaches its callback, Cancelled is set on the event
            ' arguments, and reading Result then throws.
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Treats an address as local only when both tests pass: the host is localhost, compared
        ''' without regard to case, and the port is 1024 or more.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null or empty URL counts as not local. Any other value must be an absolute URI,
            ' because New Uri throws on a relative or malformed one. That exception would surface
            ' from the constructor or from the Url setter.
            If ((url Is Nothing) _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Parsing supplies a port even when the address leaves it out. An http address with no
            ' port gets 80.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024) _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' Carries the outcome of one GetWebServiceVersionAsync call to handlers. The base class holds
    ''' Error, Cancelled and UserState, and this class adds the reply array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class GetWebServiceVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The array from the completion data, kept as received. Result reads only its first
        ''' element.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Only code in this assembly can build these arguments, from the completion data of a
        ''' finished call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception,
                       ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base keeps the exception, cancel flag and state, which RaiseExceptionIfNecessary
            ' checks before Result hands out anything.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' This throws if the call failed or was cancelled, so Result must be read only
                ' after checking Error and Cancelled, or inside a handler ready for the exception.
                Me.RaiseExceptionIfNecessary
                ' Element 0 holds the reply text, the same value the blocking form returns.
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries the outcome of one ActivateTrialAsync call, pairing the reply array with the base
    ''' class's Error, Cancelled and UserState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class ActivateTrialCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Reply array from the finished call, stored by reference.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception,
                       ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the array as passed; nothing here checks that it has an element 0.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' This throws if the call failed or was cancelled. A caller that ignores Error
                ' will meet that exception here instead of the reply.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The sender is the Service instance that raised the event, because every RaiseEvent passes
    ''' Me.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub GetWebServiceVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetWebServiceVersionCompletedEventArgs)

    ''' <summary>
    ''' Signature for ActivateTrialCompleted handlers; sender is again the raising Service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub ActivateTrialCompletedEventHandler(ByVal sender As Object, ByVal e As ActivateTrialCompletedEventArgs)

    ''' <summary>
    ''' Signature for ActivateCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub ActivateCompletedEventHandler(ByVal sender As Object, ByVal e As ActivateCompletedEventArgs)

    ''' <summary>
    ''' Signature for IsUpgradeAvailableCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub IsUpgradeAvailableCompletedEventHandler(ByVal sender As Object, ByVal e As IsUpgradeAvailableCompletedEventArgs)

    ''' <summary>
    ''' Signature for UpgradeLocationCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub UpgradeLocationCompletedEventHandler(ByVal sender As Object, ByVal e As UpgradeLocationCompletedEventArgs)

    ''' <summary>
    ''' Signature for SendMessageCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub SendMessageCompletedEventHandler(ByVal sender As Object, ByVal e As SendMessageCompletedEventArgs)

    ''' <summary>
    ''' Signature for TestSumCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub TestSumCompletedEventHandler(ByVal sender As Object, ByVal e As TestSumCompletedEventArgs)

    ''' <summary>
    ''' Carries the outcome of one ActivateAsync call, pairing its reply array with the base class's
    ''' completion state.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class ActivateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception,
                       ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the array reference for Result to read later.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' A failure surfaces as a TargetInvocationException with the original exception
                ' inside it, and a cancellation as an InvalidOperationException.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries the outcome of one IsUpgradeAvailableAsync call; the reply remains text for the
    ''' handler to interpret.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class IsUpgradeAvailableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception,
                       ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws before the reply is read when the call failed or was cancelled; otherwise
                ' element 0 is returned.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries the outcome of one UpgradeLocationAsync call along with the base class's completion
    ''' state.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class UpgradeLocationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception,
                       ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Same guard as the other Result properties: failure or cancellation throws here
                ' instead of returning text.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries the outcome of one SendMessageAsync call along with the base class's completion
    ''' state.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class SendMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception,
                       ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws on failure or cancellation, so a handler should check Error and Cancelled
                ' first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries the outcome of one TestSumAsync call. Result is text, not the Integer sum.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class TestSumCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception,
                       ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws on failure or cancellation; otherwise it returns the reply text from
                ' element 0.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

End Namespace
