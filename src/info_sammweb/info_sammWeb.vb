' Client proxy for the info_sammWeb SOAP service, which exposes one operation, f_str_pathReporte,
' returning a string. Callers either block on f_str_pathReporte or start f_str_pathReporteAsync
' and handle the f_str_pathReporteCompleted event, whose args expose the string through Result.
' The endpoint comes from application settings. The Url and UseDefaultCredentials overrides share
' one flag, so default credentials switch on for a local endpoint and switch off when the endpoint
' moves away from it, unless the caller set them explicitly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace info_sammweb
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.8745"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="info_sammWebSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class info_sammWeb
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first async call and reused afterwards.
        ''' </summary>
        Private f_str_pathReporteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials; the Url setter reads it to
        ''' decide whether it may turn default credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url goes through the shadowed setter, so the credential rule
            ' applies from the start.
            Me.Url = Global.sellario.My.MySettings.Default.sellario_WebServices_info_sammWeb
            ' For a localhost endpoint on port 1024 or higher, default credentials are enabled,
            ' but the flag stays false so a later non-local Url can undo it.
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
                ' Records the explicit choice so later Url changes leave the credentials alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event f_str_pathReporteCompleted As f_str_pathReporteCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/f_str_pathReporte", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function f_str_pathReporte(ByVal p_int_id As Integer, ByVal p_int_idReporte As Integer, ByVal p_str_eid As String) As String
            ' Invoke returns the response parts in order, and the single string return value is at
            ' index 0.
            Dim results() As Object = Me.Invoke("f_str_pathReporte", New Object() {p_int_id, p_int_idReporte, p_str_eid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub f_str_pathReporteAsync(ByVal p_int_id As Integer, ByVal p_int_idReporte As Integer, ByVal p_str_eid As String)
            Me.f_str_pathReporteAsync(p_int_id, p_int_idReporte, p_str_eid, Nothing)
        End Sub
        
        Public Overloads Sub f_str_pathReporteAsync(ByVal p_int_id As Integer, ByVal p_int_idReporte As Integer, ByVal p_str_eid As String, ByVal userState As Object)
            If (Me.f_str_pathReporteOperationCompleted Is Nothing) Then
                Me.f_str_pathReporteOperationCompleted = AddressOf Me.Onf_str_pathReporteOperationCompleted
            End If
            ' Completion is delivered through the cached callback, which receives the userState so
            ' callers can match concurrent requests.
            Me.InvokeAsync("f_str_pathReporte", New Object() {p_int_id, p_int_idReporte, p_str_eid}, Me.f_str_pathReporteOperationCompleted, userState)
        End Sub
        
        Private Sub Onf_str_pathReporteOperationCompleted(ByVal arg As Object)
            ' The event is raised only when a handler is attached.
            If (Not (Me.f_str_pathReporteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent f_str_pathReporteCompleted(Me, New f_str_pathReporteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Null or empty input counts as non-local, while a non-empty string that is not a valid
        ''' absolute URI makes the Uri constructor throw.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.8745"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class f_str_pathReporteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Holds the raw response array so Result can read the return value later.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so results is read only after a
                ' successful completion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
