Imports sellario

''' <summary>
''' Alquileres y préstamos (ALQ-1 … ALQ-13, PRE-1, PRE-2): cada trabajo por las entradas de
''' Alquiler y de doc_Alquiler cuando las dos existen.
''' </summary>
Public Class Alquileres

    Private Const c_int_usuario As Integer = 1
    Private Const c_str_uid As String = Datos.c_str_uid
    Private Const c_str_eid As String = Datos.c_str_eid

#Region "Datos"
    ''' <summary>Un cliente con una sucursal; devuelve la sucursal y deja el cliente en p_int_tercero.</summary>
    Private Shared Function f_int_cliente(ByVal p_str_marca As String, ByRef p_int_tercero As Integer) As Integer
        p_int_tercero = Datos.f_int_tercero("Cliente " & p_str_marca)
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(p_int_tercero, "Sucursal " & p_str_marca)
        tablas.f_dtt_ejecutarcomando("update ter_sucursal set direccion='Calle " & p_str_marca & "', telefono='555', contacto='Ana' where id=" & l_int_sucursal)
        Return l_int_sucursal
    End Function

    ''' <summary>Un documento de alquiler (subtipo ALQ, estado NUE) del cliente.</summary>
    Private Shared Function f_obj_alquiler(ByVal p_int_tercero As Integer, ByVal p_str_marca As String, Optional ByVal p_bol_mesVencido As Boolean = False) As doc_documento_alquiler
        Dim l_obj As New doc_documento_alquiler(c_int_usuario)
        With l_obj
            .a_int_id_subtipoDocumento = 16
            .a_int_id_estadoTipoDocumento = 91
            .a_int_id_tercero_cliente = p_int_tercero
            .a_int_id_moneda = 1
            .a_str_prefijo = "ALQ"
            .a_str_documento = "Alquiler " & p_str_marca
            .a_str_documento_alquiler = "Alquiler " & p_str_marca
            .a_dat_fecha_fh = New Date(2025, 1, 10)
            .a_dat_fechaSugerida_fh = New Date(2025, 1, 10)
            .a_bol_mesVencido = p_bol_mesVencido
        End With
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj
    End Function

    ''' <summary>Una línea del alquiler para el equipo, despachada en la fecha dada (1900: sin despachar).</summary>
    Private Shared Function f_int_linea(ByVal p_int_alquiler As Integer, ByVal p_int_equipo As Integer, ByVal p_dbl_valor As Double, ByVal p_dat_despacho As Date,
                                        Optional ByVal p_int_estado As Integer = 2, Optional ByVal p_int_sucursal As Integer = 0) As Integer
        Dim l_obj As New equ_detalleAlquiler(c_int_usuario)
        With l_obj
            .a_int_id_documento_alquiler = p_int_alquiler
            .a_int_id_equipo = p_int_equipo
            .a_int_id_sucursal = p_int_sucursal
            .a_dbl_valorPeriodo = p_dbl_valor
            .a_dat_fechaDespacho_ff = p_dat_despacho
            .a_int_estadoalquiler = p_int_estado
            .a_str_detalleAlquiler_codigo = CType(p_int_estado, enu_estadosAlquiler).ToString
        End With
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    Private Shared Function f_dtt(ByVal p_str_sql As String) As DataTable
        Return tablas.f_dtt_ejecutarcomando(p_str_sql)
    End Function

    Private Shared Function f_obj_valor(ByVal p_str_sql As String) As Object
        Return tablas.f_dtt_ejecutarcomando(p_str_sql).Rows(0)(0)
    End Function

    ''' <summary>Los ids de las filas de la tabla con id mayor que p_int_desde que cumplen el filtro.</summary>
    Private Shared Function f_intV_ids(ByVal p_str_tabla As String, ByVal p_int_desde As Integer, ByVal p_str_filtro As String) As Integer()
        Return f_dtt("select id from " & p_str_tabla & " where id>" & p_int_desde & " and " & p_str_filtro & " order by id").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
    End Function

    Private Shared Function f_int_ultimo(ByVal p_str_tabla As String) As Integer
        Return CInt(f_obj_valor("select ifnull(max(id),0) from " & p_str_tabla))
    End Function
#End Region

#Region "ALQ-2 a ALQ-4: pagos"
    ''' <summary>Un alquiler con dos líneas despachadas (100 y 250) y una sin despachar (50).</summary>
    Private Shared Function f_int_alquilerConLineas(ByVal p_str_marca As String) As Integer
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(p_str_marca, l_int_tercero)
        Dim l_int_alquiler As Integer = f_obj_alquiler(l_int_tercero, p_str_marca).a_int_id
        f_int_linea(l_int_alquiler, Datos.f_int_equipo(l_int_sucursal, "A" & p_str_marca), 100, New Date(2025, 1, 5))
        f_int_linea(l_int_alquiler, Datos.f_int_equipo(l_int_sucursal, "B" & p_str_marca), 250, New Date(2025, 1, 6))
        f_int_linea(l_int_alquiler, Datos.f_int_equipo(l_int_sucursal, "C" & p_str_marca), 50, New Date(1900, 1, 1), 1)
        ' Alquiler (la clase anterior) busca las líneas por id_Alquiler.
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set id_Alquiler=" & l_int_alquiler & " where `id_documento.alquiler`=" & l_int_alquiler)
        Return l_int_alquiler
    End Function

    <Fact>
    Public Sub ALQ_2_generaLosPagosConUnaLineaPorEquipoDespachado()
        Dim l_int_alquiler As Integer = f_int_alquilerConLineas(Datos.f_str_marca())
        Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_int_id = l_int_alquiler}
        Dim l_int_desde As Integer = f_int_ultimo("equ_pagoAlquiler")

        Assert.Equal("", doc_Alquiler.f_str_generarPagos(l_obj_alquiler, 3, New Date(2025, 1, 31), 2, c_str_eid, c_str_uid, c_int_usuario))

        Dim l_dtt As DataTable = f_dtt("select id, fechaEsperadaPago_ff, valorPorCobrar from equ_pagoAlquiler where id>" & l_int_desde & " and `id_documento.alquiler`=" & l_int_alquiler & " order by fechaEsperadaPago_ff")
        Assert.Equal({New Date(2025, 1, 31), New Date(2025, 3, 31), New Date(2025, 5, 31)}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("fechaEsperadaPago_ff"))).ToArray())
        For Each l_dtr As DataRow In l_dtt.Rows
            Assert.Equal(350.0, CDbl(l_dtr("valorPorCobrar")))
            Assert.Equal(2, CInt(f_obj_valor("select count(*) from equ_detallePagoAlquiler where id_pagoAlquiler=" & l_dtr("id"))))
        Next

        ' Sin líneas con valor no hay pagos.
        Dim l_obj_vacio As New equ_alquiler(c_int_usuario) With {.a_int_id = f_obj_alquiler(Datos.f_int_tercero("V" & Datos.f_str_marca()), "vacio").a_int_id}
        f_int_linea(l_obj_vacio.a_int_id, 0, 0, New Date(2025, 1, 5))
        Assert.Equal("errorGuardar", doc_Alquiler.f_str_generarPagos(l_obj_vacio, 2, Now, 1, c_str_eid, c_str_uid, c_int_usuario))
        Assert.Empty(f_intV_ids("equ_pagoAlquiler", l_int_desde, "`id_documento.alquiler`=" & l_obj_vacio.a_int_id))
    End Sub

    <Fact>
    Public Sub ALQ_2_generaLosPagosDelAlquilerDeEquipos()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_int_id_tercero = l_int_tercero, .a_int_id_sucursal = l_int_sucursal, .a_str_alquiler = l_str_marca}
        Assert.Equal("", l_obj_alquiler.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_desde As Integer = f_int_ultimo("equ_pagoAlquiler")
        For Each l_dbl_valor As Double In {120.0, 80.0}
            Dim l_int_linea As Integer = f_int_linea(0, Datos.f_int_equipo(l_int_sucursal, l_dbl_valor & l_str_marca), l_dbl_valor, New Date(2025, 2, 1))
            tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set id_Alquiler=" & l_obj_alquiler.a_int_id & ", horometro=10 where id=" & l_int_linea)
        Next

        Assert.Equal("", Alquiler.f_str_generarPagos(l_obj_alquiler, 2, New Date(2025, 2, 15), 1, c_str_eid, c_str_uid, c_int_usuario))

        Dim l_dtt As DataTable = f_dtt("select p.fechaEsperadaPago_ff, p.valorPorCobrar, (select sum(d.horometro) from equ_detallePagoAlquiler d where d.id_pagoAlquiler=p.id) as horas from equ_pagoAlquiler p where p.id>" & l_int_desde & " and p.`id_documento.alquiler`=" & l_obj_alquiler.a_int_id & " order by 1")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(New Date(2025, 3, 15), CDate(l_dtt.Rows(1)("fechaEsperadaPago_ff")))
        Assert.Equal(200.0, CDbl(l_dtt.Rows(1)("valorPorCobrar")))
        Assert.Equal(20.0, CDbl(l_dtt.Rows(0)("horas")))
    End Sub

    ''' <summary>Un pago del alquiler sin líneas, con el total dado.</summary>
    Private Shared Function f_obj_pago(ByVal p_int_alquiler As Integer, ByVal p_dbl_valor As Double) As equ_pagoAlquiler
        Dim l_obj As New equ_pagoAlquiler(c_int_usuario) With {.a_int_id_documento_alquiler = p_int_alquiler, .a_dbl_valorPorCobrar = p_dbl_valor, .a_dat_fechaEsperadaPago_ff = New Date(2025, 4, 1)}
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj
    End Function

    Private Shared Function f_dbl_totalPago(ByVal p_int_pago As Integer) As Double
        Return CDbl(f_obj_valor("select valorPorCobrar from equ_pagoAlquiler where id=" & p_int_pago))
    End Function

    Private Shared Function f_dblV_lineas(ByVal p_int_pago As Integer) As Double()
        Return f_dtt("select valor from equ_detallePagoAlquiler where id_pagoAlquiler=" & p_int_pago & " order by id").Rows.Cast(Of DataRow).Select(Function(r) CDbl(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub ALQ_3_ajustaLasLineasDeUnPagoEnLasDosClases()
        Dim l_int_alquiler As Integer = f_int_alquilerConLineas(Datos.f_str_marca())
        For Each l_bol_doc As Boolean In {True, False}
            ' Rehacer las líneas de un pago vacío desde las líneas despachadas.
            Dim l_obj_pago As equ_pagoAlquiler = f_obj_pago(l_int_alquiler, 999)
            Assert.Equal("", If(l_bol_doc, doc_Alquiler.f_str_crearDetalles(l_obj_pago, c_str_eid, c_str_uid, c_int_usuario), Alquiler.f_str_crearDetalles(l_obj_pago, c_str_eid, c_str_uid, c_int_usuario)))
            Assert.Equal({100.0, 250.0}, f_dblV_lineas(l_obj_pago.a_int_id))
            Assert.Equal(350.0, f_dbl_totalPago(l_obj_pago.a_int_id))

            ' Editar las líneas: el pago toma su suma.
            Dim l_dtt As DataTable = equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("id_pagoalquiler=" & l_obj_pago.a_int_id, "id", "id,valor,horometro", c_str_eid)
            l_dtt.Rows(0)("valor") = 300 : l_dtt.Rows(0)("horometro") = 45
            Assert.Equal("", If(l_bol_doc, doc_Alquiler.f_str_actualizarDetallePagoAlquiler(l_dtt, c_str_eid, c_str_uid, c_int_usuario), Alquiler.f_str_actualizarDetallePagoAlquiler(l_dtt, c_str_eid, c_str_uid, c_int_usuario)))
            Assert.Equal(550.0, f_dbl_totalPago(l_obj_pago.a_int_id))
            Assert.Equal(45.0, CDbl(f_obj_valor("select horometro from equ_detallePagoAlquiler where id=" & l_dtt.Rows(0)("id"))))

            ' Repartir un total nuevo en proporción al anterior, y por partes iguales sin anterior.
            l_obj_pago = New equ_pagoAlquiler(l_obj_pago.a_int_id, c_int_usuario) With {.a_dbl_valorPorCobrar = 1100}
            Assert.Equal("", If(l_bol_doc, doc_Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 550, c_str_eid, c_str_uid, c_int_usuario), Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 550, c_str_eid, c_str_uid, c_int_usuario)))
            Assert.Equal({600.0, 500.0}, f_dblV_lineas(l_obj_pago.a_int_id))
            l_obj_pago.a_dbl_valorPorCobrar = 90
            Assert.Equal("", If(l_bol_doc, doc_Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 0, c_str_eid, c_str_uid, c_int_usuario), Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 0, c_str_eid, c_str_uid, c_int_usuario)))
            Assert.Equal({45.0, 45.0}, f_dblV_lineas(l_obj_pago.a_int_id))
            Assert.Equal(90.0, f_dbl_totalPago(l_obj_pago.a_int_id))
        Next
    End Sub

    <Fact>
    Public Sub ALQ_3_refrescaLosTotalesDeLosPagosSinFacturar()
        Dim l_int_alquiler As Integer = f_int_alquilerConLineas(Datos.f_str_marca())
        Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_int_id = l_int_alquiler}
        Dim l_int_desde As Integer = f_int_ultimo("equ_pagoAlquiler")
        Assert.Equal("", doc_Alquiler.f_str_generarPagos(l_obj_alquiler, 2, New Date(2025, 1, 31), 1, c_str_eid, c_str_uid, c_int_usuario))
        Dim l_intV_pagos As Integer() = f_intV_ids("equ_pagoAlquiler", l_int_desde, "`id_documento.alquiler`=" & l_int_alquiler)
        ' Las líneas cambian por fuera; el primer pago ya está facturado.
        tablas.f_dtt_ejecutarcomando("update equ_detallePagoAlquiler set valor=valor+10 where id_pagoAlquiler in (" & String.Join(",", l_intV_pagos) & ")")
        tablas.f_dtt_ejecutarcomando("update equ_pagoAlquiler set fecha_factura_ff='2025-02-01', id_alquiler=" & l_int_alquiler & " where id=" & l_intV_pagos(0))

        Assert.Equal("", doc_Alquiler.f_str_actualizarGeneracionPagos(l_int_alquiler, c_str_eid, c_str_uid, c_int_usuario))
        Assert.Equal(350.0, f_dbl_totalPago(l_intV_pagos(0)))
        Assert.Equal(370.0, f_dbl_totalPago(l_intV_pagos(1)))

        ' Alquiler filtra los pagos por id_alquiler.
        tablas.f_dtt_ejecutarcomando("update equ_pagoAlquiler set fecha_factura_ff='1900-01-01' where id=" & l_intV_pagos(0))
        Assert.Equal("", Alquiler.f_str_actualizarGeneracionPagos(l_int_alquiler, c_str_eid, c_str_uid, c_int_usuario))
        Assert.Equal(370.0, f_dbl_totalPago(l_intV_pagos(0)))
    End Sub

    <Fact>
    Public Sub ALQ_4_eliminaUnPagoYSusLineas()
        Dim l_int_alquiler As Integer = f_int_alquilerConLineas(Datos.f_str_marca())
        Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_int_id = l_int_alquiler}
        Dim l_int_desde As Integer = f_int_ultimo("equ_pagoAlquiler")
        Assert.Equal("", doc_Alquiler.f_str_generarPagos(l_obj_alquiler, 2, New Date(2025, 1, 31), 1, c_str_eid, c_str_uid, c_int_usuario))
        Dim l_intV_pagos As Integer() = f_intV_ids("equ_pagoAlquiler", l_int_desde, "`id_documento.alquiler`=" & l_int_alquiler)

        Assert.Equal("", Alquiler.f_str_eliminarPago(l_intV_pagos(0), c_str_eid, c_str_uid, c_int_usuario))
        Assert.Equal("", doc_Alquiler.f_str_eliminarPago(l_intV_pagos(1), c_str_eid, c_str_uid, c_int_usuario))

        Assert.Equal(0, CInt(f_obj_valor("select count(*) from equ_pagoAlquiler where active=1 and `id_documento.alquiler`=" & l_int_alquiler)))
        Assert.Equal(0, CInt(f_obj_valor("select count(*) from equ_detallePagoAlquiler where active=1 and id_pagoAlquiler in (" & String.Join(",", l_intV_pagos) & ")")))
        Assert.Equal(4, CInt(f_obj_valor("select count(*) from equ_detallePagoAlquiler where active=0 and id_pagoAlquiler in (" & String.Join(",", l_intV_pagos) & ")")))
    End Sub
#End Region

End Class
