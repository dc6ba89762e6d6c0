' Handles the business rules around rental documents: scheduled payments and their per-equipment
' detail rows; the dispatch, return, work-order, preliquidation and contract documents tied to a
' rental; moving equipment and its sub-components in and out of a rental; reservations; tariffs;
' and quantities of non-serialized items. Most methods are Shared and keep no state between calls.
' Data flows through data-layer objects that are loaded by id, filled, and then persisted with
' f_strInsertar, f_strActualizar or f_strActivar. Most string-returning methods give "" on success
' and otherwise error text, often "errorGuardar" or HTML lines joined with </br>. Rental lines
' (equ_detalleAlquiler) are the shared record that reservation, dispatch, return and cancellation
' each rewrite (dates, estadoalquiler and the codes RES, ALQ, DEV, PER), and 1900-01-01 is used
' throughout as the unset date.
Imports System.Data.Common
Imports capadatos.samm_datos
''' <summary>
''' The class has no fields, so its instance methods (balances, hour billing, current-rental lookup,
''' contract creation) depend only on their arguments, and Shared code here reaches them through a
''' throwaway New doc_Alquiler.
''' </summary>
Public Class doc_Alquiler
    ''' <summary>
    ''' Creates p_int_numPagos scheduled payments for a rental, each with one payment-detail row per
    ''' dispatched equipment line, and returns "" on success. Nothing is created and "errorGuardar"
    ''' is returned when the rental has no lines or the sum of their valorperiodo is not positive.
    ''' When p_int_numPagos is zero or negative, the loop never runs and the result is "" even
    ''' though no payment exists.
    ''' </summary>
    Public Shared Function f_str_generarPagos(ByVal p_obj_alquiler As capadatos.samm_datos.equ_alquiler, ByVal p_int_numPagos As Int32, ByVal p_dat_fechaCobro As Date, ByVal p_int_periodo As Int32, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        ' This first query only aggregates: its single row carries the total valorperiodo over all
        ' of the rental's lines, under the alias cantidad, which the two checks below test.
        Dim dtt_docAlquilerEquipos As DataTable = equ_detalleAlquiler.f_dttequ_detalleAlquileres("[id_documento.alquiler]=" & p_obj_alquiler.a_int_id, "1", "sum(valorperiodo) as cantidad", p_eid)
        Dim pagoAlquiler As equ_pagoAlquiler
        Dim str_mensaje As String
        If dtt_docAlquilerEquipos.Rows.Count > 0 Then
            If dtt_docAlquilerEquipos.Rows(0).Item("cantidad") > 0 Then
                ' The table is reloaded with the per-line columns that f_str_crearDetallePago
                ' reads (id_equipo, valorPeriodo, horometro). Only lines whose dispatch date is
                ' later than the 1900 sentinel are kept. If none qualify, each payment is still
                ' created, with zero value and no details.
                dtt_docAlquilerEquipos = equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechadespacho_ff>'1900-01-01 00:00:00' and [id_documento.alquiler]=" & p_obj_alquiler.a_int_id, "", "id,id_equipo,valorPeriodo,horometro", p_eid)
                str_mensaje = ""
                For i As Integer = 0 To p_int_numPagos - 1
                    pagoAlquiler = New equ_pagoAlquiler(p_idUsuario)
                    pagoAlquiler.a_int_id_documento_alquiler = p_obj_alquiler.a_int_id
                    ' Due dates step p_int_periodo months from the first collection date. With 15
                    ' Jan, a period of 3 and 4 payments, the dates are 15 Jan, 15 Apr, 15 Jul and
                    ' 15 Oct. AddMonths clamps to month end, so 31 Jan with a period of 1 gives 28
                    ' or 29 Feb for the second payment.
                    pagoAlquiler.a_dat_fechaEsperadaPago_ff = p_dat_fechaCobro.AddMonths(i * p_int_periodo)
                    ' The payment starts at zero and is inserted before its details, because the
                    ' detail rows need the payment's id and the total is only known after they are
                    ' built.
                    pagoAlquiler.a_dbl_valorPorCobrar = 0
                    str_mensaje = pagoAlquiler.f_strInsertar(p_uid, p_eid)
                    ' a_dbl_valorPorCobrar is passed to a ByRef parameter, so VB copies the
                    ' accumulated sum back into the payment when the call returns; f_strActualizar
                    ' then persists that total.
                    str_mensaje = str_mensaje & f_str_crearDetallePago(dtt_docAlquilerEquipos, pagoAlquiler.a_int_id, pagoAlquiler.a_dbl_valorPorCobrar, p_eid, p_uid, p_idUsuario)
                    str_mensaje = str_mensaje & pagoAlquiler.f_strActualizar
                Next i
                If str_mensaje = "" Then
                    Return str_mensaje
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
    ''' Inserts one payment-detail row per row of p_dtt_detalle, copying horometro, valorPeriodo and
    ''' id_equipo and linking it to payment p_id_pago. Each valorPeriodo is added to p_valorCobrar.
    ''' The caller must reset p_valorCobrar first, because the sum is added to whatever it already
    ''' holds: rows of 100 and 250 starting from 0 leave 350. An empty table inserts nothing, leaves
    ''' the total unchanged and returns "".
    ''' </summary>
    Private Shared Function f_str_crearDetallePago(ByVal p_dtt_detalle As DataTable, ByVal p_id_pago As Integer, ByRef p_valorCobrar As Double, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim str_mensaje As String
        Dim detallePago As equ_detallePagoAlquiler
        str_mensaje = ""
        For Each fila As DataRow In p_dtt_detalle.Rows
            detallePago = New equ_detallePagoAlquiler(p_idUsuario)
            detallePago.a_dbl_horometro = fila.Item("horometro")
            detallePago.a_dbl_valor = fila.Item("valorPeriodo")
            detallePago.a_int_id_equipo = fila.Item("id_equipo")
            detallePago.a_int_id_pagoAlquiler = p_id_pago
            p_valorCobrar += fila.Item("valorPeriodo")
            str_mensaje = detallePago.f_strInsertar(p_uid, p_eid)
        Next
        If str_mensaje = "" Then
            Return str_mensaje
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Rebuilds detail rows for an already inserted payment from the rental's dispatched lines,
    ''' recomputes a_dbl_valorPorCobrar from zero and saves the payment. The payment must already
    ''' carry its id and a_int_id_documento_alquiler, because both the lookup and the new rows
    ''' depend on them.
    ''' </summary>
    Public Shared Function f_str_crearDetalles(ByVal p_obj_pagoAlquiler As equ_pagoAlquiler, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim str_mensaje As String
        Dim dtt_equipos As DataTable
        str_mensaje = ""
        dtt_equipos = equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechadespacho_ff>'1900-01-01 00:00:00' and [id_documento.alquiler]=" & p_obj_pagoAlquiler.a_int_id_documento_alquiler, "", "id,id_equipo,valorPeriodo,horometro", p_eid)
        ' Zeroed before the call because f_str_crearDetallePago only adds to the ByRef total it
        ' receives.
        p_obj_pagoAlquiler.a_dbl_valorPorCobrar = 0
        str_mensaje = f_str_crearDetallePago(dtt_equipos, p_obj_pagoAlquiler.a_int_id, p_obj_pagoAlquiler.a_dbl_valorPorCobrar, p_eid, p_uid, p_idUsuario)
        str_mensaje = str_mensaje & p_obj_pagoAlquiler.f_strActualizar
        If str_mensaje = "" Then
            Return str_mensaje
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Writes edited valor and horometro values back to existing payment-detail rows, then sets the
    ''' owning payment's total to the sum of the valor column. The table needs id, valor and
    ''' horometro columns. All rows are expected to belong to one payment, because the payment to
    ''' update is taken from the last detail processed. With rows of 120 and 80, the payment total
    ''' becomes 200.
    ''' </summary>
    Public Shared Function f_str_actualizarDetallePagoAlquiler(ByVal p_dtt_detalles As DataTable, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim dbl_valor As Double = 0
        Dim detallePago As equ_detallePagoAlquiler = Nothing
        Dim pagoAlquiler As equ_pagoAlquiler
        Dim str_mensaje = ""
        For Each fila As DataRow In p_dtt_detalles.Rows
            ' Each detail is reloaded by id, so fields absent from the table keep their stored
            ' values; only valor and horometro are overwritten.
            detallePago = New equ_detallePagoAlquiler(fila.Item("id"), p_idUsuario)
            detallePago.a_dbl_valor = fila.Item("valor")
            detallePago.a_dbl_horometro = fila.Item("horometro")
            str_mensaje = detallePago.f_strActualizar()
            dbl_valor += detallePago.a_dbl_valor
        Next
        ' detallePago is still Nothing only when the loop did not run, so an empty table updates
        ' no payment and the method returns "".
        If Not detallePago Is Nothing Then
            pagoAlquiler = New equ_pagoAlquiler(detallePago.a_int_id_pagoAlquiler, p_idUsuario)
            pagoAlquiler.a_dbl_valorPorCobrar = dbl_valor
            str_mensaje = pagoAlquiler.f_strActualizar()
        End If
        If str_mensaje = "" Then
            Return str_mensaje
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Redistributes a payment's new total over its detail rows.
    ''' p_obj_pagoAlquiler.a_dbl_valorPorCobrar must already hold the new total, and
    ''' p_dbl_valorAnterior the previous one. Rows are edited in memory and then persisted, together
    ''' with the re-summed total, through f_str_actualizarDetallePagoAlquiler.
    ''' </summary>
    Public Shared Function f_str_recalcularDetallePagos(ByVal p_obj_pagoAlquiler As equ_pagoAlquiler, ByVal p_dbl_valorAnterior As Double, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim dtt_detalles As DataTable
        Dim str_mensaje As String = ""
        dtt_detalles = equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("id_pagoalquiler=" & p_obj_pagoAlquiler.a_int_id, "", "id,valor,horometro", p_eid)
        ' With a positive previous total, each detail keeps its share: an old total of 300 with
        ' details 100 and 200, and a new total of 450, gives 150 and 300. The test also keeps
        ' p_dbl_valorAnterior out of the division when it is zero.
        If p_dbl_valorAnterior > 0 Then
            For Each fila As DataRow In dtt_detalles.Rows
                fila.Item("valor") = (p_obj_pagoAlquiler.a_dbl_valorPorCobrar * fila.Item("valor")) / p_dbl_valorAnterior
            Next
            str_mensaje = f_str_actualizarDetallePagoAlquiler(dtt_detalles, p_eid, p_uid, p_idUsuario)
            If str_mensaje = "" Then
                Return str_mensaje
            Else
                Return "errorGuardar"
            End If
        Else
            ' Without a positive previous total, the new amount is split evenly: 450 over three
            ' details gives 150 each. The loop body runs only when there is at least one row, so
            ' Rows.Count is never zero inside it.
            For Each fila As DataRow In dtt_detalles.Rows
                fila.Item("valor") = p_obj_pagoAlquiler.a_dbl_valorPorCobrar / dtt_detalles.Rows.Count
            Next
            str_mensaje = f_str_actualizarDetallePagoAlquiler(dtt_detalles, p_eid, p_uid, p_idUsuario)
            If str_mensaje = "" Then
                Return str_mensaje
            Else
                Return "errorGuardar"
            End If
        End If

    End Function
    ''' <summary>
    ''' Re-saves every detail row of this rental's payments that are not yet invoiced
    ''' (fecha_factura_ff still 01/01/1900). Each such payment's valorPorCobrar is thereby reset to
    ''' the sum of its detail values.
    ''' </summary>
    Public Shared Function f_str_actualizarGeneracionPagos(ByVal p_int_idAlquiler As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim str_mensaje As String = ""
        Dim dtt_detalles, dtt_pagosAlquiler As DataTable
        Dim view_detallePAgo As DataView
        dtt_pagosAlquiler = equ_pagoAlquiler.f_dttequ_pagoAlquileres("fecha_factura_ff='01/01/1900' and [id_documento.alquiler]=" & p_int_idAlquiler, "", "id", p_eid)
        ' All payment-detail rows for the company are loaded once and then sliced per payment with
        ' a DataView, instead of running one query per payment.
        dtt_detalles = equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("", "", "id,id_pagoAlquiler,valor,horometro", p_eid)


        For Each rowF As DataRow In dtt_pagosAlquiler.Rows
            ' The view keeps only the current payment's rows, and ToTable copies them into a new
            ' table. This meets f_str_actualizarDetallePagoAlquiler's need for every row to belong
            ' to one payment.
            view_detallePAgo = New DataView(dtt_detalles, "id_pagoAlquiler=" & rowF.Item("id"), "", DataViewRowState.CurrentRows)
            str_mensaje = f_str_actualizarDetallePagoAlquiler(view_detallePAgo.ToTable, p_eid, p_uid, p_idUsuario)
        Next
        If str_mensaje = "" Then
            Return str_mensaje
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Soft-deletes a payment: its detail rows first, then the payment itself, are marked inactive
    ''' through f_strActivar rather than removed.
    ''' </summary>
    Public Shared Function f_str_eliminarPago(ByVal p_int_idPagoAlquiler As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        Dim str_mensaje As String = ""
        Dim detPago As equ_detallePagoAlquiler
        Dim pagoAlquiler As New equ_pagoAlquiler(p_int_idPagoAlquiler, p_idUsuario)
        Dim dtt_detPagoAlquiler As DataTable
        dtt_detPagoAlquiler = equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("id_pagoalquiler=" & p_int_idPagoAlquiler, "", "id", p_eid)
        For Each fila As DataRow In dtt_detPagoAlquiler.Rows
            detPago = New equ_detallePagoAlquiler(fila.Item("id"), p_idUsuario)
            detPago.a_bol_active = False
            str_mensaje = detPago.f_strActivar
        Next
        pagoAlquiler.a_bol_active = False
        str_mensaje = pagoAlquiler.f_strActivar
        If str_mensaje = "" Then
            Return str_mensaje
        Else
            Return "errorGuardar"
        End If
    End Function
    ''' <summary>
    ''' Records a trace against document p_int_documento, then adds the equipment as an item of that
    ''' document with value p_valor, returning the item's save message. When p_int_documento is zero
    ''' or negative, nothing is written and "" is returned. p_valor goes through CDbl, so it must be
    ''' a numeric string.
    ''' </summary>
    Public Shared Function f_trazadeSalidaoEntrada(ByVal p_traza As equ_trazabilidad, ByVal p_int_documento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_valor As String, ByVal p_equipo As equ_equipo) As String
        Dim str_mensaje As String = ""
        If p_int_documento > 0 Then
            ' Resetting the id to 0 makes f_strInsertar create a new trace even if the same object
            ' was inserted earlier.
            p_traza.a_int_id = 0
            p_traza.a_int_id_documento = p_int_documento
            p_traza.f_strInsertar(p_str_uid, p_str_eid)
            str_mensaje = f_str_insertarSerialADocumento(p_equipo, p_traza.a_int_id_documento, CDbl(p_valor), p_int_idUsuario, p_str_eid, p_str_uid)
        End If
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Adds one equipment unit as an item of document p_int_idDocumento, flagged as affecting
    ''' inventory and costing, with quantity 1 and the equipment's catalog and name. Subtotal and
    ''' total both equal the unit value, for example 250 × 1 = 250. Persisting and totalling are
    ''' left to Documento.f_str_guardarItemDocumento, whose message is returned.
    ''' </summary>
    Public Shared Function f_str_insertarSerialADocumento(ByVal p_equipo As equ_equipo, ByVal p_int_idDocumento As Integer, ByVal p_dbl_valor As Double, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim t_itemAlquiler As New doc_itemDocumento(p_int_idUsuario)
        With t_itemAlquiler
            .a_bol_afectoInventario = True
            .a_bol_costear = True
            .a_dbl_cantidadPlaneado = 1
            .a_dbl_valorUnitarioPlaneado = p_dbl_valor
            .a_dbl_subtotalPlaneado = (.a_dbl_valorUnitarioPlaneado * .a_dbl_cantidadPlaneado)
            .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado
            .a_int_id_catalogo = p_equipo.a_int_id_catalogo_equipo
            .a_int_id_documento = p_int_idDocumento
            .a_str_itemDocumento = p_equipo.a_str_equipo
        End With
        Return Documento.f_str_guardarItemDocumento(t_itemAlquiler, True, p_str_uid, p_str_eid, p_int_idUsuario)
    End Function
    ''' <summary>
    ''' Fills and inserts a return (entrada) document for a rental. It is dated now, suggested for
    ''' the rental's end date, a child of p_int_idOT, and takes its client and delivery address from
    ''' branch p_int_idSucursal. The rental's document name is used as subject and number text.
    ''' p_obj_RE is ByRef, and callers in this class read its a_int_id after the call as the new
    ''' document's id.
    ''' </summary>
    Public Shared Function f_str_crearRE(ByRef p_obj_RE As doc_documento_entrada, ByVal p_int_idOT As Integer, ByRef p_alquiler As doc_documento_alquiler, ByVal p_int_idSucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim dtt_prioridadDocumento As DataTable
        Dim p_oSucursal As ter_sucursal
        With p_obj_RE
            .a_dat_fecha_fh = Now
            .a_dat_fechaSugerida_fh = p_alquiler.a_dat_fechaFin_ff
            .a_int_id_subtipoDocumento = 6
            .a_int_id_documento = p_int_idOT
            ' The initial state depends on the subtype, so the subtype must be assigned before
            ' this line.
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_moneda = 1
            ' Priority is the 'ALTA' priority of the entrada type. If none is configured, priority
            ' and deadline keep the object's defaults.
            dtt_prioridadDocumento = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.entrada & " and prioridadDocumento_codigo='ALTA'", , "id", p_str_eid)
            If dtt_prioridadDocumento.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dtt_prioridadDocumento.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New equ_equipo)
            End If
            p_oSucursal = New ter_sucursal(p_int_idSucursal, p_int_idSucursal)
            p_obj_RE.a_int_id_sucursal = p_int_idSucursal
            .a_int_id_tercero_cliente = p_oSucursal.a_int_id_tercero
            p_obj_RE.a_str_asunto = p_alquiler.a_str_documento_alquiler
            p_obj_RE.a_str_direccionEntrega = p_oSucursal.a_str_Direccion
            .a_str_documento = p_alquiler.a_str_documento_alquiler
            ' The prefix is read from the subtype record, which also relies on
            ' a_int_id_subtipoDocumento being set earlier in this block.
            .a_str_prefijo = (New doc_subtipoDocumento(.a_int_id_subtipoDocumento, -1)).a_str_prefijo
        End With
        Return p_obj_RE.f_strInsertar(p_str_uid, p_str_eid)
    End Function
    ''' <summary>
    ''' Fills and inserts a dispatch (salida) document of subtype p_enu_subtipo for a rental and
    ''' returns the insert message. The parent is p_int_idDocumento, or the rental itself when that
    ''' is 0. The client is the rental's client, and the address and phone come from the chosen
    ''' branch.
    ''' </summary>
    Public Shared Function f_str_crearRS(ByRef p_obj_RS As doc_documento_salida, ByVal p_int_idDocumento As Integer, ByRef p_alquiler As doc_documento_alquiler, ByVal p_int_idSucursal As Integer, ByVal p_enu_subtipo As Integer, ByVal p_str_salida As String, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim dtt_prioridadDocumento As DataTable
        Dim p_oSucursal As ter_sucursal
        Dim dtt_sucursales As DataTable
        With p_obj_RS
            ' The document date is the rental's suggested date. The suggested date is taken from
            ' the rental only when the caller left it at the 1900 sentinel, so a value the caller
            ' preset, such as a row's dispatch date, is kept.
            .a_dat_fecha_fh = p_alquiler.a_dat_fechaSugerida_fh
            If p_obj_RS.a_dat_fechaSugerida_fh.Year = 1900 Then
                .a_dat_fechaSugerida_fh = p_alquiler.a_dat_fechaSugerida_fh
            End If
            .a_int_id_subtipoDocumento = p_enu_subtipo
            If p_int_idDocumento = 0 Then
                .a_int_id_documento = p_alquiler.a_int_id
            Else
                .a_int_id_documento = p_int_idDocumento
            End If

            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_moneda = 1
            dtt_prioridadDocumento = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.salida & " and prioridadDocumento_codigo='ALTA'", , "id", p_str_eid)
            If dtt_prioridadDocumento.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dtt_prioridadDocumento.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New equ_equipo)
            End If

            ' A zero branch is replaced by the first branch found for the rental's client. If the
            ' client has none, p_int_idSucursal stays 0, and the address and phone are read from a
            ' branch object loaded with id 0.
            If p_int_idSucursal = 0 Then
                dtt_sucursales = ter_sucursal.f_dttter_sucursales("id_tercero=" & p_alquiler.a_int_id_tercero_cliente, , "id")
                If dtt_sucursales.Rows.Count > 0 Then
                    p_int_idSucursal = dtt_sucursales.Rows(0).Item("id")
                End If
            End If
            p_oSucursal = New ter_sucursal(p_int_idSucursal, -1)
            p_obj_RS.a_int_id_sucursal = p_int_idSucursal
            .a_int_id_tercero_cliente = p_alquiler.a_int_id_tercero_cliente
            .a_str_asunto = p_alquiler.a_str_documento_alquiler
            .a_str_direccionEntrega = p_oSucursal.a_str_Direccion
            .a_str_telefonoEntrega = p_oSucursal.a_str_Telefono
            .a_str_documento = p_alquiler.a_str_documento_alquiler
            .a_str_prefijo = (New doc_subtipoDocumento(.a_int_id_subtipoDocumento, -1)).a_str_prefijo
            p_obj_RS.a_str_documento_salida = p_str_salida
        End With
        Return p_obj_RS.f_strInsertar(p_str_uid, p_str_eid)
    End Function
    ''' <summary>
    ''' Attaches equipment to a rental in one of two modes, chosen by p_str_ots. With a
    ''' comma-separated list of work-order ids, each order's equipment row is moved to its branch,
    ''' traced against that order and given a rental line, and the order is re-totalized. With "0",
    ''' each row gets its own new dispatch document, a movement through Equipo.f_str_regMovimiento,
    ''' a rental line and an item on the dispatch, and the dispatch is re-totalized. Messages from
    ''' each step are concatenated into the result.
    ''' </summary>
    Public Shared Function f_afiliarEquipo(ByVal p_dtt_equipos As DataTable, ByRef p_alquiler As doc_documento_alquiler, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_str_ots As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim str_mensaje As String
        Dim int_idSucursal, int_ot As Integer
        Dim fila_equipo As DataRow()
        Dim obj_equipo As equ_equipo
        Dim detallealquiler As equ_detalleAlquiler
        Dim obj_doc_documento_salida As doc_documento_salida
        Dim obj_doc_documento_ot As doc_documento_ot
        Dim sucursal As ter_sucursal
        Dim obj_Traza As equ_trazabilidad
        Dim controladorCiclo As String
        str_mensaje = ""
        int_ot = 0
        ' "0" is the only value that selects dispatch mode. Any other value is split on commas,
        ' and each part must parse as an integer for CInt.
        If p_str_ots <> "0" Then
            For Each idOT As String In p_str_ots.Split(",")

                int_ot = CInt(idOT)
                obj_doc_documento_ot = New doc_documento_ot(int_ot, p_str_empresaActual)
                ' p_dtt_equipos must contain a row for the order's equipment, because
                ' fila_equipo(0) throws when Select finds none. Only the first match is used when
                ' there are several.
                fila_equipo = p_dtt_equipos.Select("id_equipo =" & obj_doc_documento_ot.a_int_id_equipo)
                int_idSucursal = fila_equipo(0).Item("id_sucursal")
                obj_Traza = New equ_trazabilidad(p_int_usuarioActual)
                obj_equipo = New equ_equipo(obj_doc_documento_ot.a_int_id_equipo, p_int_idUsuario)
                ' Branch, owner, location and zone are taken from the destination branch before
                ' anything is saved, so the trace and the rental line below inherit the new
                ' location.
                obj_equipo.a_int_id_sucursal = fila_equipo(0).Item("id_sucursal")
                sucursal = New ter_sucursal(obj_equipo.a_int_id_sucursal, p_int_idUsuario)
                obj_equipo.a_int_id_tercero = sucursal.a_int_id_tercero
                obj_equipo.a_str_ubicacion = sucursal.a_str_Direccion
                obj_equipo.a_int_id_zona = sucursal.a_int_id_zona
                controladorCiclo = obj_Traza.a_int_id
                With obj_Traza
                    ' For equipment whose catalog tracks an hour meter, a non-zero reading from
                    ' the row becomes both the trace reading and the equipment's current reading.
                    ' A zero keeps the current reading. The read date is copied only when the row
                    ' holds a valid date. Equipment without a meter is traced with 0 hours at the
                    ' dispatch date.
                    If Equipo.f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                        If fila_equipo(0).Item("horometro") <> 0 Then
                            .a_dbl_horometro = fila_equipo(0).Item("horometro")
                            obj_equipo.a_dbl_horometroActual = .a_dbl_horometro
                        Else
                            .a_dbl_horometro = obj_equipo.a_dbl_horometroActual
                        End If
                        If IsDate(fila_equipo(0).Item("ultimaLectura")) Then
                            obj_equipo.a_dat_ultimaLectura_fh = fila_equipo(0).Item("ultimaLectura")
                            .a_dat_fecha_ff = fila_equipo(0).Item("ultimaLectura")
                        End If
                    Else
                        .a_dbl_horometro = 0
                        .a_dat_fecha_ff = fila_equipo(0).Item("fechaDespacho")
                    End If
                    .a_int_id_equipo = obj_equipo.a_int_id
                    .a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                    .a_int_id_tercero = obj_equipo.a_int_id_tercero
                    .a_int_id_documento_alquiler = p_alquiler.a_int_id
                    .a_str_trazabilidad = ""
                    .a_int_id_tipoTrazabilidad = enu_tipoMovimientoALQ.movimiento_ot
                    .a_int_id_documento = int_ot
                End With
                ' The equipment is saved before the trace call, so its new branch and reading are
                ' already stored.
                obj_equipo.f_strActualizar()

                str_mensaje = str_mensaje & Alquiler.f_trazadeSalidaoEntrada(obj_Traza, int_ot, p_int_idUsuario, p_str_eid, p_str_uid, 0, obj_equipo)

                detallealquiler = New equ_detalleAlquiler(p_int_idUsuario)
                ' In this mode billing starts on the dispatch date, and the last-invoice date
                ' stays at the 1900 sentinel that f_dtt_facturasAlquilerEquipo treats as never
                ' invoiced.
                detallealquiler.a_dat_fechaDespacho_ff = fila_equipo(0).Item("fechaDespacho")
                detallealquiler.a_dat_fechaInicioFactura_fh = fila_equipo(0).Item("fechaDespacho")
                detallealquiler.a_dat_fechaUltimaFactura_fh = #1/1/1900#
                detallealquiler.a_int_id_documento_alquiler = p_alquiler.a_int_id
                detallealquiler.a_int_id_equipo = obj_equipo.a_int_id
                detallealquiler.a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                detallealquiler.a_int_id_tercero = obj_equipo.a_int_id_tercero
                detallealquiler.a_str_detalleAlquiler = obj_equipo.a_str_equipo
                detallealquiler.a_dbl_ValorHoraStandBy = 0
                str_mensaje = str_mensaje & detallealquiler.f_strInsertar(p_str_uid, p_str_eid)
                Documento.f_str_totalizarDocumento(int_ot, True, p_str_eid, p_int_idUsuario)
            Next idOT


        Else
            ' Dispatch mode: every row of p_dtt_equipos gets its own new salida document.
            For Each row_equipo As DataRow In p_dtt_equipos.Rows

                obj_equipo = New equ_equipo(row_equipo.Item("id_equipo"), p_str_empresaActual)
                int_idSucursal = row_equipo.Item("id_sucursal")
                obj_doc_documento_salida = New doc_documento_salida(p_int_idUsuario)
                sucursal = New ter_sucursal(row_equipo.Item("id_sucursal"), p_int_idUsuario)
                obj_Traza = New equ_trazabilidad(p_int_usuarioActual)
                obj_equipo.a_int_id_sucursal = row_equipo.Item("id_sucursal")
                ' Presetting the suggested date makes f_str_crearRS keep the row's dispatch date
                ' instead of the rental's.
                obj_doc_documento_salida.a_dat_fechaSugerida_fh = row_equipo.Item("fechaDespacho")
                ' In this branch p_str_ots is "0", which VB converts to the Integer 0, so
                ' f_str_crearRS makes the rental the dispatch's parent. Afterwards
                ' obj_doc_documento_salida.a_int_id is used as the new dispatch id for the trace,
                ' the item and the totalization.
                str_mensaje = str_mensaje & f_str_crearRS(obj_doc_documento_salida, p_str_ots, p_alquiler, int_idSucursal, enu_subTipoDocumento.salidaAlquiler, "", p_str_eid, p_str_uid)
                obj_equipo.a_int_id_tercero = sucursal.a_int_id_tercero
                obj_equipo.a_str_ubicacion = sucursal.a_str_Direccion
                obj_equipo.a_int_id_zona = sucursal.a_int_id_zona
                With obj_Traza
                    If Equipo.f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                        If row_equipo.Item("horometro") <> 0 Then
                            .a_dbl_horometro = row_equipo.Item("horometro")
                            obj_equipo.a_dbl_horometroActual = .a_dbl_horometro
                        Else
                            .a_dbl_horometro = obj_equipo.a_dbl_horometroActual
                        End If
                        If IsDate(row_equipo.Item("ultimaLectura")) Then
                            obj_equipo.a_dat_ultimaLectura_fh = row_equipo.Item("ultimaLectura")
                            .a_dat_fecha_ff = row_equipo.Item("ultimaLectura")
                        End If
                    Else
                        .a_dbl_horometro = 0
                        .a_dat_fecha_ff = row_equipo.Item("fechaDespacho")
                    End If
                    .a_int_id_equipo = obj_equipo.a_int_id
                    .a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                    .a_int_id_tercero = obj_equipo.a_int_id_tercero
                    .a_int_id_documento_alquiler = p_alquiler.a_int_id
                    .a_str_trazabilidad = ""
                    .a_int_id_documento = obj_doc_documento_salida.a_int_id
                    .a_int_id_tipoTrazabilidad = enu_tipoMovimientoALQ.movimiento_ot
                End With
                str_mensaje = str_mensaje & Equipo.f_str_regMovimiento(obj_Traza, obj_equipo, p_str_licencia, p_str_eid)
                detallealquiler = New equ_detalleAlquiler(p_int_idUsuario)
                detallealquiler.a_dat_fechaDespacho_ff = row_equipo.Item("fechaDespacho")
                ' Unlike the work-order mode, billing starts on the rental's suggested date, and
                ' the last-invoice date starts equal to it.
                detallealquiler.a_dat_fechaInicioFactura_fh = p_alquiler.a_dat_fechaSugerida_fh
                detallealquiler.a_dat_fechaUltimaFactura_fh = detallealquiler.a_dat_fechaInicioFactura_fh
                detallealquiler.a_int_id_documento_alquiler = p_alquiler.a_int_id
                detallealquiler.a_int_id_equipo = obj_equipo.a_int_id
                detallealquiler.a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                detallealquiler.a_int_id_tercero = obj_equipo.a_int_id_tercero
                detallealquiler.a_str_detalleAlquiler = obj_equipo.a_str_equipo
                detallealquiler.a_dbl_ValorHoraStandBy = 0
                str_mensaje = str_mensaje & detallealquiler.f_strInsertar(p_str_uid, p_str_eid)
                str_mensaje = str_mensaje & Alquiler.f_str_insertarSerialADocumento(obj_equipo, obj_doc_documento_salida.a_int_id, 0, 0, p_int_idUsuario, detallealquiler.a_int_id, p_str_eid, p_str_uid, 0)
                Documento.f_str_totalizarDocumento(obj_doc_documento_salida.a_int_id, True, p_str_eid, p_int_idUsuario)
            Next row_equipo
        End If
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Attaches equipment rows to a rental; the ot column of each row chooses the path. Rows with a
    ''' work order move that order to its 'APR' state. Rows without one get a new dispatch document
    ''' and a movement. Every row then gets an ALQ rental line, an item on its work order or
    ''' dispatch, optional tariffs and, when chkcomp is set, the same move for its sub-components.
    ''' The result is "" or HTML error lines joined with &lt;/br&gt;.
    ''' </summary>
    Public Shared Function f_afiliarEquipo_alq(ByVal p_dtt_equipos As DataTable, ByRef p_alquiler As doc_documento_alquiler, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_str_conexion As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim str_mensaje As String
        Dim int_idSucursal, int_ot As Integer
        Dim dtt_detalle As DataTable = Nothing
        Dim dtt_hijo As DataTable
        Dim obj_equipo As equ_equipo
        Dim detallealquiler As equ_detalleAlquiler
        Dim obj_doc_documento_salida As doc_documento_salida
        Dim obj_doc_documento_ot As doc_documento
        Dim sucursal As ter_sucursal
        Dim obj_Traza As equ_trazabilidad
        Dim itemDocumento As doc_itemDocumento
        Dim fi As DataRow
        Dim dtt_tarifas As DataTable
        str_mensaje = ""
        int_ot = 0
        obj_doc_documento_salida = Nothing
        itemDocumento = New doc_itemDocumento(p_str_eid)
        int_idSucursal = 0
        obj_Traza = Nothing
        dtt_hijo = Nothing
        ' dtt_tarifas gathers one row per tariff requested on any equipment row. All tariffs are
        ' then written in one f_dtt_registrartarifas call after the loop, once each rental line id
        ' is known, and the error column receives that call's messages.
        dtt_tarifas = New DataTable
        dtt_tarifas.Columns.Add("id_itemdocumento")
        dtt_tarifas.Columns.Add("id_detallealquiler")
        dtt_tarifas.Columns.Add("id_tipotarifa")
        dtt_tarifas.Columns.Add("horasincluida")
        dtt_tarifas.Columns.Add("error")
        ' When any row carries a work order, reservation movements are first registered for the
        ' whole table. Every row this returns becomes a line made of its detalle, the word equipo
        ' and the equipment serial, and any such line stops all further processing below.
        If p_dtt_equipos.Select("ot>0").Length > 0 Then
            dtt_detalle = (New Equipo).f_dtt_registrarMovimientosAlquileres(p_dtt_equipos, p_alquiler, enu_tipoMovimientoALQ.reservaMovimiento, Now, Aplicacion.f_str_textoRecurso("res_mensajes", "motivoAlquiler"), p_str_eid, p_str_uid, p_int_idUsuario)
            If dtt_detalle.Rows.Count > 0 Then
                For Each rowDET As DataRow In dtt_detalle.Rows
                    str_mensaje = str_mensaje & rowDET.Item("detalle") & " equipo: " & (New equ_equipo(rowDET.Item("id_equipo"), -1)).a_str_equipo_serial & "</br>"
                Next
            End If
        End If
        dtt_detalle = Nothing
        ' Per-row processing runs only when the pre-check produced no message.
        If str_mensaje = "" Then
            For Each row_equipo As DataRow In p_dtt_equipos.Rows
                obj_equipo = New equ_equipo(row_equipo.Item("id_equipo"), p_int_idUsuario)
                detallealquiler = New equ_detalleAlquiler(p_int_idUsuario)
                sucursal = New ter_sucursal(row_equipo.Item("id_sucursal"), p_int_idUsuario)
                ' Components are read before the equipment moves. The result holds the equipment
                ' itself plus all its descendants, as built by f_dtt_obtenerComponentes.
                dtt_hijo = f_dtt_obtenerComponentes(row_equipo.Item("id_equipo"), p_str_conexion)
                If row_equipo.Item("ot") > 0 Then
                    Dim objalq As New Documento
                    obj_doc_documento_ot = New doc_documento(row_equipo.Item("ot"), p_int_usuarioActual)
                    ' The work order changes to its 'APR' state using the row's dispatch date.
                    str_mensaje = objalq.f_str_cambiarEstadoDocumento(obj_doc_documento_ot, Documento.f_int_estadoDocumento("APR", enu_tipoDocumento.ot, p_str_eid), p_str_eid, p_str_uid, p_int_usuarioActual, p_str_eid, p_str_eid, "", row_equipo.Item("fechadespacho"), True, Nothing, Nothing, Nothing)
                Else
                    obj_doc_documento_salida = New doc_documento_salida(p_int_idUsuario)
                    obj_doc_documento_salida.a_dat_fechaSugerida_fh = row_equipo.Item("fechaDespacho")
                    ' int_idSucursal is set to 0 at the start and never changed in this method, so
                    ' f_str_crearRS always falls back to the first branch of the rental's client
                    ' for this dispatch.
                    str_mensaje = str_mensaje & f_str_crearRS(obj_doc_documento_salida, 0, p_alquiler, int_idSucursal, enu_subTipoDocumento.salidaAlquiler, "", p_str_eid, p_str_uid)
                    ' a_int_id_equipo is the parent link that f_dtt_obtenerComponentes' recursive
                    ' query follows, so 0 marks equipment with no parent. Such equipment gets a
                    ' full trace and Equipo.f_str_regMovimiento. Equipment that has a parent is
                    ' instead moved toward id_equipoDes through
                    ' Equipo.f_str_registrarMovimientoHaciaEquipo.
                    If obj_equipo.a_int_id_equipo = 0 Then
                        obj_Traza = New equ_trazabilidad(p_int_usuarioActual)
                        With obj_Traza
                            If Equipo.f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                                If row_equipo.Item("horometro") <> 0 Then
                                    .a_dbl_horometro = row_equipo.Item("horometro")
                                    obj_equipo.a_dbl_horometroActual = .a_dbl_horometro
                                Else
                                    .a_dbl_horometro = obj_equipo.a_dbl_horometroActual
                                End If
                            Else
                                .a_dbl_horometro = 0
                            End If
                            .a_dat_fecha_ff = row_equipo.Item("fechaDespacho")
                            .a_int_id_equipo = obj_equipo.a_int_id
                            .a_int_id_sucursal = sucursal.a_int_id
                            .a_int_id_tercero = sucursal.a_int_id_tercero
                            .a_int_id_documento_alquiler = p_alquiler.a_int_id
                            .a_str_trazabilidad = ""
                            .a_int_id_documento = obj_doc_documento_salida.a_int_id
                            .a_int_id_tipoTrazabilidad = 0
                        End With
                        str_mensaje = str_mensaje & Equipo.f_str_regMovimiento(obj_Traza, obj_equipo, p_str_licencia, p_str_eid)
                    Else
                        str_mensaje = str_mensaje & Equipo.f_str_registrarMovimientoHaciaEquipo(obj_equipo, row_equipo.Item("id_equipoDes"), obj_equipo.a_int_id_sistema, obj_doc_documento_salida.a_int_id, row_equipo.Item("ultimaLectura"), "", p_int_usuarioActual, 0, p_alquiler.a_int_id)


                    End If
                End If
                ' On every path, the equipment is relocated to the row's branch and saved before
                ' its rental line is created.
                obj_equipo.a_int_id_sucursal = sucursal.a_int_id
                obj_equipo.a_int_id_tercero = sucursal.a_int_id_tercero
                obj_equipo.a_str_ubicacion = sucursal.a_str_Direccion
                obj_equipo.a_int_id_zona = sucursal.a_int_id_zona
                obj_equipo.f_strActualizar()
                detallealquiler.a_dat_fechaDespacho_ff = row_equipo.Item("fechaDespacho")
                detallealquiler.a_dat_fechaInicioFactura_fh = row_equipo.Item("fechaDespacho")
                detallealquiler.a_dat_fechaUltimaFactura_fh = #1/1/1900#
                detallealquiler.a_int_id_documento_alquiler = p_alquiler.a_int_id
                detallealquiler.a_int_id_equipo = obj_equipo.a_int_id
                detallealquiler.a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                detallealquiler.a_int_id_tercero = obj_equipo.a_int_id_tercero
                detallealquiler.a_str_detalleAlquiler = obj_equipo.a_str_equipo
                ' The line starts as ALQ with estadoalquiler alquilado, billing from the dispatch
                ' date, and the last-invoice date at the 1900 sentinel.
                detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.ALQ.ToString
                detallealquiler.a_dbl_ValorHoraStandBy = 0
                detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.ALQ.ToString
                detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.alquilado
                str_mensaje = str_mensaje & detallealquiler.f_strInsertar(p_str_uid, p_str_eid)
                ' The item goes onto the work order when the row has one, otherwise onto the
                ' dispatch created above.
                str_mensaje = str_mensaje & Alquiler.f_str_insertarSerialADocumento(obj_equipo, If(row_equipo.Item("ot") > 0, row_equipo.Item("ot"), obj_doc_documento_salida.a_int_id), 0, 0, p_int_idUsuario, detallealquiler.a_int_id, p_str_eid, p_str_uid, 0)
                ' id_itemdocumento packs tariffs as item|tariffType|includedHours groups separated
                ' by '-'. For example, "12|3|8-15|4|0" adds two rows, (item 12, type 3, 8 hours)
                ' and (item 15, type 4, 0 hours), both tied to this rental line. Each group needs
                ' three '|' parts with a numeric third part, or the indexing or CDbl throws.
                If row_equipo.Item("id_itemdocumento").ToString <> "" Then
                    For Each item As String In row_equipo.Item("id_itemdocumento").ToString.Split("-")
                        dtt_tarifas.Rows.Add(dtt_tarifas.NewRow)
                        dtt_tarifas.Rows(dtt_tarifas.Rows.Count - 1).Item("id_itemdocumento") = item.Split("|")(0)
                        dtt_tarifas.Rows(dtt_tarifas.Rows.Count - 1).Item("id_detallealquiler") = detallealquiler.a_int_id
                        dtt_tarifas.Rows(dtt_tarifas.Rows.Count - 1).Item("id_tipotarifa") = item.Split("|")(1)
                        dtt_tarifas.Rows(dtt_tarifas.Rows.Count - 1).Item("horasincluida") = CDbl(item.Split("|")(2))
                    Next
                End If
                ' Only dispatches created here are re-totalized; work orders are left as they are.
                If row_equipo.Item("ot") = 0 Then
                    Documento.f_str_totalizarDocumento(obj_doc_documento_salida.a_int_id, True, p_str_eid, p_int_idUsuario)
                End If
                ' Components move only while no error has been collected for this call and the row
                ' asks for it through chkcomp.
                If str_mensaje = "" And row_equipo.Item("chkcomp") Then
                    If dtt_hijo.Rows.Count > 0 Then
                        ' Descendants that also appear as rows of p_dtt_equipos are skipped, which
                        ' also removes the equipment itself because it is in that list. The
                        ' remaining descendants inherit the parent's hour-meter reading. The same
                        ' exclusion becomes the view filter, so only those rows are passed on.
                        For Each fil As DataRow In dtt_hijo.Select("id not in (" & Miscelanea.f_str_campoToComas(p_dtt_equipos, "id_equipo", ",") & ")")
                            fil.Item("horometro") = row_equipo.Item("horometro")
                            dtt_hijo.AcceptChanges()
                        Next
                        dtt_hijo.DefaultView.RowFilter = "id not in (" & Miscelanea.f_str_campoToComas(p_dtt_equipos, "id_equipo", ",") & ")"
                        If row_equipo.Item("ot") = 0 Then
                            ' Components follow the parent to the same branch and client, tied to
                            ' the dispatch (or, in the else branch, to the work order) at the
                            ' parent's dispatch date.
                            dtt_detalle = f_dtt_alquilerComponentes(dtt_hijo.DefaultView.ToTable(), sucursal.a_int_id, sucursal.a_int_id_tercero, p_alquiler.a_int_id, obj_doc_documento_salida.a_int_id, p_int_idUsuario, row_equipo.Item("fechaDespacho"), row_equipo.Item("chkcomp"), p_str_eid, p_str_uid)
                        Else

                            dtt_detalle = f_dtt_alquilerComponentes(dtt_hijo.DefaultView.ToTable(), sucursal.a_int_id, sucursal.a_int_id_tercero, p_alquiler.a_int_id, row_equipo.Item("ot"), p_int_idUsuario, row_equipo.Item("fechaDespacho"), row_equipo.Item("chkcomp"), p_str_eid, p_str_uid)

                        End If
                        If Not dtt_detalle Is Nothing AndAlso dtt_detalle.Rows.Count > 0 Then
                            ' f_dtt_alquilerComponentes fills an error column per component, and
                            ' each non-empty one becomes an error line with the component's
                            ' serial.
                            For Each fi In dtt_detalle.Select(" error <>''")
                                str_mensaje = str_mensaje & fi("error") & " equipo:" & (New equ_equipo(fi("id"), -1)).a_str_equipo_serial & "</br>"
                            Next
                        End If
                    End If
                End If
                dtt_detalle = Nothing
            Next row_equipo
            ' Tariffs are registered only when at least one was requested. The error column is
            ' then scanned, and each message is reported with the serial of the equipment on its
            ' rental line.
            If dtt_tarifas.Rows.Count > 0 Then
                dtt_tarifas = f_dtt_registrartarifas(dtt_tarifas, p_alquiler.a_int_id, p_int_idUsuario, p_str_eid, p_str_licencia)
            End If
            For Each fi In dtt_tarifas.Select("error<>''")
                str_mensaje = str_mensaje & fi("error") & (New equ_equipo((New equ_detalleAlquiler(fi("id_detallealquiler"), -1)).a_int_id_equipo, -1)).a_str_equipo_serial & "</br>"
            Next
        End If
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Returns rented equipment. Each row of p_dtt names an existing rental line by id and gives
    ''' the return branch, fechaDev, reading and work order. Rows without a work order get a new
    ''' entrada document, a movement and an item on that document. Every row then has its line set
    ''' to DEV/devuelto with the return date and its equipment relocated, and its components can be
    ''' moved too. The result is "" or HTML error lines.
    ''' </summary>
    Public Shared Function f_str_devolverEquipos(ByVal p_dtt As DataTable, ByVal p_alquiler As doc_documento_alquiler, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_conexion As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim str_mensaje As String
        Dim int_idSucursal As Integer
        Dim dtt_detalle, dtt_componentes As DataTable
        Dim dtt_hijo, dtt_resultado As DataTable
        Dim obj_equipo As equ_equipo
        Dim objdocumentoEntrada As doc_documento_entrada
        Dim detallealquiler As equ_detalleAlquiler
        Dim sucursal As ter_sucursal = Nothing
        Dim obj_Traza As equ_trazabilidad
        str_mensaje = ""
        dtt_detalle = Nothing
        dtt_resultado = Nothing
        detallealquiler = Nothing
        int_idSucursal = 0
        obj_equipo = Nothing
        objdocumentoEntrada = Nothing
        ' dtt_hijo holds the equipment ids of every line on this rental. Components that are
        ' themselves rental lines are excluded from the component move below, so they are handled
        ' by their own rows.
        dtt_hijo = equ_detalleAlquiler.f_dttequ_detalleAlquileres("[id_documento.alquiler]=" & p_alquiler.a_int_id, "", "id_equipo", p_str_eid)
        dtt_componentes = Nothing
        ' Same pre-check as f_afiliarEquipo_alq, but with the return motive text. Any message it
        ' yields blocks the whole return.
        If p_dtt.Select("ot>0").Length > 0 Then
            dtt_detalle = (New Equipo).f_dtt_registrarMovimientosAlquileres(p_dtt, p_alquiler, enu_tipoMovimientoALQ.reservaMovimiento, Now, Aplicacion.f_str_textoRecurso("res_mensajes", "motivoDevolucion"), p_str_eid, p_str_uid, p_int_idUsuario)
            If dtt_detalle.Rows.Count > 0 Then
                For Each rowDET As DataRow In dtt_detalle.Rows
                    str_mensaje = str_mensaje & rowDET.Item("detalle") & " equipo: " & (New equ_equipo(rowDET.Item("id_equipo"), -1)).a_str_equipo_serial & "</br>"
                Next
            End If
        End If
        If str_mensaje = "" Then
            For Each row_equipo As DataRow In p_dtt.Rows
                obj_equipo = New equ_equipo(row_equipo.Item("id_equipo"), p_str_empresaActual)
                int_idSucursal = row_equipo.Item("id_sucursal")
                sucursal = New ter_sucursal(row_equipo.Item("id_sucursal"), p_int_idUsuario)
                detallealquiler = New equ_detalleAlquiler(row_equipo.Item("id"), p_int_idUsuario)
                obj_equipo.a_int_id_sucursal = sucursal.a_int_id
                obj_equipo.a_int_id_tercero = sucursal.a_int_id_tercero
                obj_equipo.a_str_ubicacion = sucursal.a_str_Direccion
                obj_equipo.a_int_id_zona = sucursal.a_int_id_zona
                dtt_componentes = f_dtt_obtenerComponentes(row_equipo.Item("id_equipo"), p_str_conexion)
                ' Rows with a work order skip the document and movement steps; only the line and
                ' equipment updates after this block apply to them.
                If row_equipo.Item("ot") > 0 Then
                Else
                    obj_Traza = New equ_trazabilidad(p_int_usuarioActual)
                    objdocumentoEntrada = New doc_documento_entrada(p_int_idUsuario)
                    ' The return document is created for the row's branch with no work-order
                    ' parent (0), and its a_int_id is then used by the trace, the movement and the
                    ' item.
                    str_mensaje = str_mensaje & f_str_crearRE(objdocumentoEntrada, 0, p_alquiler, int_idSucursal, p_str_eid, p_str_uid)
                    If obj_equipo.a_int_id_equipo = 0 Then
                        With obj_Traza
                            If Equipo.f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                                If row_equipo.Item("horometro") <> 0 Then
                                    .a_dbl_horometro = row_equipo.Item("horometro")
                                    obj_equipo.a_dbl_horometroActual = .a_dbl_horometro
                                Else
                                    .a_dbl_horometro = obj_equipo.a_dbl_horometroActual
                                End If
                                If IsDate(row_equipo.Item("ultimaLectura")) Then
                                    obj_equipo.a_dat_ultimaLectura_fh = row_equipo.Item("ultimaLectura")

                                End If
                            End If
                            .a_dat_fecha_ff = row_equipo.Item("fechaDev")
                            .a_int_id_equipo = obj_equipo.a_int_id
                            .a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                            .a_int_id_tercero = obj_equipo.a_int_id_tercero
                            .a_int_id_documento_alquiler = p_alquiler.a_int_id
                            .a_str_trazabilidad = ""
                            .a_int_id_documento = objdocumentoEntrada.a_int_id
                            .a_int_id_tipoTrazabilidad = 0
                        End With
                        str_mensaje = str_mensaje & Equipo.f_str_regMovimiento(obj_Traza, obj_equipo, p_str_licencia, p_str_eid)
                    Else
                        str_mensaje = str_mensaje & Equipo.f_str_registrarMovimientoHaciaEquipo(obj_equipo, row_equipo.Item("id_equipoDes"), obj_equipo.a_int_id_sistema, objdocumentoEntrada.a_int_id, row_equipo.Item("ultimaLectura"), "", p_int_usuarioActual, 0, p_alquiler.a_int_id)

                    End If
                    str_mensaje = str_mensaje & Alquiler.f_str_insertarSerialADocumento(obj_equipo, objdocumentoEntrada.a_int_id, 0, 0, p_int_idUsuario, detallealquiler.a_int_id, p_str_eid, p_str_uid, 0)

                End If
                ' These updates apply to every row. The line keeps its other values because it was
                ' loaded by id.
                detallealquiler.a_dat_fechaDevolucion_ff = row_equipo.Item("fechaDev")
                detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.DEV.ToString
                detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.devuelto
                str_mensaje = str_mensaje & detallealquiler.f_strActualizar
                str_mensaje = str_mensaje & obj_equipo.f_strActualizar
                ' Only entradas created in this call are re-totalized.
                If row_equipo.Item("ot") = 0 Then
                    Documento.f_str_totalizarDocumento(objdocumentoEntrada.a_int_id, True, p_str_eid, p_int_idUsuario)
                End If
                ' Component handling mirrors f_afiliarEquipo_alq, except that the exclusion list
                ' is the rental's own lines (dtt_hijo) and the date passed on is the return date.
                If str_mensaje = "" And row_equipo.Item("chkcomp") Then
                    For Each fil As DataRow In dtt_componentes.Select("id not in (" & Miscelanea.f_str_campoToComas(dtt_hijo, "id_equipo", ",") & ")")
                        fil.Item("horometro") = row_equipo.Item("horometro")
                        dtt_componentes.AcceptChanges()
                    Next
                    dtt_componentes.DefaultView.RowFilter = "id not in (" & Miscelanea.f_str_campoToComas(dtt_hijo, "id_equipo", ",") & ")"
                    If dtt_componentes.Rows.Count > 0 Then

                        If row_equipo.Item("ot") = 0 Then
                            dtt_resultado = f_dtt_alquilerComponentes(dtt_componentes.DefaultView.ToTable(), sucursal.a_int_id, sucursal.a_int_id_tercero, p_alquiler.a_int_id, objdocumentoEntrada.a_int_id, p_int_idUsuario, row_equipo.Item("fechaDev"), row_equipo.Item("chkcomp"), p_str_eid, p_str_uid)
                        Else

                            dtt_resultado = f_dtt_alquilerComponentes(dtt_componentes.DefaultView.ToTable(), sucursal.a_int_id, sucursal.a_int_id_tercero, p_alquiler.a_int_id, row_equipo.Item("ot"), p_int_idUsuario, row_equipo.Item("fechaDev"), row_equipo.Item("chkcomp"), p_str_eid, p_str_uid)

                        End If
                    End If
                End If
            Next row_equipo
        End If
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Returns p_str_error when the start date is later than the end date, otherwise "". Equal
    ''' dates count as valid; 10 Mar to 9 Mar returns the error text.
    ''' </summary>
    Public Shared Function f_compararFechasInicioFin(ByVal p_dat_fechaInicio As Date, ByVal p_dat_fechaFin As Date, ByVal p_str_error As String) As String
        Dim str_msj As String = ""
        If p_dat_fechaInicio > p_dat_fechaFin Then
            str_msj = p_str_error
        End If
        Return str_msj
    End Function
    ''' <summary>
    ''' Creates a work order as a child of the rental for one equipment at the given client branch.
    ''' Its subtype is the first flow target leading from the rental's subtype to the work-order
    ''' type; the flow is looked up only when some subtype of type hes exists. If no flow row is
    ''' found, the fields are not filled, but p_ot is still inserted with the values it came with.
    ''' Contact, phone, address and zone are copied from the equipment.
    ''' </summary>
    Public Shared Function f_str_crearOT_alquiler(ByRef p_ot As doc_documento_ot, ByVal p_alquiler As doc_documento_alquiler, ByVal p_dat_fecha As Date, ByVal p_str_motivoServicio As String, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_equipo As Integer, ByVal p_int_sucursalCliente As Integer, ByVal p_bol_ejecutarAlquiler As Boolean) As String
        Dim equipoAlquilado As equ_equipo
        Dim dt_subTipoOt As DataTable
        Dim dtt_flujoDocumentos As DataTable
        Dim str_msj As String = String.Empty
        Dim dtt_prioridadDocumento As DataTable
        Dim sucursalCliente As ter_sucursal
        equipoAlquilado = New equ_equipo(p_int_equipo, p_str_eid)
        dt_subTipoOt = doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id_tipodocumento=" & enu_tipoDocumento.hes, , , p_str_eid)
        dtt_flujoDocumentos = New DataTable
        sucursalCliente = New ter_sucursal(p_int_sucursalCliente, -1)
        If dt_subTipoOt.Rows.Count > 0 Then
            dtt_flujoDocumentos = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_origen=" & p_alquiler.a_int_id_subtipoDocumento & " and doc_subtipodocumento_destino_id_tipodocumento=" & enu_tipoDocumento.ordenTrabajo, , , p_str_eid)
        End If
        If dtt_flujoDocumentos.Rows.Count > 0 Then
            With p_ot
                .a_dat_fecha_fh = Now
                ' The creation date is now, while the commitment and suggested dates both take
                ' p_dat_fecha.
                .a_dat_fechaCompromiso_fh = p_dat_fecha
                .a_dat_fechaSugerida_fh = p_dat_fecha
                .a_int_id_documento = p_alquiler.a_int_id
                .a_int_id_moneda = 1
                dtt_prioridadDocumento = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.ordenTrabajo & " and prioridadDocumento_codigo='ALTA'", , "id", p_str_eid)
                If dtt_prioridadDocumento.Rows.Count > 0 Then
                    .a_int_id_prioridadDocumento = dtt_prioridadDocumento.Rows(0).Item("id")
                    .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New equ_equipo)
                End If
                .a_int_id_subtipoDocumento = dtt_flujoDocumentos.Rows(0).Item("id_subtipoDocumento_destino")
                .a_int_id_sucursal = sucursalCliente.a_int_id
                .a_int_id_tercero_cliente = sucursalCliente.a_int_id_tercero
                .a_str_documento = p_alquiler.a_str_documento_alquiler
                ' Prefix and initial state both depend on the subtype, so it is assigned above
                ' them.
                .a_str_prefijo = (New doc_subtipoDocumento(p_ot.a_int_id_subtipoDocumento, -1)).a_str_prefijo
                .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
                .a_int_id_equipo = p_int_equipo
                .a_str_contacto = equipoAlquilado.a_str_nombreContacto
                .a_str_telefono = equipoAlquilado.a_str_telefonoContacto
                .a_str_direccionUbicacion = equipoAlquilado.a_str_ubicacion
                .a_str_motivoServicio = p_str_motivoServicio
                .a_int_id_zona = equipoAlquilado.a_int_id_zona
            End With
        End If
        Return p_ot.f_strInsertar(p_str_uid, p_str_eid)
    End Function
    ''' <summary>
    ''' Creates a work order for one equipment with no parent document (id_documento 0), using the
    ''' rental's own subtype. When p_bol_ejecutarAlquiler is true, the client is the rental's and
    ''' the branch is left unset. Otherwise, branch and client come from where the equipment
    ''' currently is.
    ''' </summary>
    Public Shared Function f_str_crearOT(ByRef p_ot As doc_documento_ot, ByVal p_alquiler As doc_documento_alquiler, ByVal p_dat_fecha As Date, ByVal p_str_motivoServicio As String, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_equipo As Integer, ByVal p_bol_ejecutarAlquiler As Boolean) As String
        Dim equipoAlquilado As New equ_equipo(p_int_equipo, p_str_eid)
        Dim dtt_prioridadDocumento As DataTable
        With p_ot
            .a_dat_fecha_fh = Now
            .a_dat_fechaCompromiso_fh = p_dat_fecha
            .a_dat_fechaSugerida_fh = p_dat_fecha
            .a_int_id_documento = 0
            .a_int_id_moneda = 1
            dtt_prioridadDocumento = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.ordenTrabajo & " and prioridadDocumento_codigo='ALTA'", , "id", p_str_eid)
            If dtt_prioridadDocumento.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dtt_prioridadDocumento.Rows(0).Item("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New equ_equipo)
            End If
            .a_int_id_subtipoDocumento = p_alquiler.a_int_id_subtipoDocumento
            If p_bol_ejecutarAlquiler Then
                .a_int_id_tercero_cliente = p_alquiler.a_int_id_tercero_cliente
            Else
                .a_int_id_sucursal = equipoAlquilado.a_int_id_sucursal
                .a_int_id_tercero_cliente = equipoAlquilado.a_int_id_tercero
            End If

            .a_str_documento = p_alquiler.a_str_documento_alquiler
            .a_str_prefijo = (New doc_subtipoDocumento(p_ot.a_int_id_subtipoDocumento, -1)).a_str_prefijo
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_equipo = p_int_equipo
            .a_str_contacto = equipoAlquilado.a_str_nombreContacto
            .a_str_telefono = equipoAlquilado.a_str_telefonoContacto
            .a_str_direccionUbicacion = equipoAlquilado.a_str_ubicacion
            .a_str_motivoServicio = p_str_motivoServicio
            .a_int_id_zona = equipoAlquilado.a_int_id_zona
        End With
        Return p_ot.f_strInsertar(p_str_uid, p_str_eid)
    End Function
    ''' <summary>
    ''' Adds one rented serialized equipment to document p_int_idDocumento for a billing period,
    ''' copying discount, catalog, warehouse, cost center and incoterm from the quoted item
    ''' p_id_itemCotizado. The description joins a resource label, the catalog name, the serial, and
    ''' the period's start and end dates from p_detallePago. After saving, the payment detail is
    ''' linked to the new item and updated, and the message returned is the one from that update.
    ''' </summary>
    Public Shared Function f_str_insertarSerialADocumento(ByVal p_equipo As equ_equipo, ByVal p_int_idDocumento As Integer, ByVal p_dbl_valor As Double, ByRef p_detallePago As equ_detallePagoAlquiler, ByVal p_str_mensaje As String, ByVal p_id_itemCotizado As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_msj As String = ""
        Dim t_itemAlquiler As doc_itemDocumento
        Dim itemCotizado As doc_itemDocumento
        itemCotizado = New doc_itemDocumento(p_id_itemCotizado, p_int_idUsuario)
        t_itemAlquiler = New doc_itemDocumento(p_int_idUsuario)
        With t_itemAlquiler
            .a_bol_afectoInventario = True
            .a_bol_costear = True
            .a_dbl_cantidadPlaneado = 1
            .a_dbl_porcdto = itemCotizado.a_dbl_porcdto
            .a_dbl_valorUnitarioPlaneado = p_dbl_valor
            ' Quantity is fixed at 1, so subtotal and total equal the unit value: 180 gives 180
            ' and 180.
            .a_dbl_subtotalPlaneado = (.a_dbl_valorUnitarioPlaneado * .a_dbl_cantidadPlaneado)
            .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado
            .a_str_itemDocumento = Aplicacion.f_str_textoRecurso("res_etiquetas_equ", "alqAlquiler") & " - " & (New cat_catalogo(p_equipo.a_int_id_catalogo_equipo, -1)).a_str_catalogo & " " & p_equipo.a_str_equipo_serial & " " & Aplicacion.f_str_textoRecurso("res_etiquetas_equ", "alqDesde") & p_detallePago.a_dat_fechaInicial_ff & Aplicacion.f_str_textoRecurso("res_etiquetas_equ", "alqHasta") & p_detallePago.a_dat_fechaFin_ff
            .a_int_id_catalogo = itemCotizado.a_int_id_catalogo
            .a_int_id_documento = p_int_idDocumento
            .a_int_id_bodega = itemCotizado.a_int_id_bodega
            .a_int_id_centroCosto = itemCotizado.a_int_id_centroCosto
            .a_int_id_incoterm = itemCotizado.a_int_id_incoterm
        End With
        str_msj = Documento.f_str_guardarItemDocumento(t_itemAlquiler, True, p_str_uid, p_str_eid, p_int_idUsuario)
        ' The link is made after the item is saved, so that t_itemAlquiler.a_int_id holds the new
        ' item's id.
        p_detallePago.a_int_id_itemDocumento = t_itemAlquiler.a_int_id
        str_msj = p_detallePago.f_strActualizar
        Return str_msj
    End Function
    ''' <summary>
    ''' Creates a preliquidation (a cotizacion-type document) under a rental and returns its id. The
    ''' subtype is the flow target from the rental's subtype to the cotizacion type, or the
    ''' preliquidacion subtype when no flow exists. A negative branch id is stored as 0. The advisor
    ''' is the calling user, unless the rental's parent document is a cotizacion, in which case that
    ''' quote's advisor is used.
    ''' </summary>
    Public Shared Function f_int_crearPRE(ByRef p_docAlquiler As doc_documento_alquiler, ByVal p_int_idusuario As Integer, ByVal p_int_id_sucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As Integer
        Dim preliquidacion As New doc_documento_cotizacion(p_int_idusuario)
        Dim dtt_prioridadDocumento, dtt_flujo As DataTable
        Dim int_subtipo As Integer
        dtt_prioridadDocumento = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & enu_tipoDocumento.cotizacion & " and prioridadDocumento_codigo='ALTA'", , "id", p_str_eid)
        int_subtipo = enu_subTipoDocumento.preliquidacion
        dtt_flujo = New DataTable
        dtt_flujo = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_origen=" & p_docAlquiler.a_int_id_subtipoDocumento & " and doc_subtipodocumento_destino_id_tipodocumento=" & enu_tipoDocumento.cotizacion, , , p_str_eid)
        If dtt_flujo.Rows.Count > 0 Then
            int_subtipo = dtt_flujo.Rows(0).Item("id_subtipoDocumento_destino")
        Else
            int_subtipo = enu_subTipoDocumento.preliquidacion
        End If
        With preliquidacion
            .a_int_id_subtipoDocumento = int_subtipo
            .a_str_prefijo = (New doc_subtipoDocumento(.a_int_id_subtipoDocumento, p_int_idusuario)).a_str_prefijo
            If dtt_prioridadDocumento.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = dtt_prioridadDocumento.Rows(0).Item("id")
                ' This deadline is computed before a_dat_fecha_fh is set, and a_dat_fechaLimite_fh
                ' is later overwritten with Now, which is the value finally stored.
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New equ_equipo)
            End If
            .a_int_id_documento = p_docAlquiler.a_int_id
            .a_int_id_sucursal = IIf(p_int_id_sucursal < 0, 0, p_int_id_sucursal)
            .a_int_id_tercero_cliente = p_docAlquiler.a_int_id_tercero_cliente
            .a_int_id_moneda = 1
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(enu_subTipoDocumento.preliquidacion, p_str_eid)
            .a_dat_fecha_fh = Now
            .a_dat_fechaLimite_fh = Now
            .a_dat_fechaSugerida_fh = Now
            .a_str_documento = p_docAlquiler.a_str_documento
            .a_int_id_usuario_asesor = p_int_idusuario
            If p_docAlquiler.a_int_id_documento > 0 Then
                Dim doc As New doc_documento_cotizacion(p_docAlquiler.a_int_id_documento, 0)
                If doc.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion Then
                    .a_int_id_usuario_asesor = doc.a_int_id_usuario_asesor
                End If
            End If
            ' Callers receive a_int_id read right after the insert, not the insert's message.
            Call .f_strInsertar(p_str_uid, p_str_eid)
            Return .a_int_id
        End With
    End Function
    ''' <summary>
    ''' Copies an item onto document p_int_idDocumento, keeping discount, cost center, incoterm,
    ''' warehouse, flags, planned and executed figures and description, and stores the source item's
    ''' id in a_int_id_itemDocumento. Subtotal and total are recomputed as unit value × planned
    ''' quantity rather than copied, for example 40 × 3 = 120.
    ''' </summary>
    Public Shared Function f_str_insertarElementoADocumento(ByVal p_item As doc_itemDocumento, ByVal p_int_idDocumento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_msj As String = ""
        Dim itemNuevo As New doc_itemDocumento(p_int_idUsuario)
        With itemNuevo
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
        Return Documento.f_str_guardarItemDocumento(itemNuevo, True, p_str_uid, p_str_eid, p_int_idUsuario)
    End Function
    ''' <summary>
    ''' Reserves equipment for a rental through existing work orders. For each comma-separated id in
    ''' p_str_ots, the order's equipment row is traced against that order, a rental line with no
    ''' dispatch date is inserted, and the order is re-totalized. When p_str_ots is "0", nothing
    ''' happens and "" is returned. Unlike f_afiliarEquipo, the equipment record is not relocated or
    ''' saved here.
    ''' </summary>
    Public Shared Function f_str_reservarEquipos(ByVal p_dtt_equipos As DataTable, ByRef p_alquiler As equ_alquiler, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_str_ots As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim str_mensaje As String
        Dim int_idSucursal, int_ot As Integer
        Dim fila_equipo As DataRow()
        Dim obj_equipo As equ_equipo
        Dim detallealquiler As equ_detalleAlquiler
        Dim obj_doc_documento_ot As doc_documento_ot
        Dim sucursal As ter_sucursal
        Dim obj_Traza, trazaAlquiler As equ_trazabilidad
        Dim controladorCiclo As String
        str_mensaje = ""
        int_ot = 0
        If p_str_ots <> "0" Then
            For Each idOT As String In p_str_ots.Split(",")

                int_ot = CInt(idOT)
                obj_doc_documento_ot = New doc_documento_ot(int_ot, p_str_empresaActual)
                ' As in f_afiliarEquipo, the table must hold a row for each order's equipment, or
                ' fila_equipo(0) throws.
                fila_equipo = p_dtt_equipos.Select("id_equipo =" & obj_doc_documento_ot.a_int_id_equipo)
                int_idSucursal = fila_equipo(0).Item("id_sucursal")
                obj_Traza = New equ_trazabilidad(p_int_usuarioActual)
                obj_equipo = New equ_equipo(obj_doc_documento_ot.a_int_id_equipo, p_int_idUsuario)
                sucursal = New ter_sucursal(int_idSucursal, p_int_idUsuario)
                ' The trace's id right after construction is kept in controladorCiclo, through a
                ' string conversion, and written back after the trace call. The object therefore
                ' ends the iteration with its original id, whatever the call set.
                controladorCiclo = obj_Traza.a_int_id
                ' trazaAlquiler refers to the same object as obj_Traza, so the values set in the
                ' With block are the ones the trace call receives.
                trazaAlquiler = obj_Traza
                With trazaAlquiler
                    If Equipo.f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                        If fila_equipo(0).Item("horometro") <> 0 Then
                            .a_dbl_horometro = fila_equipo(0).Item("horometro")
                            obj_equipo.a_dbl_horometroActual = .a_dbl_horometro
                        Else
                            .a_dbl_horometro = obj_equipo.a_dbl_horometroActual
                        End If
                        If IsDate(fila_equipo(0).Item("ultimaLectura")) Then
                            obj_equipo.a_dat_ultimaLectura_fh = fila_equipo(0).Item("ultimaLectura")
                        End If
                    End If
                    ' The trace date is taken from ultimaLectura for every row, with or without an
                    ' hour meter, so that column must hold a date.
                    .a_dat_fecha_ff = fila_equipo(0).Item("ultimaLectura")
                    .a_int_id_equipo = obj_equipo.a_int_id
                    .a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                    .a_int_id_tercero = obj_equipo.a_int_id_tercero
                    .a_int_id_documento_alquiler = p_alquiler.a_int_id
                    .a_str_trazabilidad = ""
                    .a_int_id_tipoTrazabilidad = enu_tipoMovimientoALQ.movimiento_ot
                    .a_int_id_documento = int_ot
                End With
                str_mensaje = str_mensaje & Alquiler.f_trazadeSalidaoEntrada(obj_Traza, int_ot, p_int_idUsuario, p_str_eid, p_str_uid, 0, obj_equipo)
                obj_Traza.a_int_id = controladorCiclo
                detallealquiler = New equ_detalleAlquiler(p_int_idUsuario)
                ' A reservation has no dispatch or invoice yet, so both dates are the 1900
                ' sentinel, and billing is planned from the rental's commitment date.
                detallealquiler.a_dat_fechaDespacho_ff = #1/1/1900#
                detallealquiler.a_dat_fechaInicioFactura_fh = p_alquiler.a_dat_fechaCompromiso_ff
                detallealquiler.a_dat_fechaUltimaFactura_fh = #1/1/1900#
                detallealquiler.a_int_id_documento_alquiler = p_alquiler.a_int_id
                detallealquiler.a_int_id_equipo = obj_equipo.a_int_id
                detallealquiler.a_int_id_sucursal = int_idSucursal
                detallealquiler.a_int_id_tercero = sucursal.a_int_id_tercero
                detallealquiler.a_str_detalleAlquiler = obj_equipo.a_str_equipo
                detallealquiler.a_dbl_ValorHoraStandBy = 0
                str_mensaje = str_mensaje & detallealquiler.f_strInsertar(p_str_uid, p_str_eid)
                Documento.f_str_totalizarDocumento(int_ot, True, p_str_eid, p_int_idUsuario)
            Next idOT


        Else
        End If
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Inserts a RES/reservado rental line for every row of p_dtt_equipos, but only when at least
    ''' one row has ot&gt;0; otherwise nothing is written. Billing is set to start on the rental's
    ''' date, and branch and client come from the row's branch.
    ''' </summary>
    Public Shared Function f_str_reservarEquipos_alq(ByVal p_dtt_equipos As DataTable, ByRef p_alquiler As doc_documento_alquiler, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_str_ots As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim str_mensaje As String
        Dim int_ot As Integer
        Dim dtt_hijo As DataTable
        Dim obj_equipo As equ_equipo
        Dim detallealquiler As equ_detalleAlquiler
        Dim sucursal As ter_sucursal
        str_mensaje = ""
        int_ot = 0
        dtt_hijo = Nothing
        dtt_hijo = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_alquiler.a_int_id, , "id,id_catalogo,itemDocumento", p_str_eid)
        If p_dtt_equipos.Select("ot>0").Length > 0 Then
            For Each rowEQUIPO As DataRow In p_dtt_equipos.Rows
                obj_equipo = New equ_equipo(rowEQUIPO.Item("id_equipo"), p_int_idUsuario)
                sucursal = New ter_sucursal(rowEQUIPO.Item("id_sucursal"), p_int_idUsuario)
                detallealquiler = New equ_detalleAlquiler(p_int_idUsuario)
                detallealquiler.a_dat_fechaDespacho_ff = rowEQUIPO.Item("fechaDespacho")
                detallealquiler.a_dat_fechaInicioFactura_fh = p_alquiler.a_dat_fecha_fh
                detallealquiler.a_dat_fechaUltimaFactura_fh = #1/1/1900#
                detallealquiler.a_int_id_documento_alquiler = p_alquiler.a_int_id
                detallealquiler.a_int_id_equipo = obj_equipo.a_int_id
                detallealquiler.a_int_id_sucursal = sucursal.a_int_id
                detallealquiler.a_int_id_tercero = sucursal.a_int_id_tercero
                detallealquiler.a_str_detalleAlquiler = obj_equipo.a_str_equipo
                detallealquiler.a_dbl_ValorHoraStandBy = 0
                detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.RES.ToString
                detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.reservado
                str_mensaje = str_mensaje & detallealquiler.f_strInsertar(p_str_uid, p_str_eid)
            Next
        Else
        End If
        Return str_mensaje
    End Function
    ''' <summary>
    ''' When any row of p_dtt carries a work order, stores each row's fechaDev as the return date of
    ''' the rental line with that row's id. The result is always "", because update messages are not
    ''' collected.
    ''' </summary>
    Public Shared Function f_str_reservaDevolverEquipos(ByVal p_dtt As DataTable, ByVal p_alquiler As doc_documento_alquiler, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_ots As String, ByVal p_str_empresaActual As String, ByVal p_int_usuarioActual As String, ByVal p_str_licencia As String) As String
        Dim str_mensaje As String
        Dim detallealquilerHijo As equ_detalleAlquiler
        str_mensaje = ""
        detallealquilerHijo = Nothing
        If p_dtt.Select("ot>0").Length > 0 Then
            For Each rowEQUIPO As DataRow In p_dtt.Rows
                detallealquilerHijo = New equ_detalleAlquiler(rowEQUIPO.Item("id"), p_int_usuarioActual)
                detallealquilerHijo.a_dat_fechaDevolucion_ff = rowEQUIPO.Item("fechaDev")
                detallealquilerHijo.f_strActualizar()
            Next
        Else
        End If
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Counts the days from p_dat_fechaInicial up to, but not including, p_dat_fechaFinal on which
    ''' the equipment's scheduled work-order time exceeds half of its a_dbl_promedioHoras, measured
    ''' in minutes. For each day it loads the OT programming entries that start within that day and
    ''' counts the minutes covered by at least one of them.
    ''' </summary>
    Public Shared Function f_int_diasStandByXEquipo(ByVal p_idEquipo As Integer, ByVal p_dat_fechaInicial As DateTime, ByVal p_dat_fechaFinal As DateTime, ByVal p_str_eid As String) As Integer
        Dim tablaOrdenTrabajo As DataTable
        Dim totalHorasPrm, tiempoEstComp As Double
        Dim fechaTmp As Date
        Dim totalTA, total As Integer
        Dim equ As New equ_equipo(p_idEquipo, 0)
        total = 0
        totalHorasPrm = equ.a_dbl_promedioHoras
        ' Threshold in minutes: an a_dbl_promedioHoras of 8 gives 8 / 2 × 60 = 240.
        tiempoEstComp = ((totalHorasPrm / 2) * 60)
        ' Both ends are truncated to midnight so the loop works in whole calendar days; 1 Mar
        ' 15:00 to 4 Mar 08:00 examines 1, 2 and 3 Mar.
        p_dat_fechaInicial = New DateTime(p_dat_fechaInicial.Year, p_dat_fechaInicial.Month, p_dat_fechaInicial.Day, 0, 0, 0)
        p_dat_fechaFinal = New DateTime(p_dat_fechaFinal.Year, p_dat_fechaFinal.Month, p_dat_fechaFinal.Day, 0, 0, 0)
        While DateDiff(DateInterval.Day, p_dat_fechaInicial, p_dat_fechaFinal) > 0
            ' Only OT programming entries for this equipment that start strictly after midnight
            ' and before the next midnight are loaded. final is the start plus duracion converted
            ' from hours to minutes, so duracion 5 from 09:00 ends at 14:00.
            tablaOrdenTrabajo = ort_programacion.f_dttort_programaciones("id_tipoProgramacion=" & enu_tipoProgramacion.ProgramacionOT _
                                                                         & " and [doc_documento.ot_id_equipo]=" & p_idEquipo & _
                                                                         " and desde_fh>" & capadatos.samm_datos.Idae.f_str_fechaBD(p_dat_fechaInicial) & _
                                                                         " and desde_fh<" & capadatos.samm_datos.Idae.f_str_fechaBD(p_dat_fechaInicial.AddDays(1)), "id_usuario", "id,desde_fh,duracion,id_usuario,DATEADD(MI,(duracion * 60) ,desde_fh) as final", p_str_eid)
            If tablaOrdenTrabajo.Rows.Count > 0 Then
                fechaTmp = p_dat_fechaInicial
                totalTA = 0
                ' Walks the day minute by minute (1440 steps) and counts a minute once if any
                ' entry covers it, with both ends inclusive; Exit For stops overlapping entries
                ' from being counted twice. A 09:00–14:00 entry alone covers 301 minutes, which
                ' exceeds 240, so that day counts. Cost grows as 1440 × entries per day.
                While DateDiff(DateInterval.Minute, fechaTmp, p_dat_fechaInicial.AddDays(1)) > 0
                    For Each fila_ot As DataRow In tablaOrdenTrabajo.Rows
                        If fechaTmp >= CDate(fila_ot.Item("desde_fh")) And fechaTmp <= CDate(fila_ot.Item("final")) Then
                            totalTA = totalTA + 1
                            Exit For
                        End If
                    Next fila_ot
                    fechaTmp = fechaTmp.AddMinutes(1)
                End While
                If totalTA > tiempoEstComp Then
                    total = total + 1
                End If
            End If
            p_dat_fechaInicial = p_dat_fechaInicial.AddDays(1)
        End While
        Return total
    End Function
    ''' <summary>
    ''' Returns the id of the first document subtype of type hes, or 0 when there is none.
    ''' </summary>
    Public Shared Function f_int_subtipoAlquiler(ByVal p_str_eid As String) As Integer
        Dim dtt_subtipo As DataTable = doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id_tipodocumento=" & enu_tipoDocumento.hes, , "id", p_str_eid)
        If dtt_subtipo.Rows.Count > 0 Then
            Return dtt_subtipo.Rows(0).Item("id")
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Moves one equipment within a rental by building a one-row movement table and passing it to
    ''' Equipo.f_dtt_registrarMovimientosAlquileres with movement type movimiento. The row carries
    ''' the equipment, destination branch, work order, parent equipment, reading, movement date, and
    ''' the equipment's highest hour-meter cycle id. The table that call returns is what this method
    ''' returns, and callers read its detalle column as error text.
    ''' </summary>
    Public Shared Function f_dtt_ejecutarTrasladoAlquiler(ByVal p_int_equ As Integer, ByVal p_int_sucDESTINO As Integer, ByVal p_int_ot As Integer, ByVal p_int_DOCalquiler As Integer, ByVal p_dat_fechaMovimiento As Date, ByVal p_int_idUsuario As Integer, ByVal p_dbl_horometro As Double, ByVal p_bol_movercomponentes As Boolean, ByVal p_int_equiPadre As Integer, ByVal p_str_motivo As String, ByVal p_str_uid As String, ByVal p_str_eid As String) As DataTable
        Dim dtt_dtt_datosMovimiento, dtt_error As New DataTable
        dtt_error.Columns.Add("id_equipo")
        dtt_error.Columns.Add("detalle")
        With dtt_dtt_datosMovimiento
            .Columns.Add(New DataColumn("id_ciclo", GetType(Integer)))
            .Columns.Add(New DataColumn("id_equipo", GetType(Integer)))
            .Columns.Add(New DataColumn("id_tarifa", GetType(String)))
            .Columns.Add(New DataColumn("id_sucursal", GetType(Integer)))
            .Columns.Add(New DataColumn("horometro", GetType(Double)))
            .Columns.Add(New DataColumn("ultimaLectura", GetType(Date)))
            .Columns.Add(New DataColumn("id_equipoDes", GetType(Integer)))
            .Columns.Add(New DataColumn("ot", GetType(Integer)))
            .Rows.Add(.NewRow)
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("id_equipo") = p_int_equ
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("id_tarifa") = 0
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("id_sucursal") = p_int_sucDESTINO
            ' The cycle used is the highest cycle id recorded for the equipment.
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("id_ciclo") = equ_cicloHorometro.f_dttequ_cicloHorometros("id_equipo=" & p_int_equ, , " max(id) as id", p_str_eid).Rows(0).Item("id")
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("horometro") = p_dbl_horometro
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("ultimaLectura") = p_dat_fechaMovimiento
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("ot") = p_int_ot
            .Rows(dtt_dtt_datosMovimiento.Rows.Count - 1).Item("id_equipoDes") = p_int_equiPadre
        End With
        dtt_error = (New Equipo).f_dtt_registrarMovimientosAlquileres(dtt_dtt_datosMovimiento, New doc_documento_alquiler(p_int_DOCalquiler, p_int_idUsuario), enu_tipoMovimientoALQ.movimiento, p_dat_fechaMovimiento, p_str_motivo, p_str_eid, p_str_uid, p_int_idUsuario)
        For Each Fil_resgtroEquipo As DataRow In dtt_error.Select(" detalle <>'' ")
            If Fil_resgtroEquipo.Item("detalle").GetType.Equals(GetType(DBNull)) AndAlso Not Fil_resgtroEquipo.Item("detalle") = String.Empty Then
                dtt_error.Rows.Add(dtt_error.NewRow)
                dtt_error.Rows(dtt_error.Rows.Count - 1).Item("id_equipo") = Fil_resgtroEquipo.Item("id")
                dtt_error.Rows(dtt_error.Rows.Count - 1).Item("detalle") = Fil_resgtroEquipo.Item("detalle")
            End If
        Next
        Return dtt_error
    End Function
    ''' <summary>
    ''' Validates equipment rows before a rental and returns one HTML line per problem, or "" when
    ''' all pass. A row first has its hour-meter reading checked with Equipo.f_str_horometroValido.
    ''' Only if that passes is it checked for active ALQ lines on other rentals, and the first such
    ''' rental's prefix and number are reported. Each row therefore yields at most one message.
    ''' </summary>
    Public Shared Function f_str_validaralquileres(ByVal p_dtt_equipos As DataTable, ByVal p_int_alquiler As Integer, ByVal p_str_eid As String) As String
        Dim dtt_error As New DataTable
        Dim error_msj As String = ""
        Dim aux_msg As String = ""
        Dim alquilerActivo As doc_documento_alquiler
        Dim equiposalquilados As DataTable
        Dim IDSucursales As String = Miscelanea.f_str_campoToComas(ter_sucursal.f_dttter_sucursales("paraalquiler=1", , , p_str_eid), "id", ",")
        dtt_error.Columns.Add("id_equipo", GetType(Integer))
        dtt_error.Columns.Add("detalle", GetType(String))
        For Each fila_equipo As DataRow In p_dtt_equipos.Rows
            aux_msg = Equipo.f_str_horometroValido(fila_equipo.Item("horometro"), fila_equipo.Item("id_equipo"), fila_equipo.Item("ultimaLectura"))
            If Not (aux_msg = "") Then
                With dtt_error
                    .Rows.Add(.NewRow)
                    .Rows(dtt_error.Rows.Count - 1).Item("id_equipo") = fila_equipo.Item("id_equipo")
                    .Rows(dtt_error.Rows.Count - 1).Item("detalle") = aux_msg
                End With
            Else
                ' The rental being validated is excluded, so equipment already on it does not
                ' block itself.
                equiposalquilados = equ_detalleAlquiler.f_dttequ_detalleAlquileres("active= 1 and detallealquiler_codigo='" & enu_estadosAlquiler.ALQ.ToString & "' and  [id_documento.alquiler]>0 and id_equipo=" & fila_equipo.Item("id_equipo") & " and [id_documento.alquiler] not in(" & p_int_alquiler & ")", , , p_str_eid)
                If equiposalquilados.Rows.Count > 0 Then
                    alquilerActivo = New doc_documento_alquiler(equiposalquilados.Rows(0).Item("id_documento.alquiler"), -1)
                    With dtt_error
                        .Rows.Add(.NewRow)
                        .Rows(dtt_error.Rows.Count - 1).Item("id_equipo") = fila_equipo.Item("id_equipo")
                        .Rows(dtt_error.Rows.Count - 1).Item("detalle") = " Tiene alquileres sin devolver " & alquilerActivo.a_str_prefijo & "-" & alquilerActivo.a_str_documento_alquiler
                    End With
                End If
                equiposalquilados = Nothing
            End If
            aux_msg = ""
        Next
        ' Each collected error becomes its detail text, the word equipo and the equipment serial,
        ' ending in </br>.
        For Each milfila As DataRow In dtt_error.Rows
            error_msj = error_msj & milfila.Item("detalle") & " equipo: " & (New equ_equipo(milfila.Item("id_equipo"), -1)).a_str_equipo_serial & "</br>"
        Next
        Return error_msj
    End Function
    ''' <summary>
    ''' Removes an equipment from a rental's reservation, allowed only while no trace links that
    ''' equipment to the rental; otherwise nothing changes and "equipoalquilado" is returned. When
    ''' p_bol_canOT is true, the rental's work orders for this equipment that have no active trace
    ''' of it are cancelled. Every line of the equipment on this rental is deactivated. Messages
    ''' from those steps are concatenated.
    ''' </summary>
    Public Shared Function f_str_eliminarEquipoReservado(ByVal p_int_id_equipo As Integer, ByVal p_int_alquiler As Integer, ByVal p_bol_canOT As Boolean, ByVal p_str_eid As String, ByVal p_int_usuario As Integer, ByVal p_str_uid As String) As String
        Dim str_error As String = ""
        Dim dtt_trazas As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_equipo=" & p_int_id_equipo & " and [id_documento.alquiler]=" & p_int_alquiler, , , p_str_eid)
        Dim dtt_alquilerFiltro As DataTable
        Dim dtt_reserva As DataTable

        If dtt_trazas.Rows.Count = 0 Then
            dtt_alquilerFiltro = doc_documento.f_dttdoc_documentos(" id not in(select id_documento from equ_trazabilidad where [id_documento.alquiler]=" & p_int_alquiler & " and active=1 and id_equipo=" & p_int_id_equipo & ")  and  id_documento=" & p_int_alquiler & " and id in (select id from [doc_documento.ot] where active=1 and id_equipo=" & p_int_id_equipo & ")", , , p_str_eid)

            For Each fila_reservado As DataRow In dtt_alquilerFiltro.Rows
                If p_bol_canOT Then
                    str_error = str_error & (New Documento).f_str_cambiarEstadoDocumento(New doc_documento(fila_reservado.Item("id"), p_int_usuario), Documento.f_int_estadoDocumento("CAN", enu_tipoDocumento.ot, p_str_eid), p_str_eid, p_str_uid, p_int_usuario, p_str_eid, p_str_eid, "", Date.MinValue, True, Nothing, Nothing, Nothing)
                End If
            Next
            dtt_reserva = equ_detalleAlquiler.f_dttequ_detalleAlquileres(" id_equipo=" & p_int_id_equipo & " and [id_documento.alquiler]=" & p_int_alquiler, , , p_str_eid)
            Dim obj_equ_detalleAlquiler As equ_detalleAlquiler
            For Each fil As DataRow In dtt_reserva.Rows
                obj_equ_detalleAlquiler = New equ_detalleAlquiler(fil.Item("id"), p_int_usuario)
                obj_equ_detalleAlquiler.a_bol_active = False
                str_error = str_error & obj_equ_detalleAlquiler.f_strActivar
                obj_equ_detalleAlquiler = Nothing
            Next
        Else
            str_error = "equipoalquilado"
        End If
        Return str_error
    End Function
    ''' <summary>
    ''' Updates the rental lines affected when a dispatch (salida) or return (entrada) document
    ''' p_obj_doc of rental p_int_alquiler is executed. For each item of the document, the matching
    ''' non-serialized line (id_equipo 0, same catalog, same branch as the document) has its rented
    ''' quantity and state recomputed. Each line of equipment traced on this document is then set to
    ''' rented or returned at the closing date p_dat_fechaCierre.
    ''' </summary>
    Public Shared Function f_str_EjecReservarNoserializados(ByVal p_obj_doc As doc_documento, ByVal p_int_alquiler As Integer, ByVal p_str_uid As String, ByVal p_dat_fechaCierre As Date, ByVal p_str_eid As String, ByVal p_int_usuario As Integer) As String
        Dim itemfilitro, detallealquilerFiltro, dtt_cierres, dtt_alquilerNoSerial As DataTable
        Dim detallealquiler As equ_detalleAlquiler = Nothing
        Dim int_cantidad As Double = 0
        Dim dat_fechaCierre As Date = New Date(1900, 1, 1)
        Dim str_msj As String = ""
        Dim fechadesp_filter As String
        Dim obj_doc As doc_documento
        itemfilitro = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_doc.a_int_id, , , p_str_eid)
        detallealquilerFiltro = Nothing
        ' dtt_cierres lists items of the non-cancelled, closed (fechacierre after 0) dispatch
        ' documents under the same parent as p_obj_doc, ordered by closing date. It supplies the
        ' earliest real dispatch date per catalog below.
        dtt_cierres = doc_itemDocumento.f_dttdoc_itemDocumentos(" doc_documento_id_estadotipodocumento not in (select id from doc_estadotipodocumento where estadotipodocumento_codigo  in ('CAN') and id_tipodocumento in (5,6)) and   active=1 and doc_documento_id_documento in(" & p_obj_doc.a_int_id_documento & ") and  doc_documento_id_subtipodocumento in (select id from doc_subtipodocumento where id_tipodocumento in(" & enu_tipoDocumento.salida & ")) and doc_documento_fechacierre_ff >0 ", " doc_documento_fechacierre_ff asc", " doc_documento_fechacierre_ff as fechacierre_ff,id_catalogo")
        fechadesp_filter = ""
        obj_doc = New doc_documento(p_obj_doc.a_int_id_documento, -1)
        ' The state filter uses the enu_estadoEquipo numbers: a dispatch looks at reservado (1)
        ' and alquilado (2) lines, a return at devuelto (3) lines.
        If p_obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
            fechadesp_filter = "estadoalquiler in (1,2) and "
        End If
        If p_obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.entrada Then
            fechadesp_filter = "estadoalquiler in (3) and  "
        End If
        ' Selects active lines of this rental whose equipment is traced on this document and which
        ' are linked to one of its items through alq_detallealquiler_itemdocumento.
        dtt_alquilerNoSerial = equ_detalleAlquiler.f_dttequ_detalleAlquileres(fechadesp_filter & " active=1 and [id_documento.alquiler]=" & p_int_alquiler & " and id_equipo in (select id_equipo from  equ_trazabilidad where id_documento in(" & p_obj_doc.a_int_id & ")) and id in (select detim.id_detallealquiler from  alq_detallealquiler_itemdocumento  detim inner join doc_itemdocumento item on item.id=detim.id_itemdocumento and detim.active=1 and item.active=1 and item.id_documento in (" & p_obj_doc.a_int_id & ")  ) ")
        For Each fila_itemSinSerial As DataRow In itemfilitro.Rows
            dat_fechaCierre = New Date(1900, 1, 1)
            detallealquilerFiltro = equ_detalleAlquiler.f_dttequ_detalleAlquileres("id_equipo=0 and [id_documento.alquiler]=" & p_int_alquiler & " and id_catalogo=" & fila_itemSinSerial.Item("id_catalogo") & "  and id in (select detim.id_detallealquiler from  alq_detallealquiler_itemdocumento  detim inner join doc_itemdocumento item on item.id=detim.id_itemdocumento and detim.active=1 and item.active=1 and item.id_documento in (" & p_obj_doc.a_int_id & ")  )  ", , , p_str_eid)
            If detallealquilerFiltro.Rows.Count > 0 Then
                With detallealquilerFiltro
                    .DefaultView.RowFilter = ""
                    If p_obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
                        ' For a dispatch, the new quantity is the branch balance from other
                        ' documents plus this document's executed quantity: a balance of 10 and a
                        ' dispatch of 4 give 14.
                        int_cantidad = (New doc_Alquiler).f_dbl_obtenerCantidadalquilados(Now, p_int_alquiler, fila_itemSinSerial.Item("id_catalogo"), (New doc_documento_salida(p_obj_doc.a_int_id, -1)).a_int_id_sucursal, p_obj_doc.a_int_id)
                        .DefaultView.RowFilter = " id_sucursal=" & (New doc_documento_salida(p_obj_doc.a_int_id, -1)).a_int_id_sucursal
                        ' A dispatch must find a line for its own branch; otherwise an exception
                        ' stops the process.
                        If .DefaultView.ToTable.Rows.Count = 0 Then
                            Throw New Exception("Error de LOGICA en SAMM: no hay detalles alquiler con la sucursal del despacho")
                        End If
                        detallealquiler = New equ_detalleAlquiler(.DefaultView.ToTable.Rows(0).Item("id"), p_int_usuario)

                        int_cantidad += fila_itemSinSerial.Item("cantidadEjecutado")
                        dtt_cierres.DefaultView.RowFilter = "id_catalogo =" & detallealquiler.a_int_id_catalogo.ToString
                        dtt_cierres.DefaultView.Sort = "fechacierre_ff asc "
                        If dtt_cierres.DefaultView.ToTable.Rows.Count > 0 Then
                            dat_fechaCierre = dtt_cierres.DefaultView.ToTable.Rows(0).Item("fechacierre_ff")
                        End If
                        ' The earliest closing date among closed dispatches of this catalog
                        ' replaces the line's dispatch date when it is earlier, when the line is
                        ' still reserved, or when the date is the 1900 sentinel. With no closed
                        ' dispatch, the date stays as it was.
                        If dat_fechaCierre > New Date(1900, 1, 1) Then
                            If (dat_fechaCierre < detallealquiler.a_dat_fechaDespacho_ff Or detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.reservado) Or detallealquiler.a_dat_fechaDespacho_ff = #1/1/1900# Then
                                detallealquiler.a_dat_fechaDespacho_ff = dat_fechaCierre
                            End If
                        End If
                        detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.alquilado
                        detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.ALQ.ToString
                    Else
                        ' For a return, the executed quantity is subtracted: a balance of 10 and a
                        ' return of 10 leave 0, which marks the line devuelto/DEV. Any other
                        ' result leaves the state unchanged.
                        int_cantidad = (New doc_Alquiler).f_dbl_obtenerCantidadalquilados(Now, p_int_alquiler, fila_itemSinSerial.Item("id_catalogo"), (New doc_documento_entrada(p_obj_doc.a_int_id, -1)).a_int_id_sucursal, p_obj_doc.a_int_id)
                        int_cantidad -= fila_itemSinSerial.Item("cantidadEjecutado")
                        .DefaultView.RowFilter = " id_sucursal=" & (New doc_documento_entrada(p_obj_doc.a_int_id, -1)).a_int_id_sucursal
                        If .DefaultView.ToTable.Rows.Count > 0 Then
                            detallealquiler = New equ_detalleAlquiler(.DefaultView.ToTable.Rows(0).Item("id"), p_int_usuario)
                            ' The return date only moves forward, and only when a closing date is
                            ' given and the return hangs directly under the rental.
                            If p_dat_fechaCierre > New Date(1900, 1, 1) And p_int_alquiler = p_obj_doc.a_int_id_documento Then
                                If p_dat_fechaCierre > detallealquiler.a_dat_fechaDevolucion_ff Then
                                    detallealquiler.a_dat_fechaDevolucion_ff = p_dat_fechaCierre
                                End If
                            End If
                        End If
                        If int_cantidad = 0 Then
                            detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.devuelto
                            detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.DEV.ToString
                        End If

                    End If
                    detallealquiler.a_int_cantidadAlquilada = int_cantidad
                    str_msj = detallealquiler.f_strActualizar

                End With
            End If

        Next
        For Each fil As DataRow In dtt_alquilerNoSerial.Rows
            detallealquiler = New equ_detalleAlquiler(fil.Item("id"), p_int_usuario)
            ' Traced equipment on an executed dispatch becomes ALQ from the closing date, and its
            ' open reservations on other rentals are marked duplicated through
            ' f_str_eliminarReservados.
            If p_obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
                detallealquiler.a_dat_fechaDespacho_ff = p_dat_fechaCierre
                detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.alquilado
                detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.ALQ.ToString
                str_msj = str_msj & f_str_eliminarReservados(detallealquiler.a_int_id_equipo, p_obj_doc.a_int_id, p_int_alquiler, p_int_usuario)
            End If
            ' On a return the line becomes DEV at the closing date. The exception is when the
            ' return's parent document is a dispatch: the line then goes back to RES with the
            ' sentinel return date.
            If p_obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.entrada Then
                detallealquiler.a_dat_fechaDevolucion_ff = p_dat_fechaCierre

                detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.devuelto
                detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.DEV.ToString
                If obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
                    detallealquiler.a_int_estadoalquiler = enu_estadoEquipo.reservado
                    detallealquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.RES.ToString
                    detallealquiler.a_dat_fechaDevolucion_ff = #1/1/1900#
                End If
            End If
            detallealquiler.f_strActualizar()
        Next
        Return str_msj
    End Function
    ''' <summary>
    ''' Lines of serialized equipment (equipment set, no catalog) that have been invoiced at least
    ''' once, newest last-invoice date first.
    ''' </summary>
    Public Shared Function f_dtt_facturasAlquilerEquipo(ByVal p_int_alq As Integer, ByVal p_str_eid As String) As DataTable
        Return equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechaultimafactura_fh>" & Idae.f_str_fechaBD_hora(#1/1/1900#) & " and id_catalogo=0 and id_equipo>0 and [id_documento.alquiler]=" & p_int_alq, " fechaultimafactura_fh desc", , p_str_eid)
    End Function
    ''' <summary>
    ''' Counterpart for non-serialized lines: catalog set, no equipment.
    ''' </summary>
    Public Shared Function f_dtt_facturasAlquilerNoSerializado(ByVal p_int_alq As Integer, ByVal p_str_eid As String) As DataTable
        Return equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechaultimafactura_fh>" & Idae.f_str_fechaBD_hora(#1/1/1900#) & " and id_catalogo>0 and id_equipo=0 and [id_documento.alquiler]=" & p_int_alq, " fechaultimafactura_fh desc", , p_str_eid)
    End Function
    ''' <summary>
    ''' Returns the rental lines of the parent of document p_int_doc, but only when that document is
    ''' an active entrada or salida; otherwise the table is empty.
    ''' </summary>
    Public Shared Function f_dtt_docsEnAlquiler(ByVal p_int_doc As Integer, ByVal p_str_eid As String) As DataTable
        Dim dtt_detallesAlquiler As DataTable

        dtt_detallesAlquiler = equ_detalleAlquiler.f_dttequ_detalleAlquileres(" [id_documento.alquiler] in ( select doc.id_documento from view_doc_documento doc where  doc.doc_subtipodocumento_id_tipodocumento in(" & enu_tipoDocumento.entrada & "," & enu_tipoDocumento.salida & ") and    doc.active=1 and doc.id in(" & p_int_doc & ") )", , , p_str_eid)
        Return dtt_detallesAlquiler
    End Function
    ''' <summary>
    ''' True when a branch with that id is marked paraalquiler=1.
    ''' </summary>
    Public Shared Function f_bol_sucursalParaAlquiler(ByVal p_int_suc As Integer, ByVal p_str_eid As String) As Boolean
        Return (ter_sucursal.f_dttter_sucursales("paraalquiler=1 and id=" & p_int_suc, , , p_str_eid).Rows.Count > 0)
    End Function
    ''' <summary>
    ''' Flags return dates in p_dtt (columns id and fechaDev) through a new error column:
    ''' "fechaMenorDespacho" when the return is before the line's dispatch date, "fechaMayorActual"
    ''' when it is in the future, and both joined by '-' when both apply. A date equal to the
    ''' dispatch date passes. DataColumnCollection.Add throws if the table already has an error
    ''' column, so a table can go through here only once.
    ''' </summary>
    Public Shared Function f_dtt_evaluarfechasNOserializados(ByVal p_dtt As DataTable) As DataTable
        Dim detalle As equ_detalleAlquiler = Nothing
        p_dtt.Columns.Add("error", GetType(String))
        For Each fila As DataRow In p_dtt.Rows
            fila.Item("error") = ""
            detalle = New equ_detalleAlquiler(fila.Item("id"), -1)
            If detalle.a_dat_fechaDespacho_ff > CDate(fila.Item("fechaDev")) Then
                fila.Item("error") = "fechaMenorDespacho"
            End If
            If CDate(fila.Item("fechaDev")) > Now Then
                If Not fila.Item("error") = "" Then
                    fila.Item("error") &= "-fechaMayorActual"
                Else
                    fila.Item("error") = "fechaMayorActual"
                End If
            End If
        Next
        Return p_dtt
    End Function
    ''' <summary>
    ''' Moves each component row (columns id and horometro) to the destination branch under rental
    ''' p_int_alquiler and document p_int_doc through f_dtt_ejecutarTrasladoAlquiler, with no parent
    ''' equipment and an empty motive. The component's error cell receives the detalle of the result
    ''' rows, the last one winning when several come back. The input table, with its new column, is
    ''' returned.
    ''' </summary>
    Public Shared Function f_dtt_alquilerComponentes(ByVal p_dtt_componentes As DataTable, ByVal p_int_sucDestino As Integer, ByVal p_int_terDestino As Integer, ByVal p_int_alquiler As Integer, ByVal p_int_doc As Integer, ByVal p_int_usuario As Integer, ByVal p_dat_fechaDESDEV As Date, ByVal p_bol_movComponente As Boolean, ByVal p_str_eid As String, ByVal p_str_uid As String) As DataTable
        Dim dtt_detalleAlquiler As DataTable = Nothing
        p_dtt_componentes.Columns.Add("error", GetType(String))

        For Each fila As DataRow In p_dtt_componentes.Rows
            dtt_detalleAlquiler = f_dtt_ejecutarTrasladoAlquiler(fila.Item("id"), p_int_sucDestino, p_int_doc, p_int_alquiler, p_dat_fechaDESDEV, p_int_usuario, fila.Item("horometro"), p_bol_movComponente, 0, "", p_str_uid, p_str_eid)
            If Not dtt_detalleAlquiler Is Nothing Then
                For Each fi As DataRow In dtt_detalleAlquiler.Rows
                    fila.Item("error") = fi.Item("detalle")
                Next
            End If
        Next
        Return p_dtt_componentes
    End Function
    ''' <summary>
    ''' Returns the equipment in p_str_equipos, a comma-separated id list spliced into the SQL text,
    ''' together with all their descendants. A recursive common table expression follows id_equipo
    ''' as the parent link: asking for A, whose child is B and grandchild is C, returns A, B and C
    ''' with id, id_equipo and id_sistema. Two empty columns, id_equipoDes and horometro, are added
    ''' for callers to fill.
    ''' </summary>
    Public Shared Function f_dtt_obtenerComponentes(ByVal p_str_equipos As String, ByVal p_str_conexion As String) As DataTable
        Dim dtt_componentes As DataTable = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando("WITH equiposHijos(id,id_equipo,id_sistema) AS (select id,id_equipo,id_sistema" & _
        " from equ_equipo where " & " id in (" & p_str_equipos & " ) " & _
        "  union all" & _
        " select equ_equipo.id,equ_equipo.id_equipo,equ_equipo.id_sistema" & _
        " from equ_equipo inner join equiposHijos" & _
        " on  equ_equipo.id_equipo=equiposHijos.id" & _
        " where   " & "equ_equipo.id_equipo>0 " & _
        "  )  select *" & _
        "from equiposhijos;", p_str_conexion)
        Dim dtt_datoshistorico As DataTable = Nothing
        If Not dtt_componentes Is Nothing Then
            dtt_componentes.Columns.Add("id_equipoDes")
            dtt_componentes.Columns.Add("horometro")
        End If
        Return dtt_componentes
    End Function
    ''' <summary>
    ''' Saves a caller-built non-serialized item to document p_int_idDocumento with unit value
    ''' p_dbl_valor, discount p_dbl_descuento and description p_str_mensaje, keeping its own planned
    ''' quantity: 5 × 20 gives a subtotal and total of 100. The object is changed in place (ByRef),
    ''' and its current id is stored in a_int_id_itemDocumento before the save, as the link to the
    ''' item it came from.
    ''' </summary>
    Public Shared Function f_str_insertarNOSerialADocumento(ByRef t_itemAlquiler As doc_itemDocumento, ByVal p_int_idDocumento As Integer, ByVal p_dbl_valor As Double, ByVal p_str_mensaje As String, ByVal p_dbl_descuento As Double, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_msj As String = ""
        With t_itemAlquiler
            .a_bol_afectoInventario = True
            .a_bol_costear = True
            .a_dbl_porcdto = p_dbl_descuento
            .a_dbl_valorUnitarioPlaneado = p_dbl_valor
            .a_dbl_subtotalPlaneado = (.a_dbl_valorUnitarioPlaneado * .a_dbl_cantidadPlaneado)
            .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado
            .a_str_itemDocumento = p_str_mensaje
            .a_int_id_catalogo = t_itemAlquiler.a_int_id_catalogo
            .a_int_id_documento = p_int_idDocumento
            .a_int_id_bodega = t_itemAlquiler.a_int_id_bodega
            .a_int_id_centroCosto = t_itemAlquiler.a_int_id_centroCosto
            .a_int_id_incoterm = t_itemAlquiler.a_int_id_incoterm
            .a_int_id_itemDocumento = t_itemAlquiler.a_int_id
        End With

        str_msj = Documento.f_str_guardarItemDocumento(t_itemAlquiler, True, p_str_uid, p_str_eid, p_int_idUsuario)
        Return str_msj
    End Function
    ''' <summary>
    ''' Creates tariff records for rental lines from rows with id_itemdocumento, id_detallealquiler,
    ''' id_tipotarifa, horasincluida and error. Nothing is done when any row has id_itemdocumento 0.
    ''' An item already on rental p_int_alquiler is linked and lends its description. Otherwise, if
    ''' the table has an id_catalogo column, a new item is first created on the rental from the
    ''' catalog's name and sale price. Insert messages go into each row's error column, and the same
    ''' table is returned.
    ''' </summary>
    Public Shared Function f_dtt_registrartarifas(ByVal p_dtt_items As DataTable, ByVal p_int_alquiler As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As DataTable
        Dim tarifa As alq_tarifa = Nothing
        Dim itemcotizado As doc_itemDocumento = Nothing
        Dim catalogo As cat_catalogo = Nothing
        Dim dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_alquiler, , , p_str_eid)
        If p_dtt_items.Select("id_itemdocumento=0").Length = 0 Then
            For Each filaError As DataRow In p_dtt_items.Rows
                tarifa = New alq_tarifa(p_int_usuario)
                tarifa.a_int_id_detalleAlquiler = filaError.Item("id_detallealquiler")
                tarifa.a_int_id_tipoTarifa = filaError.Item("id_tipotarifa")
                tarifa.a_dbl_horasIncluidas = filaError.Item("horasincluida")
                If dtt_items.Select("id in(" & filaError.Item("id_itemdocumento") & ")").Length > 0 Then
                    tarifa.a_int_id_itemDocumento = filaError.Item("id_itemdocumento")
                    itemcotizado = New doc_itemDocumento(filaError.Item("id_itemdocumento"), -1)
                    tarifa.a_str_tarifa = itemcotizado.a_str_itemDocumento
                Else
                    ' Without an id_catalogo column, as in the table built by f_afiliarEquipo_alq,
                    ' an id that is not among the rental's items leaves the tariff with no item or
                    ' description.
                    If filaError.Item("id_itemdocumento") > 0 And p_dtt_items.Columns.Contains("id_catalogo") Then
                        itemcotizado = New doc_itemDocumento(p_int_usuario)
                        catalogo = New cat_catalogo(filaError.Item("id_catalogo"), -1)
                        itemcotizado.a_int_id_catalogo = catalogo.a_int_id
                        itemcotizado.a_int_id_documento = p_int_alquiler
                        itemcotizado.a_str_itemDocumento = catalogo.a_str_catalogo
                        itemcotizado.a_dbl_valorUnitarioPlaneado = catalogo.a_dbl_precioVenta
                        filaError.Item("error") = itemcotizado.f_strInsertar(p_str_uid, p_str_eid)
                        tarifa.a_str_tarifa = itemcotizado.a_str_itemDocumento
                    End If
                End If
                filaError.Item("error") += tarifa.f_strInsertar(p_str_uid, p_str_eid)
            Next
        End If
        Return p_dtt_items
    End Function
    ''' <summary>
    ''' Creates or updates tariffs and their priced items for a rental from rows with id,
    ''' id_itemdocumento, id_catalogo, id_detalle, id_tipotarifa, horasincluida and
    ''' cantidadincluida. Prices come from the rental's price lists through s_calcularValorTarifa.
    ''' Messages are collected in a new error column, and the same table is returned.
    ''' </summary>
    Public Shared Function f_dtt_crearTarifas(ByVal p_dtt_item As DataTable, ByVal p_int_alquiler As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As DataTable
        Dim itemcotizado As doc_itemDocumento = Nothing
        Dim dtt_listaprecio As DataTable
        Dim catalogo As cat_catalogo_otro = Nothing
        Dim tarifa As alq_tarifa = Nothing
        Dim precio, porcdescuento As Double
        dtt_listaprecio = cat_listaPrecio.f_dtt_obtenerListasPrecioXAlquiler(p_int_alquiler)
        precio = 0
        porcdescuento = 0
        p_dtt_item.Columns.Add("error")
        ' Rows with no item yet get a new single-unit item on the rental and a new tariff pointing
        ' to it. The item is priced at the catalog's sale price unless a price-list rule changes
        ' the price or sets a discount.
        For Each dato As DataRow In p_dtt_item.Select("id_itemdocumento=0")
            precio = 0
            porcdescuento = 0
            tarifa = New alq_tarifa(p_int_usuario)
            catalogo = New cat_catalogo_otro(dato.Item("id_catalogo"), p_int_usuario)
            itemcotizado = New doc_itemDocumento(p_int_usuario)
            precio = catalogo.a_dbl_precioVenta
            Call s_calcularValorTarifa(dtt_listaprecio, dato.Item("id_catalogo"), catalogo.a_int_id_tipoCatalogo(), dato.Item("id_detalle"), precio, porcdescuento)
            itemcotizado.a_int_id_catalogo = dato.Item("id_catalogo")
            itemcotizado.a_dbl_valorUnitarioPlaneado = precio
            itemcotizado.a_dbl_porcdto = porcdescuento
            itemcotizado.a_dbl_cantidadPlaneado = 1
            itemcotizado.a_bol_active = True
            itemcotizado.a_int_id_documento = p_int_alquiler
            itemcotizado.a_str_itemDocumento = catalogo.a_str_catalogo
            dato.Item("error") = itemcotizado.f_strInsertar(p_str_uid, p_str_eid)
            tarifa.a_int_id_itemDocumento = itemcotizado.a_int_id
            tarifa.a_int_id_detalleAlquiler = dato.Item("id_detalle")
            tarifa.a_int_id_tipoTarifa = dato.Item("id_tipotarifa")
            tarifa.a_str_tarifa = itemcotizado.a_str_itemDocumento
            tarifa.a_dbl_horasIncluidas = dato.Item("horasincluida")
            tarifa.a_int_cantidadIncluida = dato.Item("cantidadincluida")
            dato.Item("error") &= tarifa.f_strInsertar(p_str_uid, p_str_eid)
        Next
        ' Rows with an existing item have its price and discount recomputed from the price lists.
        ' Passing the item's properties ByRef lets VB write the results back into the object
        ' before f_strActualizar. A row id of 0 means the tariff does not exist yet and is
        ' inserted; otherwise the existing tariff is loaded and updated.
        For Each dato As DataRow In p_dtt_item.Select("id_itemdocumento>0")
            itemcotizado = New doc_itemDocumento(dato.Item("id_itemdocumento"), p_int_usuario)
            catalogo = New cat_catalogo_otro(itemcotizado.a_int_id_catalogo, p_int_usuario)
            Call s_calcularValorTarifa(dtt_listaprecio, itemcotizado.a_int_id_catalogo, catalogo.a_int_id_tipoCatalogo(), dato.Item("id_detalle"), itemcotizado.a_dbl_valorUnitarioPlaneado, itemcotizado.a_dbl_porcdto)
            itemcotizado.f_strActualizar()
            If dato.Item("id") = 0 Then
                tarifa = New alq_tarifa(p_int_usuario)
                tarifa.a_int_id_itemDocumento = itemcotizado.a_int_id
                tarifa.a_int_id_detalleAlquiler = dato.Item("id_detalle")
                tarifa.a_int_id_tipoTarifa = dato.Item("id_tipotarifa")
                tarifa.a_str_tarifa = itemcotizado.a_str_itemDocumento
                tarifa.a_dbl_horasIncluidas = dato.Item("horasincluida")
                tarifa.a_int_cantidadIncluida = dato.Item("cantidadincluida")
                dato.Item("error") &= tarifa.f_strInsertar(p_str_uid, p_str_eid)
            Else
                tarifa = New alq_tarifa(dato.Item("id"), p_int_usuario)
                tarifa.a_int_id_itemDocumento = itemcotizado.a_int_id
                tarifa.a_int_id_detalleAlquiler = dato.Item("id_detalle")
                tarifa.a_int_id_tipoTarifa = dato.Item("id_tipotarifa")
                tarifa.a_str_tarifa = itemcotizado.a_str_itemDocumento
                tarifa.a_dbl_horasIncluidas = dato.Item("horasincluida")
                tarifa.a_int_cantidadIncluida = dato.Item("cantidadincluida")
                dato.Item("error") &= tarifa.f_strActualizar
            End If
        Next
        Return p_dtt_item
    End Function
    ''' <summary>
    ''' True when the document's parent is of type hes.
    ''' </summary>
    Public Shared Function f_bol_docHijoALQ(ByVal p_obj_documento As capadatos.samm_datos.doc_documento) As Boolean
        Return (New doc_documento(p_obj_documento.a_int_id_documento, -1)).a_int_id_tipodocumento = enu_tipoDocumento.hes
    End Function
    ''' <summary>
    ''' True when the parent of document p_int_doc is a rental whose client is the equipment's
    ''' current owner (id_tercero).
    ''' </summary>
    Public Function f_bol_equipoEstaAlquiler(ByVal p_int_id_equipo As Integer, ByVal p_int_doc As Integer) As Boolean
        Dim dtt_docAlq As DataTable = doc_documento_alquiler.f_dttdoc_documento_alquileres(" id in(select id_documento from doc_documento where id=" & p_int_doc & ") and doc_documento_alquiler_id_tercero_cliente in(select id_tercero from equ_equipo where id=" & p_int_id_equipo & ")")
        Return (dtt_docAlq.Rows.Count > 0)
    End Function
    ''' <summary>
    ''' True only when document p_int_doc is active, has a parent, and an active trace exists for
    ''' that document with the parent as its rental.
    ''' </summary>
    Public Function f_bol_registroTraza(ByVal p_int_doc As Integer) As Boolean
        Dim bol_registro As Boolean = False

        Dim dtt_docAlq As DataTable = doc_documento.f_dttdoc_documentos(" active = 1 and id = " & p_int_doc & " ", , "id,active,id_documento")
        If dtt_docAlq.Rows.Count > 0 Then
            If Not CInt(dtt_docAlq.Rows(0).Item("id_documento")) = 0 Then
                Dim int_documento As Integer = dtt_docAlq.Rows(0).Item("id_documento")
                Dim dttDocumento As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("active = 1 and id_documento=" & p_int_doc & " and  [id_documento.alquiler] = " & int_documento & " ")
                If dttDocumento.Rows.Count > 0 Then
                    bol_registro = True
                End If
            End If
        End If
        Return bol_registro
    End Function
    ''' <summary>
    ''' Returns a rental in which the equipment has an odd number of active traces, or 0. Traces are
    ''' grouped per rental and kept when the count modulo 2 is 1, so 1 or 3 traces qualify and 2 do
    ''' not. The rental id is read from the first active line of any qualifying rental.
    ''' </summary>
    Public Function f_int_obtenerAlquilerActualEquipo(ByVal p_int_id_equipo As Integer) As Integer
        Dim dtt_trazas As DataTable
        Dim int_alquiler As Integer = 0
        dtt_trazas = equ_detalleAlquiler.f_dttequ_detalleAlquileres("active=1 and  [id_documento.alquiler] in (select [id_documento.alquiler] from equ_trazabilidad where active=1 and [id_documento.alquiler] >0  and id_equipo=" & p_int_id_equipo & " group by [id_documento.alquiler],id_equipo  " _
                                          & " having count([id_documento.alquiler])%2=1) ")
        If dtt_trazas.Rows.Count > 0 Then
            int_alquiler = dtt_trazas.Rows(0).Item("id_documento.alquiler")
        End If
        Return int_alquiler
    End Function
    ''' <summary>
    ''' Builds a contract from a rental by passing its name, code, number, dates, notes and parties
    ''' to Contrato.f_str_crearContrato, with document type contrato and the rental as parent.
    ''' p_int_contrato is passed through ByRef.
    ''' </summary>
    Public Function f_str_crearContrato(ByRef p_int_contrato As Integer, ByVal p_int_alquiler As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim obj_docAlquiler As New doc_documento_alquiler(p_int_alquiler, p_int_usuario)
        Dim obj_contrato As New Contrato
        Return obj_contrato.f_str_crearContrato(p_int_contrato, _
                                           obj_docAlquiler.a_str_documento_alquiler, _
                                           obj_docAlquiler.a_str_documento_codigo, obj_docAlquiler.a_int_documento_numero, obj_docAlquiler.a_dat_fecha_fh, obj_docAlquiler.a_dat_fechaSugerida_fh, _
                                           obj_docAlquiler.a_str_observaciones, 0, obj_docAlquiler.a_int_id_tercero_cliente, _
                                           obj_docAlquiler.a_int_id_tercero_proveedor, enu_tipoDocumento.contrato, 0, _
                                           obj_docAlquiler.a_int_id, 0, 0, p_int_usuario, p_str_eid, p_str_uid)
    End Function
    ''' <summary>
    ''' Enumerador de estados fisicos del equipo
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enu_estadoEquipo
        ''' <summary>
        ''' These numbers appear literally in SQL filters in f_str_EjecReservarNoserializados
        ''' (estadoalquiler in (1,2) and in (3)), so renumbering them changes those queries.
        ''' </summary>
        noPresente = 0
        reservado = 1
        alquilado = 2
        devuelto = 3
        ''' <summary>
        ''' Set on reservations held by other rentals when the equipment is dispatched on a rental;
        ''' see f_str_eliminarReservados.
        ''' </summary>
        duplicado = 4
    End Enum 'fin del enumerador estadosEquipo
    ''' <summary>
    ''' Funcion que retornar la cantidad asignada a una sucursal de determinadao elemento NO serial
    ''' </summary>
    ''' <param name="p_dat_fecha"></param>
    ''' <param name="p_int_alquiler"></param>
    ''' <param name="p_int_catalogo"></param>
    ''' <param name="p_int_sucursal"></param>
    ''' <param name="p_int_docactual"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function f_dbl_obtenerCantidadalquilados(ByVal p_dat_fecha As Date, ByVal p_int_alquiler As Integer, ByVal p_int_catalogo As Integer, ByVal p_int_sucursal As Integer, ByVal p_int_docactual As Integer) As Double
        ' Adds up, for one non-serialized catalog and one branch, the quantity out on a rental. It
        ' uses items of the rental's non-cancelled dispatch and return documents other than
        ' p_int_docactual, in closing-date order. A dispatch at the branch normally adds its
        ' executed quantity minus norecibido, which is the quantity on an item of the same catalog
        ' in a document hanging under that dispatch. A return at the branch subtracts its executed
        ' quantity. For example, a dispatch of 10 with 2 in a sub-document and a return of 3 give
        ' 10 − 2 − 3 = 5.
        Dim dtt_cantidad As DataTable
        ' The running total is an Integer, so each Double quantity is rounded to a whole number
        ' when assigned, even though the function returns Double.
        Dim d_tot_cantidad As Integer = 0
        Dim d_docEntrada As doc_documento_entrada = Nothing
        Dim d_docSalida As doc_documento_salida = Nothing
        Dim recalcularSaldo As Boolean
        dtt_cantidad = doc_itemDocumento.f_dttdoc_itemDocumentos(" id_documento not in(" & p_int_docactual & ") and   doc_documento_id_documento=" & p_int_alquiler & " AND doc_documento_id_subtipoDocumento in (select id from doc_subtipoDocumento where id_tipodocumento in (" & enu_tipoDocumento.entrada & "," & enu_tipoDocumento.salida & ")) and id_catalogo=" & p_int_catalogo & " AND doc_documento_id_estadoTipoDocumento not in (SELECT id FROM doc_estadoTipoDocumento where estadoTipoDocumento_codigo='CAN')", _
                                      " doc_documento_fechaCierre_ff ", "id,id_catalogo,cantidadEjecutado,doc_documento_id_SubtipoDocumento as id_subtipo ,id_documento,isnull((select top 1 itemno.cantidadejecutado from doc_itemdocumento itemno inner join doc_documento docno on docno .id=itemno.id_documento and docno.id_documento =view_doc_itemdocumento.id_documento and itemno.active=1 and itemno.id_documento not in( " _
                                                                        & p_int_docactual & ") and itemno.id_catalogo =" & p_int_catalogo & " and docno.id_estadoTipoDocumento not in (select id from doc_estadoTipoDocumento where estadoTipoDocumento_codigo = 'CAN')),0) as norecibido,isnull((select top 1 docno.id from doc_itemdocumento itemno inner join doc_documento docno on docno .id=itemno.id_documento and docno.id_documento =view_doc_itemdocumento.id_documento and itemno.id_documento not in( " _
                                                                        & p_int_docactual & ") and  itemno.active=1 and itemno.id_catalogo =" & p_int_catalogo & " and docno.id_estadoTipoDocumento not in (select id from doc_estadoTipoDocumento where estadoTipoDocumento_codigo = 'CAN')),0)  as id_docnorecibido")
        For Each Row_cantidadItem As DataRow In dtt_cantidad.Rows
            Dim t_subtipo As doc_subtipoDocumento = New doc_subtipoDocumento(Row_cantidadItem.Item("id_subtipo"), 0)
            If t_subtipo.a_int_id_tipoDocumento = enu_tipoDocumento.salida Then
                d_docSalida = New doc_documento_salida(Row_cantidadItem.Item("id_documento"), 1)
                If d_docSalida.a_int_id_sucursal = p_int_sucursal Then
                    Dim t_docHijo As New doc_documento(Row_cantidadItem.Item("id_docnorecibido"), 1)
                    Dim t_subtipoHijo As doc_subtipoDocumento = New doc_subtipoDocumento(t_docHijo.a_int_id_subtipoDocumento, 1)
                    ' When the sub-document is a return (recalcularSaldo), a zero norecibido adds
                    ' the whole dispatched quantity, and a non-zero one sets the running total to
                    ' the dispatched quantity minus norecibido.
                    recalcularSaldo = t_subtipoHijo.a_int_id_tipoDocumento = enu_tipoDocumento.entrada And Documento.f_int_estadoDocumento("CAN", enu_tipoDocumento.entrada, "01")
                    If recalcularSaldo Then
                        If Not Row_cantidadItem.Item("norecibido") = 0 Then
                            d_tot_cantidad = Row_cantidadItem.Item("cantidadEjecutado") - Row_cantidadItem.Item("norecibido")
                        Else
                            d_tot_cantidad += Row_cantidadItem.Item("cantidadEjecutado") - 0
                        End If
                    Else
                        d_tot_cantidad += Row_cantidadItem.Item("cantidadEjecutado") - Row_cantidadItem.Item("norecibido")
                    End If
                End If
            End If
            If t_subtipo.a_int_id_tipoDocumento = enu_tipoDocumento.entrada Then
                d_docEntrada = New doc_documento_entrada(Row_cantidadItem.Item("id_documento"), 1)
                If d_docEntrada.a_int_id_sucursal = p_int_sucursal Then
                    d_tot_cantidad = d_tot_cantidad - Row_cantidadItem.Item("cantidadEjecutado")
                End If
            End If
        Next
        Return d_tot_cantidad
    End Function
    ''' <summary>
    ''' Bills hour-metered usage for one rental line. Hours used are the typed reading minus the
    ''' reading at p_dat_fechaIni minus stand-by, returned in p_dbl_horas: 1250 − 1150 − 20 = 80.
    ''' With no tariff for this item and line, the amount is 0. With 0 included hours, every hour is
    ''' charged. Above the included hours, f_dbl_calcularValorHorasExtra applies. Otherwise the
    ''' included hours are charged as a minimum: at rate 50 with 100 included, 80 hours gives 5000.
    ''' </summary>
    Public Function f_dbl_calcularValorHorasIncluida(ByVal p_int_idequipo As Integer, ByVal p_dbl_valor As Double, ByVal p_int_idItemDocumento As Integer, ByVal p_dbl_horometroDigitado As Double, ByVal p_dbl_standBy As Double, ByVal p_dat_fechaIni As Date, ByVal p_int_detalleAlquiler As Integer, ByRef p_dbl_valorAdcional As Double, ByRef p_int_catalogoHorasExtra As Integer, ByRef p_dbl_horasIncluidas As Double, ByRef p_dbl_horas As Double) As Double
        Dim dtt_tarifa As DataTable
        Dim val_totalHoras As Double = 0
        Dim val_horas As Double

        val_horas = p_dbl_horometroDigitado - Equipo.f_dbl_horometroEnFecha(p_int_idequipo, p_dat_fechaIni)
        val_horas = val_horas - p_dbl_standBy
        p_dbl_horas = val_horas
        dtt_tarifa = alq_tarifa.f_dttalq_tarifas("id_itemDocumento=" & p_int_idItemDocumento & " AND id_detalleAlquiler=" & p_int_detalleAlquiler, , "horasIncluidas,id")
        If dtt_tarifa.Rows.Count > 0 Then
            p_dbl_horasIncluidas = dtt_tarifa.Rows(0).Item("horasIncluidas")
            If p_dbl_horasIncluidas = 0 Then
                val_totalHoras = p_dbl_valor * val_horas
            ElseIf val_horas > p_dbl_horasIncluidas Then
                val_totalHoras = Me.f_dbl_calcularValorHorasExtra(p_int_detalleAlquiler, p_dbl_valor, val_horas, p_dbl_horasIncluidas, p_int_catalogoHorasExtra, p_dbl_valorAdcional)

            Else
                val_totalHoras = p_dbl_valor * p_dbl_horasIncluidas
            End If
        End If
        Return val_totalHoras
    End Function

    ''' <summary>
    ''' Prices usage above the included hours. If the line has an extra-period tariff whose catalog
    ''' is billed in hours, included hours are charged at p_dbl_valor and the excess at that
    ''' tariff's item value, which is returned in p_dbl_valorAdicional along with the tariff id in
    ''' p_int_catalogoHorasExtras: 50 × 100 + 70 × 20 = 6400 for 120 hours. Without such a tariff,
    ''' all hours are charged at the base rate: 120 × 50 = 6000.
    ''' </summary>
    Public Function f_dbl_calcularValorHorasExtra(ByVal p_int_detalleAlquiler As Integer, ByVal p_dbl_valor As Double, ByVal p_dbl_horas As Double, ByVal p_dbl_horasIncluidas As Double, ByRef p_int_catalogoHorasExtras As Integer, ByRef p_dbl_valorAdicional As Double) As Double
        Dim val_total As Double = 0
        Dim dtt_tarifa As DataTable
        dtt_tarifa = alq_tarifa.f_dttalq_tarifas("id_detalleAlquiler=" & p_int_detalleAlquiler & " AND id_tipoTarifa=" & enu_tipotarifa.PeriodoExtra & " AND doc_itemDocumento_id_catalogo in (select id from [cat_catalogo.otro] where periodoAlquiler=" & enu_periodoAlquiler.Horas & ")", , "id,horasIncluidas, doc_itemDocumento_valorUnitarioPlaneado as valor")
        If dtt_tarifa.Rows.Count > 0 Then
            p_dbl_valorAdicional = dtt_tarifa.Rows(0).Item("valor")
            p_int_catalogoHorasExtras = dtt_tarifa.Rows(0).Item("id")
            val_total = (p_dbl_valor * p_dbl_horasIncluidas) + (p_dbl_valorAdicional * (p_dbl_horas - p_dbl_horasIncluidas))
        Else
            val_total = p_dbl_valor * p_dbl_horas
        End If
        Return val_total
    End Function
    ''' <summary>
    ''' Applies the first matching price-list rule for a catalog on a rental line. A specific price
    ''' for this catalog and line replaces p_dbl_valor; failing that, a discount for the catalog's
    ''' type sets p_dbl_descuento; failing that, a global discount does. Only one rule applies, and
    ''' anything it does not set is left untouched. With no specific price, a type discount of 10
    ''' and a global discount of 5, the discount becomes 10 and the price is unchanged.
    ''' </summary>
    Private Shared Sub s_calcularValorTarifa(ByVal p_dtt_listaprecio As DataTable, ByVal p_int_catalogo As Integer, ByVal p_int_tipoCatalogo As Integer, ByVal p_int_detalleAlquiler As Integer, ByRef p_dbl_valor As Double, ByRef p_dbl_descuento As Double)
        If p_dtt_listaprecio.Select("tarifa=" & p_int_catalogo & " and id_detalle=" & p_int_detalleAlquiler).Length > 0 Then
            p_dbl_valor = p_dtt_listaprecio.Select("tarifa=" & p_int_catalogo & " and id_detalle=" & p_int_detalleAlquiler).GetValue(0)("precio")
        ElseIf p_dtt_listaprecio.Select("porcdescuentoTipo>0 and id_tipocatalogo=" & p_int_tipoCatalogo & " and id_detalle=" & p_int_detalleAlquiler).Length > 0 Then
            p_dbl_descuento = p_dtt_listaprecio.Select("porcdescuentoTipo>0 and  id_tipocatalogo=" & p_int_tipoCatalogo & " and id_detalle=" & p_int_detalleAlquiler).GetValue(0)("porcdescuentoTipo")
        ElseIf p_dtt_listaprecio.Select("descuentoglobal>0 and  id_detalle=" & p_int_detalleAlquiler).Length > 0 Then
            p_dbl_descuento = p_dtt_listaprecio.Select("descuentoglobal>0 and  id_detalle=" & p_int_detalleAlquiler).GetValue(0)("descuentoglobal")
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the non-serialized rental lines affected by the cancelled document
    ''' p_obj_docCancelado, using the remaining closed ('CER') sibling documents of the same rental.
    ''' Each line's quantity is the sum of its catalog's executed dispatches minus its returns,
    ''' floored at 0: dispatches of 5 and 3 and a return of 2 give 6. The state follows that
    ''' quantity and the type of the first row after sorting by closing date descending. A quantity
    ''' of 0 after a return gives DEV, a positive quantity gives ALQ, and anything else, including
    ''' having no closed documents, gives RES.
    ''' </summary>
    Public Shared Function f_str_ajustarItemscancelados(ByVal p_obj_docCancelado As doc_documento, ByVal p_int_usuario As Integer) As String
        Dim dtt_equipos As DataTable
        Dim dtt_itemajustarSerial As DataTable
        Dim obj_ajsutedetalle As equ_detalleAlquiler
        Dim str_mensaje As String = ""
        ' Lines are selected when either their own catalog or their equipment's catalog appears
        ' among the cancelled document's items, but only those with id_catalogo > 0 are adjusted
        ' below.
        dtt_equipos = equ_detalleAlquiler.f_dttequ_detalleAlquileres("  active=1 and (id_catalogo in (select  id_catalogo  from doc_itemdocumento where active=1 and id_catalogo>0 and id_documento=" & p_obj_docCancelado.a_int_id & ") or [equ_equipo_id_catalogo.equipo] in (select  id_catalogo  from doc_itemdocumento where active=1 and id_catalogo>0 and id_documento=" & p_obj_docCancelado.a_int_id & ")  ) and [id_documento.alquiler]=" & p_obj_docCancelado.a_int_id_documento, , "id,id_catalogo,id_equipo,[equ_equipo_id_catalogo.equipo] as id_catalogo_equipo,cantidadalquilada")
        obj_ajsutedetalle = Nothing
        dtt_itemajustarSerial = doc_itemDocumento.f_dttdoc_itemDocumentos(" doc_documento_id_estadotipodocumento in( select id from doc_estadotipodocumento where active=1 and estadotipodocumento_codigo in('CER') ) and  id_documento not in(" & p_obj_docCancelado.a_int_id & ") and doc_documento_id_documento in(" & p_obj_docCancelado.a_int_id_documento & ") and id_catalogo in(select id_catalogo from equ_detallealquiler where active=1 and [id_documento.alquiler]=" & p_obj_docCancelado.a_int_id_documento & ")", , "id,cantidadejecutado,id_catalogo,id_documento,(select id_tipodocumento from doc_subtipodocumento where active=1 and id= doc_documento_id_subtipodocumento) as id_tipodocumento,doc_documento_fechacierre_ff as 'cierre'")
        For Each fila As DataRow In dtt_equipos.Select("id_catalogo>0")
            obj_ajsutedetalle = New equ_detalleAlquiler(fila.Item("id"), p_int_usuario)
            obj_ajsutedetalle.a_int_cantidadAlquilada = 0
            For Each fil As DataRow In dtt_itemajustarSerial.Select("id_catalogo=" & fila.Item("id_catalogo"))
                If fil.Item("id_tipodocumento") = enu_tipoDocumento.entrada Then
                    obj_ajsutedetalle.a_int_cantidadAlquilada = obj_ajsutedetalle.a_int_cantidadAlquilada - fil.Item("cantidadejecutado")
                End If
                If fil.Item("id_tipodocumento") = enu_tipoDocumento.salida Then
                    obj_ajsutedetalle.a_int_cantidadAlquilada = obj_ajsutedetalle.a_int_cantidadAlquilada + fil.Item("cantidadejecutado")
                End If
            Next
            If obj_ajsutedetalle.a_int_cantidadAlquilada = 0 Or obj_ajsutedetalle.a_int_cantidadAlquilada < 0 Then
                obj_ajsutedetalle.a_int_cantidadAlquilada = 0
            End If
            dtt_itemajustarSerial.DefaultView.Sort = "cierre desc "
            If dtt_itemajustarSerial.Rows.Count > 0 Then
                If obj_ajsutedetalle.a_int_cantidadAlquilada = 0 And dtt_itemajustarSerial.DefaultView.ToTable.Rows(0).Item("id_tipodocumento") = enu_tipoDocumento.entrada Then
                    obj_ajsutedetalle.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.DEV.ToString
                    obj_ajsutedetalle.a_int_estadoalquiler = enu_estadoEquipo.devuelto
                ElseIf obj_ajsutedetalle.a_int_cantidadAlquilada > 0 And dtt_itemajustarSerial.DefaultView.ToTable.Rows(0).Item("id_tipodocumento") = enu_tipoDocumento.entrada Then
                    obj_ajsutedetalle.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.ALQ.ToString
                    obj_ajsutedetalle.a_int_estadoalquiler = enu_estadoEquipo.alquilado
                ElseIf obj_ajsutedetalle.a_int_cantidadAlquilada > 0 And dtt_itemajustarSerial.DefaultView.ToTable.Rows(0).Item("id_tipodocumento") = enu_tipoDocumento.salida Then
                    obj_ajsutedetalle.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.ALQ.ToString
                    obj_ajsutedetalle.a_int_estadoalquiler = enu_estadoEquipo.alquilado

                Else
                    obj_ajsutedetalle.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.RES.ToString
                    obj_ajsutedetalle.a_int_estadoalquiler = enu_estadoEquipo.reservado
                End If
            Else
                obj_ajsutedetalle.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.RES.ToString
                obj_ajsutedetalle.a_int_estadoalquiler = enu_estadoEquipo.reservado
            End If
            str_mensaje = str_mensaje & obj_ajsutedetalle.f_strActualizar
        Next
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Marks as duplicated (state duplicado, code PER) every active reservation of the equipment on
    ''' rentals other than p_int_alquiler. Each line's text gets an arrow, the PER label, and the
    ''' prefix-number of document p_int_doc followed by the rental's prefix-number in parentheses.
    ''' </summary>
    Public Shared Function f_str_eliminarReservados(ByVal p_int_equipo As Integer, ByVal p_int_doc As Integer, ByVal p_int_alquiler As Integer, ByVal p_int_usuario As Integer) As String
        Dim dtt_reservas As DataTable
        Dim doc_cancelacion As doc_documento
        Dim str_msj As String = ""
        Dim detalleAlquiler As equ_detalleAlquiler
        Dim doc_alquilerPadre As doc_documento
        doc_cancelacion = New doc_documento(p_int_doc, p_int_usuario)
        doc_alquilerPadre = New doc_documento(p_int_alquiler, p_int_usuario)
        dtt_reservas = equ_detalleAlquiler.f_dttequ_detalleAlquileres(" estadoalquiler in (" & enu_estadoEquipo.reservado & ") and  id_equipo=" & p_int_equipo & " and active=1 and [id_documento.alquiler] not in (" & p_int_alquiler & ")")
        For Each rowReserva As DataRow In dtt_reservas.Rows

            detalleAlquiler = New equ_detalleAlquiler(rowReserva.Item("id"), p_int_usuario)
            detalleAlquiler.a_int_estadoalquiler = enu_estadoEquipo.duplicado
            detalleAlquiler.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.PER.ToString
            detalleAlquiler.a_str_detalleAlquiler &= " ---> " & Aplicacion.f_str_textoRecurso("res_etiquetas_alq", enu_estadosAlquiler.PER.ToString.ToLower) & ": " & doc_cancelacion.a_str_prefijo & "-" & doc_cancelacion.a_int_documento_numero & "(" & doc_alquilerPadre.a_str_prefijo & "-" & doc_alquilerPadre.a_int_documento_numero & ")"
            str_msj = str_msj & detalleAlquiler.f_strActualizar
        Next
        Return str_msj
    End Function
    ''' <summary>
    ''' Checks document p_int_doc against rentals billed by expired month (mesvencido=1). It looks
    ''' for lines linked to the document's items whose last invoice is on or after
    ''' p_dat_fechacierre. When any exist, their rental prefix-number and invoice date are written
    ''' as a closed comment on the document, and the "nomovalq" message is returned; if the comment
    ''' cannot be saved, an exception carries its error. With no such lines, "" is returned.
    ''' </summary>
    Public Shared Function f_str_puedecerrarDOCALQ(ByVal p_int_doc As Integer, ByVal p_int_docALQ As Integer, ByVal p_dat_fechacierre As Date, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim dt_movEfectuados As DataTable
        Dim obj_comentario As doc_documentoComentario
        Dim str_msj As String = ""
        dt_movEfectuados = equ_detalleAlquiler.f_dttequ_detalleAlquileres("[doc_documento.alquiler_mesvencido]=1 and id in (select det.id_detallealquiler from view_alq_detallealquiler_itemdocumento  det where det.active=1 and doc_itemdocumento_id_documento in (" & p_int_doc & ") ) and  " & Idae.f_str_fechaBD_hora(p_dat_fechacierre) & "<=fechaultimafactura_fh and active=1 and [id_documento.alquiler] in (" & p_int_docALQ & ") ")

        obj_comentario = New doc_documentoComentario(p_int_usuario)

        If dt_movEfectuados.Rows.Count > 0 Then
            For Each rowValida As DataRow In dt_movEfectuados.Rows
                str_msj = str_msj & rowValida.Item("doc_documento_alquiler_prefijo") & "-" & rowValida.Item("doc_documento_alquiler_documento_numero") & " (" & rowValida.Item("fechaultimafactura_fh") & ") </br>"
            Next
        End If
        If str_msj <> "" Then
            'generar comentario cerrar
            With obj_comentario
                .a_int_id_usuarioOriginal = p_int_usuario
                .a_dat_fechaOriginal = DateTime.Now
                .a_int_id_documento = p_int_doc
                .a_int_id_tarea = 0
                .a_int_id_contacto = 0
                .a_int_id_usuario = p_int_usuario
                .a_bol_cerrada = True
                .a_dat_fechaRecordar_fh = p_dat_fechacierre
                .a_bol_recordar = False
                .a_str_documentoComentario = Aplicacion.f_str_textoRecurso("res_etiquetas_alq", "cierremovalq")
                .a_str_comentario = Aplicacion.f_str_textoRecurso("res_mensajes", "movfechacorte") & " " & str_msj
                str_msj = .f_strInsertar(p_str_uid, p_str_eid)
                If str_msj = "" Then
                    str_msj = Aplicacion.f_str_textoRecurso("res_mensajes", "nomovalq")
                Else
                    Throw New Exception(str_msj)
                End If
            End With

        End If

        Return str_msj
    End Function
    ''' <summary>
    ''' Historical counterpart of f_dbl_obtenerCantidadalquilados. Only active items of documents
    ''' closed on or before p_dat_fecha count, and when the sub-document is a return, the whole
    ''' dispatched quantity is added. Here the norecibido subqueries apply no document-state filter.
    ''' </summary>
    Public Function f_dbl_obtenerSaldohistorico(ByVal p_dat_fecha As Date, ByVal p_int_alquiler As Integer, ByVal p_int_catalogo As Integer, ByVal p_int_sucursal As Integer, ByVal p_int_docactual As Integer) As Double
        Dim dtt_cantidad As DataTable
        Dim d_tot_cantidad As Integer = 0
        Dim d_docEntrada As doc_documento_entrada = Nothing
        Dim d_docSalida As doc_documento_salida = Nothing
        Dim recalcularSaldo As Boolean
        dtt_cantidad = doc_itemDocumento.f_dttdoc_itemDocumentos(" doc_documento_fechacierre_ff<=" & Idae.f_str_fechaBD_hora(p_dat_fecha) & _
                                                                 " and active=1 and   id_documento not in(" & p_int_docactual & ") and   doc_documento_id_documento=" & p_int_alquiler & " AND doc_documento_id_subtipoDocumento in (select id from doc_subtipoDocumento where id_tipodocumento in (" & enu_tipoDocumento.entrada & "," & enu_tipoDocumento.salida & ")) and id_catalogo=" & p_int_catalogo & " AND doc_documento_id_estadoTipoDocumento not in (SELECT id FROM doc_estadoTipoDocumento where estadoTipoDocumento_codigo='CAN')", _
                                      " doc_documento_fechaCierre_ff ", "id,id_catalogo,cantidadEjecutado,doc_documento_id_SubtipoDocumento as id_subtipo ,id_documento,isnull((select top 1 itemno.cantidadejecutado from doc_itemdocumento itemno inner join doc_documento docno on docno .id=itemno.id_documento and docno.id_documento =view_doc_itemdocumento.id_documento and itemno.active=1 and itemno.id_documento not in( " _
                                                                        & p_int_docactual & ") and itemno.id_catalogo =" & p_int_catalogo & " ),0) as norecibido,isnull((select top 1 docno.id from doc_itemdocumento itemno inner join doc_documento docno on docno .id=itemno.id_documento and docno.id_documento =view_doc_itemdocumento.id_documento and itemno.id_documento not in( " _
                                                                        & p_int_docactual & ") and  itemno.active=1 and itemno.id_catalogo =" & p_int_catalogo & " ),0)  as id_docnorecibido")
        For Each Row_cantidadItem As DataRow In dtt_cantidad.Rows
            Dim t_subtipo As doc_subtipoDocumento = New doc_subtipoDocumento(Row_cantidadItem.Item("id_subtipo"), 0)
            If t_subtipo.a_int_id_tipoDocumento = enu_tipoDocumento.salida Then
                d_docSalida = New doc_documento_salida(Row_cantidadItem.Item("id_documento"), 1)
                If d_docSalida.a_int_id_sucursal = p_int_sucursal Then
                    Dim t_docHijo As New doc_documento(Row_cantidadItem.Item("id_docnorecibido"), 1)
                    Dim t_subtipoHijo As doc_subtipoDocumento = New doc_subtipoDocumento(t_docHijo.a_int_id_subtipoDocumento, 1)
                    recalcularSaldo = t_subtipoHijo.a_int_id_tipoDocumento = enu_tipoDocumento.entrada And Documento.f_int_estadoDocumento("CAN", enu_tipoDocumento.entrada, "01")
                    If recalcularSaldo Then
                        d_tot_cantidad += Row_cantidadItem.Item("cantidadEjecutado") - 0
                    Else
                        d_tot_cantidad += Row_cantidadItem.Item("cantidadEjecutado") - Row_cantidadItem.Item("norecibido")
                    End If
                End If
            End If
            If t_subtipo.a_int_id_tipoDocumento = enu_tipoDocumento.entrada Then
                d_docEntrada = New doc_documento_entrada(Row_cantidadItem.Item("id_documento"), 1)
                If d_docEntrada.a_int_id_sucursal = p_int_sucursal Then
                    d_tot_cantidad = d_tot_cantidad - Row_cantidadItem.Item("cantidadEjecutado")
                End If
            End If
        Next
        Return d_tot_cantidad
    End Function
    ''' <summary>
    ''' Looks for active child documents of the rental, of the subtypes listed in the general
    ''' parameter subtipoPreliquidacionCliente, dated on or after p_dat_fechacierre. When any exist,
    ''' they are written as a closed comment on document p_int_doc, and the "nomovalq" message is
    ''' returned prefixed with "val_"; otherwise "" is returned.
    ''' </summary>
    Public Shared Function f_str_puedecerrarDOCOCALQ(ByVal p_int_doc As Integer, ByVal p_int_docALQ As Integer, ByVal p_dat_fechacierre As Date, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim dt_item As DataTable
        Dim obj_comentario As doc_documentoComentario
        Dim str_msj As String = ""
        ' The parameter value is placed as-is inside an in(...) list, so it must be a
        ' comma-separated list of subtype ids.
        Dim str_subtipoOT As String = Aplicacion.f_str_parametroGeneral(enu_config.subtipoPreliquidacionCliente.ToString, "ots", p_str_eid)
        dt_item = doc_documento.f_dttdoc_documentos("fecha_fh>=" & Idae.f_str_fechaBD_hora(p_dat_fechacierre) & " and id_documento in(" & p_int_docALQ & ") and active=1 and id_subtipodocumento in(" & str_subtipoOT & ") ", , , p_str_eid)
        obj_comentario = New doc_documentoComentario(p_int_usuario)
        If dt_item.Rows.Count > 0 Then
            For Each rowValida As DataRow In dt_item.Rows
                str_msj = str_msj & rowValida.Item("doc_documento_padre_prefijo") & "-" & rowValida.Item("doc_documento_padre_documento_numero") & " (" & rowValida.Item("fecha_fh") & ") </br>"
            Next
        End If
        If str_msj <> "" Then
            'generar comentario cerrar
            With obj_comentario
                .a_int_id_usuarioOriginal = p_int_usuario
                .a_dat_fechaOriginal = DateTime.Now
                .a_int_id_documento = p_int_doc
                .a_int_id_tarea = 0
                .a_int_id_contacto = 0
                .a_int_id_usuario = p_int_usuario
                .a_bol_cerrada = True
                .a_dat_fechaRecordar_fh = p_dat_fechacierre
                .a_bol_recordar = False
                .a_str_documentoComentario = Aplicacion.f_str_textoRecurso("res_etiquetas_alq", "cierremovalq")
                .a_str_comentario = Aplicacion.f_str_textoRecurso("res_mensajes", "movfechacorte") & " " & str_msj
                .f_strInsertar(p_str_uid, p_str_eid)
                str_msj = "val_" & Aplicacion.f_str_textoRecurso("res_mensajes", "nomovalq")

            End With

        End If

        Return str_msj
    End Function
    ''' <summary>
    ''' Finds the rental a document belongs to by walking up at most two parent levels. A
    ''' salidaAlquiler, reserva, salida, entradaAlquiler or acta whose parent is of type hes belongs
    ''' to that parent; this test is tried first. An entradaAlquiler whose grandparent is of type
    ''' hes, such as a return filed under a dispatch, belongs to the grandparent. The id goes to
    ''' p_int_idAlquiler (0 when none is found), and the result says whether one was found.
    ''' </summary>
    Public Shared Function f_bol_perteneceAUnAlquiler(ByVal p_int_idDocumento As Integer, ByRef p_int_idAlquiler As Integer) As Boolean
        Dim bol_resultado As Boolean
        Dim doc_pasado As New doc_documento(p_int_idDocumento, -1)
        Dim doc_hijo As New doc_documento(doc_pasado.a_int_id_documento, -1)
        Dim doc_abuelo As New doc_documento(doc_hijo.a_int_id_documento, -1)
        p_int_idAlquiler = 0
        bol_resultado = False
        If doc_hijo.a_int_id_tipodocumento = enu_tipoDocumento.hes And (doc_pasado.a_int_id_tipodocumento = enu_tipoDocumento.salidaAlquiler Or doc_pasado.a_int_id_tipodocumento = enu_tipoDocumento.reserva Or doc_pasado.a_int_id_tipodocumento = enu_tipoDocumento.salida Or doc_pasado.a_int_id_tipodocumento = enu_tipoDocumento.entradaAlquiler Or doc_pasado.a_int_id_tipodocumento = enu_tipoDocumento.acta) Then
            bol_resultado = True
            p_int_idAlquiler = doc_hijo.a_int_id
        ElseIf doc_pasado.a_int_id_tipodocumento = enu_tipoDocumento.entradaAlquiler And doc_abuelo.a_int_id_tipodocumento = enu_tipoDocumento.hes Then
            bol_resultado = True
            p_int_idAlquiler = doc_abuelo.a_int_id
        End If
        Return bol_resultado
    End Function
End Class
