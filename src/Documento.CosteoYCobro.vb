' Works out the cost and the charge price of document items, with shared functions that keep no
' state between calls. f_dbl_costear picks a costing path by catalogue type: warehouse stock cost,
' summed expense detail rows, or a recursive walk over a tempario's components. f_dbl_cobrar
' resolves a price through a chain of lookups that use -1 to mean "no price yet", so each later
' step runs only while the value is still -1. The chain goes from contract, to price list, to
' client tariff, and ends with the catalogue's own sale price. The tariff step can insert a
' separate tariff item into the document and then return 0 for the item being priced.
Partial Public Class Documento

#Region "CIUDADO"

    ''' <summary>
    ''' Builds the description text for an item from the expense's detail rows that belong to the
    ''' same OT and catalogue entry. Rows are joined with " - ", and the item's own saved detail is
    ''' put in front of them. A row in the other state branch replaces the text outright. If the
    ''' expense id is not positive, the result is the empty initial value.
    ''' </summary>
    Private Shared Function f_str_detalleGasto(ByVal p_int_idGasto As Integer, ByVal p_obj_item As capadatos.samm_datos.doc_itemDocumento, ByVal p_int_idUsuario As Integer, Optional ByVal p_str_estadoTipoDocumento As String = "") As Object
        'Funcion responsable de colocar mensaje descriptivo
        Dim dtt_gastoproducto As DataTable
        Dim str_detalleGasto As String = ""
        Dim int_idCatalogo As Integer
        Dim int_pos As Integer = 0
        Dim bol_manDetGas As Boolean = False
        Dim obj_item As capadatos.samm_datos.doc_itemDocumento
        Dim int_contador As Integer = 0

        If p_int_idGasto > 0 Then
            '---busco el detalle del gasto
            dtt_gastoproducto = capadatos.samm_datos.gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("active=1 and gas_detallegasto_id_gasto=" & p_int_idGasto, "id_detalleGasto", "[id_documento.ot] as idOT,gas_detallegasto_id_gasto as idGasto, gas_detallegasto_id_catalogo as idCatalogo,gas_detallegasto_detalleGasto as detallegasto,id_detalleGasto", p_obj_item.f_str_getEid)
            ' Rows come ordered by id_detalleGasto, so the joined text follows that order.
            For Each dtr_producto As DataRow In dtt_gastoproducto.Rows
                'filtro el estado del minidocumento 
                If New capadatos.samm_datos.doc_estadoTipoDocumento(New capadatos.samm_datos.gas_gasto(CInt(dtr_producto("idGasto")), -1).a_int_id_estadoTipoDocumento, -1).a_str_estadoTipoDocumento_codigo <> "APR" Or p_str_estadoTipoDocumento = "CER" Then
                    '---verifico que el producto me corresponde a la Ot del item que se quiere facturar
                    If dtr_producto("idOT") = p_obj_item.a_int_id_documento Then
                        '---verifico que el producto cargado en el gasto sea el mismo del producto del item que seq quiere facturar
                        If dtr_producto("idCatalogo") = p_obj_item.a_int_id_catalogo Then
                            'buscar producto que no es equipamiento en gastos
                            If str_detalleGasto = "" Then
                                ' The first matching row starts the text, and later ones are
                                ' appended. For example, rows "A" then "B" give "A - B".
                                str_detalleGasto = dtr_producto("detallegasto")
                            Else
                                str_detalleGasto += " - " & dtr_producto("detallegasto")
                            End If
                            int_contador = int_contador + 1
                        Else
                            ' A row with a different catalogue entry resets the count, but the
                            ' text gathered so far is kept and the next matching row appends to it.
                            int_contador = 0
                        End If
                    End If
                Else
                    'Aqui el producto es de tipo EQUIPAMIENTO"
                    str_detalleGasto = dtr_producto("detallegasto")
                    ' Marks that the text came from the other branch, so the item's saved detail
                    ' is not put in front of it below.
                    bol_manDetGas = True
                    ' Stops at the first such row, so its text is the only text returned, even if
                    ' matching rows came before it.
                    Exit For
                End If
            Next
            ' The detail is read from an item built from the id, not from the object passed in, so
            ' unsaved edits to the passed item are not used.
            obj_item = New capadatos.samm_datos.doc_itemDocumento(p_obj_item.a_int_id, -1)
            '--- solo si tiene detalle y no tiene gasto tipo equipamiento, 
            '    la pruebo con detalle del item
            If obj_item.a_str_detalle <> "" And bol_manDetGas = False Then
                ' Example: item detail "Revisión" and gathered "A - B" give "Revisión || A - B".
                str_detalleGasto = obj_item.a_str_detalle & " || " & str_detalleGasto
            End If
        End If
        Return str_detalleGasto
    End Function

    ''' <summary>
    ''' Returns the cost of an item according to its catalogue type. Any path that reaches the end
    ''' without a Return yields Double's default of 0. That covers types not listed and the product
    ''' branch when neither condition holds, for example a quantity of 0 with no expense.
    ''' </summary>
    Public Shared Function f_dbl_costear(ByRef p_obj_item As capadatos.samm_datos.doc_itemDocumento,
                            ByVal p_obj_catalogo As capadatos.samm_datos.cat_catalogo,
                            ByVal p_dbl_cantidad As Double,
                            ByVal p_eid As String,
                            ByVal p_int_idUsuario As Integer,
                            Optional ByVal p_int_idBodega As Integer = 0,
                            Optional ByVal p_int_idGasto As Integer = 0,
                            Optional ByVal p_str_estadoTipoDocumento As String = "") As Double
        '----------------------------------------------------
        'Descripcin: costear un item
        'Fecha: 21-03-13
        '----------------------------------------------------
        Select Case p_obj_catalogo.a_int_id_tipoCatalogo
            Case enu_tipoCatalogo.SERVICIO
                ' Service catalogue entries carry no cost.
                Return 0
            Case enu_tipoCatalogo.PRODUCTO, enu_tipoCatalogo.ACTIVO_FIJO, enu_tipoCatalogo.KIT
                ' A non-zero quantity with no expense id means the components come out of a
                ' warehouse, so stock cost is used.
                If p_dbl_cantidad <> 0 And p_int_idGasto = 0 Then '--- cambio y retiro de componentes para Produccion (cuando no se cargan de un gasto)
                    Return f_dbl_costearInventario(p_obj_catalogo.a_int_id, p_dbl_cantidad, p_int_idBodega, p_eid)
                ElseIf p_int_idGasto > 0 And p_obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.ACTIVO_FIJO Then 'Se debe ajustar cuando se integre con inventario para que pida pedidos de repuestos
                    ' The state code is not passed here, so the "CER" override inside the expense
                    ' costing never applies on this path.
                    Return f_dbl_costearGasto(p_int_idGasto, p_obj_item, p_int_idUsuario)
                Else

                End If
            Case enu_tipoCatalogo.GASTO
                ' Expense entries are costed from their expense detail rows even when
                ' p_int_idGasto is 0. In that case the helper skips the rows and can only fall
                ' back to catalogue cost.
                Return f_dbl_costearGasto(p_int_idGasto, p_obj_item, p_int_idUsuario, p_str_estadoTipoDocumento)
            Case enu_tipoCatalogo.TEMPARIO
                ' A tempario is costed as the sum of its components' costs, through the recursive
                ' costing below.
                Return f_dbl_costearTempario(p_obj_item, p_obj_catalogo.a_int_id, p_eid, p_int_idUsuario)
        End Select
    End Function
    ''' <summary>
    ''' Sums the cost of expense detail rows that match both the item's OT and its catalogue entry.
    ''' The expense's state decides whether a row contributes its value spread over OTs, or its
    ''' stored value plus the item's planned cost. New items fall back to catalogue cost when
    ''' nothing was summed.
    ''' </summary>
    Private Shared Function f_dbl_costearGasto(ByVal p_int_idGasto As Integer, ByVal p_obj_item As capadatos.samm_datos.doc_itemDocumento, ByVal p_int_idUsuario As Integer, Optional ByVal p_str_estadoTipoDocumento As String = "") As Object
        'Funcion responsable de asociar costo a item
        'sale de minigasto
        Dim dtt_detallegasto As DataTable
        ' Running total over matching rows; stays 0 when there is no expense or no row matches.
        Dim dbl_costoActual As Double = 0
        Dim bol_manDetGas As Boolean = False

        ' Holds the item's planned cost; it is added once after the loop, not once per row.
        Dim dbl_costoSoloEquipamiento As Double = 0
        Dim int_contador As Integer = 0

        If p_int_idGasto > 0 Then

            '---busco el detalle del gasto
            dtt_detallegasto = capadatos.samm_datos.gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("active=1 and gas_detallegasto_id_gasto=" & p_int_idGasto, "id_detalleGasto", "[id_documento.ot] as idOT,gas_detallegasto_id_gasto as idGasto, gas_detallegasto_id_catalogo as idCatalogo,gas_detallegasto_valor as valor,gas_detallegasto_cantidad as cantidad,id_detalleGasto", p_obj_item.f_str_getEid)
            For Each dtr_detalleGasto As DataRow In dtt_detallegasto.Rows
                '---verifico que el detalle me corresponda a la Ot del item que se quiere facturar
                If dtr_detalleGasto("idOT") = p_obj_item.a_int_id_documento Then
                    '---verifico que el producto cargado en el gasto sea el mismo del producto del item que seq quiere facturar
                    If dtr_detalleGasto("idCatalogo") = p_obj_item.a_int_id_catalogo Then

                        'pregunto si el gasto es egual a EQUIPAMIENTO
                        If New capadatos.samm_datos.doc_estadoTipoDocumento(New capadatos.samm_datos.gas_gasto(CInt(dtr_detalleGasto("idGasto")), -1).a_int_id_estadoTipoDocumento, -1).a_str_estadoTipoDocumento_codigo <> "APR" Or p_str_estadoTipoDocumento = "CER" Then

                            ' The view keeps only rows with this row's id_detalleGasto, so the
                            ' number of distinct OTs among them divides the quantity.
                            Dim dtv_gastos As New DataView(dtt_detallegasto, "id_detalleGasto=" & dtr_detalleGasto("id_detalleGasto"), "", DataViewRowState.CurrentRows)
                            ' Example: valor 10, cantidad 4, with the view showing 2 distinct OTs,
                            ' adds 10 × (4 / 2) = 20. A single OT adds 40.
                            dbl_costoActual += dtr_detalleGasto("valor") * (dtr_detalleGasto("cantidad") / dtv_gastos.ToTable(True, "idOt").Rows.Count)
                        Else

                            '---acumulo el costo actual
                            dbl_costoActual += New capadatos.samm_datos.gas_detalleGasto(CInt(dtr_detalleGasto("id_detalleGasto")), -1).a_dbl_valor
                            'pruebas de detalle variable
                            bol_manDetGas = True
                            ' Each row in this branch overwrites the value, so with several such
                            ' rows the last one read is the one added.
                            dbl_costoSoloEquipamiento = New capadatos.samm_datos.doc_itemDocumento(p_obj_item.a_int_id, -1).a_dbl_costoPlaneado
                        End If
                    End If
                End If
            Next
        End If

        ' Only a new item (id 0) with nothing summed takes the catalogue cost. A saved item with
        ' nothing summed stays at 0.
        If dbl_costoActual = 0 And p_obj_item.a_int_id = 0 Then
            'si es un item nuevo, obtengo el costo del catalogo
            dbl_costoActual = New capadatos.samm_datos.cat_catalogo_otro(p_obj_item.a_int_id_catalogo, -1).a_dbl_costo
        ElseIf bol_manDetGas = True Then
            ' Example: 50 summed from detail values plus a planned cost of 20 returns 70.
            dbl_costoActual += dbl_costoSoloEquipamiento
        End If

        Return dbl_costoActual
    End Function
    ''' <summary>
    ''' Adds up the cost of each component listed in the tempario detail for this catalogue entry.
    ''' Only components that pass Catalogo.f_bln_incluidoEnFacturaTodo are counted, and only when
    ''' the item is already saved. An unsaved item (id 0) therefore gets a tempario cost of 0.
    ''' </summary>
    Private Shared Function f_dbl_costearTempario(ByVal p_obj_item As capadatos.samm_datos.doc_itemDocumento, ByVal p_int_idCatalogo As Integer, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As Double
        Dim dbl_costoTempario As Double = 0
        ' Each detail row gives a component catalogue id and its cantidadTropicalizada, which
        ' becomes the quantity costed for that component.
        Dim dtt_detalleTempario As DataTable = capadatos.samm_datos.cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario]=" & p_int_idCatalogo, "", "id_catalogo,cantidadTropicalizada", "")
        Dim obj_catalogo As capadatos.samm_datos.cat_catalogo
        For Each dr_itmTempario As DataRow In dtt_detalleTempario.Rows
            obj_catalogo = New capadatos.samm_datos.cat_catalogo(CInt(dr_itmTempario("id_catalogo")), -1)
            'validar que sean parte del tempario los items de la ot
            If Catalogo.f_bln_incluidoEnFacturaTodo(obj_catalogo) Then
                'si el tempario ya esta facturado, no agrego costos de servicio
                '-ya se cobro
                If p_obj_item.a_int_id > 0 Then
                    ' Recurses into f_dbl_costear with no warehouse or expense id, so product
                    ' components are costed from stock in warehouse 0. A component that is itself
                    ' a tempario recurses again.
                    dbl_costoTempario += f_dbl_costear(f_obj_itemCorrespondienteaTempario(p_obj_item.a_int_id, obj_catalogo, p_eid, p_int_idUsuario), obj_catalogo, dr_itmTempario("cantidadTropicalizada"), p_eid, p_int_idUsuario)
                Else
                End If
            Else
            End If
        Next
        Return dbl_costoTempario
    End Function
    ''' <summary>
    ''' Costs a quantity at the unit cost stored for the catalogue entry in one warehouse.
    ''' </summary>
    Public Shared Function f_dbl_costearInventario(ByVal p_int_idCatalogo As Integer,
                                        ByVal p_dbl_cantidad As Double,
                                        ByVal p_int_idBodega As Integer,
                                        ByVal p_eid As String) As Double
        'se debe hacer costeo por segmento de inventario
        '-bodega
        Dim dtt_cantidad As DataTable = capadatos.samm_datos.cat_catalogo_bodega.f_dttcat_catalogo_bodegas("id_catalogo=" & p_int_idCatalogo & " and id_bodega=" & p_int_idBodega, "", "id,costo", p_eid)
        If dtt_cantidad.Rows.Count > 0 Then
            ' Uses the first matching row. Example: quantity 3 at costo 12.5 returns 37.5; a
            ' negative quantity gives a negative cost.
            Return p_dbl_cantidad * dtt_cantidad.Rows(0)("costo")
        Else
            ' With no warehouse record the cost is 0, so the caller cannot tell a missing record
            ' from a zero cost.
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Resolves the charge price through steps that each run only while the value is still -1.
    ''' Whatever f_dbl_cobroContrato, f_dbl_cobroListaPrecio or f_dbl_cobroTarifa return other than
    ''' -1 stops the later steps. That includes the 0 the tariff step returns after inserting its
    ''' own item.
    ''' </summary>
    Public Shared Function f_dbl_cobrar(ByVal p_obj_catalogo As capadatos.samm_datos.cat_catalogo,
                                        ByRef p_obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento,
                                        ByVal p_int_idTipoDocumento As Integer,
                                        ByVal p_uid As String,
                                        ByVal p_eid As String,
                                        ByVal p_int_idUsuario As Integer) As Double
        '----------------------------------------------------
        'Descripcin: Cobrar item de documento.
        'Fecha: 02-01-15
        '----------------------------------------------------
        Dim dbl_precioCobrar As Double = -1

        'Agrego asociacin de soportes.
        If p_obj_itemDocumento.a_int_id = 0 AndAlso p_obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.SERVICIO Then
            ' Runs only for new service items. Its result enters the chain like any other step.
            dbl_precioCobrar = f_dbl_agregacionSoportes(p_obj_catalogo.a_int_id,
                                                        p_obj_itemDocumento,
                                                        p_uid,
                                                        p_eid,
                                                        p_int_idUsuario)
        End If

        If p_int_idTipoDocumento = enu_documentoTipo.FACTURA_CONTRATOS Then
            ' On contract invoices this replaces any value from the support step, including a -1
            ' from a contract that gave no positive price.
            dbl_precioCobrar = f_dbl_cobroContrato(p_obj_itemDocumento, p_eid, p_int_idUsuario)
        End If
        'Filtro 2 : Listado de precios de cliente
        If dbl_precioCobrar = -1 Then
            dbl_precioCobrar = f_dbl_cobroListaPrecio(p_obj_itemDocumento, p_eid)
        End If
        'Filtro 3 : Tarifario de Cliente
        If dbl_precioCobrar = -1 Then
            dbl_precioCobrar = f_dbl_cobroTarifa(p_obj_itemDocumento, p_eid, p_int_idUsuario)
        End If
        'Filtro 4 : Catlogo
        If dbl_precioCobrar = -1 Then
            ' Last fallback: the catalogue sale price is used as it stands, with no further
            ' checks.
            dbl_precioCobrar = p_obj_catalogo.a_dbl_precioVenta
        End If

        Return dbl_precioCobrar
    End Function

    ''' <summary>
    ''' Prices an item from the first client tariff, by prioridad, that matches the OT's filter. The
    ''' SAMMTF catalogue entry must exist, or -1 is returned and the chain continues. When the item
    ''' is not the SAMMTF entry itself, the tariff price goes onto a newly inserted SAMMTF item, and
    ''' 0 is returned for the original item.
    ''' </summary>
    Private Shared Function f_dbl_cobroTarifa(ByVal p_obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As Double
        'Filtro 3: Tarifario Cliente
        Dim dbl_precioCobrar As Double = -1
        ' Looks up the predetermined tariff catalogue entry by code; without it no tariff pricing
        ' happens.
        Dim dtt_itemCobradoTR As DataTable = capadatos.samm_datos.cat_catalogo.f_dttcat_catalogos("catalogo_codigo='" & enu_catalogoPredeterminado.SAMMTF.ToString & "'", "", "id", p_eid)
        If dtt_itemCobradoTR.Rows.Count > 0 Then
            ' Sorting by prioridad makes the first row the tariff that wins when several match the
            ' filter.
            Dim dtt_tarifa As DataTable = capadatos.samm_datos.cat_tarifa.f_dttcat_tarifas(f_str_filtroTarifas(p_obj_itemDocumento), "prioridad", "id,eid,precio,estrategia,id_cargo,valorporunidad,minimo", p_eid)
            If dtt_tarifa.Rows.Count > 0 Then
                Dim dbl_precio As Double = f_dbl_valorCobroTarifa(dtt_tarifa.Rows(0), New capadatos.samm_datos.doc_documento(p_obj_itemDocumento.a_int_id_documento, -1))
                Dim int_idCatalogo As Integer = dtt_itemCobradoTR.Rows(0)("id")
                ' This view is empty unless the item's catalogue id equals the SAMMTF entry's id.
                ' That is how an item that already is the tariff line is recognised.
                Dim dtv_itemCatalogo As New DataView(dtt_itemCobradoTR, "id=" & p_obj_itemDocumento.a_int_id_catalogo, "", DataViewRowState.CurrentRows)
                ' A tariff line gets the price directly, with no new item inserted.
                If dtv_itemCatalogo.Count > 0 Then Return dbl_precio
                'inserto el item facturado por tarifa
                With New capadatos.samm_datos.doc_itemDocumento(0, p_int_idUsuario)
                    ' The inserted line takes no stock and has zero planned cost, so only its unit
                    ' price of dbl_precio × quantity 1 shows up.
                    .a_bol_afectoInventario = False
                    .a_bol_costear = True
                    .a_dbl_valorUnitarioPlaneado = dbl_precio
                    .a_dbl_cantidadPlaneado = 1
                    .a_dbl_costoPlaneado = 0
                    .a_int_id_catalogo = int_idCatalogo
                    .a_int_id_documento = p_obj_itemDocumento.a_int_id_documento
                    .a_str_itemDocumento = enu_catalogoPredeterminado.SAMMTF.ToString
                    ' The insert uses the original item's user id, and it lands in the same
                    ' document.
                    .f_strInsertar(p_obj_itemDocumento.f_str_getUid, p_eid, Nothing)
                End With
                ' Returning 0 stops the price chain, so the original item is charged nothing while
                ' the tariff line carries the charge.
                Return 0
            End If
        End If
        Return dbl_precioCobrar
    End Function

    ''' <summary>
    ''' Gives the tariff's fixed precio, except under the hourly strategy. There, when the OT has
    ''' travel schedulings, the price is rebuilt from the scheduled hours, and the result can be -1
    ''' when no hour range covers the total.
    ''' </summary>
    Private Shared Function f_dbl_valorCobroTarifa(ByVal p_dtr_tarifa As DataRow, ByVal p_obj_documento As capadatos.samm_datos.doc_documento) As Double
        'Filtro 3.1: Estrategia
        Dim dbl_precio As Double = p_dtr_tarifa("precio")
        Select Case p_dtr_tarifa("estrategia")
            Case enu_estrategias.hora
                '-hora del tcnico para cierre de documentos tipo OT
                Dim dtt_programaciones As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_tipoProgramacion=" & enu_documentoTipoProgramacion.Traslado & " and [id_documento.ot]=" & p_obj_documento.a_int_id,
                                                                                                                    "", "duracion,seg_usuario_id_cargo", p_obj_documento.f_str_getEid)
                ' Total scheduled hours, used afterwards for the minimum and range checks.
                Dim dbl_horas As Double = 0
                If dtt_programaciones.Rows.Count > 0 Then
                    ' Any scheduling discards the tariff's fixed precio; with none the fixed
                    ' precio is kept.
                    dbl_precio = 0
                    For Each dr_programacion As DataRow In dtt_programaciones.Rows
                        dbl_horas += dr_programacion("duracion")
                        If p_dtr_tarifa("id_cargo") = 0 Then '--- esto para la opcion "cargo del tecnico" (id_cargo=0)
                            ' Example: schedulings of 1.5 h and 2 h at a rate of 20 give 3.5 hours
                            ' and a price of 70.
                            dbl_precio += dr_programacion("duracion") * New capadatos.samm_datos.seg_cargo(CInt(dr_programacion("seg_usuario_id_cargo")), -1).a_dbl_valorHora
                        Else                                 '--- Para los cargos fijos           (id_cargo!=0)
                            dbl_precio += dr_programacion("duracion") * New capadatos.samm_datos.seg_cargo(CInt(p_dtr_tarifa("id_cargo")), -1).a_dbl_valorHora
                        End If
                    Next
                    '-filtro 3.1.2 valor por unidad
                    If p_dtr_tarifa("valorporunidad") Then
                        ' Below the minimum, the whole price becomes a single hour at the tariff
                        ' cargo's rate. Example: minimo 4 with 3.5 hours returns one hourly rate
                        ' instead of 70.
                        If dbl_horas < p_dtr_tarifa("minimo") Then dbl_precio = New capadatos.samm_datos.seg_cargo(CInt(p_dtr_tarifa("id_cargo")), -1).a_dbl_valorHora
                    Else ' si es por rangos
                        ' Both range bounds are strict, so 4 hours does not match a 4–8 range. The
                        ' eid is the tariff row's own eid only when cat_tarifa is flagged as
                        ' multi-company.
                        Dim dtt_rangos As DataTable = capadatos.samm_datos.cat_tarifaRango.f_dttcat_tarifaRangos("id_tarifa=" & p_dtr_tarifa("id") & " and rangoinicio<" & dbl_horas & " and rangofin>" & dbl_horas, "", "precio", IIf(Aplicacion.f_bol_tablaMultiempresa("cat_tarifa"), p_dtr_tarifa("eid"), ""))
                        If dtt_rangos.Rows.Count > 0 Then
                            dbl_precio = dtt_rangos.Rows(0)("precio")
                        Else
                            ' -1 passes up to f_dbl_cobroTarifa and becomes its result for a
                            ' tariff-line item.
                            Return -1 'si no hay tarifa programada definir como predefinido
                        End If
                    End If
                End If
            Case Else

                'sigue filtro 3.2

        End Select
        ' Strategies other than hourly reach this point with the tariff's fixed precio unchanged.
        Return dbl_precio
    End Function


    ''' <summary>
    ''' Builds the SQL-style filter that selects client tariffs for the item's OT. The filter
    ''' combines equipment attributes, equipment catalogue, brand, family prefixes, workshop flag,
    ''' service type and zone prefixes. Starting from "1=1 " lets every condition be appended with "
    ''' and".
    ''' </summary>
    Private Shared Function f_str_filtroTarifas(ByVal p_obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento) As String
        Dim str_filtro As String = "1=1 "
        Dim obj_ot As New capadatos.samm_datos.doc_documento_ot(p_obj_itemDocumento.a_int_id_documento, -1)
        Dim obj_equipoOt As New capadatos.samm_datos.equ_equipo(obj_ot.a_int_id_equipo, -1)
        'valido que si tenga equipo
        If obj_equipoOt.a_int_id_catalogo_equipo > 0 Then
            ' Only distinct attributes with a non-blank value on this equipment take part.
            Dim dtt_atributosEquipo As DataTable = capadatos.samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & obj_equipoOt.a_int_id & " and cat_atributo_id_tipoatributo=" & enu_catalogoAtributoTipoAtributos.equipo & " and equipoAtributo<>''", "id_atributo", "distinct id_atributo", obj_equipoOt.f_str_getEid())
            Dim obj_catEquipo As New capadatos.samm_datos.cat_catalogo_equipo(obj_equipoOt.a_int_id_catalogo_equipo, -1)
            'se aplica filtro de los atributos de un equipo
            If dtt_atributosEquipo.Rows.Count > 0 Then
                str_filtro += " and id_atributo in ("
                For Each dr_atributo As DataRow In dtt_atributosEquipo.Rows
                    str_filtro += dr_atributo("id_atributo") & ","
                Next
                ' The closing -1 ends the comma-separated list after the last id. Example: ids 3
                ' and 7 give "id_atributo in (3,7,-1)".
                str_filtro += "-1)"
            End If
            ' Equipment-specific conditions are added only when the OT's equipment has a catalogue
            ' equipment id. Otherwise tariffs are filtered by workshop, service type and zone
            ' alone.
            str_filtro += " and [id_catalogo.equipo]=" & obj_equipoOt.a_int_id_catalogo_equipo
            If obj_catEquipo.a_int_id_marca > 0 Then str_filtro += " and id_marca=" & obj_catEquipo.a_int_id_marca
            If obj_catEquipo.a_int_id_familia > 0 Then
                Dim str_codigoFamilias As String = New capadatos.samm_datos.gen_familia(obj_catEquipo.a_int_id_familia, -1).a_str_familia_codigo '"SA-I-CO-SI"
                Dim str_condicionFamilia As String = ""
                str_filtro += " and gen_familia_familia_codigo in ("
                ' Splitting the family code on "-" builds each leading prefix. Example: "A-B-C"
                ' gives in ('A','A-B','A-B-C'), so tariffs set on any parent family also match.
                For Each str_codigoFamilia As String In str_codigoFamilias.Split("-")
                    If str_condicionFamilia <> "" Then
                        str_filtro += ","
                        str_condicionFamilia += "-"
                    End If
                    str_condicionFamilia += str_codigoFamilia
                    ' Single quotes are doubled so that a code containing a quote stays inside its
                    ' string literal.
                    str_filtro += "'" & str_condicionFamilia.Replace("'", "''") & "'"
                Next
                str_filtro += ")"
            End If
        End If

        'filtro taller
        If obj_ot.a_bol_enTaller Then
            ' The workshop condition is always added, so a tariff applies only to OTs with the
            ' same workshop flag.
            str_filtro += " and taller=1"
        Else
            str_filtro += " and taller=0"
        End If

        'filtro tipo servicio
        If obj_ot.a_int_id_tipoServicio > 0 Then str_filtro += " and id_tipoServicio=" & obj_ot.a_int_id_tipoServicio
        If obj_ot.a_int_id_zona > 0 Then
            Dim str_codigoZona As String = New capadatos.samm_datos.gen_zona(obj_ot.a_int_id_zona, -1).a_str_zona_codigo '"SA-I-CO-SI"
            Dim str_condicionZona As String = ""
            str_filtro += " and gen_zona_zona_codigo in ("
            ' Zones use the same prefix expansion as families, so a tariff on a parent zone also
            ' matches its sub-zones.
            For Each str_codigoZona1 As String In str_codigoZona.Split("-")
                If str_condicionZona <> "" Then
                    str_filtro += ","
                    str_condicionZona += "-"
                End If
                str_condicionZona += str_codigoZona1
                str_filtro += "'" & str_condicionZona.Replace("'", "''") & "'"
            Next
            str_filtro += ")"
        End If
        'filtro contrato => sustituido por obtencion de precios
        Return str_filtro
    End Function

    ''' <summary>
    ''' Prices an item from a price list, and only when a list id greater than 0 is given; otherwise
    ''' it returns -1. A catalogue-specific row wins over a percentage set for the catalogue type.
    ''' The type percentage wins over the list's general discount.
    ''' </summary>
    Private Shared Function f_dbl_cobroListaPrecio(ByRef p_obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento, ByVal p_eid As String, Optional ByVal p_int_idListaPrecio As Integer = 0) As Double
        'Filtro 2 : Listado de precios de cliente
        Dim dbl_precioCobrar As Double = -1
        If p_int_idListaPrecio > 0 Then
            '__tipo de lista herencia a clientes
            Dim dtt_itemCobrar As DataTable = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_catalogo=" & p_obj_itemDocumento.a_int_id_catalogo & " and id_listaPrecio=" & p_int_idListaPrecio, "", "precioventa,catalogo_listaprecio", p_eid)
            If dtt_itemCobrar.Rows.Count > 0 Then
                dbl_precioCobrar = dtt_itemCobrar.Rows(0)("precioventa")
                ' A non-blank name on the list row renames the passed item, and this change stays
                ' on the caller's object.
                If dtt_itemCobrar.Rows(0)("catalogo_listaprecio").ToString.Trim <> "" Then
                    p_obj_itemDocumento.a_str_itemDocumento = dtt_itemCobrar.Rows(0)("catalogo_listaprecio")
                End If
            Else
                Dim obj_catalogo As New capadatos.samm_datos.cat_catalogo(p_obj_itemDocumento.a_int_id_catalogo, -1)
                dtt_itemCobrar = capadatos.samm_datos.cat_tipoCatalogo_listaPrecio.f_dttcat_tipoCatalogo_listaPrecios("active=1 and id_tipocatalogo=" & obj_catalogo.a_int_id_tipoCatalogo & " and id_listaprecio=" & p_int_idListaPrecio, "", "porcentaje", p_eid)
                'lista de precio generica
                If dtt_itemCobrar.Rows.Count > 0 Then
                    ' Example: sale price 200 with porcentaje 15 gives 200 − 30 = 170.
                    dbl_precioCobrar = obj_catalogo.a_dbl_precioVenta - ((obj_catalogo.a_dbl_precioVenta * dtt_itemCobrar.Rows(0)("porcentaje")) / 100)
                Else
                    ' The general discount applies only to a positive catalogue price. Otherwise
                    ' the result stays -1.
                    If obj_catalogo.a_dbl_precioVenta > 0 Then
                        dbl_precioCobrar = obj_catalogo.a_dbl_precioVenta - ((obj_catalogo.a_dbl_precioVenta * New capadatos.samm_datos.cat_listaPrecio(p_int_idListaPrecio, -1).a_dbl_porcentajeDescuento) / 100)
                    End If
                End If
            End If
        End If

        Return dbl_precioCobrar
    End Function
    ''' <summary>
    ''' Prices an item on a contract invoice from the OT's contract. An equipment entry in the
    ''' contract decides the price on its own. Without one, the lookups go in turn through the
    ''' branch entry, the service-type price list, and the contract's catalogue price, each only
    ''' while no positive price has been found.
    ''' </summary>
    Private Shared Function f_dbl_cobroContrato(ByVal p_obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As Double
        'fecha: 08.10.15
        '__precios por contrato
        '1. Precio de la visita: lista (cliente | tipo servicio)
        '2. Precio del servicio: catalogo
        Dim dbl_precioCobrar As Double = -1
        Dim obj_ot As New capadatos.samm_datos.doc_documento_ot(p_obj_itemDocumento.a_int_id_documento, -1)
        '__buscar el precio en el contrato por equipo
        If obj_ot.a_int_id_contrato > 0 Then
            '__buscar el precio en el equipo
            Dim dtt_itemCobrar As DataTable = capadatos.samm_datos.cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & obj_ot.a_int_id_contrato & " and id_equipo=" & obj_ot.a_int_id_equipo, "", "id,precioVisita,precioServicio", p_str_eid)
            If dtt_itemCobrar.Rows.Count > 0 Then
                ' When the equipment has a contract entry, this result is final, and the branch
                ' and list lookups below are skipped even if it is not positive.
                dbl_precioCobrar = f_dbl_validarItemXvisitaContrato(p_obj_itemDocumento, dtt_itemCobrar.Rows(0)("precioVisita"), dtt_itemCobrar.Rows(0)("precioServicio"), p_str_eid, p_int_idUsuario)
            Else
                '__buscar el precio en la sucursal
                If dbl_precioCobrar <= 0 Then
                    dtt_itemCobrar = capadatos.samm_datos.cnt_contrato_sucursal.f_dttcnt_contrato_sucursales("id_contrato=" & obj_ot.a_int_id_contrato & " and id_sucursal=" & obj_ot.a_int_id_sucursal, "", "id,precioVisita,precioServicio", p_str_eid)
                    If dtt_itemCobrar.Rows.Count > 0 Then
                        dbl_precioCobrar = f_dbl_validarItemXvisitaContrato(p_obj_itemDocumento, dtt_itemCobrar.Rows(0)("precioVisita"), dtt_itemCobrar.Rows(0)("precioServicio"), p_str_eid, p_int_idUsuario)
                    End If
                End If
                '--- busco el precio por las listas de precio
                If dbl_precioCobrar <= 0 Then
                    dtt_itemCobrar = capadatos.samm_datos.cnt_contrato_tipoServicio.f_dttcnt_contrato_tipoServicios("id_contrato=" & obj_ot.a_int_id_contrato & " and id_tiposervicio=" & obj_ot.a_int_id_tipoServicio,
                                                                                                                     "", "id_listaPrecio", p_str_eid)
                    If dtt_itemCobrar.Rows.Count > 0 Then
                        ' Uses only the first list linked to the contract and service type.
                        dbl_precioCobrar = f_dbl_cobroListaPrecio(p_obj_itemDocumento, p_str_eid, dtt_itemCobrar.Rows(0)("id_listaprecio"))
                    End If
                End If
                '--- busco el precio por el catalgo directo 
                If dbl_precioCobrar <= 0 Then
                    dtt_itemCobrar = capadatos.samm_datos.cnt_contrato_catalogo.f_dttcnt_contrato_catalogos("id_contrato=" & obj_ot.a_int_id_contrato & " and id_catalogo=" & p_obj_itemDocumento.a_int_id_catalogo,
                                                                                                                     "", "precioVenta", p_str_eid)
                    If dtt_itemCobrar.Rows.Count > 0 Then
                        dbl_precioCobrar = dtt_itemCobrar.Rows(0)("precioVenta")
                    End If
                End If
            End If
        End If

        ' A zero or negative price is reported as -1, so f_dbl_cobrar goes on to the later lookups
        ' instead of charging 0.
        Return IIf(dbl_precioCobrar > 0, dbl_precioCobrar, -1)
    End Function


#End Region

End Class
