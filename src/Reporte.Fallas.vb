' Reporte keeps the failures and activities recorded on a maintenance work order's technical
' report in step with what the user sent. f_str_guardarFallas compares the chosen failure ids with
' the report's existing event rows. It deactivates events whose failure was dropped, together with
' their traceability record, then inserts an event plus a traceability record for each failure
' that has no event yet. f_str_actualizaReporte reloads a report's programmed activities and hands
' them to f_str_EditarActividades. It checks each edited activity for schedule overlaps, measures
' how much each duration changed, and then persists the items, the activities and the work-order
' settlement in that order. Both functions stop at the first non-empty result string and return
' it, so an empty string means every step succeeded.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Web
Imports capadatos
Imports Newtonsoft.Json

Partial Public Class Reporte


    ''' <summary>
    ''' Returns "" when every deactivation and insert succeeds, otherwise the first message returned
    ''' by f_strActivar or f_strInsertar. p_dtt_eventos must expose "id_evento" and "id" columns,
    ''' and each event's failure is read by loading the dis_evento rather than from the row.
    ''' l_int_auxInsertaFalla works as a found flag and is reset to 0 after every match, so it
    ''' starts at 0 for each event and for each failure.
    ''' </summary>
    Public Shared Function f_str_guardarFallas(ByVal p_int_fallas() As Integer, ByVal p_obj_programacion As samm_datos.ort_programacion, ByVal p_dtt_eventos As DataTable) As String
        Dim l_str_resultado As String = ""
        Dim l_int_auxInsertaFalla As Integer = 0
        Dim l_dtt_datos As New DataTable
        Dim l_dae_documento_ot As samm_datos.dis_evento = Nothing
        Dim l_doe_documento_ot As samm_datos.doc_documento_ot = Nothing
        Dim l_tra_reporteOT As samm_datos.equ_trazabilidad = Nothing
        Dim l_eqe_equipo As samm_datos.equ_equipo = Nothing

        ' With no existing events, the Else branch inserts an event for every failure; otherwise
        ' unselected events are deactivated first and only the missing failures are inserted.
        If Not p_dtt_eventos Is Nothing AndAlso p_dtt_eventos.Rows.Count > 0 Then
            'como p_iny_fallas solo tiene fallas nuevas, se saltan las que ya fueron 
                For Each l_drw_evento As DataRow In p_dtt_eventos.Rows
                    ' Each row's event is reloaded by id so its a_int_id_falla can be matched
                    ' against the requested failures.
                    Dim l_evento_old As New samm_datos.dis_evento(CInt(l_drw_evento("id_evento")), p_obj_programacion.f_int_getIdUsuarioModifico())
                    For Each l_int_falla As Integer In p_int_fallas
                        'sigue
                        If l_int_falla = l_evento_old.a_int_id_falla Then
                            l_int_auxInsertaFalla = 1
                        End If
                    Next

                    ' The event's failure is not in p_int_fallas. For example, fallas {4,7}
                    ' against events for failures 4 and 9 deactivates only the event for failure
                    ' 9.
                    If l_int_auxInsertaFalla = 0 Then
                        l_evento_old.a_bol_active = False
                        If l_str_resultado = "" Then
                            l_str_resultado = l_evento_old.f_strActivar(Nothing)
                            If l_str_resultado = "" Then
                                ' The traceability record is deactivated only after its event was
                                ' deactivated without error; the row's "id" column supplies its
                                ' key.
                                Dim l_eqt_equipoTraza_old As New samm_datos.equ_trazabilidad(CInt(l_drw_evento("id")), p_obj_programacion.f_int_getIdUsuarioModifico())
                                l_eqt_equipoTraza_old.a_bol_active = False
                                l_str_resultado = l_eqt_equipoTraza_old.f_strActivar(Nothing)
                                l_eqt_equipoTraza_old = Nothing
                            Else
                                Exit For
                            End If

                        Else
                            Exit For
                        End If
                        l_evento_old = Nothing
                    Else
                        'se sigue buscando para la misma falla
                        l_int_auxInsertaFalla = 0
                    End If

                    ' The first failed deactivation ends the scan, which also skips the insert
                    ' phase below.
                    If l_str_resultado <> "" Then
                        Exit For
                    End If
                Next
            If l_str_resultado = "" Then
                ' After unselected events are deactivated, this branch inserts events for
                ' failures that have none.
                For Each l_int_falla As Integer In p_int_fallas
                    ' Every event row is scanned, including ones just deactivated, so a failure
                    ' that already has an event, active or not, is never inserted twice.
                    For Each l_drw_evento As DataRow In p_dtt_eventos.Rows
                        Dim l_evento_old As New samm_datos.dis_evento(CInt(l_drw_evento("id_evento")), p_obj_programacion.f_int_getIdUsuarioModifico())
                        If l_int_falla = l_evento_old.a_int_id_falla Then
                            l_int_auxInsertaFalla = 1
                        End If
                        l_evento_old = Nothing
                    Next

                    '! entracaja
                    If l_int_auxInsertaFalla = 0 Then
                        ' The work order and its equipment are reloaded for each new failure, and
                        ' the insert uses the equipment's current state.
                        If l_str_resultado = "" Then
                            l_dae_documento_ot = New samm_datos.dis_evento(0, p_obj_programacion.f_int_getIdUsuarioModifico())
                            l_doe_documento_ot = New samm_datos.doc_documento_ot(p_obj_programacion.a_int_id_documento_ot, -1)
                            l_eqe_equipo = New samm_datos.equ_equipo(l_doe_documento_ot.a_int_id_equipo, -1)
                            With l_dae_documento_ot
                                .a_int_id_equipo = l_doe_documento_ot.a_int_id_equipo
                                .a_int_id_falla = l_int_falla
                                .a_int_id_falla_causa = 0
                                .a_int_id_metodoDeteccion = 0
                                ' The event start time is the programmed activity's start
                                ' (a_dat_desde_fh), and cause and detection method are left at 0.
                                .a_dat_fechaHoraInicio_ff = p_obj_programacion.a_dat_desde_fh
                                .a_int_id_usuario = p_obj_programacion.f_int_getIdUsuarioModifico()
                                .a_int_id_estadoEquipo = l_eqe_equipo.a_int_id_estadoEquipo
                                ' The insert result decides whether the paired traceability record
                                ' is created.
                                l_str_resultado = .f_strInsertar(p_obj_programacion.f_str_getUid(), p_obj_programacion.f_str_getEid(), Nothing)
                            End With

                            '!evalua
                            If l_str_resultado = "" Then
                                l_tra_reporteOT = New samm_datos.equ_trazabilidad(0, p_obj_programacion.f_int_getIdUsuarioModifico())
                                With l_tra_reporteOT
                                    ' a_int_id is read from the event just inserted, which links
                                    ' the traceability record to it.
                                    .a_int_id_evento = l_dae_documento_ot.a_int_id
                                    .a_int_id_equipo = l_dae_documento_ot.a_int_id_equipo
                                    .a_int_id_reporteTecnico = p_obj_programacion.a_int_id_reporteTecnico
                                    .a_int_id_documento = p_obj_programacion.a_int_id_documento_ot
                                    .a_dat_fecha_ff = p_obj_programacion.a_dat_desde_fh
                                    'se la pone en 0 porque en la trazabilidad esta amarrado a la tabla de horometro y aqui en este caso no se actualiza nada de eso
                                    .a_int_id_cicloHorometro = 0
                                    .a_int_id_documento_alquiler = 0
                                    .a_int_id_prestamo = 0
                                    ' For an event created here, equipment and parent equipment
                                    ' point at the same equipment record.
                                    .a_int_id_equipo_padre = l_eqe_equipo.a_int_id_equipo
                                    .a_int_id_tercero = l_doe_documento_ot.a_int_id_tercero_cliente
                                    .a_int_id_sucursal = l_doe_documento_ot.a_int_id_sucursal

                                    ' The horometer data is filled only when the equipment's
                                    ' catalog entry handles a horometer; otherwise both values are
                                    ' left at 0.
                                    Dim l_cqe_catalogoEquipo_aux As New samm_datos.cat_catalogo_equipo(l_eqe_equipo.a_int_id_catalogo_equipo, -1)
                                    If l_cqe_catalogoEquipo_aux.a_bol_manejaHorometro Then
                                        ' The filter closes the generated WHERE and adds a GROUP
                                        ' BY id, so one row per cycle id comes back with "max(id)
                                        ' as id". For example, ids 9, 12 and 15 give rows 9, 12
                                        ' and 15.
                                        l_dtt_datos = samm_datos.equ_cicloHorometro.f_dttequ_cicloHorometros("id_equipo=" & l_eqe_equipo.a_int_id.ToString & " ) group by (id ", "", "max(id) as id ", p_obj_programacion.f_str_getEid())
                                        ' Compute over those rows picks the largest cycle id, for
                                        ' example 15 from 9, 12 and 15, and the 0 stays when the
                                        ' equipment has no cycles.
                                        If l_dtt_datos.Rows.Count > 0 Then .a_int_id_cicloHorometro = CInt(l_dtt_datos.Compute("max(id)", ""))

                                        ' The traceability record takes the equipment's current
                                        ' horometer reading at the time of the report.
                                        .a_dbl_horometro = l_eqe_equipo.a_dbl_horometroActual

                                    Else
                                        .a_int_id_cicloHorometro = 0
                                        .a_dbl_horometro = 0
                                    End If
                                    .a_int_id_tipoTrazabilidad = 0
                                    If l_str_resultado = "" Then
                                        l_str_resultado = .f_strInsertar(p_obj_programacion.f_str_getUid(), p_obj_programacion.f_str_getEid(), Nothing)
                                    End If
                                End With
                            Else
                                ' A failed event insert stops the loop so no further failures are
                                ' processed and the error is returned.
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    Else
                        'se sigue buscando para la misma falla
                        l_int_auxInsertaFalla = 0
                    End If
                Next
            End If
        Else
            ' No existing events means every failure in p_int_fallas gets a new event and
            ' traceability record, with the same field rules as the insert phase above.
            For Each l_int_falla As Integer In p_int_fallas
                If l_str_resultado = "" Then
                    l_dae_documento_ot = New samm_datos.dis_evento(0, p_obj_programacion.f_int_getIdUsuarioModifico())
                    l_doe_documento_ot = New samm_datos.doc_documento_ot(p_obj_programacion.a_int_id_documento_ot, -1)
                    l_eqe_equipo = New samm_datos.equ_equipo(l_doe_documento_ot.a_int_id_equipo, -1)

                    With l_dae_documento_ot
                        .a_int_id_equipo = l_doe_documento_ot.a_int_id_equipo
                        .a_int_id_falla = l_int_falla
                        .a_int_id_falla_causa = 0
                        .a_int_id_metodoDeteccion = 0
                        .a_dat_fechaHoraInicio_ff = p_obj_programacion.a_dat_desde_fh
                        .a_int_id_usuario = p_obj_programacion.f_int_getIdUsuarioModifico()
                        .a_int_id_estadoEquipo = l_eqe_equipo.a_int_id_estadoEquipo
                        l_str_resultado = .f_strInsertar(p_obj_programacion.f_str_getUid(), p_obj_programacion.f_str_getEid(), Nothing)
                    End With


                    ' The traceability record is only attempted when the event insert returned "".
                    If l_str_resultado = "" Then
                        l_tra_reporteOT = New samm_datos.equ_trazabilidad(0, p_obj_programacion.f_int_getIdUsuarioModifico())
                        With l_tra_reporteOT
                            .a_int_id_evento = l_dae_documento_ot.a_int_id
                            .a_int_id_equipo = l_dae_documento_ot.a_int_id_equipo
                            .a_int_id_reporteTecnico = p_obj_programacion.a_int_id_reporteTecnico
                            .a_int_id_documento = p_obj_programacion.a_int_id_documento_ot
                            .a_dat_fecha_ff = p_obj_programacion.a_dat_desde_fh
                            .a_int_id_cicloHorometro = 0
                            .a_int_id_documento_alquiler = 0
                            .a_int_id_prestamo = 0
                            .a_int_id_equipo_padre = l_eqe_equipo.a_int_id_equipo
                            .a_int_id_tercero = l_doe_documento_ot.a_int_id_tercero_cliente
                            .a_int_id_sucursal = l_doe_documento_ot.a_int_id_sucursal

                            Dim l_cqe_catalogoEquipo_aux As New samm_datos.cat_catalogo_equipo(l_eqe_equipo.a_int_id_catalogo_equipo, -1)
                            If l_cqe_catalogoEquipo_aux.a_bol_manejaHorometro Then
                                ' The same grouped query as the insert phase above finds the
                                ' equipment's latest horometer cycle.
                                l_dtt_datos = samm_datos.equ_cicloHorometro.f_dttequ_cicloHorometros("id_equipo=" & l_eqe_equipo.a_int_id.ToString & " ) group by (id ", "", "max(id) as id", p_obj_programacion.f_str_getEid())
                                If l_dtt_datos.Rows.Count > 0 Then .a_int_id_cicloHorometro = CInt(l_dtt_datos.Compute("max(id)", ""))

                                .a_dbl_horometro = l_eqe_equipo.a_dbl_horometroActual

                            Else
                                .a_int_id_cicloHorometro = 0
                                .a_dbl_horometro = 0
                            End If

                            .a_int_id_tipoTrazabilidad = 0
                            If l_str_resultado = "" Then
                                l_str_resultado = .f_strInsertar(p_obj_programacion.f_str_getUid(), p_obj_programacion.f_str_getEid(), Nothing)
                            End If
                        End With

                    Else
                        ' The first failed insert ends the loop so its message is what the
                        ' function returns.
                        Exit For
                    End If
                Else
                    Exit For
                End If
            Next
        End If

        ' Returns "" on full success, otherwise the first error text.
        Return l_str_resultado

    End Function


#Region "Actualizar perfil"
    ''' <summary>
    ''' Returns "", "cruceEnActividad|&lt;id&gt;" when an edited activity overlaps another schedule,
    ''' or the first error message from the helper calls. l_arr_arrayEditaOt is the one list passed
    ''' to editing, overlap checking, item creation and persistence, so their order matters.
    ''' </summary>
    Public Shared Function f_str_actualizaReporte(ByVal p_int_reporte As Integer, ByVal p_dbl_duracionOT As Double, ByVal p_str_actividades As String, ByVal p_int_idUsuario As Integer, ByVal p_dat_fechafinal As Date, ByVal p_dat_fechaInicial As Date, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_eliminado As Boolean, ByVal p_bol_mobile As Boolean) As String
        Dim l_str_resp As String = ""
        Dim l_dic_auxerr As New Dictionary(Of Integer, Double)
        ' Loads the report's activity ids in ascending id order, and each one is then reloaded as
        ' a full ort_programacion.
        Dim l_dtt_actividades As DataTable = samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_int_reporte.ToString, " id asc", " id ", p_str_eid)
        Dim l_ort_programacion As samm_datos.ort_programacion = Nothing
        Dim l_arr_arrayEditaOt As New ArrayList
        Dim l_arr_arrayEditaOtPersitencia As New ArrayList
        Dim l_arr_arrayValidacion As New ArrayList
        Dim l_seg_seguridad As New Seguridad
        Dim l_bol_puedeGenerar As Boolean

        ' Permissions come from the profile of the acting user.
        l_seg_seguridad.s_setPermisos(New samm_datos.seg_usuario(p_int_idUsuario, -1).a_int_id_perfil())
        l_bol_puedeGenerar = l_seg_seguridad.f_bln_tienePermiso("ort_reporteTecnico", "puedeReportar")
        For Each l_drw_actividad As DataRow In l_dtt_actividades.Rows
            l_ort_programacion = New samm_datos.ort_programacion(CInt(l_drw_actividad("id")), p_int_idUsuario)
            l_arr_arrayEditaOt.Add(l_ort_programacion)
            ' Snapshot of "id|duration" taken before editing; the loop after the edit builds a
            ' second snapshot from the same list.
            l_arr_arrayValidacion.Add(l_ort_programacion.a_int_id.ToString & "|" & l_ort_programacion.a_dbl_duracion)
        Next

        ' Edits are applied to the objects in l_arr_arrayEditaOt before any overlap check or
        ' persistence happens.
        l_str_resp = f_str_EditarActividades(p_dbl_duracionOT, p_int_idUsuario, p_str_actividades, p_str_eid, p_str_uid, l_arr_arrayEditaOt, p_dat_fechaInicial, p_dat_fechafinal)

        ' After-edit snapshot, compared below with the before snapshot by activity id.
        For Each l_ort_programacion In l_arr_arrayEditaOt
            l_arr_arrayEditaOtPersitencia.Add(l_ort_programacion.a_int_id.ToString & "|" & l_ort_programacion.a_dbl_duracion)
        Next


        If l_str_resp = "" Then
            Dim l_int_programacionCruce As Integer = 0
            For Each l_ort_programacion In l_arr_arrayEditaOt
                ' Only reached when editing succeeded. The first activity that returns a positive
                ' overlapping id stops the check and that id is reported.
                l_int_programacionCruce = Programacion.f_int_validarHorario(l_ort_programacion, 6, p_str_eid, True)
                If l_int_programacionCruce > 0 Then
                    l_str_resp = "cruceEnActividad|" & l_int_programacionCruce.ToString
                    Exit For
                End If
            Next

        End If

        ' Builds a map from activity id to duration change, adding each id once even if it appears
        ' more than once in the snapshots.
        If p_bol_eliminado Then
            'se calcula el error de creacion de actividades
            For Each l_str_actividadModificada As String In l_arr_arrayValidacion
                For Each l_str_actividadAntigua As String In l_arr_arrayEditaOtPersitencia
                    If Not l_dic_auxerr.ContainsKey(CInt(l_str_actividadModificada.Split("|")(0))) Then
                        If CInt(l_str_actividadModificada.Split("|")(0)) = CInt(l_str_actividadAntigua.Split("|")(0)) Then
                            ' Stores after minus before. For example, 2.0 hours before and 3.5
                            ' after gives 1.5.
                            l_dic_auxerr.Add(CInt(l_str_actividadModificada.Split("|")(0)), CDbl(l_str_actividadAntigua.Split("|")(1)) - CDbl(l_str_actividadModificada.Split("|")(1)))

                        End If
                    End If
                Next
            Next
        Else
            For Each l_str_actividadModificada As String In l_arr_arrayValidacion
                For Each l_str_actividadAntigua As String In l_arr_arrayEditaOtPersitencia
                    If Not l_dic_auxerr.ContainsKey(CInt(l_str_actividadModificada.Split("|")(0))) Then
                        If CInt(l_str_actividadModificada.Split("|")(0)) = CInt(l_str_actividadAntigua.Split("|")(0)) Then
                            ' Stores -(before - after). For example, 2.0 before and 3.5 after
                            ' gives -(2.0 - 3.5) = 1.5.
                            l_dic_auxerr.Add(CInt(l_str_actividadModificada.Split("|")(0)), -1 * (CDbl(l_str_actividadModificada.Split("|")(1)) - CDbl(l_str_actividadAntigua.Split("|")(1))))

                        End If
                    End If
                Next
            Next
        End If

        If l_str_resp = "" Then
            If l_str_resp = "" Then
                ' The per-activity duration changes go to the item creation step, which runs
                ' before the activities are saved.
                l_str_resp = f_str_agregaItemDocumentoActividad(l_arr_arrayEditaOt, p_int_idUsuario, p_str_eid, p_str_uid, l_dic_auxerr)
            End If
            If l_str_resp = "" Then
                ' Activities are persisted only after items were added without error, and the
                ' mobile flag is passed through.
                l_str_resp = f_str_actualizarProgramacionesBD(l_arr_arrayEditaOt, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile)
                ' Settlement runs after persistence and its Boolean result is ignored, so it
                ' cannot change the returned message.
                Call f_bol_liquidarOTREP(p_int_reporte, p_str_eid, p_int_idUsuario)
            End If
        End If

        ' A non-empty value from any earlier step stops the later steps, so the caller sees only
        ' the first failure.
        Return l_str_resp
    End Function


#End Region

End Class
