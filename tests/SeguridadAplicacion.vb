Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports sellario

''' <summary>
''' Seguridad (ingreso, sesiones, permisos, claves, licencia), las tablas genéricas de la
''' aplicación, empresas, terceros, taxonomía, auditoría y el inicio.
''' </summary>
Public Class SeguridadAplicacion

#Region "Ayudas"
    ''' <summary>
    ''' Value the tests expect in a session's sesion column once one of the closing routines has
    ''' run. SEG_2 compares the closed sessions against it, while a session still open keeps the
    ''' text it was created with.
    ''' </summary>
    Private Const c_str_sesionCerrada As String = "ok"

    ''' <summary>La clave guardada: Base64 de una sal de 16 bytes seguida de SHA1(sal + texto UTF-8).</summary>
    Private Shared Function f_str_hashClave(ByVal p_str_clave As String) As String
        ' A 16-byte salt (indexes 0 to 15), filled fresh on every call, so hashing the same
        ' password twice gives two different stored values.
        Dim l_bytV_sal(15) As Byte
        Using l_rng As New RNGCryptoServiceProvider()
            l_rng.GetBytes(l_bytV_sal)
        End Using
        Using l_sha As New SHA1Managed()
            ' The salt bytes come before the UTF-8 password bytes in the hashed input. Whoever
            ' checks a password must concatenate in the same order, or no stored value will ever
            ' match.
            Dim l_bytV_hash As Byte() = l_sha.ComputeHash(l_bytV_sal.Concat(Encoding.UTF8.GetBytes(p_str_clave)).ToArray())
            ' The stored text is the salt followed by the 20-byte SHA1 digest. That is 36 bytes,
            ' which Base64 turns into 48 characters, and the salt can be read back from its first
            ' 16 bytes.
            Return Convert.ToBase64String(l_bytV_sal.Concat(l_bytV_hash).ToArray())
        End Using
    End Function

    ''' <summary>Un usuario de la empresa dada con su clave guardada.</summary>
    Private Shared Function f_int_usuario(ByVal p_str_login As String, ByVal p_int_idPerfil As Integer, Optional ByVal p_str_eid As String = c_str_eid,
                                          Optional ByVal p_str_clave As String = "", Optional ByVal p_int_idCargo As Integer = 0, Optional ByVal p_int_idJefe As Integer = 0) As Integer
        ' Builds the user from the login and profile given. The display name is "Nombre " plus the
        ' login, which later assertions, such as the audit and contact checks, compare against.
        Dim l_obj As New seg_usuario(1)
        l_obj.a_str_usuario = p_str_login
        l_obj.a_str_nombre = "Nombre " & p_str_login
        l_obj.a_int_id_perfil = p_int_idPerfil
        l_obj.a_int_id_cargo = p_int_idCargo
        ' a_int_id_usuario holds the user's boss. TER_1, TER_5 and TER_6 build chains of bosses
        ' through this helper by passing p_int_idJefe.
        l_obj.a_int_id_usuario = p_int_idJefe
        l_obj.a_bol_accesoActivo = True
        ' An empty return from f_strInsertar means the insert succeeded, and a_int_id is only
        ' usable after it. The same pattern is asserted for every insert in this class.
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, p_str_eid))
        ' Users created without a password keep whatever the insert wrote for it. Only SEG_1,
        ' which goes through the login validation, asks for one.
        If p_str_clave <> "" Then
            ' The password is written straight to the row in the salted SHA1 format of
            ' f_str_hashClave, so that the login validation compares the test password against the
            ' stored hash.
            tablas.f_dtt_ejecutarcomando("update seg_usuario set clave='" & f_str_hashClave(p_str_clave) & "' where id=" & l_obj.a_int_id)
        End If
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Opens a session for the user and backdates it so that it looks idle for the given minutes.
    ''' For example, 120 sets creation to 130 minutes ago and last modification to 120 minutes ago,
    ''' which is a 10-minute-long session idle for 120 minutes.
    ''' </summary>
    Private Shared Function f_int_sesion(ByVal p_int_idUsuario As Integer, ByVal p_str_sesion As String, ByVal p_int_minutosInactiva As Integer) As Integer
        Dim l_obj As New seg_sesion(p_int_idUsuario)
        l_obj.a_str_sesion = p_str_sesion
        Assert.Equal("", l_obj.f_strInsertar("", c_str_eid))
        ' Both timestamps are computed from the database clock (getdate), not the test machine's,
        ' so the idle time is measured against the same clock the closing routines use.
        tablas.f_dtt_ejecutarcomando("update seg_sesion set fechaCreacion=dateadd(minute, -" & (p_int_minutosInactiva + 10) & ", getdate()), fechaModificacion=dateadd(minute, -" & p_int_minutosInactiva & ", getdate()) where id=" & l_obj.a_int_id)
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' The licence comes from the "licencia" application setting. The tests in this class run
    ''' against the installation's configured value and pass it wherever a licence, or a licence
    ''' key, is expected.
    ''' </summary>
    Private Shared Function f_str_licencia() As String
        Return ConfigurationManager.AppSettings("licencia")
    End Function
#End Region

#Region "Seguridad"
    <Fact>
    Public Sub SEG_1_sinLicenciaElIngresoSeRechaza()
        ' Every login built here carries the marca, so the session query and the account checks at
        ' the end see only the two users this test created.
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_admin As Integer = f_int_usuario("adm" & l_str_marca, 1, p_str_clave:="Clave.123")
        Dim l_int_otro As Integer = f_int_usuario("usu" & l_str_marca, 2, p_str_clave:="Clave.123")

        ' El perfil 1 no pasa por la vigencia de la licencia, pero debe estar en la lista cifrada de
        ' superadministradores, que sin licencia no tiene a nadie.
        Dim l_est As Seguridad.est_VariablesAutenticacion = New Seguridad().f_est_validarUsuario("adm" & l_str_marca, "Clave.123", "", 1, f_str_licencia(), f_str_licencia(), c_str_eid, "ses" & l_str_marca)
        Assert.False(l_est.bln_autenticado)
        Assert.True(l_est.bln_licenciaActiva)
        Assert.Equal(l_int_admin, l_est.int_id_usuario)
        Assert.Equal(0, l_est.int_id_sesion)

        ' Cualquier otro perfil pasa por la vigencia: sin llaves no hay fecha de expiración que leer.
        Dim l_str_problema As String = ""
        ' For any profile other than 1, validation throws InvalidCastException before it writes
        ' anything into the ByRef problem text. That is why the next assertion still finds the
        ' text empty.
        Assert.Throws(Of InvalidCastException)(Function() New Seguridad().f_est_validarUsuario("usu" & l_str_marca, "Clave.123", "", 1, f_str_licencia(), f_str_licencia(), c_str_eid, "ses" & l_str_marca, True, l_str_problema))
        Assert.Equal("", l_str_problema)

        ' Nadie entra: no se abre sesión ni se toca la cuenta.
        Assert.Equal(0, seg_sesion.f_dttseg_sesiones("id_usuario_modifico in (" & l_int_admin & "," & l_int_otro & ")", "", "id", "").Rows.Count)
        ' Both accounts keep zero failed attempts and zero logins, so neither the failed branch
        ' nor the successful branch updated the user counters.
        For Each l_int_id As Integer In {l_int_admin, l_int_otro}
            Dim l_obj As New seg_usuario(l_int_id, 1)
            Assert.Equal(0, l_obj.a_int_intentosFallidos)
            Assert.Equal(0, l_obj.a_int_numeroIngresos)
        Next
    End Sub

    <Fact>
    Public Sub SEG_1_credencialesCifradasDelIngreso()
        ' El sitio guarda la llave RSA en su carpeta; la página cifra "equipo\usuario\clave" (en Base64) y lo manda en hexadecimal.
        Dim l_str_carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "llave_" & f_str_marca())
        IO.Directory.CreateDirectory(l_str_carpeta)
        ' Before any key file exists in the folder, login encryption is reported as off. Writing
        ' the key below turns it on.
        Assert.False(Seguridad.f_bol_hacerEncripcionLogin(l_str_carpeta))
        Using l_rsa As New RSACryptoServiceProvider(1024)
            ' The key is written as XML with its private parameters (ToXmlString(True)). Without
            ' them the RSACrypto object loaded from the same path could encrypt but not decrypt.
            IO.File.WriteAllText(Miscelanea.f_str_pathArchivoEncripcion(l_str_carpeta), l_rsa.ToXmlString(True))
        End Using
        Assert.True(Seguridad.f_bol_hacerEncripcionLogin(l_str_carpeta))
        Dim l_obj_rsa As New Seguridad.RSACrypto()
        l_obj_rsa.InitCrypto(Miscelanea.f_str_pathArchivoEncripcion(l_str_carpeta))
        ' Plaintext layout expected by the decryption: machine name, a backslash, the user name in
        ' Base64, a backslash, then the password in Base64. Both credentials are encoded from
        ' ASCII.
        Dim l_str_texto As String = "PC01\" & Seguridad.StringHelper.ToBase64(Encoding.ASCII.GetBytes("ana")) & "\" & Seguridad.StringHelper.ToBase64(Encoding.ASCII.GetBytes("Clave.123"))
        ' The RSA ciphertext is sent as a hexadecimal string, which is what
        ' f_str_desencriptarLogin is given below.
        Dim l_str_posx As String = Seguridad.StringHelper.BytesToHexString(l_obj_rsa.Encrypt(l_str_texto))

        Dim l_str_usuario As String = "", l_str_clave As String = ""
        ' An empty return means success. The user name and password come back through the two
        ' ByRef arguments, already decoded from Base64.
        Assert.Equal("", Seguridad.f_str_desencriptarLogin(l_str_usuario, l_str_clave, l_obj_rsa, l_str_posx))
        Assert.Equal({"ana", "Clave.123"}, {l_str_usuario, l_str_clave})
        ' Un texto que no es hexadecimal no da credenciales.
        Assert.StartsWith("Falla en la autenticación. No se encuentran las credenciales. [", Seguridad.f_str_desencriptarLogin(l_str_usuario, l_str_clave, l_obj_rsa, "ZZ"))
        IO.Directory.Delete(l_str_carpeta, True)
    End Sub

    <Fact>
    Public Sub SEG_2_cierraLasSesionesInactivasYListaLasAbiertas()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_u1 As Integer = f_int_usuario("s1" & l_str_marca, 2)
        Dim l_int_u2 As Integer = f_int_usuario("s2" & l_str_marca, 2)
        ' The session limit for the seguridad module is 60 minutes. s1 and s2 below are idle for
        ' 120 minutes, so they exceed it; s3 is idle for 30, so it stays under.
        s_config("seguridad", "minutosSesion", "60")
        Dim l_int_s1 As Integer = f_int_sesion(l_int_u1, "a" & l_str_marca, 120)
        Dim l_int_s2 As Integer = f_int_sesion(l_int_u2, "b" & l_str_marca, 120)
        Dim l_int_s3 As Integer = f_int_sesion(l_int_u1, "c" & l_str_marca, 30)

        Dim l_dtv As New DataView(Auditoria.f_dttsesionesActivas())
        l_dtv.RowFilter = "id_sesion in (" & l_int_s1 & "," & l_int_s2 & "," & l_int_s3 & ")"
        ' Before any closing, all three sessions show up in the active-sessions view.
        Assert.Equal(3, l_dtv.Count)
        l_dtv.RowFilter = "id_sesion=" & l_int_s2
        Assert.Equal("Nombre s2" & l_str_marca, l_dtv(0)("usuario"))
        ' The view reports 1 in inactividad for s2, the session backdated 120 minutes by
        ' f_int_sesion.
        Assert.Equal(1, CInt(l_dtv(0)("inactividad")))
        ' With "sesion" as the last argument, the lookup returns the session text of the user's
        ' open session. With "id", as further down, it returns the session's id.
        Assert.Equal("b" & l_str_marca, Seguridad.f_str_usuarioYaEstaLogeado(New seg_usuario(l_int_u2, 1), c_str_eid, c_str_eid, "sesion"))

        ' Cierra las que pasan de minutosSesion; sin licencia no puede sumar los minutos consumidos.
        Assert.Throws(Of InvalidCastException)(Function() New Seguridad().f_int_cerrarSesionUsuarios(f_str_licencia(), c_str_eid))
        Assert.Equal(c_str_sesionCerrada, New seg_sesion(l_int_s1, 1).a_str_sesion)
        Assert.Equal(c_str_sesionCerrada, New seg_sesion(l_int_s2, 1).a_str_sesion)
        Assert.Equal("c" & l_str_marca, New seg_sesion(l_int_s3, 1).a_str_sesion)
        ' u2's only session is closed, so the lookup returns empty. u1 still has s3 open, so the
        ' id lookup returns it.
        Assert.Equal("", Seguridad.f_str_usuarioYaEstaLogeado(New seg_usuario(l_int_u2, 1), c_str_eid, c_str_eid, "sesion"))
        Assert.Equal(l_int_s3.ToString, Seguridad.f_str_usuarioYaEstaLogeado(New seg_usuario(l_int_u1, 1), c_str_eid, c_str_eid, "id"))

        ' Cierre con otro límite: cuenta usuarios y minutos (del ingreso a la última actividad más el límite).
        Dim l_int_usuarios, l_int_minutos As Integer
        ' Closes with a 20-minute limit and reports, through the two ByRef counters, how many
        ' users and minutes were closed. s3, idle for 30 minutes, now exceeds the limit.
        Seguridad.s_cerrarsesiones("20", l_int_usuarios, l_int_minutos)
        Assert.Equal(c_str_sesionCerrada, New seg_sesion(l_int_s3, 1).a_str_sesion)
        ' Lower bounds only, because sessions of other tests may be closed by the same call. s3
        ' alone gives 30 minutes: 10 minutes from creation to last activity (40 and 30 minutes
        ' ago) plus the 20-minute limit.
        Assert.True(l_int_usuarios >= 1)
        Assert.True(l_int_minutos >= 30)
        l_dtv = New DataView(Auditoria.f_dttsesionesActivas())
        l_dtv.RowFilter = "id_sesion in (" & l_int_s1 & "," & l_int_s2 & "," & l_int_s3 & ")"
        Assert.Equal(0, l_dtv.Count)
    End Sub

    <Fact>
    Public Sub SEG_3_permisosDeUnPerfil()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_perfil As Integer = f_int_perfil("p" & l_str_marca)
        Dim l_int_otroPerfil As Integer = f_int_perfil("q" & l_str_marca)
        Dim l_str_pagina As String = "pag" & l_str_marca & ".aspx"
        Dim l_str_tabla As String = "tab" & l_str_marca
        ' One page row with no parent, and four functionalities hanging from it. Each carries the
        ' control name and command that the permission checks below ask about.
        Dim l_int_pagina As Integer = f_int_funcionalidad("Página", 0, 3, l_str_pagina, "")
        Dim l_int_tab As Integer = f_int_funcionalidad("Equipos", l_int_pagina, 1, "tabEquipos", "")
        Dim l_int_barra As Integer = f_int_funcionalidad("Archivos", l_int_pagina, 2, l_str_tabla, "archivos")
        Dim l_int_boton As Integer = f_int_funcionalidad("Guardar", l_int_pagina, 5, "btnGuardar", "guardar")
        Dim l_int_item As Integer = f_int_funcionalidad("Imprimir OT", l_int_pagina, 5, "doc_documento.ot", "imprimir")
        ' Each pair is the functionality id and its controlPadre. The page has none, the toolbar
        ' entry carries the table name, and the tab, button and document item carry the page name.
        ' The toolbar check matches on that table name.
        For Each l_obj In {({l_int_pagina, ""}), ({l_int_tab, l_str_pagina}), ({l_int_barra, l_str_tabla}), ({l_int_boton, l_str_pagina}), ({l_int_item, l_str_pagina})}
            tablas.f_dtt_ejecutarcomando("insert into seg_perfil_funcionalidad (eid, id_perfil, id_funcionalidad, controlPadre, active) values ('01', " & l_int_perfil & ", " & l_obj(0) & ", '" & l_obj(1) & "', 1)")
        Next

        Dim l_obj_seguridad As New Seguridad()
        ' s_setPermisos loads the profile's rows into this instance. GetPermisos then returns all
        ' five grants made above.
        l_obj_seguridad.s_setPermisos(l_int_perfil)
        Assert.Equal(5, l_obj_seguridad.GetPermisos().Rows.Count)
        Assert.True(l_obj_seguridad.f_bln_tienePermiso(l_str_pagina, "guardar"))
        Assert.False(l_obj_seguridad.f_bln_tienePermiso(l_str_pagina, "eliminar"))
        ' The toolbar permission is looked up by the parent control, here the table name, and the
        ' command. The same command under another table is refused.
        Assert.True(l_obj_seguridad.f_bol_tienePermisoEnBarraHerramientas(l_int_perfil, l_str_tabla, "archivos"))
        Assert.False(l_obj_seguridad.f_bol_tienePermisoEnBarraHerramientas(l_int_perfil, "otra", "archivos"))
        ' Document items are checked by document type. The grant sits on the ot control, so ot may
        ' print and solicitud may not.
        Assert.True(l_obj_seguridad.f_bol_tienePermisoItemDocumento(enu_tipoDocumento.ot, "imprimir"))
        Assert.False(l_obj_seguridad.f_bol_tienePermisoItemDocumento(enu_tipoDocumento.solicitud, "imprimir"))
        ' A page with functionalities is open to a profile that has a grant on it. A page with no
        ' functionality rows at all, like the "libre" one, is open to anyone.
        Assert.True(l_obj_seguridad.f_bol_permisosASPX(l_str_pagina, c_str_eid))
        Assert.True(l_obj_seguridad.f_bol_permisosASPX("libre" & l_str_marca & ".aspx", c_str_eid))
        Assert.Equal("Equipos", l_obj_seguridad.f_dtt_permisoTabEquipos(l_int_perfil, l_int_tab).Rows(0)("funcionalidad"))
        Assert.Equal("tabEquipos", l_obj_seguridad.f_dtt_permisosTAB(l_int_perfil, l_int_pagina).Rows(0)("nombrecontrol"))
        ' Only the toolbar functionality counts as a toolbar entry of the page, so exactly one row
        ' comes back.
        Assert.Equal(1, l_obj_seguridad.f_dtt_permisosBarraHerramientas(l_int_perfil, l_int_pagina).Rows.Count)

        ' Otro perfil sin permisos: la página con funcionalidad le queda cerrada.
        Dim l_obj_otro As New Seguridad()
        ' A profile with no grants loads zero rows. It is refused on the page and finds no tabs.
        l_obj_otro.s_setPermisos(l_int_otroPerfil)
        Assert.Equal(0, l_obj_otro.GetPermisos().Rows.Count)
        Assert.False(l_obj_otro.f_bol_permisosASPX(l_str_pagina, c_str_eid))
        Assert.False(l_obj_otro.f_bln_tienePermiso(l_str_pagina, "guardar"))
        Assert.Equal(0, l_obj_otro.f_dtt_permisosTAB(l_int_otroPerfil, l_int_pagina).Rows.Count)

        ' El perfil 1 lo puede todo y ve las pestañas desde las funcionalidades.
        Dim l_obj_admin As New Seguridad()
        ' Profile 1 is granted even a command never assigned, such as eliminar. Its tabs are read
        ' from the functionalities themselves rather than from profile grants.
        l_obj_admin.s_setPermisos(1)
        Assert.True(l_obj_admin.f_bln_tienePermiso(l_str_pagina, "eliminar"))
        Assert.True(l_obj_admin.f_bol_permisosASPX(l_str_pagina, c_str_eid))
        Assert.Equal("tabEquipos", l_obj_admin.f_dtt_permisosTAB(1, l_int_pagina).Rows(0)("nombrecontrol"))
        Assert.Equal("Equipos", l_obj_admin.f_dtt_permisoTabEquipos(1, l_int_tab).Rows(0)("funcionalidad"))

        ' Sin perfil no hay permisos que cargar.
        Assert.Equal("Debe inicializar la clase Seguridad con un idPerfil", Assert.Throws(Of Exception)(Function() New Seguridad().GetPermisos()).Message)
    End Sub

    ''' <summary>
    ''' Inserts a profile, then sets its name with a direct update.
    ''' </summary>
    Private Shared Function f_int_perfil(ByVal p_str_nombre As String) As Integer
        Dim l_obj As New seg_perfil(1)
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        tablas.f_dtt_ejecutarcomando("update seg_perfil set perfil='" & p_str_nombre & "' where id=" & l_obj.a_int_id)
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Inserts the functionality and reads its new id in the same command through last_insert_id.
    ''' Both statements must run as one batch for the id to belong to this insert.
    ''' </summary>
    Private Shared Function f_int_funcionalidad(ByVal p_str_nombre As String, ByVal p_int_padre As Integer, ByVal p_int_tipo As Integer, ByVal p_str_control As String, ByVal p_str_comando As String) As Integer
        Return CInt(tablas.f_dtt_ejecutarcomando("insert into gui_funcionalidad (eid, funcionalidad, id_funcionalidad, id_tipoFuncionalidad, nombreControl, nombrecomando, active) values ('01', '" &
                                                 p_str_nombre & "', " & p_int_padre & ", " & p_int_tipo & ", '" & p_str_control & "', '" & p_str_comando & "', 1); select last_insert_id() as id").Rows(0)("id"))
    End Function

    <Fact>
    Public Sub SEG_4_politicaYGeneracionDeClaves()
        ' Uppercase and digits required, symbols not, at least 8 characters. The expression below
        ' is built from these four settings of the seguridad module.
        s_config("seguridad", "claveExigeMayusculas", "1")
        s_config("seguridad", "claveExigeNumeros", "1")
        s_config("seguridad", "claveExigeSimbolos", "0")
        s_config("seguridad", "claveLongitudMinima", "8")
        Dim l_str_expresion As String = Seguridad.f_str_expresionRegularClaveSegura(c_str_eid)
        ' "Segura123" meets every rule. The lowercase-only text fails the uppercase rule,
        ' "SeguraSin" fails the digit rule and "Seg12" fails the minimum length.
        Assert.Matches(l_str_expresion, "Segura123")
        Assert.DoesNotMatch(l_str_expresion, "segura123")
        Assert.DoesNotMatch(l_str_expresion, "SeguraSin")
        Assert.DoesNotMatch(l_str_expresion, "Seg12")

        Dim l_str_clave As String = Seguridad.f_str_GenerarClave()
        ' With no argument the generated password is 7 alphanumeric characters. The optional
        ' argument sets the length, 12 in the next assertion.
        Assert.Matches("^[a-zA-Z0-9]{7}$", l_str_clave)
        Assert.Matches("^[a-zA-Z0-9]{12}$", Seguridad.f_str_GenerarClave(12))
        Assert.Equal(24, New Seguridad().a_int_longitudClaveCifrado)

        ' Sin exigencias la política es solo la longitud.
        For Each l_str_config As String In {"claveExigeMayusculas", "claveExigeNumeros"}
            s_config("seguridad", l_str_config, "0")
        Next
        Assert.Equal(".{8,}", Seguridad.f_str_expresionRegularClaveSegura(c_str_eid))
    End Sub

    <Fact>
    Public Sub SEG_5_superadministradoresSinLicencia()
        ' A company code of its own ("S" plus 8 marca characters), so the superadministrator count
        ' sees only the two users created here.
        Dim l_str_eid As String = "S" & f_str_marca().Substring(0, 8)
        Dim l_int_u1 As Integer = f_int_usuario("a" & l_str_eid, 2, l_str_eid)
        Dim l_int_u2 As Integer = f_int_usuario("b" & l_str_eid, 1, l_str_eid)
        ' Only u2, created with profile 1, counts as a superadministrator at first.
        Assert.Equal(1, Seguridad.f_int_numerodeSuperAdministradores(l_str_eid))

        ' El usuario pasa al perfil 1: sin licencia no hay lista cifrada que leer (el valor vacío no
        ' se puede descifrar) y no se guarda nada.
        Dim l_obj_usuario As New seg_usuario(l_int_u1, 1)
        l_obj_usuario.a_int_id_perfil = enu_perfil.superAdministrador
        ' The profile change itself is saved, and the count below rises to 2, even though the key
        ' step that follows fails.
        Assert.Equal("", l_obj_usuario.f_strActualizar())
        Dim l_obj_seguridad As New Seguridad()
        ' The second argument is the previous profile. 2 means the user moved into profile 1, so
        ' the encrypted list must be read, and with this licence that throws
        ' CryptographicException.
        Assert.Throws(Of CryptographicException)(Function() l_obj_seguridad.f_str_keySuperAdministrador(l_obj_usuario, 2, False, f_str_licencia()))
        Assert.Equal(2, Seguridad.f_int_numerodeSuperAdministradores(l_str_eid))
        ' Neither user is recognised as a superadministrator, not even u2, which has profile 1.
        ' Recognition depends on the encrypted list, not on the profile count.
        Assert.False(l_obj_seguridad.f_bol_usuarioEsSuperAdministrador(l_int_u1, l_str_eid, f_str_licencia()))
        Assert.False(l_obj_seguridad.f_bol_usuarioEsSuperAdministrador(l_int_u2, l_str_eid, f_str_licencia()))
        ' Counts the whole seg_clave table, so the assertion holds only while no key row exists at
        ' all.
        Assert.Equal(0, CInt(tablas.f_dtt_ejecutarcomando("select count(*) as n from seg_clave").Rows(0)("n")))

        ' Sin cambio de perfil y sin eliminar no hay nada que hacer.
        Assert.Equal("", l_obj_seguridad.f_str_keySuperAdministrador(l_obj_usuario, 1, False, f_str_licencia()))
    End Sub

    <Fact>
    Public Sub SEG_6_parametrosDeLicenciaSinLicencia()
        Dim l_obj_seguridad As New Seguridad()
        ' No value can be read for the user maximum with this licence. Saving returns empty, yet a
        ' fresh instance still reads empty afterwards.
        Assert.Equal("", l_obj_seguridad.f_str_valorConfiguracion(enu_claveConfiguracion.maximoUsuarios, f_str_licencia()))
        Assert.Equal("", l_obj_seguridad.f_str_guardarValorConfiguracion(enu_claveConfiguracion.maximoUsuarios, "5", f_str_licencia()))
        Assert.Equal("", New Seguridad().f_str_valorConfiguracion(enu_claveConfiguracion.maximoUsuarios, f_str_licencia()))

        ' Sin licencia el máximo de usuarios es 0: con otra sesión abierta el límite ya se alcanzó.
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_u1 As Integer = f_int_usuario("l1" & l_str_marca, 2)
        Dim l_int_u2 As Integer = f_int_usuario("l2" & l_str_marca, 2)
        ' u2 gets a session idle for 0 minutes, so it counts as an open session when u1's access
        ' is checked.
        f_int_sesion(l_int_u2, "x" & l_str_marca, 0)
        ' True means the licensed user limit is reached for u1 (see the comment above).
        Assert.True(l_obj_seguridad.f_bol_usuariosActivosXlicencia(l_int_u1, c_str_eid, f_str_licencia(), f_str_licencia()))

        ' El cifrado de los valores: TripleDES con la licencia como llave.
        Dim l_str_cifrado As String = l_obj_seguridad.f_str_encriptar("valor " & l_str_marca, "llave")
        ' The instance method and the shared f_str_encSerial give the same ciphertext for the same
        ' text and key. Encryption is deterministic here, and f_str_decriptar reverses it.
        Assert.Equal(Seguridad.f_str_encSerial("valor " & l_str_marca, "llave"), l_str_cifrado)
        Assert.Equal("valor " & l_str_marca, l_obj_seguridad.f_str_decriptar(l_str_cifrado, "llave"))
        ' With True the call returns the instance's basic licence. With False the licence passed
        ' in ("L-1") comes back unchanged.
        Assert.Equal(l_obj_seguridad.a_str_licenciaBasica, Seguridad.f_str_licencia(True, l_obj_seguridad.a_str_BDpruebas, "L-1"))
        Assert.Equal("L-1", Seguridad.f_str_licencia(False, l_obj_seguridad.a_str_BDpruebas, "L-1"))
    End Sub
    <Fact>
    Public Sub SEG_8_registroEditable()
        Dim l_str_marca As String = f_str_marca()
        ' Un registro creado con la licencia de esta instalación (vacía en la configuración) es editable;
        ' uno que trae otra licencia necesita un acceso que lo permita.
        Dim l_obj_propio As New ter_tercero(1)
        ' The first argument of f_strInsertar becomes the record's uid. The record inserted with
        ' the configured licence is editable; the one inserted with "OTRA-LIC" is not.
        Assert.Equal("", l_obj_propio.f_strInsertar(f_str_licencia(), c_str_eid))
        Dim l_obj_ajeno As New ter_tercero(1)
        Assert.Equal("", l_obj_ajeno.f_strInsertar("OTRA-LIC", c_str_eid))
        Assert.True(Aplicacion.f_bol_registroEditable(l_obj_propio.f_str_getUid(), "ter_tercero"))
        Assert.False(Aplicacion.f_bol_registroEditable(l_obj_ajeno.f_str_getUid(), "ter_tercero"))
        ' An access row for the foreign uid with edita=0 still leaves it read-only. Switching
        ' edita to 1 makes it editable.
        tablas.f_dtt_ejecutarcomando("insert into gen_accesosSamm (eid, accesosSamm, esSalida, edita, active) values ('01', '" & l_obj_ajeno.f_str_getUid() & "', 0, 0, 1)")
        Assert.False(Aplicacion.f_bol_registroEditable(l_obj_ajeno.f_str_getUid(), "ter_tercero"))
        tablas.f_dtt_ejecutarcomando("update gen_accesosSamm set edita=1 where accesosSamm='" & l_obj_ajeno.f_str_getUid() & "'")
        Assert.True(Aplicacion.f_bol_registroEditable(l_obj_ajeno.f_str_getUid(), "ter_tercero"))
        ' The foreign licence text itself counts as a default record, while the uid of the record
        ' inserted with it does not.
        Assert.True(Aplicacion.f_bln_registroPorDefecto("OTRA-LIC"))
        Assert.False(Aplicacion.f_bln_registroPorDefecto(l_obj_ajeno.f_str_getUid()))

        ' En el control principal un documento es editable según su estado; otra tabla siempre.
        Dim l_int_nuevo As Integer = f_int_documento(enu_tipoDocumento.ot, 21)
        Dim l_int_cerrado As Integer = f_int_documento(enu_tipoDocumento.ot, 24)
        ' The results are the strings "True" and "False", not Booleans. With the main-control flag
        ' set, the OT in the first state is editable and the one in the second is not, and a
        ' non-document table is always editable.
        Assert.Equal("True", Aplicacion.f_bol_ObjetoEditable(l_int_nuevo, "doc_documento_ot", True, 2))
        Assert.Equal("False", Aplicacion.f_bol_ObjetoEditable(l_int_cerrado, "doc_documento_ot", True, 2))
        Assert.Equal("True", Aplicacion.f_bol_ObjetoEditable(l_obj_ajeno.a_int_id, "ter_tercero", True, 2))

        ' Fuera de él manda el permiso "archivos" de la barra de herramientas del perfil.
        Dim l_int_perfil As Integer = f_int_perfil("e" & l_str_marca)
        Dim l_int_barra As Integer = f_int_funcionalidad("Archivos", 0, 2, "ter_tercero", "archivos")
        tablas.f_dtt_ejecutarcomando("insert into seg_perfil_funcionalidad (eid, id_perfil, id_funcionalidad, controlPadre, active) values ('01', " & l_int_perfil & ", " & l_int_barra & ", 'ter_tercero', 1)")
        ' Outside the main control, ter_tercero is editable through that grant, equ_equipo has no
        ' grant and is refused, and profile 1 may edit it regardless.
        Assert.Equal("True", Aplicacion.f_bol_ObjetoEditable(l_obj_ajeno.a_int_id, "ter_tercero", False, l_int_perfil))
        Assert.Equal("False", Aplicacion.f_bol_ObjetoEditable(l_obj_ajeno.a_int_id, "equ_equipo", False, l_int_perfil))
        Assert.Equal("True", Aplicacion.f_bol_ObjetoEditable(l_obj_ajeno.a_int_id, "equ_equipo", False, 1))
    End Sub

    ''' <summary>
    ''' Inserts a generic document of the given type and state. Its name carries the marca so that
    ''' different calls do not collide.
    ''' </summary>
    Private Shared Function f_int_documento(ByVal p_enu_tipo As enu_tipoDocumento, ByVal p_int_estado As Integer) As Integer
        Dim l_obj As New doc_documento(1)
        l_obj.a_int_id_tipodocumento = p_enu_tipo
        l_obj.a_int_id_estadoTipoDocumento = p_int_estado
        l_obj.a_str_documento = "Documento " & f_str_marca()
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function
#End Region

#Region "Aplicación"
    ''' <summary>
    ''' The company code is written to both eid and codigo. The new id is read through
    ''' last_insert_id in the same batch.
    ''' </summary>
    Private Shared Function f_int_empresa(ByVal p_str_codigo As String, ByVal p_str_nombre As String) As Integer
        Return CInt(tablas.f_dtt_ejecutarcomando("insert into gen_empresa (eid, empresa, codigo, active) values ('" & p_str_codigo & "', '" & p_str_nombre & "', '" & p_str_codigo & "', 1); select last_insert_id() as id").Rows(0)("id"))
    End Function

    <Fact>
    Public Sub APL_1_listadoDeEmpresas()
        ' "01" plus 6 marca characters gives an 8-character code. The child company adds "01", for
        ' 10 characters.
        Dim l_str_codigo As String = "01" & f_str_marca().Substring(0, 6)
        f_int_empresa(l_str_codigo & "01", "Planta")
        f_int_empresa(l_str_codigo, "Sede")

        Assert.True(New Aplicacion().f_bol_instalacionMultiempresa())
        Assert.Equal("01", Aplicacion.f_str_EmpresaPorDefecto())
        ' Cada empresa lleva un punto por carácter de su código después de los dos primeros.
        Dim l_dtv As DataView = New Aplicacion().f_dtt_listadoEmpresas(l_str_codigo)
        Assert.Equal(2, l_dtv.Count)
        Assert.Equal("......Sede", l_dtv(0)("empresa"))
        Assert.Equal("........Planta", l_dtv(1)("empresa"))
        Assert.Equal(l_str_codigo & "01", l_dtv(1)("codigo"))

        ' A company is a leaf only if it exists and no other code extends it. The parent has a
        ' child, and the "99" code does not exist.
        Assert.False(Aplicacion.f_bol_esEmpresaHoja(l_str_codigo))
        Assert.True(Aplicacion.f_bol_esEmpresaHoja(l_str_codigo & "01"))
        Assert.False(Aplicacion.f_bol_esEmpresaHoja(l_str_codigo & "99"))
    End Sub
    <Fact>
    Public Sub APL_2_pasaLosDatosDeUnaEmpresaAOtroCodigo()
        ' The old, new and other codes share 8 marca characters and differ only in their first
        ' letter.
        Dim l_str_marca As String = f_str_marca().Substring(0, 8)
        Dim l_str_viejo As String = "V" & l_str_marca, l_str_nuevo As String = "N" & l_str_marca, l_str_otro As String = "M" & l_str_marca
        Dim l_int_viejo As Integer = f_int_empresa(l_str_viejo, "Vieja")
        Dim l_int_nuevo As Integer = f_int_empresa(l_str_nuevo, "Nueva")
        Dim l_obj_tercero As New ter_tercero(1)
        l_obj_tercero.a_str_tercero = "T" & l_str_marca
        Assert.Equal("", l_obj_tercero.f_strInsertar(c_str_uid, l_str_viejo))
        Dim l_obj_sucursal As New ter_sucursal(1)
        l_obj_sucursal.a_int_id_tercero = l_obj_tercero.a_int_id
        Assert.Equal("", l_obj_sucursal.f_strInsertar(c_str_uid, l_str_viejo))
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca, 2, l_str_viejo)
        For Each l_str_config As String In {"claveLongitudMinima", "minutosSesion"}
            tablas.f_dtt_ejecutarcomando("insert into gen_config (eid, modulo, config, valor, active) values ('" & l_str_viejo & "', 'seguridad', '" & l_str_config & "', '9', 1)")
        Next
        tablas.f_dtt_ejecutarcomando("insert into gen_presupuestoEmpresa (eid, presupuestoEmpresa, id_empresa, active) values ('" & l_str_viejo & "', 'P" & l_str_marca & "', " & l_int_viejo & ", 1)")

        ' Copia: los datos pasan al código nuevo, los usuarios se quedan y la configuración se duplica.
        Assert.Equal("", Empresa.f_str_actualizarEID(l_str_nuevo, l_str_viejo, l_int_nuevo, l_int_viejo, 1, False))
        Assert.Equal(l_str_nuevo, New ter_tercero(l_obj_tercero.a_int_id, 1).f_str_getEid())
        Assert.Equal(l_str_nuevo, New ter_sucursal(l_obj_sucursal.a_int_id, 1).f_str_getEid())
        Assert.Equal(l_str_viejo, New seg_usuario(l_int_usuario, 1).f_str_getEid())
        Assert.Equal("9", Aplicacion.f_str_parametroGeneral("claveLongitudMinima", "seguridad", l_str_viejo))
        Assert.Equal("9", Aplicacion.f_str_parametroGeneral("claveLongitudMinima", "seguridad", l_str_nuevo))
        Assert.Equal(2, gen_config.f_dttgen_configes("eid='" & l_str_nuevo & "' and modulo='seguridad'", "", "id", l_str_nuevo).Rows.Count)
        ' The budget row takes both the new eid and the new company id, so it is re-pointed by id
        ' as well as by code.
        Dim l_dtr_presupuesto As DataRow = tablas.f_dtt_ejecutarcomando("select eid, id_empresa from gen_presupuestoEmpresa where presupuestoEmpresa='P" & l_str_marca & "'").Rows(0)
        Assert.Equal(l_int_nuevo, CInt(l_dtr_presupuesto("id_empresa")))
        Assert.Equal(l_str_nuevo, l_dtr_presupuesto("eid"))

        ' Un código que no cabe devuelve el error de la primera tabla que lo intenta y no sigue.
        Assert.Contains("eid", Empresa.f_str_actualizarEID(New String("X"c, 21), l_str_nuevo, l_int_viejo, l_int_nuevo, 1, False))
        Assert.Equal(l_str_nuevo, New ter_tercero(l_obj_tercero.a_int_id, 1).f_str_getEid())

        ' Traslado: los usuarios también pasan y la configuración vieja se desactiva.
        Assert.Equal("", Empresa.f_str_actualizarEID(l_str_otro, l_str_viejo, l_int_nuevo, l_int_viejo, 1, True))
        Assert.Equal(l_str_otro, New seg_usuario(l_int_usuario, 1).f_str_getEid())
        Assert.Equal(2, gen_config.f_dttgen_configes("eid='" & l_str_viejo & "' and active=0", "", "id", l_str_viejo).Rows.Count)
    End Sub
    <Fact>
    Public Sub APL_3_buscadorGenericoColumnasEtiquetasYFilas()
        Dim l_str_codigo As String = "B" & f_str_marca().Substring(0, 8)
        Dim l_int_sede As Integer = f_int_empresa(l_str_codigo, "Sede")
        f_int_empresa(l_str_codigo & "01", "Planta")

        ' Las columnas de la grilla: el id y las de ordengrilla > 0, en ese orden; la de
        ' multiempresa va primero en la lista de la consulta.
        Dim l_dtt_columnas As DataTable = Aplicacion.f_dtt_columnasGrilla("gen_empresa", True)
        Assert.Equal({"id", "codigo", "empresa"}, l_dtt_columnas.Rows.Cast(Of DataRow).Select(Function(r) r("columna").ToString).ToArray())
        Dim l_str_columnas As String = Aplicacion.f_str_todasColumnas("gen_empresa", True)
        ' The exact text matters: entries are separated by commas and carry trailing spaces, so
        ' the next line splits on commas and trims before looking up the labels.
        Assert.Equal("multiempresa, id , codigo , empresa ", l_str_columnas)
        Assert.Equal({"Multiempresa", "Id", "Código", "Empresa"}, l_str_columnas.Split(","c).Select(Function(c) Aplicacion.f_str_textoRecursoColumna(c.Trim(), "gen_empresa")).ToArray())
        ' With False the column gets its longer description label instead of the short one.
        Assert.Equal("Código de la empresa", Aplicacion.f_str_textoRecursoColumna("codigo", "gen_empresa", False))
        Assert.Equal("Multiempresa", Aplicacion.f_str_textoRecurso("res_nombreColumna", "multiempresa"))
        ' A missing resource falls back to the resource name without its "res_" prefix, a dot and
        ' the key: "res_nombreColumna" and "sinTexto" give "nombreColumna.sinTexto".
        Assert.Equal("nombreColumna.sinTexto", Aplicacion.f_str_textoRecurso("res_nombreColumna", "sinTexto"))

        ' Las filas, por reflexión sobre la clase de la tabla, de la empresa y las que cuelgan de ella.
        Dim l_dtt As DataTable = Aplicacion.f_dtt_datosXtabla("gen_empresa", "empresa<>''", l_str_columnas, "codigo", l_str_codigo)
        Assert.Equal({"Sede", "Planta"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("empresa").ToString).ToArray())
        Assert.Equal(4, l_dtt.Columns.Count)
        ' The aggregate query returns a single row with the count of active rows for the two
        ' companies.
        Assert.Equal(2, CInt(Aplicacion.f_dtt_datosXtablaAgrupados("gen_empresa", "active=1", "count(id) as total", l_str_codigo).Rows(0)("total")))
        Dim l_bol_activo As Boolean = False
        ' Returns the field's value and reports through the ByRef flag whether the row is active.
        Assert.Equal("Sede", Aplicacion.f_str_campoxRegistro(l_int_sede, "gen_empresa", "empresa", l_bol_activo))
        Assert.True(l_bol_activo)
        Assert.Equal("codigo no existe", Aplicacion.f_str_campoxRegistro(l_int_sede, "gen_empresa", "codigo", l_bol_activo))
        ' An unknown table gives Nothing rather than an empty table.
        Assert.Null(Aplicacion.f_dtt_datosXtabla("gen_noExiste", "", "id", l_str_codigo))

        ' Otra tabla: la columna principal en la grilla con su etiqueta, y la empresa de cada fila.
        Dim l_int_tercero1 As Integer = f_int_tercero("T1" & l_str_codigo), l_int_tercero2 As Integer = f_int_tercero("T2" & l_str_codigo)
        f_int_sucursal(l_int_tercero1, "S1" & l_str_codigo)
        f_int_sucursal(l_int_tercero1, "S2" & l_str_codigo)
        f_int_sucursal(l_int_tercero2, "S3" & l_str_codigo)
        Assert.Equal({"id", "sucursal"}, Aplicacion.f_dtt_columnasGrilla("ter_sucursal", True).Rows.Cast(Of DataRow).Select(Function(r) r("columna").ToString).ToArray())
        l_str_columnas = Aplicacion.f_str_todasColumnas("ter_sucursal", True)
        Assert.Equal("multiempresa, id , sucursal ", l_str_columnas)
        Assert.Equal({"Multiempresa", "Sucursal"}, {"multiempresa", "sucursal"}.Select(Function(c) Aplicacion.f_str_textoRecursoColumna(c, "ter_sucursal")).ToArray())
        Assert.Equal("Sucursal", Aplicacion.f_str_textoRecursoColumna("sucursal", "ter_sucursal", False))
        l_dtt = Aplicacion.f_dtt_datosXtabla("ter_sucursal", "id_tercero in (" & l_int_tercero1 & "," & l_int_tercero2 & ")", l_str_columnas, "sucursal", c_str_eid)
        ' Each row's multiempresa column carries the company's name. Only the first two characters
        ' of each sucursal are compared, since the helper's names carry more after them.
        Assert.Equal({"Empresa principal|S1", "Empresa principal|S2", "Empresa principal|S3"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("multiempresa").ToString & "|" & r("sucursal").ToString.Substring(0, 2)).ToArray())

        ' Nombres de tablas y columnas.
        Assert.True(Aplicacion.f_bol_tablaMultiempresa("gen_empresa"))
        Assert.Equal("gen_empresa", Aplicacion.f_str_nombreTabla("empresa"))
        ' A column name like "sucursal_padre" resolves to the table of its base name. An unknown
        ' name gives empty text.
        Assert.Equal("ter_sucursal", Aplicacion.f_str_nombreTabla("sucursal_padre"))
        Assert.Equal("", Aplicacion.f_str_nombreTabla("noexiste"))
        Assert.True(Aplicacion.f_bol_existeColumna("gen_empresa", "codigo"))
        Assert.False(Aplicacion.f_bol_existeColumna("gen_empresa", "nit"))
        Assert.Equal("codigo", Aplicacion.f_str_nombreColumnaVista("codigo", "gen_empresa"))
        ' For a table name with a dot, the view column is the table name with the dot turned into
        ' an underscore, then an underscore and the column: "doc_documento.ot" and "fecha_fh" give
        ' "doc_documento_ot_fecha_fh".
        Assert.Equal("doc_documento_ot_fecha_fh", Aplicacion.f_str_nombreColumnaVista("fecha_fh", "doc_documento.ot"))
        Assert.Equal(" top 100 ", Aplicacion.f_str_topBusquedas("", 20))
    End Sub
    <Fact>
    Public Sub APL_4_eliminarRestaurarUnificarYCopiarIntermedias()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_origen As Integer = f_int_tercero("O" & l_str_marca)
        Dim l_int_destino As Integer = f_int_tercero("D" & l_str_marca)
        Dim l_int_copia As Integer = f_int_tercero("C" & l_str_marca)
        Dim l_int_contacto As Integer = f_int_contacto(l_int_origen, 0, "Contacto " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_origen, "Sucursal " & l_str_marca)
        Assert.Equal("", New Tercero().f_str_asignarListasTercero(l_int_origen, "7001,7002", 1, c_str_eid, c_str_uid))

        ' The origin has a contact, a branch and price lists pointing at it, so it cannot be
        ' deleted. The copy has nothing yet and can be.
        Assert.False(Aplicacion.f_bln_puedeEliminarse("ter_tercero", l_int_origen))
        Assert.True(Aplicacion.f_bln_puedeEliminarse("ter_tercero", l_int_copia))

        ' Copia las listas de precios del origen a otro tercero (la tabla intermedia se duplica
        ' desde el lado del tercero).
        tablas.f_dtt_ejecutarcomando("update gen_tabla set duplicar=" & enu_claveDuplicar.si_no & " where tabla='ter_tercero_listaprecio'")
        Assert.Equal("", Aplicacion.f_str_duplicarRegistroEnIntermedias("ter_tercero", l_int_origen, l_int_copia, 1, c_str_eid, c_str_uid))
        Assert.Equal("7001,7002", f_str_listasTercero(l_int_copia))
        ' Removing the copy's link rows leaves the origin's lists untouched.
        Aplicacion.s_eliminarDatosDeIntermedias("ter_tercero", l_int_copia, 1, c_str_eid)
        Assert.Equal("", f_str_listasTercero(l_int_copia))
        Assert.Equal("7001,7002", f_str_listasTercero(l_int_origen))

        ' Unifica el origen en el destino: todo lo que apuntaba al origen apunta al destino.
        Assert.True(Aplicacion.f_bol_unificarRegistros("ter_tercero", l_int_origen, l_int_destino, True))
        Assert.Equal(l_int_destino, New ter_contacto(l_int_contacto, 1).a_int_id_tercero)
        Assert.Equal(l_int_destino, New ter_sucursal(l_int_sucursal, 1).a_int_id_tercero)
        Assert.Equal("7001,7002", f_str_listasTercero(l_int_destino))
        Assert.True(Aplicacion.f_bln_puedeEliminarse("ter_tercero", l_int_origen))

        ' Borrado lógico y restauración por reflexión.
        Assert.Equal("", Aplicacion.f_str_eliminarXtabla("ter_tercero", l_int_origen, 5))
        Dim l_obj As New ter_tercero(l_int_origen, 1)
        Assert.False(l_obj.a_bol_active)
        Assert.Equal(5, l_obj.f_int_getIdUsuarioModifico())
        Assert.Equal("", Aplicacion.f_str_restaurar(l_int_origen, "ter_tercero", c_str_eid, c_str_uid, 1))
        Assert.True(New ter_tercero(l_int_origen, 1).a_bol_active)
    End Sub

    ''' <summary>
    ''' Inserts a contact for the tercero. An idUsuario of 0 leaves the contact without a user, and
    ''' the eid defaults to c_str_eid.
    ''' </summary>
    Private Shared Function f_int_contacto(ByVal p_int_idTercero As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_nombre As String, Optional ByVal p_str_eid As String = c_str_eid) As Integer
        Dim l_obj As New ter_contacto(1)
        l_obj.a_int_id_tercero = p_int_idTercero
        l_obj.a_int_id_usuario = p_int_idUsuario
        l_obj.a_str_contacto = p_str_nombre
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, p_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Las listas de precios activas del tercero, en orden.</summary>
    Private Shared Function f_str_listasTercero(ByVal p_int_idTercero As Integer) As String
        ' Only active rows, ordered by id_listaprecio and joined with commas. A tercero with none
        ' gives empty text.
        Return String.Join(",", ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero=" & p_int_idTercero, "id_listaprecio", "id_listaprecio", "").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Function
    <Fact>
    Public Sub APL_5_arbolDeArchivosDeUnaOT()
        Dim l_str_marca As String = f_str_marca()
        ' El modelo del equipo con dos temparios.
        Dim l_obj_modelo As New cat_catalogo_equipo(1)
        l_obj_modelo.a_str_catalogo_equipo = "Modelo " & l_str_marca
        Assert.Equal("", l_obj_modelo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_intV_temparios(1) As Integer
        For i As Integer = 0 To 1
            Dim l_obj_tempario As New cat_catalogo_tempario(1)
            Assert.Equal("", l_obj_tempario.f_strInsertar(c_str_uid, c_str_eid))
            l_intV_temparios(i) = l_obj_tempario.a_int_id
            ' The table and column names contain dots, so they are written in brackets in this
            ' SQL.
            tablas.f_dtt_ejecutarcomando("update [cat_catalogo.tempario] set [catalogo.tempario]='Rutina " & i & "' where id=" & l_obj_tempario.a_int_id)
            tablas.f_dtt_ejecutarcomando("insert into [cat_catalogo.equipo_catalogo.tempario] (eid, [id_catalogo.equipo], [id_catalogo.tempario], active) values ('01', " & l_obj_modelo.a_int_id & ", " & l_obj_tempario.a_int_id & ", 1)")
        Next
        Dim l_obj_equipo As New equ_equipo(1)
        l_obj_equipo.a_str_equipo = "Equipo " & l_str_marca
        l_obj_equipo.a_int_id_catalogo_equipo = l_obj_modelo.a_int_id
        Assert.Equal("", l_obj_equipo.f_strInsertar(c_str_uid, c_str_eid))

        ' Solicitud -> OT -> requisición, un reporte técnico con dos programaciones y dos comentarios.
        Dim l_int_solicitud As Integer = f_int_documento(enu_tipoDocumento.solicitud, 11)
        ' The solicitud gets prefix SOL and number 5, which the file tree shows as "SOL-5 Falla".
        tablas.f_dtt_ejecutarcomando("update doc_documento set prefijo='SOL', documento_numero=5, documento='Falla' where id=" & l_int_solicitud)
        Dim l_obj_ot As New doc_documento_ot(1)
        l_obj_ot.a_int_id_tipodocumento = enu_tipoDocumento.ot
        l_obj_ot.a_int_id_documento = l_int_solicitud
        l_obj_ot.a_int_id_equipo = l_obj_equipo.a_int_id
        Assert.Equal("", l_obj_ot.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_requisicion As Integer = f_int_documento(enu_tipoDocumento.requisicion, 31)
        ' The requisición points at the OT through id_documento, so it lies below the OT and the
        ' OT lies below the solicitud.
        tablas.f_dtt_ejecutarcomando("update doc_documento set prefijo='RQ', documento_numero=7, documento='Repuestos', id_documento=" & l_obj_ot.a_int_id & " where id=" & l_int_requisicion)
        Dim l_obj_reporte As New ort_reporteTecnico(1)
        l_obj_reporte.a_str_trabajos = "Cambio de filtro"
        Assert.Equal("", l_obj_reporte.f_strInsertar(c_str_uid, c_str_eid))
        ' Two programaciones share the same technical report, yet the report appears only once in
        ' the expected tree.
        For i As Integer = 1 To 2
            Dim l_obj_programacion As New ort_programacion(1)
            l_obj_programacion.a_int_id_documento_ot = l_obj_ot.a_int_id
            l_obj_programacion.a_int_id_reporteTecnico = l_obj_reporte.a_int_id
            Assert.Equal("", l_obj_programacion.f_strInsertar(c_str_uid, c_str_eid))
        Next
        Dim l_intV_comentarios(1) As Integer
        Dim l_datV_fechas() As Date = {New Date(2024, 3, 2, 9, 30, 0), New Date(2024, 3, 1, 8, 0, 0)}
        For i As Integer = 0 To 1
            Dim l_obj_comentario As New doc_documentoComentario(1)
            l_obj_comentario.a_int_id_documento = l_obj_ot.a_int_id
            ' The "@" in the comment text is also the field separator of the tree entries. The
            ' expected entries show it replaced by a space ("Nota 1").
            l_obj_comentario.a_str_documentoComentario = "Nota@" & i
            l_obj_comentario.a_dat_fechaOriginal = l_datV_fechas(i)
            Assert.Equal("", l_obj_comentario.f_strInsertar(c_str_uid, c_str_eid))
            l_intV_comentarios(i) = l_obj_comentario.a_int_id
        Next

        Dim l_strV As String() = Aplicacion.f_strV_propiedadesArchivos("doc_documento_ot", l_obj_ot.a_int_id, c_str_eid)
        ' Each entry is table@id@flag@text@last. The flag is 1 only on the record asked about,
        ' whose text is empty and whose last field is 0. Comments come last, oldest first, with
        ' their date in parentheses, written with CStr so the expected text follows the culture.
        Assert.Equal({"doc_documento_ot@" & l_obj_ot.a_int_id & "@1@@0",
                      "ort_reporteTecnico@" & l_obj_reporte.a_int_id & "@0@Cambio de filtro@1",
                      "equ_equipo@" & l_obj_equipo.a_int_id & "@0@Equipo " & l_str_marca & "@1",
                      "cat_catalogo_equipo@" & l_obj_modelo.a_int_id & "@0@Modelo " & l_str_marca & "@1",
                      "cat_catalogo_tempario@" & l_intV_temparios(0) & "@0@Rutina 0@1",
                      "cat_catalogo_tempario@" & l_intV_temparios(1) & "@0@Rutina 1@1",
                      "doc_documento_solicitud@" & l_int_solicitud & "@0@SOL-5 Falla@2",
                      "doc_documento_requisicion@" & l_int_requisicion & "@0@RQ-7 Repuestos@3",
                      "doc_documentoComentario@" & l_intV_comentarios(1) & "@0@Nota 1 (" & CStr(l_datV_fechas(1)) & ")@1",
                      "doc_documentoComentario@" & l_intV_comentarios(0) & "@0@Nota 0 (" & CStr(l_datV_fechas(0)) & ")@1"}, l_strV)

        ' Los comentarios del documento, del último cambio al primero.
        Dim l_dtt_comentarios As DataTable = Aplicacion.f_dtt_comentarios(l_obj_ot.a_int_id, c_str_eid)
        Assert.Equal(2, l_dtt_comentarios.Rows.Count)
        ' Comments are listed from the most recently changed back. The second comment, inserted
        ' last, comes first.
        Assert.Equal(l_intV_comentarios(1), CInt(l_dtt_comentarios.Rows(0)("id_documentocomentario")))

        ' Un equipo lleva su modelo y sus temparios, y al final los comentarios con el id del registro
        ' (de otras pruebas, si algún documento tiene ese mismo id); otro documento, solo su genealogía.
        Assert.Equal(4 + Aplicacion.f_dtt_comentarios(l_obj_equipo.a_int_id, "").Rows.Count, Aplicacion.f_strV_propiedadesArchivos("equ_equipo", l_obj_equipo.a_int_id, c_str_eid).Length)
        ' Starting from the requisición, the tree goes up to the OT and the solicitud. The OT has
        ' no prefix, number or name, so its text is "-0 ".
        Assert.Equal({"doc_documento_requisicion@" & l_int_requisicion & "@1@@0", "doc_documento_ot@" & l_obj_ot.a_int_id & "@0@-0 @2", "doc_documento_solicitud@" & l_int_solicitud & "@0@SOL-5 Falla@2"},
                     Aplicacion.f_strV_propiedadesArchivos("doc_documento_requisicion", l_int_requisicion, c_str_eid))
    End Sub
    <Fact>
    Public Sub APL_6_auditoriaDeCreadosEditadosYEliminados()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_creo As Integer = f_int_usuario("c" & l_str_marca, 2)
        Dim l_int_edito As Integer = f_int_usuario("e" & l_str_marca, 2)
        Dim l_intV_terceros(1) As Integer
        For i As Integer = 0 To 1
            ' The user passed to the constructor is recorded as creator, which is the usuarioCreo
            ' the audit reports.
            Dim l_obj As New ter_tercero(l_int_creo)
            l_obj.a_str_tercero = "Auditado " & i & " " & l_str_marca
            l_obj.a_str_tercero_nit = "NIT" & i & l_str_marca
            Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
            l_intV_terceros(i) = l_obj.a_int_id
        Next
        Dim l_obj_editado As New ter_tercero(l_intV_terceros(0), l_int_edito)
        l_obj_editado.a_str_email = "auditado@correo.co"
        Assert.Equal("", l_obj_editado.f_strActualizar())
        Assert.Equal("", Aplicacion.f_str_eliminarXtabla("ter_tercero", l_intV_terceros(1), l_int_edito))

        ' Looks back from one day ago, with the date written as yyyy-MM-dd for the query.
        Dim l_str_desde As String = "fechac>='" & Now.AddDays(-1).ToString("yyyy-MM-dd") & "'"
        ' Creados por el usuario, buscados por el nombre del tercero.
        Dim l_dtt As DataTable = Auditoria.f_dtt_obtenerResultados(l_str_desde & " and idusuario=" & l_int_creo, "ter_tercero", 0, l_str_marca)
        Assert.Equal({l_intV_terceros(1), l_intV_terceros(0)}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())
        Assert.Equal("Nombre c" & l_str_marca, l_dtt.Rows(0)("usuarioCreo"))
        Assert.True(l_dtt.Columns.Contains("tipoOperacion"))

        ' Editados (siguen activos) y eliminados, por quien los modificó; la descripción busca también el NIT.
        l_dtt = Auditoria.f_dtt_obtenerResultados(l_str_desde & " and idusuario=" & l_int_edito, "ter_tercero", 1, "NIT0" & l_str_marca)
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal("Auditado 0 " & l_str_marca, l_dtt.Rows(0)("registro"))
        Assert.Equal("Nombre e" & l_str_marca, l_dtt.Rows(0)("usuarioModifico"))
        l_dtt = Auditoria.f_dtt_obtenerResultados(l_str_desde & " and idusuario=" & l_int_edito, "ter_tercero", 2, l_str_marca)
        Assert.Equal(l_intV_terceros(1), CInt(l_dtt.Rows.Cast(Of DataRow).Single()("id")))
        Assert.False(CBool(l_dtt.Rows(0)("active")))

        ' Quien no cambió nada no aparece.
        Assert.Equal(0, Auditoria.f_dtt_obtenerResultados(l_str_desde & " and idusuario=" & l_int_creo, "ter_tercero", 1, l_str_marca).Rows.Count)
    End Sub
    <Fact>
    Public Sub APL_8_bloqueDelInicioConEnlaces()
        Dim l_str_marca As String = f_str_marca()
        ' Noon today. The OTs sit 2 and 3 hours before it (state 21) and 30 hours before it (state
        ' 23).
        Dim l_dat_principal As Date = Today.AddHours(12)
        For Each l_obj In {({21, -2}), ({21, -3}), ({23, -30})}
            Dim l_obj_ot As New doc_documento_ot(1)
            l_obj_ot.a_int_id_tipodocumento = enu_tipoDocumento.ot
            l_obj_ot.a_int_id_estadoTipoDocumento = l_obj(0)
            l_obj_ot.a_str_documento = "H" & l_str_marca
            l_obj_ot.a_dat_fecha_fh = l_dat_principal.AddHours(l_obj(1))
            Assert.Equal("", l_obj_ot.f_strInsertar(c_str_uid, c_str_eid))
        Next
        Dim l_obj_bloque As New gui_bloqueHome(1)
        l_obj_bloque.a_str_nombreControl = "doc_documento.ot"
        Assert.Equal("", l_obj_bloque.f_strInsertar(c_str_uid, c_str_eid))
        tablas.f_dtt_ejecutarcomando("update gui_bloqueHome set colorModulo='color" & l_str_marca & "' where id=" & l_obj_bloque.a_int_id)
        ' A functionality whose command is the block's colorModulo and whose control holds a
        ' colour. The test expects that colour on the rows that are not the largest.
        f_int_funcionalidad("Color", 0, 0, "#00AA00", "color" & l_str_marca)
        Dim l_str_filtro As String = "documento='H" & l_str_marca & "'"

        ' Bloque por estado: cantidades agrupadas, el mayor en rojo y los demás del color del módulo.
        Dim l_obj_detalle As New gui_detalleBloqueHome(1)
        l_obj_detalle.a_int_id_bloqueHome = l_obj_bloque.a_int_id
        l_obj_detalle.a_int_tipoCampo = enu_tipoCampo.Estado
        l_obj_detalle.a_int_ordenResultados = 3
        ' The filter closes a parenthesis and opens another around the group-by column. The result
        ' is well-formed only if the called method wraps the filter in parentheses.
        Dim l_dtt_datos As DataTable = Aplicacion.f_dtt_datosXtablaAgrupados("doc_documento.ot", l_str_filtro & ") group by (id_estadoTipoDocumento", "id_estadoTipoDocumento, count(id) as cantidad", c_str_eid)
        Dim l_dtt As DataTable = New Home().f_dtt_crearTablaConLinks(l_dtt_datos, "1=1 and " & l_str_filtro, l_obj_detalle, False, "id_estadoTipoDocumento", l_obj_bloque, "doc_documento.ot", True, "0", "id_usuario", c_str_eid)
        Assert.Equal(2, l_dtt.Rows.Count)
        ' The link opens the OT form with the block filter plus the state, with the quotes and
        ' spaces URL-encoded.
        Assert.Equal("/forms/doc/doc_documento_ot.aspx?qry=documento=%27H" & l_str_marca & "%27%20and%20id_estadoTipoDocumento=21", l_dtt.Rows(0)("link"))
        ' por is relative to the largest group and porh to the total of 3: 2 gives 100 and 67, and
        ' 1 gives 50 and 33 (rounded).
        Assert.Equal({"21", "2", "100", "67", "#F80505"}, {"texto", "cantidad", "por", "porh", "color"}.Select(Function(c) l_dtt.Rows(0)(c).ToString).ToArray())
        Assert.Equal({"23", "1", "50", "33", "#00AA00"}, {"texto", "cantidad", "por", "porh", "color"}.Select(Function(c) l_dtt.Rows(1)(c).ToString).ToArray())

        ' Bloque por fechas: tramos de un día hacia atrás con lo que cae en cada uno.
        Dim l_obj_home As New Home()
        Dim l_dtv As New DataView(Aplicacion.f_dtt_datosXtabla("doc_documento.ot", l_str_filtro, "id,fecha_fh", c_str_eid))
        ' An invariant culture on the table keeps the view's date handling independent of the
        ' machine's culture.
        l_dtv.Table.Locale = Globalization.CultureInfo.InvariantCulture
        Dim l_dtt_fechas As DataTable = l_obj_home.f_dtt_acomodarFechas(l_dat_principal, 0, l_dtv, 1, 2, "fecha_fh", enu_estrategiaFecha.Dia)
        ' The first bucket runs from principal + 1 hour back to principal − 1 day and holds the
        ' OTs at −2 and −3 hours, so 2. The next runs from −1 to −2 days and holds the one at −30
        ' hours, so 1.
        Dim l_str_hoy As String = Format(l_dat_principal.AddHours(1), "MM/dd/yyyy HH:mm") & " * " & Format(l_dat_principal.AddDays(-1), "MM/dd/yyyy HH:mm")
        Dim l_str_ayer As String = Format(l_dat_principal.AddDays(-1), "MM/dd/yyyy HH:mm") & " * " & Format(l_dat_principal.AddDays(-2), "MM/dd/yyyy HH:mm")
        Assert.Equal({l_str_hoy & "=2", l_str_ayer & "=1"}, l_dtt_fechas.Rows.Cast(Of DataRow).Select(Function(r) r("fecha_fh").ToString & "=" & r("cantidad").ToString).ToArray())
        l_obj_detalle.a_int_tipoCampo = enu_tipoCampo.datetime
        l_obj_detalle.a_int_ordenResultados = 2
        l_dtt = l_obj_home.f_dtt_crearTablaConLinks(l_dtt_fechas, "", l_obj_detalle, False, "fecha_fh", l_obj_bloque, "doc_documento.ot", False, "1", "id_usuario", c_str_eid)
        ' With this ordering the older bucket comes first. Its link filters fecha_fh from its
        ' lower bound, inclusive, to its upper bound, exclusive, with the dates as yyyyMMdd
        ' HH:mm:ss and >, <, : and spaces URL-encoded.
        Assert.Equal("/forms/doc/doc_documento_ot.aspx?qry=fecha_fh%3E=%27" & l_dat_principal.AddDays(-2).ToString("yyyyMMdd") & "%2012%3A00%3A00%27%20and%20fecha_fh%3C%27" & l_dat_principal.AddDays(-1).ToString("yyyyMMdd") & "%2012%3A00%3A00%27", l_dtt.Rows(0)("link"))
        ' The text is cut to 15 characters plus "..." and the tooltip keeps the whole range.
        Assert.Equal(l_str_ayer.Substring(0, 15) & "...", l_dtt.Rows(0)("texto"))
        Assert.Equal(l_str_ayer, l_dtt.Rows(0)("tooltip"))

        ' Para mostrarlos, cada tramo lleva su texto (y una fila sin enlace cuando cambia el mes).
        Dim l_cul_antes As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Day names in the text depend on the culture, so es-CO is set for the check and the
        ' previous culture is restored in Finally, so later code on this thread is not affected.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        Try
            Dim l_dtt_formato As DataTable = l_obj_home.f_dtt_formatoAdecuado(l_dtt_fechas, "fecha_fh", enu_estrategiaFecha.Dia)
            Dim l_dtr_hoy As DataRow = l_dtt_formato.Rows.Cast(Of DataRow).Single(Function(r) r("fecha_fh").ToString = l_str_hoy)
            ' The display text gives the range from older to newer, as "ddd dd HH:mm - ddd dd
            ' HH:mm", the reverse of the bucket key.
            Assert.Equal(Format(l_dat_principal.AddDays(-1), "ddd dd HH:mm") & " - " & Format(l_dat_principal.AddHours(1), "ddd dd HH:mm"), l_dtr_hoy("textoP"))
            Assert.True(CBool(l_dtr_hoy("creaLink")))
            ' An extra row without a link is added when the month changes between principal − 2
            ' days and principal, giving 3 rows instead of 2.
            Assert.Equal(If(l_dat_principal.AddDays(-2).Month = l_dat_principal.Month, 2, 3), l_dtt_formato.Rows.Count)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = l_cul_antes
        End Try
    End Sub
#End Region

#Region "Terceros y taxonomía"
    Private Shared Function f_int_cargo(ByVal p_bol_comercial As Boolean, Optional ByVal p_bol_administrativo As Boolean = False) As Integer
        Dim l_obj As New seg_cargo(1)
        l_obj.a_bol_esComercial = p_bol_comercial
        l_obj.a_bol_esAdministrativo = p_bol_administrativo
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    <Fact>
    Public Sub TER_1_registraUnClienteConSucursalYContactos()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_existente As Integer = f_int_tercero("Existente " & l_str_marca)
        tablas.f_dtt_ejecutarcomando("update ter_tercero set tercero_nit='900" & l_str_marca & "' where id=" & l_int_existente)
        ' El NIT repetido devuelve el tercero que ya lo tiene (su nombre o su id), salvo que sea él mismo.
        Assert.Equal("Existente " & l_str_marca, Tercero.f_str_nitExistente(0, "900" & l_str_marca, c_str_eid))
        Assert.Equal(l_int_existente.ToString, Tercero.f_str_nitExistente(0, "900" & l_str_marca, c_str_eid, True))
        Assert.Equal("", Tercero.f_str_nitExistente(l_int_existente, "900" & l_str_marca, c_str_eid))
        Assert.Equal("0", Tercero.f_str_nitExistente(0, "800" & l_str_marca, c_str_eid, True))

        Dim l_obj_cliente As New ter_tercero(1)
        With l_obj_cliente
            .a_str_tercero = "Cliente " & l_str_marca
            .a_str_tercero_nit = "800" & l_str_marca
            .a_str_telefono = "6015550000"
            .a_str_email = "cliente@correo.co"
            .a_str_direccion = "Calle 1"
            .a_str_contacto = "Ana"
        End With
        Assert.Equal("", l_obj_cliente.f_strInsertar(c_str_uid, c_str_eid))
        Assert.Equal("", Tercero.f_str_crearSucursalParaCliente(l_obj_cliente, 1))
        ' The branch copies the client's data, and its code is the NIT plus "-1".
        Dim l_dtr_sucursal As DataRow = ter_sucursal.f_dttter_sucursales("id_tercero=" & l_obj_cliente.a_int_id, "", "", "").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"800" & l_str_marca & "-1", "Cliente " & l_str_marca, "6015550000", "cliente@correo.co", "Calle 1", "Ana", c_str_eid},
                     {"sucursal_codigo", "sucursal", "Telefono", "Email", "Direccion", "contacto", "eid"}.Select(Function(c) l_dtr_sucursal(c).ToString).ToArray())

        ' Contactos para el comercial y para los comerciales de su cadena de jefes (no para el que no lo es).
        Dim l_int_comercial As Integer = f_int_cargo(True), l_int_otro As Integer = f_int_cargo(False)
        Dim l_int_jefe3 As Integer = f_int_usuario("j3" & l_str_marca, 2, p_int_idCargo:=l_int_comercial)
        Dim l_int_jefe2 As Integer = f_int_usuario("j2" & l_str_marca, 2, p_int_idCargo:=l_int_otro, p_int_idJefe:=l_int_jefe3)
        Dim l_int_jefe1 As Integer = f_int_usuario("j1" & l_str_marca, 2, p_int_idCargo:=l_int_comercial, p_int_idJefe:=l_int_jefe2)
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca, 2, p_int_idCargo:=l_int_comercial, p_int_idJefe:=l_int_jefe1)
        Dim l_arr_agregados As ArrayList = Nothing
        Assert.Equal("", Tercero.f_str_crearContactoParaCliente(l_obj_cliente, New seg_usuario(l_int_usuario, 1), l_arr_agregados))
        Dim l_dtt_contactos As DataTable = ter_contacto.f_dttter_contactos("id_tercero=" & l_obj_cliente.a_int_id, "id", "id,id_usuario,contacto", "")
        ' Contacts are created for u, j1 and j3 in chain order, named after each user. The ByRef
        ' list reports the three added.
        Assert.Equal({l_int_usuario, l_int_jefe1, l_int_jefe3}, l_dtt_contactos.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_usuario"))).ToArray())
        Assert.Equal("Nombre u" & l_str_marca, l_dtt_contactos.Rows(0)("contacto"))
        Assert.Equal(3, l_arr_agregados.Count)

        ' El contacto propio del cliente, sin usuario, y la edición de varios contactos a la vez.
        Dim l_str_resultado As String = New Tercero().f_str_asignarcontactoAtercero(l_obj_cliente, 1, c_str_eid, c_str_uid)
        ' Returns "ok|" followed by the new contact's id. That contact carries the client's own
        ' contact name and email and has no user (0).
        Assert.StartsWith("ok|", l_str_resultado)
        Dim l_obj_contacto As New ter_contacto(CInt(l_str_resultado.Split("|"c)(1)), 1)
        Assert.Equal({"Ana", "cliente@correo.co", "0"}, {l_obj_contacto.a_str_contacto, l_obj_contacto.a_str_Email, l_obj_contacto.a_int_id_usuario.ToString})
        Dim l_str_ids As String = l_dtt_contactos.Rows(0)("id").ToString & "," & l_obj_contacto.a_int_id
        ' The second argument is a SQL set fragment applied to every id in the list. An unknown
        ' column makes the call return an error text.
        Assert.Equal("", Tercero.f_str_actualizardatosContacto(l_str_ids, "telefono='3001234567', Fax='1'", c_str_eid))
        Assert.Equal(2, ter_contacto.f_dttter_contactos("id in (" & l_str_ids & ") and telefono='3001234567' and Fax='1'", "", "id", "").Rows.Count)
        Assert.NotEqual("", Tercero.f_str_actualizardatosContacto(l_str_ids, "noExiste='1'", c_str_eid))
    End Sub

    <Fact>
    Public Sub TER_2_usuarioTecnicoExternoDeUnProveedor()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_perfil As Integer = f_int_perfil("Técnico externo " & l_str_marca)
        Dim l_int_cargo As Integer = f_int_cargo(False)
        ' The external technician profile and position, and the flag that lets contact validation
        ' create the user.
        s_config("tecnicos", "perfilTecnicoExterno", l_int_perfil.ToString)
        s_config("tecnicos", "cargoTecnicoExterno", l_int_cargo.ToString)
        s_config("con", "crearusuariocon", "1")
        Dim l_obj_proveedor As New ter_tercero(1)
        l_obj_proveedor.a_str_tercero = "Proveedor " & l_str_marca
        l_obj_proveedor.a_str_tercero_nit = "NIT" & l_str_marca
        l_obj_proveedor.a_str_email = "proveedor@correo.co"
        Assert.Equal("", l_obj_proveedor.f_strInsertar(c_str_uid, c_str_eid))
        ' Quien lo crea tiene jefe y costo por hora: el usuario nuevo no los hereda.
        Dim l_int_jefe As Integer = f_int_usuario("jefe" & l_str_marca, 2)
        Dim l_int_creador As Integer = f_int_usuario("creador" & l_str_marca, 2, p_int_idJefe:=l_int_jefe)

        ' Validation creates the external technician user, whose login is the supplier's NIT, and
        ' returns that login.
        Assert.Equal("NIT" & l_str_marca, Tercero.f_str_validarContacto(l_obj_proveedor.a_int_id, c_str_eid, c_str_uid, l_int_creador))
        Dim l_dtr_usuario As DataRow = seg_usuario.f_dttseg_usuarios("usuario='NIT" & l_str_marca & "'", "", "", "").Rows.Cast(Of DataRow).Single()
        ' The new user takes the supplier's name and email and the configured profile and
        ' position. It starts without access, without a boss and with zero logins, even though its
        ' creator has a boss.
        Assert.Equal({l_int_perfil.ToString, l_int_cargo.ToString, "Proveedor " & l_str_marca, "proveedor@correo.co", "False", "0", "0"},
                     {"id_perfil", "id_cargo", "nombre", "email", "accesoActivo", "id_usuario", "numeroIngresos"}.Select(Function(c) l_dtr_usuario(c).ToString).ToArray())
        Dim l_dtr_contacto As DataRow = ter_contacto.f_dttter_contactos("id_tercero=" & l_obj_proveedor.a_int_id, "", "", "").Rows.Cast(Of DataRow).Single()
        Assert.Equal(CInt(l_dtr_usuario("id")), CInt(l_dtr_contacto("id_usuario")))
        Assert.Equal("Proveedor " & l_str_marca, l_dtr_contacto("contacto"))

        ' Ya tiene su técnico externo: no se crea otro.
        Assert.Equal("", Tercero.f_str_validarContacto(l_obj_proveedor.a_int_id, c_str_eid, c_str_uid, l_int_creador))
        ' Sin el parámetro de la empresa no se crea; la creación directa no lo mira.
        s_config("con", "crearusuariocon", "0")
        Dim l_int_otro As Integer = f_int_tercero("Otro " & l_str_marca)
        Assert.Equal("", Tercero.f_str_validarContacto(l_int_otro, c_str_eid, c_str_uid, l_int_creador))
        Assert.Equal(0, ter_contacto.f_dttter_contactos("id_tercero=" & l_int_otro, "", "id", "").Rows.Count)
        ' The direct creation ignores the crearusuariocon flag and returns the tercero's name.
        Assert.Equal("Otro " & l_str_marca, Tercero.f_str_crearContactoyUsuarios(l_int_otro, c_str_eid, c_str_uid, l_int_creador))
        Assert.Equal(1, ter_contacto.f_dttter_contactos("id_tercero=" & l_int_otro, "", "id", "").Rows.Count)
    End Sub
    <Fact>
    Public Sub TER_3_cotizacionDeProspectoParaUnTercero()
        ' Una empresa propia para que la prioridad, su estrategia y el estado inicial sean solo de esta prueba.
        Dim l_str_eid As String = "P" & f_str_marca().Substring(0, 8)
        Dim l_obj_estrategia As New doc_estrategiaPrioridad(1)
        Assert.Equal("", l_obj_estrategia.f_strInsertar(c_str_uid, l_str_eid))
        Dim l_int_prioridad As Integer = CInt(tablas.f_dtt_ejecutarcomando("insert into doc_prioridadDocumento (eid, prioridadDocumento, prioridadDocumento_codigo, id_tipoDocumento, tiempoRespuesta, id_estrategiaPrioridad, active) values ('" &
                                                                         l_str_eid & "', 'Alta', 'ALTA', 4, 8, " & l_obj_estrategia.a_int_id & ", 1); select last_insert_id() as id").Rows(0)("id"))
        ' States 42 and 41 are configured for subtype 4, and the created quotation is expected in
        ' 41.
        tablas.f_dtt_ejecutarcomando("insert into doc_estadoTipoDocumento_subtipoDocumento (eid, id_estadoTipoDocumento, id_subtipoDocumento, active) values ('" & l_str_eid & "', 42, 4, 1), ('" & l_str_eid & "', 41, 4, 1)")
        Dim l_obj_tercero As New ter_tercero(1)
        l_obj_tercero.a_str_tercero = "Prospecto " & l_str_eid
        l_obj_tercero.a_str_contacto = "Luis"
        Assert.Equal("", l_obj_tercero.f_strInsertar(c_str_uid, l_str_eid))
        Dim l_intV_sucursales(1) As Integer
        For i As Integer = 0 To 1
            Dim l_obj_sucursal As New ter_sucursal(1)
            l_obj_sucursal.a_int_id_tercero = l_obj_tercero.a_int_id
            Assert.Equal("", l_obj_sucursal.f_strInsertar(c_str_uid, l_str_eid))
            l_intV_sucursales(i) = l_obj_sucursal.a_int_id
        Next
        Dim l_int_asesor As Integer = f_int_usuario("asesor" & l_str_eid, 2, l_str_eid)
        ' One second of slack before the call, so the date checks tolerate the clock's
        ' granularity.
        Dim l_dat_antes As Date = Now.AddSeconds(-1)

        ' The return value is the new document's id, although the method's prefix says string.
        Dim l_int_id As Integer = Tercero.f_str_crearDocumento(l_obj_tercero, "4", l_int_asesor, c_str_uid, l_str_eid)
        Assert.True(l_int_id > 0)
        Dim l_obj As New doc_documento_cotizacion(l_int_id, 1)
        Assert.Equal({"Prospecto", "COT", "Luis", l_str_eid}, {l_obj.a_str_documento_cotizacion, l_obj.a_str_prefijo, l_obj.a_str_contacto, l_obj.f_str_getEid()})
        ' Subtype 4, state 41, the test's priority, currency 1, the given advisor, the tercero as
        ' client and its first branch.
        Assert.Equal({4, 41, l_int_prioridad, 1, l_int_asesor, l_obj_tercero.a_int_id, l_intV_sucursales(0)},
                     {l_obj.a_int_id_subtipoDocumento, l_obj.a_int_id_estadoTipoDocumento, l_obj.a_int_id_prioridadDocumento, l_obj.a_int_id_moneda, l_obj.a_int_id_usuario_asesor, l_obj.a_int_id_tercero_cliente, l_obj.a_int_id_sucursal})
        Assert.True(l_obj.a_dat_fechaLimite_fh >= l_dat_antes AndAlso l_obj.a_dat_fechaLimite_fh <= Now)
        Assert.True(l_obj.a_dat_fecha_fh >= l_dat_antes)

        ' Un subtipo sin estados configurados no se puede crear.
        Assert.Equal("ERROR: configurar estados de los subtipos de documentos", Assert.Throws(Of Exception)(Function() Tercero.f_str_crearDocumento(l_obj_tercero, "10", l_int_asesor, c_str_uid, l_str_eid)).Message)
    End Sub
    <Fact>
    Public Sub TER_4_listasDePreciosDeUnTerceroYDeUnaSucursal()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_tercero As Integer = f_int_tercero("Listas " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_tercero, "Sucursal " & l_str_marca)
        Dim l_obj_tercero As New Tercero()
        Assert.Equal("", l_obj_tercero.f_str_asignarListasTercero(l_int_tercero, "11,12", 1, c_str_eid, c_str_uid))
        ' Una nueva asignación deja solo las listas dadas; lo que no es número se salta.
        Assert.Equal("", l_obj_tercero.f_str_asignarListasTercero(l_int_tercero, "12,x,13,", 1, c_str_eid, c_str_uid))
        Assert.Equal("12,13", f_str_listasTercero(l_int_tercero))
        Assert.Equal(2, ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=0 and id_tercero=" & l_int_tercero, "", "id", "").Rows.Count)
        ' Nothing leaves no active list at all.
        Assert.Equal("", l_obj_tercero.f_str_asignarListasTercero(l_int_tercero, Nothing, 1, c_str_eid, c_str_uid))
        Assert.Equal("", f_str_listasTercero(l_int_tercero))

        Dim l_obj_sucursal As New Sucursal()
        Assert.Equal("", l_obj_sucursal.f_str_asignarListasSucursal(l_int_sucursal, "21,22", 1, c_str_eid, c_str_uid))
        Assert.Equal("", l_obj_sucursal.f_str_asignarListasSucursal(l_int_sucursal, "22,,23", 1, c_str_eid, c_str_uid))
        Dim l_dtt As DataTable = ter_sucursal_listaprecio.f_dttter_sucursal_listaprecios("id_sucursal=" & l_int_sucursal, "id", "id_listaprecio,active", "")
        ' Branches follow the same rule: 21 and 22 become inactive, and new active rows are made
        ' for 22 and 23.
        Assert.Equal({"21:False", "22:False", "22:True", "23:True"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & ":" & CBool(r(1)).ToString).OrderBy(Function(t) t).ToArray())
    End Sub
    <Fact>
    Public Sub TER_5_contactosAlCambiarElJefe()
        Dim l_str_eid As String = "J" & f_str_marca().Substring(0, 8)
        ' Hierarchy-based contacts are enabled only for this test's company.
        tablas.f_dtt_ejecutarcomando("insert into gen_config (eid, modulo, config, valor, active) values ('" & l_str_eid & "', 'documentos', 'administrarContactosXJerarquia', '1', 1)")
        Dim l_intV_terceros() As Integer = Enumerable.Range(1, 3).Select(Function(i)
                                                                             Dim l_obj As New ter_tercero(1)
                                                                             Assert.Equal("", l_obj.f_strInsertar(c_str_uid, l_str_eid))
                                                                             Return l_obj.a_int_id
                                                                         End Function).ToArray()
        ' Bosses: u → a → a2 and b → b2.
        Dim l_int_a2 As Integer = f_int_usuario("a2" & l_str_eid, 2, l_str_eid)
        Dim l_int_a As Integer = f_int_usuario("a" & l_str_eid, 2, l_str_eid, p_int_idJefe:=l_int_a2)
        Dim l_int_b2 As Integer = f_int_usuario("b2" & l_str_eid, 2, l_str_eid)
        Dim l_int_b As Integer = f_int_usuario("b" & l_str_eid, 2, l_str_eid, p_int_idJefe:=l_int_b2)
        Dim l_int_u As Integer = f_int_usuario("u" & l_str_eid, 2, l_str_eid, p_int_idJefe:=l_int_a)
        ' Each pair is the user and the index of the tercero: u has 0 and 1, a has 0, 1 and 2, and
        ' a2 has 0.
        For Each l_par In {({l_int_u, 0}), ({l_int_u, 1}), ({l_int_a, 0}), ({l_int_a, 1}), ({l_int_a, 2}), ({l_int_a2, 0})}
            Dim l_obj As New ter_contacto(1)
            l_obj.a_int_id_usuario = l_par(0)
            l_obj.a_int_id_tercero = l_intV_terceros(l_par(1))
            Assert.Equal("", l_obj.f_strInsertar(c_str_uid, l_str_eid))
        Next
        ' Returns the indexes, not the ids, of the terceros where the user has an active contact.
        Dim l_fun_terceros As Func(Of Integer, String) = Function(u) String.Join(",", ter_contacto.f_dttter_contactos("active=1 and id_usuario=" & u, "id_tercero", "id_tercero", l_str_eid).Rows.Cast(Of DataRow).Select(Function(r) Array.IndexOf(l_intV_terceros, CInt(r(0)))))

        ' U pasa de A a B: la cadena de A deja los terceros de U y la de B los recibe.
        Tercero.s_editarContactosDelJefe(l_int_u, l_int_b, l_int_a, l_str_eid, c_str_uid, 1)
        Assert.Equal({"0,1", "2", "", "0,1", "0,1"}, {l_int_u, l_int_a, l_int_a2, l_int_b, l_int_b2}.Select(l_fun_terceros).ToArray())
        ' The contact created for b is named after b's user name.
        Assert.Equal("Nombre b" & l_str_eid, ter_contacto.f_dttter_contactos("id_usuario=" & l_int_b, "", "contacto", l_str_eid).Rows(0)(0))

        ' Sin el parámetro de jerarquía en la empresa no se toca nada.
        Tercero.s_editarContactosDelJefe(l_int_u, l_int_a, l_int_b, c_str_eid, c_str_uid, 1)
        Assert.Equal("0,1", l_fun_terceros(l_int_b))

        ' Un jefe es válido si su cadena termina sin volver al usuario.
        Assert.True(Tecnico.f_bol_jefeValido(l_int_u, l_int_b))
        Assert.False(Tecnico.f_bol_jefeValido(l_int_a2, l_int_u))
    End Sub
    <Fact>
    Public Sub TER_6_filtrosDeVisibilidadDeTercerosYUsuarios()
        Dim l_str_eid As String = "V" & f_str_marca().Substring(0, 8)
        For Each l_str_config As String In {"administrarContactosXJerarquia", "CotClientesAsociados"}
            tablas.f_dtt_ejecutarcomando("insert into gen_config (eid, modulo, config, valor, active) values ('" & l_str_eid & "', 'documentos', '" & l_str_config & "', '1', 1)")
        Next
        ' Boss and h1 are sales, nieto is sales under h1, h2 has no position, and admin is
        ' administrative.
        Dim l_int_comercial As Integer = f_int_cargo(True), l_int_administrativo As Integer = f_int_cargo(False, True)
        Dim l_int_jefe As Integer = f_int_usuario("j" & l_str_eid, 2, l_str_eid, p_int_idCargo:=l_int_comercial)
        Dim l_int_h1 As Integer = f_int_usuario("h1" & l_str_eid, 2, l_str_eid, p_int_idCargo:=l_int_comercial, p_int_idJefe:=l_int_jefe)
        Dim l_int_h2 As Integer = f_int_usuario("h2" & l_str_eid, 2, l_str_eid, p_int_idJefe:=l_int_jefe)
        Dim l_int_nieto As Integer = f_int_usuario("n" & l_str_eid, 2, l_str_eid, p_int_idCargo:=l_int_comercial, p_int_idJefe:=l_int_h1)
        Dim l_int_admin As Integer = f_int_usuario("ad" & l_str_eid, 2, l_str_eid, p_int_idCargo:=l_int_administrativo)
        Dim l_intV_terceros(2) As Integer, l_intV_sucursales(2) As Integer
        For i As Integer = 0 To 2
            Dim l_obj As New ter_tercero(1)
            l_obj.a_str_tercero = "T" & i
            Assert.Equal("", l_obj.f_strInsertar(c_str_uid, l_str_eid))
            l_intV_terceros(i) = l_obj.a_int_id
            Dim l_obj_sucursal As New ter_sucursal(1)
            l_obj_sucursal.a_int_id_tercero = l_obj.a_int_id
            Assert.Equal("", l_obj_sucursal.f_strInsertar(c_str_uid, l_str_eid))
            l_intV_sucursales(i) = l_obj_sucursal.a_int_id
        Next
        Dim l_int_contactoJefe As Integer = f_int_contacto(l_intV_terceros(0), l_int_jefe, "J", l_str_eid)
        f_int_contacto(l_intV_terceros(1), l_int_h1, "H1", l_str_eid)
        f_int_contacto(l_intV_terceros(2), 0, "Sin usuario", l_str_eid)
        Dim l_fun_terceros As Func(Of String, String) = Function(f) String.Join(",", ter_tercero.f_dttter_terceros(f, "id", "id", l_str_eid).Rows.Cast(Of DataRow).Select(Function(r) Array.IndexOf(l_intV_terceros, CInt(r(0)))))

        ' Los terceros de los contactos del usuario; con sucursales asociadas, los dueños de esas sucursales.
        Assert.Equal("0", l_fun_terceros(Tercero.f_str_filtroXClientesAsociados1(l_int_jefe, "id")))
        tablas.f_dtt_ejecutarcomando("insert into ter_contacto_sucursal (eid, id_contacto, id_sucursal, active) values ('" & l_str_eid & "', " & l_int_contactoJefe & ", " & l_intV_sucursales(2) & ", 1)")
        Assert.Equal("2", l_fun_terceros(Tercero.f_str_filtroXClientesAsociados1(l_int_jefe, "id")))
        Dim l_str_sucursales As String = Sucursal.f_str_filtroXSucursalesAsociadas(l_int_jefe, l_str_eid)
        Assert.Equal(" and id in (" & l_intV_sucursales(2) & ")", l_str_sucursales)
        Assert.Equal(1, ter_sucursal.f_dttter_sucursales("active=1" & l_str_sucursales, "", "id", l_str_eid).Rows.Count)
        ' h1's contact has no associated branches, so there is no branch filter at all.
        Assert.Equal("", Sucursal.f_str_filtroXSucursalesAsociadas(l_int_h1, l_str_eid))

        ' Los usuarios que cuelgan del jefe (todos o solo los comerciales) y a quiénes puede asignar.
        Assert.Equal({l_int_jefe, l_int_h1, l_int_nieto, l_int_h2}, Tercero.f_str_filtroUsuariosHijos(l_int_jefe, l_str_eid, "Hijos").Split(","c).Select(Function(t) CInt(t)).ToArray())
        Dim l_str_comerciales As String = Tercero.f_str_filtroUsuariosHijos(l_int_jefe, l_str_eid, "HijosComerciales")
        Assert.Equal({l_int_jefe, l_int_h1, l_int_nieto}, l_str_comerciales.Split(","c).Select(Function(t) CInt(t)).ToArray())
        Assert.Equal(3, seg_usuario.f_dttseg_usuarios("id in (" & l_str_comerciales & ")", "", "id", l_str_eid).Rows.Count)
        Assert.Equal(Tercero.f_str_filtroUsuariosHijos(l_int_jefe, l_str_eid, "Hijos"), Tercero.f_str_usuariosPermitidosAsignar(l_int_jefe, l_str_eid))
        ' The boss may assign the users below him. The administrative user gets empty text.
        Assert.Equal("", Tercero.f_str_usuariosPermitidosAsignar(l_int_admin, l_str_eid))

        ' Permisos sobre un tercero: por contacto, salvo el cargo administrativo.
        Assert.True(Tercero.f_bln_usuarioAsignado(l_intV_terceros(0), l_int_jefe, l_str_eid))
        Assert.False(Tercero.f_bln_usuarioAsignado(l_intV_terceros(1), l_int_jefe, l_str_eid))
        Assert.True(Tercero.f_bln_usuarioAsignado(l_intV_terceros(1), l_int_admin, l_str_eid))
        Assert.True(New Tercero().f_bol_tienePermisos(l_intV_terceros(1), l_int_h1, l_str_eid))
        Assert.False(New Tercero().f_bol_tienePermisos(l_intV_terceros(0), l_int_h1, l_str_eid))
        Assert.True(New Tercero().f_bol_tienePermisos(l_intV_terceros(0), l_int_admin, l_str_eid))
        Assert.True(Sucursal.f_bol_esComercial_esCotClientesAsociados(l_int_jefe, l_str_eid))
        Assert.False(Sucursal.f_bol_esComercial_esCotClientesAsociados(l_int_admin, l_str_eid))

        ' Una OT tiene usuario asignado si el cliente tiene un contacto con usuario.
        Dim l_intV_ots() As Integer = {0, 2}.Select(Function(i)
                                                         Dim l_obj As New doc_documento(1)
                                                         l_obj.a_int_id_tipodocumento = enu_tipoDocumento.ot
                                                         l_obj.a_int_id_tercero_cliente = l_intV_terceros(i)
                                                         Assert.Equal("", l_obj.f_strInsertar(c_str_uid, l_str_eid))
                                                         Return l_obj.a_int_id
                                                     End Function).ToArray()
        ' The first OT's client has a contact with a user. The second's client only has the
        ' contact without a user.
        Assert.True(Tercero.f_bol_tieneUsuarioAsignado(l_intV_ots(0), l_str_eid))
        Assert.False(Tercero.f_bol_tieneUsuarioAsignado(l_intV_ots(1), l_str_eid))

        ' La sucursal es de la empresa propia si su tercero lo es.
        tablas.f_dtt_ejecutarcomando("update ter_tercero set esEmpresaPropia=1 where id=" & l_intV_terceros(1))
        ' The branch counts as the company's own because its tercero is flagged esEmpresaPropia.
        Assert.True(Sucursal.f_bol_sucursalEsEmpresaPropia(l_intV_sucursales(1), c_str_eid))
        Assert.False(Sucursal.f_bol_sucursalEsEmpresaPropia(l_intV_sucursales(0), c_str_eid))
    End Sub

    <Fact>
    Public Sub TER_6_terceroYSucursalesDelClienteAutenticado()
        Dim l_str_eid As String = "A" & f_str_marca().Substring(0, 8)
        ' A profile for clients. The client user gets it, while the internal user has profile 2.
        Dim l_obj_perfil As New seg_perfil(1)
        l_obj_perfil.a_bol_paraCliente = True
        Assert.Equal("", l_obj_perfil.f_strInsertar(c_str_uid, l_str_eid))
        Dim l_int_cliente As Integer = f_int_usuario("c" & l_str_eid, l_obj_perfil.a_int_id, l_str_eid)
        Dim l_int_interno As Integer = f_int_usuario("i" & l_str_eid, 2, l_str_eid)
        Dim l_int_tercero As Integer = f_int_tercero("Cliente " & l_str_eid)
        Dim l_intV_sucursales() As Integer = {f_int_sucursal(l_int_tercero, "S1"), f_int_sucursal(l_int_tercero, "S2")}
        Dim l_int_contacto As Integer = f_int_contacto(l_int_tercero, l_int_cliente, "Cliente")
        f_int_contacto(l_int_tercero, l_int_interno, "Interno")
        For Each l_int_sucursal As Integer In l_intV_sucursales
            ' Both branches are tied to the client's contact, and those ties are what give the
            ' branch filters below.
            tablas.f_dtt_ejecutarcomando("insert into ter_contacto_sucursal (eid, id_contacto, id_sucursal, active) values ('01', " & l_int_contacto & ", " & l_int_sucursal & ", 1)")
        Next

        ' Only the user with the client profile resolves to a tercero. The internal user gets 0
        ' and no branch filter.
        Assert.Equal(l_int_tercero, Perfil.f_int_terceroAutenticado(l_int_cliente.ToString, ""))
        Assert.Equal(0, Perfil.f_int_terceroAutenticado(l_int_interno.ToString, ""))
        Assert.Equal(l_int_tercero, Seguridad.f_int_terceroClienteAutenticado(l_int_cliente, ""))
        Assert.Equal(0, Seguridad.f_int_terceroClienteAutenticado(l_int_interno, ""))
        Dim l_str_lista As String = String.Join(",", l_intV_sucursales)
        Assert.Equal(" id_sucursal in (" & l_str_lista & ")", Perfil.f_str_sucursalAutenticado(l_int_cliente.ToString, ""))
        ' With True the filter is on id, for querying ter_sucursal directly, instead of on
        ' id_sucursal.
        Dim l_str_filtro As String = Perfil.f_str_sucursalAutenticado(l_int_cliente.ToString, "", True)
        Assert.Equal(" id in (" & l_str_lista & ")", l_str_filtro)
        Assert.Equal(2, ter_sucursal.f_dttter_sucursales(l_str_filtro, "", "id", "").Rows.Count)
        Assert.Equal("", Perfil.f_str_sucursalAutenticado(l_int_interno.ToString, ""))
        Assert.True(Perfil.f_bool_esCliente(l_obj_perfil.a_int_id, l_str_eid))
        Assert.False(Perfil.f_bool_esProveedor(l_obj_perfil.a_int_id, l_str_eid))
    End Sub
    <Fact>
    Public Sub TAX_1_clasificacionEnLaTaxonomia()
        Dim l_str_eid As String = "X" & f_str_marca().Substring(0, 8)
        ' Inserts a taxonomy level: its name, source table, display column, filter, parent level
        ' and equipment flag.
        Dim l_fun_nivel As Func(Of String, String, String, String, Integer, Boolean, Integer) =
            Function(n, t, c, f, p, e) CInt(tablas.f_dtt_ejecutarcomando("insert into tax_nivelTax (eid, nivelTax, tabla, columnaPrincipal, filtro, id_nivelTax, esEquipo, active) values ('" &
                                                                        l_str_eid & "', '" & n & "', '" & t & "', '" & c & "', '" & f & "', " & p & ", " & If(e, 1, 0) & ", 1); select last_insert_id() as id").Rows(0)("id"))
        Dim l_int_n1 As Integer = l_fun_nivel("Familia", "gen_familia", "familia", "", 0, False)
        ' A filter refers to the individual chosen on a parent level as [n<level id>]. That
        ' placeholder is replaced once the level above is chosen.
        Dim l_int_n2 As Integer = l_fun_nivel("Modelo", "cat_catalogo.equipo", "[catalogo.equipo]", "id_familia=[n" & l_int_n1 & "]", l_int_n1, False)
        Dim l_int_n3 As Integer = l_fun_nivel("Equipo", "equ_equipo", "equipo", "[id_catalogo.equipo]=[n" & l_int_n2 & "]", l_int_n2, True)
        Dim l_intV_familias() As Integer = {"Bombas", "Motores"}.Select(Function(n) CInt(tablas.f_dtt_ejecutarcomando("insert into gen_familia (eid, familia, active) values ('" & l_str_eid & "', '" & n & "', 1); select last_insert_id() as id").Rows(0)("id"))).ToArray()
        ' Models 0 and 1 belong to the first family and model 2 to the second. Select's index
        ' names them.
        Dim l_intV_modelos() As Integer = {0, 0, 1}.Select(Function(f, i)
                                                                Dim l_obj As New cat_catalogo_equipo(1)
                                                                l_obj.a_str_catalogo_equipo = "Modelo " & i
                                                                l_obj.a_int_id_familia = l_intV_familias(f)
                                                                Assert.Equal("", l_obj.f_strInsertar(c_str_uid, l_str_eid))
                                                                Return l_obj.a_int_id
                                                            End Function).ToArray()
        ' Both pieces of equipment belong to model 0.
        Dim l_intV_equipos() As Integer = {0, 0}.Select(Function(m, i)
                                                             Dim l_obj As New equ_equipo(1)
                                                             l_obj.a_str_equipo = "Equipo " & i
                                                             l_obj.a_int_id_catalogo_equipo = l_intV_modelos(m)
                                                             Assert.Equal("", l_obj.f_strInsertar(c_str_uid, l_str_eid))
                                                             Return l_obj.a_int_id
                                                         End Function).ToArray()
        Dim l_obj_taxonomia As New Taxonomia()
        Dim l_fun_ids As Func(Of DataTable, String) = Function(d) String.Join(",", d.Rows.Cast(Of DataRow).Select(Function(r) r("id").ToString & ":" & r("nombre").ToString))

        ' Los niveles en cascada y los individuos de cada nivel según lo escogido arriba.
        Assert.Equal({"Familia", "Modelo", "Equipo"}, l_obj_taxonomia.f_dtt_nivelesTaxonomia(l_str_eid).Rows.Cast(Of DataRow).Select(Function(r) r("nivelTax").ToString).ToArray())
        ' An empty selection returns the individuals of the first level, each as id:nombre.
        Assert.Equal(l_intV_familias(0) & ":Bombas," & l_intV_familias(1) & ":Motores", l_fun_ids(l_obj_taxonomia.f_dtt_retornarDatosNivel("", l_str_eid)))
        ' A selection is a chain of "level,individual" pairs joined by "|", starting from the
        ' "0,0" root pair.
        Dim l_str_valor As String = "0,0|" & l_int_n1 & "," & l_intV_familias(0)
        Dim l_dtt As DataTable = l_obj_taxonomia.f_dtt_retornarDatosNivel(l_str_valor, l_str_eid)
        Assert.Equal(l_intV_modelos(0) & ":Modelo 0," & l_intV_modelos(1) & ":Modelo 1", l_fun_ids(l_dtt))
        Assert.Equal(l_int_n2, CInt(l_dtt.Rows(0)("nivelTaxonomia")))
        l_str_valor &= "|" & l_int_n2 & "," & l_intV_modelos(0)
        Assert.Equal(l_intV_equipos(0) & ":Equipo 0," & l_intV_equipos(1) & ":Equipo 1", l_fun_ids(l_obj_taxonomia.f_dtt_retornarDatosNivel(l_str_valor, l_str_eid)))
        ' The label joins the names of the chosen individuals with "_".
        Assert.Equal("Bombas_Modelo 0_Equipo 1", l_obj_taxonomia.f_str_retornarEtiquetaNivel(l_str_valor & "|" & l_int_n3 & "," & l_intV_equipos(1), 1, l_str_eid))

        ' Guardar, leer, cambiar y borrar la clasificación de un documento.
        Dim l_int_documento As Integer = f_int_documento(enu_tipoDocumento.ot, 21)
        Dim l_str_primera As String = l_str_valor & "|" & l_int_n3 & "," & l_intV_equipos(0)
        Assert.Equal("", l_obj_taxonomia.f_str_guardarTaxonomia(l_str_primera, "doc_documento", l_int_documento, 1, c_str_uid, l_str_eid))
        Assert.Equal(l_str_primera, l_obj_taxonomia.f_str_devolverTaxonomia("doc_documento", l_int_documento, l_str_eid))
        ' Saving writes one active row per level, with orden 1, 2 and 3.
        Assert.Equal("1,2,3", String.Join(",", tax_objetoTax.f_dtttax_objetoTaxes("active=1 and idTablaTax=" & l_int_documento, "orden", "orden", l_str_eid).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Dim l_str_segunda As String = l_str_valor & "|" & l_int_n3 & "," & l_intV_equipos(1)
        Assert.Equal("", l_obj_taxonomia.f_str_guardarTaxonomia(l_str_segunda, "doc_documento", l_int_documento, 1, c_str_uid, l_str_eid))
        Assert.Equal(l_str_segunda, l_obj_taxonomia.f_str_devolverTaxonomia("doc_documento", l_int_documento, l_str_eid))
        Assert.Equal("", l_obj_taxonomia.f_str_guardarTaxonomia(l_str_segunda, "doc_documento", l_int_documento, 1, c_str_uid, l_str_eid))
        ' The first save writes 3 rows and the change writes 3 more. Saving the same chain again
        ' adds none, so 3 + 3 + 0 = 6 in total, active or not.
        Assert.Equal(6, tax_objetoTax.f_dtttax_objetoTaxes("idTablaTax=" & l_int_documento, "", "id", l_str_eid).Rows.Count)
        Assert.Equal("", l_obj_taxonomia.f_str_borrarTaxonomiaActual("doc_documento", l_int_documento, 1, l_str_eid))
        ' After the current taxonomy is deleted, only the root pair is returned.
        Assert.Equal("0,0", l_obj_taxonomia.f_str_devolverTaxonomia("doc_documento", l_int_documento, l_str_eid))

        ' La sugerida sube desde el equipo por los filtros de cada nivel; sin modelo no hay cadena.
        Assert.Equal("0,0|" & l_int_n1 & "," & l_intV_familias(0) & "|" & l_int_n2 & "," & l_intV_modelos(0) & "|" & l_int_n3 & "," & l_intV_equipos(1),
                     l_obj_taxonomia.f_str_retornarTaxonomiaSugerida(l_intV_equipos(1), 1, l_str_eid))
        Dim l_obj_suelto As New equ_equipo(1)
        Assert.Equal("", l_obj_suelto.f_strInsertar(c_str_uid, l_str_eid))
        ' Equipment with no model breaks the chain, so nothing is suggested.
        Assert.Equal("", l_obj_taxonomia.f_str_retornarTaxonomiaSugerida(l_obj_suelto.a_int_id, 1, l_str_eid))
        ' Una etiqueta sin ningún individuo no se puede armar.
        Assert.StartsWith("f_str_retornarEtiquetaNivel : ", Assert.Throws(Of Exception)(Function() l_obj_taxonomia.f_str_retornarEtiquetaNivel("0,0", 1, l_str_eid)).Message)
    End Sub
#End Region
End Class
