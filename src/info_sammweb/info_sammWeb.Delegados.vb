' Handler signature run when the asynchronous f_str_pathReporte web-service call completes.
Namespace info_sammweb

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.8745")>  _
Public Delegate Sub f_str_pathReporteCompletedEventHandler(ByVal sender As Object, ByVal e As f_str_pathReporteCompletedEventArgs)

End Namespace
