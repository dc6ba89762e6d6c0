' Builds, rescales and saves the technician time entries (ort_programacion) that hang off a
' technical report of a work order, and records equipment meter readings against those entries.
' Creating a report turns an "activity@hours|..." list into one entry per distinct activity for
' each technician; editing reloads the report's stored entries and scales their durations to a new
' total. Both paths then check every entry for schedule overlap, add document items, persist
' through f_str_actualizarProgramacionesBD (which inserts the report first when its id is 0 and
' stamps the new id on the entries) and finally call f_bol_liquidarOTREP. Errors travel as string
' codes; an empty string means success, and each later step runs only while it is still empty.
Imports capadatos.samm_datos

Partial Public Class Reporte

#Region "Interfaz Publica"

#Region "Crear"

#Region "Dto"

    ''' <summary>
    ''' Rescales the stored entries of an existing report so they add up to p_dbl_duracion and
    ''' re-chains their start times from p_dat_fecha, one chain per technician. Returns "" or an
    ''' error code. v_dic_tiemposTecnicos maps each entry id to the change in hours (new minus old),
    ''' except in the zero-total branch, where it holds the new share itself; the map is passed on
    ''' to f_str_agregaItemDocumentoActividad.
    ''' </summary>
    Public Shared Function f_str_editarReporte(ByVal p_obj_reporte As ort_reporteTecnico, ByVal p_dbl_duracion As Double, ByVal p_dat_fecha As DateTime, ByVal p_bol_puedeReportar As Boolean, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_bol_mobile As Boolean) As String
        Dim v_objV_programaciones As New ArrayList()
        Dim v_str_error As String = ""
        Dim v_dic_tiemposTecnicos As New Dictionary(Of Integer, Double)
        ' The reference total is the summed duration of only one technician, the one with the
        ' highest id_usuario among the report's active entries. If technician 7 has 2h + 1h and
        ' technician 5 has 4h, the total is 3. Other technicians' entries are still scaled by this
        ' same ratio below.
        Dim v_dttProgramacionesExistentes As DataTable = ort_programacion.f_dttort_programaciones("id_usuario = (select max(id_usuario) from ort_programacion where id_reportetecnico=" & p_obj_reporte.a_int_id & " and active=1) and id_reporteTecnico=" & p_obj_reporte.a_int_id, "1", "sum(duracion) as duracion", p_str_eid)

        ' A SUM over no rows comes back as a single NULL row, so the IsDBNull test is what detects
        ' a report with no active entries for that technician.
        If v_dttProgramacionesExistentes.Rows.Count > 0 AndAlso Not IsDBNull(v_dttProgramacionesExistentes.Rows(0).Item("duracion")) Then

            Dim v_dbl_duracionExistente As Double = v_dttProgramacionesExistentes.Rows(0).Item("duracion")
            Dim v_dbl_duracionNueva As Double = p_dbl_duracion
            Dim v_dttFechaFinalProgramacionesExistentes As DataTable = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_reporte.a_int_id, "desde_fh", "top 1 desde_fh", p_str_eid)

            Dim v_dat_fecha As Date
            Dim v_dbl_acumuladoDuracion As Double = 0
            Dim v_intUsuario As Integer = 0


            ' Reloads every entry of the report, filtered only by report id, sorted by technician
            ' and then by start. The sort keeps each technician's rows together, which the
            ' per-technician date reset inside the loops depends on.
            v_dttProgramacionesExistentes = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_reporte.a_int_id, "id_usuario,desde_fh", "id,duracion,id_usuario", p_str_eid)

            v_dat_fecha = p_dat_fecha

            ' When the totals are equal, the ratio is 1: durations stay as they are, the recorded
            ' delta is 0, and only the start times are rebuilt.
            If v_dbl_duracionNueva = v_dbl_duracionExistente Then
                'reporta todas las actividades de todos los tecnicos
                For Each row As DataRow In v_dttProgramacionesExistentes.Rows
                    ' v_intUsuario starts at 0, so the first row always resets the clock. Each
                    ' later change of technician starts again at p_dat_fecha. For example, entries
                    ' of 2h and 1.5h from 08:00 become 08:00 and 10:00.
                    If v_intUsuario <> row("id_usuario") Then
                        v_dat_fecha = p_dat_fecha
                        v_intUsuario = row("id_usuario")
                    End If

                    Dim v_obj_programacionActual As New ort_programacion(row("id"), p_int_idUsuario)
                    ' If an id shows up twice, only the first delta is kept.
                    If Not v_dic_tiemposTecnicos.ContainsKey(v_obj_programacionActual.a_int_id) Then
                        v_dic_tiemposTecnicos.Add(v_obj_programacionActual.a_int_id, v_obj_programacionActual.a_dbl_duracion * v_dbl_duracionNueva / v_dbl_duracionExistente - v_obj_programacionActual.a_dbl_duracion)
                    End If
                    v_obj_programacionActual.a_dat_desde_fh = v_dat_fecha
                    v_objV_programaciones.Add(v_obj_programacionActual)
                    v_dat_fecha = v_dat_fecha.AddHours(v_obj_programacionActual.a_dbl_duracion)
                Next
            Else
                'reporte parcial de horas
                If p_bol_puedeReportar Then
                    ' Proportional scaling: each entry becomes old × new / existing. With an
                    ' existing total of 4h and a new total of 2h, a 3h entry becomes 1.5h and its
                    ' delta is -1.5.
                    If v_dbl_duracionExistente > 0 Then
                        v_dat_fecha = p_dat_fecha
                        'reporte parcial prorateado
                        For Each row As DataRow In v_dttProgramacionesExistentes.Rows

                            If v_intUsuario <> row("id_usuario") Then
                                v_dat_fecha = p_dat_fecha
                                v_intUsuario = row("id_usuario")
                            End If

                            Dim v_obj_programacionActual As New ort_programacion(row("id"), p_int_idUsuario)
                            If Not v_dic_tiemposTecnicos.ContainsKey(v_obj_programacionActual.a_int_id) Then
                                v_dic_tiemposTecnicos.Add(v_obj_programacionActual.a_int_id, v_obj_programacionActual.a_dbl_duracion * v_dbl_duracionNueva / v_dbl_duracionExistente - v_obj_programacionActual.a_dbl_duracion)
                            End If
                            v_obj_programacionActual.a_dbl_duracion = v_obj_programacionActual.a_dbl_duracion * v_dbl_duracionNueva / v_dbl_duracionExistente
                            v_obj_programacionActual.a_dat_desde_fh = v_dat_fecha
                            v_objV_programaciones.Add(v_obj_programacionActual)
                            v_dat_fecha = v_dat_fecha.AddHours(v_obj_programacionActual.a_dbl_duracion)
                        Next
                    Else

                        'reporte parcial prorateado
                        Dim tot As Integer = v_dttProgramacionesExistentes.Rows.Count
                        ' A total of zero or less cannot act as a ratio base, so the new duration
                        ' is split evenly over each technician's own entry count instead.
                        Dim v_ultimoID As Integer = 0
                        v_dat_fecha = p_dat_fecha

                        For Each row As DataRow In v_dttProgramacionesExistentes.Rows
                            If v_intUsuario <> row("id_usuario") Then
                                v_dat_fecha = p_dat_fecha
                                v_intUsuario = row("id_usuario")
                                ' tot is recounted on each change of technician, so the starting
                                ' count over all rows is always replaced at the first row. For
                                ' example, 3 entries and 6h give 2h each.
                                tot = v_dttProgramacionesExistentes.Select("id_usuario=" & v_intUsuario).Length
                            End If

                            Dim v_obj_programacionActual As New ort_programacion(row("id"), p_int_idUsuario)
                            If Not v_dic_tiemposTecnicos.ContainsKey(v_obj_programacionActual.a_int_id) Then
                                v_dic_tiemposTecnicos.Add(v_obj_programacionActual.a_int_id, v_dbl_duracionNueva / tot)
                            End If
                            v_obj_programacionActual.a_dbl_duracion = v_dbl_duracionNueva / tot
                            v_obj_programacionActual.a_dat_desde_fh = v_dat_fecha
                            v_ultimoID = v_obj_programacionActual.a_int_id
                            v_objV_programaciones.Add(v_obj_programacionActual)
                            v_dat_fecha = v_dat_fecha.AddHours(v_obj_programacionActual.a_dbl_duracion)
                        Next

                    End If
                Else

                    'solo puede reportar sus actividades y si hay actividades de otros tecnicos arroja noPuedeReportar
                    Dim dataview As New DataView(v_dttProgramacionesExistentes, "", "", DataViewRowState.CurrentRows)
                    ' Without the permission, any entry that belongs to another technician blocks
                    ' the whole edit with "noPuedeReportar".
                    dataview.RowFilter = "id_usuario<>" & p_int_idUsuario

                    If dataview.ToTable.Rows.Count > 0 Then
                        v_str_error = "noPuedeReportar"
                    Else
                        ' The filter is swapped so that only the caller's own entries remain;
                        ' dataview.Count below then counts just those.
                        dataview.RowFilter = "id_usuario=" & p_int_idUsuario
                        v_dat_fecha = p_dat_fecha

                        'rerporta solo las actividades del tecnico del operador que edita el reporte
                        For Each row As DataRow In dataview.ToTable.Rows

                            If v_intUsuario <> row("id_usuario") Then
                                v_dat_fecha = p_dat_fecha
                                v_intUsuario = row("id_usuario")
                            End If

                            Dim v_obj_programacionActual As New ort_programacion(row("id"), p_int_idUsuario)
                            ' Uses the same rule as the permitted path: proportional when the
                            ' existing total is positive, otherwise an even split over the
                            ' caller's entries.
                            Dim v_dbl_duracionCalculada As Double = If(v_dbl_duracionExistente > 0, v_obj_programacionActual.a_dbl_duracion * v_dbl_duracionNueva / v_dbl_duracionExistente, v_dbl_duracionNueva / dataview.Count)
                            If Not v_dic_tiemposTecnicos.ContainsKey(v_obj_programacionActual.a_int_id) Then
                                v_dic_tiemposTecnicos.Add(v_obj_programacionActual.a_int_id, v_dbl_duracionCalculada - v_obj_programacionActual.a_dbl_duracion)
                            End If
                            v_obj_programacionActual.a_dbl_duracion = v_dbl_duracionCalculada
                            v_obj_programacionActual.a_dat_desde_fh = v_dat_fecha
                            v_objV_programaciones.Add(v_obj_programacionActual)
                            v_dat_fecha = v_dat_fecha.AddHours(v_obj_programacionActual.a_dbl_duracion)

                        Next
                    End If
                End If
            End If
        Else
            ' No active activity in the report: nothing to rescale.
            v_str_error = "reporteSinProgramacion"
        End If

        ' Each rebuilt entry is checked with Programacion.f_int_validarHorario. The first positive
        ' result stops the loop and is appended to the code, e.g. "cruceEnActividad|42".
        If v_str_error = "" Then

            Dim v_int_verificarCruce As Integer = 0
            For Each v_obj_programacion As ort_programacion In v_objV_programaciones
                v_int_verificarCruce = Programacion.f_int_validarHorario(v_obj_programacion, "6", p_str_eid, True)
                If v_int_verificarCruce > 0 Then
                    'el tecnico ya tiene un reporte para ese horario
                    v_str_error = "cruceEnActividad|" & v_int_verificarCruce
                    Exit For
                End If
            Next
        End If

        If v_str_error = "" Then
            ' Document items are added before anything is persisted. A non-empty result skips both
            ' saving and the call that follows.
            v_str_error = f_str_agregaItemDocumentoActividad(v_objV_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, v_dic_tiemposTecnicos)

            If v_str_error = "" Then
                ' The report already has an id here, so no insert happens; this only passes the
                ' entries on to be stored.
                v_str_error = f_str_actualizarProgramacionesBD(v_objV_programaciones, p_obj_reporte, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile)

                If v_str_error = "" Then
                    ' Runs only after the entries were saved. Its Boolean result is not used.
                    f_bol_liquidarOTREP(p_obj_reporte.a_int_id, p_str_eid, p_int_idUsuario)
                End If
            End If
        End If

        If v_str_error = "" Then
            ' Rebuilds the report's text from fp_str_obtenerDetalleOts and saves the report
            ' through f_strActualizar, whose result is not read.
            p_obj_reporte.a_str_reporteTecnico = fp_str_obtenerDetalleOts(p_obj_reporte.a_int_id)
            p_obj_reporte.f_strActualizar()
        End If

        Return v_str_error

    End Function

    ''' <summary>
    ''' obtiene las actividades de la lista de items
    ''' </summary>
    ''' <param name="p_str_items">lista de id de items separados por comas</param>
    ''' <returns>id de actividades separados por comas</returns>
    Private Shared Function f_str_actividadesDesdeItems(ByVal p_str_items As String) As String
        ' An empty input returns "" without a query. Each piece goes through Long.Parse, which
        ' accepts surrounding spaces and throws on anything non-numeric, so only digits reach the
        ' IN clause. For example, "12, 15" queries id in (12,15); the id_catalogo values come back
        ' comma-joined through Miscelanea.f_str_campoToComas.
        If p_str_items <> "" Then
            Dim v_lst_ids As New List(Of String)
            For Each v_str_item As String In p_str_items.Split(","c)
                v_lst_ids.Add(Long.Parse(v_str_item).ToString())
            Next
            Return Miscelanea.f_str_campoToComas(doc_itemDocumento.f_dttdoc_itemDocumentos("id in (" & String.Join(",", v_lst_ids) & ")", "", "id_catalogo", ""), "id_catalogo")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' crea un reporte tecnico, y las actividades adscritas
    ''' </summary>
    ''' <param name="p_int_OT">id de la orden de trabajo</param>
    ''' <param name="p_obj_reporte">obj reporte a reportar</param>
    ''' <param name="p_str_actividades">actividades a reportar</param>
    ''' <param name="p_bln_actividadesSonItems">indica si lo que se envia en p_str_actividades son id de item_documento que se transformaran en actividades</param>
    ''' <param name="p_str_tecnicosAsignados">id de usuarios(tecnico) que se cargaran sus actividades reportadas</param>
    ''' <param name="p_dat_fecha">fecha del reporte</param>
    ''' <param name="p_dbl_duracion">duracion del reporte</param>
    ''' <param name="p_str_comentario">comentarios del reporte</param>
    ''' <param name="p_int_idUsuario">usuario que reporta</param>
    ''' <param name="p_str_eid">identificador de la empresa</param>
    ''' <param name="p_str_uid">ide del usuario que reporta</param>
    ''' <param name="p_bol_mobile">indica si la peticion proviene de mobile</param>
    Public Shared Function f_str_crearReporte(ByVal p_int_OT As Integer, ByRef p_obj_reporte As ort_reporteTecnico, ByVal p_str_actividades As String, ByVal p_bln_actividadesSonItems As Boolean, ByVal p_str_tecnicosAsignados As String, ByVal p_dat_fecha As DateTime, ByVal p_dbl_duracion As Double, ByVal p_str_comentario As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_mobile As Boolean) As String
        Dim v_str_error As String = ""
        Dim v_objV_programaciones As ArrayList = Nothing
        Dim v_seg_Seguridad As New Seguridad
        ' The permission is read from the profile of the calling user. It decides whether entries
        ' go to the listed technicians or only to the caller.
        v_seg_Seguridad.s_setPermisos(New seg_usuario(p_int_idUsuario, -1).a_int_id_perfil)
        Dim v_bln_puedeReportar As Boolean = v_seg_Seguridad.f_bln_tienePermiso("ort_reporteTecnico", "puedeReportar")
        Dim v_str_actividades As String = ""
        Dim v_obj_ot As New doc_documento_ot(p_int_OT, p_int_idUsuario)

        ' Or evaluates both state lookups. Cancelled and closed orders both return the "otabierta"
        ' code before anything is built.
        If v_obj_ot.a_int_id_estadoTipoDocumento = Documento.f_int_estadoDocumento("CAN", enu_tipoDocumento.ot, p_str_eid) Or v_obj_ot.a_int_id_estadoTipoDocumento = Documento.f_int_estadoDocumento("CER", enu_tipoDocumento.ot, p_str_eid) Then
            'si la ot fue cancelada o ya fue cerrada, no se pueden crear actividades
            Return "otabierta"
        End If

        If p_bln_actividadesSonItems Then
            'en la lista de actividades viene id de items, se extraen los id de catalogo_actividades sobre los cuales se reportaran
            v_str_actividades = f_str_actividadesDesdeItems(p_str_actividades)
            ' Catalog ids are turned into the "id@hours" format with zero hours: "5, 9" becomes
            ' "5@0|9@0". With zero hours listed, f_str_crearActividades splits p_dbl_duracion
            ' evenly across them.
            If v_str_actividades <> "" Then v_str_actividades = v_str_actividades.Replace(" ", "").Replace(",", "@0|") & "@0"
        Else
            v_str_actividades = p_str_actividades
        End If

        If v_str_actividades <> "" Then
            If v_bln_puedeReportar Then
                Dim v_str_tecnicosAsignados As String = p_str_tecnicosAsignados
                If v_str_tecnicosAsignados <> "" Then
                    ' v_objV_programaciones is passed ByRef: the first call creates the list and
                    ' later calls append to it, so the overlap check and the save see every
                    ' technician's entries. Error strings are concatenated, so a failure for any
                    ' technician leaves the result non-empty. CInt throws on a non-numeric id.
                    For Each v_str_usuario As String In v_str_tecnicosAsignados.Split(",")
                        v_str_error &= f_str_crearActividades(p_int_OT, p_obj_reporte, v_str_actividades, p_dbl_duracion, CInt(v_str_usuario), p_str_comentario, p_dat_fecha, p_int_idUsuario, p_str_eid, p_str_uid, v_objV_programaciones)
                    Next
                Else
                    v_str_error = "seleccioneTecnico"
                End If
            Else
                v_str_error = f_str_crearActividades(p_int_OT, p_obj_reporte, v_str_actividades, p_dbl_duracion, p_int_idUsuario, p_str_comentario, p_dat_fecha, p_int_idUsuario, p_str_eid, p_str_uid, v_objV_programaciones)
            End If
        Else
            v_str_error = "seleccioneActividad"
        End If


        If v_str_error = "" Then

            Dim v_int_verificarCruce As Integer = 0
            ' Same overlap check as in the edit path. It is reached only when activities were
            ' built, so the list is not Nothing here.
            For Each v_obj_programacion As ort_programacion In v_objV_programaciones
                v_int_verificarCruce = Programacion.f_int_validarHorario(v_obj_programacion, "6", p_str_eid, True)
                If v_int_verificarCruce > 0 Then
                    'el tecnico ya tiene un reporte para ese horario
                    v_str_error = "cruceEnActividad|" & v_int_verificarCruce
                    Exit For
                End If
            Next
        End If

        If v_str_error = "" Then

            If v_str_error = "" Then
                ' On the item route the document items already exist, so only manually listed
                ' activities get items created, with no time-change map.
                If Not p_bln_actividadesSonItems Then
                    v_str_error = f_str_agregaItemDocumentoActividad(v_objV_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, Nothing)
                End If

                If v_str_error = "" Then
                    ' For a new report (id 0) this inserts the report first and stamps its id onto
                    ' every entry before saving.
                    v_str_error = f_str_actualizarProgramacionesBD(v_objV_programaciones, p_obj_reporte, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile)
                End If

                If v_str_error = "" Then
                    f_bol_liquidarOTREP(p_obj_reporte.a_int_id, p_str_eid, p_int_idUsuario)
                    ' Runs after the settlement call, and only when saving succeeded.
                    s_editarCampoPrincipal(p_obj_reporte)
                End If
            End If
        End If

        Return v_str_error
    End Function

    ''' <summary>
    ''' Passes 0 as the equipment state, which the full overload treats as "keep the equipment's
    ''' current state".
    ''' </summary>
    Public Shared Function f_str_registraHorometro(ByRef p_obj_programacion As ort_programacion, ByVal p_int_idEquipo As Integer, ByVal p_dbl_horometro As Double, ByVal p_dat_fecha As DateTime, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEquipo As String, ByVal p_str_uid As String) As String
        Return f_str_registraHorometro(p_obj_programacion, p_int_idEquipo, p_dbl_horometro, p_dat_fecha, p_int_idUsuario, p_str_eidEquipo, p_str_uid, 0)
    End Function

    ''' <summary>
    ''' Validates the reading with Equipo.f_str_horometroValido, then builds a trace record (type 7,
    ''' key "horometroEnReporteTecnico") linked to the entry's report and work order. The trace and
    ''' the equipment are saved together.
    ''' </summary>
    Public Shared Function f_str_registraHorometro(ByRef p_obj_programacion As ort_programacion, ByVal p_int_idEquipo As Integer, ByVal p_dbl_horometro As Double, ByVal p_dat_fecha As DateTime, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEquipo As String, ByVal p_str_uid As String, ByVal p_int_idEstadoEquipo As Integer) As String
        Dim v_str_error As String = ""
        Dim v_obj_equipo As New equ_equipo(p_int_idEquipo, p_int_idUsuario)

        v_str_error = Equipo.f_str_horometroValido(p_dbl_horometro, p_int_idEquipo, p_dat_fecha)

        If v_str_error = "" Then
            Dim v_obj_trazabilidad As New equ_trazabilidad(p_int_idUsuario)
            With v_obj_trazabilidad
                .a_dat_fecha_ff = p_dat_fecha
                .a_dbl_horometro = p_dbl_horometro
                .a_int_id_equipo = v_obj_equipo.a_int_id
                .a_int_id_sucursal = v_obj_equipo.a_int_id_sucursal
                .a_int_id_tercero = v_obj_equipo.a_int_id_tercero
                .a_int_id_reporteTecnico = p_obj_programacion.a_int_id_reporteTecnico
                .a_int_id_documento = p_obj_programacion.a_int_id_documento_ot
                .a_int_id_tipoTrazabilidad = 7
                .a_str_trazabilidad = "horometroEnReporteTecnico"

                ' A positive state id overrides both the trace and the equipment. Otherwise the
                ' trace copies the equipment's current state.
                If p_int_idEstadoEquipo > 0 Then
                    .a_int_id_estadoEquipo = p_int_idEstadoEquipo
                    v_obj_equipo.a_int_id_estadoEquipo = p_int_idEstadoEquipo
                Else
                    .a_int_id_estadoEquipo = v_obj_equipo.a_int_id_estadoEquipo
                End If

            End With
            ' The equipment's current reading and last-read date only move forward. With a current
            ' reading of 1200, a validated reading of 1150 is still traced, but the equipment
            ' stays at 1200.
            If p_dbl_horometro > v_obj_equipo.a_dbl_horometroActual Then
                v_obj_equipo.a_dat_ultimaLectura_fh = p_dat_fecha
                v_obj_equipo.a_dbl_horometroActual = p_dbl_horometro
            End If

            ' Saving uses p_str_eidEquipo, the equipment's company id, rather than a report-level
            ' one.
            v_str_error = Equipo.f_str_regMovimiento(v_obj_trazabilidad, v_obj_equipo, p_str_uid, p_str_eidEquipo)

        End If
        Return v_str_error
    End Function

    ''' <summary>
    ''' Parses "activity@hours|activity@hours" into unsaved entries for one technician and appends
    ''' them to p_objV_programaciones. The error result is always "".
    ''' </summary>
    Private Shared Function f_str_crearActividades(ByVal p_int_OT As Integer, ByRef p_obj_reporte As ort_reporteTecnico, ByVal p_str_actividades As String, ByVal p_dbl_duracion As Double, ByVal p_int_idTecnico As Integer, ByVal p_str_comentario As String, ByVal p_dat_fecha As DateTime, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByRef p_objV_programaciones As ArrayList) As String
        Dim v_str_error As String = ""
        ' IIf evaluates both branches, so a new ArrayList is always created. The caller's list is
        ' reused whenever one is passed in.
        Dim v_objV_programaciones As ArrayList = IIf(p_objV_programaciones Is Nothing, New ArrayList(), p_objV_programaciones)

        Dim v_dbl_duracionAcum As Double
        Dim v_actNoRepetidas As New ArrayList
        ' Reset below to the number of distinct entries.
        Dim v_int_totalActividades As Integer = p_str_actividades.Split("|").Length

        ' First pass: sums the hours of each distinct activity id, ignoring repeats after the
        ' first. "3@2|4@1|3@5" gives a total of 3 hours and 2 activities. A piece without "@"
        ' throws on the (1) index.
        For Each v_str_actividad As String In p_str_actividades.Split("|")
            If Not v_actNoRepetidas.Contains(v_str_actividad.Split("@")(0)) Then
                v_dbl_duracionAcum += v_str_actividad.Split("@")(1)
                v_actNoRepetidas.Add(v_str_actividad.Split("@")(0))
            End If
        Next

        v_int_totalActividades = v_actNoRepetidas.Count
        v_actNoRepetidas = New ArrayList

        For Each v_str_actividad As String In p_str_actividades.Split("|")
            If Not v_actNoRepetidas.Contains(v_str_actividad.Split("@")(0)) Then
                Dim v_obj_programacionActual As New ort_programacion(0, p_int_idUsuario)
                With v_obj_programacionActual
                    If p_dbl_duracion > 0 Then
                        'prorratea con lo enviado
                        If v_dbl_duracionAcum > 0 Then

                            ' Prorates the requested duration by each activity's listed hours.
                            ' With p_dbl_duracion 6 and a total of 3, activity 3 gets 2×6/3 = 4h
                            ' and activity 4 gets 2h.
                            .a_dbl_duracion = v_str_actividad.Split("@")(1) * p_dbl_duracion / v_dbl_duracionAcum

                        Else
                            ' If every listed duration is zero, the requested duration is split
                            ' evenly over the distinct activities.
                            .a_dbl_duracion = (p_dbl_duracion / v_int_totalActividades)
                        End If
                    Else
                        ' If no positive duration is requested, the listed hours are used as they
                        ' are.
                        .a_dbl_duracion = v_str_actividad.Split("@")(1)
                    End If
                    .a_int_id_catalogo_actividad = v_str_actividad.Split("@")(0)
                    v_actNoRepetidas.Add(v_str_actividad.Split("@")(0))
                    .a_int_id_documento_ot = p_int_OT
                    .a_int_id_reporteTecnico = p_obj_reporte.a_int_id
                    .a_int_id_tipoProgramacion = enu_tipoProgramacion.reporte_tecnico
                    .a_int_id_usuario = p_int_idTecnico
                    .a_str_comentario = p_str_comentario
                    ' The start time is computed before the entry is added to the list, so the
                    ' lookup finds this technician's previous entry and not the entry itself.
                    .a_dat_desde_fh = f_dat_fechaSiguienteProgramacion(v_objV_programaciones, v_obj_programacionActual, p_dat_fecha, p_str_eid)
                    v_objV_programaciones.Add(v_obj_programacionActual)

                End With
            End If
        Next
        ' Hands the list, possibly newly created, back to the caller.
        p_objV_programaciones = v_objV_programaciones
        Return v_str_error
    End Function

    ''' <summary>
    ''' Returns when a new entry should start. It finds the latest entry for the same technician
    ''' already in the list and returns that entry's end: 08:00 + 1.5h gives 09:30. The database is
    ''' consulted only when the list is empty; a non-empty list with no entry for this technician
    ''' falls back to p_dat_fecha.
    ''' </summary>
    Private Shared Function f_dat_fechaSiguienteProgramacion(ByVal p_objV_programaciones As ArrayList, ByVal p_obj_programacion As ort_programacion, ByVal p_dat_fecha As DateTime, ByVal p_str_eid As String) As DateTime
        If p_objV_programaciones.Count > 0 Then
            For a As Integer = p_objV_programaciones.Count - 1 To 0 Step -1
                Dim v_programacionAnterior As ort_programacion = p_objV_programaciones(a)
                If v_programacionAnterior.a_int_id_usuario = p_obj_programacion.a_int_id_usuario Then
                    Return v_programacionAnterior.a_dat_desde_fh.AddHours(v_programacionAnterior.a_dbl_duracion)
                End If
            Next
        Else
            ' Only unsaved entries of a report that already exists look up the technician's latest
            ' stored entry in the same report and work order, and continue from where it ends.
            If p_obj_programacion.a_int_id = 0 And p_obj_programacion.a_int_id_reporteTecnico > 0 Then
                'busca en la bd la ultima fecha desde para el tecnico de la ot y rptec
                Dim v_dttProgramaciones As DataTable = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and [id_documento.ot]=" & p_obj_programacion.a_int_id_documento_ot & " and id_usuario=" & p_obj_programacion.a_int_id_usuario, "desde_fh desc", " top 1 id,desde_fh,duracion", p_str_eid)
                If v_dttProgramaciones.Rows.Count > 0 Then
                    Dim v_dat_fechaSiguiente As DateTime = v_dttProgramaciones.Rows(0).Item("desde_fh").ToString

                    Return v_dat_fechaSiguiente.AddHours(v_dttProgramaciones.Rows(0).Item("duracion"))
                End If
            End If

        End If
        Return p_dat_fecha
    End Function

    ''' <summary>
    ''' Overload with an extra flag. It inserts a new report, stamps the report id and its
    ''' a_str_trabajos text on the entries, then always delegates to the list-only overload,
    ''' returning that result.
    ''' </summary>
    Private Shared Function f_str_actualizarProgramacionesBD(ByVal p_objV_programaciones As ArrayList, ByRef p_obj_reporte As ort_reporteTecnico, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_mobile As Boolean, ByVal p_bol_enviarCorreo As Boolean) As String
        Dim v_str_error As String = ""

        If p_obj_reporte.a_int_id = 0 Then
            v_str_error = p_obj_reporte.f_strInsertar(p_str_uid, p_str_eid)
            If v_str_error = "" Then
                For Each v_obj_programacion As ort_programacion In p_objV_programaciones
                    v_obj_programacion.a_int_id_reporteTecnico = p_obj_reporte.a_int_id
                    v_obj_programacion.a_str_comentario = p_obj_reporte.a_str_trabajos
                Next
            End If
        End If
        Return f_str_actualizarProgramacionesBD(p_objV_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile)
    End Function

    ''' <summary>
    ''' Inserts the report when its id is 0, copying the new id and a_str_trabajos onto every entry.
    ''' The entries are then stored through the list-only overload with True as its last argument,
    ''' but only if the insert succeeded and the report has an id.
    ''' </summary>
    Private Shared Function f_str_actualizarProgramacionesBD(ByVal p_objV_programaciones As ArrayList, ByRef p_obj_reporte As ort_reporteTecnico, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_mobile As Boolean) As String
        Dim v_str_error As String = ""
        If p_obj_reporte.a_int_id = 0 Then
            v_str_error = p_obj_reporte.f_strInsertar(p_str_uid, p_str_eid)
            If v_str_error = "" Then
                For Each v_obj_programacion As ort_programacion In p_objV_programaciones
                    v_obj_programacion.a_int_id_reporteTecnico = p_obj_reporte.a_int_id
                    v_obj_programacion.a_str_comentario = p_obj_reporte.a_str_trabajos
                Next
            End If
        End If


        If v_str_error = "" And p_obj_reporte.a_int_id > 0 Then
            v_str_error = f_str_actualizarProgramacionesBD(p_objV_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile, True)
        End If

        Return v_str_error
    End Function

#End Region

#End Region

#End Region

End Class
