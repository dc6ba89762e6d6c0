Imports capadatos.samm_datos
Imports System.Web.UI
Imports System.IO
Imports System.Net
Imports System.Web.HttpContext
Imports System.Configuration
Imports System.Data.SqlClient
Imports System
Imports System.Data
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Text
Imports Newtonsoft.Json
Imports System.Security
Namespace samm_notificacion
''' <summary>
''' Every call builds its own WebClient or HttpWebRequest. HTTP and runtime errors inside the Try
''' blocks come back as text, not as exceptions; only code before a Try can throw to the caller.
''' </summary>
Public Class WebServices
    Private m_str_sitioWeb As String
    Private m_str_eid As String

    Public m_bol_exitoso As Boolean

    Public Sub New(ByVal p_str_web As String, ByVal p_str_eid As String)
        m_str_sitioWeb = p_str_web
        m_str_eid = p_str_eid
    End Sub
    ''' <summary>
    ''' The site and eid fields stay Nothing with this constructor.
    ''' </summary>
    Public Sub New()
    End Sub
    ''Consume WS de general para obtener path reporte buscado
    Public Function f_str_pathReporte(ByVal p_int_id As Integer, ByVal p_int_idReporte As Integer, ByVal p_str_eid As String) As String
        Dim l_str_pathRetorno As String = ""
        Dim l_obj_ws As New info_sammweb.info_sammWeb
        ' The address comes from the current request, so this works only while an HTTP request is
        ' being served.
        l_obj_ws.Url = f_str_sitioWeb() & "/servicios/cli/info_sammWeb.asmx"
        l_str_pathRetorno = l_obj_ws.f_str_pathReporte(p_int_id, p_int_idReporte, p_str_eid)
        Return l_str_pathRetorno
    End Function

    Public Function f_str_sitioWeb() As String

        ' HttpContext.Current is Nothing outside a request, and the next lines then throw.
        Dim l_req_request = System.Web.HttpContext.Current.Request

        If l_req_request.IsSecureConnection Then
            Return "https://" & l_req_request.Url.Host & ":" & l_req_request.Url.Port & IIf(l_req_request.ApplicationPath = "/", "", l_req_request.ApplicationPath)
        Else
            Return "http://" & l_req_request.Url.Host & ":" & l_req_request.Url.Port & IIf(l_req_request.ApplicationPath = "/", "", l_req_request.ApplicationPath)

        End If

    End Function

    ''' <summary>
    ''' consume el api de samm con un token. token -> credencial samm
    ''' </summary>
    ''' <param name="p_str_metodo">Post | Get | Delete</param>
    ''' <param name="p_str_url">relativo o completa</param>
    ''' <param name="p_str_body">cuerpo que se le enviara en la solicitud</param>
    ''' <param name="p_bol_esSAMMAPICliente">true si es un llamado interno al APICliente | false llamado hacia otro APIClient app</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' quemado api -> UrlWebApiSAMM:"http://localhost/sammWeb_pr_1.7.1_api/"
    ''' </remarks>
    Public Function f_str_consumirSAMMAPI(ByVal p_str_metodo As String, ByVal p_str_url As String, ByVal p_str_body As String,  _
                                          Optional ByVal p_bol_esSAMMAPICliente As Boolean = True, Optional p_str_autorizacion As String = Nothing) As String
        Dim l_str_JsonRespuesta As String = String.Empty ''resultado obtenido de la peticion al APICliente
        Dim l_str_urlConcatenada As String '' url para consumir al APICliente

        If p_bol_esSAMMAPICliente Then
            ' This read is outside the Try, so a missing urlAPI key throws to the caller instead
            ' of returning error text.
            l_str_urlConcatenada = New System.Configuration.AppSettingsReader().GetValue("urlAPI", GetType(String))  ''Agrega la urlBase a la url (solo a la url relativa)
            If Not l_str_urlConcatenada.EndsWith("/") Then l_str_urlConcatenada &= "/"
            l_str_urlConcatenada &= p_str_url
        Else
            l_str_urlConcatenada = p_str_url
        End If

        Try

            Dim l_obj_ws = New WebClient()
            l_obj_ws.Headers("content-type") = "application/json; charset=utf-8"  ''confirma al APICliente que la entrada es Json

            If p_str_autorizacion IsNot Nothing Then
                l_obj_ws.Headers("authorization") = p_str_autorizacion ''esquema de seguridad si existe
            End If

            Dim l_byt_databyte As Byte()
            Dim l_bt_responsebyte As Byte()

            ' The download path is used only for GET with an empty body; a Nothing body also
            ' compares equal to String.Empty. GET with a non-empty body goes through UploadData,
            ' which the .NET Framework refuses for GET, so it ends in an error text.
            If p_str_metodo.ToUpper = "GET" And p_str_body = String.Empty Then '' si no tiene cuerpo debe ser un get
                l_bt_responsebyte = l_obj_ws.DownloadData(New Uri(l_str_urlConcatenada)) ''Arma el objeto de respuesta
            Else
                l_byt_databyte = System.Text.Encoding.UTF8.GetBytes(p_str_body)  '' Arma un requests
                l_bt_responsebyte = l_obj_ws.UploadData(New Uri(l_str_urlConcatenada), p_str_metodo, l_byt_databyte) '' consume el url cliente
            End If

            ' The reply is decoded as UTF-8, the same encoding used for the request body.
            Dim l_str_RespuestaHTTP As String = System.Text.Encoding.UTF8.GetString(l_bt_responsebyte) '' obtiene la respuesta

            l_str_JsonRespuesta = l_str_RespuestaHTTP
            l_obj_ws.Dispose() '' libera el objeto
            ' Only this overload sets m_bol_exitoso; the other methods leave it unchanged. The
            ' returned string is either the reply or the error text, so callers of this overload
            ' check the flag.
            m_bol_exitoso = True
        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Dim respuestaerror As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim sr = respuestaerror.ContentType
                ' An HTML error page is not copied into the message; for it, bodyResponse shows
                ' the content type instead.
                If Not sr.Contains("text/html") Then
                    sr = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                End If
                Dim mensaje = "mensaje: " & ex.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & sr & "; bodyRequest: " + p_str_body
                respuestaerror.Close()
                l_str_JsonRespuesta = mensaje
            Else
                l_str_JsonRespuesta = ex.Message & "; bodyRequest: " + p_str_body
            End If
            ' Error text has the form "Fallo al consumir <url>|<detail>", so the detail follows
            ' the first "|". Failures before any reply use "Fallo al armar consumo" in the general
            ' catch.
            l_str_JsonRespuesta = "Fallo al consumir " + l_str_urlConcatenada & "|" & l_str_JsonRespuesta
            m_bol_exitoso = False
        Catch ex As Exception
            l_str_JsonRespuesta = "Fallo al armar consumo " + l_str_urlConcatenada & "|" & ex.Message & "; bodyRequest: " + p_str_body
            m_bol_exitoso = False
        End Try

        Return l_str_JsonRespuesta

    End Function
    ''' <summary>
    ''' Metodo para consumir el API del APIclient con una respuesta de este
    ''' </summary>
    ''' <param name="p_obj_doc"></param>
    ''' <param name="p_str_token"></param>
    ''' <param name="p_obj_estado"></param>
    ''' <param name="p_dtt_puntosIntegracion"></param>
    ''' <returns></returns>
    ''' <remarks>
    '''''protocoloW
    '''''Api cliente: http://127.0.0.1:80/api/
    '''''Api controller:  ControllerDocumentos
    '''''Metodo        :     PostNotificarIntegraciones
    '''''Api post      : notificarPuntosIntregracion
    ''' </remarks>
    Public Function f_str_consumirSAMMAPI(ByVal p_obj_doc As doc_documento, ByVal p_str_token As String, ByVal p_obj_estado As doc_estadoTipoDocumento,
                                ByVal p_dtt_puntosIntegracion As DataTable) As String

        Dim lm_str_respuestaWs As String = ""
        ' The state description holds the path that is appended to the base url.
        Dim l_str_sitioWebAPI As String = p_obj_estado.a_str_descripcion
        Dim l_str_uriWsDocs, l_str_jsonBodyDoc As String
        l_str_uriWsDocs = String.Empty  ''accedemos al web.config de la api a la que le estamos mandando la información

        ' A missing or unreadable urlAPI key is ignored here, and the address falls back to the
        ' current site root.
        Try
            l_str_uriWsDocs = New System.Configuration.AppSettingsReader().GetValue("urlAPI", GetType(String))
        Catch ex As Exception
        End Try
        ' If evaluates only the chosen argument, so f_str_sitioWeb runs only when urlAPI is
        ' empty. No slash is
        ' inserted, so the base and the state description must carry the separator between them.
        l_str_uriWsDocs = If(Not String.IsNullOrEmpty(l_str_uriWsDocs), l_str_uriWsDocs, f_str_sitioWeb()) & l_str_sitioWebAPI ''niega lo que trae en la bd la url

        ' The body is built outside the Try, so a Nothing DataTable or document throws to the
        ' caller.
        l_str_jsonBodyDoc = f_str_bodySammApi(p_obj_doc, p_obj_estado, p_dtt_puntosIntegracion)
        Try
            Dim l_obj_ws = New WebClient()
            l_obj_ws.Headers("content-type") = "application/json; charset=utf-8"  ''confirma al APICliente que la entrada es Json
            ' Basic credentials use a fixed user name with the token as password, e.g. token "abc"
            ' encodes "token@cambioestado:abc". The bytes come from Encoding.Default.
            l_obj_ws.Headers("authorization") = "Basic " & Convert.ToBase64String(Encoding.Default.GetBytes("token@cambioestado:" & p_str_token)) ''esquema de seguridad
            Dim l_byt_databyte As Byte() = System.Text.Encoding.UTF8.GetBytes(l_str_jsonBodyDoc)  '' Arma un requests 
            Dim l_bt_responsebyte As Byte() = l_obj_ws.UploadData(New Uri(l_str_uriWsDocs), "POST", l_byt_databyte) '' consume el url cliente
            Dim l_str_RespuestaHTTP As String = System.Text.Encoding.UTF8.GetString(l_bt_responsebyte) '' obtiene la respuesta
            lm_str_respuestaWs = l_str_RespuestaHTTP

            l_obj_ws.Dispose() '' libera el objeto
        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Dim respuestaerror As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim str = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                Dim mensaje = "mensaje: " & ex.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & str & "; bodyRequest: " + l_str_jsonBodyDoc
                respuestaerror.Close()

                lm_str_respuestaWs = "Fallo al consumir " + l_str_uriWsDocs & "|" & mensaje

            Else
                lm_str_respuestaWs = "Fallo al consumir " + l_str_uriWsDocs & "|" & ex.Message & "; bodyRequest: " + l_str_jsonBodyDoc
            End If

        Catch ex As Exception
            lm_str_respuestaWs = "Fallo al armar consumo " + l_str_uriWsDocs & "|" & ex.Message & "; bodyRequest: " + l_str_jsonBodyDoc
        End Try

        Return lm_str_respuestaWs

    End Function
    ' #### DEPRECATED ####
    '''------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Obtiene el token de un sitio web dado con usuario y clave
    ''' </summary>
    ''' <param name="p_str_url">Url del sitio web.</param>
    ''' <param name="p_str_usuario">usuario del sitio web.</param>
    ''' <param name="p_str_clave">clave del usuario.</param>
    ''' <returns>respuesta plana del sitio web</returns>
    '''------------------------------------------------------------------------------------------------------------------
    Public Function f_str_obtenerTokenSitio(ByVal p_str_url As String, ByVal p_str_usuario As String, ByVal p_str_clave As String) As String
        Dim l_str_JsonRespuesta As String = ""
        Dim l_str_url As String = p_str_url & "/forms/publica/inbyser.aspx?u=" & System.Web.HttpUtility.UrlEncode(p_str_usuario) & "&" & "p=" & System.Web.HttpUtility.UrlEncode(p_str_clave)
        Dim l_stm_resp As IO.Stream
        Dim l_obj_rea As System.IO.StreamReader
        Dim l_obj_http As System.Net.HttpWebRequest
        Dim l_obj_http2 As System.Net.HttpWebResponse
        Dim l_str_resp As String
        Dim l_str_resp2 As String
        Try
            ' A url whose scheme is not http or https gives Nothing here; the next line then fails
            ' into the general catch.
            l_obj_http = TryCast(System.Net.WebRequest.Create(l_str_url), System.Net.HttpWebRequest)
            l_obj_http2 = TryCast(l_obj_http.GetResponse(), System.Net.HttpWebResponse)

            l_stm_resp = l_obj_http2.GetResponseStream()
            l_obj_rea = New System.IO.StreamReader(l_stm_resp)

            l_str_resp = l_obj_rea.ReadToEnd()
            l_str_resp2 = l_str_resp
            l_obj_rea.Close()
            l_obj_http2.Close()

            l_str_JsonRespuesta = l_str_resp2

        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Dim respuestaerror As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim str = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                Dim mensaje = "mensaje: " & ex.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & str
                respuestaerror.Close()
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_url & "|" & mensaje
            Else
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_url & "|" & ex.Message
            End If

        Catch ex As Exception
            l_str_JsonRespuesta = "Fallo al armar consumo " + l_str_url & "|" & ex.Message
        End Try

        Return l_str_JsonRespuesta

    End Function

    Private Function f_str_bodyLoginApi(ByVal usuario As String, ByVal clave As String) As String
        Dim l_str_body As String = ""


        ' User and password are escaped through f_str_jsonTexto, so quotes in them cannot break
        ' the body.
        l_str_body = l_str_body &
       " { ""Username"": " & f_str_jsonTexto(usuario) & " , ""Password"" :" & f_str_jsonTexto(clave) & " ,  ""app"":""samm_web"" ,  ""version"":""1.4.8.18"" ,  ""dispositivo"":""aadf-af-adf-a-fdad-fa-f"" }"


        Return "" & l_str_body & ""

    End Function

    ''' <summary>
    ''' Wraps the value in double quotes and escapes it, e.g. He said "hi" becomes "He said \"hi\"".
    ''' Nothing and DBNull become "" through Convert.ToString.
    ''' </summary>
    Private Function f_str_jsonTexto(ByVal p_obj_valor As Object) As String
        Return JsonConvert.ToString(Convert.ToString(p_obj_valor))
    End Function

    Private Function f_str_bodyCrendencial(ByVal credencia As String) As String
        Dim l_str_body As String = ""

        ' A one-item array; equipoAtributo carries today's local date as yyyy-MM-dd.
        l_str_body = l_str_body &
        " [{ ""id_equipo"": " & f_str_jsonTexto(credencia) & " ,  ""equipoAtributo"": """ & Date.Now.ToString("yyyy-MM-dd") & """ , ""fecha_ff"":""2022-03-14 19:10"" ,  ""id_atributo"":""UIS"" }]"

        Return "" & l_str_body & ""

    End Function

    Public Function f_str_enviarCredencialesApi(ByVal p_str_url As String, ByVal p_str_token As String, ByVal t_str_credencial As String) As String

        Dim l_str_JsonRespuesta As String = ""
        Dim l_str_body As String = f_str_bodyCrendencial(t_str_credencial)
        ' Quotes are stripped so a token taken straight from a JSON string reply still works, e.g.
        ' "abc" in quotes becomes Bearer abc. A Nothing token throws here, before the Try.
        Dim l_str_token As String = "Bearer " & p_str_token.Replace("""", "")
        Dim l_str_urlNuevo As String = ""
        Try
            ' The base url must end with "/", because "api/..." is appended with no separator.
            l_str_urlNuevo = p_str_url & "api/equ/guardarCaracteristica"
            Dim l_obj_ws = New WebClient()
            l_obj_ws.Headers("content-type") = "application/json; charset=utf-8"  ''confirma al APICliente que la entrada es Json
            l_obj_ws.Headers("authorization") = l_str_token ''esquema de seguridad
            Dim l_byt_databyte As Byte() = System.Text.Encoding.UTF8.GetBytes(l_str_body) '' Arma un byte
            Dim l_bytV_respuesta As Byte() = l_obj_ws.UploadData(New Uri(l_str_urlNuevo), "POST", l_byt_databyte)  '' consume el url cliente
            Dim l_str_RespuestaHTTP As String = System.Text.Encoding.UTF8.GetString(l_bytV_respuesta)
            ' Every "[" and "]" is removed, inner ones too, e.g. [{"a":[1]}] becomes {"a":1}.
            Dim l_str_sincorchetes = l_str_RespuestaHTTP.Replace("[", "")
            l_str_sincorchetes = l_str_sincorchetes.Replace("]", "")
            l_str_JsonRespuesta = l_str_sincorchetes
            l_obj_ws.Dispose()
            Return l_str_JsonRespuesta
        Catch ex As Exception
            ' Any failure of the first call, not only an HTTP error, retries with
            ' crearEquipoAtributos using the same body and token. Only WebException is caught on
            ' the retry, so other errors reach the caller.
            Try
                l_str_urlNuevo = p_str_url & "api/equ/crearEquipoAtributos"
                Dim l_obj_ws = New WebClient()
                l_obj_ws.Headers("content-type") = "application/json; charset=utf-8"  ''confirma al APICliente que la entrada es Json
                l_obj_ws.Headers("authorization") = l_str_token ''esquema de seguridad
                Dim l_byt_databyte As Byte() = System.Text.Encoding.UTF8.GetBytes(l_str_body) '' Arma un byte
                Dim l_bytV_respuesta As Byte() = l_obj_ws.UploadData(New Uri(l_str_urlNuevo), "POST", l_byt_databyte)  '' consume el url cliente
                Dim l_str_RespuestaHTTP As String = System.Text.Encoding.UTF8.GetString(l_bytV_respuesta)
                Dim l_str_sincorchetes = l_str_RespuestaHTTP.Replace("[", "")
                l_str_sincorchetes = l_str_sincorchetes.Replace("]", "")
                l_str_JsonRespuesta = l_str_sincorchetes
                l_obj_ws.Dispose()
                Return l_str_JsonRespuesta
            Catch ex2 As WebException
                If ex2.Response IsNot Nothing Then
                    Dim respuestaerror As HttpWebResponse = CType(ex2.Response, HttpWebResponse)
                    Dim str = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                    Dim mensaje = "mensaje: " & ex2.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & str
                    respuestaerror.Close()
                    l_str_JsonRespuesta = "Fallo al consumir " + l_str_urlNuevo & "|" & mensaje
                Else
                    l_str_JsonRespuesta = "Fallo al consumir " + l_str_urlNuevo & "|" & ex2.Message
                End If

            End Try
        End Try
        Return l_str_JsonRespuesta
    End Function


    Public Function f_str_obtenerUrl(ByVal p_str_url As String, ByVal p_str_token As String) As String
        Dim l_str_JsonRespuesta As String = ""
        Dim l_str_url As String = p_str_url & "/servicios/json/serv/misservicios.aspx?t=" & p_str_token & "&" & "p=img"
        Dim l_stm_resp As IO.Stream
        Dim l_obj_rea As System.IO.StreamReader
        Dim l_obj_http As System.Net.HttpWebRequest
        Dim l_obj_http2 As System.Net.HttpWebResponse
        Dim l_str_resp As String
        Dim l_str_resp2 As String
        Try
            l_obj_http = TryCast(System.Net.WebRequest.Create(l_str_url), System.Net.HttpWebRequest)
            l_obj_http2 = TryCast(l_obj_http.GetResponse(), System.Net.HttpWebResponse)

            l_stm_resp = l_obj_http2.GetResponseStream()
            l_obj_rea = New System.IO.StreamReader(l_stm_resp)

            l_str_resp = l_obj_rea.ReadToEnd()
            l_str_resp2 = l_str_resp
            l_obj_rea.Close()
            l_obj_http2.Close()
            ' Every bracket in the reply is removed here as well, not only the outer pair.
            l_str_JsonRespuesta = l_str_resp2.Replace("[", "").Replace("]", "")

        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Dim respuestaerror As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim str = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                Dim mensaje = "mensaje: " & ex.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & str
                respuestaerror.Close()
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_url & "|" & mensaje
            Else
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_url & "|" & ex.Message
            End If

        Catch ex As Exception
            l_str_JsonRespuesta = "Fallo al armar consumo " + l_str_url & "|" & ex.Message
        End Try

        Return l_str_JsonRespuesta

    End Function

    Public Function f_str_comsumirAPISAMM(ByVal p_obj_data As DataTable, ByVal p_url As String, ByVal p_str_token As String) As String

        Dim l_str_JsonRespuesta As String = ""
        Dim l_str_urlNuevo As String = p_url '' url para consumir al APICliente
        Dim l_str_bodyJson As String = f_str_body(p_obj_data)
        ' Quotes are stripped as in f_str_enviarCredencialesApi; a Nothing token throws before the
        ' Try.
        Dim l_str_token As String = "Bearer " & p_str_token.Replace("""", "")
        Try

            Dim l_obj_ws = New WebClient()
            l_obj_ws.Headers("content-type") = "application/json; charset=utf-8"  ''confirma al APICliente que la entrada es Json
            l_obj_ws.Headers("authorization") = l_str_token ''esquema de seguridad
            Dim l_byt_databyte As Byte() = System.Text.Encoding.UTF8.GetBytes(l_str_bodyJson) '' Arma un byte
            ' The path is appended with a leading "/", so p_url must not end with "/".
            Dim l_str_url = l_str_urlNuevo & "/api/docs/solicitud"
            Dim l_bt_responsebyte As Byte() = l_obj_ws.UploadData(New Uri(l_str_url), "POST", l_byt_databyte)  '' consume el url cliente
            Dim l_str_RespuestaHTTP As String = System.Text.Encoding.UTF8.GetString(l_bt_responsebyte)
            Dim l_str_sincorchetes = l_str_RespuestaHTTP.Replace("[", "")
            l_str_sincorchetes = l_str_sincorchetes.Replace("]", "")
            l_str_JsonRespuesta = l_str_sincorchetes
            l_obj_ws.Dispose() '' libera el objeto

        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Dim respuestaerror As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim str = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                Dim mensaje = "mensaje: " & ex.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & str & "; bodyRequest: " + l_str_bodyJson
                respuestaerror.Close()
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_urlNuevo & "|" & mensaje
            Else
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_urlNuevo & "|" & ex.Message & "; bodyRequest: " + l_str_bodyJson
            End If

        Catch ex As Exception
            l_str_JsonRespuesta = "Fallo al armar consumo " + l_str_urlNuevo & "|" & ex.Message & "; bodyRequest: " + l_str_bodyJson
        End Try
        Return l_str_JsonRespuesta
    End Function

    ' :::::::::::::::::::::::::::::::::::::::::::::::::::::::
    '!!! DEPRECATED      USAR SAMMEAPI             !!!
    ' :::::::::::::::::::::::::::::::::::::::::::::::::::::::
    Public Function f_str_authenticateApi(ByVal p_str_url As String, ByVal p_str_usuario As String, ByVal p_str_clave As String) As String

        Dim l_str_JsonRespuesta As String = ""
        Dim l_str_urlNuevo As String = p_str_url '' url para consumir al APICliente
        Dim l_str_bodyJson As String
        l_str_bodyJson = "{ ""Username"":" & f_str_jsonTexto(p_str_usuario) & ", ""Password"": " & f_str_jsonTexto(p_str_clave) & ", ""app""  : ""sammWeb"", ""version"":""1.4.8.18"", ""dispositivo"":""aadf-af-adf-a-fdad-fa-f""}"
        Try

            Dim l_obj_ws = New WebClient()
            l_obj_ws.Headers("content-type") = "application/json; charset=utf-8"  ''confirma al APICliente que la entrada es Json
            Dim l_byt_databyte As Byte() = System.Text.Encoding.UTF8.GetBytes(l_str_bodyJson)  '' Arma un byte
            ' The path is appended with a leading "/", so the base url must not end with "/".
            Dim l_str_url = l_str_urlNuevo & "/api/login/authenticate"
            Dim l_bt_responsebyte As Byte() = l_obj_ws.UploadData(New Uri(l_str_url), "POST", l_byt_databyte)  '' consume el url cliente
            Dim l_str_RespuestaHTTP As String = System.Text.Encoding.UTF8.GetString(l_bt_responsebyte) '' obtiene la respuesta

            l_str_JsonRespuesta = l_str_RespuestaHTTP
            l_obj_ws.Dispose() '' libera el objeto

        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Dim respuestaerror As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim str = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                Dim mensaje = "mensaje: " & ex.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & str & "; bodyRequest: " + l_str_bodyJson
                respuestaerror.Close()
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_urlNuevo & "|" & mensaje
            Else
                l_str_JsonRespuesta = "Fallo al consumir " + l_str_urlNuevo & "|" & ex.Message & "; bodyRequest: " + l_str_bodyJson
            End If

        Catch ex As Exception
            l_str_JsonRespuesta = "Fallo al armar consumo " + l_str_urlNuevo & "|" & ex.Message & "; bodyRequest: " + l_str_bodyJson
        End Try
        Return l_str_JsonRespuesta
    End Function

    Private Function f_str_body(ByVal p_obj_data As Object) As String

        Dim l_str_body As String = ""
        Dim l_dr_row As DataRow

        ' p_obj_data is read late-bound through Rows. Each row appends one item to the
        ' doc_documento_solicitud array with the priority unquoted, e.g. a single row gives
        ' { "doc_documento_solicitud" : [{ ... }] }; no rows give an empty body.
        For Each l_dr_row In p_obj_data.Rows

            If l_str_body <> "" Then l_str_body = l_str_body & ", "
            l_str_body = l_str_body &
            "{ ""id_equipo"": " & f_str_jsonTexto(l_dr_row("id_equipo")) & ", " &
            """id_subtipoDocumento"": " & enu_subTipoDocumento.solicitudServicio & "," & """id_prioridadDocumento"": " & l_dr_row("id_prioridadDocumento") & ", " & """motivoServicio"": " & f_str_jsonTexto(l_dr_row("motivoServicio")) & "}"
        Next
        If l_str_body <> "" Then l_str_body = " { ""doc_documento_solicitud"" : [" & l_str_body & "] }"

        Return "" & l_str_body & ""

    End Function

    ''' <summary>
    ''' Arma el cuerpo del Json de envío al servicio web de las integraciones.
    ''' </summary>
    ''' <param name="p_obj_doc">Objeto documento a consumir.</param>
    ''' <param name="p_obj_estado"></param>
    ''' <param name="p_dtt_puntosIntegracion">datos de los puntos de integraciones a consumir.</param>
    ''' <returns></returns>
    Private Function f_str_bodySammApi(ByVal p_obj_doc As doc_documento, ByVal p_obj_estado As doc_estadoTipoDocumento,
                                ByVal p_dtt_puntosIntegracion As DataTable) As String
        Dim l_str_body As String = ""
        For Each l_dr_row As DataRow In p_dtt_puntosIntegracion.Rows
            ' Every integration point gets its own item with the same document id, e.g. document 7
            ' with points 3 and 5 gives [{id_documento:7,id_puntoIntegracion:
            ' 3},{id_documento:7,id_puntoIntegracion: 5}].
            l_str_body = l_str_body & "{id_documento:" & p_obj_doc.a_int_id & ",id_puntoIntegracion: " & l_dr_row("id_puntoIntegracion") & "},"
        Next
        '' Este código es para retirar la última coma al hacer el recorrido.
        If l_str_body <> "" Then l_str_body = l_str_body.Substring(0, l_str_body.Length - 1)
        ' An empty table yields "[]".
        Return "[" & l_str_body & "]"
    End Function


    Public Enum HttpMethods
        POST = 0
        PUT = 1
        GET_ = 2
    End Enum


    ''' <summary>
    ''' Para consumir rutas de APIs pasando un json y encabezado de autenticación si aplica.
    ''' </summary>
    ''' <param name="p_str_url">Ruta final de la API (Debe incluir la ruta base la cual se debe establecer en el web.config para la llave urlAPI)</param>
    ''' <param name="p_str_metodo">Métodos básico HTTP (Usar de la enumeración "HttpMethods")</param>
    ''' <param name="parametros">Aquí se adiciona el JSON del objeto (Usar la conversion con Newtonsoft "JsonConvert.SerializeObject()")</param>
    ''' <param name="p_str_token">Debe contener el "SecretAuth" si se usa alguna API.</param>
    ''' <returns>Si la respuesta es mayor a 300 es un error, solo se pueden manejar respuestas cortas por web services.</returns>
    Public Function f_str_ejecutarHTTP(ByVal p_str_url As String, ByVal p_str_metodo As String, ByVal parametros As String, Optional ByVal p_str_token As String = "") As String
        Dim l_str_RespuestaHTTP As String = String.Empty

        Try

            Dim l_obj_ws = New WebClient()
            ' With no proxy the request goes straight to the host and skips any system proxy
            ' settings.
            l_obj_ws.Proxy = Nothing

            l_obj_ws.Headers("content-type") = "application/json; charset=utf-8"  ''confirma al APICliente que la entrada es Json
            l_obj_ws.Headers("Connection") = "keep-alive"

            If Not String.IsNullOrEmpty(p_str_token) Then
                ' Only "Basic " is prefixed, so the token must already be the encoded credential;
                ' an empty or Nothing token sends no authorization header.
                l_obj_ws.Headers("authorization") = "Basic " & p_str_token ''esquema de seguridad
            End If

            Dim l_byt_databyte As Byte() = System.Text.Encoding.UTF8.GetBytes(parametros)  '' Arma un byte

            ' urlAPI and p_str_url are joined with no separator. The read sits inside the Try, so
            ' a missing key returns "Fallo al armar consumo" text here.
            Dim l_str_url As String = New System.Configuration.AppSettingsReader().GetValue("urlAPI", GetType(String)) & p_str_url
            ' UploadData always sends the body with the verb given.
            Dim l_bt_responsebyte As Byte() = l_obj_ws.UploadData(New Uri(l_str_url), p_str_metodo, l_byt_databyte)  '' consume el url cliente

            Dim l_str_JsonRespuesta As String = System.Text.Encoding.UTF8.GetString(l_bt_responsebyte) '' obtiene la respuesta
            l_str_RespuestaHTTP = l_str_JsonRespuesta
            l_obj_ws.Dispose() '' libera el objeto

        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Dim respuestaerror As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Dim str = New StreamReader(respuestaerror.GetResponseStream()).ReadToEnd
                Dim mensaje = "mensaje: " & ex.Message & "; statusCode: " & respuestaerror.StatusCode & "; bodyResponse: " & str & "; bodyRequest: " + parametros
                respuestaerror.Close()
                l_str_RespuestaHTTP = "Fallo al consumir " + p_str_url & "|" & mensaje
            Else
                l_str_RespuestaHTTP = "Fallo al consumir " + p_str_url & "|" & ex.Message & "; bodyRequest: " + parametros
            End If

        Catch ex As Exception
            l_str_RespuestaHTTP = "Fallo al armar consumo " + p_str_url & "|" & ex.Message & "; bodyRequest: " + parametros
        End Try

        Return l_str_RespuestaHTTP
    End Function

End Class

End Namespace
