' Stand-in de la API de SAMM en el ajuste urlAPI (la llaman samm_notificacion.Correo y
' WebServices.f_str_consumirSAMMAPI). Hace lo que esos llamados esperan de ella:
' - POST api/notificaciones/correo/basic y api/notificaciones/correo/GSuite, con Basic
'   "token@envioCorreo:<sesión>": recibe el correo (Asunto, Cuerpo en base64, Receptores, bcc,
'   ResponderA, IdEnvioCorreo, Archivos con nombre y base64; un archivo sin base64 es una ruta de
'   este mismo equipo y se lee de ahí) y lo "envía" a sus direcciones válidas escribiéndolo en
'   Carpeta\correos\<n>\correo.txt con sus adjuntos al lado. Responde {respuesta, descripcion}:
'   200 si lo envió, 400 si no tiene ningún destinatario válido o falta un adjunto.
' - POST api/documentos/notificarPuntosIntegracion, con Basic "token@cambioestado:<token>": recibe
'   la lista [{id_documento, id_puntoIntegracion}] y deja un aviso por punto en
'   Carpeta\integraciones\<n>.txt.
' Sin la credencial que cada ruta pide responde 401; una ruta que no conoce, 404.
Imports Newtonsoft.Json.Linq

Namespace Global.servidores

    Public Class ApiNotificaciones
        Inherits ServidorHttp

        Private Shared ReadOnly s_obj_bloqueo As New Object

        Public Sub New(ByVal p_int_puerto As Integer, ByVal p_str_carpeta As String)
            MyBase.New(p_int_puerto, p_str_carpeta)
        End Sub

        Public ReadOnly Property CarpetaCorreos As String
            Get
                Return Path.Combine(Carpeta, "correos")
            End Get
        End Property

        Public ReadOnly Property CarpetaIntegraciones As String
            Get
                Return Path.Combine(Carpeta, "integraciones")
            End Get
        End Property

        Protected Overrides Sub s_atender(ByVal p_str_ruta As String, ByVal p_req As HttpListenerRequest, ByVal p_res As HttpListenerResponse)
            Dim l_str_ruta As String = p_str_ruta.ToLowerInvariant()
            If p_req.HttpMethod <> "POST" Then
                s_responder(p_res, 405, "text/plain", "Método no permitido")
            ElseIf l_str_ruta = "api/notificaciones/correo/basic" OrElse l_str_ruta = "api/notificaciones/correo/gsuite" Then
                Dim l_strV_credencial As String() = f_strV_credencialBasica(p_req)
                If l_strV_credencial Is Nothing OrElse l_strV_credencial(0) <> "token@envioCorreo" OrElse l_strV_credencial(1) = "" Then
                    s_responderApi(p_res, 401, 401, "Credenciales no válidas")
                Else
                    s_recibirCorreo(l_str_ruta.Substring(l_str_ruta.LastIndexOf("/"c) + 1), l_strV_credencial(1), f_str_cuerpo(p_req), p_res)
                End If
            ElseIf l_str_ruta = "api/documentos/notificarpuntosintegracion" Then
                Dim l_strV_credencial As String() = f_strV_credencialBasica(p_req)
                If l_strV_credencial Is Nothing OrElse l_strV_credencial(0) <> "token@cambioestado" OrElse l_strV_credencial(1) = "" Then
                    s_responderApi(p_res, 401, 401, "Credenciales no válidas")
                Else
                    s_notificarPuntos(l_strV_credencial(1), f_str_cuerpo(p_req), p_res)
                End If
            Else
                s_responderApi(p_res, 404, 404, "No existe la ruta " & p_str_ruta)
            End If
        End Sub

        Private Shared Function f_str_ultimaParte(ByVal p_str_ruta As String) As String
            Return p_str_ruta.Substring(p_str_ruta.LastIndexOfAny({"/"c, "\"c}) + 1)
        End Function

        Private Sub s_recibirCorreo(ByVal p_str_canal As String, ByVal p_str_sesion As String, ByVal p_str_json As String, ByVal p_res As HttpListenerResponse)
            Dim l_obj_correo As JObject = JObject.Parse(p_str_json)
            Dim l_strL_para As List(Of String) = f_strL_direcciones(l_obj_correo("Receptores"))
            Dim l_strL_cco As List(Of String) = f_strL_direcciones(l_obj_correo("bcc"))
            If l_strL_para.Count = 0 Then
                s_responderApi(p_res, 200, 400, "El correo no tiene destinatarios válidos")
                Return
            End If
            ' Los adjuntos: con base64, su nombre es el que llega; sin base64, es una ruta que se lee aquí y
            ' el nombre es lo que sigue a su última barra. Cada archivo se escribe con lo que sigue a la última barra.
            Dim l_lst_adjuntos As New List(Of KeyValuePair(Of String, Byte()))
            If l_obj_correo("Archivos") IsNot Nothing Then
                For Each l_obj_archivo As JToken In l_obj_correo("Archivos")
                    Dim l_str_nombre As String = CStr(l_obj_archivo("nombre"))
                    Dim l_str_base64 As String = CStr(l_obj_archivo("base64"))
                    Dim l_bytV As Byte()
                    If Not String.IsNullOrEmpty(l_str_base64) Then
                        l_bytV = Convert.FromBase64String(l_str_base64)
                    ElseIf Not String.IsNullOrEmpty(l_str_nombre) AndAlso File.Exists(l_str_nombre) Then
                        l_bytV = File.ReadAllBytes(l_str_nombre)
                    Else
                        s_responderApi(p_res, 200, 400, "No se encontró el adjunto " & l_str_nombre)
                        Return
                    End If
                    l_lst_adjuntos.Add(New KeyValuePair(Of String, Byte())(If(String.IsNullOrEmpty(l_str_base64), f_str_ultimaParte(l_str_nombre), l_str_nombre), l_bytV))
                Next
            End If
            Dim l_str_cuerpo As String = Encoding.UTF8.GetString(Convert.FromBase64String(CStr(l_obj_correo("Cuerpo"))))
            Dim l_str_carpeta As String
            SyncLock s_obj_bloqueo
                l_str_carpeta = Path.Combine(CarpetaCorreos, f_int_siguiente(CarpetaCorreos).ToString("00000"))
                Directory.CreateDirectory(l_str_carpeta)
            End SyncLock
            For Each l_par In l_lst_adjuntos
                File.WriteAllBytes(Path.Combine(l_str_carpeta, f_str_ultimaParte(l_par.Key)), l_par.Value)
            Next
            Dim l_sb As New StringBuilder()
            l_sb.AppendLine("Canal: " & p_str_canal)
            l_sb.AppendLine("Sesion: " & p_str_sesion)
            l_sb.AppendLine("IdEnvioCorreo: " & CStr(l_obj_correo("IdEnvioCorreo")))
            l_sb.AppendLine("Asunto: " & CStr(l_obj_correo("Asunto")))
            l_sb.AppendLine("Para: " & String.Join(",", l_strL_para))
            l_sb.AppendLine("Cco: " & String.Join(",", l_strL_cco))
            l_sb.AppendLine("ResponderA: " & CStr(l_obj_correo("ResponderA")))
            l_sb.AppendLine("Adjuntos: " & String.Join(",", l_lst_adjuntos.Select(Function(a) a.Key)))
            l_sb.AppendLine()
            l_sb.Append(l_str_cuerpo)
            File.WriteAllText(Path.Combine(l_str_carpeta, "correo.txt"), l_sb.ToString(), Encoding.UTF8)
            s_responderApi(p_res, 200, 200, "Correo enviado a " & l_strL_para.Count & " destinatarios")
        End Sub

        Private Sub s_notificarPuntos(ByVal p_str_token As String, ByVal p_str_json As String, ByVal p_res As HttpListenerResponse)
            Dim l_arr_puntos As JArray = JArray.Parse(p_str_json)
            If l_arr_puntos.Count = 0 Then
                s_responderApi(p_res, 200, 400, "No hay puntos de integración que notificar")
                Return
            End If
            Dim l_sb As New StringBuilder()
            l_sb.AppendLine("Token: " & p_str_token)
            For Each l_obj_punto As JToken In l_arr_puntos
                l_sb.AppendLine("documento " & CStr(l_obj_punto("id_documento")) & " punto " & CStr(l_obj_punto("id_puntoIntegracion")))
            Next
            SyncLock s_obj_bloqueo
                File.WriteAllText(Path.Combine(CarpetaIntegraciones, f_int_siguiente(CarpetaIntegraciones).ToString("00000") & ".txt"), l_sb.ToString(), Encoding.UTF8)
            End SyncLock
            s_responderApi(p_res, 200, 200, "Notificados " & l_arr_puntos.Count & " puntos de integración del documento " & CStr(l_arr_puntos(0)("id_documento")))
        End Sub

        Private Shared Function f_strL_direcciones(ByVal p_obj_lista As JToken) As List(Of String)
            Dim l_strL As New List(Of String)
            If p_obj_lista IsNot Nothing Then
                For Each l_obj As JToken In p_obj_lista
                    Dim l_str As String = CStr(l_obj).Trim()
                    If Text.RegularExpressions.Regex.IsMatch(l_str, "^[^@\s,]+@[^@\s,]+\.[^@\s,]+$") Then l_strL.Add(l_str)
                Next
            End If
            Return l_strL
        End Function

        Private Shared Sub s_responderApi(ByVal p_res As HttpListenerResponse, ByVal p_int_http As Integer, ByVal p_int_respuesta As Integer, ByVal p_str_descripcion As String)
            Dim l_obj As New JObject From {{"respuesta", p_int_respuesta}, {"descripcion", p_str_descripcion}}
            s_responder(p_res, p_int_http, "application/json", l_obj.ToString(Newtonsoft.Json.Formatting.None))
        End Sub
    End Class

End Namespace
