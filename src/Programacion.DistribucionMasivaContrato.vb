' Plans a batch of work orders over a period. Each order arrives as "id|hours", and each working
' day is filled from the period's start time up to a daily length of hours. The generator walks
' the orders in list order and writes one row per booked slot. It splits an order across days when
' partial slots are allowed, and moves to the next technician once the period is used up; when
' orders are for everyone, all share one calendar. The capacity check compares the summed order
' hours with working days times daily hours times technicians, without booking any slots.
Imports System.Data
Imports System.Web.HttpContext
Imports Newtonsoft.Json
Imports bd_logica.Operaciones

Partial Public Class Programacion

    ''' <summary>
    ''' Returns a table with one row per slot. The daily length is the whole-hour part of the gap
    ''' between the end time and the start time on the end date; for example, 08:00 to 17:30 gives
    ''' 9. The order's pending hours live in dob_refuerzoDeJornada, so when the period runs out for
    ''' one technician, that technician's unbooked hours carry on to the next technician.
    ''' </summary>
    Private Shared Function f_dtt_generarProgramacionTecnico(ByVal p_lis_ot As ArrayList, _
                                                             ByVal p_dat_inicial As Date, ByVal p_dat_fin As Date, _
                                                             ByVal p_lis_diasSemanaHabiles As List(Of DayOfWeek), _
                                                             ByVal p_bol_parciales As Boolean, _
                                                             ByVal p_str_tecnicos As String, _
                                                             ByVal p_bol_otsParaTodos As Boolean) As DataTable


        'ESTABLEZCO LA FECHA Y HORA INICIAL DE PROGRAMACIÓN
        Dim dat_momentoProgramacion As Date = p_dat_inicial

        'AQUI DECLARO LA DURACION DE LA JORNADA EN HORAS
        Dim dob_duracionJornadaEnHoras As Double = (p_dat_fin - CDate(p_dat_fin.ToString("dd/MM/yyyy " & p_dat_inicial.ToString("HH:mm")))).Hours

        'ESTE CAMPO SE AUMENTA CUANDO SE AGOTA LA DURACION DE LA JORNADA PARA UN DIA
        Dim dob_refuerzoDeJornada As Double

        Dim dtt_momentoProgramacion As New DataTable
        ' Position in the comma-separated technician list. It only advances when the period is
        ' exhausted and is not used to pick a technician when orders are for everyone.
        Dim int_tecnicoActual As Integer = 0
        'OBTENGO LOS TECNICOS
        Dim vec_tecnicos() As String = p_str_tecnicos.Split(",")

        'defino las columnas del data table
        dtt_momentoProgramacion.Columns.Add("fecha")
        dtt_momentoProgramacion.Columns.Add("ot")
        dtt_momentoProgramacion.Columns.Add("tecnico", GetType(Integer))
        ' Both columns take the type of a Double variable, so duracion and restante hold hours as
        ' Double and SUM(duracion) adds them numerically.
        dtt_momentoProgramacion.Columns.Add("duracion", dob_refuerzoDeJornada.GetType)
        dtt_momentoProgramacion.Columns.Add("restante", dob_refuerzoDeJornada.GetType)

        'RECORRO LA LISTA DE ORDENES DE TRABAJO
        For Each ots As String In p_lis_ot

            'AQUI SE CARGA UNA ORDEN DE TRABAJO
            dob_refuerzoDeJornada = ots.Split("|")(1)

            'AQUI SE CONTINÚA PROGRAMACION HASTA QUE MI REFUERZO DE JORNADA SE DIA YA ESTE PROGRAMADO
            Dim dob_duracionProgramadaParaUnDia As Double
            ' Each pass either books a full slot, books a partial slot or moves the clock to the
            ' next day. The loop ends once the order's hours are booked or the For is left.
            While dob_refuerzoDeJornada > 0


                ' PRIMERO CALCULO LO PROGRAMADO PARA UN TECNICO EN UTN DIA
                ' ESTO ES, LA DURACION DE LA JORNADA DE TRABAJO
                dob_duracionProgramadaParaUnDia = 0
                ' Finds the hours already booked on the current calendar day, for the current
                ' technician or across all rows when orders are for everyone. The Select guards
                ' the Compute because SUM over no matching rows yields DBNull, which cannot go
                ' into a Double.
                If dtt_momentoProgramacion.Select(IIf(p_bol_otsParaTodos, "1=1", _
                                                      " tecnico='" & vec_tecnicos(int_tecnicoActual) & "'") & _
                                                  " and fecha>=#" & dat_momentoProgramacion.ToString("MM/dd/yyyy 00:00:00") & _
                                                  "# and fecha<#" & dat_momentoProgramacion.AddDays(1).ToString("MM/dd/yyyy 00:00:00") & "#").Length > 0 Then
                    dob_duracionProgramadaParaUnDia = dtt_momentoProgramacion.Compute("SUM(duracion)", _
                                                                                      IIf(p_bol_otsParaTodos, "1=1", _
                                                                                       " tecnico='" & vec_tecnicos(int_tecnicoActual) & "'") & _
                                                                                      " and fecha>=#" & dat_momentoProgramacion.ToString("MM/dd/yyyy 00:00:00") & _
                                                                                      "# and fecha<#" & dat_momentoProgramacion.AddDays(1).ToString("MM/dd/yyyy 00:00:00") & "#")
                End If



                ' PROGRAMO PARCIAL Y COMPLETA

                If dob_refuerzoDeJornada + dob_duracionProgramadaParaUnDia <= dob_duracionJornadaEnHoras And _
                dat_momentoProgramacion.AddHours(dob_refuerzoDeJornada) <= p_dat_fin Then
                    ' PROGRAMO ORDEN COMPLETA

                    dtt_momentoProgramacion.Rows.Add(dtt_momentoProgramacion.NewRow)
                    ' A full slot starts at the current clock and leaves nothing pending, so
                    ' restante is 0.
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("fecha") = dat_momentoProgramacion
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("ot") = CDbl(ots.Split("|")(0))
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("duracion") = dob_refuerzoDeJornada
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("restante") = 0
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("tecnico") = IIf(p_bol_otsParaTodos, 0, vec_tecnicos(int_tecnicoActual))

                    ' Moving the clock past the slot makes the next order on the same day start
                    ' where this one ended.
                    dat_momentoProgramacion = dat_momentoProgramacion.AddHours(dob_refuerzoDeJornada)
                    dob_refuerzoDeJornada = 0

                ElseIf dob_duracionJornadaEnHoras - dob_duracionProgramadaParaUnDia > 0 And _
                dob_duracionJornadaEnHoras - dob_duracionProgramadaParaUnDia <= dob_refuerzoDeJornada And _
                dat_momentoProgramacion.AddHours(dob_refuerzoDeJornada) <= p_dat_fin And _
                p_bol_parciales Then
                    '' PROGRAMO PARCIAL
                    dtt_momentoProgramacion.Rows.Add(dtt_momentoProgramacion.NewRow)
                    ' A partial slot takes exactly the hours left in the day. With an 8-hour day,
                    ' nothing booked and a 10-hour order, it books 8 with restante 2; the next
                    ' pass finds the day full and moves on, and the following working day books
                    ' the last 2 as a full slot.
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("fecha") = dat_momentoProgramacion
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("ot") = CDbl(ots.Split("|")(0))
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("duracion") = dob_duracionJornadaEnHoras - dob_duracionProgramadaParaUnDia
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("tecnico") = IIf(p_bol_otsParaTodos, 0, vec_tecnicos(int_tecnicoActual))
                    dtt_momentoProgramacion.Rows.Item(dtt_momentoProgramacion.Rows.Count - 1).Item("restante") = dob_refuerzoDeJornada - (dob_duracionJornadaEnHoras - dob_duracionProgramadaParaUnDia)

                    ' Pending hours and the clock both advance by the free hours, which leaves the
                    ' day exactly full.
                    dob_refuerzoDeJornada -= dob_duracionJornadaEnHoras - dob_duracionProgramadaParaUnDia
                    dat_momentoProgramacion = dat_momentoProgramacion.AddHours(dob_duracionJornadaEnHoras - dob_duracionProgramadaParaUnDia)
                Else

                    ' ACA CAMBIO AL DIA SIGUIENTE
                    dat_momentoProgramacion = dat_momentoProgramacion.AddDays(1)
                    ' The next day starts again at the period's start time, whatever hour the last
                    ' slot ended.
                    dat_momentoProgramacion = CDate(dat_momentoProgramacion.ToString("dd/MM/yyyy " & p_dat_inicial.ToString("HH:mm:00")))
                End If

                ' SALTO LOS DIAS QUE NO SON HABILES
                While p_lis_diasSemanaHabiles.IndexOf(dat_momentoProgramacion.DayOfWeek) <= -1
                    ' Each skipped day is also reset to the start time. The list must hold at
                    ' least one weekday for this loop to end.
                    dat_momentoProgramacion = CDate(dat_momentoProgramacion.AddDays(1).ToString("dd/MM/yyyy " & p_dat_inicial.ToString("HH:mm:00")))
                End While

                ' SI SE AGOTO EL PERIODO PASO AL SIGUIENTE TECNICO
                If dat_momentoProgramacion >= p_dat_fin And Not p_bol_otsParaTodos Then
                    ' Each technician gets the whole period again from its start.
                    dat_momentoProgramacion = p_dat_inicial
                    int_tecnicoActual += 1
                    ' After the last technician, Exit For leaves any later orders and the current
                    ' order's unbooked hours out of the table.
                    If int_tecnicoActual >= p_str_tecnicos.Split(",").Length Then
                        Exit For
                    End If
                ElseIf dat_momentoProgramacion >= p_dat_fin Then
                    ' With orders for all technicians the period is shared, so nothing more fits.
                    Exit For
                End If

            End While

        Next

        Return dtt_momentoProgramacion


    End Function

    ''' <summary>
    ''' Checks only totals and books nothing, so a true result does not mean the generator will fit
    ''' every order.
    ''' </summary>
    Private Shared Function f_bol_duracionDisponible(ByVal p_lis_ot As ArrayList, ByVal p_dat_inicial As Date, ByVal p_dat_fin As Date, ByVal p_lis_diasSemanaHabiles As List(Of DayOfWeek), ByVal p_int_cantidadTecnicos As Integer, ByVal p_bol_otsParaTodos As Boolean) As Boolean

        Dim dob_duracionTotal As Double
        Dim dob_duracionTotalDisponible As Double

        Dim dob_duracionJornadaEnHoras As Double = (p_dat_fin - CDate(p_dat_fin.ToString("dd/MM/yyyy " & p_dat_inicial.ToString("HH:mm")))).Hours

        For Each ots As String In p_lis_ot
            ' The second field of each "id|hours" entry, added as hours.
            dob_duracionTotal += ots.Split("|")(1)
        Next

        ' Counts each working day from start to end. With Monday 08:00 to Friday 17:00, Monday to
        ' Friday working and a 9-hour day, this gives 45 hours.
        While p_dat_inicial <= p_dat_fin
            If p_lis_diasSemanaHabiles.Contains(p_dat_inicial.DayOfWeek) Then
                dob_duracionTotalDisponible += dob_duracionJornadaEnHoras
            End If
            p_dat_inicial = p_dat_inicial.AddDays(1)
        End While

        ' Per-technician calendars multiply capacity, so 45 hours times 3 technicians gives 135. A
        ' shared calendar keeps 45.
        Return dob_duracionTotal <= dob_duracionTotalDisponible * IIf(p_bol_otsParaTodos, 1, p_int_cantidadTecnicos)


    End Function


End Class
