' Fits work-order bookings into technicians' schedules by time of day.
' f_str_programacionAutomatica picks one technician or walks a list of technicians and passes a
' duration and an end limit to f_str_programarTecnico. f_dat_fechaValida finds the earliest start
' that avoids a user's existing bookings and falls inside the hours allowed by
' f_tim_horaDentroEstrategia, moving the booking date forward a day at a time when a day has no
' room. f_int_validarHorario finds the first booking that clashes with a proposed slot.
' s_ubicarProgramacionEnTabla writes a booking id into a grid whose rows are time slots per
' technician and whose columns are day names, limited in the two-day case to the week from the
' shared field m_dat_fecha.
Partial Public Class Programacion


    ''' <summary>
    ''' Marks every row of p_dtt that belongs to the technician and whose "item" slot lies between
    ''' the booking's start and end slots, writing the booking id into the column named after the
    ''' weekday. The rows are changed in place. A booking that runs past midnight is split so that
    ''' the start-day column gets the slots up to 23:59 and the next day's column gets the slots
    ''' from 00:00 to the end.
    ''' </summary>
    Private Sub s_ubicarProgramacionEnTabla(ByVal p_int_idProgramacion As Integer,
                                             ByVal p_dat_fechaHora As DateTime,
                                             ByVal p_dbl_duracion As Double,
                                             ByVal p_int_id_tecnico As Integer,
                                             ByRef p_dtt As DataTable)



        Dim v_dra_row As DataRow
        Dim v_str_hi As String = f_str_calculaHoraConMinutos(Format(p_dat_fechaHora, "HH"), Format(p_dat_fechaHora, "mm"), True)
        ' The integer 0 becomes the string "0" here. Every branch sets this value again before it
        ' is read.
        Dim v_str_hf As String = 0
        ' These fixed 23:59 and 00:00 bounds close the first day and open the second day when a
        ' booking crosses midnight.
        Dim v_hfm As String = f_str_calculaHoraConMinutos(23, 59, False)
        Dim v_him As String = f_str_calculaHoraConMinutos(0, 0, True)


        ' The booking crosses midnight when the date of its end is later than the date of its
        ' start. For example, a 22:30 start with 3 hours ends at 01:30 on the next date.
        Dim v_bln_dia2 As Boolean = p_dat_fechaHora.AddHours(p_dbl_duracion).Date > p_dat_fechaHora.Date
        Dim v_tim_span_dia2 As TimeSpan = p_dat_fechaHora.AddHours(p_dbl_duracion).TimeOfDay


        ' An end that falls exactly on 00:00 has a zero time of day, so it fails this test and
        ' goes to the single-day branch below.
        If v_bln_dia2 And v_tim_span_dia2 > New TimeSpan(0, 0, 0) Then
            v_str_hf = f_str_calculaHoraConMinutos(Format(p_dat_fechaHora.AddHours(p_dbl_duracion), "HH"), Format(p_dat_fechaHora.AddHours(p_dbl_duracion), "mm"), False)
            Dim v_str_dia As String = Format(p_dat_fechaHora, "dddd")
            Dim v_str_rango1 As String = ""


            ' A day is marked only when it lies between m_dat_fecha and seven days after it. This
            ' week check exists only in the two-day branch.
            If p_dat_fechaHora >= m_dat_fecha And p_dat_fechaHora <= m_dat_fecha.AddDays(7) Then
                For Each v_dra_row In p_dtt.Rows
                    v_str_rango1 = v_dra_row("item").ToString

                    ' Each slot string is read as its first "-" part times 60 plus its second
                    ' part, so the two slots compare as minute counts. An "item" with no "-" makes
                    ' the index (1) throw. VB's And evaluates every operand, so every Split runs
                    ' for every row.
                    If ((v_str_rango1.Split("-")(0) * 60 + v_str_rango1.Split("-")(1)) <= (v_hfm.Split("-")(0) * 60 + v_hfm.Split("-")(1)) And (v_str_rango1.Split("-")(0) * 60 + v_str_rango1.Split("-")(1) >= v_str_hi.Split("-")(0) * 60 + v_str_hi.Split("-")(1))) And _
                       p_int_id_tecnico = v_dra_row("id_tecnico") Then

                        ' The column is chosen by the full weekday name in the current culture, so
                        ' the grid's column names must match that culture's spelling.
                        v_dra_row.Item(v_str_dia) = p_int_idProgramacion
                    End If
                Next
            End If

            'segundo dia
            p_dat_fechaHora = p_dat_fechaHora.AddHours(p_dbl_duracion)
            ' Only the end date is marked as the second day, so a booking that spans more than one
            ' midnight leaves the days in between unmarked.
            v_str_dia = Format(p_dat_fechaHora, "dddd")

            If p_dat_fechaHora >= m_dat_fecha And p_dat_fechaHora <= m_dat_fecha.AddDays(7) Then

                For Each v_dra_row In p_dtt.Rows
                    v_str_rango1 = v_dra_row("item").ToString

                    If ((v_str_rango1.Split("-")(0) * 60 + v_str_rango1.Split("-")(1)) <= (v_str_hf.Split("-")(0) * 60 + v_str_hf.Split("-")(1)) And (v_str_rango1.Split("-")(0) * 60 + v_str_rango1.Split("-")(1) >= v_him.Split("-")(0) * 60 + v_him.Split("-")(1))) And _
                       p_int_id_tecnico = v_dra_row("id_tecnico") Then

                        v_dra_row.Item(v_str_dia) = p_int_idProgramacion
                    End If
                Next
            End If

        Else
            v_str_hf = f_str_calculaHoraConMinutos(Format(p_dat_fechaHora.AddHours(p_dbl_duracion), "HH"), Format(p_dat_fechaHora.AddHours(p_dbl_duracion), "mm"), False)
            Dim v_str_dia As String = Format(p_dat_fechaHora, "dddd")
            Dim v_str_rango1 As String = ""

            ' In the same-day case the rows from the start slot up to the end slot are marked,
            ' with no check against the m_dat_fecha week.
            For Each v_dra_row In p_dtt.Rows
                v_str_rango1 = v_dra_row("item").ToString

                If ((v_str_rango1.Split("-")(0) * 60 + v_str_rango1.Split("-")(1)) <= (v_str_hf.Split("-")(0) * 60 + v_str_hf.Split("-")(1)) And (v_str_rango1.Split("-")(0) * 60 + v_str_rango1.Split("-")(1) >= v_str_hi.Split("-")(0) * 60 + v_str_hi.Split("-")(1))) And _
                   p_int_id_tecnico = v_dra_row("id_tecnico") Then

                    v_dra_row.Item(v_str_dia) = p_int_idProgramacion
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Returns the id of the first booking of the same user, among the given types, that overlaps
    ''' the proposed slot, or 0 when none does. The check compares times of day only. Rows come
    ''' ordered by start, so the earliest clash is the one reported.
    ''' </summary>
    Public Shared Function f_int_validarHorario(ByVal p_obj As capadatos.samm_datos.ort_programacion,
                                                ByVal p_str_tiposProgramacionAevaluar As String,
                                                ByVal p_str_eid As String,
                                                Optional ByVal p_bol_excluirReporteActual As Boolean = False) As Integer

        ' The rows fetched start from p_obj's start value up to one day later. The booking itself
        ' is left out, and so is its technical report when that is requested.
        ' p_str_tiposProgramacionAevaluar is placed as written inside the IN parentheses, so it
        ' must be a comma-separated list of type ids.
        Dim v_dtt As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_usuario=" & p_obj.a_int_id_usuario & " and id_tipoProgramacion in (" & p_str_tiposProgramacionAevaluar & ")" & " and " & _
                                                  "desde_fh>=" & capadatos.samm_datos.Idae.f_str_fechaBD(p_obj.a_dat_desde_fh) & " and " & _
                                                  "desde_fh<" & capadatos.samm_datos.Idae.f_str_fechaBD(p_obj.a_dat_desde_fh.AddDays(1)) & " and " & _
                                                  "id_usuario=" & p_obj.a_int_id_usuario & " and " & _
                                                "id<>" & p_obj.a_int_id & IIf(p_bol_excluirReporteActual, " and id_reporteTecnico<>" & p_obj.a_int_id_reporteTecnico, ""), _
                                                  "desde_fh", _
                                                  "id,desde_fh,duracion,id_usuario,id_tipoprogramacion", _
                                                  p_str_eid)

        Dim v_tim_fin1 As TimeSpan = p_obj.a_dat_desde_fh.TimeOfDay
        Dim v_tim_fin2 As TimeSpan = p_obj.a_dat_desde_fh.TimeOfDay
        ' The duration is in hours. Multiplying by 60 and converting to the Integer minutes
        ' argument rounds to whole minutes, so 1.5 hours becomes 90 minutes.
        Dim v_tim_span As New TimeSpan(0, p_obj.a_dbl_duracion * 60, 0)


        ' TimeSpan.Add does not wrap at 24 hours. An end past midnight, such as 23:00 plus 2
        ' hours, becomes 25:00 and compares as later than any time of day.
        v_tim_fin1 = v_tim_fin1.Add(v_tim_span)
        Dim v_dra_fila As DataRow

        For Each v_dra_fila In v_dtt.Rows
            v_tim_span = New TimeSpan(0, v_dra_fila.Item("duracion") * 60, 0)
            v_tim_fin2 = CDate(v_dra_fila.Item("desde_fh")).TimeOfDay
            v_tim_fin2 = v_tim_fin2.Add(v_tim_span)

            ' The usual interval-overlap test is used. A new 09:00 to 11:00 slot clashes with an
            ' existing 10:00 booking of 1 hour, because 11:00 > 10:00 and 11:00 > 09:00. An
            ' existing booking starting at 11:00 only touches the slot, so it is not a clash.
            If v_tim_fin1 > CDate(v_dra_fila.Item("desde_fh")).TimeOfDay And v_tim_fin2 > p_obj.a_dat_desde_fh.TimeOfDay Then
                Return v_dra_fila.item("id")
            End If
        Next

        Return 0
    End Function
    ''' <summary>
    ''' Searches from p_obj's start date up to p_dat_fechaHasta for the earliest start that fits the
    ''' strategy's allowed hours and does not overlap the user's bookings. It walks the bookings in
    ''' start order and pushes the candidate start to the end of each booking it overlaps. It
    ''' returns the chosen date and time, or the default DateTime when nothing fits.
    ''' p_obj.a_dat_desde_fh is moved forward as the days are searched.
    ''' </summary>
    Public Shared Function f_dat_fechaValida(ByVal p_obj As capadatos.samm_datos.ort_programacion,
                                             ByVal p_obj_estrategiaPrioridad As capadatos.samm_datos.doc_estrategiaPrioridad,
                                             ByVal p_dat_fechaHasta As Date,
                                             ByVal p_str_tiposProgramacionAevaluar As String,
                                             ByVal p_str_eid As String,
                                             Optional ByVal p_bol_excluirReporteActual As Boolean = False) As DateTime

        ' The same user and type filter as f_int_validarHorario is used, but the window reaches
        ' p_dat_fechaHasta. The ordering by desde_fh is what lets the loop push the candidate past
        ' bookings one by one.
        Dim v_dtt As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_usuario=" & p_obj.a_int_id_usuario & " and id_tipoProgramacion in (" & p_str_tiposProgramacionAevaluar & ") and " & _
                                                    "desde_fh>=" & capadatos.samm_datos.Idae.f_str_fechaBD(p_obj.a_dat_desde_fh) & " and " & _
                                                    "desde_fh<=" & capadatos.samm_datos.Idae.f_str_fechaBD(p_dat_fechaHasta) & " and " & _
                                                    "id_usuario=" & p_obj.a_int_id_usuario & " and " & _
                                                "id<>" & p_obj.a_int_id & IIf(p_bol_excluirReporteActual, " and id_reporteTecnico<>" & p_obj.a_int_id_reporteTecnico, ""), _
                                                    "desde_fh", _
                                                    "id,desde_fh,duracion,id_usuario,id_tipoprogramacion", _
                                                    p_str_eid)

        Dim v_tim_fin1 As TimeSpan
        Dim v_tim_ini1 As TimeSpan = p_obj.a_dat_desde_fh.TimeOfDay
        Dim v_tim_ini2 As TimeSpan
        Dim v_tim_fin2 As TimeSpan
        ' Zero doubles as the "does not fit" value returned by f_tim_horaDentroEstrategia, so a
        ' start of exactly 00:00 is treated as rejected.
        Dim v_tim_cero As TimeSpan

        Dim v_tim_span As New TimeSpan(0, p_obj.a_dbl_duracion * 60, 0)
        ' This value stays at the default DateTime unless a fitting slot is found. That default is
        ' the "not found" result.
        Dim v_dat_fechaValida As New DateTime

        v_tim_fin1 = v_tim_ini1.Add(v_tim_span)
        Dim v_dra_fila As DataRow

        For Each v_dra_fila In v_dtt.Rows
            v_tim_ini2 = CDate(v_dra_fila.Item("desde_fh")).TimeOfDay
            v_tim_span = New TimeSpan(0, v_dra_fila.Item("duracion") * 60, 0)
            v_tim_fin2 = v_tim_ini2.Add(v_tim_span)

            ' Each booking row first has the candidate checked against the allowed hours. A start
            ' earlier than the day's window may come back moved to the window start.
            v_tim_ini1 = f_tim_horaDentroEstrategia(p_obj_estrategiaPrioridad, p_obj.a_dat_desde_fh, v_tim_ini1, v_tim_fin1, p_str_eid)

            ' While the slot does not fit the allowed hours of the current day, this moves the
            ' booking date forward one day at a time and retries each new day from midnight.
            If v_tim_ini1 = v_tim_cero Then
                Do While v_tim_ini1 = v_tim_cero And p_obj.a_dat_desde_fh <= p_dat_fechaHasta
                    p_obj.a_dat_desde_fh = p_obj.a_dat_desde_fh.AddDays(1)
                    ' The retry starts at 00:00, so on any open day the strategy returns that
                    ' day's window start as long as the duration fits inside the window.
                    v_tim_ini1 = f_tim_horaDentroEstrategia(p_obj_estrategiaPrioridad, p_obj.a_dat_desde_fh, New TimeSpan(0, 0, 0), New TimeSpan(0, p_obj.a_dbl_duracion * 60, 0), p_str_eid)
                Loop
                ' Once the date has passed the limit, the search stops. The default result then
                ' follows from the checks after the loop.
                If p_obj.a_dat_desde_fh > p_dat_fechaHasta Then Exit For
            End If

            v_tim_span = New TimeSpan(0, p_obj.a_dbl_duracion * 60, 0)
            v_tim_fin1 = v_tim_ini1.Add(v_tim_span)

            ' The candidate ends before this booking starts and is not on a later date, so it fits
            ' in the gap and the search stops.
            If v_tim_fin1 < v_tim_ini2 And p_obj.a_dat_desde_fh.Date <= CDate(v_dra_fila.Item("desde_fh")).Date Then
                Exit For
            End If

            ' When the candidate overlaps this booking, it restarts at the booking's end. For
            ' example, a 1-hour candidate at 09:00 against a booking from 08:30 to 10:00 moves to
            ' 10:00 to 11:00, and the next row is then checked.
            If v_tim_fin1 > v_tim_ini2 And v_tim_fin2 > v_tim_ini1 Then
                v_tim_ini1 = v_tim_fin2

                v_tim_span = New TimeSpan(0, p_obj.a_dbl_duracion * 60, 0)
                v_tim_fin1 = v_tim_ini1.Add(v_tim_span)
            End If
        Next

        ' With no bookings, only the allowed hours matter. The first day from the start date with
        ' room for the duration gives the result.
        If v_dtt.Rows.Count = 0 Then
            v_tim_ini1 = f_tim_horaDentroEstrategia(p_obj_estrategiaPrioridad, p_obj.a_dat_desde_fh, v_tim_ini1, v_tim_fin1, p_str_eid)
            Do While v_tim_ini1 = v_tim_cero And p_obj.a_dat_desde_fh <= p_dat_fechaHasta
                p_obj.a_dat_desde_fh = p_obj.a_dat_desde_fh.AddDays(1)
                v_tim_ini1 = f_tim_horaDentroEstrategia(p_obj_estrategiaPrioridad, p_obj.a_dat_desde_fh, New TimeSpan(0, 0, 0), New TimeSpan(0, p_obj.a_dbl_duracion * 60, 0), p_str_eid)
            Loop
            If v_tim_ini1 = v_tim_cero Or p_obj.a_dat_desde_fh > p_dat_fechaHasta Then Return v_dat_fechaValida
            v_tim_span = New TimeSpan(0, p_obj.a_dbl_duracion * 60, 0)
            v_tim_fin1 = v_tim_ini1.Add(v_tim_span)


            ' The ticks give year 1, January 1, plus the time of day. Years, then months, then
            ' days are added from that first day, so no month-end clamping can occur. A time of
            ' day of 24 hours or more moves the result into the next day.
            v_dat_fechaValida = New DateTime(v_tim_ini1.Ticks)


            v_dat_fechaValida = v_dat_fechaValida.AddYears(p_obj.a_dat_desde_fh.Year - 1)
            v_dat_fechaValida = v_dat_fechaValida.AddMonths(p_obj.a_dat_desde_fh.Month - 1)
            v_dat_fechaValida = v_dat_fechaValida.AddDays(p_obj.a_dat_desde_fh.Day - 1)

        Else
            ' If the last row checked still overlaps, no date is set and the default DateTime is
            ' returned, which callers must read as "no slot found". The same holds once the search
            ' has passed the last allowed date.
            If Not (v_tim_fin1 > v_tim_ini2 And v_tim_fin2 > v_tim_ini1) And p_obj.a_dat_desde_fh <= p_dat_fechaHasta Then
                v_dat_fechaValida = New DateTime(v_tim_ini1.Ticks)
                v_dat_fechaValida = v_dat_fechaValida.AddYears(p_obj.a_dat_desde_fh.Year - 1)
                v_dat_fechaValida = v_dat_fechaValida.AddMonths(p_obj.a_dat_desde_fh.Month - 1)
                v_dat_fechaValida = v_dat_fechaValida.AddDays(p_obj.a_dat_desde_fh.Day - 1)
            End If
        End If

        Return v_dat_fechaValida
    End Function


    ''' <summary>
    ''' Checks a proposed slot against the allowed hours for the date, using the holiday window when
    ''' the date is a holiday and otherwise the weekday's window. It returns the proposed start if
    ''' the slot fits, the window start if the slot begins too early but still fits from there, and
    ''' a zero TimeSpan when it cannot fit.
    ''' </summary>
    Private Shared Function f_tim_horaDentroEstrategia(ByVal p_obj_estrategia As capadatos.samm_datos.doc_estrategiaPrioridad,
                                                        ByVal p_dat_desde_fh As Date,
                                                        ByVal p_tim_horaIni1 As TimeSpan,
                                                        ByVal p_tim_horaFin1 As TimeSpan,
                                                        ByVal p_str_eid As String) As TimeSpan
        Dim v_tim_cero As TimeSpan

        If Aplicacion.f_bln_esFestivo(p_dat_desde_fh, p_str_eid) Then
            ' A window whose end hour is 0 marks the day as closed. This also holds for an end
            ' such as 00:30, because only the hour is checked.
            If p_obj_estrategia.a_dat_festivoFin_hh.Hour = 0 Then Return v_tim_cero
            ' For example, a window from 08:00 to 17:00 with a 06:00 to 08:00 proposal shifts to
            ' 08:00, because 08:00 plus 2 hours is 10:00, which is no later than 17:00. A 10-hour
            ' proposal would end at 18:00 and gives zero.
            If p_obj_estrategia.a_dat_festivoIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_festivoIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_festivoFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_festivoIni_hh.TimeOfDay)
            ' A proposal that starts inside the window but ends after the window's end is
            ' rejected, with no attempt to move it earlier.
            If p_obj_estrategia.a_dat_festivoFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
            Return p_tim_horaIni1

        Else
            ' Each weekday applies the same three checks as the holiday case, using that day's
            ' start and end fields.
            If p_dat_desde_fh.DayOfWeek = DayOfWeek.Monday Then
                If p_obj_estrategia.a_dat_lunesFin_hh.Hour = 0 Then Return v_tim_cero
                If p_obj_estrategia.a_dat_lunesIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_lunesIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_lunesFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_lunesIni_hh.TimeOfDay)
                If p_obj_estrategia.a_dat_lunesFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
                Return p_tim_horaIni1

            ElseIf p_dat_desde_fh.DayOfWeek = DayOfWeek.Tuesday Then
                If p_obj_estrategia.a_dat_martesFin_hh.Hour = 0 Then Return v_tim_cero
                If p_obj_estrategia.a_dat_martesIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_martesIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_martesFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_martesIni_hh.TimeOfDay)
                If p_obj_estrategia.a_dat_martesFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
                Return p_tim_horaIni1

            ElseIf p_dat_desde_fh.DayOfWeek = DayOfWeek.Wednesday Then
                If p_obj_estrategia.a_dat_miercolesFin_hh.Hour = 0 Then Return v_tim_cero
                If p_obj_estrategia.a_dat_miercolesIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_miercolesIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_miercolesFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_miercolesIni_hh.TimeOfDay)
                If p_obj_estrategia.a_dat_miercolesFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
                Return p_tim_horaIni1

            ElseIf p_dat_desde_fh.DayOfWeek = DayOfWeek.Thursday Then
                If p_obj_estrategia.a_dat_juevesFin_hh.Hour = 0 Then Return v_tim_cero
                If p_obj_estrategia.a_dat_juevesIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_juevesIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_juevesFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_juevesIni_hh.TimeOfDay)
                If p_obj_estrategia.a_dat_juevesFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
                Return p_tim_horaIni1

            ElseIf p_dat_desde_fh.DayOfWeek = DayOfWeek.Friday Then
                If p_obj_estrategia.a_dat_viernesFin_hh.Hour = 0 Then Return v_tim_cero
                If p_obj_estrategia.a_dat_viernesIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_viernesIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_viernesFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_viernesIni_hh.TimeOfDay)
                If p_obj_estrategia.a_dat_viernesFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
                Return p_tim_horaIni1

            ElseIf p_dat_desde_fh.DayOfWeek = DayOfWeek.Saturday Then
                If p_obj_estrategia.a_dat_sabadoFin_hh.Hour = 0 Then Return v_tim_cero
                If p_obj_estrategia.a_dat_sabadoIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_sabadoIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_sabadoFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_sabadoIni_hh.TimeOfDay)
                If p_obj_estrategia.a_dat_sabadoFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
                Return p_tim_horaIni1

            ElseIf p_dat_desde_fh.DayOfWeek = DayOfWeek.Sunday Then
                If p_obj_estrategia.a_dat_domingoFin_hh.Hour = 0 Then Return v_tim_cero
                If p_obj_estrategia.a_dat_domingoIni_hh.TimeOfDay > p_tim_horaIni1 Then Return If(p_obj_estrategia.a_dat_domingoIni_hh.TimeOfDay.Add(p_tim_horaFin1 - p_tim_horaIni1) > p_obj_estrategia.a_dat_domingoFin_hh.TimeOfDay, v_tim_cero, p_obj_estrategia.a_dat_domingoIni_hh.TimeOfDay)
                If p_obj_estrategia.a_dat_domingoFin_hh.TimeOfDay < p_tim_horaFin1 Then Return v_tim_cero
                Return p_tim_horaIni1
            Else

            End If
        End If
    End Function

    ''' <summary>
    ''' Schedules a work order on the given technician, or, when p_id_tecnico is 0 or less, on each
    ''' technician in turn until one succeeds. It returns the message of the last attempt.
    ''' </summary>
    Public Shared Function f_str_programacionAutomatica(p_id_tecnico As Integer, p_id_ot As Integer, _
                                                        p_dbl_duracion As Double, p_dat_fechaDesde As Date, _
                                                        p_dat_fechaHasta As Date, _
                                                        p_bln_sumarDesplazamiento As Boolean, _
                                                        p_bln_duracionPorOt As Boolean, _
                                                        p_bln_limitePorOt As Boolean, _
                                                        p_str_eid As String, p_str_uid As String, p_int_idUsuario As Integer) As String

        Dim v_str_msg As String = ""
        Dim v_obj_ot As New capadatos.samm_datos.doc_documento_ot(p_id_ot, p_int_idUsuario)

        If p_id_tecnico > 0 Then
            ' The work order's estimated duration replaces p_dbl_duracion only when
            ' p_bln_duracionPorOt is set and the estimate is not 0. The document's due date
            ' replaces p_dat_fechaHasta when p_bln_limitePorOt is set. IIf evaluates both of its
            ' branches, so the due date is read either way.
            v_str_msg = f_str_programarTecnico(p_id_tecnico, p_id_ot, _
                                               IIf(p_bln_duracionPorOt, IIf(v_obj_ot.a_dbl_duracionEstimada = 0, p_dbl_duracion, v_obj_ot.a_dbl_duracionEstimada), p_dbl_duracion), _
                                               p_dat_fechaDesde, _
                                               IIf(p_bln_limitePorOt, DirectCast(v_obj_ot, capadatos.samm_datos.doc_documento).a_dat_fechaLimite_fh, p_dat_fechaHasta), _
                                               p_str_eid, p_str_uid, p_int_idUsuario)
        Else
            ' Candidate technicians are the users whose position is flagged estecnico=1. The table
            ' is ordered by id.
            Dim v_dtt As DataTable = capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("id_cargo in (select id from seg_cargo where estecnico=1)", "", "id", p_str_eid)
            ' s_priorizarTecnicos is given the table before the loop, so any change it makes to
            ' the row order decides which technician is tried first.
            s_priorizarTecnicos(v_dtt, v_obj_ot, p_str_eid)
            Dim v_dra_fila As DataRow
            For Each v_dra_fila In v_dtt.Rows
                v_str_msg = f_str_programarTecnico(v_dra_fila.Item("id"),
                                                   p_id_ot, _
                                               IIf(p_bln_duracionPorOt, IIf(v_obj_ot.a_dbl_duracionEstimada = 0, p_dbl_duracion, v_obj_ot.a_dbl_duracionEstimada), p_dbl_duracion), _
                                               p_dat_fechaDesde, IIf(p_bln_limitePorOt, DirectCast(v_obj_ot, capadatos.samm_datos.doc_documento).a_dat_fechaLimite_fh, p_dat_fechaHasta), _
                                               p_str_eid, p_str_uid, p_int_idUsuario)
                ' The loop stops at the first technician whose attempt returns an empty message.
                ' If there are no technicians, the message stays empty.
                If v_str_msg = "" Then Exit For
            Next
        End If
        Return v_str_msg
    End Function


End Class
