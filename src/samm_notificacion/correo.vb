Imports System.IO
Imports System.Web
Imports System.Web.UI.Page
Imports capadatos.samm_datos
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports capadatos
Namespace samm_notificacion
    ''' <summary>
    ''' Sends notification emails defined by mail rules (rows of gen_envioCorreo) and records each
    ''' attempt in gen_registroEnvio and gen_detalleRegistroEnvio. Each public entry point selects
    ''' rule rows by the leading digit of envioCorreo_codigo and hands them to
    ''' f_str_envioCorreoXRegla, or hands a single row to f_str_envioCorreoXReglaXRegla. For each
    ''' rule, that code loads the triggering record, builds a recipient list and a MailMessage,
    ''' gathers attachments, and picks a subject and a template from the res_plantillaMail
    ''' resources, then passes a CorreoModel to f_str_enviarEMail. f_str_enviarEMail fills
    ''' placeholders from the record and posts the result to either the basic or the GSuite HTTP
    ''' endpoint, using the current user's session as credentials. Sender settings and
    ''' m_int_idUsuarioActual are instance state that the rule loops overwrite, so the user id must
    ''' be set before any API send. Errors travel as strings, where an empty string means success.
    ''' </summary>
    Public Class Correo
        ''' <summary>
        ''' Base site address. It replaces the relative "../../images/correo/" prefix in mail
        ''' bodies, so images in templates resolve to absolute addresses.
        ''' </summary>
        Private m_str_sitioWeb As String
        Private m_str_eid As String
        ''' <summary>
        ''' The five sender fields below are filled by s_inicializarRemitenteXDefecto from general
        ''' parameters, or by s_setRemitenteSegunReglaDeCorreo from a sender row. Only the SMTP path
        ''' f_str_enviarEMail(MailMessage) and f_bol_validarEnviodeCorreos read them.
        ''' </summary>
        Private m_str_correoServidor As String
        Private m_str_correoRemitente As String
        ''' <summary>
        ''' When true, SMTP uses SSL together with the configured port. When false, both are left at
        ''' SmtpClient defaults.
        ''' </summary>
        Private m_bol_correoCertificado As Boolean
        Private m_str_correoPuerto As String
        Private m_str_correoCredenciales As String
        ''' <summary>
        ''' User whose stored session authorises the API calls. The rule loops and the
        ''' positional-parameter sender set it. Otherwise it stays 0, and the session lookup then
        ''' filters on id_usuario_creo = 0.
        ''' </summary>
        Private m_int_idUsuarioActual As Integer

        ''' <summary>
        ''' The eid must be stored before the default sender is loaded, because every parameter
        ''' lookup in s_inicializarRemitenteXDefecto is keyed by it.
        ''' </summary>
        Public Sub New(p_str_web As String, p_str_eid As String)
            m_str_sitioWeb = p_str_web
            m_str_eid = p_str_eid
            s_inicializarRemitenteXDefecto()
        End Sub

        ''' <summary>
        ''' Loads the default sender from the "otros" group of general parameters for this eid. It
        ''' runs from the constructor and again whenever a rule names no valid sender, so the values
        ''' of one rule never carry over to the next.
        ''' </summary>
        Public Sub s_inicializarRemitenteXDefecto()
            m_str_correoServidor = Aplicacion.f_str_parametroGeneral(enu_config.correoServidor.ToString, "otros", m_str_eid)
            m_str_correoRemitente = Aplicacion.f_str_parametroGeneral(enu_config.correoRemitente.ToString, "otros", m_str_eid)
            ' The parameter text goes through CBool. Text such as "True", "False" or a number
            ' converts, and any other text raises InvalidCastException here. The IIf wrapper
            ' returns the same Boolean.
            m_bol_correoCertificado = CBool(IIf(CBool(Aplicacion.f_str_parametroGeneral(enu_config.correoCertificado.ToString, "otros", m_str_eid)), True, False))
            m_str_correoPuerto = Aplicacion.f_str_parametroGeneral(enu_config.correoPuerto.ToString, "otros", m_str_eid)
            m_str_correoCredenciales = Aplicacion.f_str_parametroGeneral(enu_config.correoCredenciales.ToString, "otros", m_str_eid)
        End Sub

        ''' <summary>
        ''' Overrides the sender with a gen_remitenteCorreo row. The instance is reused across rule
        ''' rows, so each call either replaces all five fields or restores the defaults. A partial
        ''' override is never left behind.
        ''' </summary>
        Public Sub s_setRemitenteSegunReglaDeCorreo(p_int_idRemitenteCorreo As Integer, Optional p_int_idUsuario As Integer = 1)
            Dim l_obj_gen_remitenteCorreo = New capadatos.samm_datos.gen_remitenteCorreo(p_int_idRemitenteCorreo, p_int_idUsuario)
            ' An id of 0 or less is treated as "row not found", and the code falls back to the
            ' parameter defaults.
            If l_obj_gen_remitenteCorreo.a_int_id > 0 Then
                m_str_correoServidor = l_obj_gen_remitenteCorreo.a_str_servidor
                m_str_correoRemitente = l_obj_gen_remitenteCorreo.a_str_remitenteCorreo
                m_bol_correoCertificado = l_obj_gen_remitenteCorreo.a_bol_certificado
                m_str_correoPuerto = l_obj_gen_remitenteCorreo.a_str_puerto
                m_str_correoCredenciales = l_obj_gen_remitenteCorreo.a_str_credenciales
            Else
                s_inicializarRemitenteXDefecto()
            End If
        End Sub

        ''' <summary>
        ''' Sends through the GSuite endpoint. It serialises the model into a JSON object,
        ''' authenticates with the current user's session, and converts the API reply into an error
        ''' string. Unlike the basic sender it adds no support Bcc and no bcc array. Because it
        ''' reads m_dtr_envioCorreo("id") directly, the model must carry a rule row.
        ''' </summary>
        Private Function f_str_enviarGSuiteEMail(p_obj_correoModel As CorreoModel) As String
            Dim l_str_response, l_str_url, l_str_credentials As String
            Dim l_dtr_sesiones As DataTable
            ' Looks for the current user's session rows, excluding those whose value is 'ok'. The
            ' first row returned supplies the password part of the Basic credentials.
            l_dtr_sesiones = capadatos.samm_datos.seg_sesion.f_dttseg_sesiones("sesion <> 'ok' and id_usuario_creo = " + m_int_idUsuarioActual.ToString, "", "sesion", m_str_eid)
            ' With no usable session, nothing is sent and this fixed message becomes the error
            ' seen by the caller.
            If l_dtr_sesiones.Rows.Count = 0 Then
                Return "No existe sesion de este usuario para enviar correo"
            End If
            Dim jsonArray As New JObject
            Dim l_obj_webservice As WebServices
            Dim l_obj_samApiResponse As SammapiResponse
            Dim l_bol_siEnviado As Boolean

            jsonArray.Add("Asunto", p_obj_correoModel.m_msg_mail.Subject)
            ' The body travels Base64-encoded from UTF-8, so HTML and accented characters reach
            ' the API without JSON escaping issues. The receiver has to decode it.
            jsonArray.Add("Cuerpo", Miscelanea.f_str_stringToBase64(p_obj_correoModel.m_str_cuerpo, System.Text.Encoding.UTF8))
            jsonArray.Add("Receptores", JArray.FromObject(p_obj_correoModel.m_strV_destinatarios))
            jsonArray.Add("ResponderA", p_obj_correoModel.m_str_responderA)
            ' Attachments serialise as ArchivosCorreoModel objects. For GSuite sends, the rule
            ' loops mostly fill them with file name and Base64 content, not paths.
            jsonArray.Add("Archivos", JArray.FromObject(p_obj_correoModel.m_strV_archivos))
            jsonArray.Add("IdEnvioCorreo", CInt(p_obj_correoModel.m_dtr_envioCorreo("id").ToString))

            l_obj_webservice = New WebServices
            l_str_url = "/api/notificaciones/correo/GSuite"
            ' Basic authentication uses the fixed user "token@envioCorreo" and the session value
            ' as password. The pair is Base64-encoded with Encoding.Default, not UTF-8.
            l_str_credentials = "Basic " + Miscelanea.f_str_stringToBase64("token@envioCorreo:" & l_dtr_sesiones.Rows(0)("sesion"), System.Text.Encoding.Default)
            l_str_response = l_obj_webservice.f_str_consumirSAMMAPI(WebServices.HttpMethods.POST.ToString(), l_str_url, jsonArray.ToString(), True, l_str_credentials)
            ' m_bol_exitoso is read from the same WebServices instance after the call. It decides
            ' whether the reply is parsed as a SammapiResponse.
            l_bol_siEnviado = l_obj_webservice.m_bol_exitoso
            If l_bol_siEnviado Then
                l_obj_samApiResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of SammapiResponse)(l_str_response)
                ' On a transport success, an API code of 200 yields "" and any other code yields
                ' its descripcion. For example, {respuesta: 500, descripcion: "x"} returns "x". On
                ' a transport failure, the raw response text is returned unchanged.
                l_str_response = IIf(l_obj_samApiResponse.respuesta = 200, String.Empty, l_obj_samApiResponse.descripcion)
            End If
            Return l_str_response
        End Function

        ''' <summary>
        ''' Sends a ready MailMessage over SMTP with the instance's sender settings. Any exception
        ''' is caught, and its message, plus the inner message joined by "-//-", is returned. An
        ''' empty return therefore means SmtpClient.Send completed.
        ''' </summary>
        Public Function f_str_enviarEMail(p_msg_mensaje As System.Net.Mail.MailMessage) As String
            Dim l_str_error As String
            Dim l_cli_correo As New System.Net.Mail.SmtpClient(m_str_correoServidor)
            Dim l_str_rutaSitio As String = m_str_sitioWeb
            f_str_enviarEMail = ""
            Try
                l_cli_correo.EnableSsl = m_bol_correoCertificado
                ' The port is only applied with SSL. A non-numeric port makes CInt throw, and that
                ' error comes back through the Catch as the returned string.
                If m_bol_correoCertificado Then l_cli_correo.Port = CInt(m_str_correoPuerto)
                If m_str_correoCredenciales <> "" Then
                    ' The sender address doubles as the SMTP user name. Credentials are attached
                    ' only when a password is configured.
                    Dim l_cre_autorizacion As New System.Net.NetworkCredential(m_str_correoRemitente, m_str_correoCredenciales)
                    l_cli_correo.Credentials = l_cre_autorizacion
                End If
                p_msg_mensaje.SubjectEncoding = System.Text.UTF8Encoding.UTF8
                p_msg_mensaje.BodyEncoding = System.Text.UTF8Encoding.UTF8
                ' The support address is added as Bcc only if it passes f_bln_esMailValido. An
                ' invalid one is skipped without error.
                s_agregarDestinatario(p_msg_mensaje.Bcc, Aplicacion.f_str_correoSoporte)
                ' A From set by the caller is kept. Only a missing From is filled with the
                ' configured sender.
                If p_msg_mensaje.From Is Nothing Then p_msg_mensaje.From = New System.Net.Mail.MailAddress(m_str_correoRemitente)
                l_cli_correo.Send(p_msg_mensaje)
            Catch ex As Exception
                l_str_error = ex.Message
                If ex.InnerException IsNot Nothing Then
                    l_str_error = l_str_error + "-//-" + ex.InnerException.Message
                End If
                f_str_enviarEMail = l_str_error
            End Try
        End Function

        ''' <summary>
        ''' Sends through the basic API endpoint. It has the same session lookup, JSON shape and
        ''' reply handling as the GSuite sender, plus a bcc array and tolerance for a model without
        ''' a rule row. Both f_str_enviarEMail(CorreoModel) for non-GSuite rules and the
        ''' positional-parameter overload end here.
        ''' </summary>
        Private Function f_str_enviarEMailSAMMAPI(p_obj_correoModel As CorreoModel) As String
            Dim l_int_idEnvioCorreo As Integer = 0
            Dim l_str_response, l_str_url, l_str_credentials, l_str_correoSoporte As String
            Dim l_dtr_sesiones As DataTable
            l_dtr_sesiones = capadatos.samm_datos.seg_sesion.f_dttseg_sesiones("sesion <> 'ok' and id_usuario_creo = " + m_int_idUsuarioActual.ToString, "", "sesion", m_str_eid)

            If l_dtr_sesiones.Rows.Count = 0 Then
                Return "No existe sesion de este usuario para enviar correo"
            End If
            l_str_correoSoporte = Aplicacion.f_str_correoSoporte
            ' The support address is appended to the model's own bcc list. Sending the same model
            ' twice would list it twice.
            If (f_bln_esMailValido(l_str_correoSoporte)) Then p_obj_correoModel.m_strV_bcc.Add(l_str_correoSoporte)
            ' Without a rule row, IdEnvioCorreo is sent as 0 instead of failing on the missing
            ' row.
            If p_obj_correoModel.m_dtr_envioCorreo IsNot Nothing Then l_int_idEnvioCorreo = CInt(p_obj_correoModel.m_dtr_envioCorreo("id").ToString)
            Dim jsonArray As New JObject
            Dim l_obj_webservice As WebServices
            Dim l_obj_samApiResponse As SammapiResponse
            Dim l_bol_siEnviado As Boolean

            jsonArray.Add("Asunto", p_obj_correoModel.m_msg_mail.Subject)
            jsonArray.Add("Cuerpo", Miscelanea.f_str_stringToBase64(p_obj_correoModel.m_str_cuerpo, System.Text.Encoding.UTF8))
            jsonArray.Add("Receptores", JArray.FromObject(p_obj_correoModel.m_strV_destinatarios))
            jsonArray.Add("ResponderA", p_obj_correoModel.m_str_responderA)
            jsonArray.Add("Archivos", JArray.FromObject(p_obj_correoModel.m_strV_archivos))
            jsonArray.Add("IdEnvioCorreo", l_int_idEnvioCorreo)
            jsonArray.Add("bcc", JArray.FromObject(p_obj_correoModel.m_strV_bcc))

            l_obj_webservice = New WebServices
            l_str_url = "api/notificaciones/correo/basic"
            l_str_credentials = "Basic " + Miscelanea.f_str_stringToBase64("token@envioCorreo:" & l_dtr_sesiones.Rows(0)("sesion"), System.Text.Encoding.Default)
            l_str_response = l_obj_webservice.f_str_consumirSAMMAPI(WebServices.HttpMethods.POST.ToString(), l_str_url, jsonArray.ToString(), True, l_str_credentials)
            l_bol_siEnviado = l_obj_webservice.m_bol_exitoso
            If l_bol_siEnviado Then
                l_obj_samApiResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of SammapiResponse)(l_str_response)
                l_str_response = IIf(l_obj_samApiResponse.respuesta = 200, String.Empty, l_obj_samApiResponse.descripcion)
            End If
            Return l_str_response
        End Function

        Private Sub s_agregarDestinatario(p_objV_correos As System.Net.Mail.MailAddressCollection, p_str_direccion As String)
            Try
                If f_bln_esMailValido(p_str_direccion) Then
                    p_objV_correos.Add(p_str_direccion)
                End If
            Catch ex As Exception
                Throw New Exception("Correo, s_agregarDestinatario: " + p_str_direccion + "--" + ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Overload for DataRow cells, which arrive as Object. Only String values are forwarded, so
        ''' DBNull cells add nothing.
        ''' </summary>
        Private Sub s_agregarDestinatario(p_objV_correos As System.Net.Mail.MailAddressCollection, p_obj_direccion As Object)
            If TypeOf (p_obj_direccion) Is String Then
                Dim l_str_direccion As String = p_obj_direccion
                s_agregarDestinatario(p_objV_correos, l_str_direccion)
            End If
        End Sub

        ''' <summary>
        ''' Replaces bracketed column names in a text with values from the first row of the table.
        ''' Empty text, a Nothing table or a table with no rows returns the text unchanged. The
        ''' special character is used only by the single-bracket pass.
        ''' </summary>
        Public Shared Function f_str_reemplazarTextoXDatos(p_str_texto As String, p_dtt_datos As DataTable, Optional p_str_caracterEspecial As String = "") As String
            If p_dtt_datos IsNot Nothing AndAlso p_dtt_datos.Rows.Count > 0 AndAlso p_str_texto <> "" Then
                ' The passes run widest first. The lazy single-bracket pattern applied to "[[x]]"
                ' would match "[[x]" and look up a column named "[x", and the double pattern
                ' applied to "[[[x]]]" would match "[[[x]]". Replacing triple, then double, then
                ' single brackets means each placeholder is consumed by its own pass.
                Dim l_regex_coleccionAtributos, l_regex_atributoMapeado, l_regex_atributoAsignadoOtabla As String
                l_regex_coleccionAtributos = "\[(.+?)\]" 'abre corchetes, captura cualquier cadena, cierra corchetes
                l_regex_atributoMapeado = "\[\[(.+?)\]\]"
                l_regex_atributoAsignadoOtabla = "\[\[\[(.+?)\]\]\]"

                '\[\[\[(.+?)\]\]\]  es un \[(.+?)\] repetido 3 veces
                p_str_texto = f_str_expresionesRegulares(p_str_texto, p_dtt_datos, l_regex_atributoAsignadoOtabla, True, True)
                ' Double brackets receive encrypted values. Triple brackets, handled just before,
                ' receive values that are encrypted and then URL-encoded.
                p_str_texto = f_str_expresionesRegulares(p_str_texto, p_dtt_datos, l_regex_atributoMapeado, True) 'busncando todas las coincidencias con [[ ]]
                ' Single brackets receive raw column values. When p_str_caracterEspecial is set,
                ' only "[col]" immediately followed by that character is replaced.
                p_str_texto = f_str_expresionesRegulares(p_str_texto, p_dtt_datos, l_regex_coleccionAtributos, False, False, p_str_caracterEspecial)
            End If
            Return p_str_texto
        End Function

        ''' <summary>
        ''' Prepares and dispatches a rule mail. The steps run in this order: column placeholders
        ''' are filled from m_dtt_datos, relative image paths get the site prefix, and the
        ''' evaluation link parameters are percent-encoded. The model then goes to the GSuite or the
        ''' basic sender according to m_bol_esGSuite. The subject and recipients must already be set
        ''' by the caller.
        ''' </summary>
        Public Function f_str_enviarEMail(p_obj_correoModel As CorreoModel) As String
            Dim l_str_error As String = ""

            p_obj_correoModel.m_str_cuerpo = f_str_reemplazarTextoXDatos(p_obj_correoModel.m_str_cuerpo, p_obj_correoModel.m_dtt_datos)
            ' For example, "../../images/correo/logo.png" becomes the site address followed by
            ' "/images/correo/logo.png".
            p_obj_correoModel.m_str_cuerpo = p_obj_correoModel.m_str_cuerpo.Replace("../../images/correo/", m_str_sitioWeb + "/images/correo/")
            ' Encoding runs after substitution, because the evaluation link parameters usually
            ' come from substituted values.
            p_obj_correoModel.m_str_cuerpo = f_str_codificarHTML(p_obj_correoModel.m_str_cuerpo)

            If Not p_obj_correoModel.m_bol_esGSuite Then
                l_str_error = f_str_enviarEMailSAMMAPI(p_obj_correoModel)
            Else
                l_str_error = f_str_enviarGSuiteEMail(p_obj_correoModel)
            End If

            Return l_str_error
        End Function

        ''' <summary>
        ''' Builds an attachment holding the last path segment as name and the file content as
        ''' Base64. Both "\" and "/" count as separators, so "C:\tmp\r.pdf" and "tmp/r.pdf" both
        ''' give "r.pdf".
        ''' </summary>
        Private Function f_obj_agregarArchivo(p_str_ruta As String) As ArchivosCorreoModel
            Dim l_obj_archivo As New ArchivosCorreoModel
            l_obj_archivo.nombre = p_str_ruta
            Dim l_strV_array As String() = (p_str_ruta.Split("\"c, "/"c))
            l_obj_archivo.nombre = l_strV_array.GetValue(l_strV_array.Length - 1)
            l_obj_archivo.base64 = Miscelanea.f_str_convertirArchivoToBase64(p_str_ruta)
            Return l_obj_archivo
        End Function

        ''' <summary>
        ''' Generates a text attachment for a scheduling row. It reads a template from
        ''' res_plantillaMail, fills placeholders from row 0 of the data and from the linked
        ''' document, writes the file into the temp folder, and returns its path. When the template
        ''' is missing or empty, it returns "" and writes nothing. Row 0 must provide id,
        ''' id_usuario, id_documento.ot, desde_fh, duracion and comentario.
        ''' </summary>
        Private Function f_str_crearArchivoAdjuntoProgramacion(p_str_carpetaTemp As String, p_str_key As String, p_dtt_datos As DataTable) As String
            Dim l_date_inicioServicio, l_date_fin As Date
            Dim l_dtr_fila As DataRow
            Dim l_obj_otDocumento As DOC_DOCUMENTO_OT
            ' Templates live in the App_GlobalResources assembly under the base name
            ' Resources.res_plantillaMail. GetString returns Nothing for an unknown key.
            Dim l_obj_resources = New System.Resources.ResourceManager("Resources.res_plantillaMail", System.Reflection.Assembly.Load("App_GlobalResources"))
            Dim l_str_archivo, l_str_archivoAruta As String
            l_dtr_fila = p_dtt_datos.Rows(0)
            Dim l_obj_usuario = New seg_usuario(CInt(l_dtr_fila("id_usuario")), 0)

            l_obj_otDocumento = New doc_documento_ot(CInt(l_dtr_fila("id_documento.ot")), 0)
            l_date_inicioServicio = l_dtr_fila("desde_fh")
            ' The end time is the start plus duracion hours. A start of 14:30:00 with duracion 2
            ' gives 16:30:00.
            l_date_fin = l_dtr_fila("desde_fh").AddHours(l_dtr_fila("duracion"))


            Dim l_str_error As String
            ' The key is split on "." into template name and extension. Key "plan.txt" reads
            ' resource "plan" and writes a .txt file. A key without a dot makes Split(".")(1)
            ' throw when the path is built.
            l_str_archivo = l_obj_resources.GetString(p_str_key.Split(".")(0))

            ' The file name combines template name, record id and user id, so parallel records or
            ' users do not share a file. The temp folder is concatenated directly, so it needs its
            ' own trailing separator.
            l_str_archivoAruta = p_str_carpetaTemp + p_str_key.Split(".")(0) + "_" & l_dtr_fila("id") & "_" & l_obj_usuario.a_int_id & "." & p_str_key.Split(".")(1)

            ' In VB a Nothing string equals "", so a missing resource key also takes the Else
            ' branch and yields an empty path.
            If l_str_archivo <> "" Then
                l_str_archivo = l_str_archivo.Replace("[DESCRIPCION]", l_dtr_fila("comentario"))
                ' Dates and hours are taken from the time shifted forward five hours, while
                ' minutes and seconds come from the unshifted value. Adding whole hours leaves
                ' those unchanged. For an end of 16:30:00, DTFIN holds the yyyyMMdd of the shifted
                ' moment and HRFIN is "213000".
                l_str_archivo = l_str_archivo.Replace("[DTFIN]", Format(l_date_fin.AddHours(5), "yyyy") + Format(l_date_fin.AddHours(5), "MM") + Format(l_date_fin.AddHours(5), "dd"))
                l_str_archivo = l_str_archivo.Replace("[HRFIN]", Format(l_date_fin.AddHours(5), "HH") + Format(l_date_fin, "mm") + Format(l_date_fin, "ss"))
                l_str_archivo = l_str_archivo.Replace("[DTINICIO]", Format(l_date_inicioServicio.AddHours(5), "yyyy") + Format(l_date_inicioServicio.AddHours(5), "MM") + Format(l_date_inicioServicio.AddHours(5), "dd"))
                l_str_archivo = l_str_archivo.Replace("[HRINICIO]", Format(l_date_inicioServicio.AddHours(5), "HH") + Format(l_date_inicioServicio, "mm") + Format(l_date_inicioServicio, "ss"))
                l_str_archivo = l_str_archivo.Replace("[UBICACION]", l_obj_otDocumento.a_str_direccionUbicacion)
                ' PRIORIDAD is "1" only when the document's priority code is exactly "ALTA". Any
                ' other code gives "0".
                l_str_archivo = l_str_archivo.Replace("[PRIORIDAD]", CStr(IIf(New doc_prioridadDocumento(l_obj_otDocumento.a_int_id_prioridadDocumento, 0).a_str_prioridadDocumento_codigo = "ALTA", "1", "0")))
                l_str_archivo = l_str_archivo.Replace("[ASUNTO]", l_obj_otDocumento.a_str_documento_ot)
                Dim l_fil_temp As FileStream
                Try
                    ' The file is created and closed first so that path or permission errors
                    ' surface here with this method's name. f_str_guardarArchivoPlano then
                    ' overwrites it with the content.
                    l_fil_temp = File.Create(l_str_archivoAruta)
                    l_fil_temp.Close()
                Catch ex As Exception
                    Throw New Exception("Correo, f_str_crearArchivoAdjuntoProgramacion: " + ex.Message)
                End Try

                l_str_error = f_str_guardarArchivoPlano(l_str_archivoAruta, l_str_archivo)
                If l_str_error <> "" Then
                    Throw New Exception("Correo, f_str_crearArchivoAdjuntoProgramacion: " + l_str_error)
                End If
            Else
                l_str_archivoAruta = ""
            End If

            Return l_str_archivoAruta
        End Function



        ''' <summary>
        ''' Writes the text to the path, overwriting any existing file. It returns "" on success or
        ''' the write error message. The StreamWriter constructor runs outside the Try, so an
        ''' invalid path or denied access throws to the caller instead of being returned.
        ''' </summary>
        Public Shared Function f_str_guardarArchivoPlano(p_str_ruta As String, p_str_texto As String) As String
            Dim l_wr_escritor As New StreamWriter(p_str_ruta)
            Dim l_str_error As String = ""
            Try
                l_wr_escritor.Write(p_str_texto)
            Catch ex As Exception
                l_str_error = ex.Message
            Finally
                'cerrar el escritor
                l_wr_escritor.Close()
            End Try
            Return l_str_error
        End Function

        Private Function f_str_validarCorreosDestinatarios(p_str_correosDestinatarios As String) As String
            Dim l_str_error As String = ""
            If p_str_correosDestinatarios <> "" Then
                If p_str_correosDestinatarios.Contains(" ") Then
                    l_str_error = l_str_error + Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") + Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "correo_contieneEspacios") + "<br>"
                End If
            Else
                l_str_error = l_str_error + Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") + Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "correo_sinEmailDestinatario") + "<br>"
            End If
            Return l_str_error
        End Function

        ''' <summary>
        ''' When p_bol_convertABase64 is false, the attachment carries the full path as its name and
        ''' no content, leaving the receiver to resolve the path. When it is true, it carries the
        ''' file name and Base64 content, like the single-argument overload.
        ''' </summary>
        Private Function f_obj_agregarArchivo(p_str_ruta As String, p_bol_convertABase64 As Boolean) As ArchivosCorreoModel
            Dim l_obj_archivo As New ArchivosCorreoModel
            l_obj_archivo.nombre = p_str_ruta
            If p_bol_convertABase64 Then
                Dim l_strV_array As String() = (p_str_ruta.Split("\"c, "/"c))
                l_obj_archivo.nombre = l_strV_array.GetValue(l_strV_array.Length - 1)
                l_obj_archivo.base64 = Miscelanea.f_str_convertirArchivoToBase64(p_str_ruta)
            End If

            Return l_obj_archivo
        End Function

        ''' <summary>
        ''' Core rule loop. For each rule row, it loads the record p_int_idPrincipal from the rule's
        ''' table, logs a registroEnvio and one detail row, collects recipients and attachments,
        ''' picks subject and template, and sends. It then updates the detail with the outcome.
        ''' Rules whose record is not found are skipped with no log and no error. The return joins
        ''' the error text of rules that were not sent, so "" covers both full success and no
        ''' matching rules.
        ''' </summary>
        Private Function f_str_envioCorreoXRegla(p_dtt_envios As DataTable, p_int_idPrincipal As Integer, p_str_carpetaTemp As String, p_str_eid As String,
                                            p_str_uid As String, p_int_usuarioActual As Integer, Optional p_dtt_correosAlternativos As DataTable = Nothing,
                                            Optional p_strV_rutaReporte() As String = Nothing, Optional p_strV_rutaAdjuntos() As String = Nothing,
                                            Optional p_dtt_correos As DataTable = Nothing, Optional p_str_responderA As String = "") As String
            Dim l_dtr_dato As DataRow
            Dim l_dtt_destinatarios As DataTable
            Dim l_msg_mail As System.Net.Mail.MailMessage
            Dim l_obj_correoModel As CorreoModel
            Dim l_dtt_datosPrincipal, l_dtt_registroEnvio As DataTable
            Dim l_str_textoError As String = ""
            Dim l_str_erroresReglas As String = ""
            Dim l_bol_correoEnviado As Boolean
            Dim l_lst_archivosAdjunto As List(Of ArchivosCorreoModel)
            ' Set before any send, because the API senders read it to find the session that
            ' authorises the call.
            m_int_idUsuarioActual = p_int_usuarioActual
            For Each l_dtr_dato In p_dtt_envios.Rows
                ' Message, model and attachment list are recreated per rule, so recipients and
                ' files never leak from one rule to the next.
                l_msg_mail = New System.Net.Mail.MailMessage()
                l_obj_correoModel = New CorreoModel
                l_lst_archivosAdjunto = New List(Of ArchivosCorreoModel)
                ' A null GSuite flag means the basic API sender.
                Dim l_bol_esDBNULL = Miscelanea.f_bol_esDBNULL(l_dtr_dato("gen_remitenteCorreo_esGSuite").GetType)
                If l_bol_esDBNULL Then
                    l_obj_correoModel.m_bol_esGSuite = False
                Else
                    l_obj_correoModel.m_bol_esGSuite = CBool(l_dtr_dato("gen_remitenteCorreo_esGSuite"))
                End If

                ' All rule queries in this class request id_remitenteCorreo, so every rule
                ' re-selects its sender or falls back to defaults. The value must be numeric,
                ' because CInt does not accept DBNull.
                If (p_dtt_envios.Columns.Contains("id_remitenteCorreo")) Then
                    s_setRemitenteSegunReglaDeCorreo(CInt(l_dtr_dato("id_remitenteCorreo")))
                End If

                ' A table name containing "v_" anywhere is read through f_dtt_tablasIDAE, which
                ' takes no eid. Other tables go through f_dtt_datosXtabla scoped by p_str_eid.
                If l_dtr_dato("tabla").ToString.Contains("v_") Then
                    l_dtt_datosPrincipal = capadatos.samm_datos.tablas.f_dtt_tablasIDAE(l_dtr_dato("tabla"), "*", "id=" + p_int_idPrincipal.ToString)
                Else
                    l_dtt_datosPrincipal = Aplicacion.f_dtt_datosXtabla(l_dtr_dato("tabla"), "id=" + p_int_idPrincipal.ToString, "*", p_str_eid)
                End If

                l_bol_correoEnviado = False
                If l_dtt_datosPrincipal.Rows.Count > 0 Then
                    Dim l_str_descRegistro As String = Aplicacion.f_str_textoRecurso("res_metadata", "gen_envioCorreo_inicioEnvioMasivo")
                    ' The start-of-send log is inserted before anything else. Its id is recovered
                    ' further down by taking the newest active registroEnvio of this rule. The
                    ' insert result is not checked.
                    Me.f_str_registrarEnvioCorreo(l_str_descRegistro, l_dtr_dato("tabla"), False, l_dtr_dato("id"), 0, p_int_usuarioActual, p_str_uid, p_str_eid)
                    ' email_tercero carries the final comma-separated recipient list. The detail
                    ' insert and the single-rule resend compare against it.
                    l_dtt_datosPrincipal.Columns.Add("email_tercero")

                    'Asignacion de correos(otros correos del evento + correos de los destinatarios en la regla)
                    Dim l_str_destinatarios As String = ""

                    ' An explicit p_dtt_correos replaces the role-based recipients of the rule
                    ' entirely. correoAdicional and alternative recipients are still added
                    ' afterwards.
                    If Not p_dtt_correos Is Nothing Then
                        For Each l_dtr_dato_correos As DataRow In p_dtt_correos.Rows
                            If l_dtr_dato_correos("email").ToString.Split(",").Length > 0 Then
                                For Each l_str_correo As String In l_dtr_dato_correos("email").ToString.Split(",")
                                    s_agregarDestinatario(l_msg_mail.To, l_str_correo)
                                    l_str_destinatarios = l_str_destinatarios + l_str_correo + ","
                                Next
                            Else
                                s_agregarDestinatario(l_msg_mail.To, l_dtr_dato_correos("email"))
                                l_str_destinatarios &= l_dtr_dato_correos("email") & ","
                            End If
                        Next
                    Else
                        ' Role-based recipients are users whose cargo is linked to this rule.
                        l_dtt_destinatarios = f_dtt_obtenerDestinatarios(l_dtr_dato("id"), p_str_eid)
                        For Each l_dtr_dato_destinatario As DataRow In l_dtt_destinatarios.Rows
                            If l_dtr_dato_destinatario("email").ToString.Split(",").Length > 0 Then
                                For Each l_str_correo As String In l_dtr_dato_destinatario("email").ToString.Split(",")
                                    s_agregarDestinatario(l_msg_mail.To, l_str_correo)
                                    l_str_destinatarios = l_str_destinatarios + l_str_correo + ","
                                Next
                            Else
                                s_agregarDestinatario(l_msg_mail.To, l_dtr_dato_destinatario("email"))
                                l_str_destinatarios &= l_dtr_dato_destinatario("email") & ","
                            End If
                        Next
                    End If

                    ' correoAdicional is a "-"-separated list of "table|condition" pairs. It is
                    ' used only when it is not null, not empty, and estrategia is not 2. A pair
                    ' without "|" makes Split("|")(1) throw.
                    If (Not Miscelanea.f_bol_esDBNULL(l_dtr_dato("correoAdicional").GetType) AndAlso l_dtr_dato("correoAdicional") <> "") And l_dtr_dato("estrategia") <> 2 Then
                        Dim l_strV_correoAdicional As String = l_dtr_dato("correoAdicional")
                        Dim l_str_tabla, l_str_condicion As String
                        For Each l_str_tablaCondicion In l_strV_correoAdicional.Split("-")
                            l_str_tabla = l_str_tablaCondicion.ToString.Split("|")(0)
                            l_str_condicion = l_str_tablaCondicion.ToString.Split("|")(1)
                            ' Condition placeholders use "*" as the special character.
                            ' "id='[id_cliente]*'" becomes "id='15'", and any quote in the value
                            ' is doubled. A "[col]" without the trailing "*" stays as written.
                            l_str_condicion = f_str_reemplazarTextoXDatos(l_str_condicion, l_dtt_datosPrincipal, "*")
                            l_dtt_destinatarios = Aplicacion.f_dtt_datosXtabla(l_str_tabla, l_str_condicion, "email", p_str_eid)
                            If l_dtt_destinatarios.Columns.Contains("email") Then

                                For Each l_dtr_dato_destinatario As DataRow In l_dtt_destinatarios.Rows
                                    If l_dtr_dato_destinatario("email").ToString.Split(",").Length > 0 Then
                                        For Each l_str_correo As String In l_dtr_dato_destinatario("email").ToString.Split(",")
                                            s_agregarDestinatario(l_msg_mail.To, l_str_correo)
                                            l_str_destinatarios = l_str_destinatarios + l_str_correo + ","
                                        Next
                                    Else
                                        s_agregarDestinatario(l_msg_mail.To, l_dtr_dato_destinatario("email"))
                                        l_str_destinatarios &= l_dtr_dato_destinatario("email") & ","
                                    End If
                                Next
                            End If

                        Next


                    End If
                    ' Alternative recipients are always added on top of the earlier ones, never
                    ' instead of them.
                    If Not p_dtt_correosAlternativos Is Nothing AndAlso p_dtt_correosAlternativos.Rows.Count > 0 Then
                        If p_dtt_correosAlternativos.Columns.Contains("email") Then
                            For Each l_dtr_destinatario As DataRow In p_dtt_correosAlternativos.Rows
                                If l_dtr_destinatario("email").ToString.Split(",").Length > 0 Then
                                    For Each l_str_correo As String In l_dtr_destinatario("email").ToString.Split(",")
                                        s_agregarDestinatario(l_msg_mail.To, l_str_correo)
                                        l_str_destinatarios = l_str_destinatarios + l_str_correo + ","
                                    Next
                                Else
                                    s_agregarDestinatario(l_msg_mail.To, l_dtr_destinatario("email"))
                                    l_str_destinatarios &= l_dtr_destinatario("email") & ","
                                End If
                            Next
                        End If
                    End If

                    ' A validation failure does not stop the send. Its text stays in
                    ' l_str_textoError and is stored in the detail row. It reaches the return
                    ' value only if the send itself also fails.
                    l_str_textoError = Me.f_str_validarCorreosDestinatarios(l_str_destinatarios)
                    If l_str_textoError = "" Then
                        ' A passing validation guarantees a non-empty string ending in a comma, so
                        ' dropping the last character cannot go negative. On failure, the trailing
                        ' comma is kept.
                        l_dtt_datosPrincipal.Rows(0)("email_tercero") = l_str_destinatarios.Substring(0, l_str_destinatarios.Length - 1)
                    Else
                        l_dtt_datosPrincipal.Rows(0)("email_tercero") = l_str_destinatarios
                    End If

                    'Archivos Adjuntos Automaticos
                    l_dtt_registroEnvio = capadatos.samm_datos.gen_registroEnvio.f_dttgen_registroEnvios("active = 1 and id_envioCorreo = " & l_dtr_dato("id") & " ", " id DESC  ", " TOP 1 id ", p_str_eid)
                    ' Uses the newest registroEnvio of this rule, assumed to be the one inserted
                    ' above. Rows(0) throws if none exists. Passing 0 as the previous registro id
                    ' always inserts a detail row marked to send.
                    Me.f_str_insertarCorreosRegistroEnvio(l_dtt_datosPrincipal, CInt(l_dtt_registroEnvio.Rows(0)("id")), p_int_usuarioActual, p_str_uid, p_str_eid, 0)

                    If Not Miscelanea.f_bol_esDBNULL(l_dtr_dato("plantillaAdjunto").GetType) AndAlso l_dtr_dato("plantillaAdjunto") <> "" Then
                        ' The generated file path goes through f_obj_agregarArchivo with the
                        ' GSuite flag. GSuite rules get its content inline, and basic rules get
                        ' only the path.
                        l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(f_str_crearArchivoAdjuntoProgramacion(p_str_carpetaTemp, CStr(l_dtr_dato("plantillaAdjunto")), l_dtt_datosPrincipal), l_obj_correoModel.m_bol_esGSuite))
                    End If

                    'Archivos Adjuntos Manuales

                    If l_dtr_dato("id_reporte") > 0 AndAlso (l_dtr_dato("envioCorreo_codigo").ToString.StartsWith(3 & "_") Or l_dtr_dato("envioCorreo_codigo").ToString.StartsWith(2 & "_")) Then
                        'Reporte Tecnico
                        Dim l_obj_webservice As WebServices = New WebServices(Aplicacion.f_str_sitioWeb, p_str_eid)
                        ' Rules with a report id whose code starts with "3_" or "2_" also attach
                        ' the record's report, located by WebServices.f_str_pathReporte.
                        l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(l_obj_webservice.f_str_pathReporte(p_int_idPrincipal, l_dtr_dato("id_reporte"), p_str_eid), l_obj_correoModel.m_bol_esGSuite))
                    End If
                    ' Caller-supplied report and attachment paths are always read into Base64,
                    ' whatever the sender type.
                    If Not p_strV_rutaReporte Is Nothing Then
                        For Each l_str_ruta As String In p_strV_rutaReporte
                            l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(l_str_ruta, True))
                        Next
                    End If

                    If Not p_strV_rutaAdjuntos Is Nothing Then
                        For Each l_str_ruta As String In p_strV_rutaAdjuntos
                            l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(l_str_ruta, True))
                        Next
                    End If

                    Dim l_str_maximo As String = ""
                    Dim l_dtt_resultado As DataTable = capadatos.samm_datos.gen_config.f_dttgen_configes("modulo = 'general' AND config='archivosEnBD'", "eid", "id, config,valor", "01")
                    l_str_maximo = l_dtt_resultado.Rows(0)("valor")
                    Dim l_int_id As Integer = l_dtr_dato("id")
                    Dim l_str_file_dir As String

                    ' Every file in archivos/gen_envioCorreo/<rule id> under the application root
                    ' is attached. This needs a current HTTP request, because HttpContext.Current
                    ' is dereferenced.
                    l_str_file_dir = HttpContext.Current.Server.MapPath("~/")

                    ' Path.Combine inserts the separators, so the mapped root may or may not end
                    ' in one.
                    l_str_file_dir = Path.Combine(l_str_file_dir, "archivos", "gen_envioCorreo", l_int_id.ToString)
                    If Directory.Exists(l_str_file_dir) Then
                        Dim l_strV_listaArchivos As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                        l_strV_listaArchivos = My.Computer.FileSystem.GetFiles(l_str_file_dir)
                        Dim l_str_archivoPlano As String
                        For Each l_str_archivoPlano In l_strV_listaArchivos
                            l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(l_str_archivoPlano, l_obj_correoModel.m_bol_esGSuite))
                        Next
                    End If

                    'Reemplazo de palabraClaves en el asunto
                    If l_dtr_dato("envioCorreo").ToString.Contains("[") And l_dtr_dato("envioCorreo").ToString.Contains("]") Then
                        ' Subjects containing both "[" and "]" go through the same three-pass
                        ' substitution as bodies. Other subjects are used verbatim.
                        l_msg_mail.Subject = Me.f_str_reemplazarTextoXDatos(l_dtr_dato("envioCorreo"), l_dtt_datosPrincipal)
                    Else
                        l_msg_mail.Subject = l_dtr_dato("envioCorreo")
                    End If

                    ' The template is resource "<second segment>" of envioCorreo_codigo, so code
                    ' "4_abc" loads resource "abc". A null or empty code leaves no template. A
                    ' code without "_" throws on Split("_")(1).
                    Dim l_obj_resources = New System.Resources.ResourceManager("Resources.res_plantillaMail", System.Reflection.Assembly.Load("App_GlobalResources"))
                    Dim l_str_plantilla As String = ""
                    If l_dtr_dato("envioCorreo_codigo").GetType.ToString = "System.DBNull" OrElse Not l_dtr_dato("envioCorreo_codigo") <> "" Then
                    Else
                        l_str_plantilla = l_obj_resources.GetString(l_dtr_dato("envioCorreo_codigo").ToString.Split("_")(1))
                    End If

                    ' Reply-To is set only for an address that passes the regex. An invalid one is
                    ' ignored without error.
                    If p_str_responderA <> "" Then
                        Dim l_bol_correoValido = CBool(f_bln_esMailValido(p_str_responderA))
                        If l_bol_correoValido Then
                            Dim l_email_responder = New System.Net.Mail.MailAddress(p_str_responderA)
                            l_msg_mail.ReplyTo = l_email_responder
                        End If
                    End If

                    Dim l_str_errorEnvio As String = ""
                    ' The body is the raw template. Placeholders are filled later inside
                    ' f_str_enviarEMail from m_dtt_datos, which is the record with email_tercero
                    ' added.
                    If l_str_plantilla <> "" Then
                        l_obj_correoModel.m_str_cuerpo = l_str_plantilla
                        ' API recipients come from email_tercero split on commas. This list
                        ' includes pieces that failed validation, and the empty entries created by
                        ' null cells, unlike the To collection.
                        l_obj_correoModel.m_strV_destinatarios.AddRange(l_dtt_datosPrincipal.Rows(0)("email_tercero").ToString.Split(","))
                        l_obj_correoModel.m_dtr_envioCorreo = l_dtr_dato
                        l_obj_correoModel.m_dtt_datos = l_dtt_datosPrincipal
                        l_obj_correoModel.m_msg_mail = l_msg_mail
                        l_obj_correoModel.m_str_responderA = p_str_responderA
                        l_obj_correoModel.m_strV_archivos = l_lst_archivosAdjunto
                        l_str_errorEnvio = l_str_errorEnvio & Me.f_str_enviarEMail(l_obj_correoModel)
                        If l_str_errorEnvio <> "" Then
                            l_str_textoError = l_str_textoError & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorServidor") & l_str_errorEnvio & "<br>"
                        End If
                    Else
                        l_str_textoError = l_str_textoError & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorPlantilla") & "<br>"
                    End If

                    ' A rule counts as sent only when a template existed and the sender returned
                    ' "". Recipient validation errors do not affect this flag.
                    If l_str_plantilla <> "" AndAlso l_str_errorEnvio = "" Then
                        l_bol_correoEnviado = True
                    End If
                    ' The detail row for this record is updated with the collected text and the
                    ' outcome, and its resend flag is cleared.
                    Me.f_str_actualizarDetalleRegistroEnvio(p_int_idPrincipal, l_dtt_registroEnvio.Rows(0)("id"), l_str_textoError, l_bol_correoEnviado, False, p_int_usuarioActual, p_str_eid)
                    ' Errors of sent rules are recorded only in the detail row and are not
                    ' returned.
                    If Not l_bol_correoEnviado Then l_str_erroresReglas &= l_str_textoError
                End If
            Next
            Return l_str_erroresReglas
        End Function

        ''' <summary>
        ''' Resends one rule for one record under an existing registroEnvio. It does no logging of
        ''' its own and always uses user 1 for the session lookup. It proceeds only when a pending
        ''' detail row (active, not sent, to send) exists and its email equals the record's
        ''' email_tercero column, so the rule's table must have that column. Single address cells
        ''' are not comma-split here, except for rule "7". No report or rule-folder attachments are
        ''' added.
        ''' </summary>
        Private Function f_str_envioCorreoXReglaXRegla(p_dtr_envios As DataRow, p_int_idPrincipal As Integer, p_str_carpetaTemp As String,
                                             p_str_eid As String, p_int_idRegistroEnvio As Integer, Optional p_dtt_correosAlternativos As DataTable = Nothing,
                                             Optional p_strV_rutaReporte() As String = Nothing, Optional p_strV_rutaAdjuntos() As String = Nothing,
                                             Optional p_dtt_correos As DataTable = Nothing, Optional p_str_responderA As String = "") As String
            Dim l_dtt_destinatarios As DataTable
            Dim l_msg_mail As New System.Net.Mail.MailMessage()
            Dim l_obj_correoModel As CorreoModel
            Dim l_dtt_datosPrincipal As DataTable
            Dim l_str_textoError As String = ""
            Dim l_lst_archivosAdjunto As New List(Of ArchivosCorreoModel)
            m_int_idUsuarioActual = 1
            ' The rule category is the text before the first "_". For "7_abc" it is "7".
            Dim l_str_codigoRegla As String = p_dtr_envios("envioCorreo_codigo").Split("_")(0)
            l_obj_correoModel = New CorreoModel
            ' Assigned directly from the row, so a null GSuite flag raises a cast error here
            ' instead of defaulting to the basic sender.
            l_obj_correoModel.m_bol_esGSuite = p_dtr_envios("gen_remitenteCorreo_esGSuite")
            If (p_dtr_envios.Table.Columns.Contains("id_remitenteCorreo")) Then
                s_setRemitenteSegunReglaDeCorreo(CInt(p_dtr_envios("id_remitenteCorreo")))
            End If

            Dim l_dtt_datosTablaPrincipal As DataTable
            ' The record is read with a plain select on the rule's table. This lookup decides
            ' between sending and the "id not found" error.
            l_dtt_datosTablaPrincipal = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando("select * from " & p_dtr_envios("tabla") & " where id = " & p_int_idPrincipal)
            If l_dtt_datosTablaPrincipal.Rows.Count > 0 Then
                Dim l_dtt_destinatario As DataTable
                Dim l_dtr_destinatario As DataRow

                ' Only the newest pending detail row is considered. Rows(0) throws when none
                ' matches.
                l_dtt_destinatario = capadatos.samm_datos.gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("active = 1 and enviado = 0 and enviar = 1 and idObjeto = " & p_int_idPrincipal & " and id_registroEnvio = " & p_int_idRegistroEnvio, " id DESC  ", " TOP 1 * ", p_str_eid)

                Dim l_str_destinatarios As String = ""

                ' When the stored detail email differs from the record's current email_tercero,
                ' nothing is sent and the destinatario error is returned.
                If l_dtt_destinatario.Rows(0)("email") = l_dtt_datosTablaPrincipal.Rows(0)("email_tercero") Then
                    If Not p_dtt_correos Is Nothing Then
                        For Each l_dtr_dato_correos As DataRow In p_dtt_correos.Rows
                            s_agregarDestinatario(l_msg_mail.To, l_dtr_dato_correos("email"))
                            l_str_destinatarios &= l_dtr_dato_correos("email") & ","
                        Next
                    Else
                        ' Rule "7" sends to the addresses held in the record's own email_tercero.
                        ' Other rules use the role-based recipients.
                        If l_str_codigoRegla = "7" Then
                            Dim l_dtt_tablaEspecial As DataTable
                            l_dtt_tablaEspecial = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando("select * from " & p_dtr_envios("tabla") & " where id = " & p_int_idPrincipal)
                            Dim l_dtr_tablaEspecial As DataRow
                            l_dtr_tablaEspecial = l_dtt_tablaEspecial.Rows(0)
                            Dim l_str_correo As String
                            If Miscelanea.f_bol_esDBNULL(l_dtr_tablaEspecial("email_tercero").GetType) Then
                                ' A null email_tercero adds no real address, but writes "NULL,"
                                ' into the list. That list is non-empty and passes validation, and
                                ' the API then receives the single recipient "NULL".
                                s_agregarDestinatario(l_msg_mail.To, "")
                                l_str_destinatarios = l_str_destinatarios & "NULL" & ","
                            Else
                                For Each l_str_correo In l_dtr_tablaEspecial("email_tercero").Split(",")
                                    s_agregarDestinatario(l_msg_mail.To, l_str_correo)
                                    l_str_destinatarios = l_str_destinatarios + l_str_correo + ","
                                Next

                            End If

                        Else
                            l_dtt_destinatarios = f_dtt_obtenerDestinatarios(p_dtr_envios("id"), p_str_eid)
                            For Each l_dtr_destinatario In l_dtt_destinatarios.Rows
                                s_agregarDestinatario(l_msg_mail.To, l_dtr_destinatario("email"))
                                l_str_destinatarios &= l_dtr_destinatario("email") & ","
                            Next
                        End If

                    End If

                    ' The record is loaded again, either through the view path or the table path,
                    ' to supply substitution data.
                    If p_dtr_envios("tabla").ToString.Contains("v_") Then
                        l_dtt_datosPrincipal = capadatos.samm_datos.tablas.f_dtt_tablasIDAE(p_dtr_envios("tabla"), "*", "id=" + p_int_idPrincipal.ToString)
                    Else
                        l_dtt_datosPrincipal = Aplicacion.f_dtt_datosXtabla(p_dtr_envios("tabla"), "id=" + p_int_idPrincipal.ToString, "*", p_str_eid)
                    End If

                    ' Same correoAdicional expansion as the rule loop, but skipped for rule "7"
                    ' and without splitting multi-address cells.
                    If (Not Miscelanea.f_bol_esDBNULL(p_dtr_envios("correoAdicional").GetType) AndAlso p_dtr_envios("correoAdicional") <> "") And p_dtr_envios("estrategia") <> 2 And l_str_codigoRegla <> "7" Then
                        Dim l_strV_correoAdicional As String = p_dtr_envios("correoAdicional")
                        Dim l_str_tabla, l_str_condicion As String
                        For Each l_str_tablaCondicion In l_strV_correoAdicional.Split("-")
                            l_str_tabla = l_str_tablaCondicion.ToString.Split("|")(0)
                            l_str_condicion = l_str_tablaCondicion.ToString.Split("|")(1)
                            l_str_condicion = f_str_reemplazarTextoXDatos(l_str_condicion, l_dtt_datosPrincipal, "*")
                            l_dtt_destinatarios = Aplicacion.f_dtt_datosXtabla(l_str_tabla, l_str_condicion, "email", p_str_eid)
                            If l_dtt_destinatarios.Columns.Contains("email") Then
                                For Each l_dtr_destinatario In l_dtt_destinatarios.Rows
                                    s_agregarDestinatario(l_msg_mail.To, l_dtr_destinatario("email"))
                                    l_str_destinatarios &= l_dtr_destinatario("email") & ","
                                Next
                            End If

                        Next

                    End If
                    If Not p_dtt_correosAlternativos Is Nothing AndAlso p_dtt_correosAlternativos.Rows.Count > 0 Then
                        If p_dtt_correosAlternativos.Columns.Contains("email") Then
                            For Each l_dtr_destinatario In p_dtt_correosAlternativos.Rows
                                s_agregarDestinatario(l_msg_mail.To, l_dtr_destinatario("email"))
                                l_str_destinatarios &= l_dtr_destinatario("email") & ","
                            Next
                        End If
                    End If

                    ' As in the rule loop, validation text is kept but does not stop the send.
                    l_str_textoError &= Me.f_str_validarCorreosDestinatarios(l_str_destinatarios)

                    'Archivos Adjuntos Automaticos
                    If Not Miscelanea.f_bol_esDBNULL(p_dtr_envios("plantillaAdjunto").GetType) AndAlso p_dtr_envios("plantillaAdjunto") <> "" Then
                        ' Here, unlike the rule loop, caller-supplied paths below follow the
                        ' GSuite flag too, so basic rules receive paths rather than content.
                        l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(f_str_crearArchivoAdjuntoProgramacion(p_str_carpetaTemp, CStr(p_dtr_envios("plantillaAdjunto")), l_dtt_datosPrincipal), l_obj_correoModel.m_bol_esGSuite))
                    End If
                    If Not p_strV_rutaReporte Is Nothing Then
                        For Each l_str_ruta As String In p_strV_rutaReporte
                            l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(l_str_ruta, l_obj_correoModel.m_bol_esGSuite))
                        Next
                    End If

                    If Not p_strV_rutaAdjuntos Is Nothing Then
                        For Each l_str_ruta As String In p_strV_rutaAdjuntos
                            l_lst_archivosAdjunto.Add(Me.f_obj_agregarArchivo(l_str_ruta, l_obj_correoModel.m_bol_esGSuite))
                        Next
                    End If

                    'Reemplazo de palabraClaves en el asunto
                    If p_dtr_envios("envioCorreo").ToString.Contains("[") And p_dtr_envios("envioCorreo").ToString.Contains("]") Then
                        l_msg_mail.Subject = Me.f_str_reemplazarTextoXDatos(p_dtr_envios("envioCorreo"), l_dtt_datosPrincipal)
                    Else
                        l_msg_mail.Subject = p_dtr_envios("envioCorreo")
                    End If

                    Dim l_obj_resources = New System.Resources.ResourceManager("Resources.res_plantillaMail", System.Reflection.Assembly.Load("App_GlobalResources"))
                    Dim l_str_plantilla As String = ""
                    If p_dtr_envios("envioCorreo_codigo").GetType.ToString = "System.DBNull" OrElse Not p_dtr_envios("envioCorreo_codigo") <> "" Then
                    Else
                        ' Template lookup follows the same rule as the loop: the second "_"
                        ' segment of the code names the resource.
                        l_str_plantilla = l_obj_resources.GetString(p_dtr_envios("envioCorreo_codigo").ToString.Split("_")(1))
                    End If

                    If p_str_responderA <> "" Then
                        Dim l_bol_correoValido = CBool(f_bln_esMailValido(p_str_responderA))
                        If l_bol_correoValido Then
                            Dim l_email_responder = New System.Net.Mail.MailAddress(p_str_responderA)
                            l_msg_mail.ReplyTo = l_email_responder
                        End If
                    End If

                    Dim l_str_errorEnvio As String = ""
                    If l_str_plantilla <> "" Then
                        l_obj_correoModel.m_str_cuerpo = l_str_plantilla
                        l_obj_correoModel.m_strV_destinatarios.AddRange(l_str_destinatarios.TrimEnd(","c).Split(","))
                        l_obj_correoModel.m_dtr_envioCorreo = p_dtr_envios
                        l_obj_correoModel.m_dtt_datos = l_dtt_datosPrincipal
                        l_obj_correoModel.m_msg_mail = l_msg_mail
                        l_obj_correoModel.m_str_responderA = p_str_responderA
                        l_obj_correoModel.m_strV_archivos = l_lst_archivosAdjunto
                        l_str_errorEnvio = l_str_errorEnvio & Me.f_str_enviarEMail(l_obj_correoModel)
                        If l_str_errorEnvio <> "" Then
                            l_str_textoError = l_str_textoError & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorServidor") & l_str_errorEnvio & "<br>"
                        End If
                    Else
                        l_str_textoError = l_str_textoError & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorPlantilla") & "<br>"
                    End If
                Else
                    ' The stored recipient differs from the record's current one.
                    l_str_textoError = l_str_textoError & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorDestinatario") & "<br>"
                End If
            Else
                ' The record id was not found in the rule's table.
                l_str_textoError = l_str_textoError & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorIdObjeto") & "<br>"
            End If

            Return l_str_textoError

        End Function

        ''' <summary>
        ''' Scheduling notices: active rules (estrategia &gt; 0) whose code starts with 2. In SQL
        ''' LIKE the "_" is a one-character wildcard, so '2_%' also matches codes such as "21x".
        ''' This entry point passes a temp folder, so plantillaAdjunto templates can generate files.
        ''' </summary>
        Public Function f_str_envioCorreoProgramacion(p_obj_programacion As capadatos.samm_datos.ort_programacion, p_str_carpetaTemp As String, p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer) As String
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("estrategia>0 and envioCorreo_codigo not like '9_%' and envioCorreo_codigo like '" & 2 & "_%'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_obj_programacion.a_int_id, p_str_carpetaTemp, p_str_eid, p_str_uid, p_int_usuarioActual)
        End Function

        ''' <summary>
        ''' Cancellation notices: active rules whose code starts with 3. No temp folder is given, so
        ''' any generated template file path has no folder prefix.
        ''' </summary>
        Public Function f_str_envioCorreoCancelaProgramacion(p_obj_programacion As capadatos.samm_datos.ort_programacion, p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer) As String
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("estrategia>0 and envioCorreo_codigo like '" & 3 & "_%'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_obj_programacion.a_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual)
        End Function

        ''' <summary>
        ''' Technical report notices: active rules whose code starts with 1, sent for the scheduling
        ''' id.
        ''' </summary>
        Public Function f_str_envioCorreoReporteTecnico(p_obj_programacion As capadatos.samm_datos.ort_programacion, p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer) As String
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("estrategia>0 and envioCorreo_codigo like '" & 1 & "_%'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            Dim l_obj_documento As New doc_documento_ot(p_obj_programacion.a_int_id_documento_ot, 0) 'asumiento que tiene una ot especifica
            Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_obj_programacion.a_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual)
        End Function

        Public Function f_str_envioCorreoVisita(p_obj_visita As cnt_visitaFija, p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer) As String
            Dim l_str_error As String = ""
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("estrategia>0 and envioCorreo_codigo like '" & 6 & "_%'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)

            l_str_error = Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_obj_visita.a_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual)

            If l_str_error = String.Empty AndAlso l_obj_dtt_datosxEnviar.Rows.Count > 0 Then
                l_str_error = "ok|" & Miscelanea.f_str_campoToComas(Me.f_dtt_obtenerDestinatarios(l_obj_dtt_datosxEnviar.Rows(0)("id"), p_str_eid), "email", ",")
            End If

            Return l_str_error
        End Function

        ''' <summary>
        ''' Report-with-attachment notices: rules with code 1 or 9, regardless of estrategia.
        ''' p_str_ruta must have at least one element. When its first entry is "", no files are
        ''' passed. Otherwise the whole array goes as extra attachments. The explicit recipients
        ''' replace the role-based ones.
        ''' </summary>
        Public Function f_str_envioCorreoReporteTecnicoAdjunto(p_obj_documento As doc_documento, p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer, p_str_ruta As String(), p_dtt_correos As DataTable) As String
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("envioCorreo_codigo like '" & 1 & "_%' or envioCorreo_codigo like '" & 9 & "_%'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            If p_str_ruta(0) = "" Then
                Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_obj_documento.a_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, Nothing, Nothing, Nothing, p_dtt_correos)
            Else
                Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_obj_documento.a_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, Nothing, Nothing, p_str_ruta, p_dtt_correos)
            End If
        End Function

        ''' <summary>
        ''' Comment-reply notices: active code-8 rules. The temp folder is mapped relative to the
        ''' current request. When a recipient table is given, its first row's email becomes
        ''' Reply-To, so that table needs at least one row.
        ''' </summary>
        Public Function f_str_enviarRespuestaComentario(p_obj_documento As doc_documentoComentario, p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer, Optional p_dtt_correos As DataTable = Nothing) As String
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("estrategia>0 and envioCorreo_codigo like '" & 8 & "_%'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            ' If() evaluates only the chosen branch, so a Nothing table never reaches Rows(0).
            Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_obj_documento.a_int_id, HttpContext.Current.Server.MapPath("../../archivos/temp/"), p_str_eid, p_str_uid, p_int_usuarioActual, Nothing, Nothing, Nothing, p_dtt_correos, If(p_dtt_correos Is Nothing, "", p_dtt_correos.Rows(0)("email")))
        End Function
        'Para enviar OTROS CORREOS o el CAMBIO DE ESTADO.
        Public Function f_str_enviarCorreoCambioEstado(p_obj_documento As doc_documento, p_str_eid As String,
                                                    p_str_uid As String, p_int_usuarioActual As Integer,
                                                    Optional p_dtt_correosAlternativos As DataTable = Nothing,
                                                    Optional p_strV_rutaReporte() As String = Nothing,
                                                    Optional p_strV_rutaAdjuntos() As String = Nothing,
                                          Optional p_str_responderA As String = "") As String
            ' Selects active rules for the document's current state and subtype, with the code
            ' conditions below. Alternative recipients, report paths and attachments are passed
            ' through to the rule loop.
            Dim l_dtt_envioCorreo As DataTable = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("estrategia>0 " &
                                                                 " and envioCorreo_codigo not like '9_%' " &
                                                                 "and (envioCorreo_codigo like '" & 4 & "_%' or envioCorreo_codigo like '" & 9 & "_%') and id_estadoTipoDocumento=" & p_obj_documento.a_int_id_estadoTipoDocumento & " and id_subtipodocumento=" & p_obj_documento.a_int_id_subtipoDocumento, "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)

            Return Me.f_str_envioCorreoXRegla(l_dtt_envioCorreo, p_obj_documento.a_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, Nothing, p_str_responderA)
        End Function
        'Para enviar SOLO OTROS CORREOS.
        Public Function f_str_enviarCorreoconAdjunto(p_obj_documento As doc_documento, p_str_eid As String,
                                                    p_str_uid As String, p_int_usuarioActual As Integer,
                                                    Optional p_dtt_correosAlternativos As DataTable = Nothing,
                                                    Optional p_strV_rutaReporte() As String = Nothing,
                                                    Optional p_strV_rutaAdjuntos() As String = Nothing,
                                          Optional p_str_responderA As String = "") As String
            ' Same as the state-change sender but limited to code-4 rules, with identical state
            ' and subtype filters.
            Dim l_dtt_envioCorreo As DataTable = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("estrategia>0 and envioCorreo_codigo like '" & 4 & "_%' " &
                                                                           "and id_estadoTipoDocumento=" & p_obj_documento.a_int_id_estadoTipoDocumento & " and id_subtipodocumento=" & p_obj_documento.a_int_id_subtipoDocumento, "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            Return Me.f_str_envioCorreoXRegla(l_dtt_envioCorreo, p_obj_documento.a_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, Nothing, p_str_responderA)
        End Function

        ''' <summary>
        ''' Resends one given rule row for record p_int_id under registroEnvio
        ''' p_int_idRegistroEnvio. No temp folder is passed, and explicit recipients are never
        ''' supplied.
        ''' </summary>
        Public Function f_strenviarCorreoAlquileres(p_dtr_regla As DataRow, p_int_id As Integer, p_str_eid As String, p_int_idRegistroEnvio As Integer, Optional p_dtt_correosAlternativos As DataTable = Nothing,
                Optional p_strV_rutaReporte() As String = Nothing,
                Optional p_strV_rutaAdjuntos() As String = Nothing, Optional p_str_responderA As String = "") As String

            Dim l_str_error As String = ""

            l_str_error = l_str_error + Me.f_str_envioCorreoXReglaXRegla(p_dtr_regla, p_int_id, "", p_str_eid, p_int_idRegistroEnvio, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, Nothing, p_str_responderA)

            Return l_str_error
        End Function



        Public Shared Function f_bln_esMailValido(p_str_mail As String) As Boolean
            Dim expression As String = "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$"
            Return Regex.IsMatch(p_str_mail, expression)
        End Function

        ''' <summary>
        ''' Sends a free-form body through the basic API whatever m_bol_esGSuite says. Positional
        ''' placeholders [0], [1], … are replaced by the parameters in order, so "OT [0] at [1]"
        ''' with {"77","A1"} becomes "OT 77 at A1". Column substitution and link encoding are not
        ''' applied. The model must already hold the message, with its subject, and the recipient
        ''' lists.
        ''' </summary>
        Public Function f_str_enviarEMail(p_obj_correoModel As CorreoModel, p_strCuerpo As String, p_strV_parametros() As String, p_int_idUsuario As Integer) As String
            m_int_idUsuarioActual = p_int_idUsuario
            For i = 0 To p_strV_parametros.Length - 1
                p_strCuerpo = p_strCuerpo.Replace("[" & i & "]", p_strV_parametros(i))
            Next
            ' Only relative image paths are rewritten. Absolute image addresses in the body are
            ' left as they are.
            p_strCuerpo = p_strCuerpo.Replace("../../images/correo/", m_str_sitioWeb + "/images/correo/")
            p_obj_correoModel.m_str_cuerpo = p_strCuerpo

            Return f_str_enviarEMailSAMMAPI(p_obj_correoModel)
        End Function

        ''' <summary>
        ''' Runs one placeholder pattern over the text, replacing matches with values from row 0 of
        ''' the table. In encrypted mode it strips two brackets, or three with URL encoding. It
        ''' encrypts the column value or, for unknown names, the name itself, except the "sitio"
        ''' keyword. In plain mode it strips one bracket and replaces only known, non-null columns.
        ''' Every occurrence of a match's text is replaced at once.
        ''' </summary>
        Public Shared Function f_str_expresionesRegulares(p_str_texto As String, p_dtt_datos As DataTable,
                                                 p_str_expresion As String, Optional p_bool_encriptado As Boolean = False,
                                                  Optional p_bool_encodeURL As Boolean = False, Optional p_str_caracterEspecial As String = "") As String
            Dim l_regex_exp As New Regex(p_str_expresion) 'se establece el filtro a buscar
            Dim l_obj_seguridad As New Seguridad
            Dim l_str_setVariable As String
            Dim l_bool_match_encontrado As Boolean
            l_bool_match_encontrado = False
            Dim l_mc_listAtributos As MatchCollection
            ' Matches are taken from the text as it was before any replacement in this pass.
            l_mc_listAtributos = l_regex_exp.Matches(p_str_texto) 'obtengo todas las coincidencias de patrones de busqueda coincididos en "p_str_texto"
            For Each m As Match In l_mc_listAtributos
                Dim l_str_matchValue As String
                l_str_matchValue = m.Value
                Dim l_obj_seguridad2 As New Seguridad
                If p_bool_encriptado Then
                    ' "[[id]]" becomes "id". With URL encoding, "[[[id]]]" first becomes "[id]"
                    ' and then "id".
                    l_str_matchValue = l_str_matchValue.Substring(2, l_str_matchValue.Length - 4) 'obtengo el valor contenido en  [[ ]] 
                    If p_bool_encodeURL Then
                        l_str_matchValue = l_str_matchValue.Substring(1, l_str_matchValue.Length - 2)
                    End If
                    '***correciones para ajustar eenviocorreo , reglas
                    For Each l_col_temp As DataColumn In p_dtt_datos.Columns
                        ' Columns whose names contain "doc_documento_" are renamed in place on the
                        ' caller's table. "doc_documento_ot_codigo" becomes "codigo", unless that
                        ' name already exists. The table is changed for later passes and callers
                        ' too.
                        If l_col_temp.ToString.Contains("doc_documento_") Then
                            Dim l_str_columname As String
                            l_str_columname = l_col_temp.ToString
                            If Not p_dtt_datos.Columns.Contains(s_transformarCadenaDocumento(l_col_temp.ToString)) Then
                                p_dtt_datos.Columns(l_str_columname).ColumnName = s_transformarCadenaDocumento(l_col_temp.ToString)
                            End If
                        End If
                    Next

                    l_str_setVariable = String.Empty
                    ' Known columns are encrypted from row 0. The "sitio" keyword becomes the site
                    ' address unencrypted. Any other name is encrypted as literal text, so a
                    ' mistyped column still produces an encrypted token instead of being left in
                    ' the text.
                    If p_dtt_datos.Columns.Contains(l_str_matchValue) Then
                        l_str_setVariable = l_obj_seguridad2.f_str_encriptar(p_dtt_datos.Rows(0)(l_str_matchValue).ToString, "")
                    Else
                        If enu_palabrasClaveCorreo.sitio.ToString = l_str_matchValue Then
                            l_str_setVariable = f_retornarTexto(l_str_matchValue)
                        Else
                            l_str_setVariable = l_obj_seguridad2.f_str_encriptar(l_str_matchValue, "")
                        End If
                    End If
                    ' URL encoding applies only in the triple-bracket pass, after encryption.
                    p_str_texto = p_str_texto.Replace(m.Value, CStr(IIf(p_bool_encodeURL, HttpUtility.UrlEncode(l_str_setVariable), l_str_setVariable)))
                Else
                    l_str_matchValue = l_str_matchValue.Substring(1, l_str_matchValue.Length - 2) 'obtengo el valor contenido en []

                    ' Unknown columns and null values leave the placeholder untouched in plain
                    ' mode. With special character "*", a value "a'b" replaces "[col]*" as "a''b".
                    If p_dtt_datos.Columns.Contains(l_str_matchValue) Then
                        If Not Miscelanea.f_bol_esDBNULL(p_dtt_datos.Rows(0)(l_str_matchValue).GetType) Then
                            ' A value followed by the special character goes into a SQL filter, so its quotes are doubled.
                            p_str_texto = p_str_texto.Replace(m.Value + p_str_caracterEspecial, CStr(IIf(p_str_caracterEspecial = "", p_dtt_datos.Rows(0)(l_str_matchValue), CStr(p_dtt_datos.Rows(0)(l_str_matchValue)).Replace("'", "''"))))
                        End If
                    End If

                End If
            Next
            Return p_str_texto
        End Function

        ''' <summary>
        ''' Maps the "sitio" keyword to the application site address and returns any other text
        ''' unchanged.
        ''' </summary>
        Public Shared Function f_retornarTexto(p_str_texto As String) As String
            If enu_palabrasClaveCorreo.sitio.ToString = p_str_texto Then
                p_str_texto = Aplicacion.f_str_sitioWeb
            End If
            Return p_str_texto
        End Function

        ''' <summary>
        ''' Only bodies containing "evaluacion.aspx?" are changed. The text after the first "?" in
        ''' the body, up to the next "&gt;", is split on "&amp;". The first two characters of each
        ''' of the first two segments are kept, and the rest is percent-encoded. At least one
        ''' "&amp;" is needed before that "&gt;", otherwise indexing the second segment throws.
        ''' </summary>
        Public Shared Function f_str_codificarHTML(p_str_dato As String) As String
            Dim l_str_documentoCambio As String = ""
            Dim l_str_codificarParametro, l_str_client As String
            l_str_codificarParametro = ""
            l_str_client = ""
            If p_str_dato.Contains("evaluacion.aspx?") Then
                ' For a link ending in "evaluacion.aspx?d=a b&c=x+y">", the first segment is "d=a
                ' b" and becomes "d=a%20b". The replacement applies to every occurrence in the
                ' body.
                l_str_codificarParametro = p_str_dato.Split("?")(1).Split(">")(0).Split("&")(0)
                l_str_documentoCambio = p_str_dato.Replace(l_str_codificarParametro, l_str_codificarParametro.Substring(0, 2) + f_str_codificarParametrosPlantilla(l_str_codificarParametro.Substring(2, l_str_codificarParametro.Length - 2)))

                ' The second segment still carries the closing quote of the attribute. The first
                ' quote is removed, so 'c=x+y"' becomes "c=x+y" and then "c=x%2By".
                l_str_client = p_str_dato.Split("?")(1).Split(">")(0).Split("&")(1).Remove(p_str_dato.Split("?")(1).Split(">")(0).Split("&")(1).IndexOf(""""), 1)
                l_str_documentoCambio = l_str_documentoCambio.Replace(l_str_client, l_str_client.Substring(0, 2) + f_str_codificarParametrosPlantilla(l_str_client.Substring(2, l_str_client.Length - 2)))
            Else
                l_str_documentoCambio = p_str_dato
            End If
            Return l_str_documentoCambio
        End Function

        ''' <summary>
        ''' Percent-encodes nine characters. "%" goes first so that the escapes added afterwards are
        ''' not encoded again. "50% &amp; up" becomes "50%25%20%26%20up", whereas encoding "%" last
        ''' would turn "%26" into "%2526".
        ''' </summary>
        Private Shared Function f_str_codificarParametrosPlantilla(p_str_parametro As String) As String
            Dim l_str_documentoCambio As String = p_str_parametro
            l_str_documentoCambio = l_str_documentoCambio.Replace("%", "%25")
            l_str_documentoCambio = l_str_documentoCambio.Replace("&", "%26")
            l_str_documentoCambio = l_str_documentoCambio.Replace("#", "%23")
            l_str_documentoCambio = l_str_documentoCambio.Replace(":", "%3A")
            l_str_documentoCambio = l_str_documentoCambio.Replace(";", "%3B")
            l_str_documentoCambio = l_str_documentoCambio.Replace(">", "%3E")
            l_str_documentoCambio = l_str_documentoCambio.Replace("<", "%3C")
            l_str_documentoCambio = l_str_documentoCambio.Replace(" ", "%20")
            l_str_documentoCambio = l_str_documentoCambio.Replace("+", "%2B")
            Return l_str_documentoCambio
        End Function

        ''' <summary>
        ''' Returns false only when the configured server is "noenviarmail", in any letter case. A
        ''' Nothing server makes ToLower throw.
        ''' </summary>
        Public Function f_bol_validarEnviodeCorreos() As Boolean
            Dim l_str_correoServidor As String = m_str_correoServidor
            Select Case l_str_correoServidor.ToLower
                Case "noenviarmail"
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Drops the first three underscore-separated parts and rejoins the rest with "_".
        ''' "doc_documento_ot_codigo" becomes "codigo". A name with fewer than four parts leaves an
        ''' empty word, and Substring(0, -1) throws.
        ''' </summary>
        Public Shared Function s_transformarCadenaDocumento(nombreColumna As String) As String
            Dim l_strV_array() As String = nombreColumna.Split("_")
            Dim l_contador As Integer = 0
            Dim l_str_palabra As String = ""
            For l_contador = 3 To l_strV_array.Length - 1 Step 1
                l_str_palabra = l_str_palabra + l_strV_array(l_contador) + "_"
            Next

            Return l_str_palabra.Substring(0, l_str_palabra.Length - 1)
        End Function

        ''' <summary>
        ''' Signed report notices: code-5 rules bound to table ort_programacion. The p_str_ruta
        ''' handling matches f_str_envioCorreoReporteTecnicoAdjunto.
        ''' </summary>
        Public Function f_str_envioCorreoReporteTecnicoFirmado(p_int_id As Integer,
                                                            p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer,
                                                               p_str_ruta As String(),
                                                               p_dtt_correos As DataTable) As String
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("envioCorreo_codigo like '" & 5 & "_%' AND tabla='ort_programacion'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            If p_str_ruta(0) = "" Then
                Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, Nothing, Nothing, Nothing, p_dtt_correos)
            Else
                Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, Nothing, Nothing, p_str_ruta, p_dtt_correos)
            End If
        End Function


        ''' <summary>
        ''' Signed document notices: code-5 rules for one document subtype, without an estrategia
        ''' filter. An empty first path means no extra files.
        ''' </summary>
        Public Function f_str_envioCorreoDocumentoFirmado(p_int_id As Integer,
                                                            p_str_eid As String, p_str_uid As String, p_int_usuarioActual As Integer,
                                                               p_str_ruta As String(),
                                                               p_dtt_correos As DataTable, p_int_idSubTipodocumento As Integer) As String
            Dim l_obj_dtt_datosxEnviar As DataTable
            l_obj_dtt_datosxEnviar = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("envioCorreo_codigo like '" & 5 & "_%' AND id_subtipodocumento=" & p_int_idSubTipodocumento & "", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", p_str_eid)
            If p_str_ruta(0) = "" Then
                Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, Nothing, Nothing, Nothing, p_dtt_correos)
            Else
                Return Me.f_str_envioCorreoXRegla(l_obj_dtt_datosxEnviar, p_int_id, "", p_str_eid, p_str_uid, p_int_usuarioActual, Nothing, Nothing, p_str_ruta, p_dtt_correos)
            End If
        End Function

        ''' <summary>
        ''' Returns the single column email of users with a non-empty email whose cargo has an
        ''' active link to rule p_int_id in seg_cargo_enviocorreo.
        ''' </summary>
        Public Function f_dtt_obtenerDestinatarios(p_int_id As Integer, p_str_eid As String) As DataTable
            Return seg_usuario.f_dttseg_usuarios("email<>'' and id_cargo in(select id_cargo from seg_cargo_enviocorreo where active=1 and id_envioCorreo=" & p_int_id & ")", "", "email", p_str_eid)
        End Function

        ''' <summary>
        ''' Inserts one registroEnvio row for a rule with the given description, table, retry flag
        ''' and initial registro id, and returns the insert result. In the rule loop, the uid is
        ''' passed as the licencia argument and the eid as the company argument.
        ''' </summary>
        Public Function f_str_registrarEnvioCorreo(p_str_registroEnvio As String,
                                                   p_str_vistaTabla As String,
                                                   p_bol_reintertar As Boolean,
                                                   p_int_idEnvioCorreo As Integer,
                                                   p_int_idRegistroEnvioInicial As Integer,
                                                   p_int_usuarioActual As Integer,
                                                   p_int_licencia As String,
                                                   p_int_empresaActual As String) As String
            Dim l_str_insertRegistroEnvio As String = ""
            Dim l_obj_registroEnvio As New capadatos.samm_datos.gen_registroEnvio(p_int_usuarioActual)
            With l_obj_registroEnvio
                .a_str_registroEnvio = p_str_registroEnvio
                .a_str_tabla = p_str_vistaTabla
                .a_bol_reintentar = p_bol_reintertar
                .a_int_id_envioCorreo = p_int_idEnvioCorreo
                .a_int_id_registroEnvio = p_int_idRegistroEnvioInicial
            End With

            Return l_obj_registroEnvio.f_strInsertar(p_int_licencia, p_int_empresaActual)
        End Function

        ''' <summary>
        ''' Inserts one detail row per data row, taking the recipient from email_tercero when that
        ''' column exists, otherwise from email. With previous id 0, every row is inserted. With a
        ''' previous id, a row is inserted only if that registro has a detail row for the same
        ''' object whose enviar flag is true. Inserting stops at the first error, which is returned.
        ''' </summary>
        Public Function f_str_insertarCorreosRegistroEnvio(p_dtt_correosEnviar As DataTable, p_int_idRegistroEnvio As Integer, p_int_usuarioActual As Integer, p_int_licencia As String, p_int_empresaActual As String, p_int_idRegistroEnvioAnt As Integer) As String
            Dim l_str_insertDetalle As String = ""
            Dim l_bol_enviar As Boolean
            Dim l_obj_dtr_dato As DataRow
            Dim l_obj_dtt_detalleRegistroEnvio As DataTable
            For Each l_obj_dtr_dato In p_dtt_correosEnviar.Rows
                ' The lookup matches previous details by registro id and the row's id as idObjeto,
                ' so the data table must have an id column.
                l_obj_dtt_detalleRegistroEnvio = capadatos.samm_datos.gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("id_registroEnvio = " & p_int_idRegistroEnvioAnt & " and idObjeto = " & l_obj_dtr_dato("id"), "", "enviado, enviar", p_int_empresaActual)

                If (l_obj_dtt_detalleRegistroEnvio.Rows.Count <> 0) Or (p_int_idRegistroEnvioAnt = 0) Then
                    If l_obj_dtt_detalleRegistroEnvio.Rows.Count = 0 Then
                        l_bol_enviar = True
                    Else
                        l_bol_enviar = CBool(l_obj_dtt_detalleRegistroEnvio.Rows(0)("enviar"))
                    End If
                    ' For example, with previous id 12, object 5 is reinserted when its old detail
                    ' has enviar = 1. It is skipped when enviar = 0, and also skipped when no old
                    ' detail exists.
                    If (l_bol_enviar) Or (p_int_idRegistroEnvioAnt = 0) Then
                        Dim l_obj_registroEnvio As New capadatos.samm_datos.gen_detalleRegistroEnvio(p_int_usuarioActual)
                        With l_obj_registroEnvio
                            .a_str_detalleRegistroEnvio = ""
                            If p_dtt_correosEnviar.Columns.Contains("email_tercero") Then
                                If Miscelanea.f_bol_esDBNULL(l_obj_dtr_dato("email_tercero").GetType) Then
                                    .a_str_email = ""
                                Else
                                    .a_str_email = l_obj_dtr_dato("email_tercero")
                                End If
                            Else
                                If Miscelanea.f_bol_esDBNULL(l_obj_dtr_dato("email").GetType) Then
                                    .a_str_email = ""
                                Else
                                    .a_str_email = l_obj_dtr_dato("email")
                                End If
                            End If
                            ' New details always start unsent and marked to send. The rule loop
                            ' later updates them with the outcome.
                            .a_bol_enviado = False
                            .a_bol_enviar = True
                            .a_int_id_registroEnvio = p_int_idRegistroEnvio
                            .a_int_idObjeto = l_obj_dtr_dato("id")
                        End With

                        l_str_insertDetalle = l_obj_registroEnvio.f_strInsertar(p_int_licencia, p_int_empresaActual)
                        If l_str_insertDetalle <> "" Then
                            Exit For
                        End If
                    End If
                End If
            Next

            Return l_str_insertDetalle
        End Function

        ''' <summary>
        ''' Loads registroEnvio p_int_idRegistroEnvio, sets only its retry flag, saves it, and
        ''' returns the update result.
        ''' </summary>
        Public Function f_str_actualizarRegistroEnvio(p_int_idRegistroEnvio As Integer, p_bol_reintentar As Boolean, p_int_usuarioActual As Integer, p_int_empresaActual As String) As String
            Dim l_str_updateRegistroEnvio As String = ""

            Dim l_obj_registroEnvioActualizar As New capadatos.samm_datos.gen_registroEnvio(p_int_usuarioActual)
            Dim l_obj_registroEnvio As New capadatos.samm_datos.gen_registroEnvio(p_int_idRegistroEnvio, p_int_usuarioActual)
            With l_obj_registroEnvio
                .a_bol_reintentar = p_bol_reintentar
            End With

            l_str_updateRegistroEnvio = l_obj_registroEnvio.f_strActualizar()
            Return l_str_updateRegistroEnvio
        End Function

        ''' <summary>
        ''' Finds the detail row for this registro and object and stores the response text, the sent
        ''' flag and the resend flag. With several matches, the last row iterated wins. With none,
        ''' id 0 is loaded and updated.
        ''' </summary>
        Public Function f_str_actualizarDetalleRegistroEnvio(p_int_idCorreo As Integer, p_int_idRegistroEnvio As Integer, p_str_rta As String, p_bol_seEnvio As Boolean, p_bol_volverEnviar As Boolean, p_int_usuarioActual As Integer, p_int_empresaActual As String) As String
            Dim l_str_updateDetalleRegistroEnvio As String = ""
            Dim l_obj_derallerRegistroEnvio As capadatos.samm_datos.gen_detalleRegistroEnvio
            Dim l_obj_dtr_dato As DataRow
            Dim l_int_idDetalleRegisterEnvio As Integer
            Dim l_obj_dtt_registrosEnvio As DataTable
            l_obj_dtt_registrosEnvio = capadatos.samm_datos.gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("id_RegistroEnvio = " & p_int_idRegistroEnvio & " and idObjeto = " & p_int_idCorreo & "", "", " id ", p_int_empresaActual)
            For Each l_obj_dtr_dato In l_obj_dtt_registrosEnvio.Rows
                l_int_idDetalleRegisterEnvio = l_obj_dtr_dato("id")
            Next
            ' The detail is reloaded by id, so fields not set below keep their stored values when
            ' saved.
            l_obj_derallerRegistroEnvio = New capadatos.samm_datos.gen_detalleRegistroEnvio(l_int_idDetalleRegisterEnvio, p_int_usuarioActual)
            With l_obj_derallerRegistroEnvio
                .a_str_detalleRegistroEnvio = p_str_rta
                .a_bol_enviado = p_bol_seEnvio
                .a_bol_enviar = p_bol_volverEnviar
            End With
            l_str_updateDetalleRegistroEnvio = l_obj_derallerRegistroEnvio.f_strActualizar()

            Return l_str_updateDetalleRegistroEnvio
        End Function


    End Class
End Namespace
