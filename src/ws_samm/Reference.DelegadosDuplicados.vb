' Declares the handler signatures for the completion events of six asynchronous web-service proxy
' calls. Each delegate takes the sender and an event-args object named after the same call, which
' carries that call's outcome. A handler must match the signature exactly to subscribe to the
' matching Completed event.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Newtonsoft.Json

Namespace ws_samm

''' <summary>
''' The GeneratedCode attribute marks this declaration as produced by the System.Web.Services
''' tooling, so regenerating the proxy replaces it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub f_bol_IPExistenteCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_IPExistenteCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub f_bol_evaluarLicenciaCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_evaluarLicenciaCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub f_bol_instalacionPermitidaCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_instalacionPermitidaCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub f_bol_registrarInstalacionCompletedEventHandler(ByVal sender As Object, ByVal e As f_bol_registrarInstalacionCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub f_str_obtenerLlaveCompletedEventHandler(ByVal sender As Object, ByVal e As f_str_obtenerLlaveCompletedEventArgs)

''' <summary>
''' A handler reads the outcome of the call from the f_str_registrarLicenciaDemoCompletedEventArgs
''' instance it receives.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub f_str_registrarLicenciaDemoCompletedEventHandler(ByVal sender As Object, ByVal e As f_str_registrarLicenciaDemoCompletedEventArgs)
    
End Namespace
