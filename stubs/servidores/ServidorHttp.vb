' Stand-in (base de los servidores HTTP de prueba): un HttpListener en 127.0.0.1:puerto que atiende
' las peticiones una a una en un hilo de fondo. Cada servidor que hereda de aquí recibe la ruta
' pedida (sin la barra inicial, con las barras repetidas juntadas en una) y escribe en su carpeta
' lo que le mandan, para que las pruebas lo lean.
Imports System.Threading

Namespace Global.servidores

    Public MustInherit Class ServidorHttp
        Implements IDisposable

        Private ReadOnly m_lis_escucha As HttpListener
        Private ReadOnly m_thr_hilo As Thread

        Public ReadOnly Property Puerto As Integer
        Public ReadOnly Property Carpeta As String

        Protected Sub New(ByVal p_int_puerto As Integer, ByVal p_str_carpeta As String)
            Puerto = p_int_puerto
            Carpeta = p_str_carpeta
            Directory.CreateDirectory(p_str_carpeta)
            m_lis_escucha = New HttpListener()
            m_lis_escucha.Prefixes.Add("http://127.0.0.1:" & p_int_puerto & "/")
            m_lis_escucha.Start()
            m_thr_hilo = New Thread(AddressOf s_escuchar) With {.IsBackground = True, .Name = Me.GetType().Name}
            m_thr_hilo.Start()
        End Sub

        Private Sub s_escuchar()
            While m_lis_escucha.IsListening
                Dim l_ctx As HttpListenerContext
                Try
                    l_ctx = m_lis_escucha.GetContext()
                Catch ex As Exception
                    Exit While
                End Try
                Try
                    Dim l_str_ruta As String = l_ctx.Request.Url.AbsolutePath
                    While l_str_ruta.Contains("//")
                        l_str_ruta = l_str_ruta.Replace("//", "/")
                    End While
                    s_atender(l_str_ruta.TrimStart("/"c), l_ctx.Request, l_ctx.Response)
                Catch ex As Exception
                    Try
                        s_responder(l_ctx.Response, 500, "text/plain", ex.Message)
                    Catch
                    End Try
                End Try
            End While
        End Sub

        ''' <summary>Atiende una petición; debe responder siempre (s_responder).</summary>
        Protected MustOverride Sub s_atender(ByVal p_str_ruta As String, ByVal p_req As HttpListenerRequest, ByVal p_res As HttpListenerResponse)

        Protected Shared Function f_str_cuerpo(ByVal p_req As HttpListenerRequest) As String
            Using l_rdr As New StreamReader(p_req.InputStream, Encoding.UTF8)
                Return l_rdr.ReadToEnd()
            End Using
        End Function

        Protected Shared Sub s_responder(ByVal p_res As HttpListenerResponse, ByVal p_int_estado As Integer, ByVal p_str_tipo As String, ByVal p_str_texto As String)
            Dim l_bytV As Byte() = Encoding.UTF8.GetBytes(p_str_texto)
            p_res.StatusCode = p_int_estado
            p_res.ContentType = p_str_tipo & "; charset=utf-8"
            p_res.ContentLength64 = l_bytV.Length
            p_res.OutputStream.Write(l_bytV, 0, l_bytV.Length)
            p_res.OutputStream.Close()
        End Sub

        ''' <summary>Usuario y clave de una cabecera Authorization "Basic base64(usuario:clave)"; Nothing si no lo es.</summary>
        Protected Shared Function f_strV_credencialBasica(ByVal p_req As HttpListenerRequest) As String()
            Dim l_str_cabecera As String = p_req.Headers("Authorization")
            If l_str_cabecera Is Nothing OrElse Not l_str_cabecera.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Dim l_str_par As String
            Try
                l_str_par = Encoding.UTF8.GetString(Convert.FromBase64String(l_str_cabecera.Substring(6).Trim()))
            Catch ex As FormatException
                Return Nothing
            End Try
            Dim l_int_pos As Integer = l_str_par.IndexOf(":"c)
            If l_int_pos < 0 Then Return Nothing
            Return {l_str_par.Substring(0, l_int_pos), l_str_par.Substring(l_int_pos + 1)}
        End Function

        ''' <summary>El siguiente número de una carpeta de registros: cuenta sus entradas.</summary>
        Protected Shared Function f_int_siguiente(ByVal p_str_carpeta As String) As Integer
            Directory.CreateDirectory(p_str_carpeta)
            Return Directory.GetFileSystemEntries(p_str_carpeta).Length + 1
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_lis_escucha.Close()
        End Sub
    End Class

End Namespace
