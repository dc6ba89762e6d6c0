Imports capadatos.samm_datos
Public Class Perfil

    ''' <summary>
    ''' Loads the profile through seg_perfil (second constructor argument 0) and returns its client
    ''' flag; p_str_eid plays no part in the lookup.
    ''' </summary>
    Public Shared Function f_bool_esCliente(ByVal p_int_idPerfil As Integer, ByVal p_str_eid As String) As Boolean
        Dim l_seg_perfil As seg_perfil = New seg_perfil(p_int_idPerfil, 0)
        Return l_seg_perfil.a_bol_paraCliente
    End Function

    Public Shared Function f_bool_esProveedor(ByVal p_int_idPerfil As Integer, ByVal p_str_eid As String) As Boolean
        Dim l_seg_perfil As seg_perfil = New seg_perfil(p_int_idPerfil, 0)
        Return l_seg_perfil.a_bol_paraProveedor
    End Function

    ''' <summary>
    ''' Reduces id text to its Long value before it is concatenated into the SQL filters below; text
    ''' that does not parse becomes "0", e.g. "42" stays "42" while "42 or 1=1" becomes "0", which
    ''' matches no user.
    ''' </summary>
    Private Shared Function f_str_idNumerico(ByVal p_str_id As String) As String
        Dim l_lng_id As Long = 0
        Long.TryParse(p_str_id, l_lng_id)
        Return l_lng_id.ToString()
    End Function

    ''' <summary>
    ''' Finds contacts tied to this user only when the user's profile is marked for client or
    ''' provider, and returns the first row's id_tercero; a Nothing table or no rows gives 0.
    ''' </summary>
    Public Shared Function f_int_terceroAutenticado(ByVal p_str_idUsuario As String, ByVal p_str_eid As String) As Integer
        Dim l_dtt_terceros As DataTable = ter_contacto.f_dttter_contactos(" id_usuario in ( select id from  seg_usuario  where id=" & f_str_idNumerico(p_str_idUsuario) & " and id_perfil in ( select id from seg_perfil where paraCliente=1 or paraProveedor=1 ) )", , "id_tercero", p_str_eid)
        If l_dtt_terceros IsNot Nothing Then
            If l_dtt_terceros.Rows.Count > 0 Then
                Return l_dtt_terceros.Rows(0).Item("id_tercero")
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Keeps older callers working by asking for the id_sucursal form of the filter.
    ''' </summary>
    Public Shared Function f_str_sucursalAutenticado(ByVal p_str_idUsuario As String, ByVal p_str_eid As String) As String
        Return f_str_sucursalAutenticado(p_str_idUsuario, p_str_eid, False)
    End Function


    ''' <summary>
    ''' Builds a WHERE fragment listing the user's active branches, or returns "" when the user has
    ''' no client profile or no active branch above 0. The first query only gates on the client
    ''' profile; the second, which does not check the profile, gathers the ids joined into a comma
    ''' list by Miscelanea.f_str_campoToComas.
    ''' </summary>
    Public Shared Function f_str_sucursalAutenticado(ByVal p_str_idUsuario As String, ByVal p_str_eid As String, ByVal p_bol_ As Boolean) As String
        Dim l_dtt_terceros As DataTable
        Dim l_str_sucursales As String
        Dim l_str_consulta As String = ""
        l_dtt_terceros = ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_contacto_id_usuario  in ( select id from  seg_usuario  where id=" & f_str_idNumerico(p_str_idUsuario) & " and id_perfil in ( select id from seg_perfil where paraCliente=1 ) ) and id_sucursal > 0 and active = 1", , "id_sucursal", p_str_eid)
        If l_dtt_terceros IsNot Nothing Then
            If l_dtt_terceros.Rows.Count > 0 Then
                ' True yields " id in (...)" for queries on the branch table itself; False yields
                ' " id_sucursal in (...)" for tables that reference branches.
                If p_bol_ = True Then
                    Dim l_dtt_sucursales As DataTable = ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_contacto_id_usuario=" & f_str_idNumerico(p_str_idUsuario) & " And id_sucursal>0 and active=1", , "id_sucursal", p_str_eid)
                    l_str_sucursales = Miscelanea.f_str_campoToComas(l_dtt_sucursales, "id_sucursal")
                    l_str_consulta = " id in (" & l_str_sucursales & ")"
                Else
                    Dim l_dtt_sucursales As DataTable = ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_contacto_id_usuario=" & f_str_idNumerico(p_str_idUsuario) & " and id_sucursal>0 and active=1 ", , "id_sucursal", p_str_eid)
                    l_str_sucursales = Miscelanea.f_str_campoToComas(l_dtt_sucursales, "id_sucursal")
                    l_str_consulta = " id_sucursal in (" & l_str_sucursales & ")"
                End If
            End If
        End If
        Return l_str_consulta
    End Function

    ''' <summary>
    ''' Returns the first perfilTecnicoExterno config row's valor when it is above 0; no row or a
    ''' value of 0 or less gives 0.
    ''' </summary>
    Public Shared Function f_int_perfilTecnicoExterno(ByVal p_eid As String) As Integer
        Dim l_dtt_configs As DataTable
        Dim l_int_retorno As Integer = 0
        l_dtt_configs = capadatos.samm_datos.gen_config.f_dttgen_configes("config='" & enu_config.perfilTecnicoExterno.ToString & "'",, "valor", p_eid)
        If l_dtt_configs.Rows.Count > 0 Then
            If l_dtt_configs.Rows(0).Item("valor") > 0 Then
                l_int_retorno = l_dtt_configs.Rows(0).Item("valor")
            End If
        End If
        Return l_int_retorno
    End Function

    ''' <summary>
    ''' Same lookup as f_int_perfilTecnicoExterno, reading the cargoTecnicoExterno config key
    ''' instead.
    ''' </summary>
    Public Shared Function f_int_cargoTecnicoExterno(ByVal p_eid As String) As Integer
        Dim l_dtt_configs As DataTable
        Dim l_int_retorno As Integer = 0
        l_dtt_configs = capadatos.samm_datos.gen_config.f_dttgen_configes("config='" & enu_config.cargoTecnicoExterno.ToString & "'",, "valor", p_eid)
        If l_dtt_configs.Rows.Count > 0 Then
            If l_dtt_configs.Rows(0).Item("valor") > 0 Then
                l_int_retorno = l_dtt_configs.Rows(0).Item("valor")
            End If
        End If
        Return l_int_retorno
    End Function


End Class
