' Shared Reporte helpers for the OTs inside a technical report: taking an OT out of a report,
' listing the OTs whose state forbids editing along with their recorded hours, recomputing
' programacion durations and start times, numbering reports, and moving an OT forward to a new
' state. Removal undoes the report's effects in a fixed order. It first deactivates the
' trazabilidad records and their events. It then reverses each programacion's hours and cost on
' its document item and support item, and deactivates or detaches the programacion. It finishes by
' rebuilding the report text, removing the OT's expense details and re-totalling the OT. The
' string-returning routines report errors as a message, where empty means success, and removal
' runs most later steps only while that message is still empty. All data access goes through
' samm_datos entity classes and their filter-string query helpers.
Imports capadatos

Partial Public Class Reporte

    ''' <summary>
    ''' Recomputes the duration and start time of each programacion in the list from an activity
    ''' string of 'id@hours' items separated by '|'. Each entry after the first starts where the
    ''' previous list entry ends, unless an earlier entry with the same OT and activity already
    ''' fixed its start. The list is changed in place and handed back through the ByRef parameter.
    ''' </summary>
    Private Shared Function f_str_EditarActividades(ByVal p_dbl_duracion As Double, ByVal p_int_idUsuario As Integer, ByVal p_str_actividades As String, ByVal p_str_eid As String, ByVal p_str_uid As String, ByRef p_objV_programaciones As Collections.ArrayList, ByVal p_dat_fechaInicial As Date, ByVal p_dat_fechafinal As Date) As String
        Dim l_dbl_duracionActividades As Double
        Dim l_str_mensaje As String = ""
        Dim l_int_indice = 0
        Dim l_bol_agregarActividad As Boolean = False
        Dim l_bol_procesado As Boolean = False
        Dim l_str_programaciones As String = "" 'datos de iniciales 
        Dim l_int_secuencia As Integer
        Dim l_int_secuenciaPrincipal As Integer = 0
        Dim t_double_duracion = p_dbl_duracion
        Dim l_objV_programaciones As Collections.ArrayList = p_objV_programaciones
        Dim l_objV_actividades As New Collections.ArrayList
        Dim l_objp_programacionn As samm_datos.ort_programacion = Nothing

        'recorrer cantidad de actividades devueltas
        Dim longitud = p_str_actividades.Split(CChar("|")).Length
        ' longitud counts every item, duplicates included, and is used only as the even-split
        ' divisor when the summed hours are zero.
        Dim l_str_actividad As String
        ' Sums the hours of each distinct activity id once, taking the first item seen for that
        ' id; '5@2|7@6|5@3' sums to 8 and leaves 5@3 out. An empty string, or an item without '@',
        ' makes the index (1) throw.
        For Each l_str_actividad In p_str_actividades.Split(CChar("|"))
            If Not l_objV_actividades.Contains(l_str_actividad.Split(CChar("@"))(0)) Then
                l_dbl_duracionActividades += CDbl(l_str_actividad.Split(CChar("@"))(1))
                l_objV_actividades.Add(l_str_actividad.Split(CChar("@"))(0))
            End If
        Next

        l_int_secuencia = 1
        For index = 0 To l_objV_programaciones.Count - 1
            l_objp_programacionn = CType(l_objV_programaciones(index), samm_datos.ort_programacion)
            If l_int_indice = 0 Then
                l_int_indice = l_objp_programacionn.a_int_id_documento_ot
                'aumentamos le consecutivo
            ElseIf Not (l_int_indice = l_objp_programacionn.a_int_id_documento_ot) Then
                l_int_indice = l_objp_programacionn.a_int_id_documento_ot
                t_double_duracion = p_dbl_duracion
                l_int_secuenciaPrincipal += 1
            End If

            'Actualizamos datos iniciales ----------------------------------------------------
            For Each l_str_actvdd In p_str_actividades.Split(CChar("|"))
                With l_objp_programacionn
                    ' Several items can match the same activity; each match overwrites the
                    ' duration, so the last matching item wins.
                    If .a_int_id_catalogo_actividad = CInt(l_str_actvdd.Split(CChar("@"))(0)) Then
                        ' With p_dbl_duracion 4 and items '5@2|7@6' the sum is 8, so activity 5
                        ' gets 2*4/8 = 1 hour and activity 7 gets 6*4/8 = 3, keeping the total at
                        ' 4. If the summed hours are 0 the total is split evenly by item count. A
                        ' duration of 0 or less keeps each item's own hours.
                        If p_dbl_duracion > 0 Then
                            If l_dbl_duracionActividades > 0 Then
                                .a_dbl_duracion = (CDbl(l_str_actvdd.Split(CChar("@"))(1)) * t_double_duracion / l_dbl_duracionActividades)
                            Else
                                .a_dbl_duracion = (t_double_duracion / longitud)
                            End If
                        Else
                            .a_dbl_duracion = l_str_actvdd.Split(CChar("@"))(1)
                        End If
                        l_bol_agregarActividad = True
                    End If
                    ' Entries after the first get a new start only when one of the items matched
                    ' their activity; unmatched entries keep their start.
                    If index > 0 Then
                        If l_bol_agregarActividad Then
                            If l_int_indice = .a_int_id_documento_ot Then
                                ' l_str_programaciones is a ledger of 'ot|activity|start,'
                                ' records. A record already written for the same OT and activity
                                ' fixes this entry's start, so repeats of one pair share a start.
                                ' The start is stored as text in the current culture's date format
                                ' and converted back when read.
                                For Each activid In l_str_programaciones.Split(CChar(","))
                                    If Not (activid = "") Then
                                        If CInt(activid.Split("|")(0)) = .a_int_id_documento_ot And CInt(activid.Split("|")(1)) = .a_int_id_catalogo_actividad Then
                                            l_bol_procesado = True
                                            .a_dat_desde_fh = activid.Split("|")(2)
                                        End If
                                    End If
                                Next
                                If Not l_bol_procesado Then
                                    ' Otherwise the entry chains onto the previous list entry: a
                                    ' previous start of 08:00 with 1.5 hours gives 09:30.
                                    .a_dat_desde_fh = CType(l_objV_programaciones(index - 1), samm_datos.ort_programacion).a_dat_desde_fh.AddHours(CType(l_objV_programaciones(index - 1), samm_datos.ort_programacion).a_dbl_duracion)
                                Else
                                    l_bol_procesado = False
                                End If
                            Else
                                .a_dat_desde_fh = p_dat_fechaInicial.AddHours(p_dbl_duracion * l_int_secuenciaPrincipal)
                            End If
                            l_bol_procesado = False
                            If l_str_programaciones = "" Then
                                l_str_programaciones &= .a_int_id_documento_ot & "|" & .a_int_id_catalogo_actividad & "|" & .a_dat_desde_fh & ","
                            Else
                                For Each actv In l_str_programaciones.Split(CChar(","))
                                    If Not (actv = "") Then
                                        If CInt(actv.Split("|")(0)) = .a_int_id_documento_ot And CInt(actv.Split("|")(1)) = .a_int_id_catalogo_actividad Then
                                            l_bol_procesado = True
                                        End If
                                    End If
                                Next
                                ' A ledger record is added only for an OT and activity pair not
                                ' yet recorded, so the first start written for a pair is the one
                                ' reused later.
                                If l_bol_procesado Then l_bol_procesado = False Else l_str_programaciones &= .a_int_id_documento_ot & "|" & .a_int_id_catalogo_actividad & "|" & .a_dat_desde_fh & ","
                            End If
                            l_bol_agregarActividad = False
                        End If
                    Else
                        ' The first entry always starts at p_dat_fechaInicial, whether or not its
                        ' activity matched an item, and anchors the chain for the rest of the
                        ' list.
                        If Not .a_dat_desde_fh = p_dat_fechaInicial Then
                            .a_dat_desde_fh = p_dat_fechaInicial
                        End If
                        If l_bol_agregarActividad Then
                            l_bol_procesado = False
                            If l_str_programaciones = "" Then
                                'guardando datos iniciales
                                l_str_programaciones &= .a_int_id_documento_ot & "|" & .a_int_id_catalogo_actividad & "|" & .a_dat_desde_fh & ","
                            Else
                                For Each actv In l_str_programaciones.Split(CChar(","))
                                    If Not (l_str_programaciones = "") Then
                                        If CInt(l_str_programaciones.Split("|")(0)) = .a_int_id_documento_ot And CInt(l_str_programaciones.Split("|")(1)) = .a_int_id_catalogo_actividad Then
                                            l_bol_procesado = True
                                        End If
                                    End If
                                Next
                                If l_bol_procesado Then l_bol_procesado = False Else l_str_programaciones &= .a_int_id_documento_ot & "|" & .a_int_id_catalogo_actividad & "|" & .a_dat_desde_fh & ","
                            End If
                            l_bol_agregarActividad = False
                        End If
                    End If
                End With
                l_int_secuencia += 1
            Next

            l_objV_programaciones(index) = l_objp_programacionn
        Next

        ' The list must not be empty here: Count - 1 would be -1 and the indexer would throw.
        With CType(l_objV_programaciones(l_objV_programaciones.Count - 1), samm_datos.ort_programacion)
            p_dat_fechafinal = .a_dat_desde_fh.AddHours(.a_dbl_duracion)
        End With

        p_objV_programaciones = l_objV_programaciones

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Returns an ot/duracion table for the OTs in p_dtt_ots whose current state does not allow
    ''' editing; editable OTs are left out. The input needs an 'ot' column convertible to Integer,
    ''' and each duration comes from f_dbl_duracionOTREP for the given report.
    ''' </summary>
    Public Shared Function f_dtt_OTsNOEliminarREPORTE(ByVal p_dtt_ots As DataTable, ByVal p_int_reporte As Integer, ByVal p_str_eid As String) As DataTable
        Dim r_dtt_ots As New DataTable
        r_dtt_ots.Columns.Add("ot", GetType(Integer))
        r_dtt_ots.Columns.Add("duracion", GetType(Double))

        For Each row As DataRow In p_dtt_ots.Rows
            Dim obj_documento As New samm_datos.doc_documento(CInt(row.Item("ot")), -1)
            Dim obj_documento_estadoTipoDocumento As New samm_datos.doc_estadoTipoDocumento(obj_documento.a_int_id_estadoTipoDocumento, -1)

            If Not obj_documento_estadoTipoDocumento.a_bol_editaDocumento Then
                r_dtt_ots.Rows.Add(r_dtt_ots.NewRow)
                r_dtt_ots.Rows(r_dtt_ots.Rows.Count - 1).Item("ot") = row.Item("ot")
                r_dtt_ots.Rows(r_dtt_ots.Rows.Count - 1).Item("duracion") = f_dbl_duracionOTREP(CInt(row.Item("ot")), p_int_reporte, p_str_eid)
            End If

            obj_documento_estadoTipoDocumento = Nothing
            obj_documento = Nothing
        Next

        Return r_dtt_ots
    End Function


    ''' <summary>
    ''' Sums duracion over the programaciones of this report and OT, restricted to the user with the
    ''' highest id_usuario among the active rows for them. The result is read from the aggregate
    ''' column a of the first returned row.
    ''' </summary>
    Public Shared Function f_dbl_duracionOTREP(ByVal p_int_ot As Integer, ByVal p_int_reporte As Integer, ByVal p_str_eid As String) As Double
        Dim t_dtt_duracionOT As New DataTable
        t_dtt_duracionOT = samm_datos.ort_programacion.f_dttort_programaciones("id_usuario = (select max(id_usuario) from ort_programacion where id_reportetecnico=" & p_int_reporte.ToString & " and active=1 and [id_documento.ot]=" & p_int_ot.ToString & " ) and id_reporteTecnico=" & p_int_reporte.ToString & " and [id_documento.ot]=" & p_int_ot.ToString, "1", "sum(duracion) as a", p_str_eid)
        Return CType(t_dtt_duracionOT.Rows(0).Item("a"), Double)
    End Function

    ''' <summary>
    ''' Takes one OT out of a technical report and undoes what its programaciones added. p_bol_unica
    ''' chooses between deactivating each programacion and keeping it with its OT id cleared.
    ''' Returns the first error message met, or an empty string.
    ''' </summary>
    Public Shared Function f_str_EliminarOTenREporte(ByVal p_int_reporte As Integer, ByVal p_int_ot As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_unica As Boolean) As String
        Dim t_dtt_actividades As DataTable
        Dim t_dtv_actividades As DataView
        Dim t_objp_programacion As samm_datos.ort_programacion = Nothing
        Dim t_objp_itemDocumento As samm_datos.doc_itemDocumento = Nothing
        Dim l_obj_reporte As samm_datos.ort_reporteTecnico
        Dim l_objs_soporteItemDocumento As samm_datos.doc_soporteItemDocumento = Nothing
        Dim l_str_mensaje As String = ""
        l_obj_reporte = New samm_datos.ort_reporteTecnico(p_int_reporte, p_int_idUsuario)
        ' Document items of the OT whose catalog is the activity of an active type-6 programacion
        ' in this report; the view is filtered per programacion below by id_catalogo.
        t_dtv_actividades = New DataView(samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_ot.ToString & " and id_catalogo in (select [id_catalogo.actividad] from ort_programacion where active = 1 and id_tipoProgramacion=" & 6 & "and id_reporteTecnico=" & p_int_reporte.ToString & " )", "", "id,id_catalogo", p_str_eid))
        ' All programaciones of the report and OT, in id order; this filter has no active
        ' condition.
        t_dtt_actividades = samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_int_reporte.ToString & "and [id_documento.ot]=" & p_int_ot.ToString, " id asc", " id ", p_str_eid)
        Dim l_dtt_trazabilidad As DataTable = samm_datos.equ_trazabilidad.f_dttequ_trazabilidades(" id_reporteTecnico=" & p_int_reporte & " and id_documento= " & p_int_ot, " id asc ", " id ", p_str_eid)

        ' Trazabilidad records and their events are deactivated before any hours are reversed. The
        ' first non-empty message stops this loop and skips the next one, so a failure here leaves
        ' programaciones and items unchanged.
        For Each l_dtr_trazabilidad As DataRow In l_dtt_trazabilidad.Rows
            Dim l_obj_trazabilidad As New samm_datos.equ_trazabilidad(CInt(l_dtr_trazabilidad("id")), p_int_idUsuario)
            Dim l_obj_evento As New samm_datos.dis_evento(l_obj_trazabilidad.a_int_id_evento, p_int_idUsuario)
            l_obj_evento.a_bol_active = False
            If l_str_mensaje = "" Then
                l_str_mensaje = l_obj_evento.f_strActivar(Nothing)
            Else
                Exit For
            End If
            l_obj_evento = Nothing
            If l_str_mensaje = "" Then
                l_str_mensaje = l_obj_trazabilidad.f_strActivar(Nothing)
            Else
                Exit For
            End If

            l_obj_trazabilidad = Nothing
        Next

        If l_str_mensaje = "" Then
            For Each lf_dr_actividad As DataRow In t_dtt_actividades.Rows
                t_objp_programacion = New samm_datos.ort_programacion(CInt(lf_dr_actividad("id")), p_int_idUsuario)
                ' When several items share the catalog, only the first row of the view is
                ' adjusted.
                t_dtv_actividades.RowFilter = "id_catalogo=" & t_objp_programacion.a_int_id_catalogo_actividad

                If t_dtv_actividades.Count > 0 Then
                    t_objp_itemDocumento = New samm_datos.doc_itemDocumento(CInt(t_dtv_actividades.Item(0).Item("id")), p_int_idUsuario)

                    ' If the helpers report 2 night hours and 0 holiday hours for an 8-hour
                    ' programacion, the executed quantity drops by 8, night hours by 2, holiday
                    ' hours by 0 and ordinary hours by 8 - 0 - 2 = 6.
                    t_objp_itemDocumento.a_dbl_cantidadEjecutado -= t_objp_programacion.a_dbl_duracion
                    t_objp_itemDocumento.a_dbl_horasNocturnas -= Aplicacion.f_dbl_horasNocturnas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid)
                    t_objp_itemDocumento.a_dbl_horasFestivas -= Aplicacion.f_dbl_horasFestivas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid)
                    t_objp_itemDocumento.a_dbl_horasOrdinales -= t_objp_programacion.a_dbl_duracion - Aplicacion.f_dbl_horasFestivas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid) - Aplicacion.f_dbl_horasNocturnas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid)
                    ' The item's executed cost is not changed on the object; the reduced total is
                    ' passed to f_str_guardarItemDocumento instead.
                    Dim t_dbl_nCostoTotalActividad = t_objp_itemDocumento.a_dbl_costoEjecutado - t_objp_programacion.a_dbl_costo

                    Dim l_int_idtipoDocumento As Integer = New samm_datos.doc_documento(t_objp_itemDocumento.a_int_id_documento, -1).a_int_id_tipodocumento()
                    ' Each counter is floored at 0, so reversing more hours than were recorded
                    ' never leaves a negative value.
                    If t_objp_itemDocumento.a_dbl_cantidadEjecutado < 0 Then
                        t_objp_itemDocumento.a_dbl_cantidadEjecutado = 0
                    End If

                    If t_objp_itemDocumento.a_dbl_horasNocturnas < 0 Then
                        t_objp_itemDocumento.a_dbl_horasNocturnas = 0
                    End If

                    If t_objp_itemDocumento.a_dbl_horasFestivas < 0 Then
                        t_objp_itemDocumento.a_dbl_horasFestivas = 0
                    End If

                    If t_objp_itemDocumento.a_dbl_horasOrdinales < 0 Then
                        t_objp_itemDocumento.a_dbl_horasOrdinales = 0
                    End If

                    If l_str_mensaje = "" Then
                        l_str_mensaje = sellario.Documento.f_str_guardarItemDocumento(t_objp_itemDocumento, l_int_idtipoDocumento, False, Nothing, t_objp_itemDocumento.f_str_getUid(), p_str_eid, p_int_idUsuario, True, t_dbl_nCostoTotalActividad, 0, "")
                    Else
                        Exit For
                    End If

                End If

                ' A programacion linked to a support item gets the same reversal there, cost
                ' included, with the same floor at 0.
                If t_objp_programacion.a_int_id_soporteItemDocumento > 0 Then
                    l_objs_soporteItemDocumento = New samm_datos.doc_soporteItemDocumento(t_objp_programacion.a_int_id_soporteItemDocumento, p_int_idUsuario)

                    l_objs_soporteItemDocumento.a_dbl_duracionEjecutada -= t_objp_programacion.a_dbl_duracion
                    l_objs_soporteItemDocumento.a_dbl_horasFestivas -= Aplicacion.f_dbl_horasFestivas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid)
                    l_objs_soporteItemDocumento.a_dbl_horasNocturnas -= Aplicacion.f_dbl_horasNocturnas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid)
                    l_objs_soporteItemDocumento.a_dbl_horasOrdinales -= t_objp_programacion.a_dbl_duracion - Aplicacion.f_dbl_horasFestivas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid) - Aplicacion.f_dbl_horasNocturnas(t_objp_programacion.a_dbl_duracion, t_objp_programacion.a_dat_desde_fh, p_str_eid)
                    l_objs_soporteItemDocumento.a_dbl_Costo -= t_objp_programacion.a_dbl_costo

                    If l_objs_soporteItemDocumento.a_dbl_duracionEjecutada < 0 Then
                        l_objs_soporteItemDocumento.a_dbl_duracionEjecutada = 0
                    End If

                    If l_objs_soporteItemDocumento.a_dbl_horasNocturnas < 0 Then l_objs_soporteItemDocumento.a_dbl_horasNocturnas = 0
                    If l_objs_soporteItemDocumento.a_dbl_horasFestivas < 0 Then l_objs_soporteItemDocumento.a_dbl_horasFestivas = 0
                    If l_objs_soporteItemDocumento.a_dbl_horasOrdinales < 0 Then l_objs_soporteItemDocumento.a_dbl_horasOrdinales = 0

                    ' This result is taken only when no earlier message exists for this row.
                    If l_str_mensaje = "" Then
                        l_str_mensaje = l_objs_soporteItemDocumento.f_strActualizar(Nothing)
                    End If
                End If

                ' The programacion itself is deactivated, or detached by setting its OT id to 0
                ' when p_bol_unica is set, only after its item and support item were saved. Any
                ' message ends the loop, so later programaciones are left untouched.
                If l_str_mensaje = "" Then
                    If l_str_mensaje = "" Then
                        If Not p_bol_unica Then
                            t_objp_programacion.a_bol_active = False
                            l_str_mensaje &= t_objp_programacion.f_strActivar(Nothing)
                        Else
                            t_objp_programacion.a_int_id_documento_ot = 0
                            l_str_mensaje &= t_objp_programacion.f_strActualizar(Nothing)
                        End If
                    Else
                        Exit For
                    End If
                Else
                    Exit For
                End If
            Next
        End If

        ' The report text is rebuilt and saved even when an earlier step failed, and the save
        ' result is not added to the message.
        l_obj_reporte.a_str_reporteTecnico = fp_str_obtenerDetalleOts(p_int_reporte)
        l_obj_reporte.f_strActualizar(Nothing)

        If l_str_mensaje = "" Then
            ' Expense details are removed, and then the OT totals recalculated, only when every
            ' step above succeeded.
            l_str_mensaje = f_str_eliminarOtDetallegastoenReporte(p_int_reporte, p_int_ot, p_int_idUsuario, p_str_eid, p_str_uid)
        End If

        If l_str_mensaje = "" Then
            l_str_mensaje &= sellario.Documento.f_str_totalizarDocumento(p_int_ot, False, p_str_eid, p_int_idUsuario)
        End If

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' The next report number comes from the count of all report rows, not the highest existing
    ''' number, so 41 reports give 42. Returns 0 if the query yields no row.
    ''' </summary>
    Public Shared Function f_int_consecutivoReporte(ByVal p_str_eid As String) As Integer
        Dim r_int_consecutivo As Integer = 0
        Dim dt_consecutivo As DataTable = samm_datos.ort_reporteTecnico.f_dttort_reporteTecnicos("", "1", "count(*)", p_str_eid)
        If dt_consecutivo.Rows.Count > 0 Then
            r_int_consecutivo = dt_consecutivo.Rows(0).Item(0) + 1
        End If
        Return r_int_consecutivo
    End Function

    Public Shared Function f_str_cambiarEstado(ByVal p_idOT As Integer, ByVal p_str_codigoEstado As String, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim r_str_mensaje As String = ""
        Dim obj_ot_original As New samm_datos.doc_documento_ot(p_idOT, p_int_usuario)
        Dim obj_estadoTipoDocumento_original As New samm_datos.doc_estadoTipoDocumento(obj_ot_original.a_int_id_estadoTipoDocumento, p_int_usuario)
        Dim obj_documento As New sellario.Documento
        ' The target state is looked up by its code among the states of the OT document type.
        Dim obj_estadoTipoDocumento_destino = New samm_datos.doc_estadoTipoDocumento(sellario.Documento.f_int_estadoDocumento(p_str_codigoEstado, enu_tipoDocumento.ot, p_str_eid), p_int_usuario)
        ' Moves the OT only forward: the target state's orden must exceed the current one. Going
        ' from 3 to 5 changes the state, while 5 to 3 or 3 to 3 does nothing and returns an empty
        ' message.
        If obj_estadoTipoDocumento_original.a_int_orden < obj_estadoTipoDocumento_destino.a_int_orden Then
            r_str_mensaje = obj_documento.f_str_cambiarEstadoDocumento(obj_ot_original, obj_estadoTipoDocumento_destino.a_int_id, p_str_eid, p_str_uid, p_int_usuario, p_str_eid, p_str_eid, "", Date.MinValue, True, Nothing, Nothing, Nothing)
        End If
        Return r_str_mensaje
    End Function

End Class
