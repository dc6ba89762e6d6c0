Imports System.IO
Imports System.Reflection
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Una petición de ASP.NET para los trabajos que corren dentro de una página (MapPath, Request):
''' el sitio vive en una carpeta temporal y la página pedida es /forms/pagina/pagina.aspx, de modo
''' que "../../archivos/temp/" queda en &lt;sitio&gt;/archivos/temp/.
''' </summary>
Public Class PeticionWeb
    Inherits SimpleWorkerRequest

    Public Shared ReadOnly Property CarpetaSitio As String = Path.Combine(Path.GetTempPath(), "sellario_sitio") & Path.DirectorySeparatorChar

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
        ' La primera vez que se usa HttpRuntime, Mono pasa todo el proceso a la configuración de un
        ' sitio web (WebConfigurationManager.Init), que sin alojamiento no halla su web.config: todas
        ' las pruebas perderían la cadena de conexión. Se da por iniciada antes de usarlo, y la
        ' configuración sigue siendo la del programa (cadena de conexión, appSettings).
        Dim l_fld_config As FieldInfo = GetType(HttpContext).Assembly.GetType("System.Web.Configuration.WebConfigurationManager").GetField("config", BindingFlags.NonPublic Or BindingFlags.Static)
        If l_fld_config.GetValue(Nothing) Is Nothing Then
            l_fld_config.SetValue(Nothing, l_fld_config.FieldType.GetMethod("GetInstance", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, Nothing))
        End If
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
