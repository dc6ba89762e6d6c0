Partial Public Class Contrato
    ''' <summary>
    ''' Llena m_datV_listadoFechas con una fecha cada p_int_cadaN meses, desde m_dat_fecha hasta el fin
    ''' del contrato. p_int_estrategia (enu_estrategiaVisita) dice qué día del mes: DiaCalendario el día
    ''' p_int_dia del mes (el último día cuando el mes es más corto); Primero a Cuarto el primer a
    ''' cuarto día de la semana p_int_dia (0 domingo a 6 sábado, como en s_generarSemanal) del mes;
    ''' Ultimo el último de ellos. Como en s_generarSemanal, cada fecha se lleva a un día hábil y se
    ''' omiten las ya tomadas.
    ''' </summary>
    Private Sub s_generarMensual(ByVal p_int_estrategia As Integer, ByVal p_int_dia As Integer, ByVal p_dat_fechaFin As Date, ByVal p_int_cadaN As Integer, ByVal p_int_contratoEquipo As Integer, ByVal p_str_eid As String, ByVal p_int_diaHabil As Integer)
        Dim dtt_corrimiento As DataTable = Nothing
        Dim dtt_visitas As DataTable = Nothing
        Dim str_diasDisponibles As String = Aplicacion.f_str_parametroGeneral(enu_config.diasDisponibles.ToString, "con", p_str_eid)
        Dim str_visitas As String
        Dim dat_mes As Date = New Date(m_dat_fecha.Year, m_dat_fecha.Month, 1)

        If p_int_contratoEquipo > 0 Then
            dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & p_int_contratoEquipo.ToString, "", "id,equ_equipo_id as 'id_equipo',[id_documento.ot],fecha_ff", p_str_eid)
        End If
        str_visitas = f_str_visitas(dtt_visitas)
        If str_visitas <> "" Then
            dtt_corrimiento = cnt_corrimientoVisitaFija.f_dttcnt_corrimientoVisitaFijas(str_visitas, "", "id,id_visitaFija,fechaOriginal_ff", p_str_eid)
        End If
        If p_int_cadaN < 1 Then p_int_cadaN = 1

        'Ubica el primer mes cuyo dia indicado no es anterior a m_dat_fecha
        If f_dat_diaDelMes(dat_mes, p_int_estrategia, p_int_dia) < m_dat_fecha Then dat_mes = dat_mes.AddMonths(1)
        m_dat_fecha = f_dat_diaDelMes(dat_mes, p_int_estrategia, p_int_dia)

        Do While m_dat_fecha <= p_dat_fechaFin
            If Not f_bol_fechaOtasignada(m_dat_fecha, dtt_corrimiento, dtt_visitas) Then
                m_datV_listadoFechas.Add(f_dat_fechaHabil(m_dat_fecha, p_int_diaHabil, str_diasDisponibles))
            End If
            dat_mes = dat_mes.AddMonths(p_int_cadaN)
            m_dat_fecha = f_dat_diaDelMes(dat_mes, p_int_estrategia, p_int_dia)
        Loop
    End Sub

    ''' <summary>
    ''' El día del mes de p_dat_mes que da la estrategia, con la hora de m_dat_fecha. Un día de la
    ''' semana fuera de 0 a 6 no se encuentra y deja el primer (o el último) día del mes.
    ''' </summary>
    Private Function f_dat_diaDelMes(ByVal p_dat_mes As Date, ByVal p_int_estrategia As Integer, ByVal p_int_dia As Integer) As Date
        Dim int_diasMes As Integer = Date.DaysInMonth(p_dat_mes.Year, p_dat_mes.Month)
        Dim dat_dia As Date

        If p_int_estrategia = enu_estrategiaVisita.Ultimo Then
            dat_dia = New Date(p_dat_mes.Year, p_dat_mes.Month, int_diasMes)
            For int_i As Integer = 1 To 7
                If dat_dia.DayOfWeek = p_int_dia Then Exit For
                dat_dia = dat_dia.AddDays(-1)
            Next
            If dat_dia.DayOfWeek <> p_int_dia Then dat_dia = New Date(p_dat_mes.Year, p_dat_mes.Month, int_diasMes)
        ElseIf p_int_estrategia >= enu_estrategiaVisita.Primero And p_int_estrategia <= enu_estrategiaVisita.Cuarto Then
            dat_dia = New Date(p_dat_mes.Year, p_dat_mes.Month, 1)
            For int_i As Integer = 1 To 7
                If dat_dia.DayOfWeek = p_int_dia Then Exit For
                dat_dia = dat_dia.AddDays(1)
            Next
            If dat_dia.DayOfWeek <> p_int_dia Then dat_dia = New Date(p_dat_mes.Year, p_dat_mes.Month, 1)
            ' Ejemplo: el segundo lunes es el primer lunes más 7 días.
            dat_dia = dat_dia.AddDays(7 * (p_int_estrategia - enu_estrategiaVisita.Primero))
        Else
            dat_dia = New Date(p_dat_mes.Year, p_dat_mes.Month, Math.Max(1, Math.Min(p_int_dia, int_diasMes)))
        End If
        Return dat_dia.Add(m_dat_fecha.TimeOfDay)
    End Function
End Class
