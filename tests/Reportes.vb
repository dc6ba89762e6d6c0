Imports sellario

''' <summary>
''' Reportes técnicos (REP-1 a REP-10): el trabajo reportado sobre las OTs, sus actividades y
''' técnicos, sus horas en los ítems de la OT, horómetro, fallas y gastos. Sin reglas de correo.
''' </summary>
Public Class Reportes

    Private Const c_str_eid As String = Datos.c_str_eid
    Private Const c_str_uid As String = Datos.c_str_uid

#Region "Ayudas"
    ''' <summary>Lo que un reporte necesita: OT, dos técnicos con costo por hora, dos actividades y quien reporta (superadministrador).</summary>
    Private Class escenario
        Public ot, t1, t2, a1, a2, reportador As Integer
        Public marca As String = Datos.f_str_marca()
        Public inicio As New Date(2024, 3, 4, 8, 0, 0)

        Public Sub New()
            ot = Programaciones.f_int_ot()
            t1 = Datos.f_int_usuario("a" & marca, 2, 10000)
            t2 = Datos.f_int_usuario("b" & marca, 2, 20000)
            a1 = Programaciones.f_int_actividad("Cambio de filtros")
            a2 = Programaciones.f_int_actividad("Prueba")
            reportador = Datos.f_int_usuario("r" & marca, 1)
        End Sub

        ''' <summary>Crea el reporte de las dos actividades (2 y 1 partes de 6 h) para los dos técnicos.</summary>
        Public Function f_obj_reporte(Optional ByVal p_int_ot As Integer = 0) As ort_reporteTecnico
            Dim l_obj As New ort_reporteTecnico(1)
            l_obj.a_str_trabajos = "Cambio de filtros"
            Assert.Equal("", Reporte.f_str_crearReporte(If(p_int_ot = 0, ot, p_int_ot), l_obj, a1 & "@2|" & a2 & "@1", False, t1 & "," & t2, inicio, 6, "Reportado", reportador, c_str_eid, c_str_uid, False))
            Return l_obj
        End Function
    End Class

    ''' <summary>Las filas activas de un reporte, por técnico e inicio.</summary>
    Private Shared Function f_dtt_reportadas(ByVal p_int_reporte As Integer) As DataTable
        Return ort_programacion.f_dttort_programaciones("active=1 and id_reporteTecnico=" & p_int_reporte, "id_usuario, desde_fh", "", c_str_eid)
    End Function

    ''' <summary>La cantidad ejecutada de cada ítem activo de la OT con esas actividades, en ese orden.</summary>
    Private Shared Function f_dblV_ejecutado(ByVal p_int_ot As Integer, ByVal ParamArray p_intV_actividades() As Integer) As Double()
        Dim l_dtt As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & p_int_ot, "", "id_catalogo, cantidadEjecutado", c_str_eid)
        Return p_intV_actividades.Select(Function(a) l_dtt.Rows.Cast(Of DataRow).Where(Function(r) CInt(r("id_catalogo")) = a).Sum(Function(r) CDbl(r("cantidadEjecutado")))).ToArray()
    End Function

    ''' <summary>Las filas del reporte como "horas desde la base@duración", por técnico e inicio.</summary>
    Private Shared Function f_strV_horas(ByVal p_int_reporte As Integer, ByVal p_dat_base As Date) As String()
        Return f_dtt_reportadas(p_int_reporte).Rows.Cast(Of DataRow).Select(Function(r) (CDate(r("desde_fh")) - p_dat_base).TotalHours & "@" & CDbl(r("duracion"))).ToArray()
    End Function
#End Region

    <Fact>
    Public Sub REP_1_creaElReporteDeDosTecnicosConSusActividades()
        Dim e As New escenario
        ' Las ayudas del formulario: la fecha sale de la última programación ya pasada de la OT.
        Programaciones.f_int_programacion(e.t1, e.ot, enu_tipoProgramacion.ot_asignada, e.inicio.AddHours(-2), 1.5)
        Assert.Equal(e.inicio.AddHours(-2), Reporte.f_dat_fechaReporte(e.ot, e.reportador, c_str_eid))
        Assert.Equal(e.inicio.AddHours(-0.5), Reporte.f_dat_fechaReporteFin(e.ot, e.reportador, c_str_eid))
        Assert.Equal({"", "seleccioneFecha", "seleccioneFechaMenor"}, {Reporte.f_str_validarFecha(e.inicio, 6), Reporte.f_str_validarFecha(Nothing, 6), Reporte.f_str_validarFecha(Now.AddHours(-1), 2)})
        Dim l_int_consecutivo As Integer = Reporte.f_int_consecutivoReporte(c_str_eid)

        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Assert.True(Reporte.f_int_consecutivoReporte(c_str_eid) > l_int_consecutivo)

        Assert.True(l_obj_reporte.a_int_id > 0)
        Dim l_dtt As DataTable = f_dtt_reportadas(l_obj_reporte.a_int_id)
        Assert.Equal({e.t1, e.t1, e.t2, e.t2}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_usuario"))).ToArray())
        Assert.Equal({e.a1, e.a2, e.a1, e.a2}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_catalogo.actividad"))).ToArray())
        Assert.Equal({4.0, 2.0, 4.0, 2.0}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("duracion"))).ToArray())
        Assert.Equal({e.inicio, e.inicio.AddHours(4), e.inicio, e.inicio.AddHours(4)}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("desde_fh"))).ToArray())
        Assert.Equal({40000.0, 20000.0, 80000.0, 40000.0}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("costo"))).ToArray())
        Assert.True(l_dtt.Rows.Cast(Of DataRow).All(Function(r) CInt(r("id_tipoProgramacion")) = 6 AndAlso r("comentario").ToString = "Cambio de filtros"))
        ' Las horas quedan ejecutadas en los ítems de la OT, y el reporte se nombra por su OT.
        Assert.Equal({8.0, 4.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2))
        Assert.Equal("OT-" & New doc_documento(e.ot, 1).a_int_documento_numero & " ", New ort_reporteTecnico(l_obj_reporte.a_int_id, 1).a_str_reporteTecnico)

        ' Las comprobaciones: la misma franja ya reportada, sin actividades, y la OT cerrada.
        Dim l_obj_otro As New ort_reporteTecnico(1)
        Assert.Equal("cruceEnActividad|" & CInt(l_dtt.Rows(0)("id")), Reporte.f_str_crearReporte(e.ot, l_obj_otro, e.a1 & "@1", False, CStr(e.t1), e.inicio.AddHours(1), 1, "", e.reportador, c_str_eid, c_str_uid, False))
        Assert.Equal("seleccioneActividad", Reporte.f_str_crearReporte(e.ot, l_obj_otro, "", False, CStr(e.t1), e.inicio, 1, "", e.reportador, c_str_eid, c_str_uid, False))
        Assert.Equal("otabierta", Reporte.f_str_crearReporte(Programaciones.f_int_ot(24), l_obj_otro, e.a1 & "@1", False, CStr(e.t1), e.inicio, 1, "", e.reportador, c_str_eid, c_str_uid, False))
        Assert.Equal(0, l_obj_otro.a_int_id)
    End Sub

    <Fact>
    Public Sub REP_2_cambiaLasHorasYElInicioDelReporte()
        Dim e As New escenario
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Dim l_dat_martes As Date = e.inicio.AddDays(1)

        ' De 6 a 9 horas: cada actividad crece en proporción y cada técnico empieza el martes.
        Assert.Equal("", Reporte.f_str_editarReporte(l_obj_reporte, 9, l_dat_martes, True, c_str_eid, c_str_uid, e.reportador, False))
        Assert.Equal({"0@6", "6@3", "0@6", "6@3"}, f_strV_horas(l_obj_reporte.a_int_id, l_dat_martes))
        Assert.Equal({12.0, 6.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2))
        ' Sin permiso para reportar por otros, quien no es técnico del reporte no lo cambia.
        Assert.Equal("noPuedeReportar", Reporte.f_str_editarReporte(l_obj_reporte, 3, l_dat_martes, False, c_str_eid, c_str_uid, e.t1, False))

        ' Por actividades: se reparten 3 horas 1 a 2 y se encadenan desde la primera.
        Assert.Equal("", Reporte.f_str_actualizaReporte(l_obj_reporte.a_int_id, 3, e.a1 & "@1|" & e.a2 & "@2", e.reportador, l_dat_martes, c_str_eid, c_str_uid, False))
        Assert.Equal({"0@1", "1@2", "3@1", "4@2"}, f_strV_horas(l_obj_reporte.a_int_id, l_dat_martes))
        Assert.Equal({2.0, 4.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2))

        ' Con inicio y fin: cada técnico repite los inicios de la OT desde el nuevo inicio.
        Dim l_dat_miercoles As Date = e.inicio.AddDays(2).AddHours(1)
        Assert.Equal("", Reporte.f_str_actualizaReporte(l_obj_reporte.a_int_id, 4, e.a1 & "@1|" & e.a2 & "@1", e.reportador, Date.MinValue, l_dat_miercoles, c_str_eid, c_str_uid, False, False))
        Assert.Equal({"0@2", "2@2", "0@2", "2@2"}, f_strV_horas(l_obj_reporte.a_int_id, l_dat_miercoles))
        Assert.Equal({4.0, 4.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2))
    End Sub

    <Fact>
    Public Sub REP_3_agregaActividadesPausaYQuitaUnaActividad()
        Dim e As New escenario
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Dim l_int_a3 As Integer = Programaciones.f_int_actividad("Limpieza")
        Dim f_obj_programacion As Func(Of Integer, Integer, ort_programacion) = Function(t, a) New ort_programacion(CInt(f_dtt_reportadas(l_obj_reporte.a_int_id).Select("id_usuario=" & t & " and [id_catalogo.actividad]=" & a)(0)("id")), 1)

        ' Una actividad nueva de 2 h cabe en las 6 h de cada técnico: las demás se encogen 6/8.
        Dim l_str_avisos As String = Reporte.f_str_agregarActividades(f_obj_programacion(e.t1, e.a1), l_int_a3 & "@2", False, 0, e.inicio, e.reportador, c_str_eid, c_str_uid)
        Assert.Equal("", l_str_avisos)
        Assert.Equal({"0@3", "3@1.5", "4.5@1.5", "0@3", "3@1.5", "4.5@1.5"}, f_strV_horas(l_obj_reporte.a_int_id, e.inicio))
        Assert.Equal({6.0, 3.0, 3.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2, l_int_a3))

        ' La pausa registra hasta qué hora fue cada actividad: desde el inicio, 8 a 10 y 10 a 11, para todos los técnicos.
        Dim l_dtt_tiempos As New DataTable
        l_dtt_tiempos.Columns.Add("id", GetType(Integer))
        l_dtt_tiempos.Columns.Add("id_catalogoActividad", GetType(Integer))
        l_dtt_tiempos.Columns.Add("hasta_h", GetType(Date))
        l_dtt_tiempos.Columns.Add("cantidad", GetType(Double))
        l_dtt_tiempos.Rows.Add(f_obj_programacion(e.t1, e.a1).a_int_id, e.a1, New Date(1900, 1, 1, 10, 0, 0), 0)
        l_dtt_tiempos.Rows.Add(f_obj_programacion(e.t1, e.a2).a_int_id, e.a2, New Date(1900, 1, 1, 11, 0, 0), 0)
        Assert.Equal("", Reporte.f_str_guardarTiempos(f_obj_programacion(e.t1, e.a1), l_dtt_tiempos, e.inicio, e.reportador, c_str_eid, c_str_uid, False))
        Assert.Equal({"0@2", "2@1", "4.5@1.5", "0@2", "2@1", "4.5@1.5"}, f_strV_horas(l_obj_reporte.a_int_id, e.inicio))
        Assert.Equal({4.0, 2.0, 3.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2, l_int_a3))

        ' Quitar la segunda actividad la borra de todos los técnicos y corre la siguiente a su lugar.
        l_dtt_tiempos = New DataTable
        l_dtt_tiempos.Columns.Add("id", GetType(Integer))
        l_dtt_tiempos.Columns.Add("id_catalogoActividad", GetType(Integer))
        l_dtt_tiempos.Rows.Add(f_obj_programacion(e.t1, e.a1).a_int_id, e.a1)
        l_dtt_tiempos.Rows.Add(f_obj_programacion(e.t1, e.a2).a_int_id, e.a2)
        Assert.Equal("", Reporte.f_str_quitarActividad(f_obj_programacion(e.t1, e.a1), l_dtt_tiempos, 1, e.inicio.AddHours(2), e.reportador, c_str_eid, c_str_uid))
        Assert.Equal({"0@2", "2@1.5", "0@2", "2@1.5"}, f_strV_horas(l_obj_reporte.a_int_id, e.inicio))
        Assert.Equal({4.0, 0.0, 3.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2, l_int_a3))

        ' Alargar una actividad que ya tienen los técnicos suma las horas a sus filas sin fallar.
        Assert.Equal("", Reporte.f_str_agregarActividades(f_obj_programacion(e.t1, e.a1), e.a1 & "@0", True, 2, e.inicio, e.reportador, c_str_eid, c_str_uid))
        Assert.Equal({8.0, 0.0, 3.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2, l_int_a3))
    End Sub

    ''' <summary>Un técnico del reporte que no tiene filas en esta OT recibe la actividad nueva con sus horas, sin nada que encoger.</summary>
    <Fact>
    Public Sub REP_3_elTecnicoSinFilasEnLaOTTomaLasHorasPedidas()
        Dim e As New escenario
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Dim l_int_t3 As Integer = Datos.f_int_usuario("c" & e.marca, 2, 5000)
        Programaciones.f_int_programacion(l_int_t3, Programaciones.f_int_ot(), enu_tipoProgramacion.reportada, e.inicio, 1, 0, e.a1, l_obj_reporte.a_int_id)
        Dim l_int_a3 As Integer = Programaciones.f_int_actividad("Limpieza")
        Dim l_int_prog As Integer = CInt(f_dtt_reportadas(l_obj_reporte.a_int_id).Select("id_usuario=" & e.t1 & " and [id_catalogo.actividad]=" & e.a1)(0)("id"))

        Assert.Equal("", Reporte.f_str_agregarActividades(New ort_programacion(l_int_prog, 1), l_int_a3 & "@2", False, 0, e.inicio, e.reportador, c_str_eid, c_str_uid))
        Assert.Equal(2.0, CDbl(f_dtt_reportadas(l_obj_reporte.a_int_id).Select("id_usuario=" & l_int_t3 & " and [id_catalogo.actividad]=" & l_int_a3)(0)("duracion")))
    End Sub

    <Fact>
    Public Sub REP_4_agregaYQuitaTecnicosDelReporte()
        Dim e As New escenario
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Dim l_int_t3 As Integer = Datos.f_int_usuario("c" & e.marca, 2, 5000)
        Dim l_int_t4 As Integer = Datos.f_int_usuario("d" & e.marca)

        ' El nuevo técnico recibe las actividades del primero, con sus horas y su costo.
        Assert.Equal("", Reporte.f_str_agregarTecnico(CStr(l_int_t3), l_obj_reporte, e.reportador, c_str_eid, c_str_uid))
        Dim l_dtt As DataTable = ort_programacion.f_dttort_programaciones("active=1 and id_reporteTecnico=" & l_obj_reporte.a_int_id & " and id_usuario=" & l_int_t3, "desde_fh", "", c_str_eid)
        Assert.Equal({"0@4", "4@2"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) (CDate(r("desde_fh")) - e.inicio).TotalHours & "@" & CDbl(r("duracion"))).ToArray())
        Assert.Equal({20000.0, 10000.0}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("costo"))).ToArray())
        Assert.Equal({12.0, 6.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2))
        ' Un técnico que ya reportó esa franja en otro reporte no se agrega: vuelve la actividad que se cruza.
        Dim l_int_cruce As Integer = Programaciones.f_int_programacion(l_int_t4, Programaciones.f_int_ot(), enu_tipoProgramacion.reportada, e.inicio.AddHours(1), 1, p_int_reporte:=l_obj_reporte.a_int_id + 100000)
        Assert.Equal(CStr(l_int_cruce), Reporte.f_str_agregarTecnico(CStr(l_int_t4), l_obj_reporte, e.reportador, c_str_eid, c_str_uid))
        Assert.Equal(0, ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & l_obj_reporte.a_int_id & " and id_usuario=" & l_int_t4, "", "id", c_str_eid).Rows.Count)

        ' Quitar un técnico desactiva sus actividades y descuenta sus horas.
        Assert.Equal("", Reporte.f_str_quitarTecnico(e.t2, l_obj_reporte, e.reportador, c_str_eid, c_str_uid))
        Assert.Equal({e.t1, e.t1, l_int_t3, l_int_t3}, f_dtt_reportadas(l_obj_reporte.a_int_id).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_usuario"))).ToArray())
        Assert.Equal({8.0, 4.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2))
        Assert.Equal("reporteSinProgramacion", Reporte.f_str_quitarTecnico(l_int_t4, l_obj_reporte, e.reportador, c_str_eid, c_str_uid))
    End Sub

    <Fact>
    Public Sub REP_5_pasaElReporteAOtraOTDelEquipoOLeQuitaUnaOT()
        Dim e As New escenario
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("C" & e.marca), "S" & e.marca)
        Dim l_int_equipo As Integer = Datos.f_int_equipo(l_int_sucursal, "E" & e.marca)
        Dim l_int_ot1 As Integer = Programaciones.f_int_ot(p_int_idEquipo:=l_int_equipo)
        Dim l_int_ot2 As Integer = Programaciones.f_int_ot(p_int_idEquipo:=l_int_equipo)
        Dim l_int_ot3 As Integer = Programaciones.f_int_ot(p_int_idEquipo:=l_int_equipo)
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte(l_int_ot1)
        ' El mismo reporte suma una hora del técnico A en otra OT.
        Assert.Equal("", Reporte.f_str_crearReporte(l_int_ot2, l_obj_reporte, e.a1 & "@1", False, CStr(e.t1), e.inicio.AddHours(8), 1, "", e.reportador, c_str_eid, c_str_uid, False))
        Assert.Equal({8.0, 4.0}, f_dblV_ejecutado(l_int_ot1, e.a1, e.a2))
        Assert.Equal({1.0}, f_dblV_ejecutado(l_int_ot2, e.a1))

        ' Las OTs del reporte que ya no se pueden editar, con las horas de su último técnico.
        tablas.f_dtt_ejecutarcomando("update doc_documento set id_estadoTipoDocumento=24 where id=" & l_int_ot1)
        Dim l_dtt_ots As New DataTable
        l_dtt_ots.Columns.Add("ot", GetType(Integer))
        l_dtt_ots.Rows.Add(l_int_ot1)
        l_dtt_ots.Rows.Add(l_int_ot2)
        Dim l_dtt As DataTable = Reporte.f_dtt_OTsNOEliminarREPORTE(l_dtt_ots, l_obj_reporte.a_int_id, c_str_eid)
        Assert.Equal({l_int_ot1}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ot"))).ToArray())
        Assert.Equal(6.0, CDbl(l_dtt.Rows(0)("duracion")))
        tablas.f_dtt_ejecutarcomando("update doc_documento set id_estadoTipoDocumento=21 where id=" & l_int_ot1)

        ' Quitar la segunda OT desactiva sus actividades y descuenta sus horas.
        Assert.Equal("", Reporte.f_str_EliminarOTenREporte(l_obj_reporte.a_int_id, l_int_ot2, e.reportador, c_str_eid, c_str_uid, False))
        Assert.Equal(0, f_dtt_reportadas(l_obj_reporte.a_int_id).Rows.Cast(Of DataRow).Count(Function(r) CInt(r("id_documento.ot")) = l_int_ot2))
        Assert.Equal({0.0}, f_dblV_ejecutado(l_int_ot2, e.a1))
        Dim l_fun_textoOT As Func(Of Integer, String) = Function(i) "OT-" & New doc_documento(i, 1).a_int_documento_numero & " "
        Assert.Equal(l_fun_textoOT(l_int_ot1), New ort_reporteTecnico(l_obj_reporte.a_int_id, 1).a_str_reporteTecnico)

        ' Pasar el reporte a otra OT del mismo equipo lleva todas sus actividades y la pone en curso.
        Dim l_int_prog As Integer = CInt(f_dtt_reportadas(l_obj_reporte.a_int_id).Rows(0)("id"))
        Assert.Equal("", Reporte.f_str_editarOTenReporte(l_int_prog, l_int_ot3, e.reportador, c_str_eid, c_str_uid))
        Assert.True(f_dtt_reportadas(l_obj_reporte.a_int_id).Rows.Cast(Of DataRow).All(Function(r) CInt(r("id_documento.ot")) = l_int_ot3))
        Assert.Equal({8.0, 4.0}, f_dblV_ejecutado(l_int_ot3, e.a1, e.a2))
        Assert.Equal(23, New doc_documento(l_int_ot3, 1).a_int_id_estadoTipoDocumento)
        Assert.Equal(l_fun_textoOT(l_int_ot3), New ort_reporteTecnico(l_obj_reporte.a_int_id, 1).a_str_reporteTecnico)
        ' A una OT de otro equipo no se puede pasar.
        Assert.Equal("equipoDistinto", Reporte.f_str_editarOTenReporte(l_int_prog, e.ot, e.reportador, c_str_eid, c_str_uid))
    End Sub

    ''' <summary>Un gasto con dos líneas, ligadas a la OT, asociado al reporte. Devuelve los ids: gasto, líneas y enlaces.</summary>
    Private Shared Function f_intV_gastoDelReporte(ByVal p_obj_reporte As ort_reporteTecnico, ByVal p_int_ot As Integer, Optional ByVal p_int_estado As Integer = 1) As Integer()
        Dim l_obj_gasto As New gas_gasto(1)
        l_obj_gasto.a_int_id_estadoTipoDocumento = p_int_estado
        Assert.Equal("", l_obj_gasto.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_intL As New List(Of Integer) From {l_obj_gasto.a_int_id}
        For i As Integer = 1 To 2
            Dim l_obj_detalle As New gas_detalleGasto(1)
            l_obj_detalle.a_int_id_gasto = l_obj_gasto.a_int_id
            l_obj_detalle.a_dbl_valor = 1000 * i
            Assert.Equal("", l_obj_detalle.f_strInsertar(c_str_uid, c_str_eid))
            l_intL.Add(l_obj_detalle.a_int_id)
        Next
        If p_int_ot > 0 Then
            For i As Integer = 1 To 2
                Dim l_obj_enlace As New gas_documento_ot_detalleGasto(1)
                l_obj_enlace.a_int_id_detalleGasto = l_intL(i)
                l_obj_enlace.a_int_id_documento_ot = p_int_ot
                Assert.Equal("", l_obj_enlace.f_strInsertar(c_str_uid, c_str_eid))
                l_intL.Add(l_obj_enlace.a_int_id)
            Next
        End If
        p_obj_reporte.a_int_id_gasto = l_obj_gasto.a_int_id
        Assert.Equal("", p_obj_reporte.f_strActualizar())
        Return l_intL.ToArray()
    End Function

    <Fact>
    Public Sub REP_6_borraElReporteConSusHorasTrazasYGastos()
        Dim e As New escenario
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Dim l_obj_traza As New equ_trazabilidad(1)
        l_obj_traza.a_int_id_reporteTecnico = l_obj_reporte.a_int_id
        l_obj_traza.a_int_id_documento = e.ot
        Assert.Equal("", l_obj_traza.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_atributo As New equ_equipoAtributo(1)
        l_obj_atributo.a_int_id_reporteTecnico = l_obj_reporte.a_int_id
        Assert.Equal("", l_obj_atributo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_intV_gasto() As Integer = f_intV_gastoDelReporte(l_obj_reporte, e.ot)

        Assert.Equal("", Reporte.f_str_eliminarReporteTecnico(l_obj_reporte.a_int_id, e.reportador, c_str_eid))
        Assert.Equal(0, f_dtt_reportadas(l_obj_reporte.a_int_id).Rows.Count)
        Assert.Equal({0.0, 0.0}, f_dblV_ejecutado(e.ot, e.a1, e.a2))
        Assert.False(New ort_reporteTecnico(l_obj_reporte.a_int_id, 1).a_bol_active)
        Assert.False(New equ_trazabilidad(l_obj_traza.a_int_id, 1).a_bol_active)
        Assert.False(New equ_equipoAtributo(l_obj_atributo.a_int_id, 1).a_bol_active)
        Assert.False(New gas_gasto(l_intV_gasto(0), 1).a_bol_active)
        Assert.True({New gas_detalleGasto(l_intV_gasto(1), 1).a_bol_active, New gas_detalleGasto(l_intV_gasto(2), 1).a_bol_active,
                     New gas_documento_ot_detalleGasto(l_intV_gasto(3), 1).a_bol_active, New gas_documento_ot_detalleGasto(l_intV_gasto(4), 1).a_bol_active}.All(Function(b) Not b))
    End Sub

    ''' <summary>Dos reportes del mes sobre la OT, uno en festivo: al borrar ese, el soporte de cada técnico guarda las horas ordinarias del otro.</summary>
    <Fact>
    Public Sub REP_6_alBorrarElReporteFestivoQuedanLasHorasOrdinariasDelOtro()
        Dim e As New escenario
        Datos.s_config("documentos", "usarSoporteItem", "1")
        Try
            e.f_obj_reporte()
            e.inicio = New Date(2024, 3, 25, 8, 0, 0)
            tablas.f_dtt_ejecutarcomando("insert into gen_diaFestivo (eid, diaFestivo, fecha_ff) values ('01', 'Festivo', '2024-03-25')")
            Dim l_obj_festivo As ort_reporteTecnico = e.f_obj_reporte()

            Assert.Equal("", Reporte.f_str_eliminarReporteTecnico(l_obj_festivo.a_int_id, e.reportador, c_str_eid))
            Dim l_dtt As DataTable = doc_soporteItemDocumento.f_dttdoc_soporteItemDocumentos("doc_itemdocumento_id_documento=" & e.ot & " and id_usuario=" & e.t1, "doc_itemdocumento_id_catalogo", "duracionEjecutada, horasFestivas, horasOrdinales", c_str_eid)
            Assert.Equal({"4@0@4", "2@0@2"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r(0)) & "@" & CDbl(r(1)) & "@" & CDbl(r(2))).ToArray())
        Finally
            Datos.s_config("documentos", "usarSoporteItem", "0")
        End Try
    End Sub

    ''' <summary>Un equipo de un catálogo que maneja horómetro, con lecturas de 100 h el 1 y de 200 h el 10 de marzo de 2024.</summary>
    Private Shared Function f_obj_equipoConHorometro(ByVal p_str_marca As String) As equ_equipo
        Dim l_obj_catalogo As New cat_catalogo_equipo(1)
        l_obj_catalogo.a_bol_manejaHorometro = True
        Assert.Equal("", l_obj_catalogo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_equipo As New equ_equipo(Datos.f_int_equipo(Datos.f_int_sucursal(Datos.f_int_tercero("C" & p_str_marca), "S" & p_str_marca), "E" & p_str_marca, 200), 1)
        l_obj_equipo.a_int_id_catalogo_equipo = l_obj_catalogo.a_int_id
        Assert.Equal("", l_obj_equipo.f_strActualizar())
        For Each l_par In {Tuple.Create(100.0, New Date(2024, 3, 1)), Tuple.Create(200.0, New Date(2024, 3, 10))}
            Dim l_obj_traza As New equ_trazabilidad(1)
            l_obj_traza.a_int_id_equipo = l_obj_equipo.a_int_id
            l_obj_traza.a_int_id_tipoTrazabilidad = 7
            l_obj_traza.a_dbl_horometro = l_par.Item1
            l_obj_traza.a_dat_fecha_ff = l_par.Item2
            Assert.Equal("", l_obj_traza.f_strInsertar(c_str_uid, c_str_eid))
        Next
        Return l_obj_equipo
    End Function

    <Fact>
    Public Sub REP_7_registraElHorometroDelEquipoEnElReporte()
        Dim e As New escenario
        Dim l_obj_equipo As equ_equipo = f_obj_equipoConHorometro(e.marca)
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Dim l_obj_prog As New ort_programacion(CInt(f_dtt_reportadas(l_obj_reporte.a_int_id).Rows(0)("id")), 1)

        ' Una lectura entre las dos que ya tiene queda trazada con el reporte y la OT, sin bajar el horómetro actual.
        Assert.Equal("", Reporte.f_str_registraHorometro(l_obj_prog, l_obj_equipo.a_int_id, 150, e.inicio, e.reportador, c_str_eid, c_str_uid))
        Dim l_dtt As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_reporteTecnico=" & l_obj_reporte.a_int_id, "", "", c_str_eid)
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal({"7", "horometroEnReporteTecnico", CStr(e.ot), "150"}, {l_dtt.Rows(0)("id_tipoTrazabilidad").ToString, l_dtt.Rows(0)("trazabilidad").ToString, l_dtt.Rows(0)("id_documento").ToString, l_dtt.Rows(0)("horometro").ToString})
        Assert.Equal(200.0, New equ_equipo(l_obj_equipo.a_int_id, 1).a_dbl_horometroActual)

        ' Una lectura mayor sube el horómetro y, con estado, cambia el del equipo.
        Assert.Equal("", Reporte.f_str_registraHorometro(l_obj_prog, l_obj_equipo.a_int_id, 260, e.inicio.AddDays(10), e.reportador, c_str_eid, c_str_uid, 3))
        Dim l_obj_cargado As New equ_equipo(l_obj_equipo.a_int_id, 1)
        Assert.Equal({260.0, 3.0}, {l_obj_cargado.a_dbl_horometroActual, CDbl(l_obj_cargado.a_int_id_estadoEquipo)})
        Assert.Equal(e.inicio.AddDays(10), l_obj_cargado.a_dat_ultimaLectura_fh)

        ' Lecturas que no cuadran con las fechas no se guardan.
        Assert.Equal("horometroInvalido", Reporte.f_str_registraHorometro(l_obj_prog, l_obj_equipo.a_int_id, 250, e.inicio, e.reportador, c_str_eid, c_str_uid))
        Assert.Equal("fechaInvalidaParaHorometro", Reporte.f_str_registraHorometro(l_obj_prog, l_obj_equipo.a_int_id, 300, Now.AddDays(1), e.reportador, c_str_eid, c_str_uid))
        Assert.Equal(2, equ_trazabilidad.f_dttequ_trazabilidades("id_reporteTecnico=" & l_obj_reporte.a_int_id, "", "", c_str_eid).Rows.Count)
    End Sub

    <Fact>
    Public Sub REP_8_registraLasFallasHalladasEnElReporteWebYMovil()
        Dim e As New escenario
        Dim l_obj_equipo As equ_equipo = f_obj_equipoConHorometro(e.marca)
        Dim l_obj_ciclo As New equ_cicloHorometro(1)
        l_obj_ciclo.a_int_id_equipo = l_obj_equipo.a_int_id
        Assert.Equal("", l_obj_ciclo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_ot As Integer = Programaciones.f_int_ot(p_int_idEquipo:=l_obj_equipo.a_int_id)
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte(l_int_ot)
        Dim l_obj_prog As New ort_programacion(CInt(f_dtt_reportadas(l_obj_reporte.a_int_id).Rows(0)("id")), e.reportador)
        Dim l_intV_fallas() As Integer = Enumerable.Range(1, 3).Select(Function(i)
                                                                          Dim l_obj As New equ_falla(1)
                                                                          Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
                                                                          Return l_obj.a_int_id
                                                                      End Function).ToArray()
        Dim f_dtt_trazas As Func(Of DataTable) = Function() equ_trazabilidad.f_dttequ_trazabilidades("active=1 and id_reporteTecnico=" & l_obj_reporte.a_int_id, "id", "id, id_evento, dis_evento_id_falla as falla, id_documento, fecha_ff, horometro, id_cicloHorometro", c_str_eid)

        ' Cada falla nueva es un evento del equipo con su traza en el reporte.
        Assert.Equal("", Reporte.f_str_guardarFallas({l_intV_fallas(0), l_intV_fallas(1)}, l_obj_prog, Nothing))
        Dim l_dtt As DataTable = f_dtt_trazas()
        Assert.Equal({l_intV_fallas(0), l_intV_fallas(1)}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("falla"))).ToArray())
        Assert.True(l_dtt.Rows.Cast(Of DataRow).All(Function(r) CInt(r("id_documento")) = l_int_ot AndAlso CDate(r("fecha_ff")) = e.inicio AndAlso CDbl(r("horometro")) = 200 AndAlso CInt(r("id_cicloHorometro")) = l_obj_ciclo.a_int_id))

        ' Sin la segunda falla se desactiva su evento; con una tercera, se agrega.
        Dim l_dtt_eventos As New DataTable
        l_dtt_eventos.Columns.Add("id_evento", GetType(Integer))
        l_dtt_eventos.Columns.Add("id", GetType(Integer))
        For Each l_dtr As DataRow In l_dtt.Rows
            l_dtt_eventos.Rows.Add(l_dtr("id_evento"), l_dtr("id"))
        Next
        Assert.Equal("", Reporte.f_str_guardarFallas({l_intV_fallas(0)}, l_obj_prog, l_dtt_eventos))
        Assert.False(New dis_evento(CInt(l_dtt.Rows(1)("id_evento")), 1).a_bol_active)
        l_dtt_eventos.Rows.RemoveAt(1)
        Assert.Equal("", Reporte.f_str_guardarFallas({l_intV_fallas(0), l_intV_fallas(2)}, l_obj_prog, l_dtt_eventos))
        Assert.Equal({l_intV_fallas(0), l_intV_fallas(2)}, f_dtt_trazas().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("falla"))).ToArray())

        ' Con tantas fallas como eventos, cambiar la tercera por la segunda desactiva una y guarda la otra.
        l_dtt_eventos.Clear()
        For Each l_dtr As DataRow In f_dtt_trazas().Rows
            l_dtt_eventos.Rows.Add(l_dtr("id_evento"), l_dtr("id"))
        Next
        Assert.Equal("", Reporte.f_str_guardarFallas({l_intV_fallas(0), l_intV_fallas(1)}, l_obj_prog, l_dtt_eventos))
        Assert.Equal({l_intV_fallas(0), l_intV_fallas(1)}, f_dtt_trazas().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("falla"))).ToArray())

        ' Desde el móvil: cada fila devuelve su id de traza junto al id del móvil.
        Dim l_dtt_movil As New DataTable
        For Each l_str As String In {"id_ot", "id_equipo", "id_falla", "id_reportetecnico", "idmob"}
            l_dtt_movil.Columns.Add(l_str, GetType(Integer))
        Next
        l_dtt_movil.Columns.Add("fecha_ff", GetType(Date))
        l_dtt_movil.Rows.Add(l_int_ot, l_obj_equipo.a_int_id, l_intV_fallas(1), l_obj_reporte.a_int_id, 71, e.inicio.AddHours(1))
        l_dtt_movil.Rows.Add(l_int_ot, l_obj_equipo.a_int_id, l_intV_fallas(2), l_obj_reporte.a_int_id, 72, e.inicio.AddHours(2))
        Dim l_dts As DataSet = Reporte.f_dts_guardarFallas(l_dtt_movil, e.reportador)
        Dim l_dtt_codigos As DataTable = l_dts.Tables("reportefallas")
        Assert.Equal({"71", "72"}, l_dtt_codigos.Rows.Cast(Of DataRow).Select(Function(r) r("idmob").ToString).ToArray())
        Assert.True(l_dtt_codigos.Rows.Cast(Of DataRow).All(Function(r) r("mensaje").ToString = ""))
        Dim l_obj_traza As New equ_trazabilidad(CInt(l_dtt_codigos.Rows(1)("idsamm")), 1)
        Assert.Equal({l_obj_reporte.a_int_id, l_int_ot, l_intV_fallas(2)}, {l_obj_traza.a_int_id_reporteTecnico, l_obj_traza.a_int_id_documento, New dis_evento(l_obj_traza.a_int_id_evento, 1).a_int_id_falla})
        Assert.Equal(e.inicio.AddHours(2), l_obj_traza.a_dat_fecha_ff)
    End Sub

    <Fact>
    Public Sub REP_9_ligaYDesligaLosGastosDelReporteASusOTs()
        Dim e As New escenario
        Dim l_int_ot2 As Integer = Programaciones.f_int_ot()
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Assert.Equal("", Reporte.f_str_crearReporte(l_int_ot2, l_obj_reporte, e.a1 & "@1", False, CStr(e.t1), e.inicio.AddHours(8), 1, "", e.reportador, c_str_eid, c_str_uid, False))
        Dim l_intV_gasto() As Integer = f_intV_gastoDelReporte(l_obj_reporte, 0)
        Dim f_strV_enlaces As Func(Of String()) = Function() gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("active=1 and id_detalleGasto in (" & l_intV_gasto(1) & "," & l_intV_gasto(2) & ")", "id_detalleGasto, [id_documento.ot]", "id_detalleGasto, [id_documento.ot]", c_str_eid) _
            .Rows.Cast(Of DataRow).Select(Function(r) (CInt(r("id_detalleGasto")) - l_intV_gasto(1)) & "@" & If(CInt(r("id_documento.ot")) = e.ot, 1, 2)).ToArray()

        ' Cada línea del gasto queda ligada a cada OT del reporte; al quitar una OT se desligan de ella.
        Assert.Equal("", Reporte.f_str_asignarOtDetallegastoenReporte(l_obj_reporte.a_int_id, e.reportador, c_str_eid, c_str_uid))
        Assert.Equal({"0@1", "0@2", "1@1", "1@2"}, f_strV_enlaces().OrderBy(Function(s) s).ToArray())
        Assert.Equal("", Reporte.f_str_eliminarOtDetallegastoenReporte(l_obj_reporte.a_int_id, l_int_ot2, e.reportador, c_str_eid, c_str_uid))
        Assert.Equal({"0@1", "1@1"}, f_strV_enlaces().OrderBy(Function(s) s).ToArray())

        ' El gasto del reporte se puede quitar mientras no esté cerrado.
        Assert.True(New Reporte().f_bol_eliminarReporteGasto(l_obj_reporte.a_int_id, e.reportador, c_str_eid))
        tablas.f_dtt_ejecutarcomando("update gas_gasto set id_estadoTipoDocumento=4 where id=" & l_intV_gasto(0))
        Assert.False(New Reporte().f_bol_eliminarReporteGasto(l_obj_reporte.a_int_id, e.reportador, c_str_eid))
    End Sub

    <Fact>
    Public Sub REP_10_elReporteSePuedeEditarHastaFirmarOCerrarSuOT()
        Dim e As New escenario
        Dim l_obj_reporte As ort_reporteTecnico = e.f_obj_reporte()
        Dim l_int_rep As Integer = l_obj_reporte.a_int_id
        Assert.True(Reporte.f_bol_puedereportar(l_int_rep, e.reportador, c_str_eid))

        ' Firmado ya no se edita, salvo que no se mire la firma; con la OT cerrada, tampoco.
        tablas.f_dtt_ejecutarcomando("insert into gen_firma (eid, uid, active, firma, idObjeto, tabla) values ('01', 'lic_1', 1, 'firma', " & l_int_rep & ", 'ort_reporteTecnico')")
        Assert.Equal({False, True}, {Reporte.f_bol_puedereportar(l_int_rep, e.reportador, c_str_eid), Reporte.f_bol_puedereportar(l_int_rep, e.reportador, c_str_eid, False)})
        tablas.f_dtt_ejecutarcomando("update doc_documento set id_estadoTipoDocumento=24 where id=" & e.ot)
        Assert.False(Reporte.f_bol_puedereportar(l_int_rep, e.reportador, c_str_eid, False))

        ' Con varias OTs solo lo impide una cerrada o cancelada.
        Dim l_int_ot2 As Integer = Programaciones.f_int_ot(23)
        Dim l_obj_otro As New ort_reporteTecnico(1)
        Assert.Equal("", Reporte.f_str_crearReporte(l_int_ot2, l_obj_otro, e.a1 & "@1", False, CStr(e.t1), e.inicio.AddDays(1), 1, "", e.reportador, c_str_eid, c_str_uid, False))
        Dim l_int_ot3 As Integer = Programaciones.f_int_ot(21)
        Assert.Equal("", Reporte.f_str_crearReporte(l_int_ot3, l_obj_otro, e.a1 & "@1", False, CStr(e.t1), e.inicio.AddDays(1).AddHours(2), 1, "", e.reportador, c_str_eid, c_str_uid, False))
        Assert.True(Reporte.f_bol_puedereportar(l_obj_otro.a_int_id, e.reportador, c_str_eid))
        tablas.f_dtt_ejecutarcomando("update doc_documento set id_estadoTipoDocumento=25 where id=" & l_int_ot3)
        Assert.False(Reporte.f_bol_puedereportar(l_obj_otro.a_int_id, e.reportador, c_str_eid))

        ' El formato del reporte firmado.
        Dim l_int_formato As Integer = CInt(rep_reporte.f_dttrep_reportes("reporte_codigo='formatos/reporteTecnico'", "id", "id", c_str_eid).Rows(0)("id"))
        Assert.Equal(l_int_formato, Reporte.f_int_idFormatoFirmado(l_int_rep, c_str_eid))
    End Sub

End Class
