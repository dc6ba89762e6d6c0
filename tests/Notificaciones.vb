Imports System.IO
Imports System.Net.Mail
Imports sellario
Imports sellario.samm_notificacion
Imports servidores

''' <summary>
''' Las pruebas de notificaciones corren solas, después de las demás: sus reglas de correo valen para
''' todos los documentos y programaciones de la base, y cambian los parámetros de correo de gen_config.
''' </summary>
<CollectionDefinition("Notificaciones", DisableParallelization:=True)>
Public Class ColeccionNotificaciones
End Class

''' <summary>
''' Notificaciones y servicios web (área 11): el motor de reglas de correo, el envío directo por SMTP
''' y por la API de notificaciones, el registro de envíos, los puntos de integración y el sitio de
''' soporte. Los servidores son los de stubs/servidores, iniciados una vez en 127.0.0.1 en los
''' puertos de tests/App.config; la petición web de cada prueba va al puerto del servicio
''' info_sammWeb.asmx (el de My.Settings).
''' </summary>
<Collection("Notificaciones")>
Public Class Notificaciones

    ''' <summary>
    ''' Port shared by the InfoSammWeb stub and PeticionWeb.s_iniciar. Reports that the application
    ''' asks the site for are answered by this stub, which writes them into its reportes folder,
    ''' where PRG_2 reads them back.
    ''' </summary>
    Private Const c_int_puertoSitio As Integer = 8092
    ''' <summary>
    ''' The tests expect this address as an extra hidden recipient on every send. It closes the
    ''' X-Sobre-Destinatarios list in the SMTP test and fills the Cco field of the mails stored by
    ''' the API stub.
    ''' </summary>
    Private Const c_str_soporte As String = "soporte@sellario.test"
    ''' <summary>
    ''' Guards the one-time start of the shared stubs. xUnit builds a new instance of this class for
    ''' every test, so without the lock and the null check each test would open the same ports
    ''' again.
    ''' </summary>
    Private Shared ReadOnly s_obj_bloqueo As New Object
    ''' <summary>
    ''' The four stubs live for the whole test process and every test shares them. Their folders
    ''' keep the output of all tests, so the readers below filter by m_str_marca or look for a
    ''' subject that only this test produced.
    ''' </summary>
    Private Shared s_obj_api As ApiNotificaciones
    Private Shared s_obj_smtp As ServidorSmtp
    Private Shared s_obj_info As InfoSammWeb
    Private Shared s_obj_soporte As SitioSoporte

    ''' <summary>
    ''' Marker taken once per instance, so each test has its own. It is appended to user names,
    ''' addresses, subjects and document names, and the folder readers use it to pick this test's
    ''' files out of what other tests left.
    ''' </summary>
    Private ReadOnly m_str_marca As String = Datos.f_str_marca()

    ''' <summary>
    ''' Runs before every test. The stubs are created only when s_obj_api is still Nothing, and the
    ''' later calls skip that block. The web request port and the mail settings in gen_config are
    ''' set again on every call, because tests change them.
    ''' </summary>
    Public Sub New()
        SyncLock s_obj_bloqueo
            If s_obj_api Is Nothing Then
                ' The process id in the folder name keeps two runs on the same machine from
                ' writing into each other's folders. Each stub gets its own subfolder under it.
                Dim l_str_carpeta As String = Path.Combine(Path.GetTempPath(), "sellario_servidores_" & Process.GetCurrentProcess().Id)
                ' The urlSoporte setting holds three parts separated by semicolons. The first is
                ' the support site URL, whose port the stub listens on. The other two are handed
                ' to the stub here, and in DOC_32 they are passed to f_str_authenticateApi.
                Dim l_strV_soporte As String() = Configuration.ConfigurationManager.AppSettings("urlSoporte").Split(";"c)
                s_obj_api = New ApiNotificaciones(New Uri(Configuration.ConfigurationManager.AppSettings("urlAPI")).Port, Path.Combine(l_str_carpeta, "api"))
                ' New SmtpClient().Port reads the port from the mail settings of the
                ' configuration, or 25 when none is set. The stub therefore listens where the
                ' application's own SmtpClient will connect.
                s_obj_smtp = New ServidorSmtp(New SmtpClient().Port, Path.Combine(l_str_carpeta, "smtp"))
                s_obj_info = New InfoSammWeb(c_int_puertoSitio, Path.Combine(l_str_carpeta, "reportes"))
                s_obj_soporte = New SitioSoporte(New Uri(l_strV_soporte(0)).Port, Path.Combine(l_str_carpeta, "soporte"), l_strV_soporte(1), l_strV_soporte(2))
            End If
        End SyncLock
        ' Called for every test, outside the lock. It ties the web request seen by the code under
        ' test to the port of the info service stub.
        PeticionWeb.s_iniciar(c_int_puertoSitio)
        ' Both gen_config values are put back before each test. COR_4 switches the server to
        ' "noenviarmail" and back, and a failure in between would otherwise leave sends disabled
        ' for the tests that follow.
        Datos.s_config("otros", "correoServidor", "127.0.0.1")
        Datos.s_config("otros", "correoRemitente", "notificaciones@sellario.test")
    End Sub

#Region "Ayudas"
    ''' <summary>Un usuario con correo y cargo, y con una sesión abierta (la API pide la sesión de quien envía).</summary>
    Private Function f_int_usuario(ByVal p_str_nombre As String, Optional ByVal p_int_idCargo As Integer = 0, Optional ByVal p_bol_sesion As Boolean = True) As Integer
        ' The user name carries the marker, so the same short name yields a distinct user in each
        ' test. The record is then reloaded so its address and cargo can be set and saved.
        Dim l_int_id As Integer = Datos.f_int_usuario(p_str_nombre & m_str_marca)
        Dim l_obj As New seg_usuario(l_int_id, 1)
        l_obj.a_str_email = f_str_correo(p_str_nombre)
        l_obj.a_int_id_cargo = p_int_idCargo
        ' The save methods return an empty string on success and the error text otherwise. Every
        ' helper asserts on that value, so a failed setup stops the test at the step that broke.
        Assert.Equal("", l_obj.f_strActualizar())
        ' Only users who send through the API need a session. PRG_2 and the no-session case pass
        ' False to get users without one.
        If p_bol_sesion Then s_sesion(l_int_id)
        Return l_int_id
    End Function

    ''' <summary>
    ''' Inserts a session row for the user under the given company; the reporte test passes "02" to
    ''' open one there. The session string takes a fresh marker on each call, and the API tests
    ''' compare this stored value with the Sesion field of the mail.
    ''' </summary>
    Private Sub s_sesion(ByVal p_int_idUsuario As Integer, Optional ByVal p_str_eid As String = Datos.c_str_eid)
        Dim l_obj As New seg_sesion(p_int_idUsuario)
        l_obj.a_str_sesion = "ses" & Datos.f_str_marca()
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, p_str_eid))
    End Sub

    ''' <summary>
    ''' The address is the name, a dot, the marker, then a fixed test domain. Calling it twice with
    ''' the same name inside one test gives the same address, which the asserts rely on to compare
    ''' recipients.
    ''' </summary>
    Private Function f_str_correo(ByVal p_str_nombre As String) As String
        Return p_str_nombre & "." & m_str_marca & "@cliente.test"
    End Function

    ''' <summary>
    ''' Creates a new cargo with default fields. Tests attach users and rule links to its id, so
    ''' only this test's users receive what a rule sends to the cargo.
    ''' </summary>
    Private Function f_int_cargo() As Integer
        Dim l_obj As New seg_cargo(1)
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Creates a sender record for s_setRemitenteSegunReglaDeCorreo or for a rule's
    ''' id_remitenteCorreo. The esGSuite flag is not set through the object but by a direct update
    ''' after the insert; the alquileres test depends on it to get the "gsuite" channel.
    ''' </summary>
    Private Function f_int_remitente(ByVal p_str_remitente As String, ByVal p_str_servidor As String, Optional ByVal p_str_credenciales As String = "", Optional ByVal p_bol_esGSuite As Boolean = False) As Integer
        Dim l_obj As New gen_remitenteCorreo(1)
        l_obj.a_str_remitenteCorreo = p_str_remitente
        l_obj.a_str_servidor = p_str_servidor
        l_obj.a_str_credenciales = p_str_credenciales
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("update gen_remitenteCorreo set esGSuite = " & If(p_bol_esGSuite, 1, 0) & " where id = " & l_obj.a_int_id)
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una regla de correo (gen_envioCorreo) y los cargos que la reciben.</summary>
    Private Function f_int_regla(ByVal p_str_codigo As String, ByVal p_str_asunto As String, ByVal p_str_tabla As String, ByVal p_intV_cargos As Integer(),
                                 Optional ByVal p_int_idEstado As Integer = 0, Optional ByVal p_int_idSubtipo As Integer = 0, Optional ByVal p_int_idRemitente As Integer = 0,
                                 Optional ByVal p_int_idReporte As Integer = 0, Optional ByVal p_str_plantillaAdjunto As String = "", Optional ByVal p_str_correoAdicional As String = "", Optional ByVal p_str_eid As String = Datos.c_str_eid) As Integer
        ' Built as raw SQL text. The trailing "select last_insert_id()" in the same command
        ' returns the new id in the first cell of the result. Parameters are pasted in as they
        ' come, so a single quote inside one must already be doubled, as in the correoAdicional of
        ' the second alquileres rule. The estrategia column is always 1.
        Dim l_int_id As Integer = CInt(tablas.f_dtt_ejecutarcomando("insert into gen_envioCorreo (eid, uid, envioCorreo, envioCorreo_codigo, estrategia, tabla, id_estadoTipoDocumento, id_subtipodocumento, id_remitenteCorreo, id_reporte, plantillaAdjunto, correoAdicional) values ('" & p_str_eid & "', 'lic', '" &
                                                                    p_str_asunto & "', '" & p_str_codigo & "', 1, '" & p_str_tabla & "', " & p_int_idEstado & ", " & p_int_idSubtipo & ", " & p_int_idRemitente & ", " & p_int_idReporte & ", '" & p_str_plantillaAdjunto & "', '" & p_str_correoAdicional & "'); select last_insert_id()").Rows(0)(0))
        ' Adds one link per cargo. An empty array leaves the rule with no cargo recipients, which
        ' tests use either to cause the "no valid recipients" case or to send only to the
        ' addresses passed in.
        For Each l_int_cargo As Integer In p_intV_cargos
            tablas.f_dtt_ejecutarcomando("insert into seg_cargo_enviocorreo (eid, id_cargo, id_envioCorreo) values ('" & p_str_eid & "', " & l_int_cargo & ", " & l_int_id & ")")
        Next
        Return l_int_id
    End Function

    ''' <summary>Las reglas de la prueba se borran al final, porque el motor toma las reglas activas o no.</summary>
    Private Sub s_borrarReglas(ParamArray p_intV_reglas As Integer())
        ' Deletes only the rule rows, by id list. A list holding a 0 matches no extra row; this
        ' happens in the reporte test when the second rule was never created.
        tablas.f_dtt_ejecutarcomando("delete from gen_envioCorreo where id in (" & String.Join(",", p_intV_reglas) & ")")
    End Sub

    ''' <summary>Los correos que recibió la API y que mencionan la marca de la prueba, en orden de llegada.</summary>
    Private Function f_strL_correosApi() As List(Of String)
        ' Folder names are sorted as text and taken as arrival order. Each correo.txt is read
        ' whole and kept only if it contains this test's marker, so the counts in tests ignore
        ' mails sent by other tests.
        Return Directory.GetDirectories(s_obj_api.CarpetaCorreos).OrderBy(Function(c) c).
            Select(Function(c) File.ReadAllText(Path.Combine(c, "correo.txt"))).Where(Function(t) t.Contains(m_str_marca)).ToList()
    End Function

    Private Function f_str_carpetaCorreoApi(ByVal p_str_asunto As String) As String
        ' Single throws when no mail, or more than one mail, in the whole folder has exactly that
        ' subject. This is why every subject searched carries the marker or a random document
        ' number.
        Return Directory.GetDirectories(s_obj_api.CarpetaCorreos).Single(Function(c) f_str_campo(File.ReadAllText(Path.Combine(c, "correo.txt")), "Asunto") = p_str_asunto)
    End Function

    Private Shared Function f_str_campo(ByVal p_str_correo As String, ByVal p_str_campo As String) As String
        ' Example: a mail with the line "Para: a,b" and CR LF endings is split on LF and the CR is
        ' trimmed. The first line starting with "Para: " is chosen, and the substring after 4+2
        ' characters gives "a,b". First throws if the field is missing.
        Return p_str_correo.Split(CChar(vbLf)).Select(Function(l) l.TrimEnd(CChar(vbCr))).First(Function(l) l.StartsWith(p_str_campo & ": ")).Substring(p_str_campo.Length + 2)
    End Function

    Private Function f_str_archivo(ByVal p_str_nombre As String, ByVal p_str_texto As String) As String
        ' Each file is written to the temp folder with the marker in its name. Tests compare only
        ' the file name with the attachment names kept by the API stub.
        Dim l_str_ruta As String = Path.Combine(Path.GetTempPath(), p_str_nombre & "_" & m_str_marca & ".txt")
        File.WriteAllText(l_str_ruta, p_str_texto)
        Return l_str_ruta
    End Function

    ''' <summary>
    ''' Builds the shape the Correo methods take for extra recipients: one "email" column with one
    ''' row per address, in the order given.
    ''' </summary>
    Private Shared Function f_dtt_correos(ParamArray p_strV_correos As String()) As DataTable
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("email")
        For Each l_str As String In p_strV_correos
            l_dtt.Rows.Add(l_str)
        Next
        Return l_dtt
    End Function

    ''' <summary>Un documento del subtipo y estado dados, con su prefijo y un número.</summary>
    Private Function f_obj_documento(ByVal p_int_idSubtipo As Integer, ByVal p_int_idEstado As Integer) As doc_documento
        ' The subtype is loaded twice, once for its document type and once for its prefix.
        ' Subjects such as "[prefijo]-[documento_numero]" therefore show the subtype's own prefix.
        Dim l_obj As New doc_documento(1)
        l_obj.a_int_id_subtipoDocumento = p_int_idSubtipo
        l_obj.a_int_id_tipodocumento = New doc_subtipoDocumento(p_int_idSubtipo, 1).a_int_id_tipoDocumento
        l_obj.a_int_id_estadoTipoDocumento = p_int_idEstado
        l_obj.a_str_prefijo = New doc_subtipoDocumento(p_int_idSubtipo, 1).a_str_prefijo
        ' Random.Next(1000, 999999) returns 1000 to 999998. This keeps subjects that carry no
        ' marker, such as the one in DOC_1, distinct between tests.
        l_obj.a_int_documento_numero = New Random().Next(1000, 999999)
        l_obj.a_str_documento = "Documento " & m_str_marca
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj
    End Function

    ''' <summary>Las filas del detalle de los registros de envío de una regla (uno por envío), en orden.</summary>
    Private Shared Function f_dtt_detalleEnvio(ByVal p_int_idRegla As Integer) As DataTable
        ' Joins detail rows to gen_registroEnvio by rule id and sorts them by id. Row 0 is
        ' therefore the first send of that rule, and each later send adds the next row.
        Return gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("id_registroEnvio in (select id from gen_registroEnvio where id_envioCorreo = " & p_int_idRegla & ")", "id", "", "01")
    End Function
#End Region

    <Fact>
    Public Sub COR_4_enviaPorSmtpConElRemitenteDeLaRegla()
        ' A sender with its own server and credentials. The SMTP stub records the envelope sender,
        ' the recipients and the login user as X-Sobre headers in each saved message.
        Dim l_int_idRemitente As Integer = f_int_remitente("ventas." & m_str_marca & "@sellario.test", "127.0.0.1", "claveVentas")
        Dim l_obj_correo As New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid)
        l_obj_correo.s_setRemitenteSegunReglaDeCorreo(l_int_idRemitente)
        Dim l_msg As New MailMessage()
        l_msg.To.Add(f_str_correo("ana"))
        l_msg.To.Add(f_str_correo("luis"))
        l_msg.Subject = "Aviso " & m_str_marca
        l_msg.Body = "Mensaje de prueba"

        Assert.Equal("", l_obj_correo.f_str_enviarEMail(l_msg))

        ' Picks the saved message by an address unique to this test. The three asserts check the
        ' envelope, not the message headers. Sender and login both come from the rule's sender,
        ' and the support constant follows the two To addresses.
        Dim l_str_eml As String = Directory.GetFiles(s_obj_smtp.Carpeta).Select(Function(a) File.ReadAllText(a)).Single(Function(t) t.Contains(f_str_correo("ana")))
        Assert.Contains("X-Sobre-Remitente: ventas." & m_str_marca & "@sellario.test" & vbCrLf, l_str_eml)
        Assert.Contains("X-Sobre-Destinatarios: " & f_str_correo("ana") & "," & f_str_correo("luis") & "," & c_str_soporte & vbCrLf, l_str_eml)
        Assert.Contains("X-Sobre-Usuario: ventas." & m_str_marca & "@sellario.test" & vbCrLf, l_str_eml)

        ' Un remitente que no existe deja el de gen_config; el servidor "noenviarmail" apaga los envíos.
        l_obj_correo.s_setRemitenteSegunReglaDeCorreo(0)
        ' After the sender is set to 0, validation still passes with the gen_config server. The
        ' next send is expected to use the sender that the constructor wrote to gen_config.
        Assert.True(l_obj_correo.f_bol_validarEnviodeCorreos())
        Dim l_msg3 As New MailMessage() With {.Subject = "Aviso", .Body = "Otro mensaje"}
        l_msg3.To.Add(f_str_correo("pedro"))
        Assert.Equal("", l_obj_correo.f_str_enviarEMail(l_msg3))
        ' The envelope sender line must be followed directly by the recipients line, which starts
        ' with this test's address and a comma.
        Assert.Contains("X-Sobre-Remitente: notificaciones@sellario.test" & vbCrLf & "X-Sobre-Destinatarios: " & f_str_correo("pedro") & ",",
                        Directory.GetFiles(s_obj_smtp.Carpeta).Select(Function(a) File.ReadAllText(a)).Single(Function(t) t.Contains(f_str_correo("pedro"))))
        ' The value is changed and restored inside the test. A fresh Correo is built so that
        ' validation reads the new value; it is expected to return False for "noenviarmail".
        Datos.s_config("otros", "correoServidor", "noenviarmail")
        Assert.False(New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_bol_validarEnviodeCorreos())
        Datos.s_config("otros", "correoServidor", "127.0.0.1")
        ' Un servidor que no atiende: el error vuelve como texto.
        Dim l_obj_correoCaido As New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid)
        ' The sender points at a second loopback host where nothing listens, so the connection
        ' fails.
        l_obj_correoCaido.s_setRemitenteSegunReglaDeCorreo(f_int_remitente("ventas@sellario.test", "127.0.0.2"))
        Dim l_msg2 As New MailMessage() With {.Subject = "Aviso", .Body = "Sin servidor"}
        l_msg2.To.Add(f_str_correo("ana"))
        ' The failure comes back as text rather than as an exception. The text is a fixed prefix,
        ' the "-//-" separator, then the start of the connection error message.
        Assert.StartsWith("Message could not be sent.-//-Connection ", l_obj_correoCaido.f_str_enviarEMail(l_msg2))
    End Sub

    <Fact>
    Public Sub COR_4_enviaPorLaApiConParametrosYConDatos()
        ' The sending user needs a session, because the API send requires the session of whoever
        ' sends.
        Dim l_int_idUsuario As Integer = f_int_usuario("envia")
        Dim l_obj_correo As New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid)
        ' The reply-to value of the model becomes the ResponderA field of the stored mail.
        Dim l_obj_modelo As New CorreoModel With {.m_msg_mail = New MailMessage() With {.Subject = "Parametros " & m_str_marca}, .m_str_responderA = f_str_correo("envia")}
        l_obj_modelo.m_strV_destinatarios.AddRange({f_str_correo("ana"), f_str_correo("luis")})

        ' Positional parameters: "[0]" and "[1]" are replaced by the array items in order. The
        ' relative image path is expected to come out under Aplicacion.f_str_sitioWeb. The last
        ' argument is the sending user.
        Assert.Equal("", l_obj_correo.f_str_enviarEMail(l_obj_modelo, "<p>Hola [0], su pedido [1] está listo.</p><img src=""../../images/correo/logo.png""/>", {"Ana", "P-77"}, l_int_idUsuario))

        ' El mismo objeto sigue con el usuario que envía; los datos llenan los [campos] del cuerpo.
        Dim l_dtt_datos As New DataTable
        l_dtt_datos.Columns.Add("cliente")
        l_dtt_datos.Columns.Add("total")
        l_dtt_datos.Rows.Add("Ferretería Sur", "1500")
        ' This model has no parameters and no user. The body placeholders are named after the
        ' DataTable columns. "[sinDato]" has no matching column, so it is expected to stay in the
        ' body as written.
        Dim l_obj_modelo2 As New CorreoModel With {.m_msg_mail = New MailMessage() With {.Subject = "Datos " & m_str_marca}, .m_str_cuerpo = "<p>Cliente [cliente], total [total] [sinDato]</p>", .m_dtt_datos = l_dtt_datos}
        l_obj_modelo2.m_strV_destinatarios.Add(f_str_correo("luis"))
        ' No user id is passed here. The test expects the object to reuse the sending user given
        ' in the previous call.
        Assert.Equal("", l_obj_correo.f_str_enviarEMail(l_obj_modelo2))

        Dim l_strL As List(Of String) = f_strL_correosApi()
        ' Exactly two mails carry the marker at this point; the third send below must fail and
        ' produce none.
        Assert.Equal(2, l_strL.Count)
        ' "basic" is the channel expected when the sender is not flagged esGSuite. The alquileres
        ' test expects "gsuite" instead.
        Assert.Equal("basic", f_str_campo(l_strL(0), "Canal"))
        Assert.Equal(f_str_correo("ana") & "," & f_str_correo("luis"), f_str_campo(l_strL(0), "Para"))
        Assert.Equal(c_str_soporte, f_str_campo(l_strL(0), "Cco"))
        Assert.Equal(f_str_correo("envia"), f_str_campo(l_strL(0), "ResponderA"))
        Assert.Contains("<p>Hola Ana, su pedido P-77 está listo.</p><img src=""" & Aplicacion.f_str_sitioWeb & "/images/correo/logo.png""/>", l_strL(0))
        ' The Sesion field must equal the session string that s_sesion stored for the sending
        ' user.
        Assert.Equal(seg_sesion.f_dttseg_sesiones("id_usuario_creo = " & l_int_idUsuario, "", "sesion", "01").Rows(0)(0).ToString, f_str_campo(l_strL(0), "Sesion"))
        Assert.EndsWith("<p>Cliente Ferretería Sur, total 1500 [sinDato]</p>", l_strL(1))

        ' Quien no tiene una sesión abierta no puede enviar por la API.
        Dim l_obj_modelo3 As New CorreoModel With {.m_msg_mail = New MailMessage() With {.Subject = "Sin sesion " & m_str_marca}}
        l_obj_modelo3.m_strV_destinatarios.Add(f_str_correo("ana"))
        ' The user is created without a session. The method returns this message as text instead
        ' of throwing.
        Assert.Equal("No existe sesion de este usuario para enviar correo", l_obj_correo.f_str_enviarEMail(l_obj_modelo3, "x", {}, f_int_usuario("sinsesion", 0, False)))
    End Sub

    <Fact>
    Public Sub COR_1_enviaElDocumentoConSusAdjuntosAQuienesDiceLaRegla()
        Dim l_int_idCargo As Integer = f_int_cargo()
        f_int_usuario("ana", l_int_idCargo)
        f_int_usuario("luis", l_int_idCargo)
        Dim l_int_idUsuario As Integer = f_int_usuario("envia")
        Dim l_obj_doc As doc_documento = f_obj_documento(enu_subTipoDocumento.ordenTrabajo, 22)
        ' The rule matches documents of this subtype in state 22. Its subject placeholders are
        ' filled from the document's prefix and number.
        Dim l_int_idRegla As Integer = f_int_regla("4_cambioEstado", "Documento [prefijo]-[documento_numero] " & m_str_marca, "doc_documento", {l_int_idCargo}, 22, enu_subTipoDocumento.ordenTrabajo)
        ' A rule for the same subtype in state 23 with no cargos. It only comes into play after
        ' the document object's state is changed below.
        Dim l_int_idReglaVacia As Integer = f_int_regla("4_cambioEstado", "Sin destinatarios " & m_str_marca, "doc_documento", {}, 23, enu_subTipoDocumento.ordenTrabajo)
        ' Los archivos propios de la regla, en su carpeta bajo el sitio.
        Dim l_str_carpetaRegla As String = Path.Combine(PeticionWeb.CarpetaSitio, "archivos", "gen_envioCorreo", l_int_idRegla.ToString)
        Dim l_str_propio As String = "condiciones_" & m_str_marca & ".txt"
        Directory.CreateDirectory(l_str_carpetaRegla)
        File.WriteAllText(Path.Combine(l_str_carpetaRegla, l_str_propio), "Condiciones del servicio")
        Try
            Dim l_strV_adjuntos As String() = {f_str_archivo("acta", "Acta de entrega"), f_str_archivo("fotos", "Fotos del equipo")}
            ' Arguments, in order: the document, company, uid, sending user, the extra recipients
            ' table, Nothing, the attachment paths and the reply-to address.
            Assert.Equal("", New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_str_enviarCorreoconAdjunto(l_obj_doc, Datos.c_str_eid, Datos.c_str_uid, l_int_idUsuario,
                                                                                                                f_dtt_correos(f_str_correo("cliente")), Nothing, l_strV_adjuntos, f_str_correo("envia")))

            ' This assumes the subtype's prefix is "OT", matching the subject built from
            ' [prefijo]-[documento_numero].
            Dim l_str_numero As String = "OT-" & l_obj_doc.a_int_documento_numero
            Dim l_str_carpeta As String = f_str_carpetaCorreoApi("Documento " & l_str_numero & " " & m_str_marca)
            Dim l_str_correo As String = File.ReadAllText(Path.Combine(l_str_carpeta, "correo.txt"))
            ' The recipients are the two cargo users first, in creation order, then the address
            ' passed in the table.
            Assert.Equal(f_str_correo("ana") & "," & f_str_correo("luis") & "," & f_str_correo("cliente"), f_str_campo(l_str_correo, "Para"))
            Assert.Equal(f_str_correo("envia"), f_str_campo(l_str_correo, "ResponderA"))
            Assert.Equal(l_int_idRegla.ToString, f_str_campo(l_str_correo, "IdEnvioCorreo"))
            Assert.Contains("El documento <b>" & l_str_numero & "</b> cambió de estado", l_str_correo)
            ' The stub saves each attachment under its own file name in the mail's folder, so the
            ' content can be compared directly.
            Assert.Equal("Acta de entrega", File.ReadAllText(Path.Combine(l_str_carpeta, Path.GetFileName(l_strV_adjuntos(0)))))
            Assert.Equal("Fotos del equipo", File.ReadAllText(Path.Combine(l_str_carpeta, Path.GetFileName(l_strV_adjuntos(1)))))
            Assert.Equal("Condiciones del servicio", File.ReadAllText(Path.Combine(l_str_carpeta, l_str_propio)))
            ' Attachment order: the caller's files in array order, then the rule's own file.
            Assert.Equal(Path.GetFileName(l_strV_adjuntos(0)) & "," & Path.GetFileName(l_strV_adjuntos(1)) & "," & l_str_propio, f_str_campo(l_str_correo, "Adjuntos"))
            Dim l_dtt_detalle As DataTable = f_dtt_detalleEnvio(l_int_idRegla)
            ' Exactly one detail row exists, because this rule sent once for this document.
            Assert.Equal(1, l_dtt_detalle.Rows.Count)
            Assert.Equal(l_obj_doc.a_int_id, CInt(l_dtt_detalle.Rows(0)("idObjeto")))
            Assert.True(CBool(l_dtt_detalle.Rows(0)("enviado")))
            ' The detail row keeps the same comma-joined list of addresses the mail went to.
            Assert.Equal(f_str_correo("ana") & "," & f_str_correo("luis") & "," & f_str_correo("cliente"), l_dtt_detalle.Rows(0)("email"))

            ' Una regla sin destinatarios no envía: el detalle del registro lo dice.
            l_obj_doc.a_int_id_estadoTipoDocumento = 23
            ' The state is changed only on the object in memory and is never saved. The document
            ' passed in is what selects the state-23 rule, whose missing recipients make the send
            ' fail.
            Dim l_str_resultado As String = New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_str_enviarCorreoconAdjunto(l_obj_doc, Datos.c_str_eid, Datos.c_str_uid, l_int_idUsuario)
            l_dtt_detalle = f_dtt_detalleEnvio(l_int_idReglaVacia)
            ' The returned text is exactly the detail text stored for the failed rule.
            Assert.Equal(l_dtt_detalle.Rows(0)("detalleRegistroEnvio").ToString, l_str_resultado)
            Assert.False(CBool(l_dtt_detalle.Rows(0)("enviado")))
            ' The detail holds both the resource label for a missing recipient address and the
            ' server's message.
            Assert.Contains(Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "correo_sinEmailDestinatario"), l_dtt_detalle.Rows(0)("detalleRegistroEnvio").ToString)
            Assert.Contains("El correo no tiene destinatarios válidos", l_dtt_detalle.Rows(0)("detalleRegistroEnvio").ToString)
        Finally
            ' The Finally block also runs when an assert fails. Rules left behind would otherwise
            ' be picked up by later tests that send for the same subtype and state.
            s_borrarReglas(l_int_idRegla, l_int_idReglaVacia)
            Directory.Delete(l_str_carpetaRegla, True)
        End Try
    End Sub

    <Fact>
    Public Sub COR_1_enviaElReporteFirmadoALosCorreosDados()
        Dim l_int_idUsuario As Integer = f_int_usuario("tecnico")
        Dim l_obj_prog As New ort_programacion(l_int_idUsuario)
        ' The name "tecnico_OT-" plus the marker fills the [programacion] placeholder of the
        ' rule's subject.
        l_obj_prog.a_str_programacion = "tecnico_OT-" & m_str_marca
        l_obj_prog.a_int_id_usuario = l_int_idUsuario
        l_obj_prog.a_dat_desde_fh = Now.Date.AddHours(8)
        l_obj_prog.a_dbl_duracion = 2
        Assert.Equal("", l_obj_prog.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        ' A rule without cargos: the recipients come only from the table passed to the method.
        Dim l_int_idRegla As Integer = f_int_regla("5_documentoFirmado", "Reporte firmado [programacion]", "ort_programacion", {})
        Dim l_int_idReglaOtra As Integer = 0
        Try
            Dim l_str_firmado As String = f_str_archivo("reporteFirmado", "Reporte con firma del cliente")
            ' The signed file is passed as the only attachment, with two addresses as recipients.
            Assert.Equal("", New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_str_envioCorreoReporteTecnicoFirmado(l_obj_prog.a_int_id, Datos.c_str_eid, Datos.c_str_uid, l_int_idUsuario,
                                                                                                                         {l_str_firmado}, f_dtt_correos(f_str_correo("cliente"), f_str_correo("jefe"))))

            Dim l_str_carpeta As String = f_str_carpetaCorreoApi("Reporte firmado tecnico_OT-" & m_str_marca)
            Dim l_str_correo As String = File.ReadAllText(Path.Combine(l_str_carpeta, "correo.txt"))
            Assert.Equal(f_str_correo("cliente") & "," & f_str_correo("jefe"), f_str_campo(l_str_correo, "Para"))
            Assert.Contains("Se adjunta el documento firmado", l_str_correo)
            Assert.Equal("Reporte con firma del cliente", File.ReadAllText(Path.Combine(l_str_carpeta, Path.GetFileName(l_str_firmado))))
            Dim l_dtt_detalle As DataTable = f_dtt_detalleEnvio(l_int_idRegla)
            ' The detail row points at the programacion that was sent.
            Assert.Equal(l_obj_prog.a_int_id, CInt(l_dtt_detalle.Rows(0)("idObjeto")))
            Assert.True(CBool(l_dtt_detalle.Rows(0)("enviado")))

            ' Otra empresa, con sus parámetros, su sesión y su regla: el registro del envío es suyo y anota que salió.
            tablas.f_dtt_ejecutarcomando("insert into gen_config (eid, modulo, config, valor, active) select '02', modulo, config, valor, active from gen_config where eid = '01' and modulo = 'otros'")
            ' The sending user needs a session in company "02" for the API call made under that
            ' company.
            s_sesion(l_int_idUsuario, "02")
            ' The id is cleared before f_strInsertar, so the same object is stored again under
            ' company "02". The new id is then used for the second send.
            l_obj_prog.a_int_id = 0
            Assert.Equal("", l_obj_prog.f_strInsertar(Datos.c_str_uid, "02"))
            l_int_idReglaOtra = f_int_regla("5_documentoFirmado", "Reporte firmado [programacion]", "ort_programacion", {}, p_str_eid:="02")
            Assert.Equal("", New Correo(Aplicacion.f_str_sitioWeb, "02").f_str_envioCorreoReporteTecnicoFirmado(l_obj_prog.a_int_id, "02", Datos.c_str_uid, l_int_idUsuario,
                                                                                                          {l_str_firmado}, f_dtt_correos(f_str_correo("cliente"))))
            ' The query uses company "02", showing that the log and its detail belong to the
            ' second company.
            l_dtt_detalle = gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("id_registroEnvio in (select id from gen_registroEnvio where id_envioCorreo = " & l_int_idReglaOtra & ")", "", "", "02")
            Assert.Equal(l_obj_prog.a_int_id, CInt(l_dtt_detalle.Rows(0)("idObjeto")))
            Assert.True(CBool(l_dtt_detalle.Rows(0)("enviado")))
        Finally
            ' l_int_idReglaOtra is still 0 if the test fails before the second rule is created;
            ' the delete then matches nothing for it.
            s_borrarReglas(l_int_idRegla, l_int_idReglaOtra)
            tablas.f_dtt_ejecutarcomando("delete from gen_config where eid = '02'")
        End Try
    End Sub

    <Fact>
    Public Sub COR_2_respondeUnComentarioPorCorreo()
        Dim l_int_idUsuario As Integer = f_int_usuario("responde")
        Dim l_obj_doc As doc_documento = f_obj_documento(enu_subTipoDocumento.solicitudServicio, 11)
        Dim l_obj_comentario As New doc_documentoComentario(l_int_idUsuario)
        l_obj_comentario.a_int_id_documento = l_obj_doc.a_int_id
        l_obj_comentario.a_str_documentoComentario = "Consulta " & m_str_marca
        l_obj_comentario.a_str_comentario = "El repuesto llega el lunes."
        l_obj_comentario.a_int_id_usuario = l_int_idUsuario
        Assert.Equal("", l_obj_comentario.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        ' A rule over doc_documentoComentario whose subject uses the comment's title.
        Dim l_int_idRegla As Integer = f_int_regla("8_respuestaComentario", "Respuesta a [documentoComentario]", "doc_documentoComentario", {})
        Try
            ' The two addresses in the table are the recipients, and the first of them is expected
            ' to become the reply-to.
            Assert.Equal("", New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_str_enviarRespuestaComentario(l_obj_comentario, Datos.c_str_eid, Datos.c_str_uid, l_int_idUsuario,
                                                                                                                  f_dtt_correos(f_str_correo("autor"), f_str_correo("copia"))))

            Dim l_str_correo As String = File.ReadAllText(Path.Combine(f_str_carpetaCorreoApi("Respuesta a Consulta " & m_str_marca), "correo.txt"))
            Assert.Equal(f_str_correo("autor") & "," & f_str_correo("copia"), f_str_campo(l_str_correo, "Para"))
            Assert.Equal(f_str_correo("autor"), f_str_campo(l_str_correo, "ResponderA"))
            ' The body shows the comment's title in bold, followed by its text.
            Assert.Contains("<b>Consulta " & m_str_marca & "</b>:</p><p>El repuesto llega el lunes.</p>", l_str_correo)
            Dim l_dtt_detalle As DataTable = f_dtt_detalleEnvio(l_int_idRegla)
            Assert.Equal(l_obj_comentario.a_int_id, CInt(l_dtt_detalle.Rows(0)("idObjeto")))
            Assert.True(CBool(l_dtt_detalle.Rows(0)("enviado")))
            ' A successful send leaves the detail text empty.
            Assert.Equal("", l_dtt_detalle.Rows(0)("detalleRegistroEnvio"))

            ' Una dirección con espacios queda anotada en el registro; el correo sale a las válidas.
            Assert.Equal("", New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_str_enviarRespuestaComentario(l_obj_comentario, Datos.c_str_eid, Datos.c_str_uid, l_int_idUsuario,
                                                                                                                  f_dtt_correos(f_str_correo("autor"), "mal " & f_str_correo("copia"))))
            ' The second send adds a second detail row for the same rule, sorted after the first.
            l_dtt_detalle = f_dtt_detalleEnvio(l_int_idRegla)
            Assert.Equal(2, l_dtt_detalle.Rows.Count)
            ' The address with a space is noted in the new row's detail with the resource label,
            ' yet the call itself returns an empty string.
            Assert.Contains(Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "correo_contieneEspacios"), l_dtt_detalle.Rows(1)("detalleRegistroEnvio").ToString)
            ' The last marker mail goes only to the valid address.
            Assert.Equal(f_str_correo("autor"), f_str_campo(f_strL_correosApi().Last(), "Para"))

            ' Sin correos dados la respuesta va a los cargos de la regla, sin responder a.
            Dim l_int_idCargo As Integer = f_int_cargo()
            f_int_usuario("cargo", l_int_idCargo)
            ' The cargo link is inserted directly, because f_int_regla links cargos only when it
            ' creates the rule.
            tablas.f_dtt_ejecutarcomando("insert into seg_cargo_enviocorreo (eid, id_cargo, id_envioCorreo) values ('01', " & l_int_idCargo & ", " & l_int_idRegla & ")")
            ' No table is passed, so the recipients come from the cargo user linked to the rule.
            Assert.Equal("", New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_str_enviarRespuestaComentario(l_obj_comentario, Datos.c_str_eid, Datos.c_str_uid, l_int_idUsuario))
            Assert.Equal(f_str_correo("cargo"), f_str_campo(f_strL_correosApi().Last(), "Para"))
        Finally
            s_borrarReglas(l_int_idRegla)
        End Try
    End Sub

    <Fact>
    Public Sub COR_3_notificaLosAlquileresConRegistroYReintento()
        ' La regla de alquileres envía por GSuite y actúa como el usuario 1, que necesita su sesión.
        s_sesion(1)
        Dim l_int_idUsuario As Integer = f_int_usuario("alquileres")
        ' The rule works over the v_notificacionAlquiler view. Its sender is flagged esGSuite and
        ' has no credentials.
        Dim l_int_idRegla As Integer = f_int_regla("7_notificacionAlquiler", "Su alquiler [prefijo]-[documento_numero] " & m_str_marca, "v_notificacionAlquiler", {},
                                                   p_int_idRemitente:=f_int_remitente("alquileres@sellario.test", "smtp.gmail.com", "", True))
        ' The second client's email is a plain word, not an address, so the first pass finds no
        ' valid recipient for it.
        Dim l_intV_alquileres As Integer() = {f_int_alquiler(f_str_correo("clienteA")), f_int_alquiler("clienteSinCorreo")}
        Try
            Dim l_obj_correo As New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid)
            ' Reads the rule as the page does, with the columns f_strenviarCorreoAlquileres uses,
            ' including the sender's esGSuite flag.
            Dim l_dtr_regla As DataRow = gen_envioCorreo.f_dttgen_envioCorreos("id = " & l_int_idRegla, "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", Datos.c_str_eid).Rows(0)

            ' Primer envío: se registra, se anotan los alquileres y se envía a cada uno.
            Dim l_int_idRegistro1 As Integer = f_int_registrarEnvio(l_obj_correo, l_dtr_regla, l_intV_alquileres, 0, l_int_idUsuario)
            ' Sends each alquiler in array order and records each result. The order matters,
            ' because the mails are later compared as the first client, then the second.
            Dim l_strV_respuestas As String() = l_intV_alquileres.Select(Function(a) f_str_notificarAlquiler(l_obj_correo, l_dtr_regla, a, l_int_idRegistro1, l_int_idUsuario)).ToArray()
            Assert.Equal("", l_strV_respuestas(0))
            ' The second answer is the server error label, then the message, then "<br>".
            Assert.Equal(Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorServidor") & "El correo no tiene destinatarios válidos<br>", l_strV_respuestas(1))
            ' Closing the log with True marks it for retry, as the reintentar check shows.
            Assert.Equal("", l_obj_correo.f_str_actualizarRegistroEnvio(l_int_idRegistro1, True, l_int_idUsuario, Datos.c_str_eid))
            Assert.True(CBool(gen_registroEnvio.f_dttgen_registroEnvios("id = " & l_int_idRegistro1, "", "reintentar", "01").Rows(0)(0)))

            ' Se corrige el correo del cliente: el alquiler pendiente ya no coincide con lo registrado.
            tablas.f_dtt_ejecutarcomando("update ter_tercero set email = '" & f_str_correo("clienteB") & "' where id = (select id_tercero_cliente from doc_documento where id = " & l_intV_alquileres(1) & ")")
            ' Sending the pending alquiler against the first log now fails with the application
            ' and recipient labels. The detail no longer matches the client's current address.
            Assert.Equal(Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorDestinatario") & "<br>",
                         l_obj_correo.f_strenviarCorreoAlquileres(l_dtr_regla, l_intV_alquileres(1), Datos.c_str_eid, l_int_idRegistro1))

            ' El reintento anota solo lo que quedó por enviar y lo envía.
            Dim l_int_idRegistro2 As Integer = f_int_registrarEnvio(l_obj_correo, l_dtr_regla, l_intV_alquileres, l_int_idRegistro1, l_int_idUsuario)
            Dim l_dtt_detalle2 As DataTable = gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("id_registroEnvio = " & l_int_idRegistro2, "", "", "01")
            ' Exactly one detail row, for the alquiler that failed the first time.
            Assert.Equal(1, l_dtt_detalle2.Rows.Count)
            Assert.Equal(l_intV_alquileres(1), CInt(l_dtt_detalle2.Rows(0)("idObjeto")))
            Assert.Equal("", f_str_notificarAlquiler(l_obj_correo, l_dtr_regla, l_intV_alquileres(1), l_int_idRegistro2, l_int_idUsuario))
            Assert.True(CBool(gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("id_registroEnvio = " & l_int_idRegistro2, "", "enviado", "01").Rows(0)(0)))
            ' The retry log points back to the first log through id_registroEnvio.
            Assert.Equal(l_int_idRegistro1, CInt(gen_registroEnvio.f_dttgen_registroEnvios("id = " & l_int_idRegistro2, "", "id_registroEnvio", "01").Rows(0)(0)))

            Dim l_strL As List(Of String) = f_strL_correosApi()
            ' Only two mails exist, because the failed first attempt produced none.
            Assert.Equal(2, l_strL.Count)
            Assert.Equal({f_str_correo("clienteA"), f_str_correo("clienteB")}, l_strL.Select(Function(c) f_str_campo(c, "Para")).ToArray())
            ' Every mail went through the "gsuite" channel because of the sender flag set in
            ' f_int_remitente.
            Assert.All(l_strL, Sub(c) Assert.Equal("gsuite", f_str_campo(c, "Canal")))
            Assert.Contains("Le enviamos una notificación sobre su alquiler de equipos.", l_strL(1))
        Finally
            s_borrarReglas(l_int_idRegla)
        End Try
    End Sub

    ''' <summary>Otra regla sobre la vista de alquileres va a sus cargos y a su correo adicional, cuyo filtro lleva un nombre con comilla.</summary>
    <Fact>
    Public Sub COR_3_otraReglaDeAlquileresVaASusDestinatarios()
        ' User 1 needs a session here as in the first alquileres test, since the rule on this view
        ' also acts as that user.
        s_sesion(1)
        Dim l_int_idCargo As Integer = f_int_cargo()
        f_int_usuario("ana", l_int_idCargo)
        Dim l_int_idUsuario As Integer = f_int_usuario("alquileres")
        ' correoAdicional is a table, a bar, then a filter in which [tercero] is replaced from the
        ' row. The doubled quotes become single quotes when f_int_regla builds its SQL, so the
        ' stored filter reads tercero='[tercero]*'.
        Dim l_int_idRegla As Integer = f_int_regla("4_cambioEstado", "Aviso [prefijo]-[documento_numero] " & m_str_marca, "v_notificacionAlquiler", {l_int_idCargo},
                                                   p_int_idRemitente:=f_int_remitente("avisos@sellario.test", "127.0.0.1"), p_str_correoAdicional:="ter_tercero|tercero=''[tercero]*''")
        Dim l_int_alquiler As Integer = f_int_alquiler(f_str_correo("cliente"))
        ' Gives the client a name that holds an apostrophe, written as a doubled quote in the SQL
        ' literal. The test expects the correoAdicional filter to still find this client.
        tablas.f_dtt_ejecutarcomando("update ter_tercero set tercero = 'O''Brien " & m_str_marca & "' where id = (select id_tercero_cliente from doc_documento where id = " & l_int_alquiler & ")")
        Try
            Dim l_obj_correo As New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid)
            Dim l_dtr_regla As DataRow = gen_envioCorreo.f_dttgen_envioCorreos("id = " & l_int_idRegla, "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,id_remitenteCorreo,gen_remitenteCorreo_esGSuite", Datos.c_str_eid).Rows(0)
            Dim l_int_idRegistro As Integer = f_int_registrarEnvio(l_obj_correo, l_dtr_regla, {l_int_alquiler}, 0, l_int_idUsuario)
            Assert.Equal("", f_str_notificarAlquiler(l_obj_correo, l_dtr_regla, l_int_alquiler, l_int_idRegistro, l_int_idUsuario))
            ' Exactly one marker mail is expected. The cargo user comes first, then the client
            ' found through correoAdicional.
            Assert.Equal(f_str_correo("ana") & "," & f_str_correo("cliente"), f_str_campo(f_strL_correosApi().Single(), "Para"))
        Finally
            s_borrarReglas(l_int_idRegla)
        End Try
    End Sub

    Private Function f_int_alquiler(ByVal p_str_correoCliente As String) As Integer
        ' The client name is built with a new call to Datos.f_str_marca, not with m_str_marca. Its
        ' email is then set to the given value, which may be a word and not an address.
        Dim l_obj_tercero As New ter_tercero(Datos.f_int_tercero("Cliente " & Datos.f_str_marca()), 1)
        l_obj_tercero.a_str_email = p_str_correoCliente
        Assert.Equal("", l_obj_tercero.f_strActualizar())
        Dim l_obj As New doc_documento_alquiler(1)
        l_obj.a_int_id_subtipoDocumento = 16
        l_obj.a_int_id_tipodocumento = enu_tipoDocumento.alquiler
        l_obj.a_int_id_estadoTipoDocumento = 93
        l_obj.a_str_prefijo = "ALQ"
        ' The number is random, in the same range as in f_obj_documento, so that subjects built
        ' from prefix and number stay distinct.
        l_obj.a_int_documento_numero = New Random().Next(1000, 999999)
        l_obj.a_int_id_tercero_cliente = l_obj_tercero.a_int_id
        l_obj.a_dat_fechaFin_ff = Now.Date.AddDays(3)
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Lo que hace la página de envíos: registra el envío de la regla y anota los alquileres por enviar.</summary>
    Private Function f_int_registrarEnvio(ByVal p_obj_correo As Correo, ByVal p_dtr_regla As DataRow, ByVal p_intV_alquileres As Integer(), ByVal p_int_idRegistroAnterior As Integer, ByVal p_int_idUsuario As Integer) As Integer
        ' The third argument is True only when a previous log id is given. This is what makes the
        ' new log a retry of that one.
        Assert.Equal("", p_obj_correo.f_str_registrarEnvioCorreo("Notificación de alquileres", "v_notificacionAlquiler", p_int_idRegistroAnterior > 0, CInt(p_dtr_regla("id")), p_int_idRegistroAnterior, p_int_idUsuario, Datos.c_str_uid, Datos.c_str_eid))
        ' The newest log of the rule ("top 1 id", sorted id desc) is taken as the one just created
        ' by the call above.
        Dim l_int_idRegistro As Integer = CInt(gen_registroEnvio.f_dttgen_registroEnvios("id_envioCorreo = " & p_dtr_regla("id").ToString, "id desc", "top 1 id", "01").Rows(0)(0))
        ' Reads the id and email_tercero of each alquiler from the view. These rows are written
        ' into the log detail, and the retry compares against them.
        Dim l_dtt_alquileres As DataTable = tablas.f_dtt_tablasIDAE("v_notificacionAlquiler", "id, email_tercero", "id in (" & String.Join(",", p_intV_alquileres) & ")")
        Assert.Equal("", p_obj_correo.f_str_insertarCorreosRegistroEnvio(l_dtt_alquileres, l_int_idRegistro, p_int_idUsuario, Datos.c_str_uid, Datos.c_str_eid, p_int_idRegistroAnterior))
        Return l_int_idRegistro
    End Function

    ''' <summary>Lo que hace la página por cada alquiler: lo envía y anota el resultado (si falló, queda para reenviar).</summary>
    Private Function f_str_notificarAlquiler(ByVal p_obj_correo As Correo, ByVal p_dtr_regla As DataRow, ByVal p_int_idAlquiler As Integer, ByVal p_int_idRegistro As Integer, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_respuesta As String = p_obj_correo.f_strenviarCorreoAlquileres(p_dtr_regla, p_int_idAlquiler, Datos.c_str_eid, p_int_idRegistro)
        ' The empty answer marks the row as sent. Any other answer is stored as the detail text
        ' and marks the row for resending.
        Assert.Equal("", p_obj_correo.f_str_actualizarDetalleRegistroEnvio(p_int_idAlquiler, p_int_idRegistro, l_str_respuesta, l_str_respuesta = "", l_str_respuesta <> "", p_int_idUsuario, Datos.c_str_eid))
        Return l_str_respuesta
    End Function

    <Fact>
    Public Sub DOC_2_avisaElCambioDeEstadoALosPuntosDeIntegracion()
        Dim l_int_idUsuario As Integer = f_int_usuario("integra")
        Dim l_obj_doc As doc_documento = f_obj_documento(enu_subTipoDocumento.ordenTrabajo, 21)
        ' El estado dice en su descripción la ruta de la API que recibe el aviso.
        Dim l_obj_estado As New doc_estadoTipoDocumento(1)
        l_obj_estado.a_int_id_tipoDocumento = enu_tipoDocumento.ot
        l_obj_estado.a_str_estadoTipoDocumento = "Integrado " & m_str_marca
        l_obj_estado.a_str_estadoTipoDocumento_codigo = "INT"
        ' The state's description holds the API route that receives the notice.
        l_obj_estado.a_str_descripcion = "api/documentos/notificarPuntosIntegracion"
        Assert.Equal("", l_obj_estado.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        ' Two integration points are linked to the new state. Their numbers appear in the stub's
        ' output lines, in the same order.
        For Each l_int_punto As Integer In {41, 42}
            tablas.f_dtt_ejecutarcomando("insert into syn_puntoIntegracion_estadoTipoDocumento (eid, id_estadoTipoDocumento, idRolEstado, id_puntoIntegracion) values ('01', " & l_obj_estado.a_int_id & ", '0', " & l_int_punto & ")")
        Next

        ' Arguments, in order: the document, the new state, the note, True to call the API, the
        ' token, the user, the company and the uid.
        Assert.Equal("", New Documento().f_str_consumirPuntoIntegracionXEstadoDocumento(l_obj_doc, l_obj_estado.a_int_id, "Listo para facturar", True, "tok" & m_str_marca, l_int_idUsuario, Datos.c_str_eid, Datos.c_str_uid))

        ' The stub writes one file per call, and the file holding this test's token is chosen.
        Dim l_str_aviso As String = Directory.GetFiles(s_obj_api.CarpetaIntegraciones).Select(Function(a) File.ReadAllText(a)).Single(Function(t) t.Contains("tok" & m_str_marca))
        ' CR characters are removed so the check holds whichever line ending the stub writes. Each
        ' linked point produces one line.
        Assert.Contains("documento " & l_obj_doc.a_int_id & " punto 41" & vbLf & "documento " & l_obj_doc.a_int_id & " punto 42", l_str_aviso.Replace(vbCr, ""))
        Dim l_dtt_historico As DataTable = doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento = " & l_obj_doc.a_int_id, "id", "", "01")
        Assert.Equal(1, l_dtt_historico.Rows.Count)
        Assert.Equal(l_obj_estado.a_int_id, CInt(l_dtt_historico.Rows(0)("id_estadoTipoDocumento")))
        ' The history notes are the note text, a newline, "SAMMAPI: ", a newline, then the API's
        ' JSON answer, which reports two points notified.
        Assert.Equal("Listo para facturar" & Environment.NewLine & "SAMMAPI: " & Environment.NewLine & "{""respuesta"":200,""descripcion"":""Notificados 2 puntos de integración del documento " & l_obj_doc.a_int_id & """}", l_dtt_historico.Rows(0)("notas"))
        ' The same note is also stored as a comment on the document.
        Assert.Equal("Listo para facturar", doc_documentoComentario.f_dttdoc_documentoComentarios("id_documento = " & l_obj_doc.a_int_id, "", "comentario", "01").Rows(0)(0))

        ' Sin token no se llama a la API: queda solo el histórico.
        Assert.Equal("", New Documento().f_str_consumirPuntoIntegracionXEstadoDocumento(l_obj_doc, l_obj_estado.a_int_id, "Otra vez", False, "", l_int_idUsuario, Datos.c_str_eid, Datos.c_str_uid))
        ' The newest history row (id desc) holds only the note; no API part is appended when no
        ' call is made.
        Assert.Equal("Otra vez", doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento = " & l_obj_doc.a_int_id, "id desc", "notas", "01").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DOC_32_creaLaSolicitudDeAyudaEnElSitioDeSoporte()
        ' Creates a help request from a motive, a user, the company and the uid. The returned text
        ' is parsed as a JSON object below.
        Dim l_str_respuesta As String = Documento.f_str_CrearSolicitudAyuda("No cierra la OT " & m_str_marca, f_int_usuario("ayuda"), Datos.c_str_eid, Datos.c_str_uid)

        ' La respuesta del sitio vuelve tal cual (sin corchetes): la solicitud creada.
        Dim l_obj_respuesta As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(l_str_respuesta)
        Assert.Equal("No cierra la OT " & m_str_marca, CStr(l_obj_respuesta("motivoServicio")))
        ' The stub stores each request as a file named after its "numero" plus ".json".
        Dim l_obj_solicitud As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(s_obj_soporte.CarpetaSolicitudes, CStr(l_obj_respuesta("numero")) & ".json")))
        ' The request's id_equipo is expected to equal the uid passed in.
        Assert.Equal(Datos.c_str_uid, CStr(l_obj_solicitud("id_equipo")))
        Assert.Equal(CInt(enu_subTipoDocumento.solicitudServicio), CInt(l_obj_solicitud("id_subtipoDocumento")))
        ' The expected priority is the id of the ALTA priority of document type 1, looked up in
        ' company "01".
        Assert.Equal(CInt(doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento = 1 and prioridadDocumento_codigo = 'ALTA'", "", "id", "01").Rows(0)(0)), CInt(l_obj_solicitud("id_prioridadDocumento")))
        Assert.Equal("No cierra la OT " & m_str_marca, CStr(l_obj_solicitud("motivoServicio")))

        ' La tabla del trabajo con dos filas (por WebServices, como la envía el trabajo): un solo cuerpo con las dos y dos solicitudes en el sitio.
        Dim l_strV_soporte As String() = Configuration.ConfigurationManager.AppSettings("urlSoporte").Split(";"c)
        ' The API base is built from the stub's port, with the path the stub serves.
        Dim l_str_api As String = "http://127.0.0.1:" & s_obj_soporte.Puerto & "/apisoporte/"
        Dim l_obj_ws As New WebServices("", "")
        Dim l_dtt As New DataTable
        For Each l_str As String In {"id_equipo", "id_prioridadDocumento", "motivoServicio"}
            l_dtt.Columns.Add(l_str)
        Next
        ' Two rows share the equipment and the priority and differ only in their motive.
        l_dtt.Rows.Add(Datos.c_str_uid, CStr(l_obj_solicitud("id_prioridadDocumento")), "Primera " & m_str_marca)
        l_dtt.Rows.Add(Datos.c_str_uid, CStr(l_obj_solicitud("id_prioridadDocumento")), "Segunda " & m_str_marca)
        ' Authenticates with the second and third parts of urlSoporte, then sends the whole table
        ' in one call.
        l_str_respuesta = l_obj_ws.f_str_comsumirAPISAMM(l_dtt, l_str_api, l_obj_ws.f_str_authenticateApi(l_str_api, l_strV_soporte(1), l_strV_soporte(2)))
        ' A failure comes back as text starting with "Fallo". It is passed as the assert message
        ' so the cause shows in the test output.
        Assert.False(l_str_respuesta.StartsWith("Fallo"), l_str_respuesta)
        ' The answer is the created objects separated by commas, without brackets. For example,
        ' "{..},{..}" becomes "[{..},{..}]" before it is parsed as an array.
        Dim l_arr_respuesta As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse("[" & l_str_respuesta & "]")
        Assert.Equal({"Primera " & m_str_marca, "Segunda " & m_str_marca}, l_arr_respuesta.Select(Function(r) CStr(r("motivoServicio"))).ToArray())
        For Each l_obj_item As Newtonsoft.Json.Linq.JToken In l_arr_respuesta
            ' Each returned numero must match a stored file with the same motive.
            Assert.Equal(CStr(l_obj_item("motivoServicio")), CStr(Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(s_obj_soporte.CarpetaSolicitudes, CStr(l_obj_item("numero")) & ".json")))("motivoServicio")))
        Next
    End Sub

    <Fact>
    Public Sub SEG_7_reportaLaLicenciaAlApiDeSoporte()
        ' The folder may not exist before the first call, so the starting count is then 0.
        Dim l_int_antes As Integer = If(Directory.Exists(s_obj_soporte.CarpetaCaracteristicas), Directory.GetFiles(s_obj_soporte.CarpetaCaracteristicas).Length, 0)

        Assert.Equal("", Aplicacion.f_str_ApiCredenciales("usuario", "clave"))

        ' La característica UIS del "equipo" que es la licencia de esta instalación, con la fecha de hoy.
        Dim l_strV_archivos As String() = Directory.GetFiles(s_obj_soporte.CarpetaCaracteristicas).OrderBy(Function(a) a).ToArray()
        ' Exactly one new file is expected. The last file in name order is taken as that new file.
        Assert.Equal(l_int_antes + 1, l_strV_archivos.Length)
        Dim l_obj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(l_strV_archivos.Last()))
        Assert.Equal("UIS", CStr(l_obj("id_atributo")))
        ' The equipment is the license from the configuration, and the value is today's date in
        ' yyyy-MM-dd.
        Assert.Equal(Configuration.ConfigurationManager.AppSettings("licencia"), CStr(l_obj("id_equipo")))
        Assert.Equal(Now.ToString("yyyy-MM-dd"), CStr(l_obj("equipoAtributo")))
    End Sub

    <Fact>
    Public Sub CNT_7_recuerdaPorCorreoLasVisitasQueSeAcercan()
        Dim l_int_idCargo As Integer = f_int_cargo()
        f_int_usuario("coordina", l_int_idCargo)
        f_int_usuario("supervisa", l_int_idCargo)
        Dim l_int_idUsuario As Integer = f_int_usuario("contratos")
        Dim l_obj_contrato As New cnt_contrato(l_int_idUsuario)
        l_obj_contrato.a_str_contrato = "Contrato " & m_str_marca
        ' Two compliance days matches the visits set two days ahead, so those fall inside the
        ' reminder window.
        l_obj_contrato.a_int_diasCumplimiento = 2
        Assert.Equal("", l_obj_contrato.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Cliente " & m_str_marca), "Sede " & m_str_marca)
        ' Dos visitas que vencen en los días de cumplimiento del contrato, una lejana y una ya recordada.
        Dim l_intV_visitas As Integer() = {f_int_visita(l_obj_contrato.a_int_id, l_int_idSucursal, Now.Date.AddDays(2).AddHours(9), ""),
                                           f_int_visita(l_obj_contrato.a_int_id, l_int_idSucursal, Now.Date.AddDays(2).AddHours(15), ""),
                                           f_int_visita(l_obj_contrato.a_int_id, l_int_idSucursal, Now.Date.AddDays(20), ""),
                                           f_int_visita(l_obj_contrato.a_int_id, l_int_idSucursal, Now.Date.AddDays(2).AddHours(10), "ya recordada")}
        ' Sin regla de recordatorio de visitas no se envía ni se anota nada.
        Contrato.s_enviarcorreosVisitas(l_int_idUsuario, Datos.c_str_eid)
        ' With no reminder rule, the first visit's correoRecordatorio stays empty.
        Assert.Equal("", New cnt_visitaFija(l_intV_visitas(0), 1).a_str_correoRecordatorio)
        ' A reminder rule whose recipients are the two users of the new cargo.
        Dim l_int_idRegla As Integer = f_int_regla("6_recordatorioVisita", "Recordatorio [visitaFija]", "cnt_visitaFija", {l_int_idCargo})
        Try
            ' The call goes over every visit in the database, not only this contract's, which is
            ' why mails are filtered by the marker in the subject.
            Contrato.s_enviarcorreosVisitas(l_int_idUsuario, Datos.c_str_eid)

            ' El envío recorre todas las visitas de la base: se miran las de esta prueba.
            Dim l_strL As List(Of String) = f_strL_correosApi().Where(Function(c) f_str_campo(c, "Asunto").Contains(m_str_marca)).ToList()
            ' Two mails are expected, for the two visits due in two days that had no reminder
            ' before.
            Assert.Equal(2, l_strL.Count)
            For i As Integer = 0 To 1
                ' The mails arrive as Visita 0 then Visita 1, the names f_int_visita gave them in
                ' creation order.
                Assert.Equal("Recordatorio Visita " & i & " " & m_str_marca, f_str_campo(l_strL(i), "Asunto"))
                Assert.Equal(f_str_correo("coordina") & "," & f_str_correo("supervisa"), f_str_campo(l_strL(i), "Para"))
                Assert.Contains("Le recordamos la visita <b>Visita " & i & " " & m_str_marca & "</b>", l_strL(i))
                Dim l_obj_visita As New cnt_visitaFija(l_intV_visitas(i), 1)
                ' After a send, correoRecordatorio ends with a bar and the recipient list. Only
                ' the end is checked.
                Assert.EndsWith("|" & f_str_correo("coordina") & "," & f_str_correo("supervisa"), l_obj_visita.a_str_correoRecordatorio)
                ' Each reminded visit has exactly one detail row in the rule's log.
                Assert.Equal(1, f_dtt_detalleEnvio(l_int_idRegla).Select("idObjeto=" & l_intV_visitas(i)).Length)
            Next
            ' The visit due in twenty days keeps an empty value, and the one already reminded
            ' keeps its old value.
            Assert.Equal("", New cnt_visitaFija(l_intV_visitas(2), 1).a_str_correoRecordatorio)
            Assert.Equal("ya recordada", New cnt_visitaFija(l_intV_visitas(3), 1).a_str_correoRecordatorio)

            ' Una segunda pasada no repite los recordatorios.
            Contrato.s_enviarcorreosVisitas(l_int_idUsuario, Datos.c_str_eid)
            ' The count is still two, because visits that already have a correoRecordatorio are
            ' skipped.
            Assert.Equal(2, f_strL_correosApi().Where(Function(c) f_str_campo(c, "Asunto").Contains(m_str_marca)).Count())
        Finally
            s_borrarReglas(l_int_idRegla)
        End Try
    End Sub

    Private Function f_int_visita(ByVal p_int_idContrato As Integer, ByVal p_int_idSucursal As Integer, ByVal p_dat_fecha As Date, ByVal p_str_correoRecordatorio As String) As Integer
        ' Each visit gets its own contract equipment, tied to a new equipment at the given branch.
        Dim l_obj_equipo As New cnt_contratoEquipo(1)
        l_obj_equipo.a_int_id_contrato = p_int_idContrato
        l_obj_equipo.a_int_id_equipo = Datos.f_int_equipo(p_int_idSucursal, "S" & Datos.f_str_marca())
        Assert.Equal("", l_obj_equipo.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj As New cnt_visitaFija(1)
        l_obj.a_int_id_contratoEquipo = l_obj_equipo.a_int_id
        l_obj.a_dat_fecha_ff = p_dat_fecha
        ' The name's number is the count of this contract's visits before the insert, so calls
        ' made in order get 0, 1, 2 and 3.
        l_obj.a_str_visitaFija = "Visita " & cnt_visitaFija.f_dttcnt_visitaFijas("cnt_contratoEquipo_id_contrato = " & p_int_idContrato, "", "id", "").Rows.Count & " " & m_str_marca
        ' A non-empty value is what CNT_7 uses for a visit that was already reminded.
        l_obj.a_str_correoRecordatorio = p_str_correoRecordatorio
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    <Fact>
    Public Sub PRG_2_laProgramacionAvisaACadaTecnicoConLaCitaYElReporte()
        ' Only the sending user gets a session. The two technicians are created without one, since
        ' the API asks only for the sender's session.
        Dim l_int_idUsuario As Integer = f_int_usuario("programa")
        Dim l_intV_tecnicos As Integer() = {f_int_usuario("tecuno", 0, False), f_int_usuario("tecdos", 0, False)}
        Dim l_obj_ot As New doc_documento_ot(1)
        l_obj_ot.a_int_id_subtipoDocumento = enu_subTipoDocumento.ordenTrabajo
        l_obj_ot.a_int_id_tipodocumento = enu_tipoDocumento.ot
        l_obj_ot.a_int_id_estadoTipoDocumento = 22
        l_obj_ot.a_str_prefijo = "OT"
        l_obj_ot.a_int_documento_numero = New Random().Next(1000, 999999)
        l_obj_ot.a_str_documento_ot = "Mantenimiento " & m_str_marca
        ' This address is expected as the LOCATION of each technician's calendar file.
        l_obj_ot.a_str_direccionUbicacion = "Calle 5 # 10-20"
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        ' La regla avisa al técnico de cada programación (correoAdicional), con la cita y el reporte 7.
        Dim l_int_idRegla As Integer = f_int_regla("2_programacion", "Programación [programacion]", "ort_programacion", {}, p_int_idReporte:=7,
                                                   p_str_plantillaAdjunto:="citaProgramacion.ics", p_str_correoAdicional:="seg_usuario|id=[id_usuario]*")
        Try
            ' Termina a las 20:00, que en UTC ya es el día siguiente.
            Dim l_dat_inicio As Date = Now.Date.AddDays(30).AddHours(17)
            ' One programacion is created per technician in the comma list, each three hours long.
            ' The result must be 0. The temp folder is resolved with Server.MapPath on the current
            ' HttpContext.
            Assert.Equal(0, Programacion.f_bln_agregarProgramacionUnitaria(l_obj_ot.a_int_id, String.Join(",", l_intV_tecnicos), l_dat_inicio, 3, "Cambio de aceite", "", l_int_idUsuario,
                                                                            Datos.c_str_uid, Datos.c_str_eid, Web.HttpContext.Current.Server.MapPath("../../archivos/temp/"), ""))

            ' Sorted by id, the first row belongs to the first technician in the list.
            Dim l_dtt_prog As DataTable = ort_programacion.f_dttort_programaciones("[id_documento.ot] = " & l_obj_ot.a_int_id, "id", "id, id_usuario, programacion", "01")
            Assert.Equal(2, l_dtt_prog.Rows.Count)
            For i As Integer = 0 To 1
                Dim l_str_nombre As String = {"tecuno", "tecdos"}(i)
                Dim l_int_idProg As Integer = CInt(l_dtt_prog.Rows(i)("id"))
                ' The subject is built from the programacion name: the technician's user name with
                ' the marker, then "_OT-" and the number.
                Dim l_str_carpeta As String = f_str_carpetaCorreoApi("Programación " & l_str_nombre & m_str_marca & "_OT-" & l_obj_ot.a_int_documento_numero)
                Dim l_str_correo As String = File.ReadAllText(Path.Combine(l_str_carpeta, "correo.txt"))
                Assert.Equal(f_str_correo(l_str_nombre), f_str_campo(l_str_correo, "Para"))
                ' The session is the sender's, even though the mail goes to the technician.
                Assert.Equal(f_str_campo(l_str_correo, "Sesion"), seg_sesion.f_dttseg_sesiones("id_usuario_creo = " & l_int_idUsuario, "", "sesion", "01").Rows(0)(0).ToString)
                Assert.Contains("con una duración de 3 horas", l_str_correo)
                ' La cita de calendario del técnico y el reporte que escribió info_sammWeb.asmx.
                Dim l_str_cita As String = File.ReadAllText(Path.Combine(l_str_carpeta, "citaProgramacion_" & l_int_idProg & "_" & l_intV_tecnicos(i) & ".ics"))
                ' Worked example: the start is 17:00 local, and with AddHours(5) the expected
                ' DTSTART is 22:00 on the same date. The end is 20:00, which plus five is 01:00 on
                ' the next day, so DTEND takes both date and hour from AddHours(8). The expected
                ' values assume a five-hour offset to UTC.
                Assert.Contains("DTSTART:" & l_dat_inicio.ToString("yyyyMMdd") & "T" & l_dat_inicio.AddHours(5).ToString("HH") & "0000Z", l_str_cita)
                Assert.Contains("DTEND:" & l_dat_inicio.AddHours(8).ToString("yyyyMMdd") & "T" & l_dat_inicio.AddHours(8).ToString("HH") & "0000Z", l_str_cita)
                Assert.Contains("SUMMARY:Mantenimiento " & m_str_marca, l_str_cita)
                Assert.Contains("LOCATION:Calle 5 # 10-20", l_str_cita)
                ' The report file is named after report 7 and the programacion id, and holds
                ' "Registro" plus that id.
                Assert.Contains("Registro " & l_int_idProg, File.ReadAllText(Path.Combine(l_str_carpeta, "reporte_7_" & l_int_idProg & ".txt")))
                ' The detail rows follow the same id order as the programacion rows.
                Assert.True(CBool(f_dtt_detalleEnvio(l_int_idRegla).Rows(i)("enviado")))
            Next
        Finally
            s_borrarReglas(l_int_idRegla)
        End Try
    End Sub

    <Fact>
    Public Sub DOC_1_elCambioDeEstadoEnviaElCorreoDeSuRegla()
        Dim l_int_idCargo As Integer = f_int_cargo()
        f_int_usuario("ana", l_int_idCargo)
        f_int_usuario("luis", l_int_idCargo)
        Dim l_int_idUsuario As Integer = f_int_usuario("aprueba")
        Dim l_obj_doc As doc_documento = f_obj_documento(enu_subTipoDocumento.ordenTrabajo, 21)
        ' This subject has no marker; the random document number keeps it unique for
        ' f_str_carpetaCorreoApi.
        Dim l_int_idRegla As Integer = f_int_regla("4_cambioEstado", "Aprobado [prefijo]-[documento_numero]", "doc_documento", {l_int_idCargo}, 22, enu_subTipoDocumento.ordenTrabajo)
        Try
            ' Moves the document to state 22 with a note. True and the recipients table let the
            ' rule for that state send to its cargo plus the client.
            Assert.Equal("", New Documento().f_str_cambiarEstadoDocumento(l_obj_doc, 22, Datos.c_str_eid, Datos.c_str_uid, l_int_idUsuario, "", "", "Aprobada por el cliente " & m_str_marca,
                                                                          Nothing, True, f_dtt_correos(f_str_correo("cliente"))))

            ' Reloading the document shows the new state was saved.
            Assert.Equal(22, New doc_documento(l_obj_doc.a_int_id, 1).a_int_id_estadoTipoDocumento)
            Dim l_str_correo As String = File.ReadAllText(Path.Combine(f_str_carpetaCorreoApi("Aprobado OT-" & l_obj_doc.a_int_documento_numero), "correo.txt"))
            Assert.Equal(f_str_correo("ana") & "," & f_str_correo("luis") & "," & f_str_correo("cliente"), f_str_campo(l_str_correo, "Para"))
            Assert.Contains("El documento <b>OT-" & l_obj_doc.a_int_documento_numero & "</b> cambió de estado", l_str_correo)
            Dim l_dtt_detalle As DataTable = f_dtt_detalleEnvio(l_int_idRegla)
            ' Exactly one send is logged for the rule.
            Assert.Equal(1, l_dtt_detalle.Rows.Count)
            Assert.Equal(l_obj_doc.a_int_id, CInt(l_dtt_detalle.Rows(0)("idObjeto")))
            Assert.True(CBool(l_dtt_detalle.Rows(0)("enviado")))
        Finally
            s_borrarReglas(l_int_idRegla)
        End Try
    End Sub

    <Fact>
    Public Sub COR_1_losFallosDelEnvioQuedanEnElRegistroDeCadaRegla()
        Dim l_int_idCargo As Integer = f_int_cargo()
        f_int_usuario("ana", l_int_idCargo)
        Dim l_obj_doc As doc_documento = f_obj_documento(enu_subTipoDocumento.cotizacion, 42)
        ' En este orden: una regla sin destinatarios, una cuyo código no tiene plantilla y una que envía.
        Dim l_intV_reglas As Integer() = {f_int_regla("4_cambioEstado", "Sin destinatarios " & m_str_marca, "doc_documento", {}, 42, enu_subTipoDocumento.cotizacion),
                                          f_int_regla("4_sinPlantilla", "Sin plantilla " & m_str_marca, "doc_documento", {l_int_idCargo}, 42, enu_subTipoDocumento.cotizacion),
                                          f_int_regla("4_cambioEstado", "Enviado " & m_str_marca, "doc_documento", {l_int_idCargo}, 42, enu_subTipoDocumento.cotizacion)}
        Try
            ' One call runs all three rules for this subtype and state. The sending user is
            ' created inline, with a session.
            Dim l_str_resultado As String = New Correo(Aplicacion.f_str_sitioWeb, Datos.c_str_eid).f_str_enviarCorreoconAdjunto(l_obj_doc, Datos.c_str_eid, Datos.c_str_uid, f_int_usuario("envia"))

            ' Among the marker mails there is only the third rule's subject. The other two failed
            ' before anything was sent.
            Assert.Equal({"Enviado " & m_str_marca}, f_strL_correosApi().Select(Function(c) f_str_campo(c, "Asunto")).ToArray())
            Dim l_dtr_sinDestinatarios As DataRow = f_dtt_detalleEnvio(l_intV_reglas(0)).Rows(0)
            Assert.False(CBool(l_dtr_sinDestinatarios("enviado")))
            ' EndsWith is used because the stored text may begin with other content before the
            ' server label.
            Assert.EndsWith(Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorServidor") & "El correo no tiene destinatarios válidos<br>", l_dtr_sinDestinatarios("detalleRegistroEnvio").ToString)
            ' Cada regla guarda solo sus propios errores, y sus direcciones sin la coma final.
            Dim l_dtr_sinPlantilla As DataRow = f_dtt_detalleEnvio(l_intV_reglas(1)).Rows(0)
            Assert.False(CBool(l_dtr_sinPlantilla("enviado")))
            ' The stored address has no trailing comma, even though the rule failed before
            ' sending.
            Assert.Equal(f_str_correo("ana"), l_dtr_sinPlantilla("email"))
            Assert.Equal(Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorAplicacion") & Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "gen_registroEnvio_errorPlantilla") & "<br>", l_dtr_sinPlantilla("detalleRegistroEnvio"))
            Dim l_dtr_enviado As DataRow = f_dtt_detalleEnvio(l_intV_reglas(2)).Rows(0)
            Assert.True(CBool(l_dtr_enviado("enviado")))
            Assert.Equal(f_str_correo("ana"), l_dtr_enviado("email"))
            Assert.Equal("", l_dtr_enviado("detalleRegistroEnvio").ToString)
            ' Quien envía recibe los errores de las reglas que no salieron.
            Assert.Equal(l_dtr_sinDestinatarios("detalleRegistroEnvio").ToString & l_dtr_sinPlantilla("detalleRegistroEnvio").ToString, l_str_resultado)
        Finally
            ' The array is passed directly as the ParamArray, so all three rules are deleted in
            ' one statement.
            s_borrarReglas(l_intV_reglas)
        End Try
    End Sub

End Class
