Imports sellario

''' <summary>
''' Alquileres y préstamos (ALQ-1 … ALQ-13, PRE-1, PRE-2): cada trabajo por las entradas de
''' Alquiler y de doc_Alquiler cuando las dos existen.
''' </summary>
Public Class Alquileres

    ''' <summary>El usuario que trabaja (perfil 2), uno para todas las pruebas de la clase.</summary>
    Private Shared ReadOnly s_lzy_usuario As New Lazy(Of Integer)(Function() Datos.f_int_usuario("alquileres" & Datos.f_str_marca()))

    Private Shared ReadOnly Property c_int_usuario As Integer
        Get
            Return s_lzy_usuario.Value
        End Get
    End Property
    Private Const c_str_uid As String = Datos.c_str_uid
    Private Const c_str_eid As String = Datos.c_str_eid

    ''' <summary>Las páginas corren en español de Colombia (fechas dd/MM/yyyy).</summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
    End Sub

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
            .a_int_id_tercero = New ter_sucursal(p_int_sucursal, c_int_usuario).a_int_id_tercero
            .a_dbl_valorPeriodo = p_dbl_valor
            .a_dat_fechaDespacho_ff = p_dat_despacho
            .a_int_estadoalquiler = p_int_estado
            .a_str_detalleAlquiler_codigo = CType(p_int_estado, enu_estadosAlquiler).ToString
        End With
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Los parámetros generales que el cambio de estado de un documento lee siempre.</summary>
    Private Shared Sub s_configCambioEstado()
        Datos.s_config("documentos", "devolverElementosOT", "0")
        Datos.s_config("otros", "correoCertificado", "0")
    End Sub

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

#Region "ALQ-1: alquiler desde una cotización aprobada"
    ''' <summary>El estado inicial de un subtipo (doc_estadoTipoDocumento_subtipoDocumento), si no lo tiene ya.</summary>
    Private Shared Sub s_estadoInicial(ByVal p_int_subtipo As Integer, ByVal p_int_estado As Integer)
        tablas.f_dtt_ejecutarcomando("insert into doc_estadoTipoDocumento_subtipoDocumento (eid, id_subtipoDocumento, id_estadoTipoDocumento, active) select '01', " & p_int_subtipo & ", " & p_int_estado &
                                     ", 1 from dual where not exists (select 1 from doc_estadoTipoDocumento_subtipoDocumento where active=1 and id_subtipoDocumento=" & p_int_subtipo & ")")
    End Sub

    ''' <summary>Un flujo de documentos que copia ítems, atributos y comentarios.</summary>
    Private Shared Sub s_flujo(ByVal p_int_subtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_int_subtipoDestino As Integer, Optional ByVal p_int_estadoResultado As Integer = 0)
        tablas.f_dtt_ejecutarcomando("insert into doc_flujoDocumento (eid, active, id_subtipoDocumento_origen, id_estadoTipoDocumento_origen, id_subTipoDocumento_destino, id_estadoTipoDocumento_resultado, replicarItems, replicarItemsActividades, replicarAtributos, replicarcomentario) " &
                                     "select '01', 1, " & p_int_subtipoOrigen & ", " & p_int_estadoOrigen & ", " & p_int_subtipoDestino & ", " & p_int_estadoResultado & ", 1, 1, 1, 1 from dual where not exists (select 1 from doc_flujoDocumento where id_subtipoDocumento_origen=" &
                                     p_int_subtipoOrigen & " and id_estadoTipoDocumento_origen=" & p_int_estadoOrigen & " and id_subTipoDocumento_destino=" & p_int_subtipoDestino & ")")
    End Sub

    ''' <summary>Un ítem de catálogo que mueve inventario.</summary>
    Private Shared Function f_int_catalogo(ByVal p_str_nombre As String, ByVal p_dbl_precio As Double, Optional ByVal p_int_periodoAlquiler As Integer = 0) As Integer
        Dim l_obj_tipo As New cat_tipoCatalogo(c_int_usuario) With {.a_bol_afectaInventario = True}
        Assert.Equal("", l_obj_tipo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj As New cat_catalogo_otro(c_int_usuario) With {.a_str_catalogo = p_str_nombre, .a_dbl_precioVenta = p_dbl_precio, .a_int_id_tipoCatalogo = l_obj_tipo.a_int_id, .a_int_periodoAlquiler = p_int_periodoAlquiler}
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    Private Shared Function f_int_item(ByVal p_int_documento As Integer, ByVal p_int_catalogo As Integer, ByVal p_dbl_cantidad As Double, ByVal p_dbl_valor As Double) As Integer
        Dim l_obj As New doc_itemDocumento(c_int_usuario)
        With l_obj
            .a_int_id_documento = p_int_documento
            .a_int_id_catalogo = p_int_catalogo
            .a_str_itemDocumento = "Item " & p_int_catalogo
            .a_dbl_cantidadPlaneado = p_dbl_cantidad
            .a_dbl_valorUnitarioPlaneado = p_dbl_valor
            .a_dbl_subtotalPlaneado = p_dbl_cantidad * p_dbl_valor
            .a_dbl_totalPlaneado = p_dbl_cantidad * p_dbl_valor
            .a_bol_afectoInventario = True
            .a_bol_costear = True
        End With
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una cotización aprobada del cliente con dos líneas (2 x 100 y 1 x 300), un atributo y un comentario.</summary>
    Private Shared Function f_obj_cotizacion(ByVal p_str_marca As String, ByVal p_int_tercero As Integer, ByVal p_int_sucursal As Integer, ByVal p_int_atributo As Integer) As doc_documento_cotizacion
        Dim l_obj As New doc_documento_cotizacion(c_int_usuario)
        With l_obj
            .a_int_id_subtipoDocumento = 4
            .a_int_id_tipodocumento = 4
            .a_int_id_estadoTipoDocumento = 42
            .a_int_id_tercero_cliente = p_int_tercero
            .a_int_id_sucursal = p_int_sucursal
            .a_int_id_moneda = 1
            .a_int_id_prioridadDocumento = CInt(f_obj_valor("select id from doc_prioridadDocumento where prioridadDocumento_codigo='MEDIA'"))
            .a_int_id_usuario_asesor = 7
            .a_str_prefijo = "COT"
            .a_str_documento = "Cot " & p_str_marca
            .a_str_notas = "Notas " & p_str_marca
            .a_str_contacto = "Contacto " & p_str_marca
            .a_dat_fecha_fh = Now
            .a_dbl_totalPlaneado = 500
            .a_dbl_descuentoPlaneado = 50
        End With
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        f_int_item(l_obj.a_int_id, f_int_catalogo("Andamio " & p_str_marca, 100), 2, 100)
        f_int_item(l_obj.a_int_id, f_int_catalogo("Grua " & p_str_marca, 300), 1, 300)
        tablas.f_dtt_ejecutarcomando("insert into doc_documentoAtributo (eid, active, id_documento, id_atributo, documentoAtributo) values ('01', 1, " & l_obj.a_int_id & ", " & p_int_atributo & ", 'obra " & p_str_marca & "')")
        Dim l_obj_comentario As New doc_documentoComentario(c_int_usuario) With {.a_int_id_documento = l_obj.a_int_id, .a_str_comentario = "Entregar en obra", .a_bol_recordar = True, .a_dat_fechaOriginal = Now}
        Assert.Equal("", l_obj_comentario.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj
    End Function

    ''' <summary>Un atributo (no variable) que los subtipos dados llevan.</summary>
    Private Shared Function f_int_atributo(ByVal p_str_marca As String, ByVal ParamArray p_intV_subtipos() As Integer) As Integer
        Dim l_int_atributo As Integer = CInt(f_obj_valor("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Obra " & p_str_marca & "', 0); select last_insert_id()"))
        For Each l_int_subtipo As Integer In p_intV_subtipos
            tablas.f_dtt_ejecutarcomando("insert into doc_subtipoDocumento_atributo (eid, active, id_subtipoDocumento, id_atributo) values ('01', 1, " & l_int_subtipo & ", " & l_int_atributo & ")")
        Next
        Return l_int_atributo
    End Function

    <Fact>
    Public Sub ALQ_1_creaElAlquilerDesdeLaCotizacionAprobada()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        s_flujo(4, 42, 16)
        Dim l_obj_cot As doc_documento_cotizacion = f_obj_cotizacion(l_str_marca, l_int_tercero, l_int_sucursal, f_int_atributo(l_str_marca, 16))
        Dim l_int_prioridad As Integer = CInt(f_obj_valor("select id from doc_prioridadDocumento where prioridadDocumento_codigo='ALTA'"))

        Dim l_str_id As String = Alquiler.f_str_crearAlquiler("0", "5", 42, New Date(2025, 3, 1), 16, 1, l_obj_cot.a_int_id, c_int_usuario, c_str_eid, c_str_uid, l_obj_cot, l_int_prioridad, True, True, "Aprobada por el cliente")

        Dim l_obj_alquiler As New doc_documento_alquiler(CInt(l_str_id), c_int_usuario)
        Assert.Equal(16, l_obj_alquiler.a_int_id_subtipoDocumento)
        Assert.Equal(91, l_obj_alquiler.a_int_id_estadoTipoDocumento)
        Assert.Equal(l_obj_cot.a_int_id, l_obj_alquiler.a_int_id_documento)
        Assert.Equal(l_int_tercero, l_obj_alquiler.a_int_id_tercero_cliente)
        Assert.Equal("Cot " & l_str_marca, l_obj_alquiler.a_str_documento_alquiler)
        Assert.Equal("Notas " & l_str_marca, l_obj_alquiler.a_str_observaciones)
        Assert.True(l_obj_alquiler.a_bol_mesVencido)
        Assert.Equal(New Date(2025, 3, 1), l_obj_alquiler.a_dat_fechaSugerida_fh)
        Assert.Equal(1, CInt(f_obj_valor("select count(*) from doc_documento_estadoTipoDocumento where id_documento=" & l_str_id & " and id_estadoTipoDocumento=91")))
        ' Las líneas, el atributo y el comentario de la cotización; el comentario de aprobación.
        Assert.Equal(500.0, l_obj_alquiler.a_dbl_totalPlaneado)
        Assert.Equal(2, CInt(f_obj_valor("select count(*) from doc_itemDocumento where active=1 and id_itemDocumento>0 and id_documento=" & l_str_id)))
        Assert.Equal("obra " & l_str_marca, f_obj_valor("select min(documentoAtributo) from doc_documentoAtributo where id_documento=" & l_str_id))
        Assert.Equal(1, CInt(f_obj_valor("select count(*) from doc_documentoComentario where comentario='Aprobada por el cliente' and id_documento=" & l_str_id)))
        ' La cotización queda en el estado dado con su total neto de descuento.
        Dim l_obj_cotGuardada As New doc_documento_cotizacion(l_obj_cot.a_int_id, c_int_usuario)
        Assert.Equal(42, l_obj_cotGuardada.a_int_id_estadoTipoDocumento)
        Assert.Equal(450.0, l_obj_cotGuardada.a_dbl_totalPlaneado)
        ' Sin preliquidación.
        Assert.Equal(0, CInt(f_obj_valor("select count(*) from doc_documento where id_documento=" & l_str_id)))

        ' Un subtipo de alquiler que no existe no crea nada.
        Assert.Equal("", Alquiler.f_str_crearAlquiler("0", "5", 42, Now, 99999, 1, l_obj_cot.a_int_id, c_int_usuario, c_str_eid, c_str_uid, l_obj_cot, l_int_prioridad, False))
        Assert.Equal(1, CInt(f_obj_valor("select count(*) from doc_documento where id_documento=" & l_obj_cot.a_int_id)))
    End Sub

    <Fact>
    Public Sub ALQ_1_creaElAlquilerConSuPreliquidacionDeMesAnticipado()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        s_flujo(4, 42, 16)
        s_flujo(16, 91, 5)
        s_estadoInicial(5, 41)
        Dim l_obj_cot As doc_documento_cotizacion = f_obj_cotizacion(l_str_marca, l_int_tercero, l_int_sucursal, f_int_atributo(l_str_marca, 16, 5))

        Dim l_str_id As String = Alquiler.f_str_crearAlquiler("1", "5", 42, New Date(2025, 3, 1), 16, 2, l_obj_cot.a_int_id, c_int_usuario, c_str_eid, c_str_uid, l_obj_cot, 0, False)

        Assert.False(New doc_documento_alquiler(CInt(l_str_id), c_int_usuario).a_bol_mesVencido)
        Dim l_dtt As DataTable = doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("id_documento=" & l_str_id, "", "id", c_str_eid)
        Assert.Equal(1, l_dtt.Rows.Count)
        Dim l_obj_pre As New doc_documento_cotizacion(CInt(l_dtt.Rows(0)("id")), c_int_usuario)
        Assert.Equal(5, l_obj_pre.a_int_id_subtipoDocumento)
        Assert.Equal(41, l_obj_pre.a_int_id_estadoTipoDocumento)
        Assert.Equal(l_int_sucursal, l_obj_pre.a_int_id_sucursal)
        Assert.Equal(7, l_obj_pre.a_int_id_usuario_asesor)
        Assert.Equal("Cot " & l_str_marca, l_obj_pre.a_str_documento_cotizacion)
        ' Las líneas y el atributo vienen del alquiler.
        Assert.Equal(2, CInt(f_obj_valor("select count(*) from doc_itemDocumento i join doc_itemDocumento a on a.id=i.id_itemDocumento where i.active=1 and i.id_documento=" & l_obj_pre.a_int_id & " and a.id_documento=" & l_str_id)))
        ' ejf_creaPreliDeAlquiler: la preliquidación cobra ya lo planeado del primer periodo.
        Assert.Equal(500.0, l_obj_pre.a_dbl_totalPlaneado)
        Assert.Equal(500.0, l_obj_pre.a_dbl_total)
        Assert.Equal(3.0, CDbl(f_obj_valor("select sum(cantidadEjecutado) from doc_itemDocumento where active=1 and id_documento=" & l_obj_pre.a_int_id)))
        Assert.Equal("obra " & l_str_marca, f_obj_valor("select min(documentoAtributo) from doc_documentoAtributo where id_documento=" & l_obj_pre.a_int_id))
        Assert.Equal(1, CInt(f_obj_valor("select count(*) from doc_documento_estadoTipoDocumento where id_documento=" & l_obj_pre.a_int_id & " and id_estadoTipoDocumento=41")))
    End Sub
#End Region

#Region "ALQ-5: reservar y quitar la reserva"
    ''' <summary>Un modelo de equipo (con o sin horómetro) y un equipo de ese modelo en la sucursal.</summary>
    Private Shared Function f_int_equipoModelo(ByVal p_int_sucursal As Integer, ByVal p_str_serial As String, ByVal p_dbl_horometro As Double, Optional ByVal p_bol_horometro As Boolean = True, Optional ByVal p_int_padre As Integer = 0) As Integer
        Dim l_obj_modelo As New cat_catalogo_equipo(c_int_usuario) With {.a_bol_manejaHorometro = p_bol_horometro, .a_str_catalogo_equipo = "Modelo " & p_str_serial}
        Assert.Equal("", l_obj_modelo.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_equipo As Integer = Datos.f_int_equipo(p_int_sucursal, p_str_serial, p_dbl_horometro)
        tablas.f_dtt_ejecutarcomando("update equ_equipo set `id_catalogo.equipo`=" & l_obj_modelo.a_int_id & ", id_equipo=" & p_int_padre & ", ultimaLectura_fh='2024-01-01' where id=" & l_int_equipo)
        Return l_int_equipo
    End Function

    ''' <summary>Una OT (NUE) del equipo bajo el documento dado.</summary>
    Private Shared Function f_int_ot(ByVal p_int_equipo As Integer, ByVal p_int_padre As Integer, ByVal p_int_tercero As Integer) As Integer
        Dim l_obj As New doc_documento_ot(c_int_usuario)
        With l_obj
            .a_int_id_subtipoDocumento = 2
            .a_int_id_tipodocumento = 2
            .a_int_id_estadoTipoDocumento = 21
            .a_int_id_documento = p_int_padre
            .a_int_id_equipo = p_int_equipo
            .a_int_id_tercero_cliente = p_int_tercero
            .a_str_prefijo = "OT"
            .a_dat_fecha_fh = Now
        End With
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>La tabla de equipos que arman las páginas de despacho, una fila por equipo.</summary>
    Private Shared Function f_dtt_equipos(ByVal p_int_sucursal As Integer, ByVal p_dat_despacho As Date, ByVal ParamArray p_objV_equipos() As Object) As DataTable
        Dim l_dtt As New DataTable
        For Each l_str As String In {"id_equipo", "id_sucursal", "ot", "id_equipoDes", "id"}
            l_dtt.Columns.Add(l_str, GetType(Integer))
        Next
        l_dtt.Columns.Add("horometro", GetType(Double))
        l_dtt.Columns.Add("ultimaLectura", GetType(Date))
        l_dtt.Columns.Add("fechaDespacho", GetType(Date))
        l_dtt.Columns.Add("fechaDev", GetType(Date))
        l_dtt.Columns.Add("chkcomp", GetType(Boolean))
        l_dtt.Columns.Add("id_itemdocumento", GetType(String))
        For i As Integer = 0 To p_objV_equipos.Length - 1 Step 2
            l_dtt.Rows.Add(p_objV_equipos(i), p_int_sucursal, 0, 0, 0, p_objV_equipos(i + 1), p_dat_despacho, p_dat_despacho, p_dat_despacho, False, "")
        Next
        Return l_dtt
    End Function

    <Fact>
    Public Sub ALQ_5_reservaLosEquiposDeLasOTsEnLasDosClases()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_dat_despacho As New Date(2025, 5, 2)
        For Each l_bol_doc As Boolean In {False, True}
            Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, "R1" & l_bol_doc & l_str_marca, 100)
            Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, "R2" & l_bol_doc & l_str_marca, 0, False)
            Dim l_int_ot1 As Integer = f_int_ot(l_int_eq1, l_obj_doc.a_int_id, l_int_tercero)
            Dim l_int_ot2 As Integer = f_int_ot(l_int_eq2, l_obj_doc.a_int_id, l_int_tercero)
            Dim l_dtt As DataTable = f_dtt_equipos(l_int_sucursal, l_dat_despacho, l_int_eq1, 150.0, l_int_eq2, 0.0)
            Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_int_id = l_obj_doc.a_int_id, .a_dat_fechaCompromiso_ff = New Date(2025, 5, 1)}

            If l_bol_doc Then
                Assert.Equal("", doc_Alquiler.f_str_reservarEquipos(l_dtt, l_obj_alquiler, c_int_usuario, c_str_eid, c_str_uid, l_int_ot1 & "," & l_int_ot2, c_str_eid, c_int_usuario.ToString, ""))
            Else
                Assert.Equal("", Alquiler.f_str_reservarEquipos(l_dtt, l_obj_alquiler, enu_periodoAlquiler.mes, c_int_usuario, c_str_eid, c_str_uid, l_int_ot1 & "," & l_int_ot2, c_str_eid, c_int_usuario.ToString, ""))
            End If

            For Each l_intV As Integer() In {New Integer() {l_int_eq1, l_int_ot1}, New Integer() {l_int_eq2, l_int_ot2}}
                ' La traza de salida para alquiler, el serial en la OT y la línea reservada.
                Dim l_dtr As DataRow = f_dtt("select id_tipoTrazabilidad, id_documento, `id_documento.alquiler` as alq, fecha_ff, horometro from equ_trazabilidad where id_equipo=" & l_intV(0)).Rows(0)
                Assert.Equal(16, CInt(l_dtr("id_tipoTrazabilidad")))
                Assert.Equal(l_intV(1), CInt(l_dtr("id_documento")))
                Assert.Equal(If(l_bol_doc, l_obj_doc.a_int_id, 0), CInt(l_dtr("alq")))
                Assert.Equal(l_dat_despacho, CDate(l_dtr("fecha_ff")))
                Assert.Equal(1, CInt(f_obj_valor("select count(*) from doc_itemDocumento where id_documento=" & l_intV(1) & " and itemDocumento_codigo=(select equipo_serial from equ_equipo where id=" & l_intV(0) & ")")))
                l_dtr = f_dtt("select `id_documento.alquiler` as alq, fechaDespacho_ff, fechaInicioFactura_fh, id_sucursal, id_tercero, valorPeriodo from equ_detalleAlquiler where id_equipo=" & l_intV(0)).Rows(0)
                Assert.Equal(If(l_bol_doc, l_obj_doc.a_int_id, 0), CInt(l_dtr("alq")))
                Assert.Equal(New Date(2025, 5, 1), CDate(l_dtr("fechaInicioFactura_fh")))
                Assert.Equal(l_int_tercero, CInt(l_dtr("id_tercero")))
                Assert.Equal(If(l_bol_doc, 0.0, 3.0), CDbl(l_dtr("valorPeriodo")))
            Next
            ' La lectura nueva queda en la traza del equipo con horómetro.
            Assert.Equal(150.0, CDbl(f_obj_valor("select horometro from equ_trazabilidad where id_equipo=" & l_int_eq1)))
        Next
        ' Sin OTs no se reserva nada.
        Assert.Equal("", doc_Alquiler.f_str_reservarEquipos(New DataTable, New equ_alquiler(c_int_usuario), c_int_usuario, c_str_eid, c_str_uid, "0", c_str_eid, "1", ""))
    End Sub

    <Fact>
    Public Sub ALQ_5_validaReservaYQuitaLaReservaDelAlquiler()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, "V1" & l_str_marca, 100)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, "V2" & l_str_marca, 200)
        Dim l_int_ot1 As Integer = f_int_ot(l_int_eq1, l_obj_doc.a_int_id, l_int_tercero)
        Dim l_dtt As DataTable = f_dtt_equipos(l_int_sucursal, New Date(2025, 6, 1), l_int_eq1, 120.0, l_int_eq2, 210.0)
        l_dtt.Rows(0)("ot") = l_int_ot1

        ' Lecturas válidas y equipos libres.
        Assert.Equal("", doc_Alquiler.f_str_validaralquileres(l_dtt, l_obj_doc.a_int_id, c_str_eid))
        Assert.Equal("", doc_Alquiler.f_str_reservarEquipos_alq(l_dtt, l_obj_doc, c_int_usuario, c_str_eid, c_str_uid, "", c_str_eid, c_int_usuario.ToString, ""))
        Dim l_dtt_lineas As DataTable = f_dtt("select id_equipo, estadoalquiler, detalleAlquiler_codigo, fechaDespacho_ff, fechaInicioFactura_fh from equ_detalleAlquiler where active=1 and `id_documento.alquiler`=" & l_obj_doc.a_int_id & " order by id_equipo")
        Assert.Equal(2, l_dtt_lineas.Rows.Count)
        For Each l_dtr As DataRow In l_dtt_lineas.Rows
            Assert.Equal(1, CInt(l_dtr("estadoalquiler")))
            Assert.Equal("RES", l_dtr("detalleAlquiler_codigo"))
            Assert.Equal(New Date(2025, 6, 1), CDate(l_dtr("fechaDespacho_ff")))
            Assert.Equal(l_obj_doc.a_dat_fecha_fh, CDate(l_dtr("fechaInicioFactura_fh")))
        Next

        ' El segundo equipo está alquilado en otro alquiler; una lectura futura no vale.
        Dim l_obj_otro As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, "otro" & l_str_marca)
        f_int_linea(l_obj_otro.a_int_id, l_int_eq2, 10, New Date(2025, 1, 1))
        l_dtt.Rows(0)("ultimaLectura") = Now.AddDays(2)
        Assert.Equal("fechaInvalidaParaHorometro equipo: V1" & l_str_marca & "</br> Tiene alquileres sin devolver ALQ-Alquiler otro" & l_str_marca & " equipo: V2" & l_str_marca & "</br>",
                     doc_Alquiler.f_str_validaralquileres(l_dtt, l_obj_doc.a_int_id, c_str_eid))

        ' Quitar la reserva cancela la OT del equipo y desactiva sus líneas.
        s_configCambioEstado()
        Assert.Equal("", doc_Alquiler.f_str_eliminarEquipoReservado(l_int_eq1, l_obj_doc.a_int_id, True, c_str_eid, c_int_usuario, c_str_uid))
        Assert.Equal(25, New doc_documento(l_int_ot1, c_int_usuario).a_int_id_estadoTipoDocumento)
        Assert.Equal(0, CInt(f_obj_valor("select count(*) from equ_detalleAlquiler where active=1 and id_equipo=" & l_int_eq1)))
        ' Un equipo con movimientos en el alquiler ya no se quita.
        tablas.f_dtt_ejecutarcomando("insert into equ_trazabilidad (eid, active, id_equipo, `id_documento.alquiler`) values ('01', 1, " & l_int_eq2 & ", " & l_obj_doc.a_int_id & ")")
        Assert.Equal("equipoalquilado", doc_Alquiler.f_str_eliminarEquipoReservado(l_int_eq2, l_obj_doc.a_int_id, True, c_str_eid, c_int_usuario, c_str_uid))
        Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_detalleAlquiler where active=1 and id_equipo=" & l_int_eq2 & " and `id_documento.alquiler`=" & l_obj_doc.a_int_id)))
    End Sub
#End Region

#Region "ALQ-6: despachar equipos"
    <Fact>
    Public Sub ALQ_6_despachaConRemisionComponentesYTarifas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_bodega As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Bodega " & l_str_marca), "Patio " & l_str_marca)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_estadoInicial(15, 61)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_bodega, "D1" & l_str_marca, 100)
        Dim l_int_componente As Integer = f_int_equipoModelo(l_int_bodega, "D1C" & l_str_marca, 40, True, l_int_eq1)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_bodega, "D2" & l_str_marca, 0, False)
        Dim l_int_item As Integer = f_int_item(l_obj_doc.a_int_id, f_int_catalogo("Tarifa mes " & l_str_marca, 900), 1, 900)
        Dim l_dat_despacho As Date = Today.AddDays(-3)
        Dim l_dtt As DataTable = f_dtt_equipos(l_int_sucursal, l_dat_despacho, l_int_eq1, 150.0, l_int_eq2, 0.0)
        l_dtt.Rows(0)("chkcomp") = True
        l_dtt.Rows(0)("id_itemdocumento") = l_int_item & "|" & CInt(enu_tipoTarifa.ElementoAlquilado) & "|8"

        Assert.Equal("", doc_Alquiler.f_afiliarEquipo_alq(l_dtt, l_obj_doc, c_int_usuario, c_str_eid, c_str_uid, New conexion().f_str_cadenaConexion(), c_str_eid, c_int_usuario.ToString, c_str_uid))

        ' Una remisión por equipo, a la primera sucursal del cliente, con el serial enlazado a la línea del alquiler.
        Dim l_dtt_rs As DataTable = f_dtt("select d.id, d.id_subtipoDocumento, d.id_estadoTipoDocumento, s.id_sucursal from doc_documento d join `doc_documento.salida` s on s.id=d.id where d.id_documento=" & l_obj_doc.a_int_id & " order by d.id")
        Assert.Equal(2, l_dtt_rs.Rows.Count)
        For Each l_intV As Integer() In {New Integer() {l_int_eq1, CInt(l_dtt_rs.Rows(0)("id"))}, New Integer() {l_int_eq2, CInt(l_dtt_rs.Rows(1)("id"))}}
            Assert.Equal(15, CInt(l_dtt_rs.Rows(0)("id_subtipoDocumento")))
            Assert.Equal(61, CInt(l_dtt_rs.Rows(0)("id_estadoTipoDocumento")))
            Assert.Equal(l_int_sucursal, CInt(l_dtt_rs.Rows(0)("id_sucursal")))
            Dim l_dtr As DataRow = f_dtt("select d.id, d.estadoalquiler, d.detalleAlquiler_codigo, d.fechaDespacho_ff, d.id_sucursal, d.id_tercero, i.itemDocumento_codigo from equ_detalleAlquiler d join alq_detallealquiler_itemdocumento x on x.id_detallealquiler=d.id join doc_itemDocumento i on i.id=x.id_itemdocumento where i.id_documento=" & l_intV(1) & " and d.id_equipo=" & l_intV(0)).Rows(0)
            Assert.Equal(2, CInt(l_dtr("estadoalquiler")))
            Assert.Equal("ALQ", l_dtr("detalleAlquiler_codigo"))
            Assert.Equal(l_dat_despacho, CDate(l_dtr("fechaDespacho_ff")))
            Assert.Equal(l_int_tercero, CInt(l_dtr("id_tercero")))
            Assert.Equal(New equ_equipo(l_intV(0), c_int_usuario).a_str_equipo_serial, l_dtr("itemDocumento_codigo"))
            ' El equipo queda en la sucursal del cliente, con su traza hacia la remisión.
            Dim l_obj_equipo As New equ_equipo(l_intV(0), c_int_usuario)
            Assert.Equal(l_int_sucursal, l_obj_equipo.a_int_id_sucursal)
            Assert.Equal("Calle " & l_str_marca, l_obj_equipo.a_str_ubicacion)
            Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_trazabilidad where id_equipo=" & l_intV(0) & " and id_documento=" & l_intV(1) & " and `id_documento.alquiler`=" & l_obj_doc.a_int_id & " and id_sucursal=" & l_int_sucursal)))
        Next
        Assert.Equal(150.0, New equ_equipo(l_int_eq1, c_int_usuario).a_dbl_horometroActual)
        ' El componente se mueve con su equipo.
        Assert.Equal(l_int_sucursal, New equ_equipo(l_int_componente, c_int_usuario).a_int_id_sucursal)
        Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_trazabilidad where id_equipo=" & l_int_componente & " and id_documento=" & l_dtt_rs.Rows(0)("id") & " and id_sucursal=" & l_int_sucursal)))
        ' La tarifa del equipo.
        Dim l_dtr_tarifa As DataRow = f_dtt("select t.horasIncluidas, t.id_tipoTarifa, t.tarifa from alq_tarifa t join equ_detalleAlquiler d on d.id=t.id_detalleAlquiler where t.id_itemDocumento=" & l_int_item & " and d.id_equipo=" & l_int_eq1).Rows(0)
        Assert.Equal(8.0, CDbl(l_dtr_tarifa("horasIncluidas")))
        Assert.Equal(1, CInt(l_dtr_tarifa("id_tipoTarifa")))
        Assert.Equal("Item " & New doc_itemDocumento(l_int_item, c_int_usuario).a_int_id_catalogo, l_dtr_tarifa("tarifa"))
    End Sub

    <Fact>
    Public Sub ALQ_6_despachaPorOTYValidaLasLecturasAntes()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_configCambioEstado()
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, "O1" & l_str_marca, 100)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, "O2" & l_str_marca, 300)
        Dim l_int_ot1 As Integer = f_int_ot(l_int_eq1, l_obj_doc.a_int_id, l_int_tercero)
        Dim l_int_ot2 As Integer = f_int_ot(l_int_eq2, l_obj_doc.a_int_id, l_int_tercero)
        Dim l_dtt As DataTable = f_dtt_equipos(l_int_sucursal, Today.AddDays(-1), l_int_eq1, 120.0, l_int_eq2, 310.0)
        l_dtt.Rows(0)("ot") = l_int_ot1
        l_dtt.Rows(1)("ot") = l_int_ot2
        ' Una lectura con fecha futura detiene todo el despacho.
        l_dtt.Rows(1)("ultimaLectura") = Today.AddDays(3)
        Assert.Equal("fechaInvalidaParaHorometro equipo: O2" & l_str_marca & "</br>", doc_Alquiler.f_afiliarEquipo_alq(l_dtt, l_obj_doc, c_int_usuario, c_str_eid, c_str_uid, New conexion().f_str_cadenaConexion(), c_str_eid, c_int_usuario.ToString, c_str_uid))
        Assert.Equal(0, CInt(f_obj_valor("select count(*) from equ_detalleAlquiler where `id_documento.alquiler`=" & l_obj_doc.a_int_id)))

        l_dtt.Rows(1)("ultimaLectura") = Today.AddDays(-1)
        Assert.Equal("", doc_Alquiler.f_afiliarEquipo_alq(l_dtt, l_obj_doc, c_int_usuario, c_str_eid, c_str_uid, New conexion().f_str_cadenaConexion(), c_str_eid, c_int_usuario.ToString, c_str_uid))
        ' Las OT pasan a aprobadas; no hay remisiones; cada equipo queda alquilado con su traza en la OT.
        For Each l_intV As Integer() In {New Integer() {l_int_eq1, l_int_ot1}, New Integer() {l_int_eq2, l_int_ot2}}
            Assert.Equal(22, New doc_documento(l_intV(1), c_int_usuario).a_int_id_estadoTipoDocumento)
            Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_detalleAlquiler where estadoalquiler=2 and id_equipo=" & l_intV(0) & " and `id_documento.alquiler`=" & l_obj_doc.a_int_id)))
            Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_trazabilidad where id_equipo=" & l_intV(0) & " and id_documento=" & l_intV(1) & " and `id_documento.alquiler`=" & l_obj_doc.a_int_id)))
            ' El serial va en la OT, enlazado a la línea del alquiler.
            Assert.Equal(1, CInt(f_obj_valor("select count(*) from alq_detallealquiler_itemdocumento x join doc_itemDocumento i on i.id=x.id_itemdocumento join equ_detalleAlquiler d on d.id=x.id_detallealquiler where i.id_documento=" & l_intV(1) & " and d.id_equipo=" & l_intV(0))))
        Next
        Assert.Equal(0, CInt(f_obj_valor("select count(*) from doc_documento where id_subtipoDocumento=15 and id_documento=" & l_obj_doc.a_int_id)))
        Assert.Equal(310.0, New equ_equipo(l_int_eq2, c_int_usuario).a_dbl_horometroActual)
    End Sub

    <Fact>
    Public Sub ALQ_6_despachaConRemisionPorEquipoEnLasDosClases()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_bodega As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Bodega " & l_str_marca), "Patio " & l_str_marca)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_estadoInicial(15, 61)
        Dim l_dat_despacho As Date = Today.AddDays(-2)
        For Each l_bol_doc As Boolean In {False, True}
            Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_bodega, "S1" & l_bol_doc & l_str_marca, 100)
            Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_bodega, "S2" & l_bol_doc & l_str_marca, 0, False)
            Dim l_dtt As DataTable = f_dtt_equipos(l_int_sucursal, l_dat_despacho, l_int_eq1, 160.0, l_int_eq2, 0.0)
            Dim l_int_desde As Integer = f_int_ultimo("doc_documento")
            If l_bol_doc Then
                Assert.Equal("", doc_Alquiler.f_afiliarEquipo(l_dtt, l_obj_doc, c_int_usuario, c_str_eid, c_str_uid, "0", c_str_eid, c_int_usuario.ToString, c_str_uid))
            Else
                Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_str_alquiler = "Alq " & l_str_marca, .a_dat_fechaCompromiso_ff = New Date(2025, 7, 1)}
                Assert.Equal("", Alquiler.f_afiliarEquipo(l_dtt, l_obj_alquiler, enu_periodoAlquiler.dia, c_int_usuario, c_str_eid, c_str_uid, "0", c_str_eid, c_int_usuario.ToString, c_str_uid))
            End If
            For Each l_int_equipo As Integer In {l_int_eq1, l_int_eq2}
                ' La remisión nueva del equipo, su serial enlazado a la línea y la traza.
                Dim l_dtr As DataRow = f_dtt("select d.id_documento as padre, d.id_subtipoDocumento, s.id_sucursal, l.estadoalquiler, l.`id_documento.alquiler` as alq, l.fechaDespacho_ff, l.valorPeriodo from equ_detalleAlquiler l " &
                                             "join alq_detallealquiler_itemdocumento x on x.id_detallealquiler=l.id join doc_itemDocumento i on i.id=x.id_itemdocumento join doc_documento d on d.id=i.id_documento " &
                                             "join `doc_documento.salida` s on s.id=d.id where d.id>" & l_int_desde & " and l.id_equipo=" & l_int_equipo).Rows(0)
                Assert.Equal(If(l_bol_doc, l_obj_doc.a_int_id, 0), CInt(l_dtr("padre")))
                Assert.Equal(If(l_bol_doc, l_obj_doc.a_int_id, 0), CInt(l_dtr("alq")))
                Assert.Equal(15, CInt(l_dtr("id_subtipoDocumento")))
                Assert.Equal(l_int_sucursal, CInt(l_dtr("id_sucursal")))
                Assert.Equal(l_dat_despacho, CDate(l_dtr("fechaDespacho_ff")))
                Assert.Equal(If(l_bol_doc, 0.0, 2.0), CDbl(l_dtr("valorPeriodo")))
                Assert.Equal(l_int_sucursal, New equ_equipo(l_int_equipo, c_int_usuario).a_int_id_sucursal)
                Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_trazabilidad where id_documento>" & l_int_desde & " and id_equipo=" & l_int_equipo & " and id_sucursal=" & l_int_sucursal)))
            Next
            Assert.Equal(160.0, New equ_equipo(l_int_eq1, c_int_usuario).a_dbl_horometroActual)
        Next
    End Sub

    <Fact>
    Public Sub ALQ_6_despachaLosEquiposDeLasOTsEnLasDosClases()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_bodega As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Bodega " & l_str_marca), "Patio " & l_str_marca)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        For Each l_bol_doc As Boolean In {False, True}
            Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_bodega, "T1" & l_bol_doc & l_str_marca, 100)
            Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_bodega, "T2" & l_bol_doc & l_str_marca, 0, False)
            Dim l_int_ot1 As Integer = f_int_ot(l_int_eq1, l_obj_doc.a_int_id, l_int_tercero)
            Dim l_int_ot2 As Integer = f_int_ot(l_int_eq2, l_obj_doc.a_int_id, l_int_tercero)
            Dim l_dtt As DataTable = f_dtt_equipos(l_int_sucursal, New Date(2025, 8, 1), l_int_eq1, 130.0, l_int_eq2, 0.0)
            If l_bol_doc Then
                Assert.Equal("", doc_Alquiler.f_afiliarEquipo(l_dtt, l_obj_doc, c_int_usuario, c_str_eid, c_str_uid, l_int_ot1 & "," & l_int_ot2, c_str_eid, c_int_usuario.ToString, c_str_uid))
            Else
                Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_int_id = l_obj_doc.a_int_id}
                Assert.Equal("", Alquiler.f_afiliarEquipo(l_dtt, l_obj_alquiler, enu_periodoAlquiler.mes, c_int_usuario, c_str_eid, c_str_uid, l_int_ot1 & "," & l_int_ot2, c_str_eid, c_int_usuario.ToString, c_str_uid))
            End If
            For Each l_intV As Integer() In {New Integer() {l_int_eq1, l_int_ot1}, New Integer() {l_int_eq2, l_int_ot2}}
                Assert.Equal(l_int_sucursal, New equ_equipo(l_intV(0), c_int_usuario).a_int_id_sucursal)
                Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_trazabilidad where id_tipoTrazabilidad=16 and id_equipo=" & l_intV(0) & " and id_documento=" & l_intV(1))))
                Assert.Equal(1, CInt(f_obj_valor("select count(*) from doc_itemDocumento where id_documento=" & l_intV(1) & " and itemDocumento_codigo=(select equipo_serial from equ_equipo where id=" & l_intV(0) & ")")))
                Dim l_dtr As DataRow = f_dtt("select `id_documento.alquiler` as alq, fechaDespacho_ff, fechaInicioFactura_fh from equ_detalleAlquiler where id_equipo=" & l_intV(0)).Rows(0)
                Assert.Equal(If(l_bol_doc, l_obj_doc.a_int_id, 0), CInt(l_dtr("alq")))
                Assert.Equal(New Date(2025, 8, 1), CDate(l_dtr("fechaInicioFactura_fh")))
            Next
            Assert.Equal(130.0, New equ_equipo(l_int_eq1, c_int_usuario).a_dbl_horometroActual)
        Next
    End Sub
#End Region

#Region "ALQ-7: devolver equipos"
    ''' <summary>Una línea alquilada (ALQ) del equipo, despachada a la sucursal del cliente.</summary>
    Private Shared Function f_int_lineaAlquilada(ByVal p_int_alquiler As Integer, ByVal p_int_equipo As Integer, ByVal p_int_sucursal As Integer, ByVal p_dat_despacho As Date) As Integer
        Dim l_int_linea As Integer = f_int_linea(p_int_alquiler, p_int_equipo, 100, p_dat_despacho, 2, p_int_sucursal)
        tablas.f_dtt_ejecutarcomando("update equ_equipo set id_sucursal=" & p_int_sucursal & " where id=" & p_int_equipo)
        Return l_int_linea
    End Function

    <Fact>
    Public Sub ALQ_7_devuelveConEntradaPorEquipoYSusComponentes()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_tercero2 As Integer
        Dim l_int_patio As Integer = f_int_cliente("P" & l_str_marca, l_int_tercero2)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_estadoInicial(6, 51)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, "E1" & l_str_marca, 100)
        Dim l_int_componente As Integer = f_int_equipoModelo(l_int_sucursal, "E1C" & l_str_marca, 10, True, l_int_eq1)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, "E2" & l_str_marca, 0, False)
        Dim l_dat_devolucion As Date = Today.AddDays(-1)
        Dim l_dtt As DataTable = f_dtt_equipos(l_int_patio, l_dat_devolucion, l_int_eq1, 180.0, l_int_eq2, 0.0)
        l_dtt.Rows(0)("id") = f_int_lineaAlquilada(l_obj_doc.a_int_id, l_int_eq1, l_int_sucursal, New Date(2025, 1, 5))
        l_dtt.Rows(1)("id") = f_int_lineaAlquilada(l_obj_doc.a_int_id, l_int_eq2, l_int_sucursal, New Date(2025, 1, 5))
        l_dtt.Rows(0)("chkcomp") = True

        Assert.Equal("", doc_Alquiler.f_str_devolverEquipos(l_dtt, l_obj_doc, c_str_eid, c_str_uid, c_int_usuario, New conexion().f_str_cadenaConexion(), c_str_eid, c_int_usuario.ToString, c_str_uid))

        For Each l_dtr_fila As DataRow In l_dtt.Rows
            ' La entrada del equipo con su serial enlazado a la línea, que queda devuelta.
            Dim l_dtr As DataRow = f_dtt("select d.id, d.id_subtipoDocumento, d.id_estadoTipoDocumento, e.id_sucursal, d.id_documento from doc_documento d join `doc_documento.entrada` e on e.id=d.id " &
                                         "join doc_itemDocumento i on i.id_documento=d.id join alq_detallealquiler_itemdocumento x on x.id_itemdocumento=i.id where x.id_detallealquiler=" & l_dtr_fila("id")).Rows(0)
            Assert.Equal(6, CInt(l_dtr("id_subtipoDocumento")))
            Assert.Equal(51, CInt(l_dtr("id_estadoTipoDocumento")))
            Assert.Equal(l_int_patio, CInt(l_dtr("id_sucursal")))
            Dim l_obj_linea As New equ_detalleAlquiler(CInt(l_dtr_fila("id")), c_int_usuario)
            Assert.Equal("DEV", l_obj_linea.a_str_detalleAlquiler_codigo)
            Assert.Equal(3, l_obj_linea.a_int_estadoalquiler)
            Assert.Equal(l_dat_devolucion, l_obj_linea.a_dat_fechaDevolucion_ff)
            Assert.Equal(l_int_patio, New equ_equipo(CInt(l_dtr_fila("id_equipo")), c_int_usuario).a_int_id_sucursal)
            Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_trazabilidad where id_equipo=" & l_dtr_fila("id_equipo") & " and id_documento=" & l_dtr("id") & " and id_sucursal=" & l_int_patio)))
        Next
        Assert.Equal(180.0, New equ_equipo(l_int_eq1, c_int_usuario).a_dbl_horometroActual)
        ' El componente vuelve con su equipo.
        Assert.Equal(l_int_patio, New equ_equipo(l_int_componente, c_int_usuario).a_int_id_sucursal)

        ' Las fechas de devolución antes del despacho o futuras se señalan.
        Dim l_dtt_fechas As New DataTable
        l_dtt_fechas.Columns.Add("id", GetType(Integer))
        l_dtt_fechas.Columns.Add("fechaDev", GetType(Date))
        l_dtt_fechas.Rows.Add(l_dtt.Rows(0)("id"), New Date(2025, 1, 1))
        l_dtt_fechas.Rows.Add(l_dtt.Rows(1)("id"), Today.AddDays(5))
        l_dtt_fechas.Rows.Add(l_dtt.Rows(1)("id"), New Date(2025, 2, 1))
        Dim l_strV_errores As String() = doc_Alquiler.f_dtt_evaluarfechasNOserializados(l_dtt_fechas).Rows.Cast(Of DataRow).Select(Function(r) r("error").ToString).ToArray()
        Assert.Equal({"fechaMenorDespacho", "fechaMayorActual", ""}, l_strV_errores)
    End Sub

    <Fact>
    Public Sub ALQ_7_devuelveLosEquiposDeUnaEntradaDelAlquiler()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_tercero2 As Integer
        Dim l_int_patio As Integer = f_int_cliente("P" & l_str_marca, l_int_tercero2)
        Dim l_obj_bodega As New gen_bodega(c_int_usuario) With {.a_int_id_sucursal = l_int_patio, .a_str_bodega = "Patio " & l_str_marca}
        Assert.Equal("", l_obj_bodega.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_obj_entrada As New doc_documento_entrada(c_int_usuario) With {.a_int_id_documento = l_obj_doc.a_int_id, .a_int_id_subtipoDocumento = 6, .a_int_id_sucursal = l_int_patio, .a_dat_fechaCierre_ff = Today.AddDays(-1)}
        Assert.Equal("", l_obj_entrada.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_intV_equipos As Integer() = {f_int_equipoModelo(l_int_sucursal, "N1" & l_str_marca, 100), f_int_equipoModelo(l_int_sucursal, "N2" & l_str_marca, 0, False)}
        Dim l_intV_lineas As New List(Of Integer)
        For Each l_int_equipo As Integer In l_intV_equipos
            l_intV_lineas.Add(f_int_lineaAlquilada(l_obj_doc.a_int_id, l_int_equipo, l_int_sucursal, New Date(2025, 1, 5)))
            Dim l_obj_item As New doc_itemDocumento(c_int_usuario) With {.a_int_id_documento = l_obj_entrada.a_int_id, .a_int_id_bodega = l_obj_bodega.a_int_id, .a_dbl_cantidadPlaneado = 1}
            Assert.Equal("", l_obj_item.f_strInsertar(c_str_uid, c_str_eid))
            Dim l_obj_enlace As New alq_detallealquiler_itemdocumento(c_int_usuario) With {.a_int_id_detallealquiler = l_intV_lineas.Last, .a_int_id_itemdocumento = l_obj_item.a_int_id}
            Assert.Equal("", l_obj_enlace.f_strInsertar(c_str_uid, c_str_eid))
        Next

        Assert.Equal("", Alquiler.f_str_devolverEquipos(l_obj_doc, l_obj_entrada.a_int_id, New Date(2025, 9, 1), c_str_eid, c_str_uid, c_int_usuario))

        For i As Integer = 0 To 1
            Dim l_obj_linea As New equ_detalleAlquiler(l_intV_lineas(i), c_int_usuario)
            Assert.Equal("DEV", l_obj_linea.a_str_detalleAlquiler_codigo)
            Assert.Equal(New Date(2025, 9, 1), l_obj_linea.a_dat_fechaDevolucion_ff)
            Dim l_obj_equipo As New equ_equipo(l_intV_equipos(i), c_int_usuario)
            Assert.Equal(l_int_patio, l_obj_equipo.a_int_id_sucursal)
            Assert.Equal("Ana", l_obj_equipo.a_str_nombreContacto)
            ' El movimiento va fechado al cierre de la entrada.
            Assert.Equal(Today.AddDays(-1), CDate(f_obj_valor("select fecha_ff from equ_trazabilidad where id_equipo=" & l_intV_equipos(i) & " and `id_documento.alquiler`=" & l_obj_doc.a_int_id & " and id_sucursal=" & l_int_patio)))
        Next
    End Sub

    <Fact>
    Public Sub ALQ_7_fechaLaDevolucionDeLosEquiposDeLasOTsEnLasDosClases()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        For Each l_bol_doc As Boolean In {False, True}
            Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, "F1" & l_bol_doc & l_str_marca, 100)
            Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, "F2" & l_bol_doc & l_str_marca, 0, False)
            Dim l_int_ot1 As Integer = f_int_ot(l_int_eq1, l_obj_doc.a_int_id, l_int_tercero)
            Dim l_int_ot2 As Integer = f_int_ot(l_int_eq2, l_obj_doc.a_int_id, l_int_tercero)
            Dim l_dtt As DataTable = f_dtt_equipos(l_int_sucursal, New Date(2025, 10, 1), l_int_eq1, 140.0, l_int_eq2, 0.0)
            l_dtt.Rows(0)("id") = f_int_lineaAlquilada(l_obj_doc.a_int_id, l_int_eq1, l_int_sucursal, New Date(2025, 1, 5))
            l_dtt.Rows(1)("id") = f_int_lineaAlquilada(l_obj_doc.a_int_id, l_int_eq2, l_int_sucursal, New Date(2025, 1, 5))
            l_dtt.Rows(0)("ot") = l_int_ot1
            l_dtt.Rows(1)("ot") = l_int_ot2
            If l_bol_doc Then
                Assert.Equal("", doc_Alquiler.f_str_reservaDevolverEquipos(l_dtt, l_obj_doc, c_str_eid, c_str_uid, c_int_usuario, "", c_str_eid, c_int_usuario.ToString, c_str_uid))
            Else
                Assert.Equal("", Alquiler.f_str_reservaDevolverEquipos(l_dtt, New equ_alquiler(c_int_usuario), c_str_eid, c_str_uid, c_int_usuario, l_int_ot1 & "," & l_int_ot2, c_str_eid, c_int_usuario.ToString, c_str_uid))
                ' Alquiler registra además el movimiento hacia cada OT.
                Assert.Equal(1, CInt(f_obj_valor("select count(*) from equ_trazabilidad where id_tipoTrazabilidad=16 and id_equipo=" & l_int_eq1 & " and id_documento=" & l_int_ot1 & " and horometro=140")))
                Assert.Equal(140.0, New equ_equipo(l_int_eq1, c_int_usuario).a_dbl_horometroActual)
            End If
            For Each l_dtr As DataRow In l_dtt.Rows
                Assert.Equal(New Date(2025, 10, 1), New equ_detalleAlquiler(CInt(l_dtr("id")), c_int_usuario).a_dat_fechaDevolucion_ff)
            Next
        Next
    End Sub
#End Region

#Region "ALQ-8: OT de un equipo alquilado"
    <Fact>
    Public Sub ALQ_8_creaLaOTDeServicioBajoElAlquilerSegunElFlujo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_flujo(16, 0, 2)
        s_estadoInicial(2, 21)
        For Each l_str_serial As String In {"M1", "M2"}
            Dim l_int_equipo As Integer = f_int_equipoModelo(l_int_sucursal, l_str_serial & l_str_marca, 0)
            tablas.f_dtt_ejecutarcomando("update equ_equipo set nombreContacto='Luis', telefonoContacto='321', ubicacion='Bodega 2' where id=" & l_int_equipo)
            Dim l_obj_ot As New doc_documento_ot(c_int_usuario)

            Assert.Equal("", doc_Alquiler.f_str_crearOT_alquiler(l_obj_ot, l_obj_doc, New Date(2025, 11, 3), "Revisión " & l_str_serial, c_str_eid, c_str_uid, l_int_equipo, l_int_sucursal, True))

            Dim l_obj_guardada As New doc_documento_ot(l_obj_ot.a_int_id, c_int_usuario)
            Assert.Equal(l_obj_doc.a_int_id, l_obj_guardada.a_int_id_documento)
            Assert.Equal(2, l_obj_guardada.a_int_id_subtipoDocumento)
            Assert.Equal(21, l_obj_guardada.a_int_id_estadoTipoDocumento)
            Assert.Equal(l_int_sucursal, l_obj_guardada.a_int_id_sucursal)
            Assert.Equal(l_int_tercero, l_obj_guardada.a_int_id_tercero_cliente)
            Assert.Equal(l_int_equipo, l_obj_guardada.a_int_id_equipo)
            Assert.Equal("Revisión " & l_str_serial, l_obj_guardada.a_str_motivoServicio)
            Assert.Equal("Luis", l_obj_guardada.a_str_contacto)
            Assert.Equal("Bodega 2", l_obj_guardada.a_str_direccionUbicacion)
            Assert.Equal(New Date(2025, 11, 3), l_obj_guardada.a_dat_fechaCompromiso_fh)
            Assert.Equal("Alquiler " & l_str_marca, l_obj_guardada.a_str_documento)
        Next
    End Sub

    <Fact>
    Public Sub ALQ_8_creaLaOTDelEquipoDesdeElAlquilerEnLasDosClases()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_tercero2 As Integer
        Dim l_int_sucursal2 As Integer = f_int_cliente("Z" & l_str_marca, l_int_tercero2)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_estadoInicial(16, 91)
        s_estadoInicial(2, 21)
        Dim l_int_equipo As Integer = f_int_equipoModelo(l_int_sucursal2, "Q1" & l_str_marca, 0)
        For Each l_bol_ejecutar As Boolean In {True, False}
            ' doc_Alquiler: la OT toma el subtipo del alquiler y, al ejecutar el alquiler, su cliente.
            Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
            Assert.Equal("", doc_Alquiler.f_str_crearOT(l_obj_ot, l_obj_doc, New Date(2025, 12, 1), "Cambio de aceite", c_str_eid, c_str_uid, l_int_equipo, l_bol_ejecutar))
            Dim l_obj_guardada As New doc_documento_ot(l_obj_ot.a_int_id, c_int_usuario)
            Assert.Equal(0, l_obj_guardada.a_int_id_documento)
            Assert.Equal(16, l_obj_guardada.a_int_id_subtipoDocumento)
            Assert.Equal(91, l_obj_guardada.a_int_id_estadoTipoDocumento)
            Assert.Equal(If(l_bol_ejecutar, l_int_tercero, l_int_tercero2), l_obj_guardada.a_int_id_tercero_cliente)
            Assert.Equal(If(l_bol_ejecutar, 0, l_int_sucursal2), l_obj_guardada.a_int_id_sucursal)
            Assert.Equal(l_int_equipo, l_obj_guardada.a_int_id_equipo)

            ' Alquiler: el subtipo y, al ejecutar el alquiler, la sucursal y el cliente del alquiler.
            Dim l_obj_alquiler As New equ_alquiler(c_int_usuario) With {.a_int_id_subtipoDocumento = 2, .a_int_id_sucursal = l_int_sucursal, .a_int_id_tercero = l_int_tercero, .a_str_alquiler = "Alq " & l_str_marca}
            l_obj_ot = New doc_documento_ot(c_int_usuario)
            Assert.Equal("", Alquiler.f_str_crearOT(l_obj_ot, l_obj_alquiler, New Date(2025, 12, 2), "Cambio de llantas", c_str_eid, c_str_uid, l_int_equipo, l_bol_ejecutar))
            l_obj_guardada = New doc_documento_ot(l_obj_ot.a_int_id, c_int_usuario)
            Assert.Equal(2, l_obj_guardada.a_int_id_subtipoDocumento)
            Assert.Equal(21, l_obj_guardada.a_int_id_estadoTipoDocumento)
            Assert.Equal(If(l_bol_ejecutar, l_int_sucursal, l_int_sucursal2), l_obj_guardada.a_int_id_sucursal)
            Assert.Equal(If(l_bol_ejecutar, l_int_tercero, l_int_tercero2), l_obj_guardada.a_int_id_tercero_cliente)
            Assert.Equal("Cambio de llantas", l_obj_guardada.a_str_motivoServicio)
            Assert.Equal("Alq " & l_str_marca, l_obj_guardada.a_str_documento)
        Next
    End Sub
#End Region

#Region "ALQ-9: facturar un periodo"
    ''' <summary>Una línea de pago del periodo para el equipo.</summary>
    Private Shared Function f_obj_lineaPago(ByVal p_int_equipo As Integer) As equ_detallePagoAlquiler
        Dim l_obj As New equ_detallePagoAlquiler(c_int_usuario) With {.a_int_id_equipo = p_int_equipo, .a_dat_fechaInicial_ff = New Date(2025, 3, 1), .a_dat_fechaFin_ff = New Date(2025, 3, 31), .a_dbl_valor = 500}
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj
    End Function

    ''' <summary>Una programación de OT del equipo que empieza a la hora dada y dura las horas dadas.</summary>
    Private Shared Sub s_programacion(ByVal p_int_ot As Integer, ByVal p_dat_desde As Date, ByVal p_dbl_horas As Double)
        Dim l_obj As New ort_programacion(c_int_usuario) With {.a_int_id_documento_ot = p_int_ot, .a_dat_desde_fh = p_dat_desde, .a_dbl_duracion = p_dbl_horas, .a_int_id_tipoProgramacion = 3, .a_int_id_usuario = c_int_usuario}
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
    End Sub

    <Fact>
    Public Sub ALQ_9_facturaElPeriodoPorEquipoYPorElemento()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_estadoInicial(5, 41)

        Dim l_int_pre As Integer = doc_Alquiler.f_int_crearPRE(l_obj_doc, c_int_usuario, l_int_sucursal, c_str_eid, c_str_uid)

        Dim l_obj_pre As New doc_documento_cotizacion(l_int_pre, c_int_usuario)
        Assert.Equal(l_obj_doc.a_int_id, l_obj_pre.a_int_id_documento)
        Assert.True(l_obj_pre.a_int_id_subtipoDocumento = 5)
        Assert.Equal(41, l_obj_pre.a_int_id_estadoTipoDocumento)
        Assert.Equal(l_int_sucursal, l_obj_pre.a_int_id_sucursal)
        Assert.Equal(l_int_tercero, l_obj_pre.a_int_id_tercero_cliente)
        Assert.Equal(c_int_usuario, l_obj_pre.a_int_id_usuario_asesor)
        ' Una línea por equipo con el precio del periodo y el descuento de lo cotizado.
        Dim l_int_catalogo As Integer = f_int_catalogo("Montacargas " & l_str_marca, 500)
        Dim l_int_cotizado As Integer = f_int_item(l_obj_doc.a_int_id, l_int_catalogo, 1, 500)
        tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set porcdto=10 where id=" & l_int_cotizado)
        For Each l_str_serial As String In {"P1", "P2"}
            Dim l_obj_equipo As New equ_equipo(f_int_equipoModelo(l_int_sucursal, l_str_serial & l_str_marca, 0), c_int_usuario)
            tablas.f_dtt_ejecutarcomando("update equ_equipo set `id_catalogo.equipo`=" & l_int_catalogo & " where id=" & l_obj_equipo.a_int_id)
            l_obj_equipo = New equ_equipo(l_obj_equipo.a_int_id, c_int_usuario)
            Dim l_obj_pago As equ_detallePagoAlquiler = f_obj_lineaPago(l_obj_equipo.a_int_id)
            Assert.Equal("", doc_Alquiler.f_str_insertarSerialADocumento(l_obj_equipo, l_int_pre, 500, l_obj_pago, "", l_int_cotizado, c_int_usuario, c_str_eid, c_str_uid))
            Dim l_obj_item As New doc_itemDocumento(New equ_detallePagoAlquiler(l_obj_pago.a_int_id, c_int_usuario).a_int_id_itemDocumento, c_int_usuario)
            Assert.Equal(l_int_pre, l_obj_item.a_int_id_documento)
            Assert.Equal(450.0, l_obj_item.a_dbl_totalPlaneado)
            Assert.StartsWith("Alquiler - Montacargas " & l_str_marca & " " & l_str_serial & l_str_marca & " desde ", l_obj_item.a_str_itemDocumento)
        Next
        ' Un elemento no serializado con su cantidad, y la copia de un elemento con lo ejecutado.
        Dim l_obj_noSerial As New doc_itemDocumento(f_int_item(l_obj_doc.a_int_id, f_int_catalogo("Andamio " & l_str_marca, 40), 5, 40), c_int_usuario)
        Assert.Equal("", doc_Alquiler.f_str_insertarNOSerialADocumento(l_obj_noSerial, l_int_pre, 40, "Andamios de marzo", 0, c_int_usuario, c_str_eid, c_str_uid))
        Assert.Equal(200.0, CDbl(f_obj_valor("select totalPlaneado from doc_itemDocumento where itemDocumento='Andamios de marzo' and id_documento=" & l_int_pre)))
        Dim l_obj_elemento As New doc_itemDocumento(f_int_item(l_obj_doc.a_int_id, f_int_catalogo("Operador " & l_str_marca, 30), 3, 30), c_int_usuario) With {.a_dbl_cantidadEjecutado = 2}
        Assert.Equal("", doc_Alquiler.f_str_insertarElementoADocumento(l_obj_elemento, l_int_pre, c_int_usuario, c_str_eid, c_str_uid))
        Assert.Equal("", Alquiler.f_str_insertarElementoADocumento(l_obj_elemento, l_int_pre, c_int_usuario, c_str_eid, c_str_uid))
        Dim l_dtt As DataTable = f_dtt("select totalPlaneado, cantidadEjecutado from doc_itemDocumento where id_itemDocumento=" & l_obj_elemento.a_int_id & " and id_documento=" & l_int_pre)
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(90.0, CDbl(l_dtt.Rows(1)("totalPlaneado")))
        Assert.Equal(2.0, CDbl(l_dtt.Rows(1)("cantidadEjecutado")))
    End Sub

    <Fact>
    Public Sub ALQ_9_cobraLasHorasIncluidasYLasExtraDelHorometro()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        s_estadoInicial(5, 41)
        Dim l_int_pre As Integer = Alquiler.f_int_crearPRE(l_int_tercero, l_int_sucursal, "Pre " & l_str_marca, c_int_usuario, c_str_eid, c_str_uid)
        Dim l_obj_pre As New doc_documento_cotizacion(l_int_pre, c_int_usuario)
        Assert.Equal(5, l_obj_pre.a_int_id_subtipoDocumento)
        Assert.Equal(41, l_obj_pre.a_int_id_estadoTipoDocumento)
        Assert.Equal("Pre " & l_str_marca, l_obj_pre.a_str_documento)

        ' Tarifa por horas: 100 incluidas a 50 y la hora extra a 70.
        Dim l_int_horas As Integer = f_int_item(l_obj_doc.a_int_id, f_int_catalogo("Hora grua " & l_str_marca, 50, 1), 1, 50)
        Dim l_int_extra As Integer = f_int_item(l_obj_doc.a_int_id, f_int_catalogo("Hora extra " & l_str_marca, 70, 1), 1, 70)
        Dim l_obj_equipo As New equ_equipo(f_int_equipoModelo(l_int_sucursal, "H1" & l_str_marca, 1150), c_int_usuario)
        Dim l_int_linea As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, l_obj_equipo.a_int_id, l_int_sucursal, New Date(2025, 3, 1))
        Dim l_obj_tarifa As New alq_tarifa(c_int_usuario) With {.a_int_id_detalleAlquiler = l_int_linea, .a_int_id_itemDocumento = l_int_horas, .a_int_id_tipoTarifa = 1, .a_dbl_horasIncluidas = 100}
        Assert.Equal("", l_obj_tarifa.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_tarifaExtra As New alq_tarifa(c_int_usuario) With {.a_int_id_detalleAlquiler = l_int_linea, .a_int_id_itemDocumento = l_int_extra, .a_int_id_tipoTarifa = CInt(enu_tipoTarifa.PeriodoExtra)}
        Assert.Equal("", l_obj_tarifaExtra.f_strInsertar(c_str_uid, c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into equ_trazabilidad (eid, active, id_equipo, fecha_ff, horometro, id_tipoTrazabilidad) values ('01', 1, " & l_obj_equipo.a_int_id & ", '2025-02-28', 1000, 7)")
        Dim l_obj_pago As equ_detallePagoAlquiler = f_obj_lineaPago(l_obj_equipo.a_int_id)

        ' 1150 - 1000 - 10 de standby = 140 horas: 100 incluidas y 40 extra.
        Assert.Equal("", Alquiler.f_str_insertarSerialADocumento(l_obj_equipo, l_int_pre, 0, l_obj_pago, "Marzo ", l_int_horas, l_int_linea, 10, 1150, 50, New Date(2025, 3, 1), c_int_usuario, c_str_eid, c_str_uid))

        Dim l_dtt As DataTable = f_dtt("select i.cantidadPlaneado, i.valorUnitarioPlaneado, i.totalPlaneado, i.itemDocumento_codigo from equ_detallePagoAlquiler p join doc_itemDocumento i on i.id=p.id_itemDocumento where p.id_equipo=" & l_obj_equipo.a_int_id & " order by p.id")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(5000.0, CDbl(l_dtt.Rows(0)("totalPlaneado")))
        Assert.Equal(40.0, CDbl(l_dtt.Rows(1)("cantidadPlaneado")))
        Assert.Equal(2800.0, CDbl(l_dtt.Rows(1)("totalPlaneado")))
        Assert.Equal("H1" & l_str_marca, l_dtt.Rows(1)("itemDocumento_codigo"))

        ' Un elemento que no es por horas se cobra por unidad.
        Dim l_obj_pagoUnidad As equ_detallePagoAlquiler = f_obj_lineaPago(l_obj_equipo.a_int_id)
        Assert.Equal("", Alquiler.f_str_insertarSerialADocumento(l_obj_equipo, l_int_pre, 650, l_obj_pagoUnidad, "Marzo ", f_int_item(l_obj_doc.a_int_id, f_int_catalogo("Mes " & l_str_marca, 650), 1, 650), l_int_linea, 0, 0, 0, Now, c_int_usuario, c_str_eid, c_str_uid))
        Dim l_obj_item As New doc_itemDocumento(New equ_detallePagoAlquiler(l_obj_pagoUnidad.a_int_id, c_int_usuario).a_int_id_itemDocumento, c_int_usuario)
        Assert.Equal(650.0, l_obj_item.a_dbl_totalPlaneado)
        Assert.Equal("Marzo H1" & l_str_marca & " entre " & CStr(New Date(2025, 3, 1)) & " y " & CStr(New Date(2025, 3, 31)), l_obj_item.a_str_itemDocumento)
    End Sub

    <Fact>
    Public Sub ALQ_9_cuentaLosDiasDeStandByDelEquipo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_equipo As Integer = f_int_equipoModelo(l_int_sucursal, "B1" & l_str_marca, 0)
        tablas.f_dtt_ejecutarcomando("update equ_equipo set promedioHoras=8 where id=" & l_int_equipo)
        Dim l_int_ot As Integer = f_int_ot(l_int_equipo, 0, l_int_tercero)
        ' Más de la mitad del promedio (4 h) el 2 de marzo; menos el 3; nada el 4.
        s_programacion(l_int_ot, New Date(2025, 3, 2, 8, 0, 0), 5)
        s_programacion(l_int_ot, New Date(2025, 3, 3, 8, 0, 0), 2)
        s_programacion(l_int_ot, New Date(2025, 3, 6, 9, 0, 0), 6)
        Assert.Equal(1, doc_Alquiler.f_int_diasStandByXEquipo(l_int_equipo, New Date(2025, 3, 1, 15, 0, 0), New Date(2025, 3, 6, 9, 0, 0), c_str_eid))
        Assert.Equal(2, Alquiler.f_int_diasStandByXEquipo(l_int_equipo, New Date(2025, 3, 1), New Date(2025, 3, 7), c_str_eid))
    End Sub
#End Region

#Region "ALQ-10: tarifas de las líneas del alquiler"
    <Fact>
    Public Sub ALQ_10_tarificaLasLineasConLasListasDePrecioDelAlquiler()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_int_linea1 As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "K1" & l_str_marca, 0), l_int_sucursal, New Date(2025, 4, 1))
        Dim l_int_linea2 As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "K2" & l_str_marca, 0), l_int_sucursal, New Date(2025, 4, 1))
        ' La lista de la sucursal: precio propio para un catálogo y 15% de descuento para un tipo.
        Dim l_int_conPrecio As Integer = f_int_catalogo("Grua " & l_str_marca, 1000)
        Dim l_int_conDescuento As Integer = f_int_catalogo("Andamio " & l_str_marca, 300)
        Dim l_int_lista As Integer = CInt(f_obj_valor("insert into cat_listaPrecio (eid, active, listaPrecio) values ('01', 1, 'Lista " & l_str_marca & "'); select last_insert_id()"))
        tablas.f_dtt_ejecutarcomando("insert into ter_sucursal_listaprecio (eid, active, id_sucursal, id_listaprecio) values ('01', 1, " & l_int_sucursal & ", " & l_int_lista & ")")
        tablas.f_dtt_ejecutarcomando("insert into cat_catalogo_listaPrecio (eid, active, id_listaPrecio, id_catalogo, precioventa) values ('01', 1, " & l_int_lista & ", " & l_int_conPrecio & ", 800)")
        tablas.f_dtt_ejecutarcomando("insert into cat_tipoCatalogo_listaPrecio (eid, active, id_listaprecio, id_tipocatalogo, porcentaje) values ('01', 1, " & l_int_lista & ", " & New cat_catalogo(l_int_conDescuento, c_int_usuario).a_int_id_tipoCatalogo & ", 15)")
        Dim l_int_item As Integer = f_int_item(l_obj_doc.a_int_id, l_int_conDescuento, 1, 300)
        Dim l_obj_tarifa As New alq_tarifa(c_int_usuario) With {.a_int_id_detalleAlquiler = l_int_linea2, .a_int_id_itemDocumento = l_int_item, .a_int_id_tipoTarifa = 1, .a_dbl_horasIncluidas = 4}
        Assert.Equal("", l_obj_tarifa.f_strInsertar(c_str_uid, c_str_eid))

        Dim l_dtt As New DataTable
        For Each l_str As String In {"id", "id_itemdocumento", "id_catalogo", "id_detalle", "id_tipotarifa", "cantidadincluida"}
            l_dtt.Columns.Add(l_str, GetType(Integer))
        Next
        l_dtt.Columns.Add("horasincluida", GetType(Double))
        l_dtt.Rows.Add(0, 0, l_int_conPrecio, l_int_linea1, 1, 2, 8.0)
        l_dtt.Rows.Add(0, l_int_item, l_int_conDescuento, l_int_linea1, 2, 1, 0.0)
        l_dtt.Rows.Add(l_obj_tarifa.a_int_id, l_int_item, l_int_conDescuento, l_int_linea2, 1, 3, 6.0)

        Dim l_dtt_resultado As DataTable = doc_Alquiler.f_dtt_crearTarifas(l_dtt, l_obj_doc.a_int_id, c_int_usuario, c_str_eid, c_str_uid)

        Assert.All(l_dtt_resultado.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("", r("error").ToString))
        ' La línea nueva con el precio de la lista y su tarifa.
        Dim l_dtr As DataRow = f_dtt("select i.valorUnitarioPlaneado, t.horasIncluidas, t.cantidadIncluida, t.tarifa from alq_tarifa t join doc_itemDocumento i on i.id=t.id_itemDocumento where i.id_documento=" & l_obj_doc.a_int_id & " and i.id_catalogo=" & l_int_conPrecio).Rows(0)
        Assert.Equal(800.0, CDbl(l_dtr("valorUnitarioPlaneado")))
        Assert.Equal(8.0, CDbl(l_dtr("horasIncluidas")))
        Assert.Equal(2, CInt(l_dtr("cantidadIncluida")))
        Assert.Equal("Grua " & l_str_marca, l_dtr("tarifa"))
        ' La línea existente toma el descuento del tipo; su tarifa se agrega a una línea y se actualiza en la otra.
        Assert.Equal(15.0, New doc_itemDocumento(l_int_item, c_int_usuario).a_dbl_porcdto)
        Assert.Equal(1, CInt(f_obj_valor("select count(*) from alq_tarifa where id_tipoTarifa=2 and id_itemDocumento=" & l_int_item & " and id_detalleAlquiler=" & l_int_linea1)))
        Dim l_obj_tarifaGuardada As New alq_tarifa(l_obj_tarifa.a_int_id, c_int_usuario)
        Assert.Equal(6.0, l_obj_tarifaGuardada.a_dbl_horasIncluidas)
        Assert.Equal(3, l_obj_tarifaGuardada.a_int_cantidadIncluida)
    End Sub

    <Fact>
    Public Sub ALQ_10_registraLasTarifasDeLasLineasDespachadas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_int_linea As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "G1" & l_str_marca, 0), l_int_sucursal, New Date(2025, 4, 1))
        Dim l_int_item As Integer = f_int_item(l_obj_doc.a_int_id, f_int_catalogo("Mes " & l_str_marca, 900), 1, 900)
        Dim l_int_catalogo As Integer = f_int_catalogo("Operador " & l_str_marca, 120)
        Dim l_int_ajeno As Integer = f_int_item(f_obj_alquiler(l_int_tercero, "otro" & l_str_marca).a_int_id, l_int_catalogo, 1, 120)
        Dim l_dtt As New DataTable
        For Each l_str As String In {"id_itemdocumento", "id_detallealquiler", "id_tipotarifa", "horasincluida", "id_catalogo", "error"}
            l_dtt.Columns.Add(l_str)
        Next
        l_dtt.Rows.Add(l_int_item, l_int_linea, 1, 8, 0)
        l_dtt.Rows.Add(l_int_ajeno, l_int_linea, 2, 0, l_int_catalogo)

        ' Con una fila sin ítem no se registra ninguna.
        l_dtt.Rows.Add(0, l_int_linea, 3, 0, 0)
        doc_Alquiler.f_dtt_registrartarifas(l_dtt, l_obj_doc.a_int_id, c_int_usuario, c_str_eid, c_str_uid)
        Assert.Equal(0, CInt(f_obj_valor("select count(*) from alq_tarifa where id_detalleAlquiler=" & l_int_linea)))

        l_dtt.Rows.RemoveAt(2)
        Dim l_dtt_resultado As DataTable = doc_Alquiler.f_dtt_registrartarifas(l_dtt, l_obj_doc.a_int_id, c_int_usuario, c_str_eid, c_str_uid)
        Assert.All(l_dtt_resultado.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("", r("error").ToString))
        Dim l_dtt_tarifas As DataTable = f_dtt("select id_itemDocumento, id_tipoTarifa, horasIncluidas, tarifa from alq_tarifa where id_detalleAlquiler=" & l_int_linea & " order by id_tipoTarifa")
        Assert.Equal(2, l_dtt_tarifas.Rows.Count)
        Assert.Equal(l_int_item, CInt(l_dtt_tarifas.Rows(0)("id_itemDocumento")))
        Assert.Equal(8.0, CDbl(l_dtt_tarifas.Rows(0)("horasIncluidas")))
        Assert.Equal("Item " & New doc_itemDocumento(l_int_item, c_int_usuario).a_int_id_catalogo, l_dtt_tarifas.Rows(0)("tarifa"))
        ' Un ítem que no es del alquiler se agrega al alquiler con el precio del catálogo.
        Assert.Equal("Operador " & l_str_marca, l_dtt_tarifas.Rows(1)("tarifa"))
        Assert.Equal(120.0, CDbl(f_obj_valor("select valorUnitarioPlaneado from doc_itemDocumento where id_catalogo=" & l_int_catalogo & " and id_documento=" & l_obj_doc.a_int_id)))
    End Sub
#End Region

#Region "ALQ-11: consultas de documentos del alquiler"
    ''' <summary>Una remisión (RS) o una entrada (EN) del alquiler en la sucursal, cerrada en la fecha, con una línea del catálogo.</summary>
    Private Shared Function f_int_movimiento(ByVal p_bol_salida As Boolean, ByVal p_int_padre As Integer, ByVal p_int_sucursal As Integer, ByVal p_dat_cierre As Date, ByVal p_int_catalogo As Integer, ByVal p_dbl_cantidad As Double) As Integer
        Dim l_int_id As Integer
        If p_bol_salida Then
            Dim l_obj As New doc_documento_salida(c_int_usuario) With {.a_int_id_subtipoDocumento = 7, .a_int_id_documento = p_int_padre, .a_int_id_sucursal = p_int_sucursal, .a_dat_fechaCierre_ff = p_dat_cierre, .a_int_id_estadoTipoDocumento = 64, .a_str_prefijo = "RS"}
            Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
            l_int_id = l_obj.a_int_id
        Else
            Dim l_obj As New doc_documento_entrada(c_int_usuario) With {.a_int_id_subtipoDocumento = 6, .a_int_id_documento = p_int_padre, .a_int_id_sucursal = p_int_sucursal, .a_dat_fechaCierre_ff = p_dat_cierre, .a_int_id_estadoTipoDocumento = 54, .a_str_prefijo = "EN"}
            Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
            l_int_id = l_obj.a_int_id
        End If
        If p_int_catalogo > 0 Then
            Dim l_int_item As Integer = f_int_item(l_int_id, p_int_catalogo, p_dbl_cantidad, 10)
            tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set cantidadEjecutado=" & p_dbl_cantidad & " where id=" & l_int_item)
        End If
        Return l_int_id
    End Function

    <Fact>
    Public Sub ALQ_11_consultaLoFacturadoYLosDocumentosDelAlquiler()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_int_catalogo As Integer = f_int_catalogo("Andamio " & l_str_marca, 10)
        ' Dos equipos facturados, uno sin facturar y un elemento no serializado facturado.
        Dim l_intV_lineas As Integer() = {f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "I1" & l_str_marca, 0), l_int_sucursal, New Date(2025, 1, 2)),
                                          f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "I2" & l_str_marca, 0), l_int_sucursal, New Date(2025, 1, 2)),
                                          f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "I3" & l_str_marca, 0), l_int_sucursal, New Date(2025, 1, 2)),
                                          f_int_linea(l_obj_doc.a_int_id, 0, 5, New Date(2025, 1, 2))}
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set fechaUltimaFactura_fh='2025-02-01' where id in (" & l_intV_lineas(0) & "," & l_intV_lineas(3) & ")")
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set fechaUltimaFactura_fh='2025-03-01' where id=" & l_intV_lineas(1))
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set id_catalogo=" & l_int_catalogo & " where id=" & l_intV_lineas(3))

        Assert.Equal({l_intV_lineas(1), l_intV_lineas(0)}, doc_Alquiler.f_dtt_facturasAlquilerEquipo(l_obj_doc.a_int_id, c_str_eid).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())
        Assert.Equal({l_intV_lineas(3)}, doc_Alquiler.f_dtt_facturasAlquilerNoSerializado(l_obj_doc.a_int_id, c_str_eid).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())

        ' Los documentos que cuelgan del alquiler.
        Dim l_int_rs As Integer = f_int_movimiento(True, l_obj_doc.a_int_id, l_int_sucursal, New Date(2025, 2, 1), l_int_catalogo, 10)
        Dim l_int_en As Integer = f_int_movimiento(False, l_obj_doc.a_int_id, l_int_sucursal, New Date(2025, 2, 10), l_int_catalogo, 4)
        Dim l_int_ot As Integer = f_int_ot(0, l_obj_doc.a_int_id, l_int_tercero)
        Assert.Equal(4, doc_Alquiler.f_dtt_docsEnAlquiler(l_int_rs, c_str_eid).Rows.Count)
        Assert.Equal(0, doc_Alquiler.f_dtt_docsEnAlquiler(l_int_ot, c_str_eid).Rows.Count)
        Dim l_int_alquiler As Integer = -1
        Assert.True(doc_Alquiler.f_bol_perteneceAUnAlquiler(l_int_rs, l_int_alquiler))
        Assert.Equal(l_obj_doc.a_int_id, l_int_alquiler)
        Assert.False(doc_Alquiler.f_bol_perteneceAUnAlquiler(l_int_ot, l_int_alquiler))
        Assert.Equal(0, l_int_alquiler)
        Assert.True(doc_Alquiler.f_bol_docHijoALQ(New doc_documento(l_int_en, c_int_usuario)))
        Assert.False(doc_Alquiler.f_bol_docHijoALQ(New doc_documento(l_obj_doc.a_int_id, c_int_usuario)))
        ' Solo la remisión tiene movimiento de equipos en el alquiler.
        tablas.f_dtt_ejecutarcomando("insert into equ_trazabilidad (eid, active, id_equipo, id_documento, `id_documento.alquiler`) values ('01', 1, 1, " & l_int_rs & ", " & l_obj_doc.a_int_id & ")")
        Assert.True(New doc_Alquiler().f_bol_registroTraza(l_int_rs))
        Assert.False(New doc_Alquiler().f_bol_registroTraza(l_int_en))

        ' Saldo de un elemento no serializado en la sucursal: lo despachado menos lo devuelto a la fecha.
        Assert.Equal(10.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(New Date(2025, 2, 5), l_obj_doc.a_int_id, l_int_catalogo, l_int_sucursal, 0))
        Assert.Equal(6.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(New Date(2025, 3, 1), l_obj_doc.a_int_id, l_int_catalogo, l_int_sucursal, 0))
        Assert.Equal(10.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(New Date(2025, 3, 1), l_obj_doc.a_int_id, l_int_catalogo, l_int_sucursal, l_int_en))
        Assert.Equal(0.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(New Date(2025, 3, 1), l_obj_doc.a_int_id, l_int_catalogo, l_int_sucursal + 1, 0))
    End Sub

    <Fact>
    Public Sub ALQ_11_sucursalesYSubtipoDeAlquiler()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Assert.False(doc_Alquiler.f_bol_sucursalParaAlquiler(l_int_sucursal, c_str_eid))
        tablas.f_dtt_ejecutarcomando("update ter_sucursal set paraAlquiler=1 where id=" & l_int_sucursal)
        Assert.True(doc_Alquiler.f_bol_sucursalParaAlquiler(l_int_sucursal, c_str_eid))
        Assert.Equal(16, doc_Alquiler.f_int_subtipoAlquiler(c_str_eid))
        Assert.Equal(16, Alquiler.f_int_subtipoAlquiler(c_str_eid))
        Assert.Equal(0, Alquiler.f_int_subtipoAlquiler("99"))
    End Sub
#End Region

#Region "ALQ-12: estado de alquiler y reserva de los equipos"
    <Fact>
    Public Sub ALQ_12_diceEnQueAlquilerEstaOQuienReservaCadaEquipo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_patio As Integer = Datos.f_int_sucursal(l_int_tercero, "Patio " & l_str_marca)
        tablas.f_dtt_ejecutarcomando("update ter_sucursal set paraAlquiler=1 where id=" & l_int_patio)
        Dim l_int_alq1 As Integer = f_obj_alquiler(l_int_tercero, "1" & l_str_marca).a_int_id
        Dim l_int_alq2 As Integer = f_obj_alquiler(l_int_tercero, "2" & l_str_marca).a_int_id
        Dim l_int_alquilado As Integer = f_int_equipoModelo(l_int_sucursal, "A1" & l_str_marca, 0)
        Dim l_int_doble As Integer = f_int_equipoModelo(l_int_sucursal, "A2" & l_str_marca, 0)
        Dim l_int_libre As Integer = f_int_equipoModelo(l_int_sucursal, "A3" & l_str_marca, 0)
        Dim l_int_reservado As Integer = f_int_equipoModelo(l_int_patio, "A4" & l_str_marca, 0)
        f_int_lineaAlquilada(l_int_alq1, l_int_alquilado, l_int_sucursal, New Date(2025, 1, 5))
        f_int_lineaAlquilada(l_int_alq1, l_int_doble, l_int_sucursal, New Date(2025, 1, 5))
        f_int_lineaAlquilada(l_int_alq2, l_int_doble, l_int_sucursal, New Date(2025, 1, 6))
        f_int_linea(l_int_alq2, l_int_reservado, 10, Today.AddDays(10), 1, l_int_patio)
        ' Una línea ya devuelta no cuenta.
        Dim l_int_devuelta As Integer = f_int_lineaAlquilada(l_int_alq2, l_int_libre, l_int_sucursal, New Date(2025, 1, 5))
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set fechaDevolucion_ff='2025-02-01' where id=" & l_int_devuelta)
        Dim l_str_equipos As String = l_int_alquilado & "," & l_int_doble & "," & l_int_libre & "," & l_int_reservado

        Assert.Equal(l_int_alq1 & ",-1,0,0", Equipo.f_str_alquilerDeEquipos(l_str_equipos, c_str_eid))
        Assert.Equal(l_int_alq1.ToString, Equipo.f_int_alquilerDelEquipo(l_int_alquilado, c_str_eid))
        Assert.Equal("0,0,0," & l_int_alq2, Equipo.f_str_EquiposReservados(l_str_equipos, c_str_eid))
        Assert.Equal(l_int_alq2, Equipo.f_int_equipoReservado(l_int_reservado, c_str_eid))
        Assert.Equal(doc_Alquiler.enu_estadoEquipo.alquilado, Equipo.f_enu_estadoAlquilerEquipo(l_int_alquilado, l_int_alq1))
        Assert.Equal(doc_Alquiler.enu_estadoEquipo.reservado, Equipo.f_enu_estadoAlquilerEquipo(l_int_reservado, l_int_alq2))
        Assert.Equal(doc_Alquiler.enu_estadoEquipo.duplicado, Equipo.f_enu_estadoAlquilerEquipo(l_int_libre, l_int_alq1))
    End Sub

    <Fact>
    Public Sub ALQ_12_detallaLosAlquileresAbiertosYElAlquilerActualDelEquipo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        tablas.f_dtt_ejecutarcomando("update ter_tercero set tercero_nombreCorto='Cli" & l_str_marca & "' where id=" & l_int_tercero)
        Dim l_int_alquilado As Integer = f_int_equipoModelo(l_int_sucursal, "W1" & l_str_marca, 0)
        Dim l_int_reservado As Integer = f_int_equipoModelo(l_int_sucursal, "W2" & l_str_marca, 0)
        Dim l_int_libre As Integer = f_int_equipoModelo(l_int_sucursal, "W3" & l_str_marca, 0)
        Dim l_int_linea1 As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, l_int_alquilado, l_int_sucursal, New Date(2025, 1, 5))
        Dim l_int_linea2 As Integer = f_int_linea(l_obj_doc.a_int_id, l_int_reservado, 10, Today.AddDays(10), 1, l_int_sucursal)
        Dim l_str_alquilado As String = "al Cli" & l_str_marca & " " & FormatDateTime(New Date(2025, 1, 5), DateFormat.ShortDate)
        Dim l_str_reservado As String = "re Cli" & l_str_marca & " " & FormatDateTime(Today.AddDays(10), DateFormat.ShortDate)

        Assert.Equal(l_int_linea1 & "$" & l_str_alquilado & ",0," & l_int_linea2 & "$" & l_str_reservado,
                     Equipo.f_str_alquilerDeEquiposDetalle(l_int_alquilado & "," & l_int_libre & "," & l_int_reservado, c_str_eid))

        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id_equipo", GetType(Integer))
        l_dtt.Columns.Add("equipo_serial", GetType(String))
        l_dtt.Rows.Add(l_int_alquilado, "W1" & l_str_marca)
        l_dtt.Rows.Add(l_int_libre, "W3" & l_str_marca)
        l_dtt = Equipo.f_dtt_alquilerDeEquipos(l_dtt, c_str_eid)
        Assert.Equal(l_int_linea1.ToString, l_dtt.Rows(0)("id_alquilerEquipo"))
        Assert.Equal(l_str_alquilado, l_dtt.Rows(0)("detalleAlquilerEquipo"))
        Assert.Equal("0", l_dtt.Rows(1)("id_alquilerEquipo"))
        Assert.Equal("", l_dtt.Rows(1)("detalleAlquilerEquipo"))

        ' El alquiler actual es aquel con un número impar de movimientos del equipo.
        Dim l_int_rs As Integer = f_int_movimiento(True, l_obj_doc.a_int_id, l_int_sucursal, New Date(2025, 1, 5), 0, 0)
        tablas.f_dtt_ejecutarcomando("insert into equ_trazabilidad (eid, active, id_equipo, id_documento, `id_documento.alquiler`) values ('01', 1, " & l_int_alquilado & ", " & l_int_rs & ", " & l_obj_doc.a_int_id & ")")
        Assert.Equal(l_obj_doc.a_int_id, New doc_Alquiler().f_int_obtenerAlquilerActualEquipo(l_int_alquilado))
        tablas.f_dtt_ejecutarcomando("insert into equ_trazabilidad (eid, active, id_equipo, `id_documento.alquiler`) values ('01', 1, " & l_int_alquilado & ", " & l_obj_doc.a_int_id & ")")
        Assert.Equal(0, New doc_Alquiler().f_int_obtenerAlquilerActualEquipo(l_int_alquilado))
        ' Un equipo del cliente del alquiler del documento.
        Assert.True(New doc_Alquiler().f_bol_equipoEstaAlquiler(l_int_alquilado, l_int_rs))
        Assert.False(New doc_Alquiler().f_bol_equipoEstaAlquiler(f_int_equipoModelo(Datos.f_int_sucursal(Datos.f_int_tercero("Otro " & l_str_marca), "Otra"), "W4" & l_str_marca, 0), l_int_rs))
    End Sub
#End Region

#Region "ALQ-13: el alquiler al cerrar o cancelar despachos y devoluciones"
    ''' <summary>Enlaza la línea del alquiler con un ítem nuevo del documento (el serial o el elemento despachado).</summary>
    Private Shared Function f_int_enlace(ByVal p_int_documento As Integer, ByVal p_int_linea As Integer, ByVal p_int_catalogo As Integer, ByVal p_dbl_cantidad As Double) As Integer
        Dim l_int_item As Integer = f_int_item(p_int_documento, p_int_catalogo, p_dbl_cantidad, 10)
        tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set cantidadEjecutado=" & p_dbl_cantidad & " where id=" & l_int_item)
        Dim l_obj As New alq_detallealquiler_itemdocumento(c_int_usuario) With {.a_int_id_detallealquiler = p_int_linea, .a_int_id_itemdocumento = l_int_item}
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_int_item
    End Function

    Private Shared Sub s_traza(ByVal p_int_equipo As Integer, ByVal p_int_documento As Integer, ByVal p_int_alquiler As Integer)
        tablas.f_dtt_ejecutarcomando("insert into equ_trazabilidad (eid, active, id_equipo, id_documento, `id_documento.alquiler`, fecha_ff) values ('01', 1, " & p_int_equipo & ", " & p_int_documento & ", " & p_int_alquiler & ", '2025-01-01')")
    End Sub

    <Fact>
    Public Sub ALQ_13_alCerrarLaRemisionLasLineasQuedanAlquiladas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_obj_otro As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, "otro" & l_str_marca)
        Dim l_int_catalogo As Integer = f_int_catalogo("Andamio " & l_str_marca, 10)
        Dim l_dat_cierre As New Date(2025, 5, 20)
        Dim l_int_rs As Integer = f_int_movimiento(True, l_obj_doc.a_int_id, l_int_sucursal, l_dat_cierre, 0, 0)
        ' Dos equipos reservados en este alquiler; uno de ellos también reservado en otro.
        Dim l_intV_equipos As Integer() = {f_int_equipoModelo(l_int_sucursal, "C1" & l_str_marca, 0), f_int_equipoModelo(l_int_sucursal, "C2" & l_str_marca, 0)}
        Dim l_intV_lineas As New List(Of Integer)
        For Each l_int_equipo As Integer In l_intV_equipos
            l_intV_lineas.Add(f_int_linea(l_obj_doc.a_int_id, l_int_equipo, 100, New Date(1900, 1, 1), 1, l_int_sucursal))
            f_int_enlace(l_int_rs, l_intV_lineas.Last, l_int_catalogo + 1000000, 1)
            s_traza(l_int_equipo, l_int_rs, l_obj_doc.a_int_id)
        Next
        Dim l_int_reservaOtro As Integer = f_int_linea(l_obj_otro.a_int_id, l_intV_equipos(0), 100, New Date(1900, 1, 1), 1, l_int_sucursal)
        ' Un elemento no serializado reservado para la sucursal.
        Dim l_int_lineaElemento As Integer = f_int_linea(l_obj_doc.a_int_id, 0, 5, New Date(1900, 1, 1), 1, l_int_sucursal)
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set id_catalogo=" & l_int_catalogo & " where id=" & l_int_lineaElemento)
        f_int_enlace(l_int_rs, l_int_lineaElemento, l_int_catalogo, 10)

        Assert.Equal("", doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_rs, c_int_usuario), l_obj_doc.a_int_id, c_str_uid, l_dat_cierre, c_str_eid, c_int_usuario))

        For Each l_int_linea As Integer In l_intV_lineas
            Dim l_obj_linea As New equ_detalleAlquiler(l_int_linea, c_int_usuario)
            Assert.Equal(2, l_obj_linea.a_int_estadoalquiler)
            Assert.Equal("ALQ", l_obj_linea.a_str_detalleAlquiler_codigo)
            Assert.Equal(l_dat_cierre, l_obj_linea.a_dat_fechaDespacho_ff)
        Next
        Dim l_obj_elemento As New equ_detalleAlquiler(l_int_lineaElemento, c_int_usuario)
        Assert.Equal(10, l_obj_elemento.a_int_cantidadAlquilada)
        Assert.Equal(2, l_obj_elemento.a_int_estadoalquiler)
        Assert.Equal(l_dat_cierre, l_obj_elemento.a_dat_fechaDespacho_ff)
        ' La reserva del mismo equipo en el otro alquiler queda perdida.
        Dim l_obj_perdida As New equ_detalleAlquiler(l_int_reservaOtro, c_int_usuario)
        Assert.Equal(4, l_obj_perdida.a_int_estadoalquiler)
        Assert.Equal("PER", l_obj_perdida.a_str_detalleAlquiler_codigo)
        Assert.Contains("Reserva perdida por: RS-", l_obj_perdida.a_str_detalleAlquiler)

        ' Las trazas del despacho toman la fecha de cierre.
        Assert.Equal("", Equipo.f_str_actualizarTrazasEquipoAlquiler(New doc_documento(l_int_rs, c_int_usuario), l_dat_cierre, c_int_usuario))
        Assert.Equal(2, CInt(f_obj_valor("select count(*) from equ_trazabilidad where fecha_ff='2025-05-20' and id_documento=" & l_int_rs)))

        ' Un despacho no serializado a una sucursal sin línea propia es un error de lógica.
        Dim l_int_sucursal2 As Integer = Datos.f_int_sucursal(l_int_tercero, "Otra " & l_str_marca)
        Dim l_int_rs2 As Integer = f_int_movimiento(True, l_obj_doc.a_int_id, l_int_sucursal2, l_dat_cierre, 0, 0)
        f_int_enlace(l_int_rs2, l_int_lineaElemento, l_int_catalogo, 3)
        Dim l_exc As Exception = Assert.ThrowsAny(Of Exception)(Function() doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_rs2, c_int_usuario), l_obj_doc.a_int_id, c_str_uid, l_dat_cierre, c_str_eid, c_int_usuario))
        Assert.StartsWith("Error de LOGICA en SAMM", l_exc.Message)
    End Sub

    <Fact>
    Public Sub ALQ_13_alCerrarLasEntradasLasLineasQuedanDevueltas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_int_catalogo As Integer = f_int_catalogo("Andamio " & l_str_marca, 10)
        ' Despachados: un equipo y 10 andamios.
        f_int_movimiento(True, l_obj_doc.a_int_id, l_int_sucursal, New Date(2025, 5, 1), l_int_catalogo, 10)
        Dim l_int_equipo As Integer = f_int_equipoModelo(l_int_sucursal, "U1" & l_str_marca, 0)
        Dim l_int_linea As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, l_int_equipo, l_int_sucursal, New Date(2025, 5, 1))
        Dim l_int_lineaElemento As Integer = f_int_linea(l_obj_doc.a_int_id, 0, 5, New Date(2025, 5, 1), 2, l_int_sucursal)
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set id_catalogo=" & l_int_catalogo & ", cantidadAlquilada=10 where id=" & l_int_lineaElemento)

        ' Primera entrada: el equipo (ya devuelto por la página) y 4 andamios.
        tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set estadoalquiler=3, detalleAlquiler_codigo='DEV', fechaDevolucion_ff='2025-05-30' where id=" & l_int_linea)
        Dim l_int_en1 As Integer = f_int_movimiento(False, l_obj_doc.a_int_id, l_int_sucursal, New Date(2025, 6, 1), 0, 0)
        f_int_enlace(l_int_en1, l_int_linea, l_int_catalogo + 1000000, 1)
        s_traza(l_int_equipo, l_int_en1, l_obj_doc.a_int_id)
        f_int_enlace(l_int_en1, l_int_lineaElemento, l_int_catalogo, 4)
        Assert.Equal("", doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_en1, c_int_usuario), l_obj_doc.a_int_id, c_str_uid, New Date(2025, 6, 1), c_str_eid, c_int_usuario))
        Dim l_obj_linea As New equ_detalleAlquiler(l_int_linea, c_int_usuario)
        Assert.Equal(3, l_obj_linea.a_int_estadoalquiler)
        Assert.Equal("DEV", l_obj_linea.a_str_detalleAlquiler_codigo)
        Assert.Equal(New Date(2025, 6, 1), l_obj_linea.a_dat_fechaDevolucion_ff)
        Dim l_obj_elemento As New equ_detalleAlquiler(l_int_lineaElemento, c_int_usuario)
        Assert.Equal(6, l_obj_elemento.a_int_cantidadAlquilada)
        Assert.Equal(2, l_obj_elemento.a_int_estadoalquiler)
        Assert.Equal(New Date(2025, 6, 1), l_obj_elemento.a_dat_fechaDevolucion_ff)

        ' Segunda entrada con los 6 restantes: el elemento queda devuelto.
        Dim l_int_en2 As Integer = f_int_movimiento(False, l_obj_doc.a_int_id, l_int_sucursal, New Date(2025, 6, 15), 0, 0)
        f_int_enlace(l_int_en2, l_int_lineaElemento, l_int_catalogo, 6)
        Assert.Equal("", doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_en2, c_int_usuario), l_obj_doc.a_int_id, c_str_uid, New Date(2025, 6, 15), c_str_eid, c_int_usuario))
        l_obj_elemento = New equ_detalleAlquiler(l_int_lineaElemento, c_int_usuario)
        Assert.Equal(0, l_obj_elemento.a_int_cantidadAlquilada)
        Assert.Equal(3, l_obj_elemento.a_int_estadoalquiler)
        Assert.Equal(New Date(2025, 6, 15), l_obj_elemento.a_dat_fechaDevolucion_ff)

        ' Si se cancela la primera entrada, la cantidad se rehace con los documentos cerrados restantes.
        tablas.f_dtt_ejecutarcomando("update doc_documento set id_estadoTipoDocumento=55 where id=" & l_int_en1)
        Assert.Equal("", doc_Alquiler.f_str_ajustarItemscancelados(New doc_documento(l_int_en1, c_int_usuario), c_int_usuario))
        l_obj_elemento = New equ_detalleAlquiler(l_int_lineaElemento, c_int_usuario)
        Assert.Equal(4, l_obj_elemento.a_int_cantidadAlquilada)
        Assert.Equal("ALQ", l_obj_elemento.a_str_detalleAlquiler_codigo)
    End Sub

    <Fact>
    Public Sub ALQ_13_noCierraConMovimientosFacturadosDespuesDeLaFechaDeCorte()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca, True)
        tablas.f_dtt_ejecutarcomando("update doc_documento set documento_numero=77 where id=" & l_obj_doc.a_int_id)
        Dim l_int_rs As Integer = f_int_movimiento(True, l_obj_doc.a_int_id, l_int_sucursal, New Date(1900, 1, 1), 0, 0)
        For Each l_str_serial As String In {"Y1", "Y2"}
            Dim l_int_linea As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, l_str_serial & l_str_marca, 0), l_int_sucursal, New Date(2025, 5, 1))
            tablas.f_dtt_ejecutarcomando("update equ_detalleAlquiler set fechaUltimaFactura_fh='2025-06-30' where id=" & l_int_linea)
            f_int_enlace(l_int_rs, l_int_linea, f_int_catalogo("Serial " & l_str_serial, 0), 1)
        Next

        ' Antes del último corte facturado no se cierra y queda el comentario.
        Assert.Equal("No se puede cerrar el documento: existen movimientos del alquiler posteriores a la fecha de cierre",
                     doc_Alquiler.f_str_puedecerrarDOCALQ(l_int_rs, l_obj_doc.a_int_id, New Date(2025, 6, 10), c_int_usuario, c_str_eid, c_str_uid))
        Dim l_dtr As DataRow = f_dtt("select documentoComentario, comentario, cerrada from doc_documentoComentario where id_documento=" & l_int_rs).Rows(0)
        Assert.Equal("Cierre con movimientos de alquiler posteriores", l_dtr("documentoComentario"))
        Assert.StartsWith("Existen movimientos con fecha posterior a la fecha de corte: ALQ-77 (", l_dtr("comentario").ToString)
        Assert.True(CBool(l_dtr("cerrada")))
        ' Después del corte sí.
        Assert.Equal("", doc_Alquiler.f_str_puedecerrarDOCALQ(l_int_rs, l_obj_doc.a_int_id, New Date(2025, 7, 1), c_int_usuario, c_str_eid, c_str_uid))

        ' Con preliquidaciones del alquiler fechadas después del corte tampoco.
        Datos.s_config("ots", "subtipoPreliquidacionCliente", "5")
        Dim l_obj_pre As New doc_documento_cotizacion(c_int_usuario) With {.a_int_id_subtipoDocumento = 5, .a_int_id_documento = l_obj_doc.a_int_id, .a_dat_fecha_fh = New Date(2025, 6, 20)}
        Assert.Equal("", l_obj_pre.f_strInsertar(c_str_uid, c_str_eid))
        Assert.Equal("val_No se puede cerrar el documento: existen movimientos del alquiler posteriores a la fecha de cierre",
                     doc_Alquiler.f_str_puedecerrarDOCOCALQ(l_int_rs, l_obj_doc.a_int_id, New Date(2025, 6, 10), c_int_usuario, c_str_eid, c_str_uid))
        Assert.Equal(2, CInt(f_obj_valor("select count(*) from doc_documentoComentario where cerrada=1 and id_documento=" & l_int_rs)))
        Assert.Equal("", doc_Alquiler.f_str_puedecerrarDOCOCALQ(l_int_rs, l_obj_doc.a_int_id, New Date(2025, 6, 25), c_int_usuario, c_str_eid, c_str_uid))
    End Sub

    <Fact>
    Public Sub ALQ_13_alCerrarLaOTDeEntregaLasLineasTomanLaFecha()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_obj_doc As doc_documento_alquiler = f_obj_alquiler(l_int_tercero, l_str_marca)
        Dim l_int_ot As Integer = f_int_ot(0, l_obj_doc.a_int_id, l_int_tercero)
        Dim l_int_alquilada As Integer = f_int_lineaAlquilada(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "J1" & l_str_marca, 0), l_int_sucursal, New Date(2025, 5, 1))
        Dim l_int_devuelta As Integer = f_int_linea(l_obj_doc.a_int_id, f_int_equipoModelo(l_int_sucursal, "J2" & l_str_marca, 0), 10, New Date(2025, 5, 1), 3, l_int_sucursal)
        f_int_enlace(l_int_ot, l_int_alquilada, f_int_catalogo("J1", 0), 1)
        f_int_enlace(l_int_ot, l_int_devuelta, f_int_catalogo("J2", 0), 1)

        Assert.Equal("", doc_Alquiler.f_str_actualizarFechasDetalleAlquiler(New doc_documento(l_int_ot, c_int_usuario), l_obj_doc.a_int_id, c_str_uid, New Date(2025, 7, 2), c_str_eid, c_int_usuario))

        Assert.Equal(New Date(2025, 7, 2), New equ_detalleAlquiler(l_int_alquilada, c_int_usuario).a_dat_fechaDespacho_ff)
        Assert.Equal(New Date(2025, 7, 2), New equ_detalleAlquiler(l_int_devuelta, c_int_usuario).a_dat_fechaDevolucion_ff)
        Assert.Equal(New Date(2025, 5, 1), New equ_detalleAlquiler(l_int_devuelta, c_int_usuario).a_dat_fechaDespacho_ff)
    End Sub
#End Region

#Region "PRE-1 y PRE-2: préstamos"
    ''' <summary>Un préstamo hecho en la fecha dada por un usuario que entrega, con los equipos dados.</summary>
    Private Shared Function f_obj_prestamo(ByVal p_str_marca As String, ByVal p_dat_fecha As Date, ByVal ParamArray p_intV_equipos() As Integer) As equ_prestamo
        Dim l_obj_usuario As New seg_usuario(Datos.f_int_usuario("Entrega " & p_str_marca), c_int_usuario)
        l_obj_usuario.a_str_telefono = "300" & p_str_marca.Substring(0, 4)
        Assert.Equal("", l_obj_usuario.f_strActualizar())
        Dim l_obj As New equ_prestamo(c_int_usuario) With {.a_dat_fechaPrestamo_ff = p_dat_fecha, .a_int_id_usuario_entrego = l_obj_usuario.a_int_id, .a_int_id_estadoPrestamo = 1}
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        For Each l_int_equipo As Integer In p_intV_equipos
            tablas.f_dtt_ejecutarcomando("insert into equ_prestamo_equipo (eid, active, id_prestamo, id_equipo) values ('01', 1, " & l_obj.a_int_id & ", " & l_int_equipo & ")")
        Next
        Return l_obj
    End Function

    Private Shared Function f_dtt_lecturas(ByVal ParamArray p_objV() As Object) As DataTable
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id", GetType(Integer))
        l_dtt.Columns.Add("horometro", GetType(Double))
        l_dtt.Columns.Add("fecha", GetType(Date))
        For i As Integer = 0 To p_objV.Length - 1 Step 3
            l_dtt.Rows.Add(p_objV(i), p_objV(i + 1), p_objV(i + 2))
        Next
        Return l_dtt
    End Function

    <Fact>
    Public Sub PRE_1_prestaLosEquiposALaSucursalDelCliente()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_bodega As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Taller " & l_str_marca), "Taller " & l_str_marca)
        Dim l_int_conHorometro As Integer = f_int_equipoModelo(l_int_bodega, "L1" & l_str_marca, 100)
        Dim l_int_sinHorometro As Integer = f_int_equipoModelo(l_int_bodega, "L2" & l_str_marca, 0, False)
        Dim l_int_movido As Integer = f_int_equipoModelo(l_int_bodega, "L3" & l_str_marca, 0, False)
        ' Este equipo ya tiene un movimiento posterior al préstamo.
        tablas.f_dtt_ejecutarcomando("insert into equ_trazabilidad (eid, active, id_equipo, fecha_ff, id_sucursal) values ('01', 1, " & l_int_movido & ", '2025-04-10', " & l_int_bodega & ")")
        Dim l_dat_prestamo As New Date(2025, 4, 1)
        Dim l_obj_prestamo As equ_prestamo = f_obj_prestamo(l_str_marca, l_dat_prestamo, l_int_conHorometro, l_int_sinHorometro, l_int_movido)
        Dim l_obj_entrega As New seg_usuario(l_obj_prestamo.a_int_id_usuario_entrego, c_int_usuario)

        Assert.Equal("", prestamo.f_str_prestar(l_obj_prestamo, l_int_tercero, l_int_sucursal, f_dtt_lecturas(l_int_conHorometro, 120.0, Now, l_int_sinHorometro, 7.0, Now, l_int_movido, 0.0, Now), c_str_eid, c_str_uid, c_int_usuario))

        For Each l_int_equipo As Integer In {l_int_conHorometro, l_int_sinHorometro, l_int_movido}
            Dim l_dtr As DataRow = f_dtt("select fecha_ff, id_sucursal, id_tercero from equ_trazabilidad where id_tipoTrazabilidad=4 and id_prestamo=" & l_obj_prestamo.a_int_id & " and id_equipo=" & l_int_equipo).Rows(0)
            Assert.Equal(l_dat_prestamo, CDate(l_dtr("fecha_ff")))
            Assert.Equal(l_int_sucursal, CInt(l_dtr("id_sucursal")))
            Assert.Equal(l_int_tercero, CInt(l_dtr("id_tercero")))
        Next
        ' El equipo queda en la sucursal con el contacto de quien lo entregó; la lectura solo en el que lleva horómetro.
        Dim l_obj_equipo As New equ_equipo(l_int_conHorometro, c_int_usuario)
        Assert.Equal(l_int_sucursal, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(l_int_tercero, l_obj_equipo.a_int_id_tercero)
        Assert.Equal("Calle " & l_str_marca, l_obj_equipo.a_str_ubicacion)
        Assert.Equal(l_obj_entrega.a_str_nombre, l_obj_equipo.a_str_nombreContacto)
        Assert.Equal(l_obj_entrega.a_str_telefono, l_obj_equipo.a_str_telefonoContacto)
        Assert.Equal(120.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(l_dat_prestamo, l_obj_equipo.a_dat_ultimaLectura_fh)
        Assert.Equal(0.0, New equ_equipo(l_int_sinHorometro, c_int_usuario).a_dbl_horometroActual)
        Assert.Equal(l_int_bodega, New equ_equipo(l_int_movido, c_int_usuario).a_int_id_sucursal)
        ' El horómetro no retrocede.
        Assert.Equal("", prestamo.f_str_prestar(l_obj_prestamo, l_int_tercero, l_int_sucursal, f_dtt_lecturas(l_int_conHorometro, 90.0, Now), c_str_eid, c_str_uid, c_int_usuario))
        Assert.Equal(120.0, New equ_equipo(l_int_conHorometro, c_int_usuario).a_dbl_horometroActual)

        Assert.Equal("errorGuardar", prestamo.f_str_prestar(l_obj_prestamo, l_int_tercero, l_int_sucursal, Nothing, c_str_eid, c_str_uid, c_int_usuario))
    End Sub

    <Fact>
    Public Sub PRE_2_recibeElPrestamoYListaSusHerramientas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer
        Dim l_int_sucursal As Integer = f_int_cliente(l_str_marca, l_int_tercero)
        Dim l_int_tercero2 As Integer
        Dim l_int_taller As Integer = f_int_cliente("T" & l_str_marca, l_int_tercero2)
        Dim l_int_eq1 As Integer = f_int_equipoModelo(l_int_sucursal, "H1" & l_str_marca, 500)
        Dim l_int_eq2 As Integer = f_int_equipoModelo(l_int_sucursal, "H2" & l_str_marca, 0, False)
        Dim l_obj_prestamo As equ_prestamo = f_obj_prestamo(l_str_marca, New Date(2025, 4, 1), l_int_eq1, l_int_eq2)
        ' Características del primer equipo: color (cambió después del préstamo) y estado (de lista); una variable no cuenta.
        Dim l_int_color As Integer = CInt(f_obj_valor("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Color', 0); select last_insert_id()"))
        Dim l_int_estado As Integer = CInt(f_obj_valor("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Estado', 0); select last_insert_id()"))
        Dim l_int_presion As Integer = CInt(f_obj_valor("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Presion', 1); select last_insert_id()"))
        Dim l_obj_opcion As New equ_opcionAtributo(c_int_usuario) With {.a_int_id_atributo = l_int_estado, .a_str_opcionAtributo = "Bueno"}
        Assert.Equal("", l_obj_opcion.f_strInsertar(c_str_uid, c_str_eid))
        For Each l_objV As Object() In {New Object() {l_int_color, "Rojo", 0, New Date(2025, 3, 1)}, New Object() {l_int_color, "Azul", 0, New Date(2025, 5, 1)},
                                        New Object() {l_int_estado, "", l_obj_opcion.a_int_id, New Date(2025, 3, 2)}, New Object() {l_int_presion, "30", 0, New Date(2025, 3, 3)}}
            Dim l_obj_atributo As New equ_equipoAtributo(c_int_usuario) With {.a_int_id_equipo = l_int_eq1, .a_int_id_atributo = CInt(l_objV(0)), .a_str_equipoAtributo = l_objV(1).ToString, .a_int_id_opcionAtributo = CInt(l_objV(2)), .a_dat_fecha_ff = CDate(l_objV(3))}
            Assert.Equal("", l_obj_atributo.f_strInsertar(c_str_uid, c_str_eid))
        Next

        ' Sin sucursal de destino o sin equipos no se recibe.
        Assert.Equal("sucursalVacia", prestamo.f_str_devolver(l_obj_prestamo, 0, f_dtt_lecturas(l_int_eq1, 450.0, New Date(2025, 5, 2)), c_str_eid, c_str_uid, c_int_usuario))
        Assert.Equal("noEquipos", prestamo.f_str_devolver(l_obj_prestamo, l_int_taller, Nothing, c_str_eid, c_str_uid, c_int_usuario))
        ' Vuelve el primero: el préstamo sigue abierto.
        Assert.Equal("", prestamo.f_str_devolver(l_obj_prestamo, l_int_taller, f_dtt_lecturas(l_int_eq1, 450.0, New Date(2025, 5, 2)), c_str_eid, c_str_uid, c_int_usuario))
        Assert.Equal(1, New equ_prestamo(l_obj_prestamo.a_int_id, c_int_usuario).a_int_id_estadoPrestamo)
        Dim l_obj_equipo As New equ_equipo(l_int_eq1, c_int_usuario)
        Assert.Equal(450.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(l_int_taller, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(l_int_tercero2, l_obj_equipo.a_int_id_tercero)
        Assert.Equal("Ana", l_obj_equipo.a_str_nombreContacto)
        Assert.Equal("555", l_obj_equipo.a_str_telefonoContacto)
        Dim l_dtr As DataRow = f_dtt("select id_tipoTrazabilidad, trazabilidad, horometro, fecha_ff, id_sucursal from equ_trazabilidad where id_tipoTrazabilidad=5 and id_equipo=" & l_int_eq1).Rows(0)
        Assert.Equal("Devuelto por préstamo", l_dtr("trazabilidad"))
        Assert.Equal(New Date(2025, 5, 2), CDate(l_dtr("fecha_ff")))
        ' Vuelve el segundo: el préstamo queda devuelto.
        Assert.Equal("", prestamo.f_str_devolver(l_obj_prestamo, l_int_taller, f_dtt_lecturas(l_int_eq2, 0.0, New Date(2025, 5, 3)), c_str_eid, c_str_uid, c_int_usuario))
        Assert.Equal(3, New equ_prestamo(l_obj_prestamo.a_int_id, c_int_usuario).a_int_id_estadoPrestamo)

        ' Las herramientas del préstamo, con su sucursal actual y sus características al prestarlas.
        Dim l_dtt As DataTable = New prestamo(l_obj_prestamo.a_int_id).f_dttHerramientas(c_str_eid)
        Assert.Equal(2, l_dtt.Rows.Count)
        Dim l_dtr_h1 As DataRow = l_dtt.Select("id_equipo=" & l_int_eq1)(0)
        Assert.Equal("H1" & l_str_marca, l_dtr_h1("equ_equipo_equipo_serial"))
        Assert.Equal(450.0, CDbl(l_dtr_h1("equ_equipo_horometroActual")))
        Assert.Equal(New Date(2025, 5, 2), CDate(l_dtr_h1("equ_prestamo_equipo_fechadevolucion_fh")))
        Assert.Equal("Sucursal T" & l_str_marca, l_dtr_h1("ter_sucursal_sucursal"))
        Assert.Equal("Color: Rojo, Estado: Bueno", l_dtr_h1("equ_equipo_observaciones"))
        Assert.Equal("", l_dtt.Select("id_equipo=" & l_int_eq2)(0)("equ_equipo_observaciones"))
        Assert.Equal(0, New prestamo(0).f_dttHerramientas(c_str_eid).Rows.Count)
    End Sub
#End Region

End Class
