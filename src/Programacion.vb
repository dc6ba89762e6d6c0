Imports capadatos.samm_datos
Partial Public Class Programacion

  ''' <summary>
  ''' Monday of the week that holds the requested date. f_dtt_tecnicosPorSemana sets it before
  ''' building any rows, and s_crearItemsXtecnico reads it to keep only slot times that fall within
  ''' that week.
  ''' </summary>
  Dim m_dat_fecha As Date

  ''' <summary>
  ''' Consulta la programación
  ''' </summary>
  Public Function f_dtt_tecnicosPorSemana(ByVal p_dat_fecha As Date, ByVal p_str_eid As String, ByVal p_bol_soloUnDia As Boolean, ByVal p_str_tiposProg As String, ByVal p_str_filtroOT As String, ByVal p_str_filtroUsuario As String) As DataTable
    ' (DayOfWeek + 6) Mod 7 gives the number of days since Monday: Sunday (0) gives 6, Monday
    ' gives 0 and Wednesday gives 2. So Wednesday the 10th moves back to Monday the 8th.
    m_dat_fecha = p_dat_fecha.AddDays(0 - ((CInt(p_dat_fecha.DayOfWeek) + 6) Mod 7))
    Dim dtt As DataTable
    Dim dtt_final As DataTable
    Dim int_desdeRelAddDay As Integer = IIf(p_bol_soloUnDia, 0, 0 - ((CInt(p_dat_fecha.DayOfWeek) + 6) Mod 7))
    Dim int_hastaRelAddDay As Integer = IIf(p_bol_soloUnDia, 1, 7 - ((CInt(p_dat_fecha.DayOfWeek) + 6) Mod 7))
    ' Keeps entries that overlap the window: they end on or after its start and begin before its
    ' end. Dates are written as dd/MM/yyyy to match SQL style 103. p_str_filtroUsuario is inserted
    ' verbatim between clauses, so it must be empty or continue the condition (for example "and
    ' ..."). The reportada and ot_asignada OR-branches add rows of those types with
    ' id_programacion>0.
    dtt = f_dtt_agrupadaProgramaciones(ort_programacion.f_dttort_programaciones( _
                                       "hasta_fh>=convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(int_desdeRelAddDay), "dd/MM/yyyy") & "',103) " & _
                                       "and desde_fh<convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(int_hastaRelAddDay), "dd/MM/yyyy") & "',103) " & _
                                       p_str_filtroUsuario & IIf(p_str_filtroOT = "", "", " and [id_documento.ot] in (" & p_str_filtroOT & ")") & _
                                       " and (id_tipoProgramacion in(" & p_str_tiposProg & ")" & _
                                       IIf(p_str_tiposProg.Contains(enu_tipoProgramacion.reportada), _
                                         " or(id_tipoProgramacion=" & enu_tipoProgramacion.reportada & " and id_programacion>0 and  hasta_fh>=convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(int_desdeRelAddDay), "dd/MM/yyyy") & "',103) and desde_fh<convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(int_hastaRelAddDay), "dd/MM/yyyy") & "',103))", "") & _
                                       IIf(p_str_tiposProg.Contains(enu_tipoProgramacion.ot_asignada), _
                                         " or(id_tipoProgramacion=" & enu_tipoProgramacion.ot_asignada & " and id_programacion>0 and [id_catalogo.actividad]=0 and  hasta_fh>=convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(int_desdeRelAddDay), "dd/MM/yyyy") & "',103) and desde_fh<convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(int_hastaRelAddDay), "dd/MM/yyyy") & "',103))", "") & ")" _
                                       , "desde_fh", "id,cast(id_usuario as int) as id_tecnico,desde_fh,[id_catalogo.actividad],duracion,id_tipoProgramacion,[id_documento.ot] as id_ot,id_reporteTecnico,id_programacion,seg_usuario_nombre as nombre, seg_usuario_usuario usuario, seg_usuario_cargo as cargo", p_str_eid))
    ' Weekly grid with one row per technician and time-slot label ("H-MM").
    Dim tableAux As New DataTable
    Dim intTecnicoPrev As Integer = 0

    tableAux.Columns.Add("id_tecnico", GetType(Integer))
    tableAux.Columns.Add("item", GetType(String))
    ' The single-day result is a flat list of entries, with consecutive reported pieces merged,
    ' rather than the slot grid. The added item and weekday columns are left empty.
    If p_bol_soloUnDia Then
      dtt.Columns.Add("item", GetType(String))
      dtt_final = f_dtt_agruparReportadas(New DataView(dtt))
      dtt_final.Columns.Add(Format(p_dat_fecha, "dddd"), GetType(String))
      Return dtt_final
    End If
    ' Each day gets a numeric column "1".."7" and a weekday-name column. Only the day name of the
    ' computed date is used, so the names always run Monday to Sunday in the current culture.
    For a As Byte = 1 To 7
      tableAux.Columns.Add(a, GetType(String))
      tableAux.Columns.Add(Format(p_dat_fecha.AddDays(0 - p_dat_fecha.DayOfWeek + a), "dddd"), GetType(String))
    Next
    tableAux.Columns.Add("nombre", GetType(String))
    tableAux.Columns.Add("usuario", GetType(String))
    tableAux.Columns.Add("cargo", GetType(String))

    ' intTecnicoPrev is 0 and passed by value, so it stays 0 here. Every technician with a
    ' non-zero id gets slot rows.
    s_creaItemsTecnicos(dtt, intTecnicoPrev, tableAux)
    tableAux.Columns.Add("orden", GetType(Integer))
    Dim strItem As String = ""
    ' orden converts "H-MM" to minutes from midnight so slots sort by time: "9-45" gives 9*60+45 =
    ' 585. A label without exactly one dash, such as "", keeps -1.
    For Each dr As DataRow In tableAux.Rows
      dr("orden") = -1
      strItem = dr("item").ToString
      If strItem.Split("-").Length = 2 Then
        dr("orden") = CInt(strItem.Split("-")(0)) * 60 + strItem.Split("-")(1)
      End If
    Next
    ' Replaces the grid with a copy sorted by technician and then time. The layers on the next
    ' line are placed into this sorted copy.
    tableAux = New DataView(tableAux, "", "id_tecnico,orden", DataViewRowState.CurrentRows).ToTable
    s_organizaCapas(dtt, intTecnicoPrev, tableAux)

    Return tableAux
  End Function
  ''' <summary>
  ''' The call order fixes the order in which entry types are placed into the grid: disponible,
  ''' no_disponible, ot_asignada, then reportada.
  ''' </summary>
  Private Sub s_organizaCapas(ByVal p_dtt_programaciones As DataTable, ByVal p_int_idTecnico As Integer, ByRef p_dtt_def As DataTable)
    s_clasificarPorTipoProgramacion(p_dtt_programaciones, p_int_idTecnico, p_dtt_def, enu_tipoProgramacion.disponible)
    s_clasificarPorTipoProgramacion(p_dtt_programaciones, p_int_idTecnico, p_dtt_def, enu_tipoProgramacion.no_disponible)
    s_clasificarPorTipoProgramacion(p_dtt_programaciones, p_int_idTecnico, p_dtt_def, enu_tipoProgramacion.ot_asignada)
    s_clasificarPorTipoProgramacion(p_dtt_programaciones, p_int_idTecnico, p_dtt_def, enu_tipoProgramacion.reportada)
  End Sub
  Private Sub s_clasificarPorTipoProgramacion(ByVal t_dtt_programaciones As DataTable, ByVal p_int_idTecnico As Integer, ByRef p_dtt_semana As DataTable, ByVal p_tipoProgramacion As enu_tipoProgramacion)
    Dim dtv_temporal As New DataView(t_dtt_programaciones, "", "", DataViewRowState.CurrentRows)
    dtv_temporal = New DataView(t_dtt_programaciones, "", "", DataViewRowState.CurrentRows)
    dtv_temporal.RowFilter = "id_tipoProgramacion=" & p_tipoProgramacion
    ' Reported entries are merged into continuous blocks before they are placed. Other types are
    ' placed row by row.
    If p_tipoProgramacion = enu_tipoProgramacion.reportada Then
      Dim dtt As DataTable = f_dtt_agruparReportadas(dtv_temporal)
      For Each dr As DataRow In dtt.Rows
        s_ubicarProgramacionEnTabla(dr("id"), dr("desde_fh"), dr("duracion"), dr("id_tecnico"), p_dtt_semana)
      Next
    Else
      For Each dr As DataRow In dtv_temporal.ToTable().Rows
        s_ubicarProgramacionEnTabla(dr("id"), dr("desde_fh"), dr("duracion"), dr("id_tecnico"), p_dtt_semana)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Builds the slot rows for each distinct technician in the query result. A technician who
  ''' already has any row in the grid is skipped.
  ''' </summary>
  Private Sub s_creaItemsTecnicos(ByRef p_dtt As DataTable, ByVal p_int_idTecnico As Integer, ByRef p_dtt_semana As DataTable)
    Dim int_tecnico As Integer = 0
    Dim dtv_temporal As New DataView(p_dtt, "", "", DataViewRowState.CurrentRows)
    For Each dr As DataRow In p_dtt.DefaultView.ToTable(True, "id_tecnico").Rows
      int_tecnico = dr("id_tecnico")
      If p_int_idTecnico <> int_tecnico Then
        dtv_temporal.RowFilter = "id_tecnico=" & int_tecnico
        If p_dtt_semana.Select("id_tecnico=" & int_tecnico).Length = 0 Then
          ' Name, user and position are taken from that technician's first entry.
          s_crearItemsXtecnico(dtv_temporal, int_tecnico, dtv_temporal.ToTable.Rows(0)("nombre"), dtv_temporal.ToTable.Rows(0)("usuario"), dtv_temporal.ToTable.Rows(0)("cargo"), p_dtt_semana)
        End If
        p_int_idTecnico = int_tecnico
      End If
    Next
  End Sub
  ''' <summary>
  ''' Merges consecutive reported pieces that share technician, OT and technical report
  ''' (id_reporteTecnico &gt; 0) when the next one starts less than 15 minutes after the current one
  ''' ends. For example, 8:00 for 1.5 h ends at 9:30, and a piece starting at 9:40 is before 9:45,
  ''' so the durations are added. The index does not advance after a merge, so one row can absorb
  ''' several following pieces. Setting Sort also reorders the caller's view.
  ''' </summary>
  Private Function f_dtt_agruparReportadas(ByRef p_dtv As DataView) As DataTable
    p_dtv.Sort = "id_tecnico,id_ot,desde_fh"
    Dim dtt As DataTable = p_dtv.ToTable()
    Dim int_indice As Integer = 0
    Dim dat_desdeFH, dat_hastaFH As Date
    Dim dbl_duracionNext As Double = 0.0
    Do While int_indice < dtt.Rows.Count - 1
      dat_desdeFH = dtt.Rows(int_indice)("desde_fh")
      dat_hastaFH = dat_desdeFH.AddHours(dtt.Rows(int_indice)("duracion"))

      If dat_hastaFH.AddMinutes(15) > dtt.Rows(int_indice + 1)("desde_fh") And
         dtt.Rows(int_indice)("id_tecnico") = dtt.Rows(int_indice + 1)("id_tecnico") And
         dtt.Rows(int_indice)("id_ot") = dtt.Rows(int_indice + 1)("id_ot") And
         dtt.Rows(int_indice)("id_reporteTecnico") = dtt.Rows(int_indice + 1)("id_reporteTecnico") And _
      dtt.Rows(int_indice)("id_reporteTecnico") > 0 Then
        dbl_duracionNext = dtt.Rows(int_indice + 1)("duracion")
        dtt.Rows(int_indice)("duracion") += dbl_duracionNext
        dtt.Rows.RemoveAt(int_indice + 1)
      Else
        int_indice += 1
      End If
    Loop
    Return dtt
  End Function
  ''' <summary>
  ''' Each entry adds at most two grid rows, one for its start slot and one for its end slot. A row
  ''' is added only if the time lies in [Monday, Monday+7 days] and the technician lacks that slot.
  ''' The start and end are tested independently, so an entry that begins before the week can still
  ''' add its end slot.
  ''' </summary>
  Private Sub s_crearItemsXtecnico(ByRef p_dtv_programacionesTecnico As DataView, ByVal p_int_idTecnico As Integer, ByVal p_str_nombre As String, ByVal p_str_usuario As String, ByVal p_str_cargo As String, ByRef p_dtt_semana As DataTable)
    Dim int_indiceDtv As Integer = 0
    Dim dat_fh_iniItem As Date
    Dim dat_fh_finItem As Date
    Dim dtv_temporal As DataView
    Dim dbl_duracion As Double
    Dim strItem As String
    Dim int_indiceItemDesde As Integer
    Dim int_indiceItemHasta As Integer
    For int_indiceDtv = 0 To p_dtv_programacionesTecnico.Count - 1
      ' Filters the grid's DefaultView to find existing slots. The last filter stays on the
      ' table's DefaultView after this method returns.
      dtv_temporal = p_dtt_semana.DefaultView
      dat_fh_iniItem = p_dtv_programacionesTecnico(int_indiceDtv)("desde_fh")
      If dat_fh_iniItem >= m_dat_fecha And dat_fh_iniItem <= m_dat_fecha.AddDays(7) Then
        strItem = f_str_calculaHoraConMinutos(dat_fh_iniItem.Hour, dat_fh_iniItem.Minute, True)
        dtv_temporal.RowFilter = "id_tecnico=" & p_int_idTecnico & " and item='" & strItem & "'"
        If dtv_temporal.Count = 0 Then
          p_dtt_semana.Rows.Add(p_dtt_semana.NewRow)
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("id_tecnico") = p_int_idTecnico
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("nombre") = p_str_nombre
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("usuario") = p_str_usuario
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("cargo") = p_str_cargo
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("item") = strItem
        End If
      End If
      dtv_temporal = p_dtt_semana.DefaultView
      dbl_duracion = p_dtv_programacionesTecnico(int_indiceDtv)("duracion")
      ' The end time is the start plus duration hours, so 8:10 plus 1.5 gives 9:40.
      dat_fh_finItem = dat_fh_iniItem.AddHours(dbl_duracion)

      If dat_fh_finItem >= m_dat_fecha And dat_fh_finItem <= m_dat_fecha.AddDays(7) Then
        strItem = f_str_calculaHoraConMinutos(dat_fh_finItem.Hour, dat_fh_finItem.Minute, False)
        dtv_temporal.RowFilter = "id_tecnico=" & p_int_idTecnico & " and item='" & strItem & "'"
        If dtv_temporal.Count = 0 Then
          p_dtt_semana.Rows.Add(p_dtt_semana.NewRow)
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("id_tecnico") = p_int_idTecnico
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("nombre") = p_str_nombre
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("usuario") = p_str_usuario
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("cargo") = p_str_cargo
          p_dtt_semana.Rows(p_dtt_semana.Rows.Count - 1)("item") = strItem
        End If
      End If
    Next
  End Sub
  ''' <summary>
  ''' Start times round up to the next quarter-hour label, so 8:10 gives "8-15" and 8:50 gives
  ''' "9-00". End times give the quarter in which the last minute falls, so 9:40 gives "9-30" and
  ''' 10:00 gives "9-45". Minutes outside 0–59 return "".
  ''' </summary>
  Private Function f_str_calculaHoraConMinutos(ByVal p_int_hora As Integer, ByVal p_int_minuto As Integer, ByVal p_bol_iniciar As Boolean) As String
    If p_int_minuto >= 1 And p_int_minuto <= 15 Then
      Return p_int_hora & "-" & IIf(p_bol_iniciar, "15", "00")
    ElseIf p_int_minuto > 15 And p_int_minuto <= 30 Then
      Return p_int_hora & "-" & IIf(p_bol_iniciar, "30", "15")
    ElseIf p_int_minuto > 30 And p_int_minuto <= 45 Then
      Return p_int_hora & "-" & IIf(p_bol_iniciar, "45", "30")
    ElseIf p_int_minuto > 45 And p_int_minuto <= 59 Then
      Return p_int_hora + IIf(p_bol_iniciar, 1, 0) & "-" & IIf(p_bol_iniciar, "00", "45")
    ElseIf p_int_minuto = 0 Then
      If p_int_hora = 0 Then
        ' An end exactly at midnight maps to "23-45", the last quarter of the day.
        Return IIf(p_bol_iniciar, 0, 23) & "-" & IIf(p_bol_iniciar, "00", "45")
      Else
        Return p_int_hora - IIf(p_bol_iniciar, 0, 1) & "-" & IIf(p_bol_iniciar, "00", "45")
      End If
    Else
      Return ""
    End If
  End Function
End Class
