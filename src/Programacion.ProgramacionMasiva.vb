' Creates technician bookings (ort_programacion records) for batches of work orders, shifts or
' postpones existing bookings, and assigns a technician to orders. Both mass-scheduling functions
' build one booking per order and technician and check it with f_int_validarHorario. They insert
' the booking only when no clash is reported, move a newly booked order to the PRO state, send a
' notification mail, and log every attempt as a row of a report table that is returned as XML
' after "ok|". f_str_ajustarMovimientoTecnicos writes moved bookings before checking them through
' f_str_validarProgramaciones, and writes the stored values back if the check fails. When asked,
' it uses s_moverAFechaHabil to push a booking off Sundays and holidays.
Imports System.Data.Common
Imports capadatos

Partial Public Class Programacion


    ''' <summary>
    ''' For every start date and every technician in the comma-separated list, books each order in
    ''' turn. Each order gets an equal share of p_dbl_duracion in hours and starts where the
    ''' previous one ended. Example: a duration of 6 over three orders gives 2 hours each, so a
    ''' start of 08:00 yields 08:00, 10:00 and 12:00 for every technician. Returns "ok|" plus the
    ''' report XML only when the collected insert texts stay empty; otherwise it returns the
    ''' concatenated insert text and drops the report.
    ''' </summary>
    Public Shared Function f_str_generarProgramacionMasiva(ByVal p_arr_ot As ArrayList, ByVal p_arr_tecnicos As String, ByVal p_dat_fechasinicio As ArrayList, ByVal p_dbl_duracion As Double, ByVal p_str_comentario As String, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_obj_correo As New sellario.samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)

        ' Report table with one row per attempted booking, holding "ok" or a clash description in
        ' Motivo. It is wrapped in a DataSet only so that GetXml can serialise it.
        Dim l_dtt_mensajeCruce As System.Data.DataTable = New System.Data.DataTable("programacion")
        Dim l_dts_mensajeCruce As New System.Data.DataSet
        Dim l_bol_otsValidas As Boolean = True

        Dim l_str_horaInicio As String
        Dim l_str_horaFin As String
        ' Collects the return text of every f_strInsertar call. Any non-empty text here replaces
        ' the XML report as the result.
        Dim l_str_programacion As String = ""
        Dim l_int_error As Integer = 0
        l_str_horaInicio = Aplicacion.f_str_parametroGeneral(enu_config.horaInicioProgramacion.ToString, "ots", p_str_eid)
        l_str_horaFin = Aplicacion.f_str_parametroGeneral(enu_config.horaFinProgramacion.ToString, "ots", p_str_eid)
        Dim l_obj_programacion As capadatos.samm_datos.ort_programacion = Nothing
        Dim l_dat_desde_fh As DateTime
        Dim l_dat_hasta_fh As DateTime
        Dim l_dat_fechaInicio As DateTime
        Dim l_dat_fechaFin As DateTime

        l_dtt_mensajeCruce.Columns.Add("fecha")
        l_dtt_mensajeCruce.Columns.Add("Nombre")
        l_dtt_mensajeCruce.Columns.Add("Hora de Cruce")
        l_dtt_mensajeCruce.Columns.Add("Motivo")
        l_dtt_mensajeCruce.Columns.Add("fechaNueva")

        For Each l_dat_fechasInicio As DateTime In p_dat_fechasinicio
            For Each l_str_tecnico As String In p_arr_tecnicos.Split(",")
                ' Each technician's chain restarts at the same start date, so all technicians are
                ' booked over the same hours in parallel rather than one after another.
                l_dat_desde_fh = l_dat_fechasInicio
                Dim l_int_contOts As Integer = 0
                For Each l_str_ot As String In p_arr_ot
                    Dim l_obj_documentoOt As capadatos.samm_datos.doc_documento = Nothing
                    ' A new object per order, so no field value carries over from the previous
                    ' order.
                    l_obj_programacion = New capadatos.samm_datos.ort_programacion(p_int_usuario)
                    With l_obj_programacion
                        .a_int_id_documento_ot = l_str_ot
                        ' The order count can't be zero here, because this loop body only runs
                        ' when the list has items.
                        .a_dbl_duracion = (p_dbl_duracion / p_arr_ot.Count)
                        .a_int_id_tipoProgramacion = enu_tipoProgramacion.ProgramacionTecnico
                        .a_str_comentario = p_str_comentario
                        .a_dat_desde_fh = l_dat_desde_fh
                        .a_int_id_catalogo_actividad = 0
                        .a_int_id_usuario = l_str_tecnico
                        .a_int_id_reporteTecnico = 0

                        ' A positive code means f_int_validarHorario found a clash with technician
                        ' or planning bookings. Zero or a negative value falls through to the
                        ' insert branch.
                        l_int_error = Programacion.f_int_validarHorario(l_obj_programacion, enu_tipoProgramacion.ProgramacionTecnico & "," & enu_tipoProgramacion.Planificacion, p_str_eid, False)
                        If l_int_error > 0 Then
                            ' The helper builds the clash row from the error code; Motivo is
                            ' filled in below when the helper left it blank.
                            l_dtt_mensajeCruce.Rows.Add(f_dtr_MensajeCruceProgramacion(l_int_error, l_dtt_mensajeCruce))
                            l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fecha") = .a_dat_desde_fh
                            ' DataTable column lookup falls back to a case-insensitive match, so
                            ' "motivo" and "fechanueva" reach the Motivo and fechaNueva columns.
                            If l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo").ToString = "" Then
                                l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") = "error"

                            End If
                            ' A blank or "error" Motivo is replaced by the booking's
                            ' a_str_programacion text plus the order's prefix and number. For
                            ' example, prefix OT and number 15 end the text with "OT-15".
                            If l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo").ToString = "error" Then
                                l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") = .a_str_programacion & " "
                                Dim l_obj_documento As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(.a_int_id_documento_ot, -1)


                                l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") &= l_obj_documento.a_str_prefijo & "-" & l_obj_documento.a_int_documento_numero
                            End If
                            ' On a clash, fechaNueva repeats the attempted start, since this
                            ' function never proposes another time.
                            l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fechanueva") = .a_dat_desde_fh
                        Else
                            l_dtt_mensajeCruce.Rows.Add(l_dtt_mensajeCruce.NewRow)
                            l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fecha") = .a_dat_desde_fh
                            l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("Motivo") = "ok"
                            ' The order document is loaded only after a successful check. It stays
                            ' Nothing on a clash, which keeps the state change below from running.
                            l_obj_documentoOt = New capadatos.samm_datos.doc_documento(l_str_ot, p_int_usuario)

                            l_str_programacion &= .f_strInsertar(p_str_uid, p_str_eid, Nothing)
                        End If

                        ' OrElse skips the state lookup when nothing was booked. The order moves
                        ' to PRO only if it is not already in that state, and nothing happens when
                        ' no PRO state row exists.
                        If l_obj_documentoOt Is Nothing OrElse New capadatos.samm_datos.doc_estadoTipoDocumento(l_obj_documentoOt.a_int_id_estadoTipoDocumento, p_int_usuario).a_str_estadoTipoDocumento_codigo = "PRO" Then
                        Else
                            Dim l_dtt_estadoPRO As System.Data.DataTable = capadatos.samm_datos.doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("estadoTipoDocumento_codigo='PRO'", "", "id", p_str_eid)
                            If l_dtt_estadoPRO.Rows.Count > 0 Then
                                Dim l_str_resultado As String = New Documento().f_str_cambiarEstadoDocumento(l_obj_documentoOt, l_dtt_estadoPRO.Rows(0).Item("id"), p_str_eid, p_str_uid, p_int_usuario, "", "", False, "", DateTime.MinValue, True, Nothing, Nothing, Nothing, True, "")
                            End If
                        End If
                        ' Called on every pass, whether or not the booking was inserted.
                        ' Server.MapPath needs HttpContext.Current, so this function must run
                        ' inside a web request.
                        l_obj_correo.f_str_envioCorreoProgramacion(l_obj_programacion, System.Web.HttpContext.Current.Server.MapPath("../../archivos/temp/"), p_str_eid, p_str_uid, p_int_usuario)
                        ' The next order starts when this one ends, even if this one clashed and
                        ' was not inserted.
                        l_dat_desde_fh = .a_dat_desde_fh.AddHours(.a_dbl_duracion)
                    End With
                    l_int_contOts += 1
                    l_bol_otsValidas = True
                Next
            Next
        Next

        ' The empty-text case includes an empty order or date list, which returns "ok|" with a
        ' report that has no rows.
        If l_str_programacion = "" Then

            l_dts_mensajeCruce.Tables.Add(l_dtt_mensajeCruce)

            l_str_programacion = "ok|" & l_dts_mensajeCruce.GetXml
        End If

        Return l_str_programacion
    End Function

    ''' <summary>
    ''' Moves bookings of the same order either by p_diferencia minutes (when p_desde is MinValue)
    ''' or to the fixed time p_desde, giving all of them p_dbl_duracion. The function then validates
    ''' them and either restores the stored values or, if postponing, keeps the old bookings as
    ''' Aplazamiento records.
    ''' </summary>
    Private Function f_str_ajustarMovimientoTecnicos(ByVal p_obj_prog As capadatos.samm_datos.ort_programacion, ByVal p_desde As DateTime, ByVal p_diferencia As Double, ByVal p_dbl_duracion As Double, ByVal p_bol_otrosTec As Boolean, ByVal p_bol_aplazar As Boolean, ByVal p_bol_noFestivos As Boolean, ByVal p_int_idUsuario As Integer, ByVal p_eid As String, ByVal p_uid As String) As String
        Dim l_dtt_datos As System.Data.DataTable


        Dim l_arr_ortProgramacion As New ArrayList
        Dim l_arr_original As New ArrayList
        Dim l_str_validacion As String
        If p_desde = DateTime.MinValue Then
            ' These rows are the bookings at or after this booking's start for the same order: for
            ' all technicians when p_bol_otrosTec is set, otherwise only for this booking's
            ' technician.
            If p_bol_otrosTec Then

                l_dtt_datos = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_tipoProgramacion=" & enu_tipoProgramacion.ProgramacionTecnico & " and [id_documento.ot]=" & p_obj_prog.a_int_id_documento_ot & " and desde_fh>=" & capadatos.samm_datos.Idae.f_str_fechaBD_hora(p_obj_prog.a_dat_desde_fh), "", "id,id_usuario,desde_fh,duracion", p_eid)
            Else
                l_dtt_datos = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_tipoProgramacion=" & enu_tipoProgramacion.ProgramacionTecnico & " and [id_documento.ot]=" & p_obj_prog.a_int_id_documento_ot & " and desde_fh>=" & capadatos.samm_datos.Idae.f_str_fechaBD_hora(p_obj_prog.a_dat_desde_fh) & " and id_usuario=" & p_obj_prog.a_int_id_usuario, "", "id,id_usuario,desde_fh,duracion", p_eid)
            End If
        Else
            ' With a fixed start, only bookings that begin exactly at this booking's start for the
            ' same order are moved, and all of them go to p_desde.
            l_dtt_datos = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_tipoProgramacion=" & enu_tipoProgramacion.ProgramacionTecnico & " and [id_documento.ot]=" & p_obj_prog.a_int_id_documento_ot & " and desde_fh=" & capadatos.samm_datos.Idae.f_str_fechaBD_hora(p_obj_prog.a_dat_desde_fh), "", "id,id_usuario", p_eid)
        End If
        ' Each row is loaded twice by id. One copy keeps the stored values for restore or
        ' postponement, the other is changed; both lists share the same indexes.
        For Each l_dtr_fila As DataRow In l_dtt_datos.Rows
            l_arr_original.Add(New capadatos.samm_datos.ort_programacion(l_dtr_fila.Item("id"), p_int_idUsuario))

            l_arr_ortProgramacion.Add(New capadatos.samm_datos.ort_programacion(l_dtr_fila.Item("id"), p_int_idUsuario))

        Next
        For Each l_obj_programacion As capadatos.samm_datos.ort_programacion In l_arr_ortProgramacion

            If p_desde = DateTime.MinValue Then
                ' For example, a difference of 90 moves a booking at 08:00 to 09:30. The time of
                ' day is kept even when s_moverAFechaHabil moves the day.
                l_obj_programacion.a_dat_desde_fh = l_obj_programacion.a_dat_desde_fh.AddMinutes(p_diferencia)
            Else
                l_obj_programacion.a_dat_desde_fh = p_desde
            End If

            ' Every moved booking gets the same duration, replacing its own.
            l_obj_programacion.a_dbl_duracion = p_dbl_duracion

            If p_bol_noFestivos Then
                s_moverAFechaHabil(l_obj_programacion)
            End If
            ' Written before validation, so the clash check runs after the changes are stored; a
            ' failed check is undone below.
            l_obj_programacion.f_strActualizar(Nothing)
        Next
        l_str_validacion = f_str_validarProgramaciones(l_arr_ortProgramacion, p_eid)

        ' A non-empty code means a clash, so every moved booking gets its stored start and
        ' duration back, matched by index with the original list.
        If Not l_str_validacion = "" Then
            For l_i As Integer = 0 To l_arr_ortProgramacion.Count - 1
                Dim l_obj_programacion As capadatos.samm_datos.ort_programacion = l_arr_original(l_i)
                ' A freshly loaded object is updated with only the saved start and duration.
                Dim l_obj_programacionRestaurar As capadatos.samm_datos.ort_programacion = New capadatos.samm_datos.ort_programacion(l_obj_programacion.a_int_id, p_int_idUsuario)
                l_obj_programacionRestaurar.a_dat_desde_fh = l_obj_programacion.a_dat_desde_fh
                l_obj_programacionRestaurar.a_dbl_duracion = l_obj_programacion.a_dbl_duracion
                l_obj_programacionRestaurar.f_strActualizar(Nothing)
            Next
        Else
            ' Postponing keeps each old booking under its id, retyped as Aplazamiento at its old
            ' start and duration, and inserts the moved copies as new bookings. The result is then
            ' the text of the last insert.
            If p_bol_aplazar Then
                For Each l_obj_programacion As capadatos.samm_datos.ort_programacion In l_arr_original
                    l_obj_programacion.a_int_id_tipoProgramacion = enu_tipoProgramacion.Aplazamiento
                    l_str_validacion = l_obj_programacion.f_strActualizar(Nothing)
                Next
                For Each l_obj_programacion As capadatos.samm_datos.ort_programacion In l_arr_ortProgramacion
                    l_str_validacion = l_obj_programacion.f_strInsertar(p_uid, p_eid, Nothing)
                Next
            End If
        End If
        ' Returns the clash code when validation failed. Otherwise it returns "" unless
        ' postponing, in which case it returns the last insert text.
        Return l_str_validacion
    End Function

    ''' <summary>
    ''' Keeps the time of day and only moves the date. Sunday is skipped once, before the holiday
    ''' check. Each holiday found then pushes the date one more day, until a date has no
    ''' gen_diaFestivo row. Example: a Sunday followed by a Monday holiday ends on Tuesday.
    ''' </summary>
    Private Shared Sub s_moverAFechaHabil(ByRef p_prog As capadatos.samm_datos.ort_programacion)
        Dim l_dat_fecha As DateTime = p_prog.a_dat_desde_fh
        Dim l_dtt_festivo As System.Data.DataTable
        If l_dat_fecha.DayOfWeek = DayOfWeek.Sunday Then
            l_dat_fecha = l_dat_fecha.AddDays(1)
        End If
        Dim l_bol_esFestivo As Boolean = True
        While l_bol_esFestivo
            ' Matched on the date alone, using the date-only formatter, so the booking's time does
            ' not affect the lookup.
            l_dtt_festivo = capadatos.samm_datos.gen_diaFestivo.f_dttgen_diaFestivos("fecha_ff=" & capadatos.samm_datos.Idae.f_str_fechaBD(l_dat_fecha), "", "id", p_prog.f_str_getEid)

            If l_dtt_festivo.Rows.Count = 0 Then
                l_bol_esFestivo = False
            Else
                l_dat_fecha = l_dat_fecha.AddDays(1)
            End If
        End While
        p_prog.a_dat_desde_fh = l_dat_fecha
    End Sub
    ''' <summary>
    ''' Returns at most one code: once a booking fails, later ones are skipped. Here any nonzero
    ''' code counts as a failure, negative ones included. Example: codes 0, 4, 2 build ",4", which
    ''' is returned as "4".
    ''' </summary>
    Private Shared Function f_str_validarProgramaciones(ByRef p_programaciones As ArrayList, ByVal p_str_eid As String) As String
        Dim l_int_error As Integer = 0
        Dim l_str_programacion As String = ""
        For Each l_obj_programacion As capadatos.samm_datos.ort_programacion In p_programaciones
            If l_str_programacion = "" Then
                l_int_error = Programacion.f_int_validarHorario(l_obj_programacion, enu_tipoProgramacion.Planificacion & "," & enu_tipoProgramacion.ProgramacionTecnico, p_str_eid, False)

                If Not l_int_error = 0 Then
                    l_str_programacion &= "," & l_int_error
                End If
            End If
        Next

        If Not l_str_programacion = "" Then
            ' Drops the leading comma.
            Return l_str_programacion.Substring(1)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' With several technicians, each order is updated once per technician, so the last technician
    ''' in the list is the one left assigned. Always returns an empty string.
    ''' </summary>
    Public Shared Function f_str_asignarTecnicoOts(ByVal p_arr_ot As ArrayList, ByVal p_arr_tecnicos As String, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_obj_documentoOt As capadatos.samm_datos.doc_documento = Nothing
        Dim l_str_resultado As String = ""

        For Each l_str_tecnico As String In p_arr_tecnicos.Split(",")
            For Each l_str_ot As String In p_arr_ot
                l_obj_documentoOt = New capadatos.samm_datos.doc_documento(l_str_ot, p_int_usuario)
                With l_obj_documentoOt
                    .a_int_id_usuario_asignado = l_str_tecnico
                End With
                l_obj_documentoOt.f_strActualizar(Nothing)
            Next
        Next
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Books orders over a date range, using rows from f_dtt_generarProgramacionTecnico for each
    ''' booking's order, duration, start and technician. When p_bol_otsParaTodos is set, every
    ''' listed technician gets every row instead. Returns tiempoInsuficiente, tempariosSinDuracion
    ''' or configuracionParcialInvalida when a precondition fails; otherwise it follows the same
    ''' insert, report and return rules as f_str_generarProgramacionMasiva.
    ''' </summary>
    Public Shared Function f_str_generarProgramacionMasivaContrato(ByVal p_arr_ot As ArrayList, ByVal p_arr_tecnicos As String, ByVal p_dat_inicio As DateTime, ByVal p_dat_fin As DateTime, ByVal p_str_comentario As String, ByVal p_int_usuario As Integer, ByVal p_lis_diasSemanaHabiles As Collections.Generic.List(Of DayOfWeek), ByVal p_bol_permitirParcieles As Boolean, ByVal p_bol_otsParaTodos As Boolean, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_obj_correo As New sellario.samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
        Dim l_dtt_mensajeCruce As System.Data.DataTable = New System.Data.DataTable("programacion")
        Dim l_dts_mensajeCruce As New System.Data.DataSet
        Dim l_bol_otsValidas As Boolean = True
        Dim l_dtt_datosProgramacion As System.Data.DataTable

        Dim l_str_horaInicio As String
        Dim l_str_horaFin As String
        Dim l_str_programacion As String = ""
        Dim l_int_error As Integer = 0
        l_str_horaInicio = Aplicacion.f_str_parametroGeneral(enu_config.horaInicioProgramacion.ToString, "ots", p_str_eid)
        l_str_horaFin = Aplicacion.f_str_parametroGeneral(enu_config.horaFinProgramacion.ToString, "ots", p_str_eid)
        Dim l_obj_programacion As capadatos.samm_datos.ort_programacion = Nothing
        Dim l_dat_desde_fh As DateTime

        l_dtt_mensajeCruce.Columns.Add("fecha")
        l_dtt_mensajeCruce.Columns.Add("Nombre")
        l_dtt_mensajeCruce.Columns.Add("Hora de Cruce")
        l_dtt_mensajeCruce.Columns.Add("Motivo")
        l_dtt_mensajeCruce.Columns.Add("fechaNueva")

        ' Fails with tiempoInsuficiente when f_bol_duracionDisponible returns False for these
        ' orders, the range, the working days and the technician count.
        If f_bol_duracionDisponible(p_arr_ot, p_dat_inicio, p_dat_fin, p_lis_diasSemanaHabiles, p_arr_tecnicos.Split(",").Length, p_bol_otsParaTodos) Then
            ' The generated rows supply the ot, duracion, fecha, tecnico and restante values read
            ' below.
            l_dtt_datosProgramacion = f_dtt_generarProgramacionTecnico(p_arr_ot, p_dat_inicio, p_dat_fin, p_lis_diasSemanaHabiles, p_bol_permitirParcieles, p_arr_tecnicos, p_bol_otsParaTodos)
            ' No generated rows yields tempariosSinDuracion.
            If l_dtt_datosProgramacion.Rows.Count > 0 Then
                ' When partial plans are not allowed, any row with restante above zero rejects the
                ' whole batch as configuracionParcialInvalida before anything is written.
                If p_bol_permitirParcieles = True Or (p_bol_permitirParcieles = False And l_dtt_datosProgramacion.Select("restante>0").Length = 0) Then


                    For Each l_dtr_fila As DataRow In l_dtt_datosProgramacion.Rows

                        Dim l_obj_documentoOt As capadatos.samm_datos.doc_documento = Nothing
                        l_obj_programacion = New capadatos.samm_datos.ort_programacion(p_int_usuario)
                        With l_obj_programacion
                            .a_int_id_documento_ot = l_dtr_fila.Item("ot")
                            .a_dbl_duracion = l_dtr_fila.Item("duracion")

                            .a_int_id_tipoProgramacion = enu_tipoProgramacion.ProgramacionTecnico
                            .a_str_comentario = p_str_comentario
                            .a_dat_desde_fh = l_dtr_fila.Item("fecha")
                            .a_int_id_catalogo_actividad = 0
                            .a_int_id_reporteTecnico = 0
                            ' One booking object is reused for all technicians; only its user
                            ' changes before each check and insert.
                            If p_bol_otsParaTodos Then
                                For Each l_str_tecnico As String In p_arr_tecnicos.Split(",")
                                    .a_int_id_usuario = l_str_tecnico
                                    l_int_error = Programacion.f_int_validarHorario(l_obj_programacion, enu_tipoProgramacion.ProgramacionTecnico & "," & enu_tipoProgramacion.Planificacion, p_str_eid, False)

                                    If l_int_error > 0 Then
                                        l_dtt_mensajeCruce.Rows.Add(f_dtr_MensajeCruceProgramacion(l_int_error, l_dtt_mensajeCruce))
                                        l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fecha") = .a_dat_desde_fh
                                        If l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo").ToString = "" Then
                                            l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") = "error"

                                        End If
                                        If l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo").ToString = "error" Then
                                            l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") = .a_str_programacion & " "
                                            Dim l_obj_documento As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(.a_int_id_documento_ot, -1)


                                            l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") &= l_obj_documento.a_str_prefijo & "-" & l_obj_documento.a_int_documento_numero
                                        End If
                                        l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fechanueva") = .a_dat_desde_fh
                                    Else
                                        l_dtt_mensajeCruce.Rows.Add(l_dtt_mensajeCruce.NewRow)
                                        l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fecha") = .a_dat_desde_fh
                                        l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("Motivo") = "ok"
                                        l_obj_documentoOt = New capadatos.samm_datos.doc_documento(l_dtr_fila.Item("ot"), p_int_usuario)
                                        l_str_programacion &= .f_strInsertar(p_str_uid, p_str_eid, Nothing)
                                    End If
                                Next
                            Else

                                ' Otherwise each row carries its own technician, as chosen by the
                                ' generator.
                                .a_int_id_usuario = l_dtr_fila.Item("tecnico")
                                l_int_error = Programacion.f_int_validarHorario(l_obj_programacion, enu_tipoProgramacion.ProgramacionTecnico & "," & enu_tipoProgramacion.Planificacion, p_str_eid, False)

                                If l_int_error > 0 Then
                                    l_dtt_mensajeCruce.Rows.Add(f_dtr_MensajeCruceProgramacion(l_int_error, l_dtt_mensajeCruce))
                                    l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fecha") = .a_dat_desde_fh
                                    If l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo").ToString = "" Then
                                        l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") = "error"

                                    End If
                                    If l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo").ToString = "error" Then
                                        l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") = .a_str_programacion & " "
                                        Dim l_obj_documento As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(.a_int_id_documento_ot, -1)


                                        l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("motivo") &= l_obj_documento.a_str_prefijo & "-" & l_obj_documento.a_int_documento_numero
                                    End If
                                    l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fechanueva") = .a_dat_desde_fh
                                Else
                                    l_dtt_mensajeCruce.Rows.Add(l_dtt_mensajeCruce.NewRow)
                                    l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("fecha") = .a_dat_desde_fh
                                    l_dtt_mensajeCruce.Rows(l_dtt_mensajeCruce.Rows.Count - 1).Item("Motivo") = "ok"
                                    l_obj_documentoOt = New capadatos.samm_datos.doc_documento(l_dtr_fila.Item("ot"), p_int_usuario)
                                    l_str_programacion &= .f_strInsertar(p_str_uid, p_str_eid, Nothing)
                                End If
                            End If
                            ' Any successful insert for this row loads the order. With several
                            ' technicians, one success is enough to move the order to PRO.
                            If l_obj_documentoOt Is Nothing OrElse New capadatos.samm_datos.doc_estadoTipoDocumento(l_obj_documentoOt.a_int_id_estadoTipoDocumento, p_int_usuario).a_str_estadoTipoDocumento_codigo = "PRO" Then
                            Else
                                Dim l_dtt_estadoPRO As System.Data.DataTable = capadatos.samm_datos.doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("estadoTipoDocumento_codigo='PRO'", "", "id", p_str_eid)
                                If l_dtt_estadoPRO.Rows.Count > 0 Then
                                    Dim l_str_resultado As String = New Documento().f_str_cambiarEstadoDocumento(l_obj_documentoOt, l_dtt_estadoPRO.Rows(0).Item("id"), p_str_eid, p_str_uid, p_int_usuario, "", "", False, "", DateTime.MinValue, True, Nothing, Nothing, Nothing, True, "")
                                End If
                            End If
                            ' Sent once per row after the technician loop, so in the
                            ' all-technicians case the object then holds the last technician. This
                            ' call also needs HttpContext.Current.
                            l_obj_correo.f_str_envioCorreoProgramacion(l_obj_programacion, System.Web.HttpContext.Current.Server.MapPath("../../archivos/temp/"), p_str_eid, p_str_uid, p_int_usuario)
                        End With
                    Next
                Else
                    l_str_programacion = "configuracionParcialInvalida"
                End If


            Else
                l_str_programacion = "tempariosSinDuracion"
            End If
        Else
            l_str_programacion = "tiempoInsuficiente"
        End If
        ' Reached only when no precondition code was set and every insert returned empty text.
        If l_str_programacion = "" Then


            l_dts_mensajeCruce.Tables.Add(l_dtt_mensajeCruce)

            l_str_programacion = "ok|" & l_dts_mensajeCruce.GetXml
        End If

        Return l_str_programacion
    End Function

End Class
