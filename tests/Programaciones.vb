Imports System.IO
Imports sellario

''' <summary>
''' Programación de técnicos (PRG-1 a PRG-11) y técnicos competentes y roles (TEC-1, TEC-2). Sin
''' reglas de correo: el constructor del correo solo necesita su configuración general.
''' </summary>
Public Class Programaciones

    ''' <summary>
    ''' The same company and user identifiers from Datos are passed to every insert and query in
    ''' this class, so all data the tests create and read stays under one scope.
    ''' </summary>
    Private Const c_str_eid As String = Datos.c_str_eid
    Private Const c_str_uid As String = Datos.c_str_uid

#Region "Ayudas"
    ''' <summary>Una OT (tipo 2, subtipo 2) en el estado dado, con su número.</summary>
    Friend Shared Function f_int_ot(Optional ByVal p_int_estado As Integer = 21, Optional ByVal p_int_idEquipo As Integer = 0, Optional ByVal p_dbl_duracionEstimada As Double = 0) As Integer
        ' Creates an OT and saves it at once. Callers pass only the state, the equipment and the
        ' estimated duration; the type and subtype are fixed. A zero equipment or duration is
        ' stored as given.
        Dim l_obj As New doc_documento_ot(1)
        l_obj.a_str_prefijo = "OT"
        ' A new Random is created on each call, and Next excludes its upper bound, so document
        ' numbers fall in 1000..999998. PRG_2 and PRG_7 compare text built from this number.
        l_obj.a_int_documento_numero = New Random().Next(1000, 999999)
        l_obj.a_int_id_tipodocumento = enu_tipoDocumento.ot
        l_obj.a_int_id_subtipoDocumento = enu_subTipoDocumento.ordenTrabajo
        l_obj.a_int_id_estadoTipoDocumento = p_int_estado
        l_obj.a_int_id_equipo = p_int_idEquipo
        l_obj.a_dbl_duracionEstimada = p_dbl_duracionEstimada
        ' PRG_3 expects this service reason to appear at the end of the comment written by the
        ' automatic programming.
        l_obj.a_str_motivoServicio = "Revisión"
        ' Insert methods here report success with an empty string, so any message they return
        ' makes the test fail inside the helper instead of later on a missing row.
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        ' The id is read after f_strInsertar has run, because callers store it as the OT reference
        ' in their programming rows.
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una actividad del catálogo (cat_catalogo tipo 3 con su subtipo).</summary>
    Friend Shared Function f_int_actividad(ByVal p_str_nombre As String) As Integer
        ' Both the catalogue text and the activity text get the same name, so the activity can be
        ' found by either field.
        Dim l_obj As New cat_catalogo_actividad(1)
        l_obj.a_str_catalogo = p_str_nombre
        l_obj.a_str_catalogo_actividad = p_str_nombre
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        ' The catalogue type is written with a direct SQL update after the insert. The id is
        ' concatenated into the statement, so this only works once the insert has filled a_int_id.
        tablas.f_dtt_ejecutarcomando("update cat_catalogo set id_tipoCatalogo=3 where id=" & l_obj.a_int_id)
        Return l_obj.a_int_id
    End Function

    ''' <summary>Las programaciones activas de una OT, por inicio.</summary>
    Friend Shared Function f_dtt_programaciones(ByVal p_str_filtro As String) As DataTable
        ' Callers give only the extra condition, which is joined after "active=1 and", so rows
        ' turned inactive by edits or deletes never show up. Sorting by desde_fh and then id means
        ' rows with the same start come back in id order, and the tests index rows by that order.
        Return ort_programacion.f_dttort_programaciones("active=1 and " & p_str_filtro, "desde_fh, id", "", c_str_eid)
    End Function
    ''' <summary>Una programación guardada directamente.</summary>
    Friend Shared Function f_int_programacion(ByVal p_int_tecnico As Integer, ByVal p_int_ot As Integer, ByVal p_int_tipo As Integer, ByVal p_dat_desde As Date, ByVal p_dbl_duracion As Double,
                                              Optional ByVal p_int_idProgramacion As Integer = 0, Optional ByVal p_int_actividad As Integer = 0, Optional ByVal p_int_reporte As Integer = 0) As Integer
        ' Saves a programming row directly, without the checks in Programacion. Tests use it to
        ' set up heads, children, reported rows and unavailable blocks. A zero OT, parent,
        ' activity or report is stored as zero.
        Dim l_obj As New ort_programacion(1)
        l_obj.a_int_id_usuario = p_int_tecnico
        l_obj.a_int_id_documento_ot = p_int_ot
        l_obj.a_int_id_tipoProgramacion = p_int_tipo
        l_obj.a_dat_desde_fh = p_dat_desde
        l_obj.a_dbl_duracion = p_dbl_duracion
        ' A non-zero value makes the new row a child of that programming. The group tests (PRG_5,
        ' PRG_6) and PRG_1 build their groups with it.
        l_obj.a_int_id_programacion = p_int_idProgramacion
        l_obj.a_int_id_catalogo_actividad = p_int_actividad
        l_obj.a_int_id_reporteTecnico = p_int_reporte
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Las filas de la tabla, en su orden, cuyo valor en la columna es uno de los dados.</summary>
    Friend Shared Function f_dtrV_filas(ByVal p_dtt As DataTable, ByVal p_str_columna As String, ByVal ParamArray p_intV_ids() As Integer) As DataRow()
        ' Keeps the table's own row order and matches each row's column value, converted with
        ' CInt, against the ids given. With no ids, or no match, the result is an empty array,
        ' which Assert.Empty checks.
        Return p_dtt.Rows.Cast(Of DataRow)().Where(Function(r) p_intV_ids.Contains(CInt(r(p_str_columna)))).ToArray()
    End Function

    ''' <summary>Un técnico: usuario con un cargo de técnico, en la zona dada.</summary>
    Friend Shared Function f_int_tecnico(ByVal p_str_nombre As String, Optional ByVal p_int_zona As Integer = 0) As Integer
        ' Each call inserts its own cargo with the technician flag set, so two technicians never
        ' share a cargo.
        Dim l_obj_cargo As New seg_cargo(1)
        l_obj_cargo.a_bol_esTecnico = True
        Assert.Equal("", l_obj_cargo.f_strInsertar(c_str_uid, c_str_eid))
        ' The user is first created through Datos, then reloaded and updated with the new cargo
        ' and zone. A zero zone leaves the technician without a zone.
        Dim l_obj As New seg_usuario(Datos.f_int_usuario(p_str_nombre), 1)
        l_obj.a_int_id_cargo = l_obj_cargo.a_int_id
        l_obj.a_int_id_zona = p_int_zona
        ' f_strActualizar takes no identity arguments here, unlike the inserts.
        Assert.Equal("", l_obj.f_strActualizar())
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una prioridad con una estrategia de lunes a viernes de 8:00 a 17:00 y su horario de programación.</summary>
    Friend Shared Function f_int_prioridad() As Integer
        ' Sets the company-wide programming day to 8:00–17:00 before the strategy is saved. Later
        ' calls in any test that read these settings use the same day.
        Datos.s_config("ots", "horaInicioProgramacion", "08:00")
        Datos.s_config("ots", "horaFinProgramacion", "17:00")
        Dim l_obj_estrategia As New doc_estrategiaPrioridad(1)
        ' Only the times 8:00 and 17:00 are used; the date part is the same fixed day for both.
        Dim l_dat_ini As Date = New Date(1900, 1, 1, 8, 0, 0), l_dat_fin As Date = New Date(1900, 1, 1, 17, 0, 0)
        With l_obj_estrategia
            ' Only Monday to Friday get hours; Saturday and Sunday stay unset. PRG_3 relies on
            ' this when a full Friday pushes the OT past the weekend.
            .a_dat_lunesIni_hh = l_dat_ini : .a_dat_lunesFin_hh = l_dat_fin
            .a_dat_martesIni_hh = l_dat_ini : .a_dat_martesFin_hh = l_dat_fin
            .a_dat_miercolesIni_hh = l_dat_ini : .a_dat_miercolesFin_hh = l_dat_fin
            .a_dat_juevesIni_hh = l_dat_ini : .a_dat_juevesFin_hh = l_dat_fin
            .a_dat_viernesIni_hh = l_dat_ini : .a_dat_viernesFin_hh = l_dat_fin
        End With
        Assert.Equal("", l_obj_estrategia.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj As New doc_prioridadDocumento(1)
        l_obj.a_int_id_estrategiaPrioridad = l_obj_estrategia.a_int_id
        ' The priority references the strategy just inserted, so the strategy's id must exist
        ' before this insert.
        l_obj.a_int_tiempoRespuesta = 8
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function
#End Region

    <Fact>
    Public Sub PRG_1_tableroSemanalYDiarioDeDosTecnicos()
        ' The mark is added to every user name below, so assertions can compare names such as "a"
        ' plus the mark without clashing with users from other runs.
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_dat_lunes As New Date(2031, 3, 3)
        ' The rows are spread across the week of l_dat_lunes. p1 is technician 1 on Tuesday, 8:00
        ' for 2 h. p2 is technician 1 on Thursday, 14:00 for 1 h, with no OT. p3 is technician 2
        ' on Wednesday, 9:30 for 1.5 h. The cancelled row is technician 2 on Wednesday at 13:00.
        Dim l_int_p1 As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddDays(1).AddHours(8), 2)
        Dim l_int_p2 As Integer = f_int_programacion(l_int_t1, 0, enu_tipoProgramacion.no_disponible, l_dat_lunes.AddDays(3).AddHours(14), 1)
        Dim l_int_p3 As Integer = f_int_programacion(l_int_t2, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddDays(2).AddHours(9.5), 1.5)
        f_int_programacion(l_int_t2, l_int_ot, enu_tipoProgramacion.cancelada, l_dat_lunes.AddDays(2).AddHours(13), 1)
        ' La programación de otro técnico que cuelga de otra no entra al filtrar por usuario.
        Dim l_int_t3 As Integer = Datos.f_int_usuario("c" & l_str_marca)
        f_int_programacion(l_int_t3, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddDays(1).AddHours(13), 1, l_int_p1)
        ' The filter starts with " and " because it is passed as an extra condition, restricting
        ' the board to the first two technicians.
        Dim l_str_filtroUsuario As String = " and id_usuario in (" & l_int_t1 & "," & l_int_t2 & ")"

        ' Weekly board (day flag False) from the Monday, for the programming types listed and no
        ' OT filter. Because the cancelled row yields no slot in the expected list, its type is
        ' left out by that list.
        Dim l_dtt As DataTable = New Programacion().f_dtt_tecnicosPorSemana(l_dat_lunes, c_str_eid, False, "1,2,3,6", "", l_str_filtroUsuario)

        ' Una fila por técnico y franja de 15 minutos donde empieza o termina algo; la programación
        ' queda en la columna de su día, en todas las franjas que ocupa.
        Dim l_dtr() As DataRow = f_dtrV_filas(l_dtt, "id_tecnico", l_int_t1, l_int_t2)
        ' Each row yields a slot where it starts and the 15-minute slot where it ends. p1 (8:00 +
        ' 2 h) gives 8-00 and 9-45, since 9:45 is the last quarter before 10:00. p2 gives 14-00
        ' and 14-45, and p3 (9:30 + 1.5 h) gives 9-30 and 10-45. Technician 1's rows come before
        ' technician 2's.
        Assert.Equal({"8-00", "9-45", "14-00", "14-45", "9-30", "10-45"}, l_dtr.Select(Function(r) r("item").ToString).ToArray())
        ' Day column names come from Format "dddd" on the seven days from the Monday, so they
        ' follow the current culture. The board is expected to use the same names.
        Dim l_strV_dias() As String = Enumerable.Range(0, 7).Select(Function(i) Format(l_dat_lunes.AddDays(i), "dddd")).ToArray()
        ' Picks the day column for each slot. Technician 2's rows read Wednesday (index 2), slots
        ' starting with "14" read Thursday (index 3), and the rest read Tuesday (index 1). The ids
        ' expected in those columns are p1, p1, p2, p2, p3, p3.
        Assert.Equal({l_int_p1, l_int_p1, l_int_p2, l_int_p2, l_int_p3, l_int_p3}, l_dtr.Select(Function(r) CInt(r(l_strV_dias(If(r("id_tecnico") = l_int_t2, 2, If(r("item").ToString.StartsWith("14"), 3, 1)))))).ToArray())
        Assert.Equal("a" & l_str_marca, l_dtr(0)("usuario"))
        ' Technician 1 has nothing on Wednesday, so that column is DBNull on the first row.
        Assert.True(IsDBNull(l_dtr(0)(l_strV_dias(2))))

        ' El día solo trae sus programaciones, y la consulta de información las mismas filas crudas.
        Dim l_dtt_dia As DataTable = New Programacion().f_dtt_tecnicosPorSemana(l_dat_lunes.AddDays(2), c_str_eid, True, "1,2,3,6", CStr(l_int_ot), l_str_filtroUsuario)
        Assert.Equal({l_int_p3}, f_dtrV_filas(l_dtt_dia, "id_tecnico", l_int_t1, l_int_t2).Select(Function(r) CInt(r("id"))).ToArray())
        Dim l_dtt_info As DataTable = New Programacion().f_dtt_infoProgramaciones(l_dat_lunes, c_str_eid, False, "1,2,3,6", "", l_str_filtroUsuario)
        ' The information query returns one row per programming, ordered by start: p1 on Tuesday,
        ' p3 on Wednesday, then p2 on Thursday. The cancelled row is left out.
        Assert.Equal({l_int_p1, l_int_p3, l_int_p2}, f_dtrV_filas(l_dtt_info, "id_usuario", l_int_t1, l_int_t2).Select(Function(r) CInt(r("id"))).ToArray())
        ' Technician 3 appears on neither result, because the " and id_usuario in" filter excludes
        ' the child row attached to p1.
        Assert.Empty(f_dtrV_filas(l_dtt, "id_tecnico", l_int_t3))
        Assert.Empty(f_dtrV_filas(l_dtt_info, "id_usuario", l_int_t3))
    End Sub

    <Fact>
    Public Sub PRG_2_programaDosTecnicosPorActividadEnLaOT()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_a1 As Integer = f_int_actividad("Cambio de aceite")
        Dim l_int_a2 As Integer = f_int_actividad("Revisión de frenos")
        Dim l_dat_inicio As New Date(2031, 3, 3, 8, 0, 0)

        ' Returns 0 when nothing conflicts. Technicians are comma-separated ids, and activities
        ' are "id@weight" joined by "|". The 6 h are split by weight: weights 2 and 1 sum to 3, so
        ' the first activity gets 6·2/3 = 4 h and the second 6·1/3 = 2 h.
        Assert.Equal(0, Programacion.f_bln_agregarProgramacionUnitaria(l_int_ot, l_int_t1 & "," & l_int_t2, l_dat_inicio, 6, "Visita", "CUR", 1, c_str_uid, c_str_eid, Path.GetTempPath(), l_int_a1 & "@2|" & l_int_a2 & "@1"))

        ' Cada técnico queda con una fila por actividad, repartiendo las 6 h por lo pedido, en cadena; el segundo comparte las horas del primero.
        Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot)
        ' Two technicians times two activities gives four rows.
        Assert.Equal(4, l_dtt.Rows.Count)
        Dim l_obj_ot As New doc_documento(l_int_ot, 1)
        ' Because of the desde_fh, id sort, rows alternate technician 1, technician 2 at each
        ' start time.
        For i As Integer = 0 To 3
            Assert.Equal(CInt(enu_tipoProgramacion.ot_asignada), CInt(l_dtt.Rows(i)("id_tipoProgramacion")))
            Assert.Equal(If(i Mod 2 = 0, l_int_t1, l_int_t2), CInt(l_dtt.Rows(i)("id_usuario")))
            Assert.Equal(If(i < 2, 4.0, 2.0), CDbl(l_dtt.Rows(i)("duracion")))
            ' Both technicians start the first activity at 8:00, and the second follows it at 8:00
            ' + 4 h = 12:00.
            Assert.Equal(l_dat_inicio.AddHours({0, 0, 4, 4}(i)), CDate(l_dtt.Rows(i)("desde_fh")))
            ' The programming text is the technician's user name, then "_OT-", then the OT's
            ' document number.
            Assert.Equal(If(i Mod 2 = 0, "a", "b") & l_str_marca & "_OT-" & l_obj_ot.a_int_documento_numero, l_dtt.Rows(i)("programacion"))
        Next
        ' La OT pasa al estado pedido.
        Assert.Equal(23, New doc_documento(l_int_ot, 1).a_int_id_estadoTipoDocumento)
        ' La segunda actividad de cada técnico cuelga de la primera.
        Assert.Equal(CInt(l_dtt.Rows(0)("id")), CInt(l_dtt.Rows(2)("id_programacion")))
        ' Each technician's second activity points at that same technician's first row, not at the
        ' other technician's row.
        Assert.Equal(CInt(l_dtt.Rows(1)("id")), CInt(l_dtt.Rows(3)("id_programacion")))

        ' Otra programación del primer técnico a la misma hora se cruza: devuelve la que estorba.
        Dim l_int_cruce As Integer = Programacion.f_bln_agregarProgramacionUnitaria(f_int_ot(), CStr(l_int_t1), l_dat_inicio.AddHours(1), 2, "", "", 1, c_str_uid, c_str_eid, Path.GetTempPath(), "")
        Assert.Equal(CInt(l_dtt.Rows(0)("id")), l_int_cruce)

        ' Con dos técnicos, el cruce del primero no frena al segundo: este queda programado, se devuelve el cruce y la OT no cambia de estado.
        Dim l_int_t3 As Integer = Datos.f_int_usuario("c" & l_str_marca)
        Dim l_int_ot2 As Integer = f_int_ot()
        ' Technician 1 conflicts again, but technician 3 is still saved. The function returns the
        ' conflicting id even though part of the request succeeded.
        Assert.Equal(CInt(l_dtt.Rows(0)("id")), Programacion.f_bln_agregarProgramacionUnitaria(l_int_ot2, l_int_t1 & "," & l_int_t3, l_dat_inicio.AddHours(1), 2, "", "CUR", 1, c_str_uid, c_str_eid, Path.GetTempPath(), l_int_a1 & "@1"))
        Assert.Equal({l_int_t3}, f_dtt_programaciones("[id_documento.ot]=" & l_int_ot2).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_usuario"))).ToArray())
        ' The OT stays in state 21, the default given by f_int_ot, even though "CUR" was
        ' requested. The state does not change when any technician conflicts.
        Assert.Equal(21, New doc_documento(l_int_ot2, 1).a_int_id_estadoTipoDocumento)
    End Sub

    <Fact>
    Public Sub PRG_3_programaLaOTEnElPrimerEspacioLibreDelMejorTecnico()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' A new zone is inserted so technician B and the OT share it; technician A has no zone.
        Dim l_obj_zona As New gen_zona(1)
        Assert.Equal("", l_obj_zona.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_tercero As Integer = Datos.f_int_tercero("C" & l_str_marca)
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(l_int_tercero, "S" & l_str_marca)
        Dim l_int_tA As Integer = f_int_tecnico("a" & l_str_marca)
        Dim l_int_tB As Integer = f_int_tecnico("b" & l_str_marca, l_obj_zona.a_int_id)
        ' El técnico A atiende la sucursal y el cliente de la OT (pesa 4 + 3); B solo su zona (pesa 1).
        Dim l_obj_contacto As New ter_contacto(1)
        l_obj_contacto.a_int_id_tercero = l_int_tercero
        l_obj_contacto.a_int_id_usuario = l_int_tA
        Assert.Equal("", l_obj_contacto.f_strInsertar(c_str_uid, c_str_eid))
        ' The link between the contact and the branch is written with direct SQL, with the eid and
        ' uid values written into the statement.
        tablas.f_dtt_ejecutarcomando("insert into ter_contacto_sucursal (eid, uid, active, id_contacto, id_sucursal) values ('01', 'lic_1', 1, " & l_obj_contacto.a_int_id & ", " & l_int_sucursal & ")")
        ' The OT is created with a 3 h estimated duration, then updated with the priority (which
        ' sets up the 8:00–17:00 day), the zone, the branch and the client.
        Dim l_obj_ot As New doc_documento_ot(f_int_ot(p_dbl_duracionEstimada:=3), 1)
        l_obj_ot.a_int_id_prioridadDocumento = f_int_prioridad()
        l_obj_ot.a_int_id_zona = l_obj_zona.a_int_id
        l_obj_ot.a_int_id_sucursal = l_int_sucursal
        l_obj_ot.a_int_id_tercero_cliente = l_int_tercero
        Assert.Equal("", l_obj_ot.f_strActualizar())
        Dim l_dat_lunes As New Date(2031, 3, 3)
        ' Technician A is unavailable on the Monday from 8:00 to 12:00.
        f_int_programacion(l_int_tA, 0, enu_tipoProgramacion.no_disponible, l_dat_lunes.AddHours(8), 4)

        ' A, con la duración de la OT, queda después de su bloque no disponible del lunes.
        Assert.Equal("", Programacion.f_str_programacionAutomatica(l_int_tA, l_obj_ot.a_int_id, 2, l_dat_lunes.AddHours(7), l_dat_lunes.AddDays(4), False, True, False, c_str_eid, c_str_uid, 1))
        Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot]=" & l_obj_ot.a_int_id)
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(l_int_tA, CInt(l_dtt.Rows(0)("id_usuario")))
        Assert.Equal(l_dat_lunes.AddHours(12), CDate(l_dtt.Rows(0)("desde_fh")))
        Assert.Equal(3.0, CDbl(l_dtt.Rows(0)("duracion")))
        Assert.Equal(3, CInt(l_dtt.Rows(0)("id_tipoProgramacion")))
        ' The saved comment ends with the OT's service reason set by f_int_ot.
        Assert.Equal("## - Revisión", l_dtt.Rows(0)("comentario"))

        ' Sin técnico, se prueba por prioridad: A antes que B, al abrir la jornada del martes.
        Assert.Equal("", Programacion.f_str_programacionAutomatica(0, l_obj_ot.a_int_id, 2, l_dat_lunes.AddDays(1).AddHours(7), l_dat_lunes.AddDays(4), False, False, False, c_str_eid, c_str_uid, 1))
        ' The date condition skips the row already made on the Monday, leaving only the new one.
        l_dtt = f_dtt_programaciones("[id_documento.ot]=" & l_obj_ot.a_int_id & " and desde_fh>='2031-03-04'")
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(l_int_tA, CInt(l_dtt.Rows(0)("id_usuario")))
        Assert.Equal(l_dat_lunes.AddDays(1).AddHours(8), CDate(l_dtt.Rows(0)("desde_fh")))
        Assert.Equal(2.0, CDbl(l_dtt.Rows(0)("duracion")))

        ' Un rango de fechas al revés no tiene espacio.
        Assert.Equal("espacioNoEncontrado", Programacion.f_str_programacionAutomatica(l_int_tB, l_obj_ot.a_int_id, 2, l_dat_lunes.AddDays(4), l_dat_lunes, False, False, False, c_str_eid, c_str_uid, 1))
        Assert.Equal(0, f_dtt_programaciones("id_usuario=" & l_int_tB).Rows.Count)

        ' Con el viernes lleno se salta al siguiente día hábil: no cae en el sábado cerrado sino el lunes, tras su bloque.
        Dim l_int_tC As Integer = Datos.f_int_usuario("c" & l_str_marca)
        ' A 9 h block from 8:00 fills the whole Friday day of 8:00–17:00.
        f_int_programacion(l_int_tC, 0, enu_tipoProgramacion.no_disponible, l_dat_lunes.AddDays(4).AddHours(8), 9)
        ' The following Monday is blocked from 8:00 to 10:00, so the expected start is 10:00 on
        ' that Monday.
        f_int_programacion(l_int_tC, 0, enu_tipoProgramacion.no_disponible, l_dat_lunes.AddDays(7).AddHours(8), 2)
        Assert.Equal("", Programacion.f_str_programacionAutomatica(l_int_tC, l_obj_ot.a_int_id, 2, l_dat_lunes.AddDays(4).AddHours(7), l_dat_lunes.AddDays(8), False, True, False, c_str_eid, c_str_uid, 1))
        Assert.Equal({l_dat_lunes.AddDays(7).AddHours(10)}, f_dtt_programaciones("[id_documento.ot]=" & l_obj_ot.a_int_id & " and id_usuario=" & l_int_tC).Rows.Cast(Of DataRow).Select(Function(r) CDate(r("desde_fh"))).ToArray())
    End Sub

    <Fact>
    Public Sub PRG_4_reprogramaCambiandoTecnicoFechaYActividades()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_int_a1 As Integer = f_int_actividad("Limpieza")
        Dim l_int_a2 As Integer = f_int_actividad("Ajuste")
        Dim l_dat_lunes As New Date(2031, 3, 3)
        Dim l_int_prog As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddHours(8), 2)

        ' Otro técnico: la programación se crea para él y la original queda inactiva.
        Assert.Equal("0", Programacion.f_str_editarProgramacion(l_int_prog, CStr(l_int_t2), l_dat_lunes.AddDays(1).AddHours(10), 3, "Cambio", 1, c_str_uid, c_str_eid, Path.GetTempPath(), ""))
        Assert.False(New ort_programacion(l_int_prog, 1).a_bol_active)
        Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot)
        Assert.Equal(1, l_dtt.Rows.Count)
        Dim l_int_nueva As Integer = CInt(l_dtt.Rows(0)("id"))
        Assert.Equal(l_int_t2, CInt(l_dtt.Rows(0)("id_usuario")))
        Assert.Equal(l_dat_lunes.AddDays(1).AddHours(10), CDate(l_dtt.Rows(0)("desde_fh")))
        Assert.Equal(3.0, CDbl(l_dtt.Rows(0)("duracion")))
        Assert.Equal("Cambio", l_dtt.Rows(0)("comentario"))

        ' El mismo técnico con actividades: la programación se actualiza con la primera y la segunda cuelga de ella.
        Assert.Equal("0", Programacion.f_str_editarProgramacion(l_int_nueva, CStr(l_int_t2), l_dat_lunes.AddDays(2).AddHours(8), 4, "Por actividad", 1, c_str_uid, c_str_eid, Path.GetTempPath(), l_int_a1 & "@1|" & l_int_a2 & "@1"))
        l_dtt = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot)
        ' Maps each id to itself or 0, showing that the first row is still the edited one and the
        ' second is new.
        Assert.Equal({l_int_nueva, 0}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) If(CInt(r("id")) = l_int_nueva, l_int_nueva, 0)).ToArray())
        Assert.Equal({l_int_a1, l_int_a2}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_catalogo.actividad"))).ToArray())
        Assert.Equal({l_dat_lunes.AddDays(2).AddHours(8), l_dat_lunes.AddDays(2).AddHours(10)}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("desde_fh"))).ToArray())
        Assert.Equal(l_int_nueva, CInt(l_dtt.Rows(1)("id_programacion")))

        ' Sobre un bloque no disponible del técnico no se guarda: devuelve el bloque.
        Dim l_int_bloque As Integer = f_int_programacion(l_int_t2, 0, enu_tipoProgramacion.no_disponible, l_dat_lunes.AddDays(3).AddHours(8), 8)
        ' The request at 9:00 falls inside the 8:00–16:00 block, so the block's id comes back as
        ' text and the edit is not saved.
        Assert.Equal(CStr(l_int_bloque), Programacion.f_str_editarProgramacion(l_int_nueva, CStr(l_int_t2), l_dat_lunes.AddDays(3).AddHours(9), 1, "", 1, c_str_uid, c_str_eid, Path.GetTempPath(), ""))
        ' The rejected edit left the start time from the previous successful edit.
        Assert.Equal(l_dat_lunes.AddDays(2).AddHours(8), New ort_programacion(l_int_nueva, 1).a_dat_desde_fh)

        ' El técnico original primero y otro más: la original se actualiza y sigue activa, y el segundo tiene la suya.
        Assert.Equal("0", Programacion.f_str_editarProgramacion(l_int_nueva, l_int_t2 & "," & l_int_t1, l_dat_lunes.AddDays(4).AddHours(8), 2, "Dos", 1, c_str_uid, c_str_eid, Path.GetTempPath(), ""))
        Assert.True(New ort_programacion(l_int_nueva, 1).a_bol_active)
        ' Both rows share the same start, so the id order puts the existing row (technician 2)
        ' first.
        Assert.Equal({l_int_t2, l_int_t1}, f_dtt_programaciones("[id_documento.ot]=" & l_int_ot).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_usuario"))).ToArray())
    End Sub

    <Fact>
    Public Sub PRG_4_reprogramaDesdeElTableroAplazandoOParaVariosTecnicos()
        ' Called before using the long overload of f_str_editarProgramacion, as the
        ' mass-programming tests PRG_8 and PRG_9 also do.
        PeticionWeb.s_iniciar()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_obj_motivo As New ort_motivoCancelacion(1)
        Assert.Equal("", l_obj_motivo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_dat_lunes As New Date(2031, 3, 3)
        Dim l_int_prog As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddHours(8), 2)

        ' Con motivo, la vieja queda aplazada y se crea la nueva.
        Assert.Equal("", Programacion.f_str_editarProgramacion(l_int_prog, l_dat_lunes.AddDays(1).AddHours(9), l_int_ot, 3, CStr(l_int_t1), "", enu_tipoProgramacion.ot_asignada, "Aplazada", "prog", c_str_uid, 1, c_str_eid, False, l_obj_motivo.a_int_id))
        Dim l_obj_vieja As New ort_programacion(l_int_prog, 1)
        Assert.Equal(CInt(enu_tipoProgramacion.aplazada), l_obj_vieja.a_int_id_tipoProgramacion)
        Assert.Equal(l_obj_motivo.a_int_id, l_obj_vieja.a_int_id_motivoCancelacion)
        ' Only the replacement row matches type 3, because the original was changed to aplazada.
        Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot & " and id_tipoProgramacion=3")
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(l_dat_lunes.AddDays(1).AddHours(9), CDate(l_dtt.Rows(0)("desde_fh")))
        Dim l_int_nueva As Integer = CInt(l_dtt.Rows(0)("id"))

        ' Para dos técnicos se rehace: la anterior se borra y cada técnico tiene la suya.
        Assert.Equal("", Programacion.f_str_editarProgramacion(l_int_nueva, l_dat_lunes.AddDays(2).AddHours(7), l_int_ot, 2, l_int_t1 & "," & l_int_t2, "", enu_tipoProgramacion.ot_asignada, "Dos", "prog", c_str_uid, 1, c_str_eid, False, 0))
        Assert.False(New ort_programacion(l_int_nueva, 1).a_bol_active)
        l_dtt = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot & " and id_tipoProgramacion=3")
        ' Ids are sorted before comparing, because both rows share the same start and their order
        ' is not fixed by the test.
        Assert.Equal({l_int_t1, l_int_t2}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_usuario"))).OrderBy(Function(i) i).ToArray())
        Assert.True(l_dtt.Rows.Cast(Of DataRow).All(Function(r) CDate(r("desde_fh")) = l_dat_lunes.AddDays(2).AddHours(7) AndAlso CDbl(r("duracion")) = 2))
    End Sub

    <Fact>
    Public Sub PRG_5_cancelaUnaProgramacionOTodoSuGrupoConElMotivo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_obj_motivo As New ort_motivoCancelacion(1)
        Assert.Equal("", l_obj_motivo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_dat_lunes As New Date(2031, 3, 3, 8, 0, 0)
        ' The group is a head for technician 1 and two children attached to it: one for technician
        ' 2 at the same time, and one for technician 1 the next day.
        Dim l_int_cabeza As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes, 2)
        Dim l_int_h1 As Integer = f_int_programacion(l_int_t2, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes, 2, l_int_cabeza)
        Dim l_int_h2 As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddDays(1), 2, l_int_cabeza)

        ' Sin grupo solo se cancela la pedida.
        Assert.Equal("", Programacion.f_str_cancelarProgramacion(l_int_h1, l_obj_motivo.a_int_id, False, 1, c_str_eid))
        Assert.Equal({5, 3, 3}, {l_int_h1, l_int_cabeza, l_int_h2}.Select(Function(i) New ort_programacion(i, 1).a_int_id_tipoProgramacion).ToArray())
        Assert.Equal(l_obj_motivo.a_int_id, New ort_programacion(l_int_h1, 1).a_int_id_motivoCancelacion)

        ' Con grupo, desde una hija se cancelan la cabeza y todas las hijas.
        Assert.Equal("", Programacion.f_str_cancelarProgramacion(l_int_h2, l_obj_motivo.a_int_id, True, 1, c_str_eid))
        Assert.True({l_int_cabeza, l_int_h1, l_int_h2}.All(Function(i) New ort_programacion(i, 1).a_int_id_tipoProgramacion = enu_tipoProgramacion.cancelada AndAlso New ort_programacion(i, 1).a_int_id_motivoCancelacion = l_obj_motivo.a_int_id))
    End Sub

    <Fact>
    Public Sub PRG_6_borraLasProgramacionesDeUnDiaODeTodoElGrupoSinTocarLasReportadas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_dat_lunes As New Date(2031, 3, 3, 8, 0, 0)
        Dim l_int_cabeza As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes, 2)
        Dim l_int_lunes As Integer = f_int_programacion(l_int_t2, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes, 2, l_int_cabeza)
        Dim l_int_martes As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddDays(1), 2, l_int_cabeza)
        ' A child already in reportada type; the delete calls below are expected to leave it
        ' active.
        Dim l_int_reportada As Integer = f_int_programacion(l_int_t2, l_int_ot, enu_tipoProgramacion.reportada, l_dat_lunes, 1, l_int_cabeza)
        ' The lambda reloads every row from the database on each call, so it reflects the latest
        ' deletes rather than values cached in objects.
        Dim f_bolV_activas As Func(Of Boolean()) = Function() {l_int_cabeza, l_int_lunes, l_int_martes, l_int_reportada}.Select(Function(i) New ort_programacion(i, 1).a_bol_active).ToArray()

        ' Desde una hija, solo su día del grupo.
        Assert.Equal("", Programacion.f_str_eliminarProgramaciones(l_int_lunes, c_str_eid, 1, False))
        Assert.Equal({False, False, True, True}, f_bolV_activas())
        ' Todas las fechas del grupo, nunca la reportada.
        Assert.Equal("", Programacion.f_str_eliminarProgramaciones(l_int_martes, c_str_eid, 1, True))
        Assert.Equal({False, False, False, True}, f_bolV_activas())

        ' s_eliminarprogramado borra las hijas de una cabeza y deja la cabeza.
        Dim l_int_cabeza2 As Integer = f_int_programacion(l_int_t1, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddDays(2), 1)
        Dim l_int_hija2 As Integer = f_int_programacion(l_int_t2, l_int_ot, enu_tipoProgramacion.ot_asignada, l_dat_lunes.AddDays(2), 1, l_int_cabeza2)
        ' s_eliminarprogramado returns nothing, so its effect is checked by reloading the head and
        ' the child.
        Programacion.s_eliminarprogramado(l_int_cabeza2, 1)
        Assert.True(New ort_programacion(l_int_cabeza2, 1).a_bol_active)
        Assert.False(New ort_programacion(l_int_hija2, 1).a_bol_active)
    End Sub

    <Fact>
    Public Sub PRG_7_generaProgramacionesRecurrentesYBloquesPorSemanas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_coordinador As Integer = Datos.f_int_usuario("c" & l_str_marca)
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_t3 As Integer = Datos.f_int_usuario("d" & l_str_marca)
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_dat_lunes As New Date(2031, 3, 3)
        Dim l_dat_ocho As New Date(1900, 1, 1, 8, 0, 0)
        ' Technician 2 is unavailable on Wednesday from 9:00 to 10:00, which overlaps that day's
        ' 8:00–10:00 slot.
        Dim l_int_bloque As Integer = f_int_programacion(l_int_t2, 0, enu_tipoProgramacion.no_disponible, l_dat_lunes.AddDays(2).AddHours(9), 1)

        ' Lunes y miércoles de dos semanas, para dos técnicos: el cruce con el bloque de B se informa y no se crea.
        Dim l_dtt As DataTable = Programacion.f_dtt_generarGrupoProgramacion(l_dat_lunes, l_dat_lunes.AddDays(13), l_dat_ocho, l_dat_ocho.AddHours(2), 1, l_int_t1 & "," & l_int_t2,
                                                                            New DayOfWeek() {DayOfWeek.Monday, DayOfWeek.Wednesday}, enu_tipoProgramacion.programada, "Preventivo", "", l_int_ot, Path.GetTempPath(), l_int_coordinador, c_str_uid, c_str_eid, "")
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal("b" & l_str_marca, l_dtt.Rows(0)("Nombre"))
        Dim l_dtt_ot As DataTable = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot)
        Assert.Equal(7, l_dtt_ot.Rows.Count)
        ' Technician 1's rows fall 0, 2, 7 and 9 days after the Monday at 8:00.
        Assert.Equal({0, 2, 7, 9}, l_dtt_ot.Rows.Cast(Of DataRow).Where(Function(r) CInt(r("id_usuario")) = l_int_t1).Select(Function(r) (CDate(r("desde_fh")) - l_dat_lunes.AddHours(8)).Days).ToArray())
        ' The first row created has the lowest id and becomes the group head. Each other row must
        ' point to it.
        Dim l_int_cabeza As Integer = l_dtt_ot.Rows.Cast(Of DataRow).Min(Function(r) CInt(r("id")))
        ' The programming text starts with the coordinator's name passed in, not the technician's.
        Assert.True(l_dtt_ot.Rows.Cast(Of DataRow).All(Function(r) CInt(r("id_tipoProgramacion")) = 3 AndAlso CDbl(r("duracion")) = 2 AndAlso
                                                           r("programacion").ToString.StartsWith("c" & l_str_marca & "_OT-") AndAlso (CInt(r("id")) = l_int_cabeza OrElse CInt(r("id_programacion")) = l_int_cabeza)))

        ' Un bloque de los viernes cada dos semanas, con el motivo por nombre.
        l_dtt = Programacion.f_dtt_generarGrupoProgramacion(l_dat_lunes, l_dat_lunes.AddDays(20), l_dat_ocho, l_dat_ocho.AddHours(4), 2, CStr(l_int_t1),
                                                           New DayOfWeek() {DayOfWeek.Friday}, enu_tipoProgramacion.incapacitada, "", "Capacitación", 0, Path.GetTempPath(), l_int_coordinador, c_str_uid, c_str_eid, "")
        Assert.Equal(0, l_dtt.Rows.Count)
        Dim l_dtt_bloques As DataTable = f_dtt_programaciones("id_usuario=" & l_int_t1 & " and id_tipoProgramacion=" & CInt(enu_tipoProgramacion.incapacitada))
        Assert.Equal({l_dat_lunes.AddDays(4).AddHours(8), l_dat_lunes.AddDays(18).AddHours(8)}, l_dtt_bloques.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("desde_fh"))).ToArray())
        ' With no OT, the reason given by name becomes the programming text.
        Assert.Equal("Capacitación", l_dtt_bloques.Rows(0)("programacion"))

        ' Con actividades, cada fecha se programa por actividad, una tras otra.
        Dim l_int_a1 As Integer = f_int_actividad("Inspección")
        Dim l_int_a2 As Integer = f_int_actividad("Informe")
        ' One Tuesday, 2 h split over two activities of weight 1: 1 h each, at 8:00 and 9:00, with
        ' the second attached to the first.
        l_dtt = Programacion.f_dtt_generarGrupoProgramacion(l_dat_lunes, l_dat_lunes.AddDays(6), l_dat_ocho, l_dat_ocho.AddHours(2), 1, CStr(l_int_t3),
                                                           New DayOfWeek() {DayOfWeek.Tuesday}, enu_tipoProgramacion.programada, "", "", l_int_ot, Path.GetTempPath(), l_int_coordinador, c_str_uid, c_str_eid, l_int_a1 & "@1|" & l_int_a2 & "@1")
        Assert.Equal(0, l_dtt.Rows.Count)
        Dim l_dtt_t3 As DataTable = f_dtt_programaciones("id_usuario=" & l_int_t3)
        Assert.Equal({l_int_a1, l_int_a2}, l_dtt_t3.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_catalogo.actividad"))).ToArray())
        Assert.Equal({l_dat_lunes.AddDays(1).AddHours(8), l_dat_lunes.AddDays(1).AddHours(9)}, l_dtt_t3.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("desde_fh"))).ToArray())
        Assert.Equal(CInt(l_dtt_t3.Rows(0)("id")), CInt(l_dtt_t3.Rows(1)("id_programacion")))

        ' Sin periodo de semanas no se crea nada.
        l_dtt = Programacion.f_dtt_generarGrupoProgramacion(l_dat_lunes, l_dat_lunes.AddDays(6), l_dat_ocho, l_dat_ocho.AddHours(2), 0, CStr(l_int_t3),
                                                           New DayOfWeek() {DayOfWeek.Thursday}, enu_tipoProgramacion.programada, "", "", l_int_ot, Path.GetTempPath(), l_int_coordinador, c_str_uid, c_str_eid, "")
        Assert.Equal(0, l_dtt.Rows.Count)
        Assert.Equal(2, f_dtt_programaciones("id_usuario=" & l_int_t3).Rows.Count)
    End Sub

    <Fact>
    Public Sub PRG_8_programaVariasOTsParaVariosTecnicosEnCadaFecha()
        PeticionWeb.s_iniciar()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_arr_ot As New ArrayList From {CStr(f_int_ot()), CStr(f_int_ot())}
        Dim l_dat_lunes As New Date(2031, 3, 3, 8, 0, 0)
        ' Technician 2 is blocked on Wednesday from 10:30 to 11:30.
        f_int_programacion(l_int_t2, 0, enu_tipoProgramacion.no_disponible, l_dat_lunes.AddDays(2).AddHours(2.5), 1)

        ' The 4 h are shared by the two OTs, 2 h each, and placed one after the other: 8:00–10:00
        ' and 10:00–12:00 on each date for each technician. That is 2 dates × 2 technicians × 2
        ' OTs = 8 attempts, and technician 2's second OT on Wednesday overlaps the block.
        Dim l_str_resultado As String = Programacion.f_str_generarProgramacionMasiva(l_arr_ot, l_int_t1 & "," & l_int_t2, New ArrayList From {l_dat_lunes, l_dat_lunes.AddDays(2)}, 4, "Ronda", 1, c_str_eid, c_str_uid)

        ' Las OTs van una tras otra en cada fecha y para cada técnico; la que se cruza con el bloque de B no se crea.
        Assert.StartsWith("ok|", l_str_resultado)
        Dim l_dts As New DataSet
        ' The result is "ok|" followed by XML. Substring(3) drops the prefix so DataSet can read
        ' the message table.
        l_dts.ReadXml(New StringReader(l_str_resultado.Substring(3)))
        Dim l_dtt_mensajes As DataTable = l_dts.Tables("programacion")
        Assert.Equal(8, l_dtt_mensajes.Rows.Count)
        ' One message per attempt; every attempt except the blocked one reports "ok".
        Assert.Equal(7, l_dtt_mensajes.Rows.Cast(Of DataRow).Count(Function(r) r("Motivo").ToString = "ok"))
        Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot] in (" & String.Join(",", l_arr_ot.ToArray()) & ")")
        Assert.Equal(7, l_dtt.Rows.Count)
        Assert.True(l_dtt.Rows.Cast(Of DataRow).All(Function(r) CDbl(r("duracion")) = 2 AndAlso CInt(r("id_tipoProgramacion")) = 3 AndAlso r("comentario").ToString = "Ronda"))
        Assert.Equal({l_dat_lunes, l_dat_lunes.AddHours(2), l_dat_lunes.AddDays(2), l_dat_lunes.AddDays(2).AddHours(2)},
                     l_dtt.Rows.Cast(Of DataRow).Where(Function(r) CInt(r("id_usuario")) = l_int_t1).Select(Function(r) CDate(r("desde_fh"))).ToArray())
        ' The blocked attempt, technician 2 on Wednesday at 10:00, has no row.
        Assert.Equal(0, l_dtt.Rows.Cast(Of DataRow).Count(Function(r) CInt(r("id_usuario")) = l_int_t2 AndAlso CDate(r("desde_fh")) = l_dat_lunes.AddDays(2).AddHours(2)))
    End Sub

    <Fact>
    Public Sub PRG_9_reparteLasOTsEnLosDiasHabilesDelPeriodo()
        PeticionWeb.s_iniciar()
        Dim l_cul_anterior As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The call runs under a fixed culture, and the previous culture is restored in Finally so
        ' later tests on the thread are unaffected even if an assertion fails.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        Try
            Dim l_str_marca As String = Datos.f_str_marca()
            Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
            Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
            Dim l_int_ot1 As Integer = f_int_ot(), l_int_ot2 As Integer = f_int_ot()
            Dim l_dat_lunes As New Date(2031, 3, 3, 8, 0, 0)
            Dim l_lis_dias As New List(Of DayOfWeek) From {DayOfWeek.Monday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Thursday, DayOfWeek.Friday}

            ' Jornada de 8:00 a 17:00: la segunda OT llena lo que queda del lunes y sigue el martes.
            Dim l_str_resultado As String = Programacion.f_str_generarProgramacionMasivaContrato(New ArrayList From {l_int_ot1 & "|6", l_int_ot2 & "|5"}, l_int_t1 & "," & l_int_t2, l_dat_lunes, l_dat_lunes.AddDays(4).AddHours(9), "Contrato", 1, l_lis_dias, True, False, c_str_eid, c_str_uid)
            Assert.StartsWith("ok|", l_str_resultado)
            Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot] in (" & l_int_ot1 & "," & l_int_ot2 & ")")
            Assert.Equal({l_int_ot1, l_int_ot2, l_int_ot2}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_documento.ot"))).ToArray())
            Assert.Equal({l_dat_lunes, l_dat_lunes.AddHours(6), l_dat_lunes.AddDays(1)}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("desde_fh"))).ToArray())
            Assert.Equal({6.0, 3.0, 2.0}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("duracion"))).ToArray())
            ' Every row goes to technician 1; technician 2 gets nothing, because both OTs fit in
            ' technician 1's time.
            Assert.True(l_dtt.Rows.Cast(Of DataRow).All(Function(r) CInt(r("id_usuario")) = l_int_t1 AndAlso CInt(r("id_tipoProgramacion")) = 3))

            ' Una OT sin horas no deja qué repartir, y más horas de las que caben no se reparten.
            Dim l_int_ot3 As Integer = f_int_ot()
            ' Zero hours returns the "tempariosSinDuracion" code before anything is saved.
            Assert.Equal("tempariosSinDuracion", Programacion.f_str_generarProgramacionMasivaContrato(New ArrayList From {l_int_ot3 & "|0"}, CStr(l_int_t2), l_dat_lunes, l_dat_lunes.AddDays(4).AddHours(9), "", 1, l_lis_dias, True, False, c_str_eid, c_str_uid))
            ' From the Monday at 8:00 to the Friday at 9:00, with 8:00–17:00 days, there are 4 × 9
            ' + 1 = 37 h. 46 h cannot be placed, so the "tiempoInsuficiente" code comes back and
            ' nothing is saved.
            Assert.Equal("tiempoInsuficiente", Programacion.f_str_generarProgramacionMasivaContrato(New ArrayList From {l_int_ot3 & "|46"}, CStr(l_int_t2), l_dat_lunes, l_dat_lunes.AddDays(4).AddHours(9), "", 1, l_lis_dias, True, False, c_str_eid, c_str_uid))
            Assert.Equal(0, f_dtt_programaciones("[id_documento.ot]=" & l_int_ot3).Rows.Count)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = l_cul_anterior
        End Try
    End Sub

    <Fact>
    Public Sub PRG_10_asignaElTecnicoResponsableALasOTs()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_intV_ots() As Integer = {f_int_ot(), f_int_ot()}

        ' Cada técnico de la lista reemplaza al anterior: queda el último, sin programar nada.
        Assert.Equal("", Programacion.f_str_asignarTecnicoOts(New ArrayList(l_intV_ots.Select(Function(i) CStr(i)).ToArray()), l_int_t1 & "," & l_int_t2, 1, c_str_eid, c_str_uid))
        Assert.Equal({l_int_t2, l_int_t2}, l_intV_ots.Select(Function(i) New doc_documento(i, 1).a_int_id_usuario_asignado).ToArray())
        Assert.Equal(0, f_dtt_programaciones("[id_documento.ot] in (" & String.Join(",", l_intV_ots) & ")").Rows.Count)
    End Sub

    <Fact>
    Public Sub PRG_11_creaLaProgramacionDeUnReporteMovil()
        Dim l_cul_anterior As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        Try
            Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & Datos.f_str_marca())
            Dim l_int_ot As Integer = f_int_ot()
            Dim l_int_a1 As Integer = f_int_actividad("Diagnóstico")
            Dim l_int_a2 As Integer = f_int_actividad("Reparación")
            Dim l_dat_inicio As New Date(2031, 3, 3, 8, 0, 0)

            ' Returns an empty string on success. The 1.25 h row starts at 8:00, and the second
            ' call starts right after it at 9:15.
            Assert.Equal("", Programacion.f_dtt_generarProgramacion(l_dat_inicio, 1.25, l_int_ot, l_int_t1, l_int_a1, 77, "mov"))
            Assert.Equal("", Programacion.f_dtt_generarProgramacion(l_dat_inicio.AddHours(1.25), 0.5, l_int_ot, l_int_t1, l_int_a2, 77, "mov"))
            Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot)
            Assert.Equal({1.25, 0.5}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("duracion"))).ToArray())
            Assert.Equal({l_int_a1, l_int_a2}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_catalogo.actividad"))).ToArray())
            ' The row type, the "mob|" text followed by the given number, and a uid starting with
            ' the given prefix plus "_" all come from these arguments.
            Assert.True(l_dtt.Rows.Cast(Of DataRow).All(Function(r) CInt(r("id_tipoProgramacion")) = 6 AndAlso r("programacion").ToString = "mob|77" AndAlso
                                                             CInt(r("id_usuario")) = l_int_t1 AndAlso r("uid").ToString.StartsWith("mov_")))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = l_cul_anterior
        End Try
    End Sub

    ''' <summary>Un técnico del grupo dado, con un contacto del tercero (y de la sucursal, si se da).</summary>
    Private Shared Function f_int_tecnicoDeGrupo(ByVal p_str_nombre As String, ByVal p_int_grupo As Integer, Optional ByVal p_int_tercero As Integer = 0, Optional ByVal p_int_sucursal As Integer = 0) As Integer
        ' Reuses f_int_tecnico, so each group technician has its own technician cargo and no zone.
        Dim l_int_id As Integer = f_int_tecnico(p_str_nombre)
        ' The group is set with direct SQL because f_int_tecnico does not take a group.
        tablas.f_dtt_ejecutarcomando("update seg_usuario set id_grupo=" & p_int_grupo & " where id=" & l_int_id)
        If p_int_tercero > 0 Then
            Dim l_obj_contacto As New ter_contacto(1)
            l_obj_contacto.a_int_id_tercero = p_int_tercero
            l_obj_contacto.a_int_id_usuario = l_int_id
            Assert.Equal("", l_obj_contacto.f_strInsertar(c_str_uid, c_str_eid))
            ' The branch link is added only when a contact was created, since it needs the
            ' contact's id.
            If p_int_sucursal > 0 Then tablas.f_dtt_ejecutarcomando("insert into ter_contacto_sucursal (eid, uid, active, id_contacto, id_sucursal) values ('01', 'lic_1', 1, " & l_obj_contacto.a_int_id & ", " & p_int_sucursal & ")")
        End If
        Return l_int_id
    End Function

    <Fact>
    Public Sub TEC_1_tecnicosCompetentesParaLaOT()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' A random group id keeps these counts limited to the technicians this test puts in the
        ' group.
        Dim l_int_grupo As Integer = New Random().Next(100000, 999999999)
        Dim l_int_tercero As Integer = Datos.f_int_tercero("C" & l_str_marca)
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(l_int_tercero, "S" & l_str_marca)
        Dim l_int_sucursal2 As Integer = Datos.f_int_sucursal(l_int_tercero, "T" & l_str_marca)
        ' A is a contact of both the client and the first branch, B only of the client, and D of
        ' neither.
        Dim l_int_tA As Integer = f_int_tecnicoDeGrupo("a" & l_str_marca, l_int_grupo, l_int_tercero, l_int_sucursal)
        Dim l_int_tB As Integer = f_int_tecnicoDeGrupo("b" & l_str_marca, l_int_grupo, l_int_tercero)
        Dim l_int_tD As Integer = f_int_tecnicoDeGrupo("d" & l_str_marca, l_int_grupo)

        ' Primero los contactos técnicos de la sucursal del equipo; sin ellos, los del cliente.
        Dim l_obj_ot As New doc_documento_ot(f_int_ot(p_int_idEquipo:=Datos.f_int_equipo(l_int_sucursal, "E" & l_str_marca)), 1)
        Assert.Equal(CStr(l_int_tA), Tecnico.f_str_idsTecnicosCompetentes(l_obj_ot, c_str_eid))
        Dim l_dtt As DataTable = Tecnico.f_dtt_Tecnicos(c_str_eid, l_int_grupo, l_obj_ot)
        Assert.Equal({l_int_tA}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())
        Assert.Equal("a" & l_str_marca, l_dtt.Rows(0)("tecnico"))
        ' The equipment is at the second branch, which has no technical contact, so the client's
        ' contacts A and B are returned. The ids are sorted because their order is not fixed.
        Dim l_obj_ot2 As New doc_documento_ot(f_int_ot(p_int_idEquipo:=Datos.f_int_equipo(l_int_sucursal2, "F" & l_str_marca)), 1)
        Assert.Equal({l_int_tA, l_int_tB}, Tecnico.f_str_idsTecnicosCompetentes(l_obj_ot2, c_str_eid).Split(","c).Select(Function(s) CInt(s)).OrderBy(Function(i) i).ToArray())

        ' Sin contactos, los que no tienen nada programado el día sugerido.
        Dim l_obj_ot3 As New doc_documento_ot(f_int_ot(), 1)
        l_obj_ot3.a_dat_fechaSugerida_fh = New Date(2031, 3, 4, 10, 0, 0)
        ' D is busy on the suggested day, so only A and B remain in the list for this OT, which
        ' has no equipment.
        f_int_programacion(l_int_tD, 0, enu_tipoProgramacion.no_disponible, New Date(2031, 3, 4, 8, 0, 0), 1)
        Assert.Equal({l_int_tA, l_int_tB}, CType(Tecnico.f_dtt_Tecnicos(c_str_eid, l_int_grupo, l_obj_ot3), DataTable).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).OrderBy(Function(i) i).ToArray())

        ' Todo el grupo sin OT; con más de diez técnicos no hay lista.
        Assert.Equal(3, Tecnico.f_dtt_Tecnicos(c_str_eid, l_int_grupo).Rows.Count)
        ' Adding 8 more gives 11 technicians in the group. Above ten, f_dtt_Tecnicos returns
        ' Nothing.
        For i As Integer = 1 To 8
            f_int_tecnicoDeGrupo(i & l_str_marca, l_int_grupo)
        Next
        Assert.Null(Tecnico.f_dtt_Tecnicos(c_str_eid, l_int_grupo))
    End Sub

    <Fact>
    Public Sub TEC_2_rolesDelUsuarioSegunSuCargoYPerfil()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' Two cargos with disjoint flags: the first is technician and commercial, the second
        ' coordinator and administrative.
        Dim l_obj_cargo1 As New seg_cargo(1), l_obj_cargo2 As New seg_cargo(1)
        l_obj_cargo1.a_bol_esTecnico = True : l_obj_cargo1.a_bol_esComercial = True
        l_obj_cargo2.a_bol_esCoordinador = True : l_obj_cargo2.a_bol_esAdministrativo = True
        Assert.Equal("", l_obj_cargo1.f_strInsertar(c_str_uid, c_str_eid))
        Assert.Equal("", l_obj_cargo2.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_u1 As New seg_usuario(Datos.f_int_usuario("a" & l_str_marca), 1), l_obj_u2 As New seg_usuario(Datos.f_int_usuario("b" & l_str_marca), 1)
        l_obj_u1.a_int_id_cargo = l_obj_cargo1.a_int_id : l_obj_u2.a_int_id_cargo = l_obj_cargo2.a_int_id
        Assert.Equal("", l_obj_u1.f_strActualizar())
        Assert.Equal("", l_obj_u2.f_strActualizar())
        Dim l_int_u1 As Integer = l_obj_u1.a_int_id, l_int_u2 As Integer = l_obj_u2.a_int_id

        ' The Seguridad checks are called with an id for the first user and with the loaded object
        ' for the second.
        Assert.Equal({True, False}, {Seguridad.f_bol_esTecnico(l_int_u1), Seguridad.f_bol_esTecnico(l_obj_u2)})
        Assert.Equal({True, False}, {Seguridad.f_bol_esComercial(l_int_u1), Seguridad.f_bol_esComercial(l_obj_u2)})
        Assert.Equal({False, True}, {Seguridad.f_bol_esCoordinador(l_int_u1), Seguridad.f_bol_esCoordinador(l_obj_u2)})
        ' User id 1 is also expected to be coordinator and administrative for this company.
        Assert.Equal({False, True, True}, {Tecnico.f_bol_esCoordinador(l_int_u1, c_str_eid), Tecnico.f_bol_esCoordinador(l_int_u2, c_str_eid), Tecnico.f_bol_esCoordinador(1, c_str_eid)})
        Assert.Equal({False, True, True}, {Tecnico.f_bol_esAdministrativo(l_int_u1, c_str_eid), Tecnico.f_bol_esAdministrativo(l_int_u2, c_str_eid), Tecnico.f_bol_esAdministrativo(1, c_str_eid)})
        Assert.Equal({True, False}, {Tercero.f_bol_escomercial(l_int_u1, c_str_eid), Tercero.f_bol_escomercial(l_int_u2, c_str_eid)})
        Assert.Equal({False, True}, {Tercero.f_bol_esAdministrativo(l_int_u1, c_str_eid), Tercero.f_bol_esAdministrativo(l_int_u2, c_str_eid)})

        ' El perfil dice si es de cliente o de proveedor; un usuario con contacto es hijo de un tercero.
        tablas.f_dtt_ejecutarcomando("insert into seg_perfil (eid, uid, active, perfil, paraCliente, paraProveedor) values ('01', 'lic_1', 1, 'Cliente " & l_str_marca & "', 1, 0)")
        Dim l_int_perfil As Integer = CInt(tablas.f_dtt_ejecutarcomando("select id from seg_perfil where perfil='Cliente " & l_str_marca & "'").Rows(0)("id"))
        Assert.Equal({True, False}, {Perfil.f_bool_esCliente(l_int_perfil, c_str_eid), Perfil.f_bool_esProveedor(l_int_perfil, c_str_eid)})
        Dim l_obj_contacto As New ter_contacto(1)
        l_obj_contacto.a_int_id_tercero = Datos.f_int_tercero("C" & l_str_marca)
        l_obj_contacto.a_int_id_usuario = l_int_u1
        Assert.Equal("", l_obj_contacto.f_strInsertar(c_str_uid, c_str_eid))
        ' Only the first user is expected to be a child user, since only it was given a contact.
        Assert.Equal({True, False}, {Aplicacion.f_bol_usuarioHijo(l_int_u1), Aplicacion.f_bol_usuarioHijo(l_int_u2)})
    End Sub

End Class
