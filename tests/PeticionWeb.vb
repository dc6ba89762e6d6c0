Imports System.IO
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Una petición de ASP.NET para los trabajos que corren dentro de una página (MapPath, Request):
''' el sitio vive en una carpeta temporal y la página pedida es /forms/pagina/pagina.aspx, de modo
''' que "../../archivos/temp/" queda en &lt;sitio&gt;/archivos/temp/.
''' </summary>
Public Class PeticionWeb
    Inherits SimpleWorkerRequest

    Public Shared ReadOnly Property CarpetaSitio As String = Path.Combine(Path.GetTempPath(), "sellario_sitio_" & (AppDomain.CurrentDomain.BaseDirectory.GetHashCode() And &H7FFFFFFF)) & Path.DirectorySeparatorChar

    Private ReadOnly m_str_ruta As String
    Private ReadOnly m_int_puerto As Integer

    Private Sub New(ByVal p_str_ruta As String, ByVal p_int_puerto As Integer)
        MyBase.New(p_str_ruta.TrimStart("/"c), "", New StringWriter())
        m_str_ruta = p_str_ruta
        m_int_puerto = p_int_puerto
    End Sub

    ''' <summary>Deja HttpContext.Current en una petición a 127.0.0.1:puerto.</summary>
    Public Shared Sub s_iniciar(Optional ByVal p_int_puerto As Integer = 80)
        Directory.CreateDirectory(CarpetaSitio & "archivos" & Path.DirectorySeparatorChar & "temp")
        ' Dentro de una petición la configuración es el web.config del sitio: el del programa de pruebas.
        File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, CarpetaSitio & "web.config", True)
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
        AppDomain.CurrentDomain.SetData(".appDomain", "*")
        AppDomain.CurrentDomain.SetData(".appPath", CarpetaSitio)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        HttpContext.Current = New HttpContext(New PeticionWeb("/forms/pagina/pagina.aspx", p_int_puerto))
    End Sub

    Public Overrides Function GetFilePath() As String
        Return m_str_ruta
    End Function

    Public Overrides Function GetUriPath() As String
        Return m_str_ruta
    End Function

    Public Overrides Function GetPathInfo() As String
        Return ""
    End Function

    Public Overrides Function GetLocalPort() As Integer
        Return m_int_puerto
    End Function
End Class
