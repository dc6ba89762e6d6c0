Partial Public Class Contrato
    ''' <summary>
    ''' Llena m_datV_listadoFechas con una fecha cada p_int_cadaN meses en el día p_int_dia del mes
    ''' (el último día cuando el mes es más corto), desde m_dat_fecha hasta el fin del contrato.
    ''' Como en s_generarSemanal, cada fecha se lleva a un día hábil y se omiten las ya tomadas.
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
        If f_dat_diaDelMes(dat_mes, p_int_dia) < m_dat_fecha Then dat_mes = dat_mes.AddMonths(1)
        m_dat_fecha = f_dat_diaDelMes(dat_mes, p_int_dia)

        Do While m_dat_fecha <= p_dat_fechaFin
            If Not f_bol_fechaOtasignada(m_dat_fecha, dtt_corrimiento, dtt_visitas) Then
                m_datV_listadoFechas.Add(f_dat_fechaHabil(m_dat_fecha, p_int_diaHabil, str_diasDisponibles))
            End If
            dat_mes = dat_mes.AddMonths(p_int_cadaN)
            m_dat_fecha = f_dat_diaDelMes(dat_mes, p_int_dia)
        Loop
    End Sub

    ''' <summary>
    ''' El día p_int_dia del mes de p_dat_mes, con la hora de m_dat_fecha; un día mayor que los del
    ''' mes da el último día del mes.
    ''' </summary>
    Private Function f_dat_diaDelMes(ByVal p_dat_mes As Date, ByVal p_int_dia As Integer) As Date
        Dim int_dia As Integer = Math.Max(1, Math.Min(p_int_dia, Date.DaysInMonth(p_dat_mes.Year, p_dat_mes.Month)))
        Return New Date(p_dat_mes.Year, p_dat_mes.Month, int_dia).Add(m_dat_fecha.TimeOfDay)
    End Function
End Class
