Imports sellario

''' <summary>
''' Contratos de servicio y su cronograma de visitas (CNT-1 … CNT-6): crear el contrato, generar
''' las visitas con cada estrategia, moverlas, replanearlas, volverlas órdenes de trabajo o
''' solicitudes y quitar equipos o el contrato.
''' </summary>
Public Class Contratos

#Region "Datos"
    Private Shared Function f_int_contrato(ByVal p_int_idUsuario As Integer, ByVal p_int_idTercero As Integer, ByVal p_dat_inicio As Date, ByVal p_dat_fin As Date) As Integer
        ' The id starts at 0, so f_str_crearContrato inserts a new contract and writes its id back
        ' into this variable. CNT-1 shows that passing an existing id edits that contract and
        ' leaves the id unchanged.
        Dim l_int_id As Integer = 0
        ' Success is an empty string, so any validation message fails the calling test here. The 2
        ' sits in the position CNT-1 reads back as a_int_diasCumplimiento, and the 0 after the
        ' customer is the service third party. The end must come after the start, or a message
        ' comes back and the id stays 0.
        Assert.Equal("", New Contrato().f_str_crearContrato(l_int_id, "Contrato " & f_str_marca(), "C-1", "1", p_dat_inicio, p_dat_fin, "", 0, p_int_idTercero, 0, 0, 2, 0, 0, 0,
                                                         p_int_idUsuario, c_str_eid, c_str_uid))
        Return l_int_id
    End Function

    ''' <summary>
    ''' Links an equipment to a contract, and to a visit-plan line when p_int_idDetalle is not 0,
    ''' then returns the link id that fixed visits hang from.
    ''' </summary>
    Private Shared Function f_int_contratoEquipo(ByVal p_int_idContrato As Integer, ByVal p_int_idDetalle As Integer, ByVal p_int_idEquipo As Integer, ByVal p_int_idUsuario As Integer,
                                                 Optional ByVal p_dbl_promedio As Double = 0) As Integer
        Dim l_obj As New cnt_contratoEquipo(p_int_idUsuario)
        l_obj.a_int_id_contrato = p_int_idContrato
        l_obj.a_int_id_contratoDetalleVisita = p_int_idDetalle
        l_obj.a_int_id_equipo = p_int_idEquipo
        ' The link takes the contract's start date, read back from the saved contract, so the
        ' contract row must exist before this helper is called.
        l_obj.a_dat_fecha_ff = New cnt_contrato(p_int_idContrato, p_int_idUsuario).a_dat_fechaInicio_ff
        l_obj.a_dbl_promedio = p_dbl_promedio
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Inserts one fixed visit directly, without generation, so a test can put a visit on any date
    ''' with or without a work order or service. Passing 0 for the optional ids leaves those links
    ''' empty, and CNT-5 reads 0 back after unlinking.
    ''' </summary>
    Private Shared Function f_int_visita(ByVal p_int_idContratoEquipo As Integer, ByVal p_int_idDetalle As Integer, ByVal p_dat_fecha As Date, ByVal p_int_idUsuario As Integer,
                                         Optional ByVal p_int_idOT As Integer = 0, Optional ByVal p_int_idTempario As Integer = 0) As Integer
        Dim l_obj As New cnt_visitaFija(p_int_idUsuario)
        l_obj.a_int_id_contratoEquipo = p_int_idContratoEquipo
        l_obj.a_int_id_contratoDetalleVisita = p_int_idDetalle
        l_obj.a_dat_fecha_ff = p_dat_fecha
        ' A non-zero work-order id marks the visit as already turned into an OT. f_bol_otsContrato
        ' looks for such visits, and the moves and replans in CNT-3 and CNT-4 leave them on their
        ' date.
        l_obj.a_int_id_documento_ot = p_int_idOT
        l_obj.a_int_id_catalogo_tempario = p_int_idTempario
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Un equipo en la sucursal, del modelo dado, con su lectura.</summary>
    Private Shared Function f_int_equipoModelo(ByVal p_int_idSucursal As Integer, ByVal p_int_idModelo As Integer, Optional ByVal p_dbl_horometro As Double = 0,
                                               Optional ByVal p_dat_ultimaLectura As Date = Nothing) As Integer
        ' The equipment is created by f_int_equipo and then reloaded as user 1. The call here
        ' passes only branch, name and hourmeter, so the model and last-reading date are set
        ' afterwards with an update.
        Dim l_obj As New equ_equipo(f_int_equipo(p_int_idSucursal, "E" & f_str_marca(), p_dbl_horometro), 1)
        l_obj.a_int_id_catalogo_equipo = p_int_idModelo
        ' When the optional date is omitted it is Nothing, which for a VB Date is the minimum date
        ' and not a database null. The by-hours tests pass the reading date, e.g. 1100 h on 1 Jan
        ' 2030.
        l_obj.a_dat_ultimaLectura_fh = p_dat_ultimaLectura
        Assert.Equal("", l_obj.f_strActualizar())
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Creates an equipment model with or without hourmeter. The by-work tests pair a model without
    ''' one with a day-based service, and a model with one with an hour-based service.
    ''' </summary>
    Private Shared Function f_int_modelo(ByVal p_bol_manejaHorometro As Boolean) As Integer
        Dim l_obj As New cat_catalogo_equipo(1)
        l_obj.a_str_catalogo_equipo = "Modelo " & f_str_marca()
        l_obj.a_bol_manejaHorometro = p_bol_manejaHorometro
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Un servicio (tempario) cíclico, ligado a los modelos dados.</summary>
    Private Shared Function f_int_tempario(ByVal p_int_periodoDias As Integer, ByVal p_int_periodoHoras As Integer, ByVal p_dbl_duracion As Double, ParamArray p_intV_modelos() As Integer) As Integer
        ' Creates a service with a period in days or in hours, leaving the other at 0, and an
        ' estimated duration in hours. CNT-5 shows that the durations of the services on one OT
        ' add up: 2 + 5 = 7.
        Dim l_obj As New cat_catalogo_tempario(1)
        l_obj.a_str_catalogo = "Servicio " & f_str_marca()
        l_obj.a_int_periodoDias = p_int_periodoDias
        l_obj.a_int_periodoHoras = p_int_periodoHoras
        l_obj.a_dbl_duracionEstimada = p_dbl_duracion
        ' Every service built here is cyclic, and generation repeats it through the contract. For
        ' example, the 30-day service yields 31 Jan and 2 Mar in the same quarter.
        l_obj.a_bol_esCiclico = True
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        ' Each listed model gets a row in the model–service join table. The automatic schedule
        ' passes service 0 and an empty service table, yet its visits carry the 90-day service, so
        ' it finds services through these rows. A model with no row makes generation return
        ' ModelosNoConfiguradosContrato.
        For Each l_int_modelo As Integer In p_intV_modelos
            ' The table and column names contain dots, so they must stay in brackets for the
            ' statement to parse. The eid is written literally as '01'.
            tablas.f_dtt_ejecutarcomando("insert into [cat_catalogo.equipo_catalogo.tempario] (eid, active, [id_catalogo.equipo], [id_catalogo.tempario]) values ('01', 1, " & l_int_modelo & ", " & l_obj.a_int_id & ")")
        Next
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Inserts one visit-plan line, the rule visits are generated from. It returns the object
    ''' rather than its id because f_str_generarVisitas takes the object, and CNT-4 edits and saves
    ''' it again before replanning.
    ''' </summary>
    Private Shared Function f_obj_detalle(ByVal p_int_idContrato As Integer, ByVal p_int_frecuencia As Integer, ByVal p_int_estrategia As Integer, ByVal p_int_dia As Integer, ByVal p_dbl_cadaN As Double,
                                          ByVal p_bol_porTrabajo As Boolean, ByVal p_int_idUsuario As Integer, Optional ByVal p_int_diaHabil As Integer = 0) As cnt_contratoDetalleVisita
        Dim l_obj As New cnt_contratoDetalleVisita(p_int_idUsuario)
        l_obj.a_int_id_contrato = p_int_idContrato
        ' Like the equipment link, the line starts on the contract's start date, read back from
        ' the saved contract.
        l_obj.a_dat_fecha_ff = New cnt_contrato(p_int_idContrato, p_int_idUsuario).a_dat_fechaInicio_ff
        ' Frequency, strategy, day and every-N together set calendar visits. Frequency 1, day 1,
        ' every 1 gives weekly Mondays. Frequency 2 is monthly, and the strategy (DiaCalendario,
        ' Segundo, Ultimo) chooses the day within the month. By-work lines pass zeros and set
        ' a_bol_porTrabajo instead.
        l_obj.a_int_frecuencia = p_int_frecuencia
        l_obj.a_int_estrategia = p_int_estrategia
        l_obj.a_int_dia = p_int_dia
        l_obj.a_dbl_cadaN = p_dbl_cadaN
        l_obj.a_bol_porTrabajo = p_bol_porTrabajo
        ' Only the day-of-month case in CNT-2 sets this. With enu_diaHabil.Previo, a date on a
        ' non-available day moves back, so Sunday 31 Mar 2030 becomes Friday the 29th.
        l_obj.a_int_diaHabil = p_int_diaHabil
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj
    End Function

    ''' <summary>La tabla de equipos que pasa la página: id_equipo y promedio.</summary>
    Private Shared Function f_dtt_equipos(ParamArray p_dblV_equipoPromedio() As Double) As DataTable
        ' Builds the equipment table that generation receives. With no arguments it is empty but
        ' has both columns, which f_obj_contratoSemanal and f_int_contratoAutomatico fill
        ' afterwards.
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id_equipo", GetType(Integer))
        l_dtt.Columns.Add("promedio", GetType(Double))
        ' Arguments come in pairs (equipment id, hours per day), so the loop steps by two. An odd
        ' count makes the index i + 1 run past the end and throw. For example, (7, 0, 9, 10) gives
        ' equipment 7 at 0 h/day and equipment 9 at 10 h/day.
        For i As Integer = 0 To p_dblV_equipoPromedio.Length - 1 Step 2
            ' Ids travel as Double inside the ParamArray, so CInt turns them back into whole
            ' numbers for the Integer column.
            l_dtt.Rows.Add(CInt(p_dblV_equipoPromedio(i)), p_dblV_equipoPromedio(i + 1))
        Next
        Return l_dtt
    End Function

    ''' <summary>Los servicios por trabajo de cada equipo (pares equipo, servicio), con las columnas que lee la proyección.</summary>
    Private Shared Function f_dtt_temparios(ParamArray p_intV_equipoTempario() As Integer) As DataTable
        ' Builds the per-equipment service table for by-work generation, using the column names
        ' the projection reads. The arguments are pairs of (equipment id, service id).
        Dim l_dtt As New DataTable
        ' All six of these are Integer columns, including esCiclico, which is filled with 1 rather
        ' than a Boolean.
        For Each l_str_col As String In {"id", "id_equipo", "periodoDias", "periodoHoras", "esCiclico", "modoAjuste"}
            l_dtt.Columns.Add(l_str_col, GetType(Integer))
        Next
        l_dtt.Columns.Add("incluirMenores", GetType(Boolean))
        ' ultimo is DBNull in every row. With it, the by-hours projection counts from the
        ' equipment's last reading: 1100 h on 1 Jan at 10 h/day puts the 1250 h service on 16 Jan.
        l_dtt.Columns.Add("ultimo", GetType(Date))
        For i As Integer = 0 To p_intV_equipoTempario.Length - 1 Step 2
            ' Each row copies its periods and a_int_modoAjuste from the saved service, so the
            ' service must be inserted before this table is built.
            Dim l_obj As New cat_catalogo_tempario(p_intV_equipoTempario(i + 1), 1)
            ' Rows.Add fills by position, so the values must follow the order of the Columns.Add
            ' calls above. incluirMenores is always False here.
            l_dtt.Rows.Add(l_obj.a_int_id, p_intV_equipoTempario(i), l_obj.a_int_periodoDias, l_obj.a_int_periodoHoras, 1, l_obj.a_int_modoAjuste, False, DBNull.Value)
        Next
        Return l_dtt
    End Function

    ''' <summary>Los días (MM-dd) de las visitas activas que cumplen el filtro, en orden.</summary>
    Private Shared Function f_str_fechas(ByVal p_str_filtro As String) As String
        ' The filter always gets active=1 in front, so visits deactivated by a move or deletion
        ' drop out. Ordering by fecha_ff and then id keeps the string stable when two visits share
        ' a day. The year is dropped, so expected strings assume the visits compared fall within
        ' one year, and no match gives an empty string.
        Return String.Join(",", cnt_visitaFija.f_dttcnt_visitaFijas("active=1 and " & p_str_filtro, "fecha_ff, id", "fecha_ff", c_str_eid).Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("fecha_ff")).ToString("MM-dd")))
    End Function

    Private Shared Function f_int_contratoEquipoDe(ByVal p_int_idContrato As Integer, ByVal p_int_idEquipo As Integer) As Integer
        ' Takes the first link of that contract and equipment. With none, Rows(0) throws and the
        ' test fails before any date is checked.
        Return CInt(cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & p_int_idContrato & " and id_equipo=" & p_int_idEquipo, "", "id", c_str_eid).Rows(0)("id"))
    End Function

    ''' <summary>Un contrato (1 ene a 31 mar de 2030) con visitas semanales los lunes para los equipos dados.</summary>
    Private Shared Function f_obj_contratoSemanal(ByVal p_int_idUsuario As Integer, ByVal p_int_idCliente As Integer, ParamArray p_intV_equipos() As Integer) As cnt_contratoDetalleVisita
        ' Fixed dates make the weekday arithmetic known: 1 Jan 2030 is a Tuesday, so the first
        ' Monday is 7 Jan.
        Dim l_int_contrato As Integer = f_int_contrato(p_int_idUsuario, p_int_idCliente, #1/1/2030#, #3/31/2030#)
        ' Frequency 1, strategy 0, day 1, every 1, not by work: one visit each Monday from 7 Jan
        ' to 25 Mar, 12 per equipment, which is the count CNT-6 checks. The next Monday, 1 Apr, is
        ' past the 31 Mar end.
        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_detalle(l_int_contrato, 1, 0, 1, 1, False, p_int_idUsuario)
        Dim l_dtt_equipos As DataTable = f_dtt_equipos()
        For Each l_int_equipo As Integer In p_intV_equipos
            l_dtt_equipos.Rows.Add(l_int_equipo, 0)
        Next
        ' A new 7-day, 2-hour service is created for this contract and passed as the visit
        ' service. The empty second table means there are no per-equipment by-work services.
        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, f_int_tempario(7, 0, 2), l_dtt_equipos, New DataTable, True, -1, #1/1/2030#,
                                                           c_str_eid, c_str_eid, c_str_uid, False, p_int_idUsuario))
        Return l_obj_detalle
    End Function

    Private Shared Function f_int_visitaDel(ByVal p_int_idContratoEquipo As Integer, ByVal p_dat_fecha As Date) As Integer
        ' Matches the exact day through Idae.f_str_fechaBD, which writes the date in the form the
        ' SQL text needs, and returns the first matching visit's id.
        Return CInt(cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & p_int_idContratoEquipo & " and fecha_ff=" & Idae.f_str_fechaBD(p_dat_fecha), "", "id", c_str_eid).Rows(0)("id"))
    End Function

    ''' <summary>Cambia la cultura del hilo a la de la aplicación web (es-CO: día/mes/año) mientras corre la acción.</summary>
    Private Shared Sub s_enEspanol(ByVal p_act As Action)
        Dim l_obj_cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Only CurrentCulture changes, which sets day-first parsing and formatting of dates;
        ' CurrentUICulture stays as it was.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        Try
            p_act()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = l_obj_cultura
        End Try
    End Sub

    ''' <summary>Un contrato de un año con cronograma automático: un servicio trimestral de 6 horas para los equipos dados.</summary>
    Private Shared Function f_int_contratoAutomatico(ByVal p_int_idUsuario As Integer, ByVal p_int_idCliente As Integer, ByVal p_int_idModelo As Integer, ByVal p_dat_inicio As Date, ParamArray p_intV_equipos() As Integer) As Integer
        ' The 90-day, 6-hour service is linked to the model and not passed in. Generation below
        ' gets service 0 and an empty service table, and still plans this service through the
        ' model link.
        f_int_tempario(90, 0, 6, p_int_idModelo)
        ' The programming window, 08:00 to 17:00, is written before generation so the automatic
        ' schedule runs with those hours.
        s_config("ots", "horaInicioProgramacion", "08:00")
        s_config("ots", "horaFinProgramacion", "17:00")
        ' The contract lasts one year, ending the day before the anniversary: a start of 1 Jan
        ' 2030 gives an end of 31 Dec 2030.
        Dim l_int_contrato As Integer = f_int_contrato(p_int_idUsuario, p_int_idCliente, p_dat_inicio, p_dat_inicio.AddYears(1).AddDays(-1))
        ' Frequency, day and every-N are 0, the strategy is corrimientoAutomatico and the line is
        ' by work, so dates come from the month capacity and not from a weekday. CNT-2 shows two
        ' equipment on a quarterly service getting one visit per month: the first on 1 Jan, 1 Apr,
        ' 1 Jul, 1 Oct, and the second a month later.
        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_detalle(l_int_contrato, 0, enu_estragecos_de_cronograma.corrimientoAutomatico, 0, 0, True, p_int_idUsuario)
        Dim l_dtt_equipos As DataTable = f_dtt_equipos()
        For Each l_int_equipo As Integer In p_intV_equipos
            l_dtt_equipos.Rows.Add(l_int_equipo, 0)
        Next
        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, 0, l_dtt_equipos, New DataTable, True, -1, p_dat_inicio, c_str_eid, c_str_eid, c_str_uid, False, p_int_idUsuario))
        Return l_int_contrato
    End Function
#End Region

#Region "CNT-1"
    <Fact>
    Public Sub CNT_1_creaEditaYCreaDesdeUnAlquiler()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_servicio As Integer = f_int_tercero("Servicio " & l_str_marca)
        Dim l_obj_contrato As New Contrato()
        Dim l_int_id As Integer = 0

        ' Arguments in order: the id by reference, name, code, number, start, end, conditions, a
        ' 1, customer, service provider, 0, compliance days (3), 0, total (1000), 800, user, eid
        ' and uid. The asserts below read back the name, end date, provider, days and eid.
        Assert.Equal("", l_obj_contrato.f_str_crearContrato(l_int_id, "Contrato " & l_str_marca, "K-" & l_str_marca, "7", #1/1/2030#, #12/31/2030#, "Condiciones", 1,
                                                          l_int_cliente, l_int_servicio, 0, 3, 0, 1000, 800, l_int_usuario, c_str_eid, c_str_uid))
        Assert.True(l_int_id > 0)
        Dim l_cnt As New cnt_contrato(l_int_id, l_int_usuario)
        Assert.Equal("Contrato " & l_str_marca, l_cnt.a_str_contrato)
        Assert.Equal(#12/31/2030#, l_cnt.a_dat_fechaFin_ff)
        Assert.Equal(l_int_servicio, l_cnt.a_int_id_tercero_servicio)
        Assert.Equal(3, l_cnt.a_int_diasCumplimiento)
        Assert.Equal(c_str_eid, l_cnt.f_str_getEid())

        ' Editar el mismo contrato: el id no cambia.
        Dim l_int_editado As Integer = l_int_id
        ' Passing the existing id makes this an edit. The id stays, and the name, the end date 30
        ' Jun 2031 and the total 2000 replace the earlier values.
        Assert.Equal("", l_obj_contrato.f_str_crearContrato(l_int_editado, "Editado " & l_str_marca, "K-" & l_str_marca, "7", #1/1/2030#, #6/30/2031#, "", 1,
                                                          l_int_cliente, 0, 0, 5, 0, 2000, 800, l_int_usuario, c_str_eid, c_str_uid))
        Assert.Equal(l_int_id, l_int_editado)
        l_cnt = New cnt_contrato(l_int_id, l_int_usuario)
        Assert.Equal("Editado " & l_str_marca, l_cnt.a_str_contrato)
        Assert.Equal(#6/30/2031#, l_cnt.a_dat_fechaFin_ff)
        Assert.Equal(2000, l_cnt.a_dbl_totalContrato)

        ' Un fin que no es posterior al inicio no se guarda.
        Dim l_int_otro As Integer = 0
        ' A start and end on the same day are rejected. The message is compared after Trim, so
        ' spacing around it does not matter, and the id passed in is left at 0.
        Assert.Equal("La fecha final debe ser posterior a la fecha inicial", l_obj_contrato.f_str_crearContrato(l_int_otro, "Malo", "", "", #1/1/2030#, #1/1/2030#, "", 0, l_int_cliente, 0, 0, 0, 0, 0, 0,
                                                                               l_int_usuario, c_str_eid, c_str_uid).Trim())
        Assert.Equal(0, l_int_otro)

        ' Desde un alquiler: nombre, código, fechas y terceros del alquiler.
        Dim l_obj_alquiler As New doc_documento_alquiler(l_int_usuario)
        l_obj_alquiler.a_str_documento_alquiler = "Alquiler " & l_str_marca
        l_obj_alquiler.a_str_documento_codigo = "ALQ-" & l_str_marca
        l_obj_alquiler.a_int_documento_numero = 41
        l_obj_alquiler.a_dat_fecha_fh = #2/1/2030#
        l_obj_alquiler.a_dat_fechaSugerida_fh = #8/1/2030#
        l_obj_alquiler.a_int_id_tercero_cliente = l_int_cliente
        l_obj_alquiler.a_int_id_subtipoDocumento = 16
        Assert.Equal("", l_obj_alquiler.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_desdeAlquiler As Integer = 0
        ' This overload on doc_Alquiler fills l_int_desdeAlquiler with the new contract's id and
        ' links the contract back to the rental through a_int_id_documento_alquiler.
        Assert.Equal("", New doc_Alquiler().f_str_crearContrato(l_int_desdeAlquiler, l_obj_alquiler.a_int_id, l_int_usuario, c_str_eid, c_str_uid))
        l_cnt = New cnt_contrato(l_int_desdeAlquiler, l_int_usuario)
        Assert.Equal("Alquiler " & l_str_marca, l_cnt.a_str_contrato)
        Assert.Equal("41", l_cnt.a_str_numero)
        Assert.Equal(l_obj_alquiler.a_int_id, l_cnt.a_int_id_documento_alquiler)
        Assert.Equal(l_int_cliente, l_cnt.a_int_id_tercero)
        Assert.Equal(#8/1/2030#, l_cnt.a_dat_fechaFin_ff)

        ' Antes de acortar el contrato: ¿hay visitas con OT después de la nueva fecha fin?
        Dim l_int_ce As Integer = f_int_contratoEquipo(l_int_id, 0, f_int_equipo(f_int_sucursal(l_int_cliente, "S" & l_str_marca), "E" & l_str_marca), l_int_usuario)
        Dim l_obj_ot As New doc_documento_ot(l_int_usuario)
        Assert.Equal("", l_obj_ot.f_strInsertar(c_str_uid, c_str_eid))
        f_int_visita(l_int_ce, 0, #3/10/2031#, l_int_usuario, l_obj_ot.a_int_id)
        f_int_visita(l_int_ce, 0, #5/10/2031#, l_int_usuario)
        ' f_bol_otsContrato tells whether a visit with an OT falls after a proposed end date.
        ' Ending on 28 Feb 2031 would leave the 10 Mar OT visit outside, so it is True. Ending on
        ' 31 Mar leaves only the 10 May visit outside, which has no OT, so it is False.
        Assert.True(l_obj_contrato.f_bol_otsContrato(l_int_id, #2/28/2031#, c_str_eid))
        Assert.False(l_obj_contrato.f_bol_otsContrato(l_int_id, #3/31/2031#, c_str_eid))
    End Sub
#End Region

#Region "CNT-2"
    <Fact>
    Public Sub CNT_2_generaVisitasDeCalendarioSemanalesYMensuales()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        ' One 30-day, 2-hour service is used by every calendar line here. Its period does not set
        ' the dates: a two-weekly line still gives visits 14 days apart.
        Dim l_int_tempario As Integer = f_int_tempario(30, 0, 2)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        ' Days 1 to 5 are the available days, and in these lines day 1 is Monday and day 5 is
        ' Friday. This matters for the day-of-month case below, where a Sunday has to move back
        ' past Saturday.
        s_config("con", "diasDisponibles", "1,2,3,4,5")

        ' Cada dos semanas el lunes (dia 1), del 1 de enero (martes) al 31 de marzo.
        Dim l_int_semanal As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2030#, #3/31/2030#)
        ' Weekly, day 1, every 2. From Tuesday 1 Jan the first Monday is 7 Jan, then every 14
        ' days: 21 Jan, 4 Feb, 18 Feb, 4 Mar, 18 Mar. 1 Apr is after 31 Mar, so each equipment
        ' gets six visits.
        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_detalle(l_int_semanal, 1, 0, 1, 2, False, l_int_usuario)
        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, l_int_tempario, f_dtt_equipos(l_int_eq1, 0, l_int_eq2, 0), New DataTable, True, -1, #1/1/2030#,
                                                           c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_int_semanal, l_int_eq1)
        ' Generation stamps each equipment link with the id of the plan line it came from.
        Assert.Equal(l_obj_detalle.a_int_id, New cnt_contratoEquipo(l_int_ce1, 1).a_int_id_contratoDetalleVisita)
        Assert.Equal("01-07,01-21,02-04,02-18,03-04,03-18", f_str_fechas("id_contratoEquipo=" & l_int_ce1))
        Assert.Equal("01-07,01-21,02-04,02-18,03-04,03-18", f_str_fechas("id_contratoEquipo=" & f_int_contratoEquipoDe(l_int_semanal, l_int_eq2)))
        ' Reading the first visit's service through an alias checks that the service passed to
        ' generation is copied onto the visits.
        Assert.Equal(l_int_tempario, CInt(cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & l_int_ce1, "", "[id_catalogo.tempario] as t", c_str_eid).Rows(0)("t")))
        ' La sucursal de los equipos queda en el contrato, una vez.
        Assert.Equal(1, cnt_contrato_sucursal.f_dttcnt_contrato_sucursales("id_contrato=" & l_int_semanal & " and id_sucursal=" & l_int_sucursal, "", "id", c_str_eid).Rows.Count)

        ' Mensual, el último viernes (estrategia Ultimo, dia 5) de cada mes.
        Dim l_int_ultimo As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2030#, #3/31/2030#)
        ' Monthly, Ultimo, day 5 means the last Friday. January 2030 ends on Thursday the 31st,
        ' giving 25 Jan. February ends on Thursday the 28th, giving 22 Feb. March's last Friday is
        ' the 29th.
        l_obj_detalle = f_obj_detalle(l_int_ultimo, 2, enu_estrategiaVisita.Ultimo, 5, 1, False, l_int_usuario)
        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, l_int_tempario, f_dtt_equipos(l_int_eq1, 0, l_int_eq2, 0), New DataTable, True, -1, #1/1/2030#,
                                                           c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
        Assert.Equal("01-25,02-22,03-29", f_str_fechas("id_contratoEquipo=" & f_int_contratoEquipoDe(l_int_ultimo, l_int_eq2)))

        ' Mensual, el segundo martes (estrategia Segundo, dia 2).
        Dim l_int_segundo As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2030#, #3/31/2030#)
        ' Monthly, Segundo, day 2 means the second Tuesday. 1 Jan is a Tuesday, giving 8 Jan.
        ' February and March both start on a Friday, so their first Tuesday is the 5th and the
        ' second the 12th.
        l_obj_detalle = f_obj_detalle(l_int_segundo, 2, enu_estrategiaVisita.Segundo, 2, 1, False, l_int_usuario)
        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, l_int_tempario, f_dtt_equipos(l_int_eq1, 0), New DataTable, True, -1, #1/1/2030#,
                                                           c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
        Assert.Equal("01-08,02-12,03-12", f_str_fechas("id_contratoEquipo=" & f_int_contratoEquipoDe(l_int_segundo, l_int_eq1)))

        ' Mensual, el día 31 (el último día en febrero); el 31 de marzo es domingo y va al día hábil previo.
        Dim l_int_dia As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2030#, #3/31/2030#)
        ' Day 31 with the previous-working-day rule. 31 Jan is a Thursday and stays. February has
        ' no 31st and uses its last day, the 28th. 31 Mar is a Sunday, and Saturday is outside
        ' days 1–5, so the visit lands on Friday the 29th.
        l_obj_detalle = f_obj_detalle(l_int_dia, 2, enu_estrategiaVisita.DiaCalendario, 31, 1, False, l_int_usuario, enu_diaHabil.Previo)
        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, l_int_tempario, f_dtt_equipos(l_int_eq1, 0), New DataTable, True, -1, #1/1/2030#,
                                                           c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
        Assert.Equal("01-31,02-28,03-29", f_str_fechas("id_contratoEquipo=" & f_int_contratoEquipoDe(l_int_dia, l_int_eq1)))
    End Sub

    <Fact>
    Public Sub CNT_2_generaVisitasPorTrabajoPorDiasYPorHoras()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        ' Un equipo sin horómetro con un servicio cada 30 días; otro con horómetro (1100 h, 10 h/día) con uno cada 250 h.
        Dim l_int_eqDias As Integer = f_int_equipoModelo(l_int_sucursal, f_int_modelo(False))
        ' This equipment reads 1100 h on 1 Jan 2030 and gets 10 h/day in the equipment table
        ' below; together these are the starting point of the hour projection.
        Dim l_int_eqHoras As Integer = f_int_equipoModelo(l_int_sucursal, f_int_modelo(True), 1100, #1/1/2030#)
        Dim l_int_tDias As Integer = f_int_tempario(30, 0, 2)
        Dim l_int_tHoras As Integer = f_int_tempario(0, 250, 3)
        Dim l_int_contrato As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2030#, #3/31/2030#)
        ' A by-work line has no frequency, strategy or day. Services come per equipment from the
        ' second table, so the visit-service argument is 0.
        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_detalle(l_int_contrato, 0, 0, 0, 0, True, l_int_usuario)

        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, 0, f_dtt_equipos(l_int_eqDias, 0, l_int_eqHoras, 10), f_dtt_temparios(l_int_eqDias, l_int_tDias, l_int_eqHoras, l_int_tHoras),
                                                           True, -1, #1/1/2030#, c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
        Dim l_int_ceDias As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eqDias)
        Dim l_int_ceHoras As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eqHoras)
        ' The 30-day service on the equipment without hourmeter: 1 Jan + 30 days is 31 Jan, and +
        ' 30 more is 2 Mar, since February has 28 days. The next, 1 Apr, is past the end.
        Assert.Equal("01-31,03-02", f_str_fechas("esPorTrabajo=1 and [id_catalogo.tempario]=" & l_int_tDias & " and id_contratoEquipo=" & l_int_ceDias))
        ' Vence a las 1250 h: 15 días después de la última lectura, y luego cada 25 días.
        Assert.Equal("01-16,02-10,03-07", f_str_fechas("esPorTrabajo=1 and [id_catalogo.tempario]=" & l_int_tHoras & " and id_contratoEquipo=" & l_int_ceHoras))
        ' The stored readings are the multiples of 250 above 1100. 1250 is 150 h away, 15 days at
        ' 10 h/day, so 16 Jan. 1500 and 1750 follow 25 days apart, on 10 Feb and 7 Mar. 2000 would
        ' fall on 1 Apr, after the contract.
        Assert.Equal("1250,1500,1750", String.Join(",", cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & l_int_ceHoras, "fecha_ff", "horometro", c_str_eid).Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r("horometro")).ToString())))
        ' The hours per day passed in the equipment table are saved on that equipment's contract
        ' link.
        Assert.Equal(10, New cnt_contratoEquipo(l_int_ceHoras, 1).a_dbl_promedio)
    End Sub

    <Fact>
    Public Sub CNT_2_generaLaProgramacionAutomaticaPorCapacidad()
        ' The whole test runs inside s_enEspanol, under the day-first culture of the web
        ' application, as the other automatic-schedule tests do.
        s_enEspanol(Sub()
                        Dim l_str_marca As String = f_str_marca()
                        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
                        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
                        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
                        Dim l_int_modelo As Integer = f_int_modelo(False)
                        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modelo)
                        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modelo)
                        ' Un servicio trimestral de 6 horas: cuatro visitas al año por equipo, y en un mes
                        ' cabe una sola (2 equipos / 3 meses del periodo).
                        Dim l_int_contrato As Integer = f_int_contratoAutomatico(l_int_usuario, l_int_cliente, l_int_modelo, #1/1/2030#, l_int_eq1, l_int_eq2)
                        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq1)
                        ' Four quarterly visits per equipment, and the two equipment never share a
                        ' month: the first on the 1st of Jan, Apr, Jul and Oct, the second on the
                        ' 1st of Feb, May, Aug and Nov.
                        Assert.Equal("01-01,04-01,07-01,10-01", f_str_fechas("esPorTrabajo=1 and id_contratoEquipo=" & l_int_ce1))
                        Assert.Equal("02-01,05-01,08-01,11-01", f_str_fechas("esPorTrabajo=1 and id_contratoEquipo=" & f_int_contratoEquipoDe(l_int_contrato, l_int_eq2)))
                        ' A generated visit carries its link's plan line and the model's 90-day
                        ' service, though generation received service 0.
                        Dim l_obj_visita As New cnt_visitaFija(f_int_visitaDel(l_int_ce1, #4/1/2030#), 1)
                        Assert.Equal(New cnt_contratoEquipo(l_int_ce1, 1).a_int_id_contratoDetalleVisita, l_obj_visita.a_int_id_contratoDetalleVisita)
                        Assert.Equal(90, New cat_catalogo_tempario(l_obj_visita.a_int_id_catalogo_tempario, 1).a_int_periodoDias)

                        ' Un contrato cuyos modelos no tienen servicios no se programa.
                        Dim l_int_sinServicios As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2030#, #12/31/2030#)
                        ' A fresh model has no linked service, so the same automatic line over its
                        ' equipment returns the key ModelosNoConfiguradosContrato instead of an
                        ' empty string.
                        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_detalle(l_int_sinServicios, 0, enu_estragecos_de_cronograma.corrimientoAutomatico, 0, 0, True, l_int_usuario)
                        Assert.Equal("ModelosNoConfiguradosContrato", New Contrato().f_str_generarVisitas(l_obj_detalle, 0, f_dtt_equipos(f_int_equipoModelo(l_int_sucursal, f_int_modelo(False)), 0), New DataTable,
                                                                                                        True, -1, #1/1/2030#, c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
                    End Sub)
    End Sub
#End Region

#Region "CNT-3"
    <Fact>
    Public Sub CNT_3_muestraElCronogramaYMueveVisitas()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_contrato As Integer = f_obj_contratoSemanal(l_int_usuario, l_int_cliente, l_int_eq1, l_int_eq2).a_int_id_contrato
        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq1)
        Dim l_int_ce2 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq2)

        ' Las visitas de enero de los dos equipos, con el filtro que arma la página.
        Dim l_dtt As DataTable = Contrato.f_dtt_visitasCronograma(#1/1/2030#, #1/28/2030#, "vis.cnt_contratoEquipo_id_contrato=" & l_int_contrato, c_str_eid)
        Assert.Equal(8, l_dtt.Rows.Count)
        Assert.Equal(l_int_eq1, CInt(l_dtt.Rows(0)("cnt_contratoEquipo_id_equipo")))
        Assert.Equal(#1/28/2030#, CDate(l_dtt.Rows(7)("fecha_ff")))

        ' El permiso del perfil para mover visitas en el formulario del cronograma.
        tablas.f_dtt_ejecutarcomando("insert into seg_perfil (eid, active, perfil) values ('01', 1, 'Perfil " & l_str_marca & "')")
        Dim l_int_perfil As Integer = CInt(tablas.f_dtt_ejecutarcomando("select id from seg_perfil where perfil='Perfil " & l_str_marca & "'").Rows(0)(0))
        tablas.f_dtt_ejecutarcomando("insert into gui_funcionalidad (eid, active, funcionalidad, id_tipoFuncionalidad, nombrecomando) values ('01', 1, '" & l_str_marca & "', 5, 'btnMover')")
        Dim l_int_funcionalidad As Integer = CInt(tablas.f_dtt_ejecutarcomando("select id from gui_funcionalidad where funcionalidad='" & l_str_marca & "'").Rows(0)(0))
        tablas.f_dtt_ejecutarcomando("insert into seg_perfil_funcionalidad (eid, active, id_perfil, id_funcionalidad, controlPadre) values ('01', 1, " & l_int_perfil & ", " & l_int_funcionalidad & ", 'frmCronograma')")
        ' The new profile may use btnMover but not btnBorrar, which has no row. Profile 1 gets
        ' True for btnBorrar without any row added here.
        Assert.True(Contrato.f_bol_permisoCronograma(l_int_perfil, "frmCronograma", "btnMover"))
        Assert.False(Contrato.f_bol_permisoCronograma(l_int_perfil, "frmCronograma", "btnBorrar"))
        Assert.True(Contrato.f_bol_permisoCronograma(1, "frmCronograma", "btnBorrar"))

        ' Solo la visita elegida: del 14 al 16 de enero; fuera del contrato no se mueve.
        Dim l_int_visita As Integer = f_int_visitaDel(l_int_ce1, #1/14/2030#)
        Assert.Equal("", Contrato.f_str_ejecutarCorrimiento(False, False, l_int_visita, l_int_usuario, #1/16/2030#, c_str_uid, c_str_eid))
        Assert.Equal("01-07,01-16,01-21", f_str_fechas("fecha_ff<'2030-01-25' and id_contratoEquipo=" & l_int_ce1))
        Assert.Equal("01-07,01-14,01-21", f_str_fechas("fecha_ff<'2030-01-25' and id_contratoEquipo=" & l_int_ce2))
        ' 2 Apr is after the 31 Mar end, so the move is refused with the key
        ' visitaFueraRangoContrato and the visit keeps 16 Jan.
        Assert.Equal("visitaFueraRangoContrato", Contrato.f_str_ejecutarCorrimiento(False, False, l_int_visita, l_int_usuario, #4/2/2030#, c_str_uid, c_str_eid))
        Assert.Equal(#1/16/2030#, New cnt_visitaFija(l_int_visita, 1).a_dat_fecha_ff)

        ' Equipos y visitas: la del 18 de marzo y las siguientes de la línea, de los dos equipos,
        ' una semana más tarde; la que tiene OT se queda y la que sale del contrato se desactiva.
        Dim l_obj_ot As New doc_documento_ot(l_int_usuario)
        Assert.Equal("", l_obj_ot.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_conOT As New cnt_visitaFija(f_int_visitaDel(l_int_ce2, #3/18/2030#), l_int_usuario)
        l_obj_conOT.a_int_id_documento_ot = l_obj_ot.a_int_id
        Assert.Equal("", l_obj_conOT.f_strActualizar())
        ' With both flags, the chosen visit and the later ones on the line shift by the same 7
        ' days, for both equipment. The first goes 18 → 25 Mar and 25 Mar → 1 Apr. The second
        ' keeps its OT visit on 18 Mar and moves 25 Mar → 1 Apr. Both 1 Apr visits fall outside
        ' the contract and end inactive, hence the count of 2.
        Assert.Equal("", Contrato.f_str_ejecutarCorrimiento(True, True, f_int_visitaDel(l_int_ce1, #3/18/2030#), l_int_usuario, #3/25/2030#, c_str_uid, c_str_eid))
        Assert.Equal("03-04,03-11,03-25", f_str_fechas("fecha_ff>='2030-03-01' and id_contratoEquipo=" & l_int_ce1))
        Assert.Equal("03-04,03-11,03-18", f_str_fechas("fecha_ff>='2030-03-01' and id_contratoEquipo=" & l_int_ce2))
        Assert.Equal(2, cnt_visitaFija.f_dttcnt_visitaFijas("active=0 and fecha_ff='2030-04-01' and id_contratoEquipo in (" & l_int_ce1 & "," & l_int_ce2 & ")", "", "id", c_str_eid).Rows.Count)
    End Sub
    <Fact>
    Public Sub CNT_3_mueveLasVisitasDeUnDiaODeUnEquipo()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        ' A third equipment of the same customer sits in another branch, to show that the
        ' equipment-level move stays within the chosen visit's branch.
        Dim l_int_eqOtraSucursal As Integer = f_int_equipoModelo(f_int_sucursal(l_int_cliente, "Otra " & l_str_marca), 0)
        Dim l_int_contrato As Integer = f_obj_contratoSemanal(l_int_usuario, l_int_cliente, l_int_eq1, l_int_eq2, l_int_eqOtraSucursal).a_int_id_contrato
        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq1)
        Dim l_int_ce2 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq2)
        Dim l_int_ce3 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eqOtraSucursal)

        ' Solo equipos: las visitas de ese día en la línea pasan a la fecha elegida, las de los
        ' equipos de la misma sucursal.
        Assert.Equal("", Contrato.f_str_ejecutarCorrimiento(True, False, f_int_visitaDel(l_int_ce1, #1/14/2030#), l_int_usuario, #1/15/2030#, c_str_uid, c_str_eid))
        Assert.Equal("01-07,01-15,01-21", f_str_fechas("fecha_ff<'2030-01-25' and id_contratoEquipo=" & l_int_ce1))
        Assert.Equal("01-07,01-15,01-21", f_str_fechas("fecha_ff<'2030-01-25' and id_contratoEquipo=" & l_int_ce2))
        Assert.Equal("01-07,01-14,01-21", f_str_fechas("fecha_ff<'2030-01-25' and id_contratoEquipo=" & l_int_ce3))

        ' Solo visitas: la elegida y las siguientes del mismo equipo, dos días después.
        Assert.Equal("", Contrato.f_str_ejecutarCorrimiento(False, True, f_int_visitaDel(l_int_ce2, #3/11/2030#), l_int_usuario, #3/13/2030#, c_str_uid, c_str_eid))
        Assert.Equal("03-04,03-13,03-20,03-27", f_str_fechas("fecha_ff>='2030-03-01' and id_contratoEquipo=" & l_int_ce2))
        Assert.Equal("03-04,03-11,03-18,03-25", f_str_fechas("fecha_ff>='2030-03-01' and id_contratoEquipo=" & l_int_ce1))
    End Sub
    <Fact>
    Public Sub CNT_3_mueveVisitasDelCronogramaAutomatico()
        s_enEspanol(Sub()
                        Dim l_str_marca As String = f_str_marca()
                        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
                        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
                        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
                        Dim l_int_modelo As Integer = f_int_modelo(False)
                        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modelo)
                        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modelo)
                        Dim l_int_contrato As Integer = f_int_contratoAutomatico(l_int_usuario, l_int_cliente, l_int_modelo, #1/1/2030#, l_int_eq1, l_int_eq2)
                        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq1)
                        Dim l_int_ce2 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq2)

                        ' Sin marcas: la visita va a la fecha elegida, si está en el contrato.
                        Assert.Equal("", Contrato.f_str_ejecutarCorrimiento(False, False, f_int_visitaDel(l_int_ce1, #4/1/2030#), l_int_usuario, #4/10/2030#, c_str_uid, c_str_eid))
                        Assert.Equal("visitaFueraRangoContrato", Contrato.f_str_ejecutarCorrimiento(False, False, f_int_visitaDel(l_int_ce1, #4/10/2030#), l_int_usuario, #1/5/2031#, c_str_uid, c_str_eid))
                        Assert.Equal("01-01,04-10,07-01,10-01", f_str_fechas("id_contratoEquipo=" & l_int_ce1))

                        ' Solo visitas: cada visita del equipo desde la elegida va al primer mes con cupo
                        ' (uno al mes: el de mayo ya lo ocupa ella misma), las del otro equipo no se mueven.
                        Assert.Equal("", Contrato.f_str_ejecutarCorrimiento(False, True, f_int_visitaDel(l_int_ce2, #5/1/2030#), l_int_usuario, #5/6/2030#, c_str_uid, c_str_eid))
                        Assert.Equal("02-01,06-01,09-01,12-01", f_str_fechas("id_contratoEquipo=" & l_int_ce2))
                        Assert.Equal("01-01,04-10,07-01,10-01", f_str_fechas("id_contratoEquipo=" & l_int_ce1))

                        ' Equipos y visitas: también las siguientes de la línea, de todos los equipos.
                        Assert.Equal("", Contrato.f_str_ejecutarCorrimiento(True, True, f_int_visitaDel(l_int_ce1, #7/1/2030#), l_int_usuario, #7/3/2030#, c_str_uid, c_str_eid))
                        Assert.Equal("01-01,04-10,08-01,11-01", f_str_fechas("id_contratoEquipo=" & l_int_ce1))
                        Assert.Equal("02-01,06-01,11-01,12-02", f_str_fechas("id_contratoEquipo=" & l_int_ce2))
                    End Sub)
    End Sub
#End Region

#Region "CNT-4"
    <Fact>
    Public Sub CNT_4_replaneaLasVisitasPorTrabajoConUnaLecturaNueva()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        Dim l_int_modelo As Integer = f_int_modelo(True)
        ' Both equipment read 1100 h on 1 Jan 2025 and share one 250-hour service linked to their
        ' model.
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modelo, 1100, #1/1/2025#)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modelo, 1100, #1/1/2025#)
        Dim l_int_tempario As Integer = f_int_tempario(0, 250, 3, l_int_modelo)
        Dim l_int_contrato As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2025#, #3/31/2025#)
        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_detalle(l_int_contrato, 0, 0, 0, 0, True, l_int_usuario)
        ' At 10 h/day each equipment gets 1250 h on 16 Jan, 1500 h on 10 Feb and 1750 h on 7 Mar.
        Assert.Equal("", New Contrato().f_str_generarVisitas(l_obj_detalle, 0, f_dtt_equipos(l_int_eq1, 10, l_int_eq2, 10), f_dtt_temparios(l_int_eq1, l_int_tempario, l_int_eq2, l_int_tempario),
                                                           True, -1, #1/1/2025#, c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq1)
        Dim l_int_ce2 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq2)
        Assert.Equal("01-16,02-10,03-07", f_str_fechas("id_contratoEquipo=" & l_int_ce1))

        ' Lectura de 1300 h el 20 de enero, ahora a 20 h/día: la del 16 de enero (1250 h) queda; las
        ' demás se planean de nuevo desde la lectura, cada 12,5 días.
        Contrato.s_ajustarCronograma(f_int_visitaDel(l_int_ce1, #1/16/2025#), l_int_usuario, #1/20/2025#, 20, 1300, True, c_str_uid, c_str_eid, c_str_eid, c_str_eid)
        Assert.Equal(20, New cnt_contratoEquipo(l_int_ce1, 1).a_dbl_promedio)
        Assert.Equal(1300, New equ_equipo(l_int_eq1, 1).a_dbl_horometroActual)
        Assert.Equal("01-16,01-30,02-11,02-24,03-08,03-21", f_str_fechas("id_contratoEquipo=" & l_int_ce1))
        Assert.Equal("1250,1500,1750,2000,2250,2500", String.Join(",", cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & l_int_ce1, "fecha_ff", "horometro", c_str_eid).Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r("horometro")).ToString())))
        Assert.Equal("01-16,02-10,03-07", f_str_fechas("id_contratoEquipo=" & l_int_ce2))

        ' Una lectura con fecha futura no se guarda y no cambia nada.
        Contrato.s_ajustarCronograma(f_int_visitaDel(l_int_ce2, #1/16/2025#), l_int_usuario, Now.AddDays(2), 20, 1300, True, c_str_uid, c_str_eid, c_str_eid, c_str_eid)
        Assert.Equal(10, New cnt_contratoEquipo(l_int_ce2, 1).a_dbl_promedio)
        Assert.Equal("01-16,02-10,03-07", f_str_fechas("id_contratoEquipo=" & l_int_ce2))
    End Sub
    <Fact>
    Public Sub CNT_4_replaneaUnContratoDeCalendario()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_contratoSemanal(l_int_usuario, l_int_cliente, l_int_eq1, l_int_eq2)
        Dim l_obj_contrato As New cnt_contrato(l_obj_detalle.a_int_id_contrato, l_int_usuario)
        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_obj_contrato.a_int_id, l_int_eq1)
        Dim l_int_ce2 As Integer = f_int_contratoEquipoDe(l_obj_contrato.a_int_id, l_int_eq2)
        ' La visita del 4 de marzo del segundo equipo ya tiene OT.
        Dim l_obj_ot As New doc_documento_ot(l_int_usuario)
        Assert.Equal("", l_obj_ot.f_strInsertar(c_str_uid, c_str_eid))
        ' The second equipment's Monday 4 Mar visit gets an OT before the replan.
        Dim l_obj_conOT As New cnt_visitaFija(f_int_visitaDel(l_int_ce2, #3/4/2030#), l_int_usuario)
        l_obj_conOT.a_int_id_documento_ot = l_obj_ot.a_int_id
        Assert.Equal("", l_obj_conOT.f_strActualizar())

        ' Las visitas pasan de los lunes cada semana a los miércoles cada dos semanas.
        l_obj_detalle.a_int_dia = 3
        l_obj_detalle.a_dbl_cadaN = 2
        Assert.Equal("", l_obj_detalle.f_strActualizar())
        Contrato.s_ajustarCronogramaXContrato(l_obj_contrato, True, -1, c_str_eid, c_str_eid, c_str_eid, c_str_uid, l_int_usuario)
        ' From Tuesday 1 Jan the first Wednesday is 2 Jan, then every 14 days through 27 Mar:
        ' seven visits.
        Dim l_str_fechas As String = "01-02,01-16,01-30,02-13,02-27,03-13,03-27"
        Assert.Equal(l_str_fechas, f_str_fechas("id_contratoEquipo=" & l_int_ce1))
        ' La visita con OT se queda, y ese día no se repite.
        Assert.Equal("01-02,01-16,01-30,02-13,02-27,03-04,03-13,03-27", f_str_fechas("id_contratoEquipo=" & l_int_ce2))
        ' The OT visit on Monday 4 Mar survives next to the new Wednesday dates and keeps its OT
        ' id.
        Assert.Equal(l_obj_ot.a_int_id, New cnt_visitaFija(l_obj_conOT.a_int_id, 1).a_int_id_documento_ot)

        ' Replanear otra vez sin cambios deja las mismas visitas.
        Contrato.s_ajustarCronogramaXContrato(l_obj_contrato, True, -1, c_str_eid, c_str_eid, c_str_eid, c_str_uid, l_int_usuario)
        Assert.Equal(l_str_fechas, f_str_fechas("id_contratoEquipo=" & l_int_ce1))
        Assert.Equal(7, cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & l_int_ce1, "", "id", c_str_eid).Rows.Count)
    End Sub
    <Fact>
    Public Sub CNT_4_replaneaAlCambiarElPromedioYRenuevaElAutomatico()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        Dim l_int_modelo As Integer = f_int_modelo(True)
        Dim l_int_equipo As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modelo, 1100, #1/1/2025#)
        Dim l_int_tempario As Integer = f_int_tempario(0, 250, 3, l_int_modelo)
        ' El equipo está en dos contratos por trabajo, a 10 h/día.
        Dim l_intV_ce(1) As Integer
        For i As Integer = 0 To 1
            ' Two by-work contracts from 1 Jan 2025 hold the same equipment, one ending 31 Mar and
            ' one 30 Apr. The longer one gets two more visits, 1 Apr and 26 Apr, 25 days apart.
            Dim l_int_contrato As Integer = f_int_contrato(l_int_usuario, l_int_cliente, #1/1/2025#, If(i = 0, #3/31/2025#, #4/30/2025#))
            Assert.Equal("", New Contrato().f_str_generarVisitas(f_obj_detalle(l_int_contrato, 0, 0, 0, 0, True, l_int_usuario), 0, f_dtt_equipos(l_int_equipo, 10), f_dtt_temparios(l_int_equipo, l_int_tempario),
                                                               True, -1, #1/1/2025#, c_str_eid, c_str_eid, c_str_uid, False, l_int_usuario))
            l_intV_ce(i) = f_int_contratoEquipoDe(l_int_contrato, l_int_equipo)
        Next
        Assert.Equal("01-16,02-10,03-07,04-01,04-26", f_str_fechas("id_contratoEquipo=" & l_intV_ce(1)))

        ' Una lectura de 1300 h el 20 de enero y el promedio del equipo pasa a 20 h/día.
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_equipo, 1300, #1/20/2025#, l_int_usuario))
        Dim l_obj_equipo As New equ_equipo(l_int_equipo, l_int_usuario)
        l_obj_equipo.a_dbl_promedioHoras = 20
        Assert.Equal("", l_obj_equipo.f_strActualizar())
        ' The setting is the enu_tipoTraza.horometroEquipo value written as text, and it is set
        ' before f_str_actualizarVisitasEquipo replans the contracts of the equipment.
        s_config("con", "actualizarVisitas", CInt(enu_tipoTraza.horometroEquipo).ToString)
        Dim l_str_err As String = New Contrato().f_str_actualizarVisitasEquipo(l_obj_equipo, l_int_usuario, c_str_eid, c_str_uid)
        Assert.Equal("", l_str_err)
        Assert.Equal(20, New cnt_contratoEquipo(l_intV_ce(0), 1).a_dbl_promedio)
        ' Both links get 20 h/day and the same plan as the direct replan in the first CNT-4 test.
        ' The April contract continues with 2 Apr, 15 Apr and 27 Apr, which are 62, 75 and 87 days
        ' after 30 Jan, with the half days dropped.
        Assert.Equal("01-16,01-30,02-11,02-24,03-08,03-21", f_str_fechas("id_contratoEquipo=" & l_intV_ce(0)))
        Assert.Equal("01-16,01-30,02-11,02-24,03-08,03-21,04-02,04-15,04-27", f_str_fechas("id_contratoEquipo=" & l_intV_ce(1)))

        ' Renovar un cronograma automático que va de hace cinco meses a dentro de siete: lo pasado se
        ' queda y lo que falta se programa desde hoy, una visita por mes.
        s_enEspanol(Sub()
                        Dim l_int_modeloAut As Integer = f_int_modelo(False)
                        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modeloAut)
                        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, l_int_modeloAut)
                        ' The contract starts on the 1st of the month five months back, so its
                        ' one-year span is partly past and partly future; this part depends on
                        ' today's date.
                        Dim l_dat_inicio As Date = New Date(Today.Year, Today.Month, 1).AddMonths(-5)
                        Dim l_obj_contrato As New cnt_contrato(f_int_contratoAutomatico(l_int_usuario, l_int_cliente, l_int_modeloAut, l_dat_inicio, l_int_eq1, l_int_eq2), l_int_usuario)
                        Dim l_str_filtro As String = "cnt_contratoEquipo_id_contrato=" & l_obj_contrato.a_int_id
                        ' The visits before today are captured first so they can be compared after
                        ' renewal.
                        Dim l_str_pasadas As String = f_str_fechas(l_str_filtro & " and fecha_ff<" & Idae.f_str_fechaBD(Today))

                        ' Renewal leaves every visit dated before today as it was. The future
                        ' visits number at least two, each falls in a different month, and the
                        ' last is before the contract end.
                        Assert.Equal("", Contrato.f_str_renovarCronogramaAutomatico(l_obj_contrato, l_int_usuario, c_str_eid, c_str_uid))
                        Assert.Equal(l_str_pasadas, f_str_fechas(l_str_filtro & " and fecha_ff<" & Idae.f_str_fechaBD(Today)))
                        Dim l_dtt As DataTable = cnt_visitaFija.f_dttcnt_visitaFijas("active=1 and " & l_str_filtro & " and fecha_ff>=" & Idae.f_str_fechaBD(Today), "fecha_ff", "fecha_ff", c_str_eid)
                        Assert.True(l_dtt.Rows.Count >= 2)
                        Dim l_strV_meses() As String = l_dtt.Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("fecha_ff")).ToString("yyyy-MM")).ToArray()
                        Assert.Equal(l_strV_meses.Length, l_strV_meses.Distinct().Count())
                        Assert.True(CDate(l_dtt.Rows(l_dtt.Rows.Count - 1)("fecha_ff")) < l_dat_inicio.AddYears(1).AddDays(-1))
                    End Sub)
    End Sub
#End Region

#Region "CNT-5"
    <Fact>
    Public Sub CNT_5_vuelveVisitasOrdenesDeTrabajoYSolicitudes()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        ' The OT start time comes from this setting, so the 14 Jan visit gives an OT at 08:00 that
        ' day.
        s_config("ots", "horaInicioProgramacion", "08:00")
        Dim l_obj_detalle As cnt_contratoDetalleVisita = f_obj_contratoSemanal(l_int_usuario, l_int_cliente, l_int_eq1, l_int_eq2)
        ' El contrato crea OT del subtipo OT (2), con un servicio del proveedor.
        Dim l_obj_contrato As New cnt_contrato(l_obj_detalle.a_int_id_contrato, l_int_usuario)
        ' The contract gets the subtype and a service provider, and both are copied onto the OT.
        ' The 2 checked below is this ordenTrabajo subtype.
        l_obj_contrato.a_int_id_subtipoDocumento = enu_subTipoDocumento.ordenTrabajo
        l_obj_contrato.a_int_id_tercero_servicio = f_int_tercero("Proveedor " & l_str_marca)
        Assert.Equal("", l_obj_contrato.f_strActualizar())
        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_obj_contrato.a_int_id, l_int_eq1)
        Dim l_obj_visita As New cnt_visitaFija(f_int_visitaDel(l_int_ce1, #1/14/2030#), l_int_usuario)
        Dim l_obj_servicio As New cat_catalogo_tempario(l_obj_visita.a_int_id_catalogo_tempario, 1)
        ' El mismo día, una visita manual del primer equipo con un servicio semestral más largo.
        Dim l_int_semestral As Integer = f_int_tempario(180, 0, 5)
        Dim l_int_manual As Integer = f_int_visita(l_int_ce1, 0, #1/14/2030#, l_int_usuario, 0, l_int_semestral)

        ' The check returns -1 here; for the contract without a document subtype further down it
        ' returns 0.
        Assert.Equal(-1, Contrato.f_bol_validarCrear_OT(l_obj_visita))
        ' f_OT_nuevaOT saves a new OT, so its id is set. The OT takes the visit's equipment,
        ' branch, customer, contract and provider, with prefix OT, state APR, priority MEDIA and
        ' the visit's service as its motive.
        Dim l_obj_ot As doc_documento_ot = Contrato.f_OT_nuevaOT(l_obj_visita, l_int_usuario, c_str_uid, c_str_eid, c_str_eid, c_str_eid)
        Assert.NotNull(l_obj_ot)
        Assert.True(l_obj_ot.a_int_id > 0)
        Assert.Equal(l_int_eq1, l_obj_ot.a_int_id_equipo)
        Assert.Equal(l_int_sucursal, l_obj_ot.a_int_id_sucursal)
        Assert.Equal(l_int_cliente, l_obj_ot.a_int_id_tercero_cliente)
        Assert.Equal(l_obj_contrato.a_int_id, l_obj_ot.a_int_id_contrato)
        Assert.Equal(l_obj_contrato.a_int_id_tercero_servicio, l_obj_ot.a_int_id_tercero_proveedor)
        Assert.Equal(2, l_obj_ot.a_int_id_subtipoDocumento)
        Assert.Equal("OT", l_obj_ot.a_str_prefijo)
        ' The expected state is looked up by its code, APR, so the test does not depend on the
        ' state's id.
        Assert.Equal(Documento.f_int_estadoDocumento("APR", enu_tipoDocumento.ot, c_str_eid), l_obj_ot.a_int_id_estadoTipoDocumento)
        Assert.Equal("MEDIA", New doc_prioridadDocumento(l_obj_ot.a_int_id_prioridadDocumento, 1).a_str_prioridadDocumento_codigo)
        ' The OT starts on the visit day at the configured 08:00, and its limit is the next day,
        ' 15 Jan.
        Assert.Equal(#1/14/2030 8:00:00 AM#, l_obj_ot.a_dat_fecha_fh)
        Assert.Equal(#1/15/2030#, l_obj_ot.a_dat_fechaLimite_fh)
        Assert.Equal(l_obj_servicio.a_str_catalogo, l_obj_ot.a_str_motivoServicio)
        Assert.True(l_obj_ot.a_bol_segunTempario)

        ' La página liga las dos visitas del día a la OT; el motivo pasa a ser el servicio más largo
        ' y la OT se planea con las dos.
        For Each l_int_id As Integer In {l_obj_visita.a_int_id, l_int_manual}
            ' Both visits of the day are linked to the OT by setting the OT id on each and saving.
            Dim l_obj As New cnt_visitaFija(l_int_id, l_int_usuario)
            l_obj.a_int_id_documento_ot = l_obj_ot.a_int_id
            Assert.Equal("", l_obj.f_strActualizar())
        Next
        Dim l_obj_cnt As New Contrato()
        ' s_setMotivoServicio and s_planearOT work from the linked visits and save the OT, which
        ' is then reloaded. The semestral service becomes the motive, the estimated duration is 2
        ' + 5 = 7 h, and the suggested date is the visit day, 14 Jan.
        l_obj_cnt.s_setMotivoServicio(l_obj_ot)
        l_obj_cnt.s_planearOT(l_obj_ot.a_int_id)
        l_obj_ot = New doc_documento_ot(l_obj_ot.a_int_id, l_int_usuario)
        Assert.Equal(New cat_catalogo(l_int_semestral, 1).a_str_catalogo, l_obj_ot.a_str_motivoServicio)
        Assert.Equal(7, l_obj_ot.a_dbl_duracionEstimada)
        Assert.Equal(#1/14/2030#, l_obj_ot.a_dat_fechaSugerida_fh)

        ' Una solicitud de servicio para una visita del otro equipo, en la sucursal del cliente.
        Dim l_obj_visita2 As New cnt_visitaFija(f_int_visitaDel(f_int_contratoEquipoDe(l_obj_contrato.a_int_id, l_int_eq2), #1/21/2030#), l_int_usuario)
        ' f_SOL_nuevaSOL builds a service request from the other equipment's 21 Jan visit, in the
        ' customer's branch, with prefix SOL, state CUR and a limit the next day, 22 Jan.
        Dim l_obj_sol As doc_documento_solicitud = Contrato.f_SOL_nuevaSOL(l_obj_visita2, l_int_usuario, 1, c_str_uid, c_str_eid, c_str_eid, c_str_eid)
        Assert.NotNull(l_obj_sol)
        Assert.Equal(l_int_sucursal, l_obj_sol.a_int_id_sucursal)
        Assert.Equal(l_int_cliente, l_obj_sol.a_int_id_tercero_cliente)
        Assert.Equal("SOL", l_obj_sol.a_str_prefijo)
        Assert.Equal(Documento.f_int_estadoDocumento("CUR", enu_tipoDocumento.solicitud, c_str_eid), l_obj_sol.a_int_id_estadoTipoDocumento)
        Assert.Equal(#1/22/2030#, l_obj_sol.a_dat_fechaLimite_fh)

        ' Desligar la OT de sus visitas.
        Assert.Equal("", Contrato.f_str_desasociarOTVisitas(l_obj_ot.a_int_id, c_str_eid, l_int_usuario))
        Assert.Equal(0, cnt_visitaFija.f_dttcnt_visitaFijas("[id_documento.ot]=" & l_obj_ot.a_int_id, "", "id", c_str_eid).Rows.Count)
        Assert.Equal(0, New cnt_visitaFija(l_int_manual, 1).a_int_id_documento_ot)

        ' Un contrato sin subtipo de documento no crea OT.
        Dim l_obj_sinSubtipo As cnt_contratoDetalleVisita = f_obj_contratoSemanal(l_int_usuario, l_int_cliente, l_int_eq1)
        Dim l_obj_visita3 As New cnt_visitaFija(f_int_visitaDel(f_int_contratoEquipoDe(l_obj_sinSubtipo.a_int_id_contrato, l_int_eq1), #1/7/2030#), l_int_usuario)
        Assert.Equal(0, Contrato.f_bol_validarCrear_OT(l_obj_visita3))
        Assert.Null(Contrato.f_OT_nuevaOT(l_obj_visita3, l_int_usuario, c_str_uid, c_str_eid, c_str_eid, c_str_eid))
    End Sub
#End Region

#Region "CNT-6"
    <Fact>
    Public Sub CNT_6_quitaUnEquipoYBorraElContrato()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = f_int_sucursal(l_int_cliente, "S" & l_str_marca)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, 0)
        Dim l_int_contrato As Integer = f_obj_contratoSemanal(l_int_usuario, l_int_cliente, l_int_eq1, l_int_eq2).a_int_id_contrato
        Dim l_int_ce1 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq1)
        Dim l_int_ce2 As Integer = f_int_contratoEquipoDe(l_int_contrato, l_int_eq2)
        Dim l_obj_ot As New doc_documento_ot(l_int_usuario)
        Assert.Equal("", l_obj_ot.f_strInsertar(c_str_uid, c_str_eid))
        ' The first equipment's 7 Jan visit gets an OT, which decides what removing that equipment
        ' keeps.
        Dim l_obj_conOT As New cnt_visitaFija(f_int_visitaDel(l_int_ce1, #1/7/2030#), l_int_usuario)
        l_obj_conOT.a_int_id_documento_ot = l_obj_ot.a_int_id
        Assert.Equal("", l_obj_conOT.f_strActualizar())
        Assert.Equal(2, Contrato.f_int_numEquiposContrato(l_int_contrato, c_str_eid))

        ' Quitar el primer equipo: sus visitas sin OT y el equipo del contrato quedan inactivos.
        Assert.Equal("", Contrato.f_str_eliminarEquipoContrato(l_int_ce1, c_str_eid, l_int_usuario))
        Assert.False(New cnt_contratoEquipo(l_int_ce1, 1).a_bol_active)
        Assert.Equal("01-07", f_str_fechas("id_contratoEquipo=" & l_int_ce1))
        Assert.Equal(12, cnt_visitaFija.f_dttcnt_visitaFijas("active=1 and id_contratoEquipo=" & l_int_ce2, "", "id", c_str_eid).Rows.Count)

        ' Borrar el contrato: todas sus visitas, también la que tiene OT, sus equipos y él mismo.
        Assert.Equal("", Contrato.f_str_eliminarContrato(l_int_contrato, l_int_usuario.ToString()))
        Assert.False(New cnt_contrato(l_int_contrato, 1).a_bol_active)
        Assert.False(New cnt_contratoEquipo(l_int_ce2, 1).a_bol_active)
        Assert.Equal(0, cnt_visitaFija.f_dttcnt_visitaFijas("active=1 and id_contratoEquipo in (" & l_int_ce1 & "," & l_int_ce2 & ")", "", "id", c_str_eid).Rows.Count)
        Assert.Equal(l_int_usuario, New cnt_visitaFija(l_obj_conOT.a_int_id, 1).f_int_getIdUsuarioModifico())
    End Sub
#End Region

End Class
