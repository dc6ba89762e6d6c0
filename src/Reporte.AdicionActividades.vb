' Adds the requested catalog activities to a technical report's scheduling rows, once for each
' technician who has an active type-6 row on that report. Requested activities arrive as a
' pipe-separated list of "activity@hours" entries, where hours of 0 count as one unit. In
' extra-time mode, matching rows get longer, later rows are shifted and saved one at a time, and
' missing activities are appended. In the other mode, existing durations shrink to make room and
' missing activities are inserted. Queued rows are saved together after all technicians are
' processed, then passed with a per-row map of changed hours to
' f_str_agregaItemDocumentoActividad.
Imports System.Data.OleDb
Imports capadatos
Imports capadatos.samm_datos
Partial Public Class Reporte

    ''' <summary>
    ''' p_obj_programacion supplies only the report id and the OT id. p_dbl_masTiempo is spread per
    ''' unit of requested hours, and p_dat_fecha seeds f_dat_fechaSiguienteProgramacion. The result
    ''' joins the notices built here with the messages returned by the save, item and recalculation
    ''' calls.
    ''' </summary>
    Public Shared Function f_str_agregarActividades(p_obj_programacion As ort_programacion, p_str_actividades As String, p_bol_agregarTiempo As Boolean, p_dbl_masTiempo As Double, p_dat_fecha As Date, p_int_idUsuario As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim l_dt_actividades As DataTable = Nothing, ldr_usuarios As DataTable, l_int_ultimoCod As Integer = 0, l_arr_actividadesAgregar As ArrayList
        Dim l_obj_programacion As ort_programacion = Nothing, l_arr_programaciones As ArrayList
        Dim l_str_error As String = "", l_bol_bien As Boolean = False
        ' Both strings live across all technicians. In extra-time mode l_str_actividadesAgregadas
        ' holds "id|start," entries; in the other mode it holds "id," entries.
        ' l_str_actividadesOcultas holds catalog names for the notice.
        Dim l_str_actividadesAgregadas As String = "", l_str_actividadesOcultas As String = ""
        ' Maps a row id to the hours added to or removed from that row. It is handed to
        ' f_str_agregaItemDocumentoActividad at the end.
        Dim l_dic_datosOriginales As New Dictionary(Of Integer, Double)
        Dim l_arr_actividadesNoConfiguradas As New ArrayList
        l_arr_programaciones = New ArrayList

        l_arr_actividadesAgregar = New ArrayList

        'Información del reglón
        ldr_usuarios = seg_usuario.f_dttseg_usuarios("id in (select id_usuario from ort_programacion where active=1 and id_tipoprogramacion=" & 6 & " and [id_reporteTecnico]=" & p_obj_programacion.a_int_id_reporteTecnico & ")", "", "id,nombre", p_str_eid)

        'Total horas de las actividades
        Dim l_dbl_actividadesHoras As Double = 0
        ' Only entries exactly equal to "0@0" are dropped; Contains is just a quick pre-check. For
        ' example, "5@2|0@0|7@0" becomes "5@2|7@0", and "10@0" would be kept.
        If p_str_actividades.Contains("0@0") Then p_str_actividades = String.Join("|", Array.FindAll(p_str_actividades.Split("|"), Function(s) s <> "0@0"))
        For Each dtr As String In p_str_actividades.Split("|")
            If dtr <> "0@0" Then
                ' Only the first entry for an id counts, and entries without "@" are skipped. For
                ' example, "5@2|7@0|5@3" gives a total of 2 + 1 = 3.
                If dtr.Contains("@") AndAlso Not l_arr_actividadesAgregar.Contains(dtr.Split("@")(0)) Then
                    l_arr_actividadesAgregar.Add(dtr.Split("@")(0))
                    If dtr.Split("@")(1) = 0 Then
                        l_dbl_actividadesHoras += 1
                    Else
                        l_dbl_actividadesHoras += dtr.Split("@")(1)
                    End If
                End If
            End If
        Next
        ' Set while searching l_str_actividadesAgregadas for a matching activity, and cleared once
        ' it has been used.
        Dim l_bol_salir As Boolean = False

        Dim l_dat_hastaCorrido As Date
        ' The running estimated end time. It is never reset, so it carries over from one activity
        ' and one technician to the next.
        Dim l_dat_desdeCorridoEstimado As Date
        For Each ldr_usuario As DataRow In ldr_usuarios.Rows
            ' Reset per technician so the "already present" checks only reflect this technician's
            ' rows.
            l_arr_actividadesAgregar = New ArrayList

            If p_bol_agregarTiempo Then

                ' Loads this technician's rows for the same report and OT, earliest start first.
                l_dt_actividades = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and [id_documento.ot]=" & p_obj_programacion.a_int_id_documento_ot & "and id_usuario=" & ldr_usuario("id"), "desde_fh asc ", "id,[id_catalogo.actividad],desde_fh,duracion", p_str_eid)

                Dim l_arr_actividadesExtendidas As New ArrayList
                For Each l_str_actividad As String In p_str_actividades.Split("|")
                    ' A repeated activity id in the list is extended only once.
                    If l_arr_actividadesExtendidas.Contains(l_str_actividad.Split("@")(0)) Then Continue For
                    l_arr_actividadesExtendidas.Add(l_str_actividad.Split("@")(0))
                    l_dt_actividades.DefaultView.RowFilter = "id_catalogo.actividad='" & l_str_actividad.Split("@")(0) & "'"
                    l_dt_actividades.DefaultView.RowStateFilter = DataViewRowState.CurrentRows
                    If l_dt_actividades.DefaultView.ToTable.Rows.Count > 0 Then

                        '---Actualizo los rows de la primera actividad
                        For Each l_dtr_actividad As DataRow In l_dt_actividades.DefaultView.ToTable.Rows
                            l_obj_programacion = New ort_programacion(l_dtr_actividad("id"), p_int_idUsuario)
                            ' Every matching row gets the same increment, whatever hours were
                            ' requested for it. For example, 6 extra hours over a total of 3 add 2
                            ' hours to each matching row.
                            l_obj_programacion.a_dbl_duracion = l_obj_programacion.a_dbl_duracion + p_dbl_masTiempo / l_dbl_actividadesHoras
                            ' After the loop, this holds the end of the last matching row in start
                            ' order.
                            l_dat_desdeCorridoEstimado = l_obj_programacion.a_dat_desde_fh.AddHours(l_obj_programacion.a_dbl_duracion)
                            l_arr_programaciones.Add(l_obj_programacion)


                            ' Records the added hours per row id. Dictionary.Add throws if the
                            ' same row id arrives twice.
                            l_dic_datosOriginales.Add(l_obj_programacion.a_int_id, p_dbl_masTiempo / l_dbl_actividadesHoras)
                        Next
                        ' Replacing the filter drops the activity condition. The view now holds
                        ' every row of this technician that starts after the last matching row,
                        ' whatever its activity. The MM/dd/yyyy form is the date literal format
                        ' that DataView expressions expect.
                        l_dt_actividades.DefaultView.RowFilter = " desde_fh > #" & l_obj_programacion.a_dat_desde_fh.ToString("MM/dd/yyyy HH:mm:ss") & "#"
                        If l_dt_actividades.DefaultView.ToTable.Rows.Count > 0 Then

                            l_int_ultimoCod = 0
                            For I As Integer = 0 To l_dt_actividades.DefaultView.ToTable.Rows.Count - 1
                                Dim l_obj_programacionSiguiente As ort_programacion = New ort_programacion(l_dt_actividades.DefaultView.ToTable.Rows(I)("id"), p_int_idUsuario)

                                ' l_int_ultimoCod is reset before each run, so the first following
                                ' row starts at the estimated end. Later rows chain from the row
                                ' before them.
                                If l_int_ultimoCod = 0 Then
                                    l_obj_programacionSiguiente.a_dat_desde_fh = l_dat_desdeCorridoEstimado
                                    l_int_ultimoCod = l_obj_programacionSiguiente.a_int_id_catalogo_actividad
                                Else
                                    Dim l_obj_programacionAnterior As ort_programacion = Nothing
                                    If I > 0 Then
                                        ' The previous row is re-read by id, so its start and
                                        ' duration are whatever is stored when it is read.
                                        l_obj_programacionAnterior = New ort_programacion(l_dt_actividades.DefaultView.ToTable.Rows(I - 1)("id"), p_int_idUsuario)
                                    Else
                                        l_obj_programacionAnterior = New ort_programacion(l_dt_actividades.DefaultView.ToTable.Rows(I)("id"), p_int_idUsuario)
                                    End If

                                    ' Consecutive rows of the same activity share one start; a
                                    ' change of activity chains after the previous row. For
                                    ' example, a previous row at 10:00 lasting 2 hours puts the
                                    ' next one at 12:00.
                                    If l_int_ultimoCod = l_obj_programacionSiguiente.a_int_id_catalogo_actividad Then

                                        l_obj_programacionSiguiente.a_dat_desde_fh = l_obj_programacionAnterior.a_dat_desde_fh
                                    Else
                                        l_obj_programacionSiguiente.a_dat_desde_fh = l_obj_programacionAnterior.a_dat_desde_fh.AddHours(l_obj_programacionAnterior.a_dbl_duracion)
                                        l_int_ultimoCod = l_obj_programacionSiguiente.a_int_id_catalogo_actividad
                                    End If
                                End If
                                ' These shifted rows are saved immediately, unlike the queued
                                ' rows, which are saved at the end.
                                l_obj_programacionSiguiente.f_strActualizar(Nothing)
                                l_obj_programacionSiguiente = Nothing
                            Next
                            If Not l_arr_actividadesAgregar.Contains(l_str_actividad.Split("@")(0)) Then
                                l_arr_actividadesAgregar.Add(l_str_actividad.Split("@")(0))
                            End If
                        End If
                        ' Records the activity with the start of its last matching row. The loop
                        ' at 151 reads it back so that new rows for other technicians with the
                        ' same activity reuse that start.
                        l_str_actividadesAgregadas &= l_str_actividad.Split("@")(0) & "|" & l_obj_programacion.a_dat_desde_fh & ","
                    End If
                    ' Reloading clears the view filters before the next requested activity is
                    ' processed.
                    l_dt_actividades = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and [id_documento.ot]=" & p_obj_programacion.a_int_id_documento_ot & "and id_usuario=" & ldr_usuario("id"), "desde_fh asc ", "id,[id_catalogo.actividad],desde_fh,duracion", p_str_eid)
                Next
                ' Fresh read after the extensions and shifts, still ordered by start.
                l_dt_actividades = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and [id_documento.ot]=" & p_obj_programacion.a_int_id_documento_ot & "and id_usuario=" & ldr_usuario("id"), "desde_fh asc ", "id,[id_catalogo.actividad],duracion,desde_fh", p_str_eid)

                Dim l_obj_programacionUltima As ort_programacion = Nothing
                If Not l_dt_actividades Is Nothing AndAlso l_dt_actividades.Rows.Count > 0 Then
                    ' The row with the latest start is taken as the point after which new
                    ' activities are placed.
                    l_obj_programacionUltima = New ort_programacion(l_dt_actividades.Rows(l_dt_actividades.Rows.Count - 1)("id"), p_int_idUsuario)
                End If
                For Each l_dtr_actividad As DataRow In l_dt_actividades.Rows
                    l_obj_programacion = New ort_programacion(l_dtr_actividad("id"), p_int_idUsuario)

                    ' Marks every activity this technician already has, so the next loop only
                    ' creates the missing ones.
                    l_arr_actividadesAgregar.Add(l_obj_programacion.a_int_id_catalogo_actividad.ToString)
                Next

                For Each l_str_actividad As String In p_str_actividades.Split("|")
                    If l_str_actividad <> "0@0" Then
                        If Not l_arr_actividadesAgregar.Contains(l_str_actividad.Split("@")(0)) Then
                            l_arr_actividadesAgregar.Add(l_str_actividad.Split("@")(0))
                            ' Id 0 marks a row that does not exist yet.
                            l_obj_programacion = New ort_programacion(0, p_int_idUsuario)
                            With l_obj_programacion
                                ' Duration scales by the activity's share of the total. Example: a
                                ' total of 3 and 6 extra hours give 2 hours for an item with hours
                                ' 0, and 2 × 2 = 4 for an item with hours 2.
                                If l_str_actividad.Split("@")(1) = 0 Then
                                    .a_dbl_duracion = p_dbl_masTiempo / l_dbl_actividadesHoras
                                Else
                                    .a_dbl_duracion = l_str_actividad.Split("@")(1) * (p_dbl_masTiempo / l_dbl_actividadesHoras)
                                End If

                                .a_int_id_catalogo_actividad = l_str_actividad.Split("@")(0)
                                .a_int_id_documento_ot = p_obj_programacion.a_int_id_documento_ot
                                .a_int_id_reporteTecnico = p_obj_programacion.a_int_id_reporteTecnico
                                .a_int_id_tipoProgramacion = enu_tipoProgramacion.reporte_tecnico
                                .a_int_id_usuario = ldr_usuario("id")

                                ' A technician with no rows gets a start from
                                ' f_dat_fechaSiguienteProgramacion, based on the queue built so
                                ' far and p_dat_fecha.
                                If l_obj_programacionUltima Is Nothing Then
                                    .a_dat_desde_fh = f_dat_fechaSiguienteProgramacion(l_arr_programaciones, l_obj_programacion, p_dat_fecha, p_str_eid)
                                    l_str_actividadesAgregadas &= .a_int_id_catalogo_actividad & "|" & .a_dat_desde_fh & ","
                                    l_dat_desdeCorridoEstimado = .a_dat_desde_fh.AddHours(.a_dbl_duracion)
                                Else
                                    ' With nothing recorded yet, the new row starts where the
                                    ' latest row ends. For example, a row at 08:00 lasting 3 hours
                                    ' gives 11:00.
                                    If l_str_actividadesAgregadas = "" Then
                                        .a_dat_desde_fh = l_obj_programacionUltima.a_dat_desde_fh.AddHours(l_obj_programacionUltima.a_dbl_duracion)
                                        l_str_actividadesAgregadas &= .a_int_id_catalogo_actividad & "|" & .a_dat_desde_fh & ","
                                        l_dat_desdeCorridoEstimado = .a_dat_desde_fh.AddHours(.a_dbl_duracion)
                                        l_arr_actividadesNoConfiguradas.Add(New cat_catalogo_actividad(.a_int_id_catalogo_actividad, p_int_idUsuario).a_str_catalogo)
                                    Else
                                        ' Looks for the same activity already placed, possibly for
                                        ' an earlier technician. If found, its start is reused so
                                        ' technicians share the slot.
                                        For Each l_str_x As String In l_str_actividadesAgregadas.Split(",")
                                            If l_str_x <> "" Then
                                                If CInt(l_str_x.Split("|")(0)) = .a_int_id_catalogo_actividad Then
                                                    l_bol_salir = True
                                                    l_dat_hastaCorrido = l_str_x.Split("|")(1)
                                                End If
                                            End If
                                        Next
                                        If l_bol_salir Then
                                            .a_dat_desde_fh = l_dat_hastaCorrido
                                            l_bol_salir = False
                                        Else
                                            ' An activity not seen before is stacked at the
                                            ' running estimated end, recorded, and the estimate
                                            ' moves past its duration.
                                            .a_dat_desde_fh = l_dat_desdeCorridoEstimado
                                            l_str_actividadesAgregadas &= .a_int_id_catalogo_actividad & "|" & .a_dat_desde_fh & ","
                                            l_arr_actividadesNoConfiguradas.Add(New cat_catalogo_actividad(l_str_actividad.Split("@")(0), p_int_idUsuario).a_str_catalogo)
                                            l_dat_desdeCorridoEstimado = .a_dat_desde_fh.AddHours(.a_dbl_duracion)
                                        End If
                                    End If
                                End If
                                ' Queued and saved later together with the other rows.
                                l_arr_programaciones.Add(l_obj_programacion)
                            End With
                        End If
                    End If
                Next
            Else
                ' Shrink mode: existing work is compressed so that the new activities fit.
                Dim l_dbl_duracionInicial As Double = 0
                l_dt_actividades = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and [id_documento.ot]=" & p_obj_programacion.a_int_id_documento_ot & "and id_usuario=" & ldr_usuario("id"), "desde_fh", "id,duracion,desde_fh,[id_catalogo.actividad]", p_str_eid)
                For Each ldr_actividadesIniciales As DataRow In l_dt_actividades.Rows
                    l_dbl_duracionInicial += ldr_actividadesIniciales("duracion")
                Next
                ' A technician with no rows here has nothing to shrink, so new activities keep their hours.
                Dim l_dbl_factor As Double = IIf(l_dbl_duracionInicial = 0, 1, l_dbl_duracionInicial / (l_dbl_duracionInicial + l_dbl_actividadesHoras))
                ' Each existing row of this technician is reloaded so that its duration and start
                ' can be changed and queued.
                For Each ldr_actividadesIniciales As DataRow In l_dt_actividades.Rows
                    l_obj_programacion = New ort_programacion(ldr_actividadesIniciales("id"), p_int_idUsuario)

                    'Validar que ya exista en BD
                    For Each l_str_actividad As String In p_str_actividades.Split("|")
                        ' The test filters the whole table, not the current row. Its result is
                        ' therefore the same for every row of this technician.
                        Dim l_dvw_actividades As New DataView(l_dt_actividades)

                        l_dvw_actividades.RowStateFilter = DataViewRowState.CurrentRows
                        l_dvw_actividades.RowFilter = "id_catalogo.actividad='" & l_str_actividad.Split("@")(0).ToString & "'"
                        If l_dvw_actividades.ToTable.Rows.Count > 0 Then
                            l_bol_bien = True
                        End If
                        l_dvw_actividades = Nothing
                        If l_bol_bien Then
                            If Not l_arr_actividadesAgregar.Contains(l_str_actividad.Split("@")(0)) Then
                                l_arr_actividadesAgregar.Add(l_str_actividad.Split("@")(0))
                            End If
                        End If
                    Next

                    ' If a requested activity already exists, the row keeps its duration and the
                    ' map records 0. Otherwise the row shrinks by the factor.
                    If l_bol_bien Then
                        l_bol_bien = False
                        l_dic_datosOriginales.Add(l_obj_programacion.a_int_id, 0)
                    Else

                        ' The map stores the signed change. For example, a duration of 4 with 8
                        ' existing hours and a total of 2 becomes 4 × 8 / 10 = 3.2, and -0.8 is
                        ' recorded.
                        l_dic_datosOriginales.Add(l_obj_programacion.a_int_id, l_obj_programacion.a_dbl_duracion * l_dbl_duracionInicial / (l_dbl_duracionInicial + l_dbl_actividadesHoras) - l_obj_programacion.a_dbl_duracion)
                        l_obj_programacion.a_dbl_duracion = l_obj_programacion.a_dbl_duracion * l_dbl_duracionInicial / (l_dbl_duracionInicial + l_dbl_actividadesHoras)
                    End If

                    ' Each row is rescheduled against the rows already queued, so they pack in
                    ' table order from p_dat_fecha.
                    l_obj_programacion.a_dat_desde_fh = f_dat_fechaSiguienteProgramacion(l_arr_programaciones, l_obj_programacion, p_dat_fecha, p_str_eid)

                    l_arr_programaciones.Add(l_obj_programacion)
                    ' This entry is an Integer, while the ids checked at 220 are strings.
                    ' ArrayList.Contains compares with Equals, so the DataView test at 227 is what
                    ' decides whether the activity exists.
                    l_arr_actividadesAgregar.Add(l_obj_programacion.a_int_id_catalogo_actividad)
                Next
                ' The flag is reused below as the duplicate marker for the notice list.
                l_bol_bien = False
                For Each l_str_actividad As String In p_str_actividades.Split("|")

                    If Not l_arr_actividadesAgregar.Contains(l_str_actividad.Split("@")(0)) Then

                        Dim l_dvw_actividades As New DataView(l_dt_actividades)

                        l_dvw_actividades.RowStateFilter = DataViewRowState.CurrentRows
                        l_dvw_actividades.RowFilter = "id_catalogo.actividad='" & l_str_actividad.Split("@")(0).ToString & "'"

                        ' No row of that activity exists for this technician, so a new one is
                        ' created at the reduced size.
                        If l_dvw_actividades.ToTable.Rows.Count = 0 Then
                            l_arr_actividadesAgregar.Add(l_str_actividad.Split("@")(0))

                            l_obj_programacion = New ort_programacion(0, p_int_idUsuario)

                            With l_obj_programacion
                                If l_str_actividad.Split("@")(1) = 0 Then
                                    ' The same factor is applied to the requested hours, with 0
                                    ' treated as 1 and reported in "$$". Example: 8 existing hours
                                    ' and a total of 2 give 0.8 hours. With no existing rows the
                                    ' factor is 1.
                                    .a_dbl_duracion = 1 * l_dbl_factor
                                    ' Only entries with hours 0 are reported as not configured.
                                    l_arr_actividadesNoConfiguradas.Add(New cat_catalogo_actividad(l_str_actividad.Split("@")(0), p_int_idUsuario).a_str_catalogo)
                                Else
                                    .a_dbl_duracion = l_str_actividad.Split("@")(1) * l_dbl_factor
                                End If

                                .a_int_id_catalogo_actividad = l_str_actividad.Split("@")(0)
                                .a_int_id_documento_ot = p_obj_programacion.a_int_id_documento_ot
                                .a_int_id_reporteTecnico = p_obj_programacion.a_int_id_reporteTecnico
                                .a_int_id_tipoProgramacion = enu_tipoProgramacion.reporte_tecnico
                                .a_int_id_usuario = ldr_usuario("id")

                                ' The new row is placed after everything queued so far for any
                                ' technician.
                                l_obj_programacion.a_dat_desde_fh = f_dat_fechaSiguienteProgramacion(l_arr_programaciones, l_obj_programacion, p_dat_fecha, p_str_eid)

                                l_arr_programaciones.Add(l_obj_programacion)


                            End With
                        Else
                            ' An existing activity is listed once in the notice, even across
                            ' technicians. The first name is added without a check, and later ones
                            ' are checked against the "id," entries.
                            If l_str_actividadesOcultas = "" Then
                                l_str_actividadesOcultas &= (New cat_catalogo_actividad(l_str_actividad.Split("@")(0), p_int_idUsuario)).a_str_catalogo & ","
                                l_str_actividadesAgregadas &= l_str_actividad.Split("@")(0) & ","
                            Else
                                If l_str_actividadesAgregadas <> "" Then
                                    For Each l_str_x As String In l_str_actividadesAgregadas.Split(",")
                                        If l_str_x <> "" Then
                                            If l_str_x = l_str_actividad.Split("@")(0) Then
                                                l_bol_bien = True

                                            End If
                                        End If
                                    Next
                                End If

                                If Not l_bol_bien Then
                                    l_str_actividadesOcultas &= (New cat_catalogo_actividad(l_str_actividad.Split("@")(0), p_int_idUsuario)).a_str_catalogo & ","
                                    l_str_actividadesAgregadas &= l_str_actividad.Split("@")(0) & ","
                                End If
                            End If
                            ' Cleared so that the next requested activity starts a fresh duplicate
                            ' check.
                            l_bol_bien = False
                        End If
                        l_dvw_actividades = Nothing
                    End If

                Next

            End If
        Next
        ' The notice is emitted once, after all technicians, and only when some requested
        ' activity already exists.
        If l_str_actividadesOcultas <> "" Then
            ' The "$" prefix marks this notice type. The trailing comma of the list leaves an
            ' empty last piece, so the list ends with an extra "<br/>".
            l_str_error &= "$Las siguientes actividades estan existentes en esta OT <br/>"
            For Each l_str_x As String In l_str_actividadesOcultas.Split(",")
                l_str_error &= l_str_x & "<br/>"
            Next
        End If
        If l_arr_actividadesNoConfiguradas.Count > 0 Then
            ' The "$$" prefix marks the not-configured notice. These names come from entries with
            ' hours 0 in shrink mode, and from new rows placed after existing work in extra-time
            ' mode.
            l_str_error &= "$$" & "Las siguientes actividades no estan configuradas pero se agregaron con duracion 1 <br/>"
            Dim l_str_xxz As String = ""
            For Each L_str_x As String In l_arr_actividadesNoConfiguradas
                l_str_xxz &= L_str_x & "<br/>"
            Next
            l_str_error &= l_str_xxz
        End If

        ' Every queued row, changed or new, is saved in one call, and its message is appended.
        l_str_error &= f_str_actualizarProgramacionesBD(l_arr_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, False)
        ' An empty map is passed on as Nothing instead of as an empty dictionary.
        If l_dic_datosOriginales.Count = 0 Then
            l_dic_datosOriginales = Nothing
        Else
            '---Actualizacion de actividades
            For Each l_ort_programacion As ort_programacion In l_arr_programaciones
                ' For queued rows whose catalog activity was requested, the map gets their full
                ' duration keyed by row id. A row id already there keeps its recorded change.
                For Each l_str_actividad As String In p_str_actividades.Split("|")
                    If l_ort_programacion.a_int_id_catalogo_actividad = l_str_actividad.Split("@")(0) AndAlso Not l_dic_datosOriginales.ContainsKey(l_ort_programacion.a_int_id) Then
                        l_dic_datosOriginales.Add(l_ort_programacion.a_int_id, l_ort_programacion.a_dbl_duracion)
                    End If
                Next
            Next
        End If

        ' Receives the saved queue together with the hour changes per row id.
        l_str_error &= f_str_agregaItemDocumentoActividad(l_arr_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, l_dic_datosOriginales)
        ' Runs in both modes, and its Boolean result is not used.
        f_bol_liquidarOTREP(p_obj_programacion.a_int_id_reporteTecnico, p_str_eid, p_int_idUsuario)
        If p_bol_agregarTiempo Then
            ' Only extra-time mode recalculates dates for the whole OT and report, after the rows
            ' have been saved.
            l_str_error &= f_str_recalcularFechas(p_obj_programacion.a_int_id_documento_ot, p_obj_programacion.a_int_id_reporteTecnico, p_int_idUsuario, p_str_eid, p_str_uid)
        End If
        ' Empty when no notice was built and none of the called steps returned a message.
        Return l_str_error
    End Function


End Class
