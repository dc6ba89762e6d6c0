' Calls six operations of a remote SOAP web service, each offered as a blocking function, a pair
' of Async overloads and a private callback that raises a matching Completed event. Every call
' goes through SoapHttpClientProtocol.Invoke or InvokeAsync, which serialize the argument array
' and send it to Url, read at construction from the application's settings. Async outcomes reach
' handlers in per-operation event-args classes whose Result rethrows failure or cancellation
' before casting. Url and UseDefaultCredentials share one flag that decides whether leaving a
' localhost endpoint also drops default credentials.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ws_samm
    
    ''' <summary>
    ''' The string passed to Invoke or InvokeAsync must match the name of the attributed function,
    ''' because the base class looks up the SOAP metadata by that name. In the wrapped style,
    ''' parameter names become the XML element names of the request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_sammSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ws_samm
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks, one per operation, are created on the first async call and reused
        ''' after that, so each later call passes the same delegate to InvokeAsync.
        ''' </summary>
        Private f_bol_IPExistenteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private f_str_registrarLicenciaDemoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private f_bol_registrarInstalacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private f_bol_instalacionPermitidaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private f_str_obtenerLlaveOperationCompleted As System.Threading.SendOrPostCallback
        
        Private f_bol_evaluarLicenciaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has set UseDefaultCredentials, or when the constructor's URL is not
        ''' local. While it is False, the Url setter may switch default credentials off when the
        ''' endpoint moves away from localhost.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowed setter while the base URL is still unset,
            ' so that setter's local check sees Nothing and leaves the credentials alone.
            Me.Url = Global.sellario.My.MySettings.Default.sellario_ws_samm_validacion
            ' A localhost endpoint on port 1024 or above gets default credentials. Writing the
            ' property sets the flag to True, so the flag must be reset to False afterwards to
            ' record that this choice came from here and not from a caller.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Any other URL counts as an explicit choice, so a later Url change never touches
                ' the credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that moving away from a local endpoint also clears the default
        ''' credentials the constructor turned on. Example: built with a URL on localhost port 8080
        ''' and then pointed at a remote host, UseDefaultCredentials becomes False. If the caller
        ''' had set UseDefaultCredentials in between, it stays as set.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any write, even of the current value, marks the choice as explicit, which stops the Url
        ''' setter from overriding it later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is posted through the synchronization context captured when the
        ''' Async call started. It fires once per call, including failed or cancelled calls, so
        ''' handlers should check Error and Cancelled before reading Result.
        ''' </summary>
        Public Event f_bol_IPExistenteCompleted As f_bol_IPExistenteCompletedEventHandler
        
        Public Event f_str_registrarLicenciaDemoCompleted As f_str_registrarLicenciaDemoCompletedEventHandler
        
        Public Event f_bol_registrarInstalacionCompleted As f_bol_registrarInstalacionCompletedEventHandler
        
        Public Event f_bol_instalacionPermitidaCompleted As f_bol_instalacionPermitidaCompletedEventHandler
        
        Public Event f_str_obtenerLlaveCompleted As f_str_obtenerLlaveCompletedEventHandler
        
        Public Event f_bol_evaluarLicenciaCompleted As f_bol_evaluarLicenciaCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/f_bol_IPExistente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function f_bol_IPExistente(ByVal p_str_IP As String) As Boolean
            ' Invoke blocks until the response arrives. A SOAP fault or transport error surfaces
            ' as an exception here, not as a return value. results(0) holds the single return
            ' value.
            Dim results() As Object = Me.Invoke("f_bol_IPExistente", New Object() {p_str_IP})
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the call with no user state. The outcome arrives only through
        ''' f_bol_IPExistenteCompleted.
        ''' </summary>
        Public Overloads Sub f_bol_IPExistenteAsync(ByVal p_str_IP As String)
            Me.f_bol_IPExistenteAsync(p_str_IP, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState comes back in the event args and is the key CancelAsync uses to find this
        ''' call. Give each concurrent call a distinct object if calls must be told apart or
        ''' cancelled.
        ''' </summary>
        Public Overloads Sub f_bol_IPExistenteAsync(ByVal p_str_IP As String, ByVal userState As Object)
            If (Me.f_bol_IPExistenteOperationCompleted Is Nothing) Then
                Me.f_bol_IPExistenteOperationCompleted = AddressOf Me.Onf_bol_IPExistenteOperationCompleted
            End If
            Me.InvokeAsync("f_bol_IPExistente", New Object() {p_str_IP}, Me.f_bol_IPExistenteOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when InvokeAsync finishes. If nothing is subscribed, the event's backing field is
        ''' Nothing and the outcome, including any error, is dropped silently.
        ''' </summary>
        Private Sub Onf_bol_IPExistenteOperationCompleted(ByVal arg As Object)
            If (Not (Me.f_bol_IPExistenteCompletedEvent) Is Nothing) Then
                ' arg is the InvokeCompletedEventArgs built by the base class. Its parts are
                ' copied into the typed args so that handlers get a Result of the operation's
                ' type.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent f_bol_IPExistenteCompleted(Me, New f_bol_IPExistenteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/f_str_registrarLicenciaDemo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function f_str_registrarLicenciaDemo(ByVal p_str_razonSocial As String, ByVal p_str_nombre As String, ByVal p_str_nit As String, ByVal p_str_telefono As String, ByVal p_str_tipoUsuario As String, ByVal p_str_pais As String, ByVal p_str_ciudad As String, ByVal p_str_correo As String, ByVal p_str_interes As String, ByVal p_str_IP As String, ByVal p_str_serial As String, ByVal p_str_llave As String, ByVal p_str_catalogo As String) As String
            ' The array must list all thirteen arguments in the same order as the parameters,
            ' because they are serialized positionally into the request elements.
            Dim results() As Object = Me.Invoke("f_str_registrarLicenciaDemo", New Object() {p_str_razonSocial, p_str_nombre, p_str_nit, p_str_telefono, p_str_tipoUsuario, p_str_pais, p_str_ciudad, p_str_correo, p_str_interes, p_str_IP, p_str_serial, p_str_llave, p_str_catalogo})
            ' A Nothing reply stays Nothing after the cast, so callers should not assume a
            ' non-empty string.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub f_str_registrarLicenciaDemoAsync(ByVal p_str_razonSocial As String, ByVal p_str_nombre As String, ByVal p_str_nit As String, ByVal p_str_telefono As String, ByVal p_str_tipoUsuario As String, ByVal p_str_pais As String, ByVal p_str_ciudad As String, ByVal p_str_correo As String, ByVal p_str_interes As String, ByVal p_str_IP As String, ByVal p_str_serial As String, ByVal p_str_llave As String, ByVal p_str_catalogo As String)
            Me.f_str_registrarLicenciaDemoAsync(p_str_razonSocial, p_str_nombre, p_str_nit, p_str_telefono, p_str_tipoUsuario, p_str_pais, p_str_ciudad, p_str_correo, p_str_interes, p_str_IP, p_str_serial, p_str_llave, p_str_catalogo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same flow as the other Async overloads: the delegate is created once, and then all
        ''' thirteen values plus userState are handed to InvokeAsync.
        ''' </summary>
        Public Overloads Sub f_str_registrarLicenciaDemoAsync(ByVal p_str_razonSocial As String, ByVal p_str_nombre As String, ByVal p_str_nit As String, ByVal p_str_telefono As String, ByVal p_str_tipoUsuario As String, ByVal p_str_pais As String, ByVal p_str_ciudad As String, ByVal p_str_correo As String, ByVal p_str_interes As String, ByVal p_str_IP As String, ByVal p_str_serial As String, ByVal p_str_llave As String, ByVal p_str_catalogo As String, ByVal userState As Object)
            If (Me.f_str_registrarLicenciaDemoOperationCompleted Is Nothing) Then
                Me.f_str_registrarLicenciaDemoOperationCompleted = AddressOf Me.Onf_str_registrarLicenciaDemoOperationCompleted
            End If
            Me.InvokeAsync("f_str_registrarLicenciaDemo", New Object() {p_str_razonSocial, p_str_nombre, p_str_nit, p_str_telefono, p_str_tipoUsuario, p_str_pais, p_str_ciudad, p_str_correo, p_str_interes, p_str_IP, p_str_serial, p_str_llave, p_str_catalogo}, Me.f_str_registrarLicenciaDemoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Drops the outcome when no handler is attached to f_str_registrarLicenciaDemoCompleted.
        ''' </summary>
        Private Sub Onf_str_registrarLicenciaDemoOperationCompleted(ByVal arg As Object)
            If (Not (Me.f_str_registrarLicenciaDemoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent f_str_registrarLicenciaDemoCompleted(Me, New f_str_registrarLicenciaDemoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/f_bol_registrarInstalacion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function f_bol_registrarInstalacion(ByVal p_str_serial As String) As Boolean
            ' Same single-argument pattern as f_bol_IPExistente, with the serial as the only
            ' request element.
            Dim results() As Object = Me.Invoke("f_bol_registrarInstalacion", New Object() {p_str_serial})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub f_bol_registrarInstalacionAsync(ByVal p_str_serial As String)
            Me.f_bol_registrarInstalacionAsync(p_str_serial, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState has the same role as in the other Async overloads: it is echoed in the event
        ''' args and used as the cancel key.
        ''' </summary>
        Public Overloads Sub f_bol_registrarInstalacionAsync(ByVal p_str_serial As String, ByVal userState As Object)
            If (Me.f_bol_registrarInstalacionOperationCompleted Is Nothing) Then
                Me.f_bol_registrarInstalacionOperationCompleted = AddressOf Me.Onf_bol_registrarInstalacionOperationCompleted
            End If
            Me.InvokeAsync("f_bol_registrarInstalacion", New Object() {p_str_serial}, Me.f_bol_registrarInstalacionOperationCompleted, userState)
        End Sub
        
        Private Sub Onf_bol_registrarInstalacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.f_bol_registrarInstalacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent f_bol_registrarInstalacionCompleted(Me, New f_bol_registrarInstalacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/f_bol_instalacionPermitida", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function f_bol_instalacionPermitida(ByVal p_str_serial As String) As Boolean
            ' Sends only the serial and casts the first result element to Boolean.
            Dim results() As Object = Me.Invoke("f_bol_instalacionPermitida", New Object() {p_str_serial})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub f_bol_instalacionPermitidaAsync(ByVal p_str_serial As String)
            Me.f_bol_instalacionPermitidaAsync(p_str_serial, Nothing)
        End Sub
        
        ''' <summary>
        ''' Reuses the cached f_bol_instalacionPermitidaOperationCompleted delegate after its first
        ''' creation.
        ''' </summary>
        Public Overloads Sub f_bol_instalacionPermitidaAsync(ByVal p_str_serial As String, ByVal userState As Object)
            If (Me.f_bol_instalacionPermitidaOperationCompleted Is Nothing) Then
                Me.f_bol_instalacionPermitidaOperationCompleted = AddressOf Me.Onf_bol_instalacionPermitidaOperationCompleted
            End If
            Me.InvokeAsync("f_bol_instalacionPermitida", New Object() {p_str_serial}, Me.f_bol_instalacionPermitidaOperationCompleted, userState)
        End Sub
        
        Private Sub Onf_bol_instalacionPermitidaOperationCompleted(ByVal arg As Object)
            If (Not (Me.f_bol_instalacionPermitidaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent f_bol_instalacionPermitidaCompleted(Me, New f_bol_instalacionPermitidaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/f_str_obtenerLlave", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function f_str_obtenerLlave(ByVal p_str_serial As String) As String
            ' Returns the string from the first result element, which is Nothing if the reply
            ' carried Nothing.
            Dim results() As Object = Me.Invoke("f_str_obtenerLlave", New Object() {p_str_serial})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub f_str_obtenerLlaveAsync(ByVal p_str_serial As String)
            Me.f_str_obtenerLlaveAsync(p_str_serial, Nothing)
        End Sub
        
        ''' <summary>
        ''' Completion is reported through f_str_obtenerLlaveCompleted, whose Result is a String.
        ''' </summary>
        Public Overloads Sub f_str_obtenerLlaveAsync(ByVal p_str_serial As String, ByVal userState As Object)
            If (Me.f_str_obtenerLlaveOperationCompleted Is Nothing) Then
                Me.f_str_obtenerLlaveOperationCompleted = AddressOf Me.Onf_str_obtenerLlaveOperationCompleted
            End If
            Me.InvokeAsync("f_str_obtenerLlave", New Object() {p_str_serial}, Me.f_str_obtenerLlaveOperationCompleted, userState)
        End Sub
        
        Private Sub Onf_str_obtenerLlaveOperationCompleted(ByVal arg As Object)
            If (Not (Me.f_str_obtenerLlaveCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent f_str_obtenerLlaveCompleted(Me, New f_str_obtenerLlaveCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/f_bol_evaluarLicencia", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function f_bol_evaluarLicencia(ByVal p_strV() As String) As Boolean
            ' p_strV is wrapped as one element of a new Object array. Passing the String array
            ' directly would, through array covariance, make each string a separate argument and
            ' mismatch the single p_strV parameter.
            Dim results() As Object = Me.Invoke("f_bol_evaluarLicencia", New Object() {p_strV})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub f_bol_evaluarLicenciaAsync(ByVal p_strV() As String)
            Me.f_bol_evaluarLicenciaAsync(p_strV, Nothing)
        End Sub
        
        Public Overloads Sub f_bol_evaluarLicenciaAsync(ByVal p_strV() As String, ByVal userState As Object)
            If (Me.f_bol_evaluarLicenciaOperationCompleted Is Nothing) Then
                Me.f_bol_evaluarLicenciaOperationCompleted = AddressOf Me.Onf_bol_evaluarLicenciaOperationCompleted
            End If
            ' The same wrapping applies here, so the whole array travels as one argument.
            Me.InvokeAsync("f_bol_evaluarLicencia", New Object() {p_strV}, Me.f_bol_evaluarLicenciaOperationCompleted, userState)
        End Sub
        
        Private Sub Onf_bol_evaluarLicenciaOperationCompleted(ByVal arg As Object)
            If (Not (Me.f_bol_evaluarLicenciaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent f_bol_evaluarLicenciaCompleted(Me, New f_bol_evaluarLicenciaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base CancelAsync is protected, and this shadow makes it callable from outside. The
        ''' matching Completed event still fires for the cancelled call, reporting Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing URL returns False before any parsing, which is what the constructor's
            ' first Url assignment relies on.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw UriFormatException,
            ' which escapes from the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Handler signature for f_bol_IPExistenteCompleted. The same delegate shape repeats for each
    ''' operation below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub f_bol_IPExistenteCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_IPExistenteCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the outcome of one async call. results keeps the raw response array and is read only
    ''' through Result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Class f_bol_IPExistenteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's callbacks, constructs these
        ''' args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws if the call failed, wrapping Error in a TargetInvocationException, or if
                ' it was cancelled, with an InvalidOperationException. results(0) is therefore
                ' read only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub f_str_registrarLicenciaDemoCompletedEventHandler(ByVal sender As Object, ByVal e As f_str_registrarLicenciaDemoCompletedEventArgs)
    
    ''' <summary>
    ''' Same structure as f_bol_IPExistenteCompletedEventArgs, but Result is a String.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Class f_str_registrarLicenciaDemoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Check Error and Cancelled first when reading inside a handler, because this line
                ' throws for either.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub f_bol_registrarInstalacionCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_registrarInstalacionCompletedEventArgs)
    
    ''' <summary>
    ''' Holds the f_bol_registrarInstalacion outcome, and its Result casts the first element to
    ''' Boolean.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Class f_bol_registrarInstalacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub f_bol_instalacionPermitidaCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_instalacionPermitidaCompletedEventArgs)
    
    ''' <summary>
    ''' Holds the f_bol_instalacionPermitida outcome, and its Result guards and casts like the
    ''' classes above.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Class f_bol_instalacionPermitidaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub f_str_obtenerLlaveCompletedEventHandler(ByVal sender As Object, ByVal e As f_str_obtenerLlaveCompletedEventArgs)
    
    ''' <summary>
    ''' Holds the f_str_obtenerLlave outcome, and its Result returns the first element as a String.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Class f_str_obtenerLlaveCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub f_bol_evaluarLicenciaCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_evaluarLicenciaCompletedEventArgs)
    
    ''' <summary>
    ''' Holds the f_bol_evaluarLicencia outcome. Only the Boolean reply is kept, not the array that
    ''' was sent.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Class f_bol_evaluarLicenciaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws on error or cancellation before the cast, like every Result property in
                ' this file.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
End Namespace
