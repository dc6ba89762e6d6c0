' Implements the business logic for equipment rentals. It generates and recalculates scheduled
' rental payments and their per-equipment detail rows, dispatches and returns equipment through
' trace records and entry/exit documents, creates rental documents from a quotation with an
' optional preliquidation, and counts stand-by days. Every method is shared: it builds samm_datos
' entity objects, fills their fields and calls their insert, update or activate methods, passing
' the eid and uid strings straight through to the data layer. Results travel as strings: data
' calls return text that is concatenated, an empty result is read as success, and several methods
' collapse any non-empty result into 'errorGuardar'. The payment methods feed each other:
' generation calls the private detail builder, and recalculation calls the detail updater, which
' rewrites the payment's valorPorCobrar from the sum of its details.
Imports capadatos

Public Class Alquiler
    ''' <summary>
    ''' Creates p_int_numPagos payments for the rental, each with one detail row per dispatched
    ''' equipment, and returns "" on success or 'errorGuardar'. It first sums valorperiodo over all
    ''' of the rental's detail rows. It refuses when there are no rows, when the sum is DBNull or
    ''' when the sum is not positive.
    ''' </summary>
    Public Shared Function f_str_generarPagos(ByVal p_obj_alquiler As samm_datos.equ_alquiler, ByVal p_int_numPagos As Integer, ByVal p_dat_fechaCobro As Date, ByVal p_int_periodo As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim dtt_equipos As DataTable = samm_datos.equ_detalleAlquiler.f_dttequ_detalleAlquileres("id_Alquiler=" & p_obj_alquiler.a_int_id, "1", "sum(valorperiodo) as cantidad", p_eid)
        If dtt_equipos.Rows.Count > 0 Then
            If Not IsDBNull(dtt_equipos.Rows(0).Item("cantidad")) AndAlso dtt_equipos.Rows(0).Item("cantidad") > 0 Then
                ' Only after that check are the details reloaded, restricted to rows with a
                ' dispatch date after 1900-01-01. Undispatched equipment therefore gets no payment
                ' detail, even though its value counted toward the check above.
                dtt_equipos = samm_datos.equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechadespacho_ff>'1900-01-01 00:00:00' and id_alquiler=" & p_obj_alquiler.a_int_id, "", "id,id_equipo,valorPeriodo,horometro", p_eid)
                Dim strInserto As String = ""
                ' Payment i is due i × p_int_periodo months after p_dat_fechaCobro: with a period
                ' of 3 and four payments the offsets are 0, 3, 6 and 9 months. AddMonths keeps the
                ' day of month where it exists and clamps it otherwise, so a start on the 31st
                ' lands on the last day of shorter months.
                For i As Integer = 0 To p_int_numPagos - 1
                    Dim objPago As New samm_datos.equ_pagoAlquiler(p_idUsuario)
                    objPago.a_int_id_documento_alquiler = p_obj_alquiler.a_int_id
                    objPago.a_dat_fechaEsperadaPago_ff = p_dat_fechaCobro.AddMonths(i * p_int_periodo)
                    ' The amount starts at zero and is accumulated by f_str_crearDetallePago
                    ' through its ByRef parameter, which VB writes back to the member after the
                    ' call. The order matters: the payment is inserted before its id is handed to
                    ' the detail rows, and only the final f_strActualizar persists the summed
                    ' amount.
                    objPago.a_dbl_valorPorCobrar = 0

                    strInserto &= objPago.f_strInsertar(p_uid, p_eid)
                    strInserto &= f_str_crearDetallePago(dtt_equipos, objPago.a_int_id, objPago.a_dbl_valorPorCobrar, p_eid, p_uid, p_idUsuario)
                    strInserto &= objPago.f_strActualizar()
                Next
                ' Each step returns its own text, so a non-empty piece from any insert or update
                ' turns the whole result into 'errorGuardar'. With p_int_numPagos of zero or less
                ' the loop never runs, nothing is written and the empty text reports success.
                If strInserto = "" Then
                    Return strInserto
                Else
                    Return "errorGuardar"
                End If
            Else
                Return "errorGuardar"
            End If
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Inserts one payment detail per row of p_dtt_detalle, copying horometro, valorPeriodo and
    ''' id_equipo and pointing it at p_id_pago, while adding each valorPeriodo to p_valorCobrar. The
    ''' total is added to whatever p_valorCobrar already held, so callers zero it first: rows valued
    ''' 300 and 450, starting from 0, leave 750. An empty table inserts nothing and returns "".
    ''' </summary>
    Private Shared Function f_str_crearDetallePago(ByVal p_dtt_detalle As DataTable, ByVal p_id_pago As Integer, ByRef p_valorCobrar As Double, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim strInserto As String = ""
        For Each row As DataRow In p_dtt_detalle.Rows
            Dim objDetallePago As New samm_datos.equ_detallePagoAlquiler(p_idUsuario)
            ' These columns are assigned straight into numeric fields, so a DBNull value in any of
            ' them raises a conversion error.
            objDetallePago.a_dbl_horometro = row("horometro")
            objDetallePago.a_dbl_valor = row("valorPeriodo")
            objDetallePago.a_int_id_equipo = row("id_equipo")
            objDetallePago.a_int_id_pagoAlquiler = p_id_pago
            p_valorCobrar += row("valorPeriodo")
            strInserto &= objDetallePago.f_strInsertar(p_uid, p_eid)

        Next
        If strInserto = "" Then
            Return strInserto
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the amount of an existing payment from the rental's equipment dispatched after
    ''' 1900-01-01. It zeroes valorPorCobrar, inserts fresh detail rows for that equipment and saves
    ''' the new total on the payment. Detail rows the payment already had are not removed, so
    ''' calling it twice on one payment inserts a second set.
    ''' </summary>
    Public Shared Function f_str_crearDetalles(ByVal p_obj_pagoAlquiler As samm_datos.equ_pagoAlquiler, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim strInserto As String = ""
        Dim dtt_equipos As DataTable = samm_datos.equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechadespacho_ff>'1900-01-01 00:00:00' and id_alquiler=" & p_obj_pagoAlquiler.a_int_id_documento_alquiler, "", "id,id_equipo,valorPeriodo,horometro", p_eid)
        p_obj_pagoAlquiler.a_dbl_valorPorCobrar = 0

        strInserto = f_str_crearDetallePago(dtt_equipos, p_obj_pagoAlquiler.a_int_id, p_obj_pagoAlquiler.a_dbl_valorPorCobrar, p_eid, p_uid, p_idUsuario)
        strInserto &= p_obj_pagoAlquiler.f_strActualizar()
        If strInserto = "" Then
            Return strInserto
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Writes the edited valor and horometro back to each detail row, identified by its id column,
    ''' and then sets the owning payment's valorPorCobrar to the sum of the new values. Rows valued
    ''' 200, 350 and 450 make the payment 1000. The payment is taken from the last detail loaded, so
    ''' the rows are expected to belong to a single payment.
    ''' </summary>
    Public Shared Function f_str_actualizarDetallePagoAlquiler(ByVal p_dtt_detalles As DataTable, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim valor As Double = 0
        Dim objdetallePago As samm_datos.equ_detallePagoAlquiler = Nothing
        Dim strInserto As String = ""
        For Each row As DataRow In p_dtt_detalles.Rows
            objdetallePago = New samm_datos.equ_detallePagoAlquiler(row("id"), p_idUsuario)
            objdetallePago.a_dbl_valor = row("valor")
            objdetallePago.a_dbl_horometro = row("horometro")
            ' strInserto is reassigned on each pass rather than appended, and is later replaced by
            ' the payment update, so the returned outcome reflects the last call made.
            strInserto = objdetallePago.f_strActualizar()
            valor += objdetallePago.a_dbl_valor
        Next
        ' An empty table leaves objdetallePago as Nothing, so no payment is touched and the method
        ' returns "".
        If Not objdetallePago Is Nothing Then
            Dim pago As New samm_datos.equ_pagoAlquiler(objdetallePago.a_int_id_pagoAlquiler, p_idUsuario)
            pago.a_dbl_valorPorCobrar = valor
            strInserto = pago.f_strActualizar
        End If
        If strInserto = "" Then
            Return strInserto
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Redistributes a payment's new valorPorCobrar across its existing detail rows and saves them
    ''' through f_str_actualizarDetallePagoAlquiler, which also writes their sum back to the
    ''' payment. p_dbl_valorAnterior is the total the details currently add up to.
    ''' </summary>
    Public Shared Function f_str_recalcularDetallePagos(ByVal p_obj_pagoAlquiler As samm_datos.equ_pagoAlquiler, ByVal p_dbl_valorAnterior As Double, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim strInserto As String = ""
        Dim dtt_detalles As DataTable = samm_datos.equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("id_pagoalquiler=" & p_obj_pagoAlquiler.a_int_id, "", "id,valor,horometro", p_eid)
        ' Proportional case: each detail keeps its share of the old total. With an old total of
        ' 1000, details of 600 and 400 and a new total of 1500, the details become 600×1500/1000 =
        ' 900 and 400×1500/1000 = 600, again adding to 1500.
        If p_dbl_valorAnterior > 0 Then
            For Each row As DataRow In dtt_detalles.Rows
                row("valor") = (p_obj_pagoAlquiler.a_dbl_valorPorCobrar * row("valor")) / p_dbl_valorAnterior
            Next
            strInserto = f_str_actualizarDetallePagoAlquiler(dtt_detalles, p_eid, p_uid, p_idUsuario)
            If strInserto = "" Then
                Return strInserto
            Else
                Return "errorGuardar"
            End If
        Else
            ' With no positive previous total, the new amount is split evenly: 1500 over three
            ' details gives 500 each. When the payment has no details the loop body never runs, so
            ' no division takes place.
            For Each row As DataRow In dtt_detalles.Rows
                row("valor") = p_obj_pagoAlquiler.a_dbl_valorPorCobrar / dtt_detalles.Rows.Count
            Next
            strInserto = f_str_actualizarDetallePagoAlquiler(dtt_detalles, p_eid, p_uid, p_idUsuario)
            If strInserto = "" Then
                Return strInserto
            Else
                Return "errorGuardar"
            End If
        End If
    End Function
    ''' <summary>
    ''' Re-saves every payment of the rental whose fecha_factura_ff equals 01/01/1900, recomputing
    ''' each one's valorPorCobrar as the sum of its detail rows' current values. All detail rows in
    ''' the company schema are read once, with an empty filter, and are then split per payment in
    ''' memory rather than queried once per payment.
    ''' </summary>
    Public Shared Function f_str_actualizarGeneracionPagos(ByVal p_int_idAlquiler As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim strInserto As String = ""
        Dim dtt_pagos As DataTable = samm_datos.equ_pagoAlquiler.f_dttequ_pagoAlquileres("fecha_factura_ff='01/01/1900' and id_alquiler=" & p_int_idAlquiler, "", "id", p_eid)
        Dim dtt_detalleHistorico As DataTable = samm_datos.equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("", "", "id,id_pagoAlquiler,valor,horometro", p_eid)

        For Each row As DataRow In dtt_pagos.Rows
            ' The DataView keeps only the rows whose id_pagoAlquiler matches this payment, and
            ' ToTable copies them into the id/valor/horometro shape the updater reads. A payment
            ' with no details yields an empty table, which the updater leaves untouched.
            Dim dv As New DataView(dtt_detalleHistorico, "id_pagoAlquiler=" & row("id"), "", DataViewRowState.CurrentRows)
            ' strInserto is replaced on each iteration, so the final test looks at the last
            ' payment processed. With no matching payments the result is "".
            strInserto = f_str_actualizarDetallePagoAlquiler(dv.ToTable(), p_eid, p_uid, p_idUsuario)
        Next
        If strInserto = "" Then
            Return strInserto
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Deactivates rather than deletes. Each detail of the payment, and then the payment itself,
    ''' gets a_bol_active = False and is saved with f_strActivar. Any non-empty result from these
    ''' calls yields 'errorGuardar'.
    ''' </summary>
    Public Shared Function f_str_eliminarPago(ByVal p_int_idPagoAlquiler As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim strInserto As String = ""
        Dim objPago As New samm_datos.equ_pagoAlquiler(p_int_idPagoAlquiler, p_idUsuario)
        Dim dtt_detalles As DataTable = samm_datos.equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("id_pagoalquiler=" & p_int_idPagoAlquiler, "", "id", p_eid)
        For Each row As DataRow In dtt_detalles.Rows
            Dim objDetalle As New samm_datos.equ_detallePagoAlquiler(row("id"), p_idUsuario)
            objDetalle.a_bol_active = False
            strInserto &= objDetalle.f_strActivar
        Next
        objPago.a_bol_active = False
        strInserto &= objPago.f_strActivar
        If strInserto = "" Then
            Return strInserto
        Else
            Return "errorGuardar"
        End If
    End Function
#Region "lógica devolución"

    ''' <summary>
    ''' Records an equipment trace against a document and adds the equipment's serial as an item of
    ''' that document. When p_int_documento is zero or negative nothing is written and "" is
    ''' returned.
    ''' </summary>
    Public Shared Function f_trazadeSalidaoEntrada(ByVal p_traza As samm_datos.equ_trazabilidad, ByVal p_int_documento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_valor As String, ByVal p_equipo As samm_datos.equ_equipo) As String
        Dim str_sol As String = ""
        If p_int_documento > 0 Then
            ' The id is reset to 0 so the trace object is inserted as a new row even when the
            ' caller reuses one that already carries an id. f_str_reservarEquipos restores the id
            ' afterwards.
            p_traza.a_int_id = 0
            p_traza.a_int_id_documento = p_int_documento
            ' The trace insert's text stays in this local. The method returns only the serial
            ' insertion's result, which is written with bodega 0 and no rental-detail link, and
            ' p_valor is converted to that call's Double price parameter.
            Dim str_insertoTrazaViaAlquiler As String = p_traza.f_strInsertar(p_str_uid, p_str_eid)
            'insertar serial en el item documento de alquiler
            str_sol = Alquiler.f_str_insertarSerialADocumento(p_equipo, p_traza.a_int_id_documento, _
                                                                p_valor, _
                                                                0, p_int_idUsuario, 0, p_str_eid, p_str_uid)
        End If
        Return str_sol
    End Function
    ''' <summary>
    ''' Adds one equipment to a document as a single-unit inventory item: quantity 1 at unit value
    ''' p_dbl_valor, with subtotal and total equal to that value (250 gives 250 and 250). The serial
    ''' becomes the item code and the equipment name its description. p_int_iditemsal is stored as
    ''' the item's id_itemDocumento.
    ''' </summary>
    Public Shared Function f_str_insertarSerialADocumento(ByVal p_equipo As samm_datos.equ_equipo, ByVal p_int_idDocumento As Integer, ByVal p_dbl_valor As Double, ByVal p_int_bodega As Integer, ByVal p_int_idUsuario As Integer, ByVal p_int_detallealquiler As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, Optional ByVal p_int_iditemsal As Integer = 0) As String
        Dim obj_itemDoc As New samm_datos.doc_itemDocumento(p_int_idUsuario)
        Dim str_sal As String = ""
        Dim objDetalleAlquiler As New samm_datos.alq_detallealquiler_itemdocumento(p_int_idUsuario)

        With obj_itemDoc
            .a_bol_afectoInventario = True
            .a_bol_costear = True
            .a_dbl_cantidadPlaneado = 1
            .a_dbl_valorUnitarioPlaneado = p_dbl_valor
            .a_dbl_subtotalPlaneado = .a_dbl_valorUnitarioPlaneado * .a_dbl_cantidadPlaneado
            .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado
            .a_str_itemDocumento_codigo = p_equipo.a_str_equipo_serial
            .a_int_id_catalogo = p_equipo.a_int_id_catalogo_equipo
            .a_int_id_documento = p_int_idDocumento
            .a_int_id_bodega = p_int_bodega
            .a_str_itemDocumento = p_equipo.a_str_equipo
            .a_int_id_itemDocumento = p_int_iditemsal
        End With

        str_sal = Documento.f_str_guardarItemDocumento(obj_itemDoc, True, p_str_uid, p_str_eid, p_int_idUsuario)
        ' When p_int_detallealquiler is positive, a link row ties that rental detail to the new
        ' item, using the item id read after the save. Its result then replaces the save's result,
        ' so the save's text is returned only when no link is written.
        If p_int_detallealquiler > 0 Then
            objDetalleAlquiler.a_int_id_detallealquiler = p_int_detallealquiler
            objDetalleAlquiler.a_int_id_itemdocumento = obj_itemDoc.a_int_id
            str_sal = objDetalleAlquiler.f_strInsertar(p_str_uid, p_str_eid)

        End If

        Return str_sal
    End Function
    ''' <summary>
    ''' Crea el encabezado de la RE del alquiler
    ''' </summary>
    ''' <param name="p_obj_RE">Documento de entrada</param>
    ''' <param name="p_int_idOT">Id del documento origen</param>
    ''' <param name="p_alquiler">Objeto alquiler</param>
    ''' <param name="p_int_idSucursal">Id de la sucursal</param>
    ''' <param name="p_str_eid">Esquema de empresa</param>
    ''' <param name="p_str_uid">Usuario</param>
    ''' <returns>Resultado de la inserción</returns>
    Public Shared Function f_str_crearRE(ByRef p_obj_RE As samm_datos.doc_documento_entrada, ByVal p_int_idOT As Integer, ByRef p_alquiler As samm_datos.equ_alquiler, _
                                                            ByVal p_int_idSucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        ' Fills the entry header. The suggested date is the rental's end date, currency is fixed
        ' at id 1 and the initial state comes from the entry subtype's configuration.
        With p_obj_RE
            .a_dat_fecha_fh = Now
            .a_dat_fechaSugerida_fh = p_alquiler.a_dat_fechaFin_ff
            .a_int_id_subtipoDocumento = enu_subTipoDocumento.entrada
            .a_int_id_documento = p_int_idOT
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_moneda = 1

            ' Priority is looked up by code 'ALTA' under the maintenance operation document type.
            ' When no such priority exists, priority and deadline keep the object's defaults.
            Dim dtt_prioridad As DataTable = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.OPERACION_MANTENIMIENTO & " and prioridadDocumento_codigo='ALTA'", "", "id", p_str_eid)
            If dtt_prioridad.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dtt_prioridad.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New samm_datos.equ_equipo)
            End If
            ' The branch supplies the customer and the delivery address, while the header's branch
            ' id is the parameter itself. Both the asunto and the document code take the rental's
            ' name.
            Dim objSucursal As New samm_datos.ter_sucursal(p_int_idSucursal, p_int_idSucursal)
            .a_int_id_sucursal = p_int_idSucursal
            .a_int_id_tercero_cliente = objSucursal.a_int_id_tercero
            p_obj_RE.a_str_asunto = p_alquiler.a_str_alquiler
            p_obj_RE.a_str_direccionEntrega = objSucursal.a_str_Direccion
            .a_str_documento = p_alquiler.a_str_alquiler
            .a_str_prefijo = New samm_datos.doc_subtipoDocumento(.a_int_id_subtipoDocumento, 0).a_str_prefijo
        End With
        ' Returns the insert's result text. The caller's p_obj_RE holds the filled header
        ' afterwards.
        Return p_obj_RE.f_strInsertar(p_str_uid, p_str_eid)
    End Function
    ''' <summary>
    ''' Crea el encabezado de la RS de alquiler
    ''' </summary>
    ''' <param name="p_obj_RS">Documento de salida</param>
    ''' <param name="p_int_idDocumento">Id del documento</param>
    ''' <param name="p_alquiler">Objeto alquiler</param>
    ''' <param name="p_int_idSucursal">Id de la sucursal</param>
    ''' <param name="p_str_eid">Esquema de empresa</param>
    ''' <param name="p_str_uid">Usuario</param>
    ''' <returns>Resultado de la inserción</returns>
    Public Shared Function f_str_crearRS(ByRef p_obj_RS As samm_datos.doc_documento_salida, ByVal p_int_idDocumento As Integer, ByRef p_alquiler As samm_datos.equ_alquiler, _
                                                            ByVal p_int_idSucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        With p_obj_RS
            .a_dat_fecha_fh = Now
            ' A caller can preset the suggested date. Only an unset one, recognised by the year
            ' 1900, falls back to the rental's commitment date; f_afiliarEquipo uses this to pass
            ' each equipment's dispatch date.
            If .a_dat_fechaSugerida_fh.Year = 1900 Then
                .a_dat_fechaSugerida_fh = p_alquiler.a_dat_fechaCompromiso_ff
            End If
            .a_int_id_subtipoDocumento = enu_subTipoDocumento.salidaAlquiler 'RS por devolución
            .a_int_id_documento = p_int_idDocumento
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_moneda = 1

            ' Same priority lookup as the entry header, but under the delivery operation type. A
            ' missing 'ALTA' priority leaves priority and deadline untouched.
            Dim dtt_prioridad As DataTable = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.OPERACION_ENTREGA & " and prioridadDocumento_codigo='ALTA'", "", "id", p_str_eid)
            If dtt_prioridad.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dtt_prioridad.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New samm_datos.equ_equipo)
            End If
            Dim objSucursal As New samm_datos.ter_sucursal(p_int_idSucursal, p_int_idSucursal)
            ' Unlike f_str_crearRE, the branch id here comes from the loaded branch object rather
            ' than from the parameter.
            .a_int_id_sucursal = objSucursal.a_int_id
            .a_int_id_tercero_cliente = objSucursal.a_int_id_tercero
            p_obj_RS.a_str_asunto = p_alquiler.a_str_alquiler
            p_obj_RS.a_str_direccionEntrega = objSucursal.a_str_Direccion
            .a_str_documento = p_alquiler.a_str_alquiler
            .a_str_prefijo = New samm_datos.doc_subtipoDocumento(.a_int_id_subtipoDocumento, 0).a_str_prefijo
        End With
        Return p_obj_RS.f_strInsertar(p_str_uid, p_str_eid)
    End Function
    ''' <summary>
    ''' Dispatches rental equipment in one of two modes. When p_str_ots is a comma-separated list of
    ''' document ids, each document names the equipment to look up in p_dtt_equipos, and the trace
    ''' and rental detail are tied to that document. When it is "0", every row of p_dtt_equipos gets
    ''' its own new exit document (RS) with the serial as an item. Both modes move the equipment to
    ''' the row's branch, record the meter reading and insert a rental detail whose valorPeriodo is
    ''' p_enu_periodo's numeric value. Result texts are concatenated into the return value.
    ''' </summary>
    Public Shared Function f_afiliarEquipo(ByVal p_dtt_equipos As DataTable, ByRef p_alquiler As samm_datos.equ_alquiler, ByVal p_enu_periodo As enu_periodoAlquiler, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_str_ots As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim strSol As String = ""
        Dim intRS As Integer = 0
        If p_str_ots <> "0" Then
            For Each dato As String In p_str_ots.Split(",")

                ' Each entry must convert to an integer document id, and p_dtt_equipos must
                ' contain a row for that document's equipment. Otherwise Select returns an empty
                ' array and indexing its first element raises an exception.
                intRS = dato
                Dim objOT As New samm_datos.doc_documento_ot(intRS, p_str_empresaActual)
                Dim rowEquipo() As DataRow = p_dtt_equipos.Select("id_equipo =" & objOT.a_int_id_equipo)

                Dim int_sucursal As Integer = rowEquipo(0).Item("id_sucursal")
                Dim objTraza As New samm_datos.equ_trazabilidad(p_int_usuarioActual)

                Dim objEquipo As New samm_datos.equ_equipo(objOT.a_int_id_equipo, p_int_idUsuario)
                objEquipo.a_int_id_sucursal = rowEquipo(0).Item("id_sucursal")
                Dim objSucursal As New samm_datos.ter_sucursal(objEquipo.a_int_id_sucursal, p_int_idUsuario)
                ' The equipment takes the branch's customer, address and zone, so after the update
                ' it is located at that branch.
                objEquipo.a_int_id_tercero = objSucursal.a_int_id_tercero
                objEquipo.a_str_ubicacion = objSucursal.a_str_Direccion
                objEquipo.a_int_id_zona = objSucursal.a_int_id_zona

                Dim id_trazaViaAlquiler As String = objTraza.a_int_id
                With objTraza
                    ' Meter rules: for catalogues that track a meter, a non-zero reading in the
                    ' row overrides the stored one (1350 over a stored 1200 sets both to 1350),
                    ' while a zero keeps the stored reading for the trace. The trace date becomes
                    ' ultimaLectura only when the row holds a valid date. Equipment without a
                    ' meter records 0 and the dispatch date.
                    If Equipo.f_bol_manejaHorometro(objEquipo.a_int_id_catalogo_equipo) Then
                        If rowEquipo(0).Item("horometro") <> 0 Then
                            .a_dbl_horometro = rowEquipo(0).Item("horometro")
                            objEquipo.a_dbl_horometroActual = .a_dbl_horometro
                        Else
                            .a_dbl_horometro = objEquipo.a_dbl_horometroActual
                        End If
                        If IsDate(rowEquipo(0).Item("ultimaLectura")) Then
                            objEquipo.a_dat_ultimaLectura_fh = rowEquipo(0).Item("ultimaLectura")
                            .a_dat_fecha_ff = rowEquipo(0).Item("ultimaLectura")
                        End If
                    Else
                        .a_dbl_horometro = 0
                        .a_dat_fecha_ff = rowEquipo(0).Item("fechaDespacho")
                    End If
                    .a_int_id_equipo = objEquipo.a_int_id
                    .a_int_id_sucursal = objEquipo.a_int_id_sucursal
                    .a_int_id_tercero = objEquipo.a_int_id_tercero
                    .a_str_trazabilidad = ""
                    .a_int_id_tipoTrazabilidad = enu_tipoSerial.equipoSalidaParaAlquiler
                    .a_int_id_documento = intRS
                End With
                ' The equipment update runs before the trace, and its result text is not added to
                ' strSol.
                objEquipo.f_strActualizar()
                strSol &= f_trazadeSalidaoEntrada(objTraza, intRS, p_int_idUsuario, p_str_eid, p_str_uid, enu_estadosAlquiler.ALQ, objEquipo)
                Dim objDetalleAlquiler As New samm_datos.equ_detalleAlquiler(p_int_idUsuario)
                With objDetalleAlquiler
                    ' In this mode billing starts at the dispatch date and the last-invoice date
                    ' is 1900-01-01. The RS mode below instead starts billing at the rental's
                    ' commitment date.
                    .a_dat_fechaDespacho_ff = rowEquipo(0).Item("fechaDespacho")
                    .a_dat_fechaInicioFactura_fh = rowEquipo(0).Item("fechaDespacho")
                    .a_dat_fechaUltimaFactura_fh = New Date(1900, 1, 1)
                    .a_int_id_equipo = objEquipo.a_int_id
                    .a_int_id_sucursal = objEquipo.a_int_id_sucursal
                    .a_int_id_tercero = objEquipo.a_int_id_tercero
                    .a_str_detalleAlquiler = objEquipo.a_str_equipo
                    .a_dbl_valorPeriodo = p_enu_periodo
                    .a_dbl_ValorHoraStandBy = 0
                End With
                strSol &= objDetalleAlquiler.f_strInsertar(p_str_uid, p_str_eid)
                ' Document totals are recomputed after each equipment, and that call's result is
                ' not collected.
                Documento.f_str_totalizarDocumento(intRS, True, p_str_eid, p_int_idUsuario)
            Next

        Else
            ' Per-row RS mode: the RS header is created first, and its id is then used for the
            ' trace, the serial item and the totals. p_str_ots is "0" on this path, so
            ' f_str_crearRS receives 0 as the origin document id.
            For Each dtr As DataRow In p_dtt_equipos.Rows
                Dim objEquipo As New samm_datos.equ_equipo(dtr("id_equipo"), p_str_empresaActual)
                Dim int_sucursal As Integer = dtr("id_sucursal")
                Dim rs As New samm_datos.doc_documento_salida(p_int_idUsuario)
                Dim objSucursal As New samm_datos.ter_sucursal(dtr("id_sucursal"), p_int_idUsuario)
                Dim objTraza As New samm_datos.equ_trazabilidad(p_int_usuarioActual)

                objEquipo.a_int_id_sucursal = dtr("id_sucursal")
                ' Presetting the suggested date with the row's dispatch date keeps f_str_crearRS
                ' from replacing it with the commitment date, unless the dispatch date itself
                ' falls in 1900.
                rs.a_dat_fechaSugerida_fh = dtr("fechaDespacho")
                strSol &= f_str_crearRS(rs, p_str_ots, p_alquiler, int_sucursal, p_str_eid, p_str_uid)
                objEquipo.a_int_id_tercero = objSucursal.a_int_id_tercero
                objEquipo.a_str_ubicacion = objSucursal.a_str_Direccion
                objEquipo.a_int_id_zona = objSucursal.a_int_id_zona
                With objTraza
                    If Equipo.f_bol_manejaHorometro(objEquipo.a_int_id_catalogo_equipo) Then
                        If dtr("horometro") <> 0 Then
                            .a_dbl_horometro = dtr("horometro")
                            objEquipo.a_dbl_horometroActual = .a_dbl_horometro
                        Else
                            .a_dbl_horometro = objEquipo.a_dbl_horometroActual
                        End If
                        If IsDate(dtr("ultimaLectura")) Then
                            objEquipo.a_dat_ultimaLectura_fh = dtr("ultimaLectura")
                            .a_dat_fecha_ff = dtr("ultimaLectura")

                        End If
                    Else
                        .a_dbl_horometro = 0
                        .a_dat_fecha_ff = dtr("fechaDespacho")

                    End If
                    .a_int_id_equipo = objEquipo.a_int_id
                    .a_int_id_sucursal = objEquipo.a_int_id_sucursal
                    .a_int_id_tercero = objEquipo.a_int_id_tercero
                    .a_str_trazabilidad = ""
                    .a_int_id_documento = rs.a_int_id
                    .a_int_id_tipoTrazabilidad = enu_tipoSerial.equipoSalidaParaAlquiler
                End With

                ' Here the trace goes through Equipo.f_str_regMovimiento with the licence, and
                ' this method does not save the equipment object directly.
                strSol &= Equipo.f_str_regMovimiento(objTraza, objEquipo, p_str_licencia, p_str_eid)
                Dim objDetalleAlquiler As New samm_datos.equ_detalleAlquiler(p_int_idUsuario)
                With objDetalleAlquiler
                    .a_dat_fechaDespacho_ff = dtr("fechaDespacho")
                    ' Billing start and last-invoice date both take the rental's commitment date.
                    .a_dat_fechaInicioFactura_fh = p_alquiler.a_dat_fechaCompromiso_ff
                    .a_dat_fechaUltimaFactura_fh = .a_dat_fechaInicioFactura_fh
                    .a_int_id_equipo = objEquipo.a_int_id
                    .a_int_id_sucursal = objEquipo.a_int_id_sucursal
                    .a_int_id_tercero = objEquipo.a_int_id_tercero
                    .a_str_detalleAlquiler = objEquipo.a_str_equipo
                    .a_dbl_valorPeriodo = p_enu_periodo
                    .a_dbl_ValorHoraStandBy = 0
                End With
                strSol &= objDetalleAlquiler.f_strInsertar(p_str_uid, p_str_eid)
                ' The serial is added to the RS at value 0 and bodega 0, and is linked to the
                ' rental detail through the detail id read after its insert.
                strSol &= f_str_insertarSerialADocumento(objEquipo, rs.a_int_id, 0, 0, p_int_idUsuario, objDetalleAlquiler.a_int_id, p_str_eid, p_str_uid)
                Documento.f_str_totalizarDocumento(rs.a_int_id, True, p_str_eid, p_int_idUsuario)
            Next
        End If

        Return strSol
    End Function
    ''' <summary>
    ''' Processes a return recorded on entry document p_int_entrada. It finds the rental details
    ''' linked to that entry's items and registers their return movements through Equipo. Only if no
    ''' equipment reports a problem does it mark each detail as returned and move the equipment to
    ''' the receiving warehouse's branch. Returns "" on success, a text listing each rejected
    ''' equipment, or "" without any action when the entry has no linked items.
    ''' </summary>
    Public Shared Function f_str_devolverEquipos(ByVal t_obj_alquiler As samm_datos.doc_documento_alquiler, ByVal p_int_entrada As Integer, ByVal p_dat_devolucion As Date, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_usuario As Integer) As String
        Dim strSol As String = ""
        Dim dtt_automaticos As DataTable = samm_datos.alq_detallealquiler_itemdocumento.f_dttalq_detallealquiler_itemdocumentos("doc_itemdocumento_id_documento=" & p_int_entrada, "", "id,id_detalleAlquiler,doc_itemdocumento_id_bodega idBod", p_str_eid)
        If dtt_automaticos.Rows.Count > 0 Then
            ' The branch is taken from the warehouse (idBod) of the first linked item, and every
            ' equipment in this return is assigned that one branch.
            Dim objSucursal As New samm_datos.ter_sucursal(New samm_datos.gen_bodega(dtt_automaticos.Rows(0).Item("idBod"), 0).a_int_id_sucursal, p_int_usuario)
            ' Selects only details of this rental that have an equipment and appear in the link
            ' rows; the IN list is built from the id_detalleAlquiler column. horometro is forced
            ' to 0 and ultimaLectura to the database's current time via getdate().
            Dim dtt_equipos As DataTable = samm_datos.equ_detalleAlquiler.f_dttequ_detalleAlquileres("[id_documento.alquiler]=" & t_obj_alquiler.a_int_id & " and id_equipo > 0 and id in(" & Miscelanea.f_str_campoToComas(dtt_automaticos, "id_detalleAlquiler", ",") & ")", "", "id,id_equipo,0 as horometro,getdate() as ultimaLectura", p_str_eid)
            dtt_equipos.Columns.Add("ot")
            dtt_equipos.Columns.Add("id_sucursal")
            dtt_equipos.Columns.Add("id_ciclo")
            dtt_equipos.Columns.Add("id_equipoDes")
            For Each row As DataRow In dtt_equipos.Rows
                row.Item("id_sucursal") = objSucursal.a_int_id
                row.Item("ot") = 0
                row.Item("id_equipoDes") = 0
                ' Each row gets ot = 0, id_equipoDes = 0 and the equipment's current cycle. These
                ' columns are added above so the table has the shape
                ' f_dtt_registrarMovimientosAlquileres reads.
                row.Item("id_ciclo") = Equipo.f_int_idCicloActual(Convert.ToInt32(row.Item("id_equipo").ToString()))
            Next
            ' Movements are registered with the entry document's closing date and the
            ' motivoDevolucion resource text. A non-empty returned table lists the equipment that
            ' could not be moved.
            Dim dttEquipos As DataTable = New Equipo().f_dtt_registrarMovimientosAlquileres(dtt_equipos, t_obj_alquiler, enu_tipoMovimientoALQ.movimiento, _
                                                                             New samm_datos.doc_documento_entrada(p_int_entrada, 0).a_dat_fechaCierre_ff, _
                                                                             Aplicacion.f_str_textoRecurso("res_mensajes", "motivoDevolucion"), _
                                                                             p_str_eid, _
                                                                             p_str_uid, _
                                                                             p_int_usuario)

            If Not dttEquipos Is Nothing AndAlso dttEquipos.Rows.Count > 0 Then
                For Each row As DataRow In dttEquipos.Rows
                    ' Each returned row appends its detalle text, ' equipo: ', the serial and ' -
                    ' ' to strSol. Any such text skips all the detail and equipment updates below.
                    strSol &= row("detalle") & " equipo: " & New samm_datos.equ_equipo(Integer.Parse(row("id_equipo").ToString), -1).a_str_equipo_serial & " - "
                Next
            End If
            If strSol = "" Then
                For Each rowTotales As DataRow In dtt_equipos.Rows
                    Dim objEquipo As New samm_datos.equ_equipo(Integer.Parse(rowTotales("id_equipo").ToString), p_int_usuario)
                    Dim objDetalleAlquiler As New samm_datos.equ_detalleAlquiler(Integer.Parse(rowTotales("id").ToString), p_int_usuario)
                    objEquipo.a_int_id_sucursal = objSucursal.a_int_id
                    objEquipo.a_int_id_tercero = objSucursal.a_int_id_tercero
                    objEquipo.a_str_ubicacion = objSucursal.a_str_Direccion
                    objEquipo.a_str_telefonoContacto = objSucursal.a_str_telefono
                    objEquipo.a_str_nombreContacto = objSucursal.a_str_contacto
                    objEquipo.a_int_id_zona = objSucursal.a_int_id_zona
                    ' Each detail gets the return date, the DEV code text and the devuelto state.
                    ' Each equipment takes the branch's customer, address, phone, contact and
                    ' zone.
                    objDetalleAlquiler.a_dat_fechaDevolucion_ff = p_dat_devolucion
                    objDetalleAlquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.DEV.ToString
                    objDetalleAlquiler.a_int_estadoalquiler = enu_estadoDetalleAlquiler.devuelto
                    strSol &= objDetalleAlquiler.f_strActualizar()
                    strSol &= objEquipo.f_strActualizar()
                Next
            End If
        End If
        Return strSol
    End Function
#End Region
#Region "Lógica Borrador"
    ''' <summary>
    ''' Returns p_str_error when the start is later than the end, and "" otherwise; equal dates
    ''' pass.
    ''' </summary>
    Public Shared Function f_compararFechasInicioFin(ByVal p_dat_fechaInicio As Date, ByVal p_dat_fechaFin As Date, ByVal p_str_error As String) As String
        Dim strError As String = ""
        If p_dat_fechaInicio > p_dat_fechaFin Then
            strError = p_str_error
        End If
        Return strError
    End Function
    ''' <summary>
    ''' Creates a service order for one equipment, using the rental's subtype, prefix and name. With
    ''' p_bol_ejecutarAlquiler the branch and customer come from the rental; otherwise they come
    ''' from the equipment's current branch and customer. Contact, phone, address and zone come from
    ''' the equipment, commitment and suggested dates are p_dat_fecha, and an 'ALTA' service-request
    ''' priority sets the deadline when found.
    ''' </summary>
    Public Shared Function f_str_crearOT(ByRef p_ot As samm_datos.doc_documento_ot, ByVal p_alquiler As samm_datos.equ_alquiler, ByVal p_dat_fecha As Date, ByVal p_str_motivoServicio As String, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_equipo As Integer, ByVal p_bol_ejecutarAlquiler As Boolean) As String
        Dim objEquipo As New samm_datos.equ_equipo(p_int_equipo, p_str_eid)
        With p_ot
            .a_dat_fecha_fh = Now
            p_ot.a_dat_fechaCompromiso_fh = p_dat_fecha
            .a_dat_fechaSugerida_fh = p_dat_fecha
            .a_int_id_documento = 0
            .a_int_id_moneda = 1
            Dim dtt_prioridad As DataTable = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.SOLICITUDSERVICIO & " and prioridadDocumento_codigo='ALTA'", "", "id", p_str_eid)
            If dtt_prioridad.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dtt_prioridad.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New samm_datos.equ_equipo)
            End If
            .a_int_id_subtipoDocumento = p_alquiler.a_int_id_subtipoDocumento
            If p_bol_ejecutarAlquiler Then
                p_ot.a_int_id_sucursal = p_alquiler.a_int_id_sucursal
                .a_int_id_tercero_cliente = p_alquiler.a_int_id_tercero
            Else
                p_ot.a_int_id_sucursal = objEquipo.a_int_id_sucursal
                .a_int_id_tercero_cliente = objEquipo.a_int_id_tercero
            End If
            .a_str_documento = p_alquiler.a_str_alquiler
            .a_str_prefijo = New samm_datos.doc_subtipoDocumento(p_ot.a_int_id_subtipoDocumento, 0).a_str_prefijo
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            p_ot.a_int_id_equipo = p_int_equipo
            p_ot.a_str_contacto = objEquipo.a_str_nombreContacto
            p_ot.a_str_telefono = objEquipo.a_str_telefonoContacto
            p_ot.a_str_direccionUbicacion = objEquipo.a_str_ubicacion
            p_ot.a_str_motivoServicio = p_str_motivoServicio
            p_ot.a_int_id_zona = objEquipo.a_int_id_zona
        End With
        Return p_ot.f_strInsertar(p_str_uid, p_str_eid)
    End Function
#End Region
    ''' <summary>
    ''' Adds a billed rental line for one equipment to a document. Discount, warehouse, cost centre
    ''' and incoterm are copied from the quoted item p_id_itemCotizado, and the line is labelled
    ''' with p_str_mensaje, the serial and the detail payment's date range. When the quoted item's
    ''' catalogue has periodoAlquiler = 1 the charge is split into two items; otherwise a single
    ''' item of quantity 1 at p_dbl_valor is saved. In both cases p_detallePago ends up referencing
    ''' a saved item.
    ''' </summary>
    Public Shared Function f_str_insertarSerialADocumento(ByVal p_equipo As samm_datos.equ_equipo, ByVal p_int_idDocumento As Integer, ByVal p_dbl_valor As Double, ByRef p_detallePago As samm_datos.equ_detallePagoAlquiler, ByVal p_str_mensaje As String, ByVal p_id_itemCotizado As Integer, ByVal p_int_DetalleAlquiler As Integer, ByVal p_dbl_standBy As Double, ByVal p_dbl_horometro As Double, ByVal p_dbl_valorACalcular As Double, ByVal p_dat_fechaIni As Date, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim objAlquiler As New doc_Alquiler
        Dim str_sal As String = ""
        Dim objItemAleador As New samm_datos.doc_itemDocumento(p_id_itemCotizado, p_int_idUsuario)
        Dim objitem As New samm_datos.doc_itemDocumento(p_int_idUsuario)
        If New samm_datos.cat_catalogo_otro(objItemAleador.a_int_id_catalogo, -1).a_int_periodoAlquiler = 1 Then 'próximo v8.3.5.27

            Dim horometroConStandBy As Double = 0
            Dim horasIncluidas As Double = 0
            Dim valorInicial As Double = 0
            Dim valorFinal As Double = 0
            Dim idServicio As Integer = 0
            ' After the call, the variables passed in are read as the included-hours price, the
            ' service catalogue id and the final and initial quantities. The call's own return
            ' value is only stored in horometroConStandBy.
            horometroConStandBy = objAlquiler.f_dbl_calcularValorHorasIncluida(p_equipo.a_int_id, p_dbl_valorACalcular, p_id_itemCotizado, _
                                                                               p_dbl_horometro, p_dbl_standBy, p_dat_fechaIni, _
                                                                               p_int_DetalleAlquiler, horasIncluidas, idServicio, _
                                                                               valorFinal, valorInicial)
            With objitem
                .a_bol_afectoInventario = True
                .a_bol_costear = True
                ' First item: quantity valorFinal at unit price p_dbl_valorACalcular under the
                ' quoted catalogue. The existing payment detail is then updated to reference it.
                .a_dbl_cantidadPlaneado = valorFinal
                .a_dbl_porcdto = objItemAleador.a_dbl_porcdto
                .a_dbl_valorUnitarioPlaneado = p_dbl_valorACalcular
                .a_dbl_subtotalPlaneado = .a_dbl_valorUnitarioPlaneado * .a_dbl_cantidadPlaneado
                .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado
                .a_str_itemDocumento = p_str_mensaje & p_equipo.a_str_equipo_serial & " entre " & p_detallePago.a_dat_fechaInicial_ff & " y " & p_detallePago.a_dat_fechaFin_ff
                .a_str_itemDocumento_codigo = p_equipo.a_str_equipo_serial
                .a_int_id_catalogo = objItemAleador.a_int_id_catalogo
                .a_int_id_documento = p_int_idDocumento
                .a_int_id_bodega = objItemAleador.a_int_id_bodega
                .a_int_id_centroCosto = objItemAleador.a_int_id_centroCosto
                .a_int_id_incoterm = objItemAleador.a_int_id_incoterm

            End With
            str_sal = Documento.f_str_guardarItemDocumento(objitem, True, p_str_uid, p_str_eid, p_int_idUsuario)
            p_detallePago.a_int_id_itemDocumento = objitem.a_int_id
            str_sal = p_detallePago.f_strActualizar()
            'insertar item documento del servicio con el precio despachado
            With objitem
                ' The id is cleared so the reused object no longer carries the first item's id
                ' when it is saved again. Second item: quantity valorInicial − valorFinal at unit
                ' price horasIncluidas under catalogue idServicio; valorInicial 200 and valorFinal
                ' 160 give quantity 40.
                .a_int_id = 0
                .a_bol_afectoInventario = True
                .a_bol_costear = True
                .a_dbl_cantidadPlaneado = valorInicial - valorFinal
                .a_dbl_porcdto = objItemAleador.a_dbl_porcdto
                .a_dbl_valorUnitarioPlaneado = horasIncluidas
                .a_dbl_subtotalPlaneado = .a_dbl_valorUnitarioPlaneado * .a_dbl_cantidadPlaneado
                .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado
                .a_str_itemDocumento = p_str_mensaje & p_equipo.a_str_equipo_serial & " entre " & p_detallePago.a_dat_fechaInicial_ff & " y " & p_detallePago.a_dat_fechaFin_ff
                .a_int_id_catalogo = idServicio
                .a_int_id_documento = p_int_idDocumento
                .a_int_id_bodega = objItemAleador.a_int_id_bodega
                .a_int_id_centroCosto = objItemAleador.a_int_id_centroCosto
                .a_int_id_incoterm = objItemAleador.a_int_id_incoterm
            End With
            str_sal = Documento.f_str_guardarItemDocumento(objitem, True, p_str_uid, p_str_eid, p_int_idUsuario)
            With p_detallePago
                ' Clearing the detail id and inserting creates a second payment detail that
                ' references the service item, while the original detail keeps the first item.
                .a_int_id = 0
                .a_int_id_itemDocumento = objitem.a_int_id
                str_sal = p_detallePago.f_strInsertar(p_str_uid, p_str_eid)
            End With

        Else

            With objitem
                .a_bol_afectoInventario = True
                .a_bol_costear = True
                .a_dbl_cantidadPlaneado = 1
                .a_dbl_porcdto = objItemAleador.a_dbl_porcdto
                .a_dbl_valorUnitarioPlaneado = p_dbl_valor
                .a_dbl_subtotalPlaneado = .a_dbl_valorUnitarioPlaneado * .a_dbl_cantidadPlaneado
                .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado
                .a_str_itemDocumento = p_str_mensaje & p_equipo.a_str_equipo_serial & " entre " & p_detallePago.a_dat_fechaInicial_ff & " y " & p_detallePago.a_dat_fechaFin_ff
                .a_int_id_catalogo = objItemAleador.a_int_id_catalogo
                .a_int_id_documento = p_int_idDocumento
                .a_int_id_bodega = objItemAleador.a_int_id_bodega
                .a_int_id_centroCosto = objItemAleador.a_int_id_centroCosto
                .a_int_id_incoterm = objItemAleador.a_int_id_incoterm


            End With
            str_sal = Documento.f_str_guardarItemDocumento(objitem, True, p_str_uid, p_str_eid, p_int_idUsuario)
            p_detallePago.a_int_id_itemDocumento = objitem.a_int_id
            str_sal = p_detallePago.f_strActualizar()
        End If

        ' str_sal is overwritten by each save, so the method returns only the result of the last
        ' call in the branch taken.
        Return str_sal
    End Function
    ''' <summary>
    ''' Función que retorna la creación de la cabecera de la preliquidación
    ''' </summary>
    ''' <param name="p_int_tercero">Entero con el id del tercero</param>
    ''' <param name="p_int_sucursal">Entero con el id de la sucursal</param>
    ''' <param name="p_str_documento">String con el código del documento</param>
    ''' <param name="p_int_idusuario">Entero con el id del usuario</param>
    ''' <param name="p_str_eid">String con el id de la empresa contable</param>
    ''' <param name="p_str_uid">String con el usuario</param>
    ''' <returns>Un entero con el id de la preliquidación</returns>
    ''' <remarks>Módulo: lógica
    ''' Fecha: Mayo 13/2014</remarks>
    Public Shared Function f_int_crearPRE(ByVal p_int_tercero As Integer, ByVal p_int_sucursal As Integer, ByVal p_str_documento As String, ByVal p_int_idusuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As Integer
        ' The preliquidation is a quotation-class document with the preliquidacion subtype.
        ' Branch, customer and document code come from the parameters, and currency is fixed at 1.
        Dim objPre As New samm_datos.doc_documento_cotizacion(p_int_idusuario)
        Dim dttPrioridad As DataTable = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.cotizacion & " and prioridadDocumento_codigo='ALTA'", "", "id", p_str_eid)
        With objPre
            .a_int_id_subtipoDocumento = enu_subTipoDocumento.preliquidacion
            .a_str_prefijo = New samm_datos.doc_subtipoDocumento(.a_int_id_subtipoDocumento, p_int_idusuario).a_str_prefijo
            If dttPrioridad.Rows.Count > 0 Then
                ' When the 'ALTA' quotation priority exists it is assigned. The deadline computed
                ' here is replaced below, where fecha, deadline and suggested date are all set to
                ' Now before the insert.
                .a_int_id_prioridadDocumento = dttPrioridad.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New samm_datos.equ_equipo)
            End If
            .a_int_id_sucursal = p_int_sucursal
            .a_int_id_tercero_cliente = p_int_tercero
            .a_int_id_moneda = 1
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(enu_subTipoDocumento.preliquidacion, p_str_eid)
            .a_dat_fecha_fh = Now
            .a_dat_fechaLimite_fh = Now
            .a_dat_fechaSugerida_fh = Now
            .a_str_documento = p_str_documento
            ' The insert's result text is discarded; the caller receives the header's id as it
            ' stands after the insert.
            .f_strInsertar(p_str_uid, p_str_eid)
        End With
        Return objPre.a_int_id
    End Function
    ''' <summary>
    ''' Inserta documento y cantidad ejecutada
    ''' </summary>
    ''' <param name="p_item">Objeto item del documento origen</param>
    ''' <param name="p_int_idDocumento">Id del documento destino</param>
    ''' <param name="p_int_idUsuario">ID del usuario</param>
    ''' <param name="p_str_eid">Esquema de empresa contable</param>
    ''' <param name="p_str_uid">Usuario</param>
    ''' <returns></returns>
    ''' <remarks>Módulo: Lógica de preliquidación de alquiler
    ''' Fecha: Mayo 13 del 2014</remarks>
    Public Shared Function f_str_insertarElementoADocumento(ByVal p_item As samm_datos.doc_itemDocumento, ByVal p_int_idDocumento As Integer, _
                                                            ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim strSol As String = "" 'Doc ODesp.
        Dim objitem As New samm_datos.doc_itemDocumento(p_int_idUsuario)

        ' Clones the source item into p_int_idDocumento. Planned quantity and unit price are
        ' copied and subtotal and total are recomputed as their product (80 × 3 gives 240 for
        ' both). Executed quantity and cost carry over, and id_itemDocumento records the source
        ' item's id.
        With objitem
            .a_dbl_porcdto = p_item.a_dbl_porcdto

            .a_int_id_centroCosto = p_item.a_int_id_centroCosto

            .a_int_id_incoterm = p_item.a_int_id_incoterm

            .a_int_id_bodega = p_item.a_int_id_bodega

            .a_bol_afectoInventario = p_item.a_bol_afectoInventario
            .a_bol_costear = p_item.a_bol_costear
            .a_dbl_cantidadPlaneado = p_item.a_dbl_cantidadPlaneado
            .a_dbl_valorUnitarioPlaneado = p_item.a_dbl_valorUnitarioPlaneado
            .a_dbl_subtotalPlaneado = (p_item.a_dbl_valorUnitarioPlaneado * p_item.a_dbl_cantidadPlaneado)
            .a_dbl_totalPlaneado = (p_item.a_dbl_valorUnitarioPlaneado * p_item.a_dbl_cantidadPlaneado)
            .a_int_id_catalogo = p_item.a_int_id_catalogo
            .a_int_id_documento = p_int_idDocumento
            .a_str_itemDocumento = p_item.a_str_itemDocumento
            .a_dbl_cantidadEjecutado = p_item.a_dbl_cantidadEjecutado
            .a_dbl_costoEjecutado = p_item.a_dbl_costoEjecutado
            .a_int_id_itemDocumento = p_item.a_int_id
        End With
        strSol = Documento.f_str_guardarItemDocumento(objitem, True, p_str_uid, p_str_eid, p_int_idUsuario)
        Return strSol
    End Function
    ''' <summary>
    ''' Reserves equipment for the documents listed in p_str_ots. For each id it finds the
    ''' document's equipment row in p_dtt_equipos, records a rental-exit trace plus a serial item on
    ''' that document, inserts a rental detail and recomputes the document totals. Unlike
    ''' f_afiliarEquipo it never saves the equipment record, and the detail's branch and customer
    ''' come from the row's branch. With p_str_ots = "0" nothing is done and "" is returned.
    ''' </summary>
    Public Shared Function f_str_reservarEquipos(ByVal p_dtt_equipos As DataTable, ByRef p_alquiler As samm_datos.equ_alquiler, ByVal p_enu_periodo As enu_periodoAlquiler, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_str_ots As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim strSol As String = ""
        Dim intRS As Integer = 0
        If p_str_ots <> "0" Then
            For Each dato As String In p_str_ots.Split(",")

                intRS = dato
                Dim objOT As New samm_datos.doc_documento_ot(intRS, p_str_empresaActual)
                ' The document's equipment must have a row in p_dtt_equipos; an empty Select
                ' result makes rowEquipo(0) raise an exception.
                Dim rowEquipo() As DataRow = p_dtt_equipos.Select("id_equipo =" & objOT.a_int_id_equipo)

                Dim int_sucursal As Integer = rowEquipo(0).Item("id_sucursal")
                Dim objTraza As New samm_datos.equ_trazabilidad(p_int_usuarioActual)

                Dim objEquipo As New samm_datos.equ_equipo(objOT.a_int_id_equipo, p_int_idUsuario)
                Dim objSucursal As New samm_datos.ter_sucursal(int_sucursal, p_int_idUsuario)

                ' The trace id is saved here because f_trazadeSalidaoEntrada resets it to 0; it is
                ' put back after that call.
                Dim id_trazaViaAlquiler As String = CStr(objTraza.a_int_id)
                With objTraza
                    ' Meter rules follow f_afiliarEquipo: a non-zero row reading replaces the
                    ' stored one and a zero keeps it. The changes stay on the equipment object
                    ' that is passed on for the serial item.
                    If Equipo.f_bol_manejaHorometro(objEquipo.a_int_id_catalogo_equipo) Then
                        If rowEquipo(0).Item("horometro") <> 0 Then
                            .a_dbl_horometro = rowEquipo(0).Item("horometro")
                            objEquipo.a_dbl_horometroActual = .a_dbl_horometro
                        Else
                            .a_dbl_horometro = objEquipo.a_dbl_horometroActual
                        End If
                        If IsDate(rowEquipo(0).Item("ultimaLectura")) Then
                            objEquipo.a_dat_ultimaLectura_fh = rowEquipo(0).Item("ultimaLectura")
                        End If
                    End If
                    ' Unlike f_afiliarEquipo, the trace date here is taken from ultimaLectura
                    ' whenever it holds a valid date, whether or not the equipment has a meter.
                    If IsDate(rowEquipo(0).Item("ultimaLectura")) Then
                        .a_dat_fecha_ff = rowEquipo(0).Item("ultimaLectura")
                    End If

                    .a_int_id_equipo = objEquipo.a_int_id
                    .a_int_id_sucursal = objEquipo.a_int_id_sucursal
                    .a_int_id_tercero = objEquipo.a_int_id_tercero
                    .a_str_trazabilidad = ""
                    .a_int_id_tipoTrazabilidad = enu_tipoSerial.equipoSalidaParaAlquiler
                    .a_int_id_documento = intRS
                End With

                strSol &= f_trazadeSalidaoEntrada(objTraza, intRS, p_int_idUsuario, p_str_eid, p_str_uid, enu_estadosAlquiler.ALQ, objEquipo)
                objTraza.a_int_id = id_trazaViaAlquiler
                Dim objDetalleAlquiler As New samm_datos.equ_detalleAlquiler(p_int_idUsuario)
                With objDetalleAlquiler
                    .a_dat_fechaDespacho_ff = rowEquipo(0).Item("fechaDespacho")
                    ' Billing starts at the rental's commitment date, and the last-invoice date is
                    ' set to 1900-01-01.
                    .a_dat_fechaInicioFactura_fh = p_alquiler.a_dat_fechaCompromiso_ff
                    .a_dat_fechaUltimaFactura_fh = New Date(1900, 1, 1)
                    .a_int_id_equipo = objEquipo.a_int_id
                    .a_int_id_sucursal = int_sucursal
                    .a_int_id_tercero = objSucursal.a_int_id_tercero
                    .a_str_detalleAlquiler = objEquipo.a_str_equipo
                    .a_dbl_valorPeriodo = p_enu_periodo
                    .a_dbl_ValorHoraStandBy = 0
                End With
                strSol &= objDetalleAlquiler.f_strInsertar(p_str_uid, p_str_eid)
                Documento.f_str_totalizarDocumento(intRS, True, p_str_eid, p_int_idUsuario)
            Next

        Else
        End If

        Return strSol
    End Function
    ''' <summary>
    ''' Registers the return of reserved equipment for each document in p_str_ots. The row of p_dtt
    ''' matching the document's equipment supplies the rental detail id, branch, meter reading and
    ''' fechaDev. For each document it records a movement through Equipo.f_str_regMovimiento, stamps
    ''' the detail's return date and recomputes the document totals, concatenating every result
    ''' text. p_str_ots = "0" does nothing.
    ''' </summary>
    Public Shared Function f_str_reservaDevolverEquipos(ByVal p_dtt As DataTable, ByVal p_alquiler As samm_datos.equ_alquiler, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_ots As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim strSol As String = ""
        Dim intDocumentoDes As Integer = 0
        If p_str_ots <> "0" Then
            For Each dato As String In p_str_ots.Split(",")
                intDocumentoDes = dato
                Dim objOT As New samm_datos.doc_documento_ot(intDocumentoDes, p_str_empresaActual)
                Dim rowEquipo() As DataRow = p_dtt.Select("id_equipo =" & objOT.a_int_id_equipo)
                Dim int_sucursal As Integer = rowEquipo(0).Item("id_sucursal")
                Dim objSucursal As New samm_datos.ter_sucursal(rowEquipo(0).Item("id_sucursal"), p_int_idUsuario)
                Dim objEquipo As New samm_datos.equ_equipo(rowEquipo(0).Item("id_equipo"), p_int_idUsuario)
                Dim objTraza As New samm_datos.equ_trazabilidad(p_int_usuarioActual)
                ' The rental detail is loaded by the row's id column, so p_dtt must carry id,
                ' id_equipo, id_sucursal, horometro, ultimaLectura and fechaDev.
                Dim objDetalleAlquiler As New samm_datos.equ_detalleAlquiler(rowEquipo(0).Item("id"), p_int_idUsuario)
                With objTraza
                    ' Metered equipment takes the trace date from ultimaLectura when that value is
                    ' a valid date. Equipment without a meter records 0 and the fechaDev date.
                    If Equipo.f_bol_manejaHorometro(objEquipo.a_int_id_catalogo_equipo) Then
                        If rowEquipo(0).Item("horometro") <> 0 Then
                            .a_dbl_horometro = rowEquipo(0).Item("horometro")
                            objEquipo.a_dbl_horometroActual = .a_dbl_horometro

                        Else

                            .a_dbl_horometro = objEquipo.a_dbl_horometroActual
                        End If
                        If IsDate(rowEquipo(0).Item("ultimaLectura")) Then
                            objEquipo.a_dat_ultimaLectura_fh = rowEquipo(0).Item("ultimaLectura")
                            .a_dat_fecha_ff = rowEquipo(0).Item("ultimaLectura")

                        End If
                    Else
                        .a_dbl_horometro = 0
                        .a_dat_fecha_ff = rowEquipo(0).Item("fechaDev")

                    End If
                    .a_int_id_equipo = objEquipo.a_int_id
                    .a_int_id_sucursal = objEquipo.a_int_id_sucursal
                    .a_int_id_tercero = objEquipo.a_int_id_tercero
                    .a_int_id_documento = intDocumentoDes
                    .a_int_id_tipoTrazabilidad = enu_tipoSerial.equipoSalidaParaAlquiler
                    .a_str_trazabilidad = ""
                End With

                strSol &= Equipo.f_str_regMovimiento(objTraza, objEquipo, p_str_licencia, p_str_eid)
                objDetalleAlquiler.a_dat_fechaDevolucion_ff = rowEquipo(0).Item("fechaDev")
                strSol &= objDetalleAlquiler.f_strActualizar()
                Dim dblDiasStandBy As Double = 0
                strSol &= Documento.f_str_totalizarDocumento(intDocumentoDes, True, p_str_eid, p_int_idUsuario)
            Next
        Else
        End If
        Return strSol
    End Function

    ''' <summary>
    ''' Counts the days between the two dates on which the equipment's MDP programmings occupy more
    ''' minutes than a threshold derived from its promedioHoras. Both dates are truncated to
    ''' midnight, and the loop covers each day from the start up to, but not including, the end day.
    ''' A start on day D and an end on D+3 check D, D+1 and D+2; equal dates give 0.
    ''' </summary>
    Public Shared Function f_int_diasStandByXEquipo(p_idEquipo As Integer, ByVal p_dat_fechaInicial As DateTime, ByVal p_dat_fechaFinal As DateTime, ByVal p_str_eid As String) As Integer
        Dim diasStandBy As Integer = 0
        Dim diasprogramar As Integer = 0
        Dim objEquipo As New samm_datos.equ_equipo(p_idEquipo, 0)
        ' Threshold in minutes: promedioHoras halved, then multiplied by 60. With promedioHoras 16
        ' the threshold is 8 × 60 = 480 minutes.
        Dim promedioDeHorasPorDia As Double = objEquipo.a_dbl_promedioHoras / 2
        Dim horasProgramadas As Double = promedioDeHorasPorDia * 60

        p_dat_fechaInicial = New Date(p_dat_fechaInicial.Year, p_dat_fechaInicial.Month, p_dat_fechaInicial.Day, 0, 0, 0)
        p_dat_fechaFinal = New Date(p_dat_fechaFinal.Year, p_dat_fechaFinal.Month, p_dat_fechaFinal.Day, 0, 0, 0)
        Dim dtt_programaciones As DataTable
        While DateAndTime.DateDiff(DateInterval.Day, p_dat_fechaInicial, p_dat_fechaFinal) > 0
            ' Only programmings whose desde_fh is strictly after midnight and before the next
            ' midnight are fetched, so one starting exactly at midnight is not counted for that
            ' day. Each programming ends at desde_fh plus duracion × 60 minutes, so duracion is
            ' read in hours.
            dtt_programaciones = samm_datos.ort_programacion.f_dttort_programaciones("id_tipoProgramacion=" & enu_tipoServicio.MDP & " and [doc_documento.ot_id_equipo]=" & p_idEquipo & _
                        " and desde_fh>" & samm_datos.Idae.f_str_fechaBD(p_dat_fechaInicial) & " and desde_fh<" & samm_datos.Idae.f_str_fechaBD(p_dat_fechaInicial.AddDays(1)), "id_usuario", "id,desde_fh,duracion,id_usuario,DATEADD(MI,(duracion * 60) ,desde_fh) as final", p_str_eid)
            If dtt_programaciones.Rows.Count > 0 Then

                Dim fecha As DateTime = p_dat_fechaInicial
                Dim minutosProgramadosPorDia As Integer = 0
                ' Walks the day minute by minute (1440 steps) and counts a minute once if it falls
                ' inside any programming, endpoints included, so overlapping programmings do not
                ' double-count. A programming from 08:00 to 17:00 covers 541 minutes, more than
                ' 480, so that day counts as stand-by.
                While DateAndTime.DateDiff(DateInterval.Minute, fecha, p_dat_fechaInicial.AddDays(1)) > 0
                    For Each row As DataRow In dtt_programaciones.Rows
                        If fecha >= CDate(row.Item("desde_fh")) And fecha <= CDate(row.Item("final")) Then
                            minutosProgramadosPorDia += 1
                            Exit For
                        End If
                    Next
                    fecha = fecha.AddMinutes(1)
                End While


                If minutosProgramadosPorDia > horasProgramadas Then
                    diasStandBy += 1

                End If
            End If

            p_dat_fechaInicial = p_dat_fechaInicial.AddDays(1)
        End While

        Return diasStandBy
    End Function
    Public Shared Function f_int_subtipoAlquiler(ByVal p_str_eid As String) As Integer
        ' Returns the id of the first subtype whose document type is Alquiler, or 0 if there is
        ' none. The query is unsorted, so with several such subtypes the row order decides which
        ' id is returned.
        Dim dtt_busqueda = samm_datos.doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id_tipodocumento=" & enu_tipoDocumento.Alquiler, "", "id", p_str_eid)
        If dtt_busqueda.Rows.Count > 0 Then
            Return dtt_busqueda.Rows(0).Item("id")
        Else
            Return 0
        End If
    End Function

#Region "Crear desde cotización"

    ''' <summary>
    ''' Permite crear la tabla de alquiler y detalle de alquiler a partir de la relación que hay entre cotización y las demás tablas 
    ''' </summary>
    ''' <dato name="p_int_idCot">Id de la cotización</dato>
    ''' <dato name="p_mesVenc">Mes vencido o anticipado</dato>
    ''' <dato name="p_int_idUsuario">Id del usuario que crea el doc preliquidación y su relación</dato>
    ''' <dato name="p_str_eid">Esquema de datos de la empresa</dato>
    ''' <dato name="p_str_uid">Usuario que crea el documento y su relación</dato>
    ''' <returns>Id del alquiler creado</returns>
    ''' <remarks>Módulo: Lógica de preliquidación de alquiler.
    ''' <para>Fecha: Abril 23 del 2014</para></remarks>
    Public Shared Function f_str_crearAlquiler(ByVal str_checkCrearPre As String, ByVal p_str_valorClientePre As String, ByVal s_estadoOrigenCot As Integer, ByVal f_fecha As Date, ByVal p_int_idSubtipoALQ As Integer, ByVal p_mesVenc As Integer, ByVal p_int_idCot As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_obj_cotizacion As samm_datos.doc_documento_cotizacion, ByVal p_int_prioridad As Integer, ByVal p_bol_comentarioCotizacion As Boolean, Optional ByVal p_bol_AprobarCotizacion As Boolean = True, Optional p_str_comentario As String = "") As String
        Dim str_sol As String = ""
        ' Forwards to f_str_crearAlquilerDesdeCotizacion with the arguments reordered; the subtype
        ' and month-mode integers become String parameters there. The result is the new rental's
        ' id as text, or "" when the rental could not be set up.
        str_sol = f_str_crearAlquilerDesdeCotizacion(str_checkCrearPre, p_str_valorClientePre, p_int_idCot, s_estadoOrigenCot, f_fecha, p_int_idSubtipoALQ, p_mesVenc, p_obj_cotizacion, p_int_idUsuario, p_str_eid, p_str_uid, p_int_prioridad, p_bol_comentarioCotizacion, p_bol_AprobarCotizacion, p_str_comentario)
        Return str_sol
    End Function

    ''' <summary>
    ''' Creates a rental document from a quotation. It copies header data, inserts the rental in
    ''' state NUE with the chosen subtype, records the state history, replicates the quotation
    ''' items, updates the quotation, copies attributes and comments, and optionally adds a comment
    ''' and a preliquidation. Returns the new id as text, or "" when the NUE state or the active
    ''' subtype cannot be found. Error text from the steps only decides whether comments are
    ''' replicated; it is not returned.
    ''' </summary>
    Private Shared Function f_str_crearAlquilerDesdeCotizacion(ByVal str_checkCrearPre As String, ByVal p_str_valorClientePre As String, ByVal p_int_idCot As Integer, ByVal s_estadoOrigenCot As Integer, ByVal f_fecha As DateTime, ByVal p_int_idSubtipoALQ As String, ByVal p_mesVenc As String, ByVal p_cotizacion As samm_datos.doc_documento_cotizacion, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_prioridad As Integer, ByVal p_bol_comentarioCotizacion As Boolean, Optional ByVal p_bol_AprobarCotizacion As Boolean = True, Optional p_str_comentario As String = "") As String
        Dim objAlquiler As New samm_datos.doc_documento_alquiler(p_int_idUsuario)
        Dim objCot As samm_datos.doc_documento_cotizacion
        Dim strSol As String = ""
        Dim str_Rta As String = ""
        Dim dttNuevo As DataTable = samm_datos.doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipodocumento=" & enu_tipoDocumento.Alquiler & " and estadoTipoDocumento_codigo='NUE'", "", "id", p_str_eid)
        Dim dttSubtipo As DataTable = samm_datos.doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id=" & p_int_idSubtipoALQ & " and active=1", "", "id,prefijo", p_str_eid)
        With objAlquiler
            objAlquiler.a_int_id_moneda = p_cotizacion.a_int_id_moneda
            .a_str_documento_alquiler = p_cotizacion.a_str_documento
            .a_int_id_documento = p_cotizacion.a_int_id
            .a_int_id_prioridadDocumento = p_int_prioridad
            .a_int_id_tercero_cliente = p_cotizacion.a_int_id_tercero_cliente
            .a_str_observaciones = p_cotizacion.a_str_notas

            .a_dat_fecha_fh = DateTime.Now
            ' The deadline is now plus the response hours of the quotation's priority, while the
            ' rental itself receives p_int_prioridad.
            .a_dat_fechaLimite_fh = f_dat_fechaLimite(p_cotizacion.a_int_id_prioridadDocumento, DateAndTime.Now, p_int_idUsuario)
            .a_dat_fechaSugerida_fh = f_fecha

            ' p_mesVenc 1 sets mesVencido to True and 2 sets it to False; any other value leaves
            ' the object's default.
            If p_mesVenc = 1 Then
                .a_bol_mesVencido = True
            ElseIf p_mesVenc = 2 Then
                .a_bol_mesVencido = False
            End If
            .a_int_id_estadoTipoDocumento = p_cotizacion.a_int_id_estadoTipoDocumento
            ' Both lookups must return a row, the NUE state for rental documents and the subtype
            ' with active=1; otherwise nothing is inserted and "" is returned.
            If dttNuevo.Rows.Count > 0 And dttSubtipo.Rows.Count > 0 Then
                .a_int_id_subtipoDocumento = p_int_idSubtipoALQ
                .a_str_prefijo = dttSubtipo.Rows(0).Item("prefijo")
                .a_int_id_estadoTipoDocumento = dttNuevo.Rows(0).Item("id")


                objAlquiler.a_bol_ejecutaDevolucion = (New samm_datos.doc_subtipoDocumento(p_int_idSubtipoALQ, 0)).a_bol_ejecutaDevolucion
                strSol = .f_strInsertar(p_str_uid, p_str_eid)


                Dim objEstado As New samm_datos.doc_documento_estadoTipoDocumento(p_int_idUsuario)
                objEstado.a_int_id_documento = .a_int_id
                objEstado.a_int_id_estadoTipoDocumento = .a_int_id_estadoTipoDocumento
                objEstado.f_strInsertar(p_str_uid, p_str_eid)

                ' The id is captured right after the insert and becomes the return value whatever
                ' happens in the later steps.
                str_Rta = CStr(objAlquiler.a_int_id)
                objCot = New samm_datos.doc_documento_cotizacion(p_int_idCot, p_int_idUsuario)
                ' The discount is copied onto the rental object after its insert. The quotation's
                ' total is reduced by its planned discount (1000 with a 100 discount becomes 900)
                ' and its state set to s_estadoOrigenCot, and f_strActualizar saves both after
                ' item replication.
                objAlquiler.a_dbl_descuento = objCot.a_dbl_descuento
                objCot.a_dbl_totalPlaneado = objCot.a_dbl_totalPlaneado - objCot.a_dbl_descuentoPlaneado
                objCot.a_int_id_estadoTipoDocumento = s_estadoOrigenCot
                strSol = strSol & Documento.f_str_replicarItems(objAlquiler, objCot, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado, p_str_uid, p_str_eid, p_int_idUsuario, , , p_bol_AprobarCotizacion)

                objCot.f_strActualizar()

                ' Attributes are copied only when Documento allows replication from the quotation
                ' subtype to the rental subtype for that state.
                If Documento.f_bol_validarReplicarAtributos(p_cotizacion.a_int_id_subtipoDocumento, objAlquiler.a_int_id_subtipoDocumento, s_estadoOrigenCot, p_str_eid) Then
                    f_str_replicarAtributosCotaALQ(objAlquiler, p_cotizacion, p_str_uid, p_str_eid, p_int_idUsuario)
                End If

                ' Comment replication and the extra comment run only when no step so far has
                ' returned text.
                If strSol = "" Then
                    Dim obj_documento As New Documento()
                    obj_documento.f_str_replicarComentarios(objAlquiler.a_int_id_documento, objAlquiler.a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
                    obj_documento = Nothing

                    ' The extra comment needs a linked quotation, p_bol_comentarioCotizacion and
                    ' non-empty text. It also needs a document flow from the quotation subtype to
                    ' the rental subtype with replicarcomentario above 0. The comment is titled
                    ' with the name of the quotation's APR state.
                    If objAlquiler.a_int_id_documento > 0 And p_bol_comentarioCotizacion And p_str_comentario <> "" Then
                        Dim estadoAprobada As Integer = Documento.f_int_estadoDocumento("APR", enu_tipoDocumento.cotizacion, p_str_eid)
                        Dim objComenCot As samm_datos.doc_documentoComentario = Nothing

                        objComenCot = New samm_datos.doc_documentoComentario(p_int_idUsuario)

                        Dim objDocumento As New samm_datos.doc_documento(objAlquiler.a_int_id, p_str_eid)
                        Dim dttFlujo As DataTable = samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipodocumento_origen>0 and id_subtipodocumento_origen=" & p_cotizacion.a_int_id_subtipoDocumento & "  and id_subtipodocumento_destino> 0 and id_subtipodocumento_destino=" & objDocumento.a_int_id_subtipoDocumento, "", "", "")
                        If dttFlujo.Rows.Count > 0 Then
                            If dttFlujo.Rows(0).Item("replicarcomentario") > 0 Then
                                With objComenCot
                                    .a_bol_cerrada = False
                                    .a_bol_recordar = False
                                    .a_dat_fechaRecordar_fh = #1/1/1900#
                                    ' fechaOriginal keeps today's date without the time of day.
                                    .a_dat_fechaOriginal = CDate(Date.Now.ToString("dd/MM/yyyy"))
                                    .a_int_id_usuarioOriginal = p_int_idUsuario

                                    .a_int_id_contacto = 0
                                    .a_int_id_documento = (New samm_datos.doc_documento(objAlquiler.a_int_id, p_int_idUsuario)).a_int_id
                                    .a_int_id_tarea = 0
                                    .a_str_comentario = p_str_comentario
                                    .a_int_id_usuario = p_int_idUsuario
                                    .a_int_conRespuesta = 0
                                    .a_int_finalizado = 0
                                    .a_str_documentoComentario = New samm_datos.doc_estadoTipoDocumento(estadoAprobada, 0).a_str_estadoTipoDocumento
                                    If strSol = "" Then
                                        strSol = .f_strInsertar(p_str_uid, p_str_eid)

                                    End If
                                End With
                            End If
                        End If
                        dttFlujo = Nothing
                    End If
                End If
                ' A preliquidation is created only in month mode 2 and when str_checkCrearPre
                ' converts to a number above 0; a non-numeric value raises a conversion error.
                If p_mesVenc = 2 And str_checkCrearPre > 0 Then
                    s_crearPreliquiDesdeCotizacion(p_str_valorClientePre, p_cotizacion, p_mesVenc, f_fecha, objAlquiler, p_int_idUsuario, p_cotizacion.a_int_id_sucursal, p_str_eid, p_str_uid, p_bol_AprobarCotizacion)

                End If
            End If
        End With
        Return str_Rta
    End Function
    ''' <summary>
    ''' Creates the preliquidation for a new rental: a quotation-class document with subtype
    ''' p_str_valorClientePre, linked to the rental and carrying its customer, currency and code
    ''' plus the quotation's code and contact. It inserts the header, records its initial state,
    ''' replicates items from the rental, and copies attributes and comments when allowed. Finally
    ''' it passes ejf_creaPreliDeAlquiler and the new id to f_str_ejecutarSPFinal. None of these
    ''' results are checked or returned.
    ''' </summary>
    Private Shared Sub s_crearPreliquiDesdeCotizacion(ByVal p_str_valorClientePre As String, ByVal p_cotizacion As samm_datos.doc_documento_cotizacion, ByVal p_mesVenc As String, ByVal f_fecha As Date, ByRef p_docAlquiler As samm_datos.doc_documento_alquiler, ByVal p_int_idusuario As Integer, ByVal p_int_id_sucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, Optional ByVal p_bol_aprobarCotizacion As Boolean = True)
        Dim objPre As New samm_datos.doc_documento_cotizacion(p_int_idusuario)
        Dim dttPrioridad As DataTable = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.cotizacion & " and prioridadDocumento_codigo='ALTA'", "", "id", p_str_eid)
        Dim estadoInicialPreliquidacion As Integer

        estadoInicialPreliquidacion = enu_subTipoDocumento.preliquidacion
        Dim dtfFlujo As New DataTable
        dtfFlujo = samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_origen=" & p_docAlquiler.a_int_id_subtipoDocumento & "and doc_subtipoDocumento_destino_prefijo = 'PRE' and doc_subtipodocumento_destino_id_tipodocumento=" & enu_tipoDocumento.cotizacion, "", "id_subtipoDocumento_destino", p_str_eid)
        If dtfFlujo.Rows.Count > 0 Then
            estadoInicialPreliquidacion = dtfFlujo.Rows(0).Item("id_subtipoDocumento_destino")
        Else
            estadoInicialPreliquidacion = enu_subTipoDocumento.preliquidacion
        End If
        With objPre
            .a_int_id_subtipoDocumento = p_str_valorClientePre
            .a_str_prefijo = New samm_datos.doc_subtipoDocumento(p_str_valorClientePre, p_int_idusuario).a_str_prefijo
            If dttPrioridad.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dttPrioridad.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New samm_datos.equ_equipo)
            End If
            .a_int_id_documento = p_docAlquiler.a_int_id
            ' A negative branch id is stored as 0.
            .a_int_id_sucursal = IIf(p_int_id_sucursal < 0, 0, p_int_id_sucursal)
            .a_int_id_tercero_cliente = p_docAlquiler.a_int_id_tercero_cliente
            .a_int_id_moneda = p_docAlquiler.a_int_id_moneda
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(enu_subTipoDocumento.preliquidacion, p_str_eid)
            .a_dat_fecha_fh = DateAndTime.Now
            ' The deadline is now plus the response hours of the quotation's priority, replacing
            ' any value set from the 'ALTA' lookup above.
            .a_dat_fechaLimite_fh = f_dat_fechaLimite(p_cotizacion.a_int_id_prioridadDocumento, DateAndTime.Now, p_int_idusuario)
            .a_dat_fechaSugerida_fh = DateAndTime.Now
            .a_str_documento = p_docAlquiler.a_str_documento
            .a_int_id_usuario_asesor = p_int_idusuario
            .a_str_documento_cotizacion = p_cotizacion.a_str_documento
            .a_str_contacto = p_cotizacion.a_str_contacto

            ' The advisor defaults to the current user. It is replaced by the advisor of the
            ' rental's origin document when that document is a quotation.
            If p_docAlquiler.a_int_id_documento > 0 Then
                Dim objCot As New samm_datos.doc_documento_cotizacion(p_docAlquiler.a_int_id_documento, 0)
                If objCot.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion Then
                    .a_int_id_usuario_asesor = objCot.a_int_id_usuario_asesor
                End If
            End If
            .f_strInsertar(p_str_uid, p_str_eid)
            Dim objEstado As New samm_datos.doc_documento_estadoTipoDocumento(p_int_idusuario)
            objEstado.a_int_id_documento = objPre.a_int_id
            objEstado.a_int_id_estadoTipoDocumento = objPre.a_int_id_estadoTipoDocumento
            objEstado.f_strInsertar(p_str_uid, p_str_eid)
            Documento.f_str_replicarItems(objPre, p_docAlquiler, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado, p_str_uid, p_str_eid, p_int_idusuario, , , p_bol_aprobarCotizacion)
            If Documento.f_bol_validarReplicarAtributos(p_docAlquiler.a_int_id_subtipoDocumento, objPre.a_int_id_subtipoDocumento, p_docAlquiler.a_int_id_estadoTipoDocumento, p_str_eid) Then
                f_str_replicarAtributosCotaALQ(objPre, p_docAlquiler, p_str_uid, p_str_eid, p_int_idusuario)
            End If

            Dim obj_documento As New Documento()
            obj_documento.f_str_replicarComentarios(objPre.a_int_id_documento, objPre.a_int_id, p_int_idusuario, p_str_eid, p_str_uid)
            obj_documento = Nothing

            samm_datos.doc_estadoTipoDocumento_subtipoDocumento.f_str_ejecutarSPFinal("ejf_creaPreliDeAlquiler", objPre.a_int_id, p_str_eid, p_int_idusuario)


        End With
    End Sub

    ''' <summary>
    ''' Copies document attributes from origin to destination. Each active attribute of the origin
    ''' is cloned onto the destination only when its id_atributo appears exactly once among the
    ''' active, non-variable attributes configured for the destination's subtype. An attribute
    ''' configured twice (count 2) or not at all (count 0) is skipped. Insert results are not
    ''' collected, and the method returns the initial empty string.
    ''' </summary>
    Public Shared Function f_str_replicarAtributosCotaALQ(ByVal p_obj_documento_destino As samm_datos.doc_documento, _
                                                     ByVal p_obj_documento_origen As samm_datos.doc_documento, _
                                                     ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim strSol As String = ""
        Dim dtt_atributosDestino As DataTable = samm_datos.doc_subtipoDocumento_atributo.f_dttdoc_subtipoDocumento_atributos("[id_subtipoDocumento]=" & p_obj_documento_destino.a_int_id_subtipoDocumento & " and cat_atributo_esVariable=0 and active=1", "id_atributo", "id_atributo,id_subtipoDocumento", p_str_eid)

        Dim dtt_atributosOrigen As DataTable = samm_datos.doc_documentoAtributo.f_dttdoc_documentoAtributos("active = 1 and id_documento=" & p_obj_documento_origen.a_int_id, "", "id,id_atributo", p_str_eid)

        Dim cantidadAtributos As Integer = 0
        Dim objAtributoDocu As samm_datos.doc_documentoAtributo



        For Each rowDocOrigen As DataRow In dtt_atributosOrigen.Rows
            cantidadAtributos = 0
            For Each rowDocDestino As DataRow In dtt_atributosDestino.Rows
                If CInt(rowDocOrigen("id_atributo")) = CInt(rowDocDestino("id_atributo")) Then
                    cantidadAtributos += 1
                End If

            Next

            If cantidadAtributos = 1 Then
                objAtributoDocu = New samm_datos.doc_documentoAtributo(rowDocOrigen("id"), p_int_idUsuario)
                objAtributoDocu.a_int_id_documento = p_obj_documento_destino.a_int_id
                ' The origin attribute is loaded by id, pointed at the destination and given id 0,
                ' so the insert treats it as a new row that carries the origin's attribute data.
                objAtributoDocu.a_int_id = 0
                objAtributoDocu.f_strInsertar(p_str_uid, p_str_eid)

            End If


        Next
        Return strSol
    End Function

#End Region



    Private Shared Function f_dat_fechaLimite(ByVal p_int_idPrioridad As Integer, ByVal p_dat_fecha As Date, ByVal p_int_idUsuario As Integer) As Date
        Dim objPrioridad As New samm_datos.doc_prioridadDocumento(p_int_idPrioridad, p_int_idUsuario)
        ' The deadline is p_dat_fecha plus the priority's tiempoRespuesta in hours; a response
        ' time of 48 puts it two days later.
        Return p_dat_fecha.AddHours(objPrioridad.a_int_tiempoRespuesta)
    End Function
End Class
