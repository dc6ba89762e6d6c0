Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports Microsoft.Practices.EnterpriseLibrary.Security.Cryptography
Imports capadatos
Imports capadatos.samm_datos

Public Class Seguridad

#Region "Definiciones"
    Public a_int_idPerfil As Int32
    Public a_int_idUsuarioAutenticado As Integer

    Private m_dtv_permisosPerfil As System.Data.DataView = Nothing
    Private m_strV_keys As String(,)
    Private Const m_str_licenciaBasica As String = "0000-0000-0000-0000-0000"
    Private Const m_str_BDpruebas As String = "sw_pruebas"
    Private Const m_int_longitudClaveCifrado As Integer = 24
    'Parámetros encriptación
    Public ReadOnly Property a_int_longitudClaveCifrado() As Integer
        Get
            Return m_int_longitudClaveCifrado
        End Get
    End Property
    'Licencia de demostración
    Public ReadOnly Property a_str_licenciaBasica() As String
        Get
            Return m_str_licenciaBasica
        End Get
    End Property

    'Base datos pruebas
    Public ReadOnly Property a_str_BDpruebas() As String
        Get
            Return m_str_BDpruebas
        End Get
    End Property

    Public Structure est_VariablesAutenticacion
        Public bln_autenticado As Boolean
        Public bln_empresaErronea As Boolean
        Public bln_loginExiste As Boolean
        Public bln_cambiarClave As Boolean
        Public bln_accesoActivo As Boolean
        Public bln_licenciaActiva As Boolean
        Public bln_sesionActiva As Boolean
        Public int_id_usuario As Int32
        Public int_id_perfil As Int32
        Public int_id_sesion As Int32
        Public bln_maxUsuarios As Boolean
    End Structure
#End Region

#Region "constructores"
    Public Sub New()
    End Sub

    Public Sub New(ByVal p_int_id_perfil As Int32, ByVal p_dtt_permisos As DataTable)
        a_int_idPerfil = p_int_id_perfil
        m_dtv_permisosPerfil = New DataView(p_dtt_permisos)
    End Sub
#End Region

#Region "Encriptación Parámetros"
    ''' <summary>
    ''' Retorna parámetro encriptado
    ''' </summary>
    ''' <param name="p_enu_clave">Clave</param>
    ''' <param name="p_str_licencia">Número de licencia</param>
    ''' <returns>String</returns>
    ''' <remarks>Encriptado con TripleDES con la Licencia activa</remarks>
    Public Function f_str_valorConfiguracion(ByVal p_enu_clave As enu_claveConfiguracion, ByVal p_str_licencia As String) As String
        Dim int_contador As Int32
        Dim bol_existeClave As Boolean = False
        int_contador = 0
        Dim str_valor As String = ""

        If m_strV_keys Is Nothing Then
            m_strV_keys = Idae.f_strV_getKeys
        End If

        While Not bol_existeClave And int_contador < m_strV_keys.Length / 2
            If Cryptographer.CompareHash("SHA1Managed", p_enu_clave.ToString, m_strV_keys(0, int_contador)) Then
                bol_existeClave = True
                str_valor = f_str_decriptar(m_strV_keys(1, int_contador), p_str_licencia)
            End If
            int_contador += 1
        End While
        Return str_valor
    End Function

    ''' <summary>
    ''' Guarda parámetro encriptado
    ''' </summary>
    ''' <param name="p_enu_clave">Nombre de la clave</param>
    ''' <param name="p_str_valor">Valor de la clave</param>
    ''' <param name="p_str_licencia">Licencia</param>
    ''' <returns>Cadena vacía si la operación es exitosa, se retorna mensaje de error si la inserción al repositorio de auditoría fracasa</returns>
    Public Function f_str_guardarValorConfiguracion(ByVal p_enu_clave As enu_claveConfiguracion, ByVal p_str_valor As String, ByVal p_str_licencia As String) As String
        Dim int_contador As Int32 = 0
        Dim str_clave As String = ""
        Dim str_valorEncriptado As String = f_str_encriptar(p_str_valor, p_str_licencia)
        Dim str_hashClave As String = ""

        If m_strV_keys Is Nothing Then
            m_strV_keys = Idae.f_strV_getKeys
        End If

        While str_hashClave = "" And int_contador < m_strV_keys.Length / 2
            If Cryptographer.CompareHash("SHA1Managed", p_enu_clave.ToString, m_strV_keys(0, int_contador)) Then
                str_hashClave = m_strV_keys(0, int_contador)
            End If
            int_contador += 1
        End While

        Return Idae.f_str_guardarValor(str_hashClave, str_valorEncriptado, Me.a_int_idUsuarioAutenticado)
    End Function

#End Region

#Region "Utilidades"
    ''' <summary>
    ''' Retorna la sentencia SQL asegurada
    ''' </summary>
    ''' <param name="inputSQL">Sentencia por asegurar</param>
    ''' <returns>Sentencia asegurada</returns>
    ''' <history>
    '''    14-Aug-09 
    ''' </history>
    Public Shared Function f_str_AsegurarSQL(ByVal inputSQL As String, ByVal p_bol_permitirPorcentaje As Boolean, Optional ByVal p_enu_consulta As enu_tipoConsulta = enu_tipoConsulta.selected) As String
        Dim str_sql As String = inputSQL

        str_sql = inputSQL.Replace("'", "''")
        str_sql = str_sql.Replace("[", "[[]")
        If p_enu_consulta = enu_tipoConsulta.selected Then
            str_sql = str_sql.Replace("_", "[_]")
        End If
        If Not p_bol_permitirPorcentaje Then
            str_sql = str_sql.Replace("%", "[%]")
        End If
        Return str_sql
    End Function

    ''' <summary>
    ''' Devuelve la expresión regular para evaluar la seguridad de la clave
    ''' </summary>
    ''' <param name="p_str_eid">Id. empresa activa</param>
    ''' <returns>String Expresión regular</returns>
    Public Shared Function f_str_expresionRegularClaveSegura(ByVal p_str_eid As String) As String
        Dim str_expresionRegular As String = ""

        If Aplicacion.f_str_parametroGeneral("claveExigeMayusculas", "seguridad", p_str_eid) > "0" Then
            str_expresionRegular += "(?!^[a-z0-9\W]*$)"
        End If
        If Aplicacion.f_str_parametroGeneral("claveExigeNumeros", "seguridad", p_str_eid) > "0" Then
            str_expresionRegular += "(?!^[a-zA-Z\W]*$)"
        End If
        If Aplicacion.f_str_parametroGeneral("claveExigeSimbolos", "seguridad", p_str_eid) > "0" Then
            str_expresionRegular += "(?!^[a-zA-Z0-9]*$)"
        End If
        If str_expresionRegular = "" Then
            str_expresionRegular = ".{" & Aplicacion.f_str_parametroGeneral("claveLongitudMinima", "seguridad", p_str_eid) & ",}"

        Else
            str_expresionRegular += "^([a-zA-Z0-9\W]" & "{" & Aplicacion.f_str_parametroGeneral("claveLongitudMinima", "seguridad", p_str_eid) & ",})$"
        End If
        Return str_expresionRegular
    End Function

    Private Shared Function f_bol_cambiarClave(ByVal p_dat_fechaUltimoCambio As Date, ByVal p_str_eidActual As String) As Boolean
        Dim bol_cambiarClave As Boolean = False

        Dim dtt_configuracion As DataTable = capadatos.samm_datos.gen_config.f_dttgen_configes("modulo='seguridad' and config='claveDiasExpiracion'", "", "", p_str_eidActual)

        If dtt_configuracion.Rows.Count > 0 Then
            If dtt_configuracion.Rows(0).Item("valor") = "-1" Then
                Return False
            End If
            If Now > p_dat_fechaUltimoCambio.AddDays(CInt(dtt_configuracion.Rows(0).Item("valor")) - 5) Then
                bol_cambiarClave = True
            End If
        End If
        Return bol_cambiarClave
    End Function
#End Region

#Region "Autenticación"
    ''' <summary>
    ''' Autenticar al usuario
    ''' </summary>
    ''' <param name="p_str_login">Login del usuario</param>
    ''' <param name="p_str_clave">Clave del usuario</param>
    ''' <param name="p_str_empresa">Id de la empresas</param>
    ''' <param name="p_int_numeroUsuarios">Número de usuarios total que tiene licencia</param>
    ''' <param name="p_str_licencia">Número de licencia en uso activa</param>
    ''' <param name="p_str_licenciaPRUEBAS">Licencia de la BDs de pruebas en uso activa</param>
    ''' <param name="p_bol_evaluaClave">Evaluar la contraseña</param>
    Public Function f_est_validarUsuario(ByVal p_str_login As String, ByVal p_str_clave As String, ByVal p_str_empresa As String, ByVal p_int_numeroUsuarios As Int32, ByVal p_str_licencia As String, ByVal p_str_licenciaPRUEBAS As String, ByVal p_str_eidActual As String, ByVal p_str_sesion As String, Optional ByVal p_bol_evaluaClave As Boolean = True, Optional ByRef p_str_problemaLicencia As String = "") As est_VariablesAutenticacion

        Dim dtt_usuario As DataTable
        Dim str_clave As String = ""
        Dim int_idPerfil As Int32 = 0
        Dim int_idUsuario As Int32 = 0
        Dim bol_usuarioAutenticado As Boolean = False
        Dim int_idTercero As Int32 = Perfil.f_int_terceroAutenticado(int_idPerfil, p_str_eidActual)
        Dim bol_EsCliente As Boolean = bol_EsCliente

        Dim VariablesAutenticacionLocal As New est_VariablesAutenticacion
        VariablesAutenticacionLocal.bln_accesoActivo = True
        VariablesAutenticacionLocal.bln_loginExiste = True
        VariablesAutenticacionLocal.bln_autenticado = False

        dtt_usuario = capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("usuario='" & f_str_AsegurarSQL(p_str_login, False, enu_tipoConsulta.selected) & "'", "", "", "")

        If dtt_usuario.Rows.Count > 0 Then
            int_idPerfil = dtt_usuario.Rows(0).Item("id_perfil")
        End If

        If int_idPerfil = 1 Then
            VariablesAutenticacionLocal.bln_licenciaActiva = True
        Else
            VariablesAutenticacionLocal.bln_licenciaActiva = f_bol_validarLicencia(p_int_numeroUsuarios, p_str_licencia, p_str_problemaLicencia)
        End If

        If VariablesAutenticacionLocal.bln_licenciaActiva Then

            If dtt_usuario.Rows.Count > 0 Then

                VariablesAutenticacionLocal.bln_loginExiste = True

                str_clave = dtt_usuario.Rows(0).Item("clave")
                int_idPerfil = dtt_usuario.Rows(0).Item("id_perfil")
                int_idUsuario = dtt_usuario.Rows(0).Item("id")
                VariablesAutenticacionLocal.int_id_usuario = int_idUsuario

                Dim obj_usuario As New seg_usuario(int_idUsuario, int_idUsuario)

                If int_idPerfil = 1 Then
                    'Si es superadministrador, verificar que ese usuario específico sea parte de los super administradores
                    If Not f_bol_usuarioEsSuperAdministrador(int_idUsuario, p_str_eidActual, p_str_licencia) Then
                        Return VariablesAutenticacionLocal
                    End If
                Else
                    If bol_EsCliente = True Then
                        If int_idTercero = 0 Then
                            Return VariablesAutenticacionLocal
                        End If
                    End If
                End If

                If str_clave <> "" Then
                    If p_bol_evaluaClave Then
                        Try
                            bol_usuarioAutenticado = Cryptographer.CompareHash("SHA1Managed", p_str_clave, str_clave)
                        Catch ex As Exception
                            'Si la clave no se encuentra codificada en SHA1, por defecto se deja en false
                            bol_usuarioAutenticado = False
                            VariablesAutenticacionLocal.bln_accesoActivo = False
                        End Try

                        If Not bol_usuarioAutenticado Then
                            VariablesAutenticacionLocal.bln_maxUsuarios = False
                        End If
                    Else
                        bol_usuarioAutenticado = True
                        VariablesAutenticacionLocal.bln_maxUsuarios = True
                    End If

                    If bol_usuarioAutenticado Then

                        VariablesAutenticacionLocal.bln_maxUsuarios = f_bol_usuariosActivosXlicencia(int_idUsuario, p_str_eidActual, p_str_licenciaPRUEBAS, p_str_licencia)
                        If p_str_empresa = "" Or p_str_empresa = dtt_usuario.Rows(0).Item("eid").ToString Then
                            If dtt_usuario.Rows(0).Item("accesoActivo") = True Then
                                VariablesAutenticacionLocal.bln_accesoActivo = True

                                If Not VariablesAutenticacionLocal.bln_maxUsuarios Then

                                    'Si el acceso está activo y el total de usuarios activos para la empresa actual, 
                                    'es menor que el total de usuarios por empresa, se validan las cuentas.
                                    obj_usuario.a_int_intentosFallidos = 0
                                    obj_usuario.a_int_numeroIngresos = obj_usuario.a_int_numeroIngresos + 1
                                    obj_usuario.a_dat_fechaUltimoIngreso_fh = Now
                                    If Not obj_usuario.a_bol_cambiarClave Then
                                        obj_usuario.a_bol_cambiarClave = f_bol_cambiarClave(obj_usuario.a_dat_fechaUltimoCambioClave_fh, p_str_eidActual)
                                    End If

                                    Dim str_sesionYaExistente As String = f_str_usuarioYaEstaLogeado(obj_usuario, p_str_eidActual, "01", "sesion")

                                    If str_sesionYaExistente = "" Or p_str_sesion <> str_sesionYaExistente Then
                                        'Esta operación arroja una excepción cuando ya hay una sesión creada.
                                        Dim obj_sesion As New seg_sesion(obj_usuario.a_int_id, obj_usuario.a_int_id)
                                        obj_sesion.a_str_sesion = p_str_sesion
                                        obj_sesion.f_strInsertar(p_str_licencia, p_str_eidActual)

                                        VariablesAutenticacionLocal.bln_sesionActiva = If(str_sesionYaExistente = "", False, True)

                                        VariablesAutenticacionLocal.bln_cambiarClave = obj_usuario.a_bol_cambiarClave
                                        VariablesAutenticacionLocal.bln_autenticado = If(str_sesionYaExistente = "", True, False)
                                        VariablesAutenticacionLocal.int_id_perfil = int_idPerfil
                                        VariablesAutenticacionLocal.int_id_sesion = obj_sesion.a_int_id
                                        VariablesAutenticacionLocal.int_id_usuario = int_idUsuario
                                    Else
                                        VariablesAutenticacionLocal.bln_sesionActiva = True

                                        If p_str_sesion = str_sesionYaExistente Then
                                            VariablesAutenticacionLocal.bln_cambiarClave = obj_usuario.a_bol_cambiarClave
                                            VariablesAutenticacionLocal.bln_autenticado = If(str_sesionYaExistente = "", True, False)
                                            VariablesAutenticacionLocal.int_id_perfil = int_idPerfil
                                            VariablesAutenticacionLocal.int_id_sesion = CInt(f_str_usuarioYaEstaLogeado(obj_usuario, p_str_eidActual, "01", "id"))
                                            VariablesAutenticacionLocal.int_id_usuario = int_idUsuario
                                            VariablesAutenticacionLocal.bln_autenticado = True
                                        End If

                                    End If

                                End If
                            Else
                                VariablesAutenticacionLocal.bln_accesoActivo = False
                            End If
                        Else
                            VariablesAutenticacionLocal.bln_empresaErronea = True
                        End If
                    Else
                    End If
                Else
                    'Si no hay una clave asociada, el login simplemente no puede autenticarse.
                    VariablesAutenticacionLocal.bln_accesoActivo = False
                End If

                If Not VariablesAutenticacionLocal.bln_autenticado Then
                    obj_usuario.a_int_intentosFallidos = obj_usuario.a_int_intentosFallidos + 1
                    obj_usuario.a_dat_fechaIntentoFallido_fh = Now.ToShortDateString
                End If

                Dim str_ResultadoActualizacion As String = obj_usuario.f_strActualizar

                If str_ResultadoActualizacion <> "" Then
                    Throw New Exception(str_ResultadoActualizacion)
                End If

            Else
                VariablesAutenticacionLocal.bln_loginExiste = False
            End If
        End If

        Return VariablesAutenticacionLocal

    End Function

    Private Function f_bol_validarLicencia(ByVal p_int_usuariosEnUso As Int32, ByVal p_str_licencia As String, ByRef p_str_errorConexionWS As String)

        ' La licencia tiene la siguiente forma:
        '           nit-empresa + modulos_usuarios_documentos + clave_autenticacion. 

        Dim bol_licenciaActiva As Boolean = True
        Dim str_copiaValidada As String = f_str_valorConfiguracion(enu_claveConfiguracion.copiaValidada, p_str_licencia) '05/06/2010 (maximoUsuarios, modulos, copia validada)

        If CDate(f_str_valorConfiguracion(enu_claveConfiguracion.fechaExpiracion, p_str_licencia)) < Now Then
            If CDbl(f_str_valorConfiguracion(enu_claveConfiguracion.modoLicencia, p_str_licencia)) = 2 Then
                If CInt(f_str_valorConfiguracion(enu_claveConfiguracion.minutosConsumidos, p_str_licencia)) > CInt(f_str_valorConfiguracion(enu_claveConfiguracion.maximoMinutos, p_str_licencia)) Then
                    bol_licenciaActiva = False
                End If
            ElseIf CDbl(f_str_valorConfiguracion(enu_claveConfiguracion.modoLicencia, p_str_licencia)) = 1 Then
                If CInt(f_str_valorConfiguracion(enu_claveConfiguracion.maximoUsuarios, p_str_licencia)) < p_int_usuariosEnUso Then
                    bol_licenciaActiva = False
                End If
            End If
        End If

        bol_licenciaActiva = bol_licenciaActiva And IsDate(str_copiaValidada)

        If bol_licenciaActiva Then

            'Traer los días vigentes. Dependiendo del tipo de licencia pueden variar
            Dim dat_copiaValidada As Date = CDate(str_copiaValidada)
            If p_str_licencia = m_str_licenciaBasica Then
                dat_copiaValidada = dat_copiaValidada.AddDays(2)
            Else
                dat_copiaValidada = dat_copiaValidada.AddDays(90)
            End If

            'Evaluar si está vencida la copia
            If Now > dat_copiaValidada Then
                Try
                    Dim obj_wsSamm As New ws_samm.ws_samm
                    obj_wsSamm.Proxy = f_obj_infoProxy()
                    bol_licenciaActiva = obj_wsSamm.f_bol_evaluarLicencia(f_strV_parametrosAenviar(p_str_licencia))
                Catch ex As Exception
                    bol_licenciaActiva = False
                    If IsNothing(ex.InnerException) Then
                        p_str_errorConexionWS = ex.Message
                    Else
                        p_str_errorConexionWS = ex.Message & " - " & ex.InnerException.Message
                    End If

                End Try

                If bol_licenciaActiva Then
                    'Actualizar la copiavalidada, és decir, que está validada para un tiempo determinado
                    f_str_guardarValorConfiguracion(enu_claveConfiguracion.copiaValidada, Format(Now, "dd/MM/yyyy"), p_str_licencia)
                End If
            End If
        End If

        Return bol_licenciaActiva
    End Function


    ''' <summary>
    ''' Retorna la información general necesaria para ingresar el parámetro proxy
    ''' </summary>
    ''' <returns>WebProxy</returns>
    ''' <remarks>Debe ingresarse el proxy de la siguiente forma: dirección IP|puerto|usuario|clave|dominio </remarks>
    Private Function f_obj_infoProxy() As System.Net.WebProxy
        Dim _obj_infoProxy As System.Net.WebProxy = Nothing
        Dim _str_proxy As String = Aplicacion.f_str_parametroGeneral("proxy", "otros", "")
        Dim _str_separador As String = "|"
        Dim _bol_proxyValido As Boolean
        If _str_proxy = "" OrElse Split(_str_proxy, _str_separador).Length <> 5 Then
            _bol_proxyValido = False
        Else
            _bol_proxyValido = True
        End If

        If _bol_proxyValido Then
            Dim _int_puerto As Integer
            Dim _str_clave, _str_usuario, _str_ip, _str_dominio As String
            _str_ip = _str_proxy.Split(_str_separador)(0)
            _int_puerto = _str_proxy.Split(_str_separador)(1)
            _str_usuario = _str_proxy.Split(_str_separador)(2)
            _str_clave = _str_proxy.Split(_str_separador)(3)
            _str_dominio = _str_proxy.Split(_str_separador)(4)
            _obj_infoProxy = New Net.WebProxy(_str_ip, _int_puerto)
            _obj_infoProxy.Credentials = New System.Net.NetworkCredential(_str_usuario, _str_clave, _str_dominio)
        End If
        Return _obj_infoProxy
    End Function

    Private Function f_strV_parametrosAenviar(ByVal p_str_licencia As String) As String()
        Dim alt_temp As New ArrayList

        alt_temp.Add(New gen_empresa(1, -1).a_str_empresa)
        alt_temp.Add(p_str_licencia)
        alt_temp.Add(f_str_valorConfiguracion(enu_claveConfiguracion.modulos, p_str_licencia))
        alt_temp.Add(f_str_valorConfiguracion(enu_claveConfiguracion.maximoDocumentos, p_str_licencia))
        alt_temp.Add(f_str_valorConfiguracion(enu_claveConfiguracion.maximoSucursales, p_str_licencia))
        alt_temp.Add(f_str_valorConfiguracion(enu_claveConfiguracion.maximoUsuarios, p_str_licencia))
        alt_temp.Add(f_str_valorConfiguracion(enu_claveConfiguracion.maximoEquipos, p_str_licencia))
        alt_temp.Add(f_str_valorConfiguracion(enu_claveConfiguracion.maximoMinutos, p_str_licencia))
        alt_temp.Add(p_str_licencia)

        Return CType(alt_temp.ToArray(GetType(System.String)), System.String())
    End Function

    Public Shared Function f_str_GenerarClave(Optional ByVal p_int_longitud As Integer = 7) As String
        Dim str_caracteres() As Char = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789".ToCharArray()
        Dim generador As New RNGCryptoServiceProvider()
        Dim bytV_aleatorio(3) As Byte
        Dim constructorClave As New StringBuilder
        Dim i As Integer = 0
        While i < p_int_longitud
            generador.GetBytes(bytV_aleatorio)
            constructorClave.Append(str_caracteres(CInt(BitConverter.ToUInt32(bytV_aleatorio, 0) Mod CUInt(str_caracteres.Length))))
            i += 1
        End While
        generador.Dispose()
        Return constructorClave.ToString
    End Function
#End Region

#Region "Encriptación"
    ''' <summary>
    ''' Devuelve cadena encriptada con TripleDES
    ''' </summary>
    ''' <param name="text">Dato original</param>
    ''' <returns>Cadena tipo string encriptada en base64</returns>
    Public Function f_str_encriptar(ByVal text As String, Optional ByVal p_licencia As String = Nothing) As String

        Dim str_clave2 As String = p_licencia

        Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim hashmd5 As New System.Security.Cryptography.MD5CryptoServiceProvider

        'Asignamos la clave primaria (clave MD5)
        des.Key = hashmd5.ComputeHash(System.Text.ASCIIEncoding.ASCII.GetBytes(str_clave2))
        'Asignamos la secuencia de cifrado (sin encadenamiento)
        des.Mode = System.Security.Cryptography.CipherMode.ECB
        Dim encrypter As ICryptoTransform = des.CreateEncryptor()
        ' Do encryption
        Dim buffer As Byte()
        buffer = System.Text.ASCIIEncoding.ASCII.GetBytes(text)

        Dim encryptedData As String = System.Convert.ToBase64String(encrypter.TransformFinalBlock(buffer, 0, buffer.Length))
        'Retornamos el resultado
        Return encryptedData

    End Function
    Public Function f_str_decriptar(ByVal text As String, ByVal p_licencia As String) As String
        Dim str_clave As String = p_licencia

        ' Create a new TripleDES service provider
        Dim tdes_Provider As New TripleDESCryptoServiceProvider()

        ' The ICryptoTransform interface uses the TripleDES
        ' crypto provider along with encryption key and init vector
        ' information
        Dim cryptoTransform As ICryptoTransform

        ' Declare a new MD5CryptoServiceProvider to generate Hash value
        Dim hash_md5 As New MD5CryptoServiceProvider()

        ' Populate the encryption key
        tdes_Provider.Key = hash_md5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(p_licencia))

        ' Set the mode and get the decrypter
        tdes_Provider.Mode = CipherMode.ECB
        cryptoTransform = tdes_Provider.CreateDecryptor()

        ' Convert string to bytes for decode
        Dim inputBuffer As Byte() = Convert.FromBase64String(text)

        ' Transform back to string before returning
        Dim str_resultado As String = ASCIIEncoding.ASCII.GetString(cryptoTransform.TransformFinalBlock(inputBuffer, 0, inputBuffer.Length))
        Return str_resultado
    End Function
#End Region

#Region "Sesiones"
    ''' <summary>
    ''' Cierra las sesiones inactivas del proyecto y devuelve el número de sesiones cerradas
    ''' </summary>
    ''' <param name="p_str_licencia">Licencia activa para la empresa</param>
    ''' <param name="p_str_eid">Id. empresa activa</param>
    ''' <returns>Int32 sesiones cerradas</returns>
    Public Function f_int_cerrarSesionUsuarios(ByVal p_str_licencia As String, ByVal p_str_eid As String) As Int32
        Dim int_minutos As Int32
        Dim int_usuarios As Int32

        seg_sesion.f_str_cerrarSesiones(CInt(Aplicacion.f_str_parametroGeneral(enu_config.minutosSesion.ToString, "seguridad", p_str_eid)), int_usuarios, int_minutos)

        f_str_guardarValorConfiguracion(enu_claveConfiguracion.minutosConsumidos, CStr(CDbl(f_str_valorConfiguracion(enu_claveConfiguracion.minutosConsumidos, p_str_licencia)) + int_minutos), p_str_licencia)
        Return int_usuarios
    End Function

    Public Shared Function f_str_encSerial(ByVal p_str_texto As String, ByVal p_str_llave As String) As String
        Dim tdes_Provider As New TripleDESCryptoServiceProvider()

        ' The ICryptoTransform interface uses the TripleDES
        ' crypto provider along with encryption key and init vector
        ' information
        Dim cryptoTransform As ICryptoTransform

        ' Declare a new MD5CryptoServiceProvider to generate Hash value
        Dim hash_md5 As New MD5CryptoServiceProvider()

        ' Populate the encryption key
        tdes_Provider.Key = hash_md5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(p_str_llave))

        ' Set the mode and get the encrypter
        tdes_Provider.Mode = CipherMode.ECB
        cryptoTransform = tdes_Provider.CreateEncryptor()

        ' Convert string to bytes for encode
        Dim inputBuffer As Byte() = ASCIIEncoding.ASCII.GetBytes(p_str_texto)
        Dim encryptedData As String = System.Convert.ToBase64String(cryptoTransform.TransformFinalBlock(inputBuffer, 0, inputBuffer.Length))

        Return encryptedData
    End Function

    ''' <summary>
    ''' Devuelve el número de super administradores del sistema
    ''' </summary>
    ''' <param name="p_str_eid">Id. empresa activa</param>
    ''' <returns>Número de super administradores</returns>
    Public Shared Function f_int_numerodeSuperAdministradores(ByVal p_str_eid As String) As Int32
        Dim dtt_superAdministradores As System.Data.DataTable
        dtt_superAdministradores = capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("id_perfil=" & CInt(1), "count(id)", "count(id) as numero", p_str_eid)
        If dtt_superAdministradores.Rows.Count > 0 Then
            Return CInt(dtt_superAdministradores.Rows(0).Item("numero"))
        Else : Return Nothing
        End If
    End Function


    Public Function f_str_keySuperAdministrador(ByRef p_obj_usuario As capadatos.samm_datos.seg_usuario, ByVal p_int_perfilAnterior As Int32, ByVal p_bol_eliminando As Boolean, ByVal p_str_licencia As String) As String
        Dim str_strError As String = ""
        If p_int_perfilAnterior <> p_obj_usuario.a_int_id_perfil Then

            If p_int_perfilAnterior = 1 Then
                str_strError = f_str_quitarKeySuperAdministrador(enu_claveConfiguracion.superadministradores, p_obj_usuario.a_int_id, p_str_licencia)
            End If

            If p_obj_usuario.a_int_id_perfil = 1 Then
                str_strError = f_str_agregarKeySuperAdministrador(enu_claveConfiguracion.superadministradores, p_obj_usuario.a_int_id, p_str_licencia)
            End If

        Else
            If p_bol_eliminando Then
                str_strError = f_str_quitarKeySuperAdministrador(enu_claveConfiguracion.superadministradores, p_obj_usuario.a_int_id, p_str_licencia)
            End If
        End If

        Return str_strError
    End Function

    Private Function f_str_quitarKeySuperAdministrador(ByVal p_enu_clave As enu_claveConfiguracion, ByVal p_int_idUsuario As Int32, ByVal p_str_licencia As String) As String

        Idae.f_strV_getKeys()

        Dim int_contador As Int32

        Dim str_valor As String = ""
        Dim str_hashClave As String = ""

        If m_strV_keys Is Nothing Then
            m_strV_keys = Idae.f_strV_getKeys
        End If

        While str_hashClave = "" And int_contador < m_strV_keys.Length / 2
            If Cryptographer.CompareHash("SHA1Managed", p_enu_clave.ToString, m_strV_keys(0, int_contador)) Then
                str_valor = m_strV_keys(1, int_contador)
                str_hashClave = m_strV_keys(0, int_contador)
            End If
            int_contador += 1
        End While

        Dim str_VectorSuperAdministradores As String = f_str_decriptar(str_valor, p_str_licencia)
        Dim str_newVectorSuperAdministradores As String = ""

        Dim aryCodigos() As String = str_VectorSuperAdministradores.Split(","c)

        Dim str_codigoUsuario As String

        For int_contador = 0 To aryCodigos.Length - 1

            str_codigoUsuario = aryCodigos(int_contador)

            If str_codigoUsuario <> p_int_idUsuario Then
                str_newVectorSuperAdministradores = str_newVectorSuperAdministradores & "," & str_codigoUsuario
            End If

        Next

        str_valor = f_str_encriptar(str_newVectorSuperAdministradores.Substring(1), p_str_licencia)

        Return Idae.f_str_guardarValor(str_hashClave, str_valor, Me.a_int_idUsuarioAutenticado)

    End Function

    Private Function f_str_agregarKeySuperAdministrador(ByVal p_enu_clave As enu_claveConfiguracion, ByVal p_int_idUsuario As Int32, ByVal p_str_licencia As String) As String

        If m_strV_keys Is Nothing Then
            m_strV_keys = Idae.f_strV_getKeys
        End If


        Dim int_contador As Int32
        Dim str_valor As String = ""
        Dim str_hashClave As String = ""
        While str_hashClave = "" And int_contador < m_strV_keys.Length / 2
            If Cryptographer.CompareHash("SHA1Managed", p_enu_clave.ToString, m_strV_keys(0, int_contador)) Then
                str_valor = m_strV_keys(1, int_contador)
                str_hashClave = m_strV_keys(0, int_contador)
            End If
            int_contador += 1
        End While

        Dim str_VectorSuperAdministradores As String = f_str_decriptar(str_valor, p_str_licencia)
        str_VectorSuperAdministradores += "," & p_int_idUsuario

        str_valor = f_str_encriptar(str_VectorSuperAdministradores, p_str_licencia)

        Return Idae.f_str_guardarValor(str_hashClave, str_valor, Me.a_int_idUsuarioAutenticado)

    End Function


    Public Function f_bol_usuarioEsSuperAdministrador(ByVal p_int_idUsuario As Int32, ByVal p_str_eid As String, ByVal p_str_uid As String) As Boolean

        'Traer todos los superadministradores existentes
        'de esta traida se tiene dos opciones: ó buscar por el id del workflow de tareas (y averiguar y hacer solo una llamada) 
        'o crear una nueva tabla (genera redundancia con el workflow). Por ahora sigue siendo la opción no tan óptima.

        If m_strV_keys Is Nothing Then
            m_strV_keys = Idae.f_strV_getKeys
        End If

        Dim int_contador As Int32 = 0
        Dim str_valor As String = ""

        While str_valor = "" And int_contador < m_strV_keys.Length / 2
            If Cryptographer.CompareHash("SHA1Managed", enu_claveConfiguracion.superadministradores.ToString, m_strV_keys(0, int_contador)) Then
                str_valor = m_strV_keys(1, int_contador)
            End If
            int_contador = int_contador + 1
        End While

        If str_valor <> "" Then
            Dim str_VectorSuperAdministradores As String = f_str_decriptar(str_valor, p_str_uid)
            Dim aryCodigos() As String = str_VectorSuperAdministradores.Split(","c)
            Dim str_codigoUsuario As String

            For int_indice As Int32 = 0 To aryCodigos.Length - 1
                str_codigoUsuario = aryCodigos(int_indice)

                If str_codigoUsuario = p_int_idUsuario Then
                    'Si el usuario está asociado a la tarea, si puede realizar el cambio de perfil
                    Return True
                End If

            Next
        End If

        Return False

    End Function

    Public Shared Function f_int_terceroClienteAutenticado(ByVal p_int_idUsuario As Int32, ByVal p_str_eid As String) As Int32
        Dim int_idTercero As Int32 = 0
        Dim dtt_contactos As DataTable
        If Perfil.f_bool_esCliente(New seg_usuario(p_int_idUsuario, -1).a_int_id_perfil, p_str_eid) Then
            dtt_contactos = capadatos.samm_datos.ter_contacto.f_dttter_contactos("id_usuario=" & p_int_idUsuario, "", "id_tercero", p_str_eid)
            If dtt_contactos.Rows.Count = 1 Then
                int_idTercero = dtt_contactos.Rows(0).Item("id_tercero")
            End If
        End If
        Return int_idTercero
    End Function

    ''' <summary>
    ''' Traer la sesion de identificador del usuario si ya esta actiba otra
    ''' </summary>
    ''' <param name="p_obj_usuario">Usuario a autenticar</param>
    ''' <param name="p_str_eidConfig">Identificación de la empresa activa para recuperar la configuración</param>
    ''' <param name="p_str_eidSesion">Identificador de la empresa activa para las sesiones</param>
    ''' <param name="p_str_campo">Campo de la sesión que se retorna</param>
    ''' <returns>el valor del campo de la sesion del usuario si esta logeado y vacio cuando no esta logeado</returns>
    Public Shared Function f_str_usuarioYaEstaLogeado(ByVal p_obj_usuario As capadatos.samm_datos.seg_usuario, ByVal p_str_eidConfig As String, ByVal p_str_eidSesion As String, ByVal p_str_campo As String) As String

        Dim dtt_sesiones As DataTable

        dtt_sesiones = seg_sesion.f_dttseg_sesiones("id_usuario_modifico=" & p_obj_usuario.a_int_id & " and sesion <> '" & enu_sesionOK.ok.ToString & "'", "", "id,sesion", p_str_eidSesion)

        If dtt_sesiones.Rows.Count > 0 Then
            Return CStr(dtt_sesiones.Rows(0).Item(p_str_campo))
        Else : Return ""
        End If

    End Function

    ''' <summary>
    ''' Indica cuando un cargo de un usuario es tecnico
    ''' </summary>
    ''' <param name="p_int_idUsuario">Identificador del usuario</param>
    ''' <returns>Boolean True Es tecnico cuando False no lo es</returns>
    Public Shared Function f_bol_esTecnico(ByVal p_int_idUsuario As Int32) As Boolean
        Return f_bol_esTecnico(New capadatos.samm_datos.seg_usuario(p_int_idUsuario, -1))
    End Function

    ''' <summary>
    ''' Indica cuando un cargo de un usuario es tecnico
    ''' </summary>
    ''' <param name="p_obj_usuario">Usuario</param>
    ''' <returns>Boolean True Es tecnico cuando False no lo es</returns>
    Public Shared Function f_bol_esTecnico(ByVal p_obj_usuario As capadatos.samm_datos.seg_usuario) As Boolean
        Dim obj_cargo As New seg_cargo(p_obj_usuario.a_int_id_cargo, -1)
        Return obj_cargo.a_bol_esTecnico
    End Function

    ''' <summary>
    ''' Indica cuando un cargo de un usuario es coordinador
    ''' </summary>
    ''' <param name="p_int_idUsuario">Identificador del usuario</param>
    ''' <returns>Boolean True Es coordinador cuando False no lo es</returns>
    Public Shared Function f_bol_esCoordinador(ByVal p_int_idUsuario As Int32) As Boolean
        Return f_bol_esCoordinador(New capadatos.samm_datos.seg_usuario(p_int_idUsuario, -1))
    End Function

    Public Shared Function f_bol_esComercial(ByVal p_int_idUsuario As Int32) As Boolean
        Return f_bol_esComercial(New capadatos.samm_datos.seg_usuario(p_int_idUsuario, -1))
    End Function

    ''' <summary>
    ''' Indica cuando un cargo de un usuario es coordinador
    ''' </summary>
    ''' <param name="p_obj_usuario">Usuario</param>
    ''' <returns>Boolean True Es coordinador cuando False no lo es</returns>
    Public Shared Function f_bol_esCoordinador(ByVal p_obj_usuario As capadatos.samm_datos.seg_usuario) As Boolean
        Dim obj_cargo As New seg_cargo(p_obj_usuario.a_int_id_cargo, -1)
        Return obj_cargo.a_bol_esCoordinador
    End Function

    ''' <summary>
    ''' Indica cuando un cargo de un usuario es comercial
    ''' </summary>
    ''' <param name="p_obj_usuario">Usuario</param>
    ''' <returns>Boolean True Es comercial cuando False no lo es</returns>
    Public Shared Function f_bol_esComercial(ByVal p_obj_usuario As capadatos.samm_datos.seg_usuario) As Boolean
        Dim obj_cargo As New seg_cargo(p_obj_usuario.a_int_id_cargo, -1)
        Return obj_cargo.a_bol_esComercial
    End Function
#End Region

#Region "Nueva autenticación"
    Public Class RSACrypto

#Region "Declarations"
        Private _sp As System.Security.Cryptography.RSACryptoServiceProvider
#End Region

#Region "re-use Methods..."

        ''' <summary>
        ''' Decomposes the object into its constituent parameters
        ''' </summary>
        Public Function ExportParameters(ByVal includePrivateParameters As Boolean) As System.Security.Cryptography.RSAParameters
            Return _sp.ExportParameters(includePrivateParameters)
        End Function

#End Region

#Region "Methods"

        Public Sub InitCrypto(ByVal keyFileName As String)
            Dim cspParams As System.Security.Cryptography.CspParameters = New System.Security.Cryptography.CspParameters
            cspParams.Flags = System.Security.Cryptography.CspProviderFlags.UseMachineKeyStore

            _sp = New System.Security.Cryptography.RSACryptoServiceProvider(cspParams)

            Dim oKey As String
            Dim sr As StreamReader = New StreamReader(keyFileName)
            oKey = sr.ReadToEnd
            sr.Close()

            _sp.FromXmlString(oKey)
        End Sub

        Public Function Encrypt(ByVal txt As String) As Byte()
            Dim ue As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
            Dim numBytes As Integer = ue.GetByteCount(txt)
            Dim encryptedData As Byte()
            Dim byteArray2Encrypt As Byte() = ue.GetBytes(txt)
            encryptedData = _sp.Encrypt(byteArray2Encrypt, False)
            Return encryptedData
        End Function


        Public Function Decrypt(ByVal txt As Byte()) As Byte()
            Dim decryptedData As Byte() = _sp.Decrypt(txt, False)
            Return decryptedData
        End Function

#End Region

    End Class

    Public Class StringHelper

        Public Shared Function HexStringToBytes(ByVal hex As String) As Byte()
            Dim vals As Byte()
            If hex.Length = 0 Then
                Dim t() As Byte = {0}
                Return t
            Else
                If hex.Length Mod 2 = 1 Then
                    hex = "0" + hex
                End If
                ReDim vals(hex.Length / 2 - 1)
                Dim i As Integer
                For i = 0 To hex.Length / 2 - 1
                    vals(i) = Byte.Parse(hex.Substring(2 * i, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
                Next
                Return vals
            End If
        End Function

        Public Shared Function BytesToHexString(ByVal input As Byte()) As String
            Dim hexString As New StringBuilder(64)
            Dim i As Integer
            For i = 0 To input.Length - 1
                hexString.Append(String.Format("{0:X2}", input(i)))
            Next
            Return hexString.ToString()
        End Function

        Public Shared Function BytesToDecString(ByVal input As Byte()) As String
            Dim decString As New StringBuilder(64)
            Dim i As Integer
            For i = 0 To input.Length - 1
                decString.Append(String.Format(IIf(i = 0, "{0:D3}", "-{0:D3}"), input(i)))
            Next
            Return decString.ToString()
        End Function

        Public Shared Function ASCIIBytesToString(ByVal input As Byte()) As String
            Dim textEncoder As New System.Text.ASCIIEncoding()
            Return textEncoder.GetString(input)
        End Function

        Public Shared Function UTF16BytesToString(ByVal input As Byte()) As String
            Dim textEncoder As New System.Text.UnicodeEncoding()
            Return textEncoder.GetString(input)
        End Function

        Public Shared Function UTF8BytesToString(ByVal input As Byte()) As String
            Dim textEncoder As New System.Text.UTF8Encoding()
            Return textEncoder.GetString(input)
        End Function

        'Base64 Encoding (RFC 3548)
        Public Shared Function ToBase64(ByVal input As Byte()) As String
            Return Convert.ToBase64String(input)
        End Function

        'Base64 Decoding (RFC 3548)
        Public Shared Function FromBase64(ByVal base64 As String) As Byte()
            Return Convert.FromBase64String(base64)
        End Function

    End Class

#End Region

    Public Shared Function f_str_desencriptarLogin(ByRef p_str_usuario As String, ByRef p_str_contrasenia As String, _
                                            ByVal p_rsa As RSACrypto, ByVal p_str_posx As String)
        Dim str_error As String = ""
        Try
            Dim str_pcchar As String = StringHelper.ASCIIBytesToString(p_rsa.Decrypt(StringHelper.HexStringToBytes(p_str_posx)))
            Dim aryCredenciales() As String = str_pcchar.Split("\"c)

            If aryCredenciales.Length >= 3 Then
                Dim str_machineName As String = aryCredenciales(0)
                If Not str_machineName Is Nothing And str_machineName.Length > 0 Then
                    p_str_usuario = StringHelper.ASCIIBytesToString(StringHelper.FromBase64(aryCredenciales(1)))
                    p_str_contrasenia = StringHelper.ASCIIBytesToString(StringHelper.FromBase64(aryCredenciales(2)))
                End If
            End If

        Catch ex As Exception
            Return "Falla en la autenticación. No se encuentran las credenciales. [" & ex.Message & "]"
        End Try

        Return ""
    End Function

    Public Shared Function f_bol_hacerEncripcionLogin(ByVal p_str_path As String) As Boolean
        Return File.Exists(Miscelanea.f_str_pathArchivoEncripcion(p_str_path))
    End Function

    Public Sub s_setPermisos(ByVal p_int_id_perfil As Int32)
        a_int_idPerfil = p_int_id_perfil
        If m_dtv_permisosPerfil Is Nothing Then
            GetPermisos()
        Else
            m_dtv_permisosPerfil.RowFilter = ""
        End If
    End Sub

    Public Function GetPermisos() As DataTable
        If a_int_idPerfil > 0 Then
            If m_dtv_permisosPerfil Is Nothing Then
                m_dtv_permisosPerfil = New DataView(capadatos.samm_datos.seg_perfil_funcionalidad.f_dttseg_perfil_funcionalidades("id_perfil=" & a_int_idPerfil & " and active=1", "", "id, gui_funcionalidad_id_tipofuncionalidad as id_tipofuncionalidad,gui_funcionalidad_nombreComando as nombreComando,gui_funcionalidad_nombreControl as nombreControl,controlPadre", ""))
            End If
        Else
            Throw New Exception("Debe inicializar la clase Seguridad con un idPerfil")
        End If
        Return m_dtv_permisosPerfil.ToTable
    End Function

    ''' <summary>
    ''' Retorna valor verdadero si se tiene permiso en la funcionalidad indicada actual (y se muestra el control) o si el perfil es de administrador
    ''' </summary>
    ''' <param name="p_str_formulario">Nombre del formulario</param>
    ''' <param name="p_str_comando">Nombre del botón (control)</param>
    ''' <returns>Verdadero o falso</returns>
    Public Function f_bln_tienePermiso(ByVal p_str_formulario As String, ByVal p_str_comando As String) As Boolean
        Dim bln_tienePermiso As Boolean = True
        m_dtv_permisosPerfil.RowFilter = "id_tipoFuncionalidad=" & 5 & " and nombreComando='" & p_str_comando & "' and controlPadre='" & p_str_formulario & "'"
        If m_dtv_permisosPerfil.Count = 0 And a_int_idPerfil <> Aplicacion.f_int_idPerfilSuperAdministrador Then
            bln_tienePermiso = False
        End If
        Return bln_tienePermiso

    End Function

    ''' <summary>
    '''   Trae los permisos de un perfil para seguridad de documentos para el tab equipos
    ''' </summary>
    ''' <param name="p_int_idPerfil">Identificador del perfil</param>
    ''' <param name="p_int_IDFormulario">Identificador del formulario</param>
    ''' <returns>DataTable con la información del permiso del tab</returns>
    Public Function f_dtt_permisoTabEquipos(ByVal p_int_idPerfil As Int32, ByVal p_int_IDFormulario As Int32) As DataTable
        Dim dtt_permisos As DataTable
        Dim str_eid As String = "01"

        If p_int_idPerfil = 1 Then
            dtt_permisos = capadatos.samm_datos.gui_funcionalidad.f_dttgui_funcionalidades("id=" & p_int_IDFormulario, "", "id as id_funcionalidad,funcionalidad,nombrecontrol", str_eid)
        Else
            dtt_permisos = capadatos.samm_datos.seg_perfil_funcionalidad.f_dttseg_perfil_funcionalidades("id_perfil=" & p_int_idPerfil & " and id_funcionalidad=" & p_int_IDFormulario & " and [gui_funcionalidad_id_tipoFuncionalidad]=" & 1 & " and active=1", "", "id_funcionalidad, gui_funcionalidad_funcionalidad as funcionalidad, gui_funcionalidad_nombrecontrol as nombrecontrol", str_eid)
        End If

        Return dtt_permisos

    End Function

    ''' <summary>
    ''' Trae los permisos de un perfil para un formulario
    ''' </summary>
    ''' <param name="p_int_idPerfil">Identificador del perfil</param>
    ''' <param name="p_int_IDFormulario">Identificador del formulario</param>
    ''' <returns>DataTable</returns>
    Public Function f_dtt_permisosTAB(ByVal p_int_idPerfil As Int32, ByVal p_int_IDFormulario As Int32) As DataTable
        Dim dtt_permisos As DataTable
        Dim str_eid As String = "01"

        If p_int_idPerfil = 1 Then
            dtt_permisos = capadatos.samm_datos.gui_funcionalidad.f_dttgui_funcionalidades("id_funcionalidad=" & p_int_IDFormulario & " and id_tipoFuncionalidad=" & 1, "", "id as id_funcionalidad,funcionalidad,nombrecontrol", str_eid)
        Else
            dtt_permisos = capadatos.samm_datos.seg_perfil_funcionalidad.f_dttseg_perfil_funcionalidades("id_perfil=" & p_int_idPerfil & " and [gui_funcionalidad_id_funcionalidad]=" & p_int_IDFormulario & " and [gui_funcionalidad_id_tipoFuncionalidad]=" & 1 & "and active=1", "", "id_funcionalidad, gui_funcionalidad_funcionalidad as funcionalidad, gui_funcionalidad_nombrecontrol as nombrecontrol", str_eid)
        End If

        Return dtt_permisos

    End Function

    ''' <summary>
    '''   Trae los permisos de un perfil para la barra de herramientas
    ''' </summary>
    ''' <param name="p_int_idPerfil">Identificador del perfil</param>
    ''' <param name="p_int_IDFormulario">Identificador del formulario</param>
    ''' <returns>DataTable con la información del permiso del submenu</returns>
    Public Function f_dtt_permisosBarraHerramientas(ByVal p_int_idPerfil As Int32, ByVal p_int_IDFormulario As Int32) As DataTable
        Dim dtt_permisos As DataTable
        dtt_permisos = seg_perfil_funcionalidad.f_dttseg_perfil_funcionalidades("id_perfil=" & p_int_idPerfil & " and [gui_funcionalidad_id_funcionalidad]=" & p_int_IDFormulario & " and [gui_funcionalidad_id_tipoFuncionalidad]=" & 2 & "and active=1", "", "", "")

        Return dtt_permisos

    End Function

    ''' <summary>
    ''' Valida los permisos sobre la impresión de un documento de un perfil en el documento
    ''' </summary>
    ''' <param name="p_enu_tipoDocumento">Variable que contiene el tipo de documento que se está utiliznado en el momento </param>
    ''' <param name="p_str_nombreComando">Comando sobre el cuál se va a validar el permiso.</param>
    ''' <returns>True -> Puede utilizar el Documento False-> No puede utilizar el documento </returns>
    Public Function f_bol_tienePermisoItemDocumento(ByVal p_enu_tipoDocumento As enu_tipoDocumento, ByVal p_str_nombreComando As String) As Boolean
        Dim bln_tienePermiso As Boolean = True
        m_dtv_permisosPerfil.RowFilter = "nombreControl='doc_documento." & p_enu_tipoDocumento.ToString & "' and nombreComando='" & p_str_nombreComando & "'"
        If m_dtv_permisosPerfil.Count = 0 And a_int_idPerfil <> Aplicacion.f_int_idPerfilSuperAdministrador Then
            bln_tienePermiso = False
        End If
        Return bln_tienePermiso
    End Function

    Public Function f_bol_permisosASPX(ByVal p_str_formulario As String, ByVal p_str_eid As String) As Boolean
        Dim dtt_formularioPermisos As DataTable
        dtt_formularioPermisos = capadatos.samm_datos.gui_funcionalidad.f_dttgui_funcionalidades("id_tipoFuncionalidad=" & 3 & " and nombreControl='" & p_str_formulario.Replace("'", "''") & "'", "", "id", p_str_eid)
        If a_int_idPerfil = 1 Then
            Return True
        ElseIf dtt_formularioPermisos.Rows.Count > 0 Then
            m_dtv_permisosPerfil.RowFilter = "id_tipoFuncionalidad=" & 3 & " and nombreControl='" & p_str_formulario & "'"
            Return m_dtv_permisosPerfil.ToTable.Rows.Count > 0
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Valida los permisos sobre la impresión de un documento de un perfil en el documento
    ''' </summary>
    ''' <param name="p_enu_tipoDocumento">Variable que contiene el tipo de documento que se está utiliznado en el momento </param>
    ''' <param name="p_str_nombreControl">Nombre del Control sobre el cuál se va a validar el permiso.</param>
    ''' <returns>True -> Puede tener permisos en la pantalla especial False-> No puede tener permisos en la pantalla especial</returns>
    Public Function f_bol_permisoPaginaEspecial(ByVal p_enu_tipoDocumento As enu_tipoDocumento, ByVal p_str_nombreControl As String) As Boolean
        Dim bln_tienePermiso As Boolean = True
        m_dtv_permisosPerfil.RowFilter = "id_tipoFuncionalidad=" & 3 & " and nombreComando='" & p_enu_tipoDocumento.ToString & "' and nombreControl='" & p_str_nombreControl & "'"
        If m_dtv_permisosPerfil.Count = 0 And a_int_idPerfil <> Aplicacion.f_int_idPerfilSuperAdministrador Then
            bln_tienePermiso = False
        End If
        Return bln_tienePermiso
    End Function

    ''' <summary>
    ''' Valida los permisos sobre un botón de la barra de herramientas
    ''' </summary>
    ''' <returns>True -> Puede tener permisos en la barra de herramienta False-> No puede tener permisos en la barra de herramienta</returns>
    Public Function f_bol_tienePermisoEnBarraHerramientas(ByVal p_int_idPerfil As Int32, ByVal p_str_tabla As String, ByVal p_str_comando As String) As Boolean
        Dim bln_tienePermiso As Boolean = True
        m_dtv_permisosPerfil.RowFilter = "controlPadre='" & p_str_tabla & "' and id_tipoFuncionalidad=" & 2 & " and nombreComando='" & p_str_comando & "'"
        If m_dtv_permisosPerfil.Count = 0 And a_int_idPerfil <> Aplicacion.f_int_idPerfilSuperAdministrador Then
            bln_tienePermiso = False
        End If
        Return bln_tienePermiso
    End Function

    ''' <summary>
    ''' Funcion que verifica si un que funcionalidades tiene acceso en la barra de herramientas sobre archivos
    ''' </summary>
    ''' <param name="p_int_idPerfil">Perfil del usuario logeado</param>
    ''' <param name="p_str_tabla">Tabla o control que se esta habilitando</param>
    ''' <param name="p_str_comando">Comando que va a habilitar o deshabilitar</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>tabla y comando que existen en la barra de herramientas de archivos: que se necesitan para poder habilitar o deshabilitar comandos 
    ''' comando que puede solicitar (buscar , guardar, nuevo, pdf, visto bueno, diseño, calendario, tareas, etc)
    ''' comando que viene de la tabla gui_funcionalidad que se necesitan para poder habilitar o deshabilitar comandos 
    ''' </remarks>
    Public Function f_bol_tienePermisoArchivosDeBarraHerramientas(ByVal p_int_idPerfil As Int32, ByVal p_str_tabla As String, ByVal p_str_comando As String) As Boolean
        Dim bln_tienePermiso As Boolean = True
        m_dtv_permisosPerfil.RowFilter = "nombreControl='" & p_str_tabla & "' and id_tipoFuncionalidad=" & 5 & " and nombreComando='" & p_str_comando & "'"
        If m_dtv_permisosPerfil.Count = 0 And a_int_idPerfil <> Aplicacion.f_int_idPerfilSuperAdministrador Then
            bln_tienePermiso = False
        End If
        Return bln_tienePermiso
    End Function

    Public Function f_bol_usuariosActivosXlicencia(ByVal p_int_usuario As Int32, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_str_licenciaReal As String) As Boolean
        Dim bln_tieneLicencia As Boolean = False
        Dim int_licenciasActivas As Int32 = 0
        Dim str_ids As String = ""
        Dim dtt_sesionesActivas As DataTable = capadatos.samm_datos.auditoria.f_dtt_sesiones_activas
        dtt_sesionesActivas.Columns.Add("id_usuario")

        Dim dtt_sesiones As DataTable = Nothing
        For Each dtr_fila As DataRow In dtt_sesionesActivas.Rows
            str_ids = str_ids & dtr_fila.Item("id_sesion") & ","
        Next
        If str_ids <> "" Then
            str_ids = str_ids.Remove(str_ids.LastIndexOf(","), 1)
            dtt_sesiones = seg_sesion.f_dttseg_sesiones("id in(" & str_ids & ") and   sesion<>'''ok''' and id_usuario_modifico<> " & p_int_usuario, "", " [id],[id_usuario_modifico]", p_str_eid)
            dtt_sesiones.DefaultView.RowStateFilter = DataViewRowState.CurrentRows
            For Each dtr_fila As DataRow In dtt_sesionesActivas.Rows
                dtt_sesiones.DefaultView.RowFilter = " id=' " & dtr_fila.Item("id_sesion") & "'"
                If dtt_sesiones.DefaultView.ToTable.Rows.Count > 0 Then
                    dtr_fila.Item("id_usuario") = dtt_sesiones.DefaultView.ToTable.Rows(0).Item("id_usuario_modifico")
                Else
                    dtr_fila.Item("id_usuario") = 0
                End If
            Next
            int_licenciasActivas = If(IsNumeric(f_str_valorConfiguracion(enu_claveConfiguracion.maximoUsuarios, p_str_licenciaReal)) = False, 0, CInt(f_str_valorConfiguracion(enu_claveConfiguracion.maximoUsuarios, p_str_licenciaReal)))
            If dtt_sesionesActivas.Rows.Count > 0 Then
                dtt_sesionesActivas.DefaultView.RowStateFilter = DataViewRowState.CurrentRows
                dtt_sesionesActivas.DefaultView.RowFilter = "inactividad < '1' and id_usuario>'0' and id_usuario<>'" & p_int_usuario & "'"
                If int_licenciasActivas <= CInt(dtt_sesionesActivas.DefaultView.ToTable.Rows.Count) Then
                    bln_tieneLicencia = True
                End If
            Else
                bln_tieneLicencia = True
            End If
        End If

        If p_str_uid = a_str_licenciaBasica Then
            s_cerrarsesiones(CStr(0), p_int_usuario, 0)
            bln_tieneLicencia = False
        End If

        Return bln_tieneLicencia
    End Function

    Public Function f_bol_tienePermisoCatalogo(ByVal p_int_idPerfil As Int32, ByVal p_str_nombreControl As String, ByVal p_str_comando As String) As Boolean
        Dim bln_tienePermiso As Boolean = True
        m_dtv_permisosPerfil.RowFilter = "nombreControl='" & p_str_nombreControl & "' and id_tipoFuncionalidad=" & 5 & " and nombreComando='" & p_str_comando & "'"
        If m_dtv_permisosPerfil.Count = 0 And a_int_idPerfil <> Aplicacion.f_int_idPerfilSuperAdministrador Then
            bln_tienePermiso = False
        End If
        Return bln_tienePermiso
    End Function

    Public Shared Sub s_cerrarsesiones(ByVal p_int_minutossesion As String, ByRef p_int_usuarios As Int32, ByRef p_int_minutos As Int32)
        seg_sesion.f_str_cerrarSesiones(CInt(p_int_minutossesion), p_int_usuarios, p_int_minutos)
    End Sub


    Public Shared Function f_str_licencia(ByVal p_bol_bas As Boolean, ByVal p_str_BD As String, ByVal p_str_licencia As String) As String
        If p_str_BD = m_str_BDpruebas And p_bol_bas = True Then
            Return m_str_licenciaBasica
        Else
            Return p_str_licencia
        End If

    End Function

End Class
