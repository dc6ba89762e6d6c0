Imports System.Data.SqlClient
Imports capadatos

Public Class Home

    ''' <summary>
    ''' Buckets the rows of p_dtv into p_int_items+1 consecutive time windows that run backwards
    ''' from p_dat_principal, each p_intervalo units of the p_int_estrategia calendar unit wide. It
    ''' returns one row per window that holds at least one match, with the window label in
    ''' p_str_columna and the match count in "cantidad".
    ''' </summary>
    Public Function f_dtt_acomodarFechas(p_dat_principal As Date, p_int_posicion As Integer, p_dtv As DataView, p_intervalo As Double, p_int_items As Integer, p_str_columna As String, p_int_estrategia As Integer) As DataTable
        Dim t_dtt_fechas As New DataTable
        t_dtt_fechas.Columns.Add(p_str_columna)
        t_dtt_fechas.Columns.Add("cantidad")
        Dim t_str_fecha1 As String
        Dim t_str_fecha2 As String
        Dim t_dtr_fila As DataRow
        Dim t_str_filtro As String
        If p_int_items > 0 Then
            ' The loop bound is inclusive, so p_int_items = 3 examines four windows (indexes 0 to
            ' 3).
            For t_int_index = 0 To p_int_items
                t_dtr_fila = t_dtt_fechas.NewRow
                If t_int_index = 0 Then
                    ' Only the newest window's upper bound is pushed one hour past
                    ' p_dat_principal. Because the filter's upper bound is exclusive, rows stamped
                    ' exactly at the principal time still land in window 0.
                    t_str_fecha1 = f_dat_fecha(p_dat_principal, p_int_estrategia, p_intervalo * (0 - t_int_index), 1)
                Else
                    ' p_intervalo is a Double, but f_dat_fecha takes an Integer, so the offset is
                    ' implicitly converted to a whole number before the shift.
                    t_str_fecha1 = f_dat_fecha(p_dat_principal, p_int_estrategia, p_intervalo * (0 - t_int_index))
                End If

                ' The lower bound is one step further back, so window i's lower bound equals
                ' window i+1's upper bound. With Dia, interval 1 and index 1, the window runs from
                ' two days back up to one day back.
                t_str_fecha2 = f_dat_fecha(p_dat_principal, p_int_estrategia, p_intervalo * (0 - t_int_index - 1))
                ' The "upper * lower" label is what f_dtt_formatoAdecuado splits on " * " and what
                ' f_dtt_crearTablaConLinks slices by fixed positions (35 characters for two
                ' "MM/dd/yyyy HH:mm" parts).
                t_dtr_fila.Item(p_str_columna) = t_str_fecha1 & " * " & t_str_fecha2
                ' The window is half-open, lower bound inclusive and upper bound exclusive, so a
                ' row on a shared boundary is counted in exactly one window.
                t_str_filtro = p_str_columna & ">='" & t_str_fecha2 & "' and " & p_str_columna & "<'" & t_str_fecha1 & "'"
                t_dtr_fila.Item("cantidad") = p_dtv.ToTable.Select(t_str_filtro).Length
                If t_dtr_fila.Item("cantidad") > 0 Then
                    ' DataRowCollection.InsertAt appends when the position is past the current
                    ' count. Skipping empty windows therefore leaves no gaps, and the kept windows
                    ' stay ordered newest first.
                    t_dtt_fechas.Rows.InsertAt(t_dtr_fila, t_int_index)
                End If
            Next
        End If
        Return t_dtt_fechas
    End Function

    ''' <summary>
    ''' Shifts p_dat_fecha by p_int_add hours, then by p_int_tamaño units of the chosen strategy (a
    ''' week is 7 days), and returns the result as "MM/dd/yyyy HH:mm" text. A negative p_int_tamaño
    ''' moves back in time.
    ''' </summary>
    Private Function f_dat_fecha(p_dat_fecha As Date, p_int_estrategia As Integer, p_int_tamaño As Integer, Optional p_int_add As Integer = 0) As String
        Dim t_dat_fecha As Date
        t_dat_fecha = p_dat_fecha
        t_dat_fecha = t_dat_fecha.AddHours(p_int_add)
        Select Case p_int_estrategia
            Case samm_datos.enu_estrategiaFecha.Hora
                ' In .NET custom formats, "/" and ":" are the current culture's date and time
                ' separators. The later splits on "/" therefore expect the culture to use "/".
                Return Format(t_dat_fecha.AddHours(p_int_tamaño), "MM/dd/yyyy HH:mm")
            Case samm_datos.enu_estrategiaFecha.Dia
                Return Format(t_dat_fecha.AddDays(p_int_tamaño), "MM/dd/yyyy HH:mm")
            Case samm_datos.enu_estrategiaFecha.Semana
                Return Format(t_dat_fecha.AddDays(p_int_tamaño * 7), "MM/dd/yyyy HH:mm")
            Case samm_datos.enu_estrategiaFecha.Mes
                Return Format(t_dat_fecha.AddMonths(p_int_tamaño), "MM/dd/yyyy HH:mm")
            Case samm_datos.enu_estrategiaFecha.Año
                Return Format(t_dat_fecha.AddYears(p_int_tamaño), "MM/dd/yyyy HH:mm")
            ' Unknown strategies are shifted in years, the same as Año.
            Case Else
                Return Format(t_dat_fecha.AddYears(p_int_tamaño), "MM/dd/yyyy HH:mm")
        End Select
    End Function

    ''' <summary>
    ''' Builds a display table from the output of f_dtt_acomodarFechas, or from a table of single
    ''' dates. It copies every source column and adds "textoP" (display text) and "creaLink"
    ''' (whether the row should become a link). Source rows must carry p_str_columna and "cantidad".
    ''' </summary>
    Public Function f_dtt_formatoAdecuado(p_dtt As DataTable, p_str_columna As String, p_int_estrategia As Integer) As DataTable
        Dim t_dtt_resultados As DataTable = New DataTable
        For Each t_col As DataColumn In p_dtt.Columns
            t_dtt_resultados.Columns.Add(t_col.ColumnName, t_col.DataType)
        Next
        t_dtt_resultados.Columns.Add("textoP")
        t_dtt_resultados.Columns.Add("creaLink", Type.GetType("System.Boolean"))
        Dim t_str_textoAdicionar As String = ""
        Dim t_int_index As Integer = 0
        Dim t_str_separator() As String = {" * "}
        Dim t_dtr_fila As DataRow
        Dim t_dat_fecha1 As Date
        Dim t_dat_fecha2 As Date
        Dim t_bol_tieneLink As Boolean = False
        If p_dtt.Rows.Count > 0 Then
            ' The mode is decided from the first row alone. If it splits into exactly two " * "
            ' parts, every row is treated as a window label; otherwise every row is treated as a
            ' single date.
            If p_dtt.Rows(0).Item(p_str_columna).ToString.Split(t_str_separator, StringSplitOptions.RemoveEmptyEntries).Length = 2 Then
                t_bol_tieneLink = True
            End If
        End If
        If t_bol_tieneLink Then
            For Each t_dtr_fila_p As DataRow In p_dtt.Rows
                t_dtr_fila = t_dtt_resultados.NewRow
                ' Swapping the first two "/" parts turns "MM/dd/yyyy HH:mm" into "dd/MM/yyyy
                ' HH:mm" before Convert.ToDateTime parses it with the current culture. The swap
                ' therefore only yields the right date under a day-first culture.
                t_dat_fecha1 = Convert.ToDateTime(t_dtr_fila_p.Item(p_str_columna).Split(t_str_separator, StringSplitOptions.RemoveEmptyEntries)(0).Split("/")(1) & "/" _
                                                & t_dtr_fila_p.Item(p_str_columna).Split(t_str_separator, StringSplitOptions.RemoveEmptyEntries)(0).Split("/")(0) & "/" _
                                                & t_dtr_fila_p.Item(p_str_columna).Split(t_str_separator, StringSplitOptions.RemoveEmptyEntries)(0).Split("/")(2))
                t_dat_fecha2 = Convert.ToDateTime(t_dtr_fila_p.Item(p_str_columna).Split(t_str_separator, StringSplitOptions.RemoveEmptyEntries)(1).Split("/")(1) & "/" _
                                                & t_dtr_fila_p.Item(p_str_columna).Split(t_str_separator, StringSplitOptions.RemoveEmptyEntries)(1).Split("/")(0) & "/" _
                                                & t_dtr_fila_p.Item(p_str_columna).Split(t_str_separator, StringSplitOptions.RemoveEmptyEntries)(1).Split("/")(2))

                ' When the two bounds fall on different days, months or years (depending on the
                ' strategy), a heading row without a link is placed before the window row.
                t_str_textoAdicionar = f_str_adicionarFilaCambioFecha(t_dat_fecha1, t_dat_fecha2, p_int_estrategia)
                If t_str_textoAdicionar <> "" Then
                    t_dtr_fila.Item("textoP") = t_str_textoAdicionar
                    t_dtr_fila.Item("creaLink") = False
                    ' t_int_index always equals the current row count here, so InsertAt simply
                    ' appends.
                    t_dtt_resultados.Rows.InsertAt(t_dtr_fila, t_int_index)
                    t_int_index = t_int_index + 1
                    ' A new row is needed because the previous one now belongs to the table.
                    t_dtr_fila = t_dtt_resultados.NewRow
                End If

                t_dtr_fila.Item(p_str_columna) = t_dtr_fila_p.Item(p_str_columna)
                ' The older bound is shown first, giving text such as "fecha2 - fecha1" in the
                ' strategy's short format.
                t_dtr_fila.Item("textoP") = f_str_FormatoFinal(t_dat_fecha2, p_int_estrategia) & " - " & f_str_FormatoFinal(t_dat_fecha1, p_int_estrategia)
                t_dtr_fila.Item("cantidad") = t_dtr_fila_p.Item("cantidad")
                t_dtr_fila.Item("creaLink") = True
                t_dtt_resultados.Rows.Add(t_dtr_fila)
                t_int_index = t_int_index + 1
            Next
        Else
            For Each t_dtr_fila_p As DataRow In p_dtt.Rows
                t_dtr_fila = t_dtt_resultados.NewRow
                t_dat_fecha1 = CDate(t_dtr_fila_p.Item(p_str_columna))
                ' With p_bol_unica set to True, f_str_adicionarFilaCambioFecha ignores its second
                ' date, so the unassigned t_dat_fecha2 has no effect.
                t_str_textoAdicionar = f_str_adicionarFilaCambioFecha(t_dat_fecha1, t_dat_fecha2, p_int_estrategia, True)
                ' A non-empty format pattern always produces non-empty text, so each source row
                ' yields exactly one linked row in this branch.
                If t_str_textoAdicionar <> "" Then
                    t_dtr_fila.Item(p_str_columna) = t_dtr_fila_p.Item(p_str_columna)
                    t_dtr_fila.Item("textoP") = t_str_textoAdicionar
                    t_dtr_fila.Item("creaLink") = True
                    t_dtr_fila.Item("cantidad") = t_dtr_fila_p.Item("cantidad")
                    t_dtt_resultados.Rows.InsertAt(t_dtr_fila, t_int_index)
                    t_int_index = t_int_index + 1
                    t_dtr_fila = t_dtt_resultados.NewRow
                End If
            Next
        End If
        Return t_dtt_resultados
    End Function
    ''' <summary>
    ''' Chooses the short label for one window bound. Finer strategies show the time, and coarser
    ''' ones show day and month, or month and year.
    ''' </summary>
    Private Function f_str_FormatoFinal(p_dat_fecha As Date, p_int_estrategia As Integer) As String
        Select Case p_int_estrategia
            Case samm_datos.enu_estrategiaFecha.Hora
                Return Format(p_dat_fecha, "HH:mm")
            Case samm_datos.enu_estrategiaFecha.Dia
                Return Format(p_dat_fecha, "ddd dd HH:mm")
            Case samm_datos.enu_estrategiaFecha.Semana
                Return Format(p_dat_fecha, "dd HH:mm")
            Case samm_datos.enu_estrategiaFecha.Mes
                Return Format(p_dat_fecha, "dd-MMMM")
            Case samm_datos.enu_estrategiaFecha.Año
                Return Format(p_dat_fecha, "MMMM/yyyy")
            Case Else
                Return Format(p_dat_fecha, "MMMM/yyyy")
        End Select
    End Function

    ''' <summary>
    ''' With p_bol_unica, returns a full date label for one date (including the time for Hora).
    ''' Otherwise returns a heading only when the two window bounds differ in the unit just above
    ''' the strategy, and returns "" when they do not.
    ''' </summary>
    Private Function f_str_adicionarFilaCambioFecha(p_dat_fecha1 As Date, p_dat_fecha2 As Date, p_int_estrategia As Integer, Optional p_bol_unica As Boolean = False) As String
        If p_bol_unica Then
            Select Case p_int_estrategia
                Case samm_datos.enu_estrategiaFecha.Hora
                    Return Format(p_dat_fecha1, "dd/MMMM/yyyy HH:mm")
                Case samm_datos.enu_estrategiaFecha.Dia
                    Return Format(p_dat_fecha1, "dd/MMMM/yyyy")
                Case samm_datos.enu_estrategiaFecha.Semana
                    Return Format(p_dat_fecha1, "dd/MMMM/yyyy")
                Case samm_datos.enu_estrategiaFecha.Mes
                    Return Format(p_dat_fecha1, "dd/MMMM/yyyy")
                Case samm_datos.enu_estrategiaFecha.Año
                    Return Format(p_dat_fecha1, "dd/MMMM/yyyy")
                Case Else
                    Return Format(p_dat_fecha1, "dd/MMMM/yyyy")
            End Select
        Else
            Select Case p_int_estrategia
                Case samm_datos.enu_estrategiaFecha.Hora
                    ' Only the day-of-month numbers are compared. A Hora window whose bounds are
                    ' 00:00 on day 6 and 23:00 on day 5 gives 6 ≠ 5, so the heading names fecha1's
                    ' day.
                    If CInt(Format(p_dat_fecha1, "dd")) <> CInt(Format(p_dat_fecha2, "dd")) Then
                        Return Format(p_dat_fecha1, "dddd dd MMMM")
                    End If
                Case samm_datos.enu_estrategiaFecha.Dia
                    If CInt(Format(p_dat_fecha1, "MM")) <> CInt(Format(p_dat_fecha2, "MM")) Then
                        Return Format(p_dat_fecha1, "MMMM yyyy")
                    End If
                Case samm_datos.enu_estrategiaFecha.Semana
                    If CInt(Format(p_dat_fecha1, "MM")) <> CInt(Format(p_dat_fecha2, "MM")) Then
                        Return Format(p_dat_fecha1, "MMMM yyyy")
                    End If
                Case samm_datos.enu_estrategiaFecha.Mes
                    ' For Mes, a heading appears only when the window crosses into another year,
                    ' and it shows just that year.
                    If CInt(Format(p_dat_fecha1, "yyyy")) <> CInt(Format(p_dat_fecha2, "yyyy")) Then
                        Return Format(p_dat_fecha1, "yyyy")
                    End If
                Case samm_datos.enu_estrategiaFecha.Año
                    ' Año windows never get a heading.
                    Return ""
                Case Else
                    Return ""
            End Select
        End If
        ' Reached when a compared unit is equal, so no heading is added.
        Return ""
    End Function

    ''' <summary>
    ''' Turns grouped data rows into link rows for a home block. Each row gets a display text, a
    ''' count and a URL whose "qry" carries the caller's filter plus a condition matching that row's
    ''' value. The rows are then passed through f_dtt_asignarPorcentajes for percentages, colours
    ''' and ordering.
    ''' </summary>
    Public Function f_dtt_crearTablaConLinks(t_dtt_datos As DataTable, t_str_filtro As String, t_detalle As capadatos.samm_datos.gui_detalleBloqueHome, t_bln_campoUsuario As Boolean, t_str_campo As String _
                                                , t_bloqueHome As capadatos.samm_datos.gui_bloqueHome, a_str_tabla As String, a_bol_aplicaFiltro As Boolean _
                                                , ByVal t_str_preferenciaGrafica As String, COL_IDUSUARIO As String, ByVal eid As String) As DataTable

        Dim t_dtt_resultado As New DataTable
        Dim t_str_fecha1 As String
        Dim t_str_fecha2 As String

        t_dtt_resultado.Columns.Add("link")
        t_dtt_resultado.Columns.Add("texto")
        t_dtt_resultado.Columns.Add("textoP")
        t_dtt_resultado.Columns.Add("cantidad", GetType(Integer))
        Dim t_str_filtroC As String = ""
        If Not t_dtt_datos Is Nothing Then
            For Each t_dtr_fila As DataRow In t_dtt_datos.Rows
                ' The filter is rebuilt from t_str_filtro on every row so each row gets only its
                ' own condition. For example, "1=1 and x=1" becomes "and x=1", then "x=1", then
                ' "x=1 and ".
                If t_str_filtro.StartsWith("1=1 ") Then
                    t_str_filtroC = t_str_filtro.Substring(4)
                Else
                    t_str_filtroC = t_str_filtro
                End If
                If Not t_str_filtroC = "" Then
                    If t_str_filtroC.Trim.StartsWith("and") Then
                        t_str_filtroC = t_str_filtroC.Substring(4)
                    End If
                    t_str_filtroC = t_str_filtroC & " and "
                End If

                ' Each field type appends its own comparison. ListBase and textoFormato append
                ' nothing here and are handled when the link is built.
                Select Case t_detalle.a_int_tipoCampo
                    Case enu_tipoCampo.UsuarioActivo
                        If t_bln_campoUsuario Then

                            ' When the field holds the user id, the value of COL_IDUSUARIO is
                            ' inserted without quotes; otherwise the text value is quoted, with
                            ' single quotes doubled.
                            t_str_filtroC = t_str_filtroC & "[" & t_str_campo & "]=" & t_dtr_fila.Item(COL_IDUSUARIO) & ""
                        Else
                            t_str_filtroC = t_str_filtroC & "[" & t_str_campo & "]='" & t_dtr_fila.Item(t_str_campo).ToString.Replace("'", "''") & "'"
                        End If
                    Case enu_tipoCampo.datetime
                        If TypeOf t_dtr_fila.Item(t_str_campo) Is Date Then
                            ' The colons are added as literals rather than through the format
                            ' string, so the culture's time separator cannot change them. The
                            ' value is compared as "yyyyMMdd HH:mm:ss".
                            t_str_filtroC = t_str_filtroC & t_str_campo & "='" & Format(t_dtr_fila.Item(t_str_campo), "yyyyMMdd HH") & ":" & Format(t_dtr_fila.Item(t_str_campo), "mm") & ":" & Format(t_dtr_fila.Item(t_str_campo), "ss") & "'"
                        Else
                            ' A 23-character value is a "MM/dd/yyyy * MM/dd/yyyy" label. The first
                            ' date, at offset 0, is the exclusive upper bound, and the second, at
                            ' offset 13, is the inclusive lower bound; both are rewritten as
                            ' yyyyMMdd. Other lengths add no condition.
                            If t_dtr_fila.Item(t_str_campo).ToString.Length = 23 Then
                                t_str_fecha1 = t_dtr_fila.Item(t_str_campo).ToString.Substring(6, 4) & t_dtr_fila.Item(t_str_campo).ToString.Substring(0, 2) & t_dtr_fila.Item(t_str_campo).ToString.Substring(3, 2)
                                t_str_fecha2 = t_dtr_fila.Item(t_str_campo).ToString.Substring(19, 4) & t_dtr_fila.Item(t_str_campo).ToString.Substring(13, 2) & t_dtr_fila.Item(t_str_campo).ToString.Substring(16, 2)
                                ' A lower bound year before 1901 collapses the window into an
                                ' equality test against the 19000101 00:00 value.
                                If CInt(t_str_fecha2.Substring(0, 4)) < 1901 Then
                                    t_str_filtroC = t_str_filtroC & t_str_campo & "='19000101 00:00'"
                                Else
                                    t_str_filtroC = t_str_filtroC & t_str_campo & ">='" & t_str_fecha2 & "' and " & t_str_campo & "<'" & t_str_fecha1 & "'"
                                End If
                            ElseIf t_dtr_fila.Item(t_str_campo).ToString.Length = 35 Then
                                ' A 35-character value is a "MM/dd/yyyy HH:mm * MM/dd/yyyy HH:mm"
                                ' label from f_dtt_acomodarFechas. The second part starts at
                                ' offset 19, and both parts become "yyyyMMdd HH:mm:00".
                                t_str_fecha1 = t_dtr_fila.Item(t_str_campo).ToString.Substring(6, 4) & t_dtr_fila.Item(t_str_campo).ToString.Substring(0, 2) & t_dtr_fila.Item(t_str_campo).ToString.Substring(3, 2) & " " & t_dtr_fila.Item(t_str_campo).ToString.Substring(11, 2) & ":" & t_dtr_fila.Item(t_str_campo).ToString.Substring(14, 2) & ":00"
                                t_str_fecha2 = t_dtr_fila.Item(t_str_campo).ToString.Substring(25, 4) & t_dtr_fila.Item(t_str_campo).ToString.Substring(19, 2) & t_dtr_fila.Item(t_str_campo).ToString.Substring(22, 2) & " " & t_dtr_fila.Item(t_str_campo).ToString.Substring(30, 2) & ":" & t_dtr_fila.Item(t_str_campo).ToString.Substring(33, 2) & ":00"
                                If CInt(t_str_fecha2.Substring(0, 4)) < 1901 Then
                                    t_str_filtroC = t_str_filtroC & t_str_campo & "='19000101 00:00'"
                                Else
                                    t_str_filtroC = t_str_filtroC & t_str_campo & ">='" & t_str_fecha2 & "' and " & t_str_campo & "<'" & t_str_fecha1 & "'"
                                End If
                            End If
                        End If
                    Case enu_tipoCampo.numerico
                        ' The stored value is negated before it goes into the filter, so a row
                        ' value of 5 produces "campo=-5".
                        t_str_filtroC = t_str_filtroC & t_str_campo & "=" & t_dtr_fila.Item(t_str_campo) * -1
                    Case enu_tipoCampo.Estado
                        t_str_filtroC = t_str_filtroC & t_str_campo & "=" & t_dtr_fila.Item(t_str_campo)
                    Case enu_tipoCampo.texto
                        t_str_filtroC = t_str_filtroC & t_str_campo & "='" & t_dtr_fila.Item(t_str_campo).ToString.Replace("'", "''") & "'"
                End Select

                Dim t_dtr_resultado As DataRow = t_dtt_resultado.NewRow
                Dim t_str_filtroRamificacion As String
                ' A list-based field filters by id through a subquery. The subquery matches active
                ' document attributes whose option text equals this row's "opcionAtributo" and
                ' whose attribute name is the detail's a_str_detalleBloqueHome.
                If t_detalle.a_int_tipoCampo = enu_tipoCampo.ListBase Then
                    t_str_filtroRamificacion = "id in(select id_documento from doc_documentoAtributo inner join equ_opcionAtributo on equ_opcionAtributo.id=doc_documentoAtributo.id_opcionAtributo inner join cat_atributo on cat_atributo.id = equ_opcionAtributo.id_atributo where doc_documentoAtributo.active=1 and equ_opcionAtributo.opcionAtributo='" & t_dtr_fila.Item("opcionAtributo").ToString.Replace("'", "''") & "'  and cat_atributo.atributo='" & t_detalle.a_str_detalleBloqueHome & "')"
                    t_dtr_resultado.Item("texto") = t_dtr_fila.Item("opcionAtributo")
                    ' The folder is the first three characters of the block's control name, and
                    ' the page is the control name with "." replaced by "_".
                    t_dtr_resultado.Item("link") = "~/forms/" & Left(t_bloqueHome.a_str_nombreControl, 3) & "/" & t_bloqueHome.a_str_nombreControl.Replace(".", "_") & ".aspx?qry=" & t_str_filtroC & t_str_filtroRamificacion

                ElseIf t_detalle.a_int_tipoCampo = enu_tipoCampo.textoFormato Then
                    t_dtr_resultado.Item("texto") = t_dtr_fila.Item("textoP")
                    ' Heading rows produced by f_dtt_formatoAdecuado carry creaLink = False, so
                    ' they get an empty link and are shown as plain text.
                    If t_dtr_fila.Item("creaLink") Then
                        ' The trailing " and " added when the base filter was not empty is removed
                        ' because no field condition follows it.
                        If t_str_filtroC.EndsWith(" and ") Then
                            t_str_filtroC = t_str_filtroC.Substring(0, t_str_filtroC.Length - " and ".Length)
                        End If
                        t_dtr_resultado.Item("link") = "~/forms/" & Left(a_str_tabla, 3) & "/" & a_str_tabla.Replace(".", "_") & ".aspx?qry=" & t_str_filtroC
                    Else
                        t_dtr_resultado.Item("link") = ""
                    End If
                Else
                    t_dtr_resultado.Item("texto") = t_dtr_fila.Item(t_str_campo)
                    t_dtr_resultado.Item("link") = "~/forms/" & Left(a_str_tabla, 3) & "/" & a_str_tabla.Replace(".", "_") & ".aspx?qry=" & t_str_filtroC
                End If
                ' Empty links skip encoding, so heading rows keep "".
                If Not t_dtr_resultado.Item("link") = "" Then
                    t_dtr_resultado.Item("link") = f_str_limpiarUrl(t_dtr_resultado.Item("link"))
                End If
                t_dtr_resultado.Item("cantidad") = t_dtr_fila.Item("cantidad")
                t_dtt_resultado.Rows.Add(t_dtr_resultado)
            Next
        End If
        If t_dtt_resultado.Rows.Count = 1 And a_bol_aplicaFiltro Then
            If t_dtt_resultado.Rows(0).Item("cantidad") = 1 Then
                Dim t_str_link As String
                Dim t_dtt_obtener As DataTable = Aplicacion.f_dtt_datosXtabla(a_str_tabla, t_str_filtroC, "id", eid)
                If t_dtt_obtener.Rows.Count = 1 Then
                    t_str_link = "../../forms/" & a_str_tabla.Split("_")(0) & "/" & a_str_tabla.Replace(".", "_") & ".aspx?id=" & t_dtt_obtener.Rows(0).Item("id")
                End If

            End If
        End If
        ' f_dtt_asignarPorcentajes returns a new, sorted table, which replaces the one built here.
        t_dtt_resultado = f_dtt_asignarPorcentajes(t_dtt_resultado, t_detalle, t_str_preferenciaGrafica, eid)
        Return t_dtt_resultado
    End Function
    ''' <summary>
    ''' Percent-encodes characters that would break the query string. The page path before ".aspx"
    ''' keeps its slashes, while any "/" after it becomes %2F. For example, "a b/c.aspx?qry=x/y"
    ''' becomes "a%20b/c.aspx?qry=x%2Fy".
    ''' </summary>
    Private Function f_str_limpiarUrl(p_str_link As String) As String
        Dim t_str_resultado As String = p_str_link
        ' "%" is escaped first so the "%" signs introduced by the later replacements are not
        ' encoded a second time.
        t_str_resultado = t_str_resultado.Replace("%", "%25")
        t_str_resultado = t_str_resultado.Replace("&", "%26")
        t_str_resultado = t_str_resultado.Replace("#", "%23")
        t_str_resultado = t_str_resultado.Replace(":", "%3A")
        t_str_resultado = t_str_resultado.Replace(";", "%3B")
        t_str_resultado = t_str_resultado.Replace(">", "%3E")
        t_str_resultado = t_str_resultado.Replace("<", "%3C")
        t_str_resultado = t_str_resultado.Replace(" ", "%20")
        ' The ".aspx" search is case-insensitive, so the page name is everything before the first
        ' match.
        Dim t_str_pageName As String = Split(t_str_resultado, ".aspx", -1, CompareMethod.Text)(0)
        If Split(t_str_resultado, ".aspx").Length > 1 Then
            Dim t_str_url As String = Split(t_str_resultado, ".aspx", -1, CompareMethod.Text)(1)
            t_str_url = t_str_url.Replace("/", "%2F")
            Return t_str_pageName & ".aspx" & t_str_url
        End If
        Return t_str_pageName & ".aspx"
    End Function
    ''' <summary>
    ''' Adds display columns to the link rows and returns a sorted copy. "por" is each count as a
    ''' percentage of the largest count, "porh" is its share of the total, "mayor" and "color"
    ''' highlight the largest rows, and "tooltip" holds the full text.
    ''' </summary>
    Private Function f_dtt_asignarPorcentajes(p_dtt As DataTable, p_detalle As capadatos.samm_datos.gui_detalleBloqueHome, p_str_preferencia As String, ByRef eid As String) As DataTable
        ' The block's base colour is the "nombreControl" of one functionality whose command name
        ' matches the block's colorModulo. If nothing is found, the colour stays "".
        Dim t_dtt_color As DataTable = capadatos.samm_datos.gui_funcionalidad.f_dttgui_funcionalidades("id_funcionalidad=0 " & _
                                                                                                       "and nombrecomando in(select gui.colorModulo from gui_bloqueHome gui" & _
                                                                                                       " where gui.id=" & p_detalle.a_int_id_bloqueHome & ")", "", "top 1 nombreControl", eid)
        Dim t_str_color As String = ""
        If t_dtt_color.Rows.Count > 0 Then
            t_str_color = t_dtt_color.Rows(0).Item("nombreControl")
        End If
        Dim t_dbl_total As Double = 0.0
        For Each t_dtr_fila As DataRow In p_dtt.Rows
            ' Non-numeric counts are reset to 0 so the later comparisons and divisions treat them
            ' as empty.
            If IsNumeric(t_dtr_fila.Item("cantidad")) Then
                t_dbl_total = t_dbl_total + t_dtr_fila.Item("cantidad")
            Else
                t_dtr_fila.Item("cantidad") = 0
            End If
        Next
        p_dtt.Columns.Add("por", GetType(Integer))
        p_dtt.Columns.Add("color", GetType(String))
        p_dtt.Columns.Add("tooltip", GetType(String))
        p_dtt.Columns.Add("mayor", GetType(Boolean))
        p_dtt.Columns.Add("porh", GetType(Integer))
        ' The largest count is taken after non-numeric counts have been zeroed.
        Dim t_int_mayor As Integer = f_int_obtenerMayor(p_dtt)
        For Each t_dtr_fila As DataRow In p_dtt.Rows
            t_dtr_fila.Item("tooltip") = t_dtr_fila.Item("texto")
            ' With preference "1", texts longer than 15 characters are cut to 15 characters plus
            ' "...", while "tooltip" keeps the full text.
            If p_str_preferencia = "1" Then
                If t_dtr_fila.Item("texto").ToString.Length > 15 Then
                    t_dtr_fila.Item("texto") = t_dtr_fila.Item("texto").ToString.Substring(0, 15) & "..."
                End If
            End If

            ' Every row that ties for the largest count is flagged and coloured red; all other
            ' rows get the block colour.
            If t_dtr_fila.Item("cantidad") = t_int_mayor Then
                t_dtr_fila.Item("mayor") = True
                t_dtr_fila.Item("color") = "#F80505"
            Else
                t_dtr_fila.Item("mayor") = False
                t_dtr_fila.Item("color") = t_str_color
            End If
            ' With counts 2, 5 and 3, the largest is 5, so "por" is 40, 100 and 60. Because the
            ' column is Integer, the rounded value is stored as a whole number.
            t_dtr_fila.Item("por") = Math.Round((CDbl(t_dtr_fila.Item("cantidad")) * 100) / t_int_mayor, 1)
            ' Removing "~" leaves a root-relative "/forms/..." path, and commas and apostrophes in
            ' the query are percent-encoded.
            t_dtr_fila.Item("link") = t_dtr_fila.Item("link").Replace("~", "").Replace(",", "%2C").Replace("'", "%27")
            ' Using the same counts 2, 5 and 3 (total 10), "porh" is 20, 50 and 30.
            t_dtr_fila.Item("porh") = Math.Round((CDbl(t_dtr_fila.Item("cantidad")) * 100) / t_dbl_total, 1)
        Next
        Dim t_dtv As DataView = p_dtt.DefaultView
        t_dtv.RowStateFilter = DataViewRowState.CurrentRows
        ' a_int_ordenResultados values 0 to 3 sort by text or count, ascending or descending. Any
        ' other value leaves the rows in their insertion order.
        Select Case p_detalle.a_int_ordenResultados
            Case 0
                t_dtv.Sort = "texto asc"
            Case 1
                t_dtv.Sort = "texto desc"
            Case 2
                t_dtv.Sort = "cantidad asc"
            Case 3
                t_dtv.Sort = "cantidad desc"
        End Select
        ' ToTable copies the rows in the view's order, so the caller receives them already sorted.
        p_dtt = t_dtv.ToTable
        t_dtv = Nothing
        Return p_dtt
    End Function
    ''' <summary>
    ''' Returns the largest "cantidad" found, starting from 0. An empty table, or one whose counts
    ''' are all zero or negative, gives 0.
    ''' </summary>
    Private Function f_int_obtenerMayor(p_dtt As DataTable) As Integer
        Dim t_int_mayor As Integer = 0
        For Each t_dtr_fila As DataRow In p_dtt.Rows
            If t_dtr_fila.Item("cantidad") > t_int_mayor Then
                t_int_mayor = t_dtr_fila.Item("cantidad")
            End If
        Next
        Return t_int_mayor


    End Function
End Class
