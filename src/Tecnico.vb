' Builds lists of technician users and checks user roles by composing SQL filter strings for the
' data layer's query functions, each run with the p_str_eid value. The work-order overload narrows
' the technician list with an id list from f_str_idsTecnicosCompetentes, which tries four sources
' in turn and keeps the first that returns rows. f_bol_jefeValido walks the supervisor chain, and
' the two role checks treat user 1 as holding every role.
Imports System.Data
Imports capadatos.samm_datos
Public Class Tecnico
    ''' <summary>
    ''' The group filter lets -1 mean any group: with group 3 it reads "(3=-1 or id_grupo=3)", so
    ''' only group 3 matches. More than ten rows returns Nothing instead of a table, so callers must
    ''' handle Nothing.
    ''' </summary>
    Public Shared Function f_dtt_Tecnicos(ByVal p_str_eid As String, ByVal p_int_id_grupo As Integer)
        Dim v_dtt_tecnicos As DataTable = seg_usuario.f_dttseg_usuarios("id_cargo in (select id from seg_cargo where esTecnico=1) and (" & _
                                                                        p_int_id_grupo & "=-1 or id_grupo=" & p_int_id_grupo & ")", "", "id, nombre as tecnico", p_str_eid)


        'si hay demasiados tecnicos
        'limitar la lista solo si no han seleccionado un tipo de maquina y un servicio
        If v_dtt_tecnicos.Rows.Count > 10 Then
            Return Nothing
        Else
            Return v_dtt_tecnicos
        End If
    End Function

    ''' <summary>
    ''' A Nothing work order falls back to the two-argument overload. Otherwise the same filter
    ''' gains an "id in (...)" clause built from the order's equipment.
    ''' </summary>
    Public Shared Function f_dtt_Tecnicos(ByVal p_str_eid As String, ByVal p_int_id_grupo As Integer, ByVal p_obj_ot As doc_documento_ot)
        Dim v_dtt_tecnicos As DataTable
        If p_obj_ot Is Nothing Then
            Return f_dtt_Tecnicos(p_str_eid, p_int_id_grupo)
        Else

            v_dtt_tecnicos = seg_usuario.f_dttseg_usuarios("id_cargo in (select id from seg_cargo where esTecnico=1) and (" & _
                p_int_id_grupo & "=-1 or id_grupo=" & p_int_id_grupo & ") and (id in (" & f_str_idsTecnicosCompetentes(p_obj_ot, p_str_eid) & "))", "", "id, nombre as tecnico", p_str_eid)


            'si hay demasiados tecnicos
            'limitar la lista solo si no han seleccionado un tipo de maquina y un servicio
            If v_dtt_tecnicos.Rows.Count > 10 Then
                Return Nothing
            Else
                Return v_dtt_tecnicos
            End If

        End If

    End Function

    ''' <summary>
    ''' Sources are tried in this order: technicians linked to the equipment's branch, then
    ''' technicians of its third party, then users tied to its catalog entry and the order's service
    ''' type, then users with no active type 2 or 3 scheduling on the suggested date.
    ''' </summary>
    Public Shared Function f_str_idsTecnicosCompetentes(ByVal p_obj_OT As doc_documento_ot, _
                                                        ByVal p_str_eid As String) As String
        Dim v_dtt_tecnicosCompetentes As DataTable

        Dim v_str_ids As String = ""

        Dim v_equ_equipo As New equ_equipo(p_obj_OT.a_int_id_equipo, -1)


        v_dtt_tecnicosCompetentes = ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_contacto_id_usuario in (select id from seg_usuario where id_cargo in(select id from seg_cargo where esTecnico=1)) and id_sucursal=" & v_equ_equipo.a_int_id_sucursal, "ter_contacto_id_usuario", "ter_contacto_id_usuario as id", p_str_eid)
        If v_dtt_tecnicosCompetentes.Rows.Count = 0 Then
            v_dtt_tecnicosCompetentes = ter_contacto.f_dttter_contactos("seg_usuario_id_cargo in (select id from seg_cargo where esTecnico=1) and id_tercero=" & v_equ_equipo.a_int_id_tercero, "id_usuario", "id_usuario as id", p_str_eid)

            If v_dtt_tecnicosCompetentes.Rows.Count = 0 Then
                v_dtt_tecnicosCompetentes = seg_usuario_catalogo_equipo.f_dttseg_usuario_catalogo_equipos("[id_catalogo.equipo]=" & v_equ_equipo.a_int_id_catalogo_equipo & " and id_tipoServicio=" & p_obj_OT.a_int_id_tipoServicio, "id_usuario", "id_usuario as id", p_str_eid)

                If v_dtt_tecnicosCompetentes.Rows.Count = 0 Then
                    ' The window runs from midnight of the suggested date up to, but not
                    ' including, the next day. Both bounds are formatted dd/MM/yyyy to match SQL
                    ' Server style 103.
                    v_dtt_tecnicosCompetentes = seg_usuario.f_dttseg_usuarios("id not in (select id_usuario from ort_programacion where id_tipoProgramacion in (2,3) and active=1 and desde_fh>=convert(smalldatetime,'" & Format(CType(p_obj_OT, doc_documento).a_dat_fechaSugerida_fh, "dd/MM/yyyy") & "',103) and desde_fh<convert(smalldatetime,'" & Format(CType(p_obj_OT, doc_documento).a_dat_fechaSugerida_fh.AddDays(1), "dd/MM/yyyy") & "',103))", "id", "id", p_str_eid)
                End If
            End If
        End If


        For Each v_dtr_tecnico As DataRow In v_dtt_tecnicosCompetentes.Rows
            v_str_ids &= v_dtr_tecnico.Item("id") & ","
        Next

        ' Ids 4 and 9 build "4,9,", which is trimmed to "4,9". With no rows, the returned text
        ' closes the caller's "id in (" early, so the clause becomes "id in (-1)or(0=0)" and
        ' matches every user.
        If v_str_ids.Length > 1 Then
            v_str_ids = v_str_ids.Substring(0, v_str_ids.Length - 1)
        Else
            Return "-1)or(0=0"
        End If

        Return v_str_ids


    End Function

    ''' <summary>
    ''' Returns True only when following supervisor links from the proposed boss reaches 0 without
    ''' revisiting an id. The list starts with the user, so a chain that leads back to them stops
    ''' the loop with a nonzero id. Example: user 5 with boss 7 whose boss is 0 gives True. If 7's
    ''' boss is 5, the result is False.
    ''' </summary>
    Public Shared Function f_bol_jefeValido(ByVal p_int_idUsuario As Integer, ByVal p_int_idJefe As Integer) As Boolean
        Dim v_lst_ascendiente As New ArrayList

        v_lst_ascendiente.Add(p_int_idUsuario)

        Dim i_int_idJefe As Integer = p_int_idJefe

        While i_int_idJefe > 0 And Not v_lst_ascendiente.Contains(i_int_idJefe)
            v_lst_ascendiente.Add(i_int_idJefe)
            ' Each step loads the current supervisor and takes a_int_id_usuario as the next link.
            Dim v_seg_padre As New seg_usuario(i_int_idJefe, -1)
            i_int_idJefe = v_seg_padre.a_int_id_usuario
        End While

        If i_int_idJefe = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' User 1 always counts. Any other user needs a row whose cargo has esCoordinador=1.
    ''' </summary>
    Public Shared Function f_bol_esCoordinador(ByVal p_int_usuarioActual As Integer, ByVal p_str_eid As String) As Boolean
        If p_int_usuarioActual = 1 Then
            Return True
        Else
            Dim v_dtt_data As DataTable = seg_usuario.f_dttseg_usuarios("id=" & p_int_usuarioActual & "and id_cargo in(select id from seg_cargo where esCoordinador=1)", "", "id", p_str_eid)
            If v_dtt_data.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Same check as f_bol_esCoordinador, but on the esAdministrativo flag.
    ''' </summary>
    Public Shared Function f_bol_esAdministrativo(ByVal p_int_usuarioActual As Integer, ByVal p_str_eid As String) As Boolean
        If p_int_usuarioActual = 1 Then
            Return True
        Else
            Dim v_dtt_data As DataTable = seg_usuario.f_dttseg_usuarios("id=" & p_int_usuarioActual & "and id_cargo in(select id from seg_cargo where esAdministrativo=1)", "", "id", p_str_eid)
            If v_dtt_data.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Class
