' Stand-in del sitio de soporte del proveedor y de su API, en el ajuste urlSoporte
' ("sitio;usuario;clave"; lo llaman Documento.f_str_CrearSolicitudAyuda y
' Aplicacion.f_str_ApiCredenciales por medio de samm_notificacion.WebServices). Con el usuario y la
' clave que recibe al crearse:
' - GET forms/publica/inbyser.aspx?u=&p= da un token del sitio {"token"}.
' - GET servicios/json/serv/misservicios.aspx?t=<token>&p=img da la dirección de la API del
'   cliente, [{"urlAPI":"http://127.0.0.1:<puerto>/apisoporte/"}].
' - POST apisoporte/api/login/authenticate {Username, Password, ...} da el token de la API como
'   cadena JSON.
' - POST apisoporte/api/docs/solicitud, con "Bearer <token de la API>": crea una solicitud de servicio
'   por cada ítem de doc_documento_solicitud (Carpeta\solicitudes\SOL-<n>.json) y responde
'   [{id, numero, id_equipo, motivoServicio}].
' - POST apisoporte/api/equ/guardarCaracteristica, con el mismo token: guarda cada característica
'   [{id_equipo, equipoAtributo, fecha_ff, id_atributo}] en Carpeta\caracteristicas\<n>.json.
' Credenciales o tokens que no son los suyos dan 401; otra ruta, 404.
Imports Newtonsoft.Json.Linq

Namespace Global.servidores

    Public Class SitioSoporte
        Inherits ServidorHttp

        Private ReadOnly m_str_usuario As String
        Private ReadOnly m_str_clave As String
        Private ReadOnly m_strL_tokensSitio As New List(Of String)
        Private ReadOnly m_strL_tokensApi As New List(Of String)

        Public Sub New(ByVal p_int_puerto As Integer, ByVal p_str_carpeta As String, ByVal p_str_usuario As String, ByVal p_str_clave As String)
            MyBase.New(p_int_puerto, p_str_carpeta)
            m_str_usuario = p_str_usuario
            m_str_clave = p_str_clave
        End Sub

        Public ReadOnly Property CarpetaSolicitudes As String
            Get
                Return Path.Combine(Carpeta, "solicitudes")
            End Get
        End Property

        Public ReadOnly Property CarpetaCaracteristicas As String
            Get
                Return Path.Combine(Carpeta, "caracteristicas")
            End Get
        End Property

        Protected Overrides Sub s_atender(ByVal p_str_ruta As String, ByVal p_req As HttpListenerRequest, ByVal p_res As HttpListenerResponse)
            Select Case p_req.HttpMethod & " " & p_str_ruta.ToLowerInvariant()
                Case "GET forms/publica/inbyser.aspx"
                    If p_req.QueryString("u") = m_str_usuario AndAlso p_req.QueryString("p") = m_str_clave Then
                        Dim l_str_token As String = Guid.NewGuid().ToString("N")
                        m_strL_tokensSitio.Add(l_str_token)
                        s_responder(p_res, 200, "application/json", New JObject From {{"token", l_str_token}}.ToString(Newtonsoft.Json.Formatting.None))
                    Else
                        s_responder(p_res, 401, "application/json", "{""error"":""Usuario o clave no válidos""}")
                    End If
                Case "GET servicios/json/serv/misservicios.aspx"
                    If m_strL_tokensSitio.Contains(p_req.QueryString("t")) Then
                        Dim l_arr As New JArray(New JObject From {{"urlAPI", "http://127.0.0.1:" & Puerto & "/apisoporte/"}})
                        s_responder(p_res, 200, "application/json", l_arr.ToString(Newtonsoft.Json.Formatting.None))
                    Else
                        s_responder(p_res, 401, "application/json", "{""error"":""Token no válido""}")
                    End If
                Case "POST apisoporte/api/login/authenticate"
                    Dim l_obj As JObject = JObject.Parse(f_str_cuerpo(p_req))
                    If CStr(l_obj("Username")) = m_str_usuario AndAlso CStr(l_obj("Password")) = m_str_clave Then
                        Dim l_str_token As String = Guid.NewGuid().ToString("N")
                        m_strL_tokensApi.Add(l_str_token)
                        s_responder(p_res, 200, "application/json", """" & l_str_token & """")
                    Else
                        s_responder(p_res, 401, "application/json", "{""error"":""Usuario o clave no válidos""}")
                    End If
                Case "POST apisoporte/api/docs/solicitud"
                    If Not f_bol_tokenApi(p_req) Then
                        s_responder(p_res, 401, "application/json", "{""error"":""Token no válido""}")
                        Return
                    End If
                    Dim l_arr_respuesta As New JArray
                    For Each l_obj_item As JToken In JObject.Parse(f_str_cuerpo(p_req))("doc_documento_solicitud")
                        Dim l_int_n As Integer = f_int_siguiente(CarpetaSolicitudes)
                        Dim l_obj_solicitud As New JObject From {{"id", l_int_n}, {"numero", "SOL-" & l_int_n},
                            {"id_equipo", l_obj_item("id_equipo")}, {"id_subtipoDocumento", l_obj_item("id_subtipoDocumento")},
                            {"id_prioridadDocumento", l_obj_item("id_prioridadDocumento")}, {"motivoServicio", l_obj_item("motivoServicio")},
                            {"fecha", Now.ToString("yyyy-MM-dd HH:mm:ss")}}
                        File.WriteAllText(Path.Combine(CarpetaSolicitudes, "SOL-" & l_int_n & ".json"), l_obj_solicitud.ToString(), Encoding.UTF8)
                        l_arr_respuesta.Add(New JObject From {{"id", l_int_n}, {"numero", "SOL-" & l_int_n}, {"id_equipo", l_obj_item("id_equipo")}, {"motivoServicio", l_obj_item("motivoServicio")}})
                    Next
                    s_responder(p_res, 200, "application/json", l_arr_respuesta.ToString(Newtonsoft.Json.Formatting.None))
                Case "POST apisoporte/api/equ/guardarcaracteristica"
                    If Not f_bol_tokenApi(p_req) Then
                        s_responder(p_res, 401, "application/json", "{""error"":""Token no válido""}")
                        Return
                    End If
                    Dim l_arr As JArray = JArray.Parse(f_str_cuerpo(p_req))
                    For Each l_obj_item As JToken In l_arr
                        File.WriteAllText(Path.Combine(CarpetaCaracteristicas, f_int_siguiente(CarpetaCaracteristicas).ToString("00000") & ".json"), l_obj_item.ToString(), Encoding.UTF8)
                    Next
                    s_responder(p_res, 200, "application/json", New JArray(New JObject From {{"respuesta", 200}, {"descripcion", l_arr.Count & " características guardadas"}}).ToString(Newtonsoft.Json.Formatting.None))
                Case Else
                    s_responder(p_res, 404, "application/json", "{""error"":""No existe la ruta""}")
            End Select
        End Sub

        Private Function f_bol_tokenApi(ByVal p_req As HttpListenerRequest) As Boolean
            Dim l_str_cabecera As String = p_req.Headers("Authorization")
            Return l_str_cabecera IsNot Nothing AndAlso l_str_cabecera.StartsWith("Bearer ") AndAlso m_strL_tokensApi.Contains(l_str_cabecera.Substring(7).Trim())
        End Function
    End Class

End Namespace
