Imports sellario

''' <summary>
''' Equipos: movimientos, horómetros, variables, producción, hoja de vida, listas de chequeo y
''' catálogo (MOV, HOR, VAR, PRO, EQU, CHK, CAT).
''' </summary>
Public Class Equipos

    Private Const c_int_usuario As Integer = 1
    Private Shared ReadOnly s_dat_base As Date = Today.AddDays(-20).AddHours(8)

#Region "Ayudas"
    ''' <summary>Deja el subtipo de documento con su estado inicial en el flujo (si no lo tiene).</summary>
    Private Shared Sub s_flujo(ByVal p_int_subtipo As Integer, ByVal p_int_estado As Integer)
        tablas.f_dtt_ejecutarcomando("insert into [doc_estadoTipoDocumento_subtipoDocumento] (eid, active, id_subtipoDocumento, id_estadoTipoDocumento) " &
                                     "select '01', 1, " & p_int_subtipo & ", " & p_int_estado & " from dual where not exists (select 1 from [doc_estadoTipoDocumento_subtipoDocumento] " &
                                     "where active = 1 and id_subtipoDocumento = " & p_int_subtipo & " and id_estadoTipoDocumento = " & p_int_estado & ")")
    End Sub

    ''' <summary>Un modelo de equipo (cat_catalogo.equipo) con su nombre.</summary>
    Private Shared Function f_int_modelo(ByVal p_str_nombre As String, ByVal p_bol_manejaHorometro As Boolean, Optional ByVal p_int_subtipo As Integer = 1) As Integer
        Dim l_obj As New cat_catalogo_equipo(c_int_usuario)
        l_obj.a_bol_manejaHorometro = p_bol_manejaHorometro
        l_obj.a_str_catalogo_equipo = p_str_nombre
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("update cat_catalogo set catalogo = '" & p_str_nombre & "', id_tipoCatalogo = 1, id_subTipoCatalogo = " & p_int_subtipo & " where id = " & l_obj.a_int_id)
        Return l_obj.a_int_id
    End Function

    ''' <summary>Un equipo del modelo en la sucursal, montado en p_int_idPadre si se da.</summary>
    Private Shared Function f_int_equipo(ByVal p_int_idSucursal As Integer, ByVal p_str_serial As String, ByVal p_dbl_horometro As Double,
                                         ByVal p_int_idModelo As Integer, Optional ByVal p_int_idPadre As Integer = 0) As Integer
        Dim l_int_id As Integer = Datos.f_int_equipo(p_int_idSucursal, p_str_serial, p_dbl_horometro)
        Dim l_obj As New equ_equipo(l_int_id, c_int_usuario)
        l_obj.a_int_id_catalogo_equipo = p_int_idModelo
        l_obj.a_int_id_equipo = p_int_idPadre
        Assert.Equal("", l_obj.f_strActualizar())
        Return l_int_id
    End Function

    Private Shared Function f_dtt_trazas(ByVal p_int_idEquipo As Integer, Optional ByVal p_str_filtro As String = "1=1") As DataTable
        Return equ_trazabilidad.f_dttequ_trazabilidades("active=1 and id_equipo=" & p_int_idEquipo & " and (" & p_str_filtro & ")", "fecha_ff, id", "", "01")
    End Function
#End Region

#Region "Movimientos"
    <Fact>
    Public Sub MOV_1_instalaUnEquipoConSusComponentesYLoTrasladaConEntrada()
        Dim l_str_marca As String = Datos.f_str_marca()
        s_flujo(enu_subTipoDocumento.salidaTaller, 61)
        s_flujo(enu_subTipoDocumento.entrada, 51)
        Dim l_int_idSucursalOrigen As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Bodega " & l_str_marca)
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_idSucursalCliente As Integer = Datos.f_int_sucursal(l_int_idCliente, "Planta " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Compresor " & l_str_marca, True)
        Dim l_int_idModeloComponente As Integer = f_int_modelo("Motor " & l_str_marca, False, enu_subTipoCatalogo.Componentes)
        Dim l_int_idEquipo As Integer = f_int_equipo(l_int_idSucursalOrigen, "E" & l_str_marca, 100, l_int_idModelo)
        Dim l_int_idComponente1 As Integer = f_int_equipo(l_int_idSucursalOrigen, "C1" & l_str_marca, 0, l_int_idModeloComponente, l_int_idEquipo)
        Dim l_int_idComponente2 As Integer = f_int_equipo(l_int_idSucursalOrigen, "C2" & l_str_marca, 0, l_int_idModeloComponente, l_int_idComponente1)
        Dim l_dat_fecha As Date = s_dat_base.AddDays(1)

        ' Instalación en el cliente: un reporte de salida, el equipo y sus componentes en la planta.
        Assert.Equal("", Equipo.f_str_registrarInstalacionOTraslado(New equ_equipo(l_int_idEquipo, c_int_usuario), l_int_idCliente, l_int_idSucursalCliente, 0,
                                                                     l_dat_fecha, "Instalación " & l_str_marca, c_int_usuario, 150, Datos.c_str_uid, Datos.c_str_eid, True))
        Dim l_dtt_rs As DataTable = doc_documento_salida.f_dttdoc_documento_salidas("asunto='Instalación " & l_str_marca & "'", "", "id, id_subtipoDocumento, id_estadoTipoDocumento, id_tercero_cliente, id_sucursal", "01")
        Assert.Equal(1, l_dtt_rs.Rows.Count)
        Assert.Equal(15, CInt(l_dtt_rs.Rows(0)("id_subtipoDocumento")))
        Assert.Equal(61, CInt(l_dtt_rs.Rows(0)("id_estadoTipoDocumento")))
        Assert.Equal(l_int_idSucursalCliente, CInt(l_dtt_rs.Rows(0)("id_sucursal")))
        Dim l_obj_equipo As New equ_equipo(l_int_idEquipo, c_int_usuario)
        Assert.Equal(l_int_idSucursalCliente, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(l_int_idCliente, l_obj_equipo.a_int_id_tercero)
        Assert.Equal(150.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(1, f_dtt_trazas(l_int_idEquipo, "id_tipoTrazabilidad=4 and id_documento=" & CInt(l_dtt_rs.Rows(0)("id"))).Rows.Count)
        For Each l_int_id As Integer In {l_int_idComponente1, l_int_idComponente2}
            Dim l_obj_componente As New equ_equipo(l_int_id, c_int_usuario)
            Assert.Equal(l_int_idSucursalCliente, l_obj_componente.a_int_id_sucursal)
            ' El componente se desmonta y se vuelve a montar en su padre en la nueva sucursal.
            Dim l_dtt As DataTable = f_dtt_trazas(l_int_id, "id_tipoTrazabilidad in (4,5)")
            Assert.Equal("5,4", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id_tipoTrazabilidad").ToString)))
            Assert.Equal(l_obj_componente.a_int_id_equipo, CInt(l_dtt.Rows(1)("id_equipo_padre")))
            Assert.Equal(l_int_idSucursalCliente, CInt(l_dtt.Rows(1)("id_sucursal")))
        Next

        ' Traslado con registro a una sucursal de la empresa propia: una entrada.
        Dim l_obj_propia As New ter_tercero(Datos.f_int_tercero("Propia " & l_str_marca), c_int_usuario)
        l_obj_propia.a_bol_esEmpresaPropia = True
        Assert.Equal("", l_obj_propia.f_strActualizar())
        Dim l_int_idSucursalPropia As Integer = Datos.f_int_sucursal(l_obj_propia.a_int_id, "Taller " & l_str_marca)
        Assert.Equal("", Equipo.f_str_registrarInstalacionOTraslado(New equ_equipo(l_int_idEquipo, c_int_usuario), l_obj_propia.a_int_id, l_int_idSucursalPropia, 0,
                                                                     l_dat_fecha.AddDays(2), "Regreso " & l_str_marca, c_int_usuario, 0, Datos.c_str_uid, Datos.c_str_eid, False, True))
        Dim l_dtt_en As DataTable = doc_documento_entrada.f_dttdoc_documento_entradas("asunto='Regreso " & l_str_marca & "'", "", "id, id_subtipoDocumento", "01")
        Assert.Equal(6, CInt(l_dtt_en.Rows(0)("id_subtipoDocumento")))
        Assert.Equal(l_int_idSucursalPropia, New equ_equipo(l_int_idComponente2, c_int_usuario).a_int_id_sucursal)

        ' Una lectura con fecha futura: el movimiento se registra pero la lectura no.
        Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_registrarInstalacionOTraslado(New equ_equipo(l_int_idEquipo, c_int_usuario), l_int_idCliente, l_int_idSucursalCliente, 0,
                                                                     Now.AddDays(1), "Futuro " & l_str_marca, c_int_usuario, 300, Datos.c_str_uid, Datos.c_str_eid))
        Assert.Equal(l_int_idSucursalCliente, New equ_equipo(l_int_idEquipo, c_int_usuario).a_int_id_sucursal)
        Assert.Equal(0, f_dtt_trazas(l_int_idEquipo, "id_tipoTrazabilidad=0 and horometro=300").Rows.Count)
    End Sub
    <Fact>
    Public Sub MOV_2_montaCambiaDePadreYDesmontaComponentes()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idTercero As Integer = Datos.f_int_tercero("Dueño " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idTercero, "Patio " & l_str_marca)
        Dim l_int_idTercero2 As Integer = Datos.f_int_tercero("Otro " & l_str_marca)
        Dim l_int_idSucursal2 As Integer = Datos.f_int_sucursal(l_int_idTercero2, "Obra " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Camión " & l_str_marca, True)
        Dim l_int_idModeloComponente As Integer = f_int_modelo("Llanta " & l_str_marca, False, enu_subTipoCatalogo.Componentes)
        Dim l_int_idPadre As Integer = f_int_equipo(l_int_idSucursal, "P" & l_str_marca, 500, l_int_idModelo)
        Dim l_int_idPadre2 As Integer = f_int_equipo(l_int_idSucursal2, "Q" & l_str_marca, 50, l_int_idModelo)
        Dim l_int_idComponente1 As Integer = f_int_equipo(l_int_idSucursal, "L1" & l_str_marca, 0, l_int_idModeloComponente)
        Dim l_int_idComponente2 As Integer = f_int_equipo(l_int_idSucursal, "L2" & l_str_marca, 0, l_int_idModeloComponente)
        Dim l_obj_sistema As New cat_sistema(c_int_usuario)
        l_obj_sistema.a_str_sistema = "Rodaje " & l_str_marca
        Assert.Equal("", l_obj_sistema.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into cat_posicion (eid, id_equipo, posicion) values ('01', " & l_int_idModeloComponente & ", 'Delantera " & l_str_marca & "')")

        Assert.Equal("", Equipo.f_str_validarMontaje(l_int_idComponente1, l_int_idPadre, "01"))
        Assert.Equal("", Equipo.f_str_equipoAptoMontar(l_int_idComponente1, "01"))
        Dim l_dat_fecha As Date = s_dat_base
        Assert.Equal("", Equipo.f_str_registrarMontaje(New equ_equipo(l_int_idComponente1, c_int_usuario), l_int_idPadre, l_obj_sistema.a_int_id, 0, l_int_idTercero, l_int_idSucursal,
                                                       l_dat_fecha, "Montaje", c_int_usuario, 480, 7))
        Assert.Equal("", Equipo.f_str_registrarMontaje(New equ_equipo(l_int_idComponente2, c_int_usuario), l_int_idPadre, l_obj_sistema.a_int_id, 0, l_int_idTercero, l_int_idSucursal,
                                                       l_dat_fecha, "Montaje", c_int_usuario, 490))
        Dim l_obj_componente As New equ_equipo(l_int_idComponente1, c_int_usuario)
        Assert.Equal(l_int_idPadre, l_obj_componente.a_int_id_equipo)
        Assert.Equal(l_obj_sistema.a_int_id, l_obj_componente.a_int_id_sistema)
        Dim l_dtt_montaje As DataTable = f_dtt_trazas(l_int_idComponente1, "id_tipoTrazabilidad=4")
        Assert.Equal(l_int_idPadre, CInt(l_dtt_montaje.Rows(0)("id_equipo_padre")))
        Assert.Equal(7, CInt(l_dtt_montaje.Rows(0)("id_posicion")))

        ' Montar el padre bajo su componente cerraría un ciclo; el componente ya está montado.
        Assert.Equal("equipoEnMontaje", Equipo.f_str_validarMontaje(l_int_idPadre, l_int_idComponente1, "01"))
        Assert.Equal("equipoEnMontaje", Equipo.f_str_equipoAptoMontar(l_int_idComponente1, "01"))

        ' Los componentes del padre con las horas desde el montaje y la posición del modelo.
        Dim l_dtt_sub As DataTable = Equipo.f_dtt_subEquipos(l_int_idPadre, "01")
        Assert.Equal(2, l_dtt_sub.Rows.Count)
        Dim l_dtr_sub As DataRow = l_dtt_sub.Select("id=" & l_int_idComponente1)(0)
        Assert.Equal("Rodaje " & l_str_marca, l_dtr_sub("sistema"))
        Assert.Equal(20.0, CDbl(l_dtr_sub("horometro")))
        Assert.Equal("Delantera " & l_str_marca, l_dtr_sub("posicion"))
        Dim l_dtt_arbol As DataTable = Equipo.f_dtt_componentesEquipos(l_int_idPadre, 0, "id,equipo")
        Assert.Equal("0,1,1", String.Join(",", l_dtt_arbol.Rows.Cast(Of DataRow).Select(Function(r) r("nivel").ToString)))

        ' Al pasar a otro equipo el componente toma su dueño y su sucursal.
        Assert.Equal("", Equipo.f_str_registrarMovimientoHaciaEquipo(New equ_equipo(l_int_idComponente1, c_int_usuario), l_int_idPadre2, 0, 0, l_dat_fecha.AddDays(1), "Cambio", c_int_usuario))
        l_obj_componente = New equ_equipo(l_int_idComponente1, c_int_usuario)
        Assert.Equal(l_int_idPadre2, l_obj_componente.a_int_id_equipo)
        Assert.Equal(l_int_idSucursal2, l_obj_componente.a_int_id_sucursal)
        Assert.Equal(l_int_idTercero2, l_obj_componente.a_int_id_tercero)
        Dim l_dtt_cambio As DataTable = f_dtt_trazas(l_int_idComponente1, "fecha_ff>" & Idae.f_str_fechaBD_hora(l_dat_fecha))
        Assert.Equal("5:" & l_int_idPadre & ",4:" & l_int_idPadre2, String.Join(",", l_dtt_cambio.Rows.Cast(Of DataRow).Select(Function(r) r("id_tipoTrazabilidad").ToString & ":" & r("id_equipo_padre").ToString)))

        ' El desmontaje deja la traza del padre del que sale.
        Assert.Equal("", Equipo.f_str_registrarDesmontaje(New equ_equipo(l_int_idComponente2, c_int_usuario), 0, l_dat_fecha.AddDays(2), "Desmontaje", c_int_usuario, 495))
        Dim l_dtt_desmontaje As DataTable = f_dtt_trazas(l_int_idComponente2, "id_tipoTrazabilidad=5")
        Assert.Equal(l_int_idPadre, CInt(l_dtt_desmontaje.Rows(0)("id_equipo_padre")))
        Assert.Equal(495.0, CDbl(l_dtt_desmontaje.Rows(0)("horometro")))
    End Sub

    <Fact>
    Public Sub MOV_3_enviaASoporteYDevuelve()
        Dim l_str_marca As String = Datos.f_str_marca()
        s_flujo(enu_subTipoDocumento.salidaTaller, 61)
        s_flujo(enu_subTipoDocumento.entradaTaller, 51)
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idCliente, "Mina " & l_str_marca)
        Dim l_int_idSoporte As Integer = Datos.f_int_tercero("Soporte " & l_str_marca)
        Dim l_int_idSucursalSoporte As Integer = Datos.f_int_sucursal(l_int_idSoporte, "Taller " & l_str_marca)
        Dim l_int_idEquipo As Integer = f_int_equipo(l_int_idSucursal, "S" & l_str_marca, 100, f_int_modelo("Grúa " & l_str_marca, True))
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_idEquipo
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))

        ' Una fecha futura no deja enviar: nada se escribe.
        Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_generarSoporte(Now.AddDays(1), 120, l_int_idEquipo, l_int_idSucursalSoporte, l_int_idSoporte, l_obj_ot.a_int_id,
                                                                               Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Assert.Equal(-1, Equipo.f_int_equipoEnSoporte(l_int_idEquipo, "01"))

        Assert.Equal("", Equipo.f_str_generarSoporte(Now.AddHours(-2), 120, l_int_idEquipo, l_int_idSucursalSoporte, l_int_idSoporte, l_obj_ot.a_int_id,
                                                     Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Dim l_int_idSalida As Integer = Equipo.f_int_equipoEnSoporte(l_int_idEquipo, "01")
        Dim l_obj_salida As New doc_documento_salida(l_int_idSalida, c_int_usuario)
        Assert.Equal(15, l_obj_salida.a_int_id_subtipoDocumento)
        Assert.Equal(l_obj_ot.a_int_id, l_obj_salida.a_int_id_documento)
        Assert.Equal(l_int_idSucursal, l_obj_salida.a_int_id_sucursal)
        Dim l_obj_equipo As New equ_equipo(l_int_idEquipo, c_int_usuario)
        Assert.Equal(l_int_idSucursalSoporte, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(120.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(1, f_dtt_trazas(l_int_idEquipo, "esSoporte=1 and id_tipoTrazabilidad=8 and id_documento=" & l_int_idSalida).Rows.Count)
        Assert.Equal("equipoEnSoporte", Equipo.f_str_equipoAptoMontar(l_int_idEquipo, "01"))

        ' La devolución no puede ser anterior a la salida.
        Dim l_int_idEntrada As Integer = 0
        Assert.Equal("fechaInvalida", Equipo.f_str_devolverSoporte(Now.AddDays(-1), 130, l_int_idEquipo, l_int_idEntrada, Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Assert.Equal(0, l_int_idEntrada)
        Assert.Equal("", Equipo.f_str_devolverSoporte(Now, 130, l_int_idEquipo, l_int_idEntrada, Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Dim l_obj_entrada As New doc_documento_entrada(l_int_idEntrada, c_int_usuario)
        Assert.Equal(14, l_obj_entrada.a_int_id_subtipoDocumento)
        Assert.Equal(l_int_idSalida, l_obj_entrada.a_int_id_documento)
        l_obj_equipo = New equ_equipo(l_int_idEquipo, c_int_usuario)
        Assert.Equal(l_int_idSucursal, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(l_int_idCliente, l_obj_equipo.a_int_id_tercero)
        Assert.Equal(130.0, l_obj_equipo.a_dbl_horometroActual)
    End Sub

    <Fact>
    Public Sub MOV_4_historialDeMovimientosYQuienTieneElEquipo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_intV_terceros() As Integer = {Datos.f_int_tercero("A " & l_str_marca), Datos.f_int_tercero("B " & l_str_marca)}
        Dim l_intV_sucursales() As Integer = {Datos.f_int_sucursal(l_intV_terceros(0), "SA " & l_str_marca), Datos.f_int_sucursal(l_intV_terceros(1), "SB " & l_str_marca)}
        Dim l_int_idModelo As Integer = f_int_modelo("Bomba " & l_str_marca, False)
        Dim l_int_idEquipo1 As Integer = f_int_equipo(l_intV_sucursales(0), "M1" & l_str_marca, 0, l_int_idModelo)
        Dim l_int_idEquipo2 As Integer = f_int_equipo(l_intV_sucursales(0), "M2" & l_str_marca, 0, l_int_idModelo)
        ' El equipo 1 va de A a B y vuelve a A; el 2 va de A a B.
        Dim l_intV_destinos() As Integer = {0, 1, 0}
        For i As Integer = 0 To 2
            Assert.Equal("", Equipo.f_str_registrarMovimientoHaciaSucursal(New equ_equipo(l_int_idEquipo1, c_int_usuario), l_intV_terceros(l_intV_destinos(i)), l_intV_sucursales(l_intV_destinos(i)), 0,
                                                                            s_dat_base.AddDays(i * 5), "", c_int_usuario))
        Next
        For i As Integer = 0 To 1
            Assert.Equal("", Equipo.f_str_registrarMovimientoHaciaSucursal(New equ_equipo(l_int_idEquipo2, c_int_usuario), l_intV_terceros(i), l_intV_sucursales(i), 0,
                                                                            s_dat_base.AddDays(i * 3), "", c_int_usuario))
        Next

        Dim l_dtt As DataTable = Equipo.f_dtt_movimientoEquipo(l_int_idEquipo1)
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.EndsWith("SA " & l_str_marca, l_dtt.Rows(0)("origen").ToString)
        Assert.EndsWith("SB " & l_str_marca, l_dtt.Rows(0)("destino").ToString)
        Assert.Equal("5", l_dtt.Rows(0)("dias"))
        Assert.EndsWith("SA " & l_str_marca, l_dtt.Rows(1)("destino").ToString)
        Dim l_dtt_equipos As New DataTable
        l_dtt_equipos.Columns.Add("id_ObjImagen", GetType(Integer))
        l_dtt_equipos.Rows.Add(l_int_idEquipo1)
        l_dtt_equipos.Rows.Add(l_int_idEquipo2)
        l_dtt = Equipo.f_dtt_movimientoEquipo(l_dtt_equipos)
        Assert.Equal(3, l_dtt.Rows.Count)
        Assert.Equal("3", l_dtt.Select("id_=" & l_int_idEquipo2)(0)("dias"))

        ' Quién lo tiene: el préstamo de la última traza y el equipo en que está montado.
        Assert.Equal(0, Equipo.f_int_idPrestamo(l_int_idEquipo1, "01"))
        Assert.Equal(0, Equipo.f_int_idEquipoEnMontaje(l_int_idEquipo1, "01"))
        Dim l_obj_prestamo As New equ_prestamo(c_int_usuario)
        l_obj_prestamo.a_dat_fechaPrestamo_ff = s_dat_base.AddDays(12)
        Assert.Equal("", l_obj_prestamo.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_traza As New equ_trazabilidad(c_int_usuario)
        l_obj_traza.a_int_id_equipo = l_int_idEquipo1
        l_obj_traza.a_int_id_prestamo = l_obj_prestamo.a_int_id
        l_obj_traza.a_dat_fecha_ff = s_dat_base.AddDays(12)
        Assert.Equal("", l_obj_traza.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Assert.Equal(l_obj_prestamo.a_int_id, Equipo.f_int_idPrestamo(l_int_idEquipo1, "01"))
        Assert.Equal("equipoEnPrestamo", Equipo.f_str_equipoAptoMontar(l_int_idEquipo1, "01"))
        Assert.Equal("", Equipo.f_str_registrarMontaje(New equ_equipo(l_int_idEquipo2, c_int_usuario), l_int_idEquipo1, 0, 0, l_intV_terceros(1), l_intV_sucursales(1), s_dat_base.AddDays(13), "", c_int_usuario))
        Assert.Equal(l_int_idEquipo1, Equipo.f_int_idEquipoEnMontaje(l_int_idEquipo2, "01"))
    End Sub
#End Region

End Class
