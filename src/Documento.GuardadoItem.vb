' Saves document items and builds related documents; every step reports success as an empty string
' and failure as a message. Loading a parent document's data depends on its type. A spare-parts
' delivery note is created from a work order: the header is copied, then the history, comments,
' items, the order's detail and a state change follow in order, and each runs only if the step
' before it returned "". The main overload of f_str_guardarItemDocumento sets the planned or
' executed price, cost and tax of an item before saving it. f_str_enlazarItemPadre ties items to
' matching items in the parent document.
Imports capadatos
Imports System.Data.Common

Partial Public Class Documento


    ''' <summary>
    ''' Loads the parent document once to read its type, then queries the view for that type
    ''' filtered by the parent id. If the type matches none of the cases, the result is Nothing.
    ''' </summary>
    Public Shared Function f_dtt_datosDocPadre(ByVal p_int_idDocPadre As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As DataTable
        Dim l_dtt_datos As DataTable
        Dim l_doc_docPadre As New samm_datos.doc_documento(p_int_idDocPadre, p_int_idUsuario)
        l_dtt_datos = Nothing
        Select Case l_doc_docPadre.a_int_id_tipodocumento
            Case p_k_enu_tipoDocumento_ot
                l_dtt_datos = samm_datos.doc_documento_ot.f_dttdoc_documento_otes("id = " & p_int_idDocPadre, , , p_str_eid)
            Case p_k_enu_tipoDocumento_alquiler
                l_dtt_datos = samm_datos.doc_documento_alquiler.f_dttdoc_documento_alquileres("id = " & p_int_idDocPadre, , , p_str_eid)
                ' Rental and transfer rows are given the three branch columns with neutral values,
                ' so callers get the same column set as for the other types. Rows(0) requires the
                ' query to return at least one row.
                l_dtt_datos.Columns.Add("id_sucursal")
                l_dtt_datos.Columns.Add("ter_sucursal_id_zona")
                l_dtt_datos.Columns.Add("ter_sucursal_sucursal")
                l_dtt_datos.Rows(0)("id_sucursal") = 0
                l_dtt_datos.Rows(0)("ter_sucursal_id_zona") = 0
                l_dtt_datos.Rows(0)("ter_sucursal_sucursal") = ""
            Case p_K_enu_tipoDocumento_cotizacion
                l_dtt_datos = samm_datos.doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("id = " & p_int_idDocPadre, , , p_str_eid)
            Case p_k_enu_tipoDocumento_entrada
                l_dtt_datos = samm_datos.doc_documento_entrada.f_dttdoc_documento_entradas("id = " & p_int_idDocPadre, , , p_str_eid)
            Case p_k_enu_tipoDocumento_ordenCompra
                l_dtt_datos = samm_datos.doc_documento_ordenCompra.f_dttdoc_documento_ordenCompras("id = " & p_int_idDocPadre, , , p_str_eid)
            Case p_k_enu_tipoDocumento_requisicion
                l_dtt_datos = samm_datos.doc_documento_requisicion.f_dttdoc_documento_requisiciones("id = " & p_int_idDocPadre, , , p_str_eid)
            Case p_k_enu_tipoDocumento_salida
                l_dtt_datos = samm_datos.doc_documento_salida.f_dttdoc_documento_salidas("id = " & p_int_idDocPadre, , , p_str_eid)
            Case p_k_enu_tipoDocumento_solicitud
                l_dtt_datos = samm_datos.doc_documento_solicitud.f_dttdoc_documento_solicitudes("id = " & p_int_idDocPadre, , , p_str_eid)
            Case p_k_enu_tipoDocumento_traslado
                l_dtt_datos = samm_datos.doc_documento_traslado.f_dttdoc_documento_traslados("id = " & p_int_idDocPadre, , , p_str_eid)
                l_dtt_datos.Columns.Add("id_sucursal")
                l_dtt_datos.Columns.Add("ter_sucursal_id_zona")
                l_dtt_datos.Columns.Add("ter_sucursal_sucursal")
                l_dtt_datos.Rows(0)("id_sucursal") = 0
                l_dtt_datos.Rows(0)("ter_sucursal_id_zona") = 0
                l_dtt_datos.Rows(0)("ter_sucursal_sucursal") = ""
        End Select
        Return l_dtt_datos
    End Function

    ''' <summary>
    ''' Despite the name, this returns a DataTable with the current user's usuario, cargo, email and
    ''' nombre. The user row is queried before the subtype is checked, so it is read even when it is
    ''' not used.
    ''' </summary>
    Public Shared Function f_str_cargarSolicitante(ByVal p_int_idDocumento As Integer, ByVal p_int_subtipoDocumento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As DataTable
        Dim l_dtt_solicitante As DataTable = samm_datos.seg_usuario.f_dttseg_usuarios("id =" & p_int_idUsuario & "", , "usuario,seg_cargo_cargo, email,nombre", p_str_eid)
        Dim l_obj_subtipodocumento As New samm_datos.doc_subtipoDocumento(p_int_subtipoDocumento, p_int_idUsuario)
        Dim l_dtr_registro As DataRow
        ' When the subtype does not ask to load the requester, a new document (id 0) gets an empty
        ' table. An existing document still gets the user rows.
        If Not l_obj_subtipodocumento.a_bol_cargarSolicitante Then
            If p_int_idDocumento = 0 Then
                Return New DataTable
            End If
        Else
            If p_int_idDocumento = 0 Then
                ' For a new document with exactly one user row, that row is returned. With zero or
                ' several rows, the table is emptied and a single row carrying the error text in
                ' each visible field is returned instead.
                If l_dtt_solicitante.Rows.Count <> 1 Then
                    l_dtt_solicitante.Clear()
                    l_dtr_registro = l_dtt_solicitante.NewRow()
                    l_dtr_registro("nombre") = "#ERROR - Usuario No identificado"
                    l_dtr_registro("seg_cargo_cargo") = "#ERROR - Usuario No identificado"
                    l_dtr_registro("email") = "#ERROR - Usuario No identificado"
                    l_dtt_solicitante.Rows.Add(l_dtr_registro)
                    Return l_dtt_solicitante
                End If
            End If
        End If
        Return l_dtt_solicitante
    End Function

    ''' <summary>
    ''' Builds a delivery note (remision subtype) for the work order p_int_idOT and saves the given
    ''' items on it. The steps are the insert, the history entry, the copied comments, the items,
    ''' the order's detail and the state change. The result is "" on success; otherwise it is the
    ''' first non-empty message, or "errorFlujoDocumento" when no copy flow is set up.
    ''' </summary>
    Public Function f_str_ejecutarRepuestos(ByVal p_int_idOT As Integer, ByVal p_dtt_items As DataTable, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_retorno As String = ""
        Dim l_doc_OT As New samm_datos.doc_documento_ot(p_int_idOT, p_int_idUsuario)
        Dim l_doc_docSalida As New samm_datos.doc_documento_salida(0, p_int_idUsuario)

        Dim l_doc_dov As samm_datos.doc_documento
        Dim l_enu_replicarItems As enu_replicarItems

        Dim l_dtt_prioridad As DataTable
        Dim l_obj_prioridad As samm_datos.doc_prioridadDocumento

        l_doc_docSalida.a_str_documento_salida = ""
        l_doc_docSalida.a_str_telefonoEntrega = l_doc_OT.a_str_telefono
        l_doc_docSalida.a_str_direccionEntrega = l_doc_OT.a_str_direccionUbicacion
        l_doc_docSalida.a_str_asunto = "Salida Repuestos"
        l_doc_docSalida.a_str_observaciones = l_doc_OT.a_str_motivoServicio
        l_doc_docSalida.a_str_solicitante = New samm_datos.seg_usuario(p_int_idUsuario, 0).a_str_nombre
        ' Contact data, branch, dates, client and supplier are copied from the work order, so the
        ' note starts out matching it.
        l_doc_docSalida.a_int_id_sucursal = l_doc_OT.a_int_id_sucursal

        'nutriendo el id y prefijo del tipo de documento sugerido
        Dim l_obj_subtipoDoc As New samm_datos.doc_subtipoDocumento(7, 0)
        l_doc_docSalida.a_str_prefijo = l_obj_subtipoDoc.a_str_prefijo
        l_doc_docSalida.a_dat_fecha_fh = Now
        l_doc_docSalida.a_dat_fechaSugerida_fh = l_doc_OT.a_dat_fechaSugerida_fh
        l_doc_docSalida.a_dat_fechaCierre_ff = l_doc_OT.a_dat_fechaCierre_ff
        l_doc_docSalida.a_int_id_subtipoDocumento = enu_subTipoDocumento.remision
        l_doc_docSalida.a_int_id_tercero_cliente = l_doc_OT.a_int_id_tercero_cliente
        ' Pointing a_int_id_documento at the order makes the order this note's parent. Later steps
        ' read it back to find the flow and the comments to copy.
        l_doc_docSalida.a_int_id_documento = p_int_idOT
        l_doc_docSalida.a_int_id_tercero_proveedor = l_doc_OT.a_int_id_tercero_proveedor
        l_doc_docSalida.a_int_id_moneda = 1
        l_doc_docSalida.a_int_id_motivoestado = 0

        l_obj_prioridad = New samm_datos.doc_prioridadDocumento(l_doc_OT.a_int_id_prioridadDocumento, p_int_idUsuario)
        ' Priorities belong to a document type, so the order's priority is matched by code to a
        ' delivery-note priority. If the order's priority code is X, the note gets the id of the
        ' delivery-type priority whose code is X. Doubling the quotes keeps the code a valid SQL
        ' literal.
        l_dtt_prioridad = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & Replace(l_obj_prioridad.a_str_prioridadDocumento_codigo, "'", "''") & "' and id_tipoDocumento=" & p_k_enu_tipoDocumento_salida, , "id", p_str_eid)
        ' With no matching code, the note keeps its default priority and no due date is computed.
        If l_dtt_prioridad.Rows.Count > 0 Then
            l_doc_docSalida.a_int_id_prioridadDocumento = l_dtt_prioridad.Rows(0)("id")
            l_doc_docSalida.a_dat_fechaLimite_fh = f_dat_fechaLimite(l_doc_docSalida.a_int_id_prioridadDocumento, Now, p_int_idUsuario)
        End If
        l_doc_docSalida.a_int_id_estadoTipoDocumento = f_int_estadoInicial(l_doc_docSalida.a_int_id_subtipoDocumento, p_str_eid)


        ' se replica lo soportes que sugiere el flujo y se halan los comentarios del subtipo de documento desde el que se copian documentos
        'replica los comentarios que llegan como obligatorios
        l_doc_dov = New samm_datos.doc_documento(l_doc_docSalida.a_int_id_documento, p_int_idUsuario)

        l_enu_replicarItems = f_int_validaReplicarItemsEnFlujoDocumento(l_doc_dov.a_int_id_subtipoDocumento, l_doc_dov.a_int_id_estadoTipoDocumento, l_doc_docSalida.a_int_id_subtipoDocumento, p_str_eid)

        ' The note is inserted only when a copy flow is configured; otherwise nothing is written.
        If Not l_enu_replicarItems = enu_replicarItems.sinConfiguracion Then
            l_str_retorno = l_doc_docSalida.f_strInsertar(p_str_uid, p_str_eid)
        Else
            l_str_retorno = "errorFlujoDocumento"
        End If
        If l_str_retorno = "" Then
            l_str_retorno = New Documento().f_str_agregarHistorico(l_doc_docSalida, l_doc_docSalida.a_int_id_estadoTipoDocumento, p_str_eid, p_str_uid, p_int_idUsuario, "")
        End If

        If l_str_retorno = "" Then
            With New Documento
                ' Runs after the insert because it needs the new note's a_int_id as the target of
                ' the copied comments.
                l_str_retorno = .f_str_replicarComentarios(l_doc_docSalida.a_int_id_documento, l_doc_docSalida.a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
            End With
        End If
        If l_str_retorno = "" Then
            ' The order's detail is saved only if every item insert succeeded.
            l_str_retorno = f_str_crearItems(l_doc_docSalida, p_dtt_items, p_int_idUsuario)
            If l_str_retorno = "" Then l_str_retorno = f_str_guardarDetalleDocumento(p_int_idOT, p_str_uid, p_str_eid, p_int_idUsuario, enu_tipoDocumento.ot)
            If l_str_retorno = "" Then
                ' Looks for an active transition of the remision subtype, from the note's initial
                ' state, whose target state affects inventory. The first such row gives the target
                ' state.
                Dim l_dtt_estados As DataTable = samm_datos.doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("active=1 and id_subtipodocumento=" & enu_subTipoDocumento.remision & " and doc_estadotipodocumento_destino_afectaInventario=1 and id_estadotipodocumento=" & l_doc_docSalida.a_int_id_estadoTipoDocumento)
                Dim l_enu_estado As Integer
                If l_dtt_estados.Rows.Count > 0 Then
                    l_enu_estado = l_dtt_estados.Rows(0)("id_estadotipodocumento_destino")
                End If
                ' This result replaces any earlier value, so the function returns the state
                ' change's message.
                l_str_retorno = New Documento().f_str_cambiarEstadoDocumento(l_doc_docSalida, l_enu_estado, p_str_eid, p_str_uid, p_int_idUsuario, p_str_eid, p_str_eid)
            End If
        End If
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' Inserts one item per row of p_dtt_itemsEntrega into the saved note p_obj_salida. The rows
    ''' must have id_bodega, id_catalogo, id_centroCosto and cantidad columns; detalle is optional.
    ''' </summary>
    Private Function f_str_crearItems(ByVal p_obj_salida As samm_datos.doc_documento_salida, ByVal p_dtt_itemsEntrega As DataTable, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_retorno As String = ""
        Dim l_obj_item As samm_datos.doc_itemDocumento
        Dim l_dtr_registro As DataRow
        For Each l_dtr_registro In p_dtt_itemsEntrega.Rows()
            l_obj_item = New samm_datos.doc_itemDocumento(0, p_int_idUsuario)
            l_obj_item.a_int_id_documento = p_obj_salida.a_int_id
            l_obj_item.a_int_id_itemDocumento_superior = 0
            l_obj_item.a_int_id_bodega = l_dtr_registro("id_bodega")
            l_obj_item.a_int_id_catalogo = l_dtr_registro("id_catalogo")
            l_obj_item.a_int_id_centroCosto = l_dtr_registro("id_centroCosto")
            ' The item's name is taken from its catalog entry, not from the row.
            l_obj_item.a_str_itemDocumento = New samm_datos.cat_catalogo(l_dtr_registro("id_catalogo"), 0).a_str_catalogo
            If p_dtt_itemsEntrega.Columns.Contains("detalle") Then l_obj_item.a_str_detalle = l_dtr_registro("detalle")
            ' Runs before the quantity is set. s_subtotales then runs after it, so the subtotals
            ' use the row's cantidad.
            s_actualizarEjecutadosYPlaneados(l_obj_item, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, enu_tipoPreliquidacion.ninguno, p_obj_salida.a_dbl_trm)
            l_obj_item.a_dbl_cantidadPlaneado = l_dtr_registro("cantidad")
            s_subtotales(l_obj_item, p_obj_salida.a_int_id_tipodocumento, p_int_idUsuario)
            ' Insert messages are appended rather than returned. One failing row does not stop the
            ' rest, and the result holds every row's message in order.
            l_str_retorno = l_str_retorno & l_obj_item.f_strInsertar(p_obj_salida.f_str_getUid(), p_obj_salida.f_str_getEid())
        Next
        Return l_str_retorno
    End Function
    ''' <summary>
    ''' Looks up the type of the item's document, then calls the main overload with no programación.
    ''' A cost of -1 makes the main overload compute the cost itself.
    ''' </summary>
    Public Overloads Shared Function f_str_guardarItemDocumento(ByRef p_obj_item As samm_datos.doc_itemDocumento, ByVal p_bol_planeado As Boolean, ByVal p_uid As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_bln_totalizar As Boolean = True, Optional ByVal p_int_idGasto As Integer = 0, Optional ByVal p_str_estadoTipoDocumento As String = "") As String
        Dim l_int_idTipoDocumento = New samm_datos.doc_documento(p_obj_item.a_int_id_documento, 0).a_int_id_tipodocumento
        Return f_str_guardarItemDocumento(p_obj_item, l_int_idTipoDocumento, p_bol_planeado, Nothing, p_uid, p_eid, p_int_idUsuario, p_bln_totalizar, -1, p_int_idGasto, p_str_estadoTipoDocumento)
    End Function
    ''' <summary>
    ''' Always passes 2 as the document type id, totalizes the document, and has the cost computed
    ''' (-1).
    ''' </summary>
    Public Overloads Shared Function f_str_guardarItemDocumento(ByRef p_obj_item As samm_datos.doc_itemDocumento, ByVal p_bol_planeado As Boolean, ByVal p_obj_programacion As samm_datos.ort_programacion, ByVal p_uid As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As String
        Return f_str_guardarItemDocumento(p_obj_item, 2, p_bol_planeado, p_obj_programacion, p_uid, p_eid, p_int_idUsuario, True, -1)
    End Function
    Private Shared Function f_dbl_costearEjecutado(ByVal p_obj_catalogo As samm_datos.cat_catalogo, ByVal p_obj_itemDocumento As samm_datos.doc_itemDocumento, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As Double
        ' Returns -1 regardless of its arguments.
        Return -1
    End Function
    ''' <summary>
    ''' Returns whether the document's subtype has at least one active source subtype in
    ''' doc_subtipolectura. The Boolean is widened to Double, so callers see -1 for True and 0 for
    ''' False. A document that is not found gives 0.
    ''' </summary>
    Public Shared Function f_dbl_DocHabilitados(ByVal P_int_docActual As Integer, ByVal p_uid As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As Double
        Dim l_bol_tieneParciales As Boolean = False
        Dim l_dtr_registro As DataRow
        Dim l_dtt_doc As DataTable
        ' Reads with the given eid and uses the last row returned.
        Dim l_doc_Actual As DataTable = samm_datos.doc_documento.f_dttdoc_documentos("id=" & P_int_docActual & " ", , "id_subtipoDocumento as subtipoDocActual", p_eid)
        If l_doc_Actual.Rows.Count > 0 Then
            l_dtr_registro = l_doc_Actual.Rows(l_doc_Actual.Rows.Count - 1)
            Dim l_int_subtipoDocumento As Integer = CInt(l_dtr_registro("subtipodocactual"))
            l_dtt_doc = samm_datos.tablas.f_dtt_ejecutarcomando("select id_subtipoDocumento_origen from doc_subtipolectura where id_subtipoDocumento =" & l_int_subtipoDocumento & " and active=1")
            If l_dtt_doc.Rows.Count <> 0 Then
                l_bol_tieneParciales = True
            Else
                l_bol_tieneParciales = False
            End If

        End If
        Return l_bol_tieneParciales
    End Function
    ''' <summary>
    ''' Main item save. Items with no catalog are saved as they are. Otherwise the catalog is
    ''' loaded, the exception rules are checked, and the planned or executed figures are filled in
    ''' before the item is inserted or updated. Tempario catalogs are synchronised, and the document
    ''' totals are recomputed when p_bln_totalizarDocumento is set and the save returned "".
    ''' p_obj_item is ByRef, so the caller sees every value set here, including the new id.
    ''' </summary>
    Public Overloads Shared Function f_str_guardarItemDocumento(ByRef p_obj_item As samm_datos.doc_itemDocumento, _
            ByVal p_int_idTipodocumento As Integer, _
            ByVal p_bol_planeado As Boolean, _
            ByVal p_obj_programacion As samm_datos.ort_programacion, _
            ByVal p_uid As String, _
            ByVal p_eid As String, _
            ByVal p_int_idUsuario As Integer, _
            ByVal p_bln_totalizarDocumento As Boolean, _
            ByVal p_dbl_costo As Double, _
            Optional ByVal p_int_idGasto As Integer = 0, _
            Optional ByVal p_str_estadoTipoDocumento As String = "") As String
        Dim l_str_retorno As String
        Dim l_obj_catalogo As samm_datos.cat_catalogo
        Dim l_doc_cot As samm_datos.doc_documento_cotizacion
        ' si no existe item se inserta o sea se completa
        If p_obj_item.a_int_id_catalogo = 0 Then
            If p_obj_item.a_int_id = 0 Then
                Return p_obj_item.f_strInsertar(p_uid, p_eid)
            Else
                Return p_obj_item.f_strActualizar()
            End If
        End If

        l_str_retorno = ""

        l_obj_catalogo = New samm_datos.cat_catalogo(p_obj_item.a_int_id_catalogo, p_int_idUsuario)

        ' Any non-empty message from the exception rules aborts the save before any value is
        ' changed.
        l_str_retorno = f_str_excepcionGuardarItemDocumento(l_obj_catalogo, p_obj_item, p_int_idTipodocumento, p_int_idUsuario)
        If l_str_retorno <> "" Then Return l_str_retorno

        If p_bol_planeado Then
            If p_obj_item.a_int_id = 0 Then
                ' Only a new item with no planned unit price is priced here; a price the caller
                ' already set is kept.
                If p_obj_item.a_dbl_valorUnitarioPlaneado = 0 Then
                    If f_bln_esDevolucion(p_obj_item) Then
                        p_obj_item.a_dbl_valorUnitarioPlaneado = f_dbl_valorUnitarioDevolucion(p_obj_item)
                    Else
                        ' For outgoing document types, the item gets the selling price from
                        ' f_dbl_cobrar.
                        If New samm_datos.doc_tipoDocumento(p_int_idTipodocumento, 0).a_bol_esSalida Then
                            p_obj_item.a_dbl_valorUnitarioPlaneado = f_dbl_cobrar(l_obj_catalogo, p_obj_item, p_int_idTipodocumento, p_uid, p_eid, p_int_idUsuario)
                        Else
                            ' When the parent of the item's document is an outgoing type and the
                            ' item's own document is not a rental, the purchase price is used.
                            ' Otherwise the purchase price is used only when the item is not
                            ' linked to a parent item.
                            If New samm_datos.doc_tipoDocumento((New samm_datos.doc_documento(New samm_datos.doc_documento(p_obj_item.a_int_id_documento, 0).a_int_id_documento, 0).a_int_id_tipodocumento), 0).a_bol_esSalida And Not New samm_datos.doc_documento(p_obj_item.a_int_id_documento, 0).a_int_id_tipodocumento = p_k_enu_tipoDocumento_alquiler Then
                                p_obj_item.a_dbl_valorUnitarioPlaneado = f_dbl_compra(l_obj_catalogo, New samm_datos.doc_documento(p_obj_item.a_int_id_documento, 0).a_int_id_tipodocumento, p_obj_item.a_int_id_documento)
                            ElseIf p_obj_item.a_int_id_itemDocumento = 0 And p_obj_item.a_dbl_valorUnitarioPlaneado = 0 Then
                                p_obj_item.a_dbl_valorUnitarioPlaneado = f_dbl_compra(l_obj_catalogo, New samm_datos.doc_documento(p_obj_item.a_int_id_documento, 0).a_int_id_tipodocumento, p_obj_item.a_int_id_documento)
                            End If
                        End If

                    End If
                End If
                s_elementoListaprecioDOC(p_obj_item)
                ' Transfer items are costed in the transfer's origin warehouse, whatever warehouse
                ' they arrived with.
                If p_int_idTipodocumento = p_k_enu_tipoDocumento_traslado Then p_obj_item.a_int_id_bodega = New samm_datos.doc_documento_traslado(p_obj_item.a_int_id_documento, 0).a_int_id_bodega_origen
                p_obj_item.a_dbl_costoPlaneado = f_dbl_costear(p_obj_item, l_obj_catalogo, p_obj_item.a_dbl_cantidadPlaneado, p_eid, p_int_idUsuario, p_obj_item.a_int_id_bodega, p_int_idGasto)
                ' A planned quantity of 0 is stored as 1; the cost computed above is not
                ' recalculated afterwards.
                If p_obj_item.a_dbl_cantidadPlaneado = 0 Then p_obj_item.a_dbl_cantidadPlaneado = 1
                ' Quotations take the catalog's tax rate unless they are AIU, and rentals never
                ' take it here; any other type takes it. In the two skipped cases the item keeps
                ' the tax rate it already had.
                If p_int_idTipodocumento = p_K_enu_tipoDocumento_cotizacion Then
                    l_doc_cot = New samm_datos.doc_documento_cotizacion(p_obj_item.a_int_id_documento, p_int_idUsuario)
                    If Not l_doc_cot.a_bol_esAIU Then
                        p_obj_item.a_dbl_porciva = New samm_datos.gen_impuesto(l_obj_catalogo.a_int_id_impuesto, 0).a_dbl_valor
                    End If
                Else
                    If Not p_int_idTipodocumento = p_k_enu_tipoDocumento_alquiler Then
                        p_obj_item.a_dbl_porciva = New samm_datos.gen_impuesto(l_obj_catalogo.a_int_id_impuesto, 0).a_dbl_valor

                    End If
                End If
                s_subtotales(p_obj_item, p_int_idTipodocumento, p_int_idUsuario)
                l_str_retorno = p_obj_item.f_strInsertar(p_uid, p_eid)
            Else
                ' An existing planned item is costed again only when its warehouse differs from
                ' the stored one or f_dbl_nuevacantidad reports a change in quantity. Otherwise
                ' the stored cost is kept and only the subtotals are refreshed.
                If p_obj_item.a_int_id_bodega <> New samm_datos.doc_itemDocumento(p_obj_item.a_int_id, 0).a_int_id_bodega Or f_dbl_nuevacantidad(p_obj_item, True) <> 0 Then
                    ' Only expenses whose type code is "ADG" pass the expense id to costing and
                    ' rewrite the item name from the expense. Other expenses are costed as id 0.
                    If New samm_datos.gas_tipoGasto(New samm_datos.gas_gasto(p_int_idGasto, 0).a_int_id_tipogasto, 0).a_str_tipoGasto_codigo = "ADG" Then
                        p_obj_item.a_dbl_costoPlaneado = f_dbl_costear(p_obj_item, l_obj_catalogo, p_obj_item.a_dbl_cantidadPlaneado, p_eid, p_int_idUsuario, p_obj_item.a_int_id_bodega, p_int_idGasto)
                        p_obj_item.a_str_itemDocumento = f_str_detalleGasto(p_int_idGasto, p_obj_item, p_int_idUsuario)
                    Else
                        p_obj_item.a_dbl_costoPlaneado = f_dbl_costear(p_obj_item, l_obj_catalogo, p_obj_item.a_dbl_cantidadPlaneado, p_eid, p_int_idUsuario, p_obj_item.a_int_id_bodega, 0)

                    End If
                End If
                s_subtotales(p_obj_item, p_int_idTipodocumento, p_int_idUsuario)
                l_str_retorno = p_obj_item.f_strActualizar()
            End If
        Else
            ' Executed activity items tied to a programación: new items get the selling price
            ' first.
            If Not p_obj_programacion Is Nothing AndAlso l_obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.Actividades Then
                If p_obj_item.a_int_id = 0 Then
                    p_obj_item.a_dbl_valorUnitarioPlaneado = f_dbl_cobrar(l_obj_catalogo, p_obj_item, p_int_idTipodocumento, p_uid, p_eid, p_int_idUsuario)
                End If
                ' A saved programación replaces the executed cost with
                ' f_dbl_obtenerCostoActividadXOT plus this programación's cost. An unsaved one (id
                ' 0) only adds its cost to what the item already has.
                If p_obj_programacion.a_int_id > 0 Then
                    p_obj_item.a_dbl_costoEjecutado = f_dbl_obtenerCostoActividadXOT(p_obj_programacion.a_int_id_documento_ot, p_obj_programacion.a_int_id_catalogo_actividad, p_obj_programacion.a_int_id) + f_dbl_costearActividad(p_obj_programacion)
                Else
                    p_obj_item.a_dbl_costoEjecutado += f_dbl_costearActividad(p_obj_programacion)
                End If
            Else
                ' -1 means the caller did not supply a cost. The cost of the quantity change given
                ' by f_dbl_nuevacantidad is then added to the executed cost. Any other value
                ' replaces the executed cost outright.
                If p_dbl_costo = -1 Then
                    p_obj_item.a_dbl_costoEjecutado += f_dbl_costear(p_obj_item, l_obj_catalogo, f_dbl_nuevacantidad(p_obj_item, False), p_eid, p_int_idUsuario, p_obj_item.a_int_id_bodega, p_int_idGasto, p_str_estadoTipoDocumento)

                    If p_int_idGasto <> 0 Then
                        ' With an expense, the executed quantity and detail are taken from the
                        ' expense, replacing the item's own values.
                        p_obj_item.a_dbl_cantidadEjecutado = f_dbl_contarGasto(p_int_idGasto, p_obj_item, p_int_idUsuario)
                        p_obj_item.a_str_detalle = f_str_detalleGasto(p_int_idGasto, p_obj_item, p_int_idUsuario, p_str_estadoTipoDocumento)
                    End If
                Else
                    p_obj_item.a_dbl_costoEjecutado = p_dbl_costo
                End If
            End If
            ' An executed item with a quantity but no executed unit price falls back to the
            ' planned unit price. For example, cantidadEjecutado 3, valorUnitarioEjecutado 0 and
            ' valorUnitarioPlaneado 50 give 50.
            If p_obj_item.a_dbl_valorUnitarioEjecutado = 0 And p_obj_item.a_dbl_cantidadEjecutado > 0 Then
                p_obj_item.a_dbl_valorUnitarioEjecutado = p_obj_item.a_dbl_valorUnitarioPlaneado
            End If
            If p_int_idTipodocumento = p_k_enu_tipoDocumento_ot Then l_str_retorno = str_entregarEnContrato(p_obj_item, p_int_idUsuario)
            If l_str_retorno <> "" Then Return l_str_retorno
            ' May insert a copy of the item into the parent document and change the item's
            ' document link. Any failure is returned before the item itself is saved.
            l_str_retorno = f_str_enlazarItemPadre(p_obj_item, p_int_idTipodocumento)
            If l_str_retorno <> "" Then Return l_str_retorno
            ' Only new executed items get the catalog's tax rate; existing ones keep the rate they
            ' have.
            If p_obj_item.a_int_id = 0 Then p_obj_item.a_dbl_porciva = New samm_datos.gen_impuesto(l_obj_catalogo.a_int_id_impuesto, 0).a_dbl_valor


            s_subtotales(p_obj_item, p_int_idTipodocumento, p_int_idUsuario)

            If p_obj_item.a_int_id = 0 Then
                l_str_retorno = p_obj_item.f_strInsertar(p_uid, p_eid)
            Else
                l_str_retorno = p_obj_item.f_strActualizar()
            End If
        End If

        If l_obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.Tempario Then
            ' Keeps the tempario data of the document in line with this item. It runs even when
            ' the save above returned a message, and its result is not used.
            f_str_actualizarCatalogoTempario_Documento(p_obj_item.a_int_id_documento, l_obj_catalogo.a_int_id, p_obj_item.a_int_id, p_uid, p_eid, p_int_idUsuario)
        End If

        If p_bln_totalizarDocumento And l_str_retorno = "" Then
            l_str_retorno = f_str_totalizarDocumento(p_obj_item.a_int_id_documento, p_bol_planeado, p_eid, p_int_idUsuario)
        End If

        Return l_str_retorno

    End Function


    ''' <summary>
    ''' Purchase price for a catalog entry. Outgoing document types, documents without a supplier
    ''' (id 0 or less) and catalogs missing from the supplier's price list all give 0. Otherwise the
    ''' precioventa of the first matching row in the active supplier's price list is used.
    ''' </summary>
    Public Shared Function f_dbl_compra(ByVal p_obj_cat As samm_datos.cat_catalogo, ByVal p_int_tipo As enu_tipoDocumento, ByVal p_int_id_documento As Integer) As Double
        Dim l_dbl_valor As Double = 0
        Dim l_dtt_itms_doc As New DataTable
        If Not New samm_datos.doc_tipoDocumento(p_int_tipo, 0).a_bol_esSalida Then
            Dim l_obj_doc As New samm_datos.doc_documento(p_int_id_documento, 0)
            If l_obj_doc.a_int_id_tercero_proveedor > 0 Then
                l_dtt_itms_doc = samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios(" id_catalogo=" & p_obj_cat.a_int_id & " and id_listaprecio in (select id_listaprecio from ter_tercero where active=1 and id=" & l_obj_doc.a_int_id_tercero_proveedor & ")")


                If l_dtt_itms_doc.Rows.Count > 0 Then
                    l_dbl_valor = l_dtt_itms_doc.Rows(0)("precioventa")
                End If
            End If
            l_obj_doc = Nothing
        End If

        Return l_dbl_valor
    End Function

    ''' <summary>
    ''' Links a new item to its counterpart in the parent document. Returns "" on success or the
    ''' message from the parent-item insert.
    ''' </summary>
    Private Shared Function f_str_enlazarItemPadre(ByRef p_obj_item As samm_datos.doc_itemDocumento, ByVal p_enu_tipoDocumento As enu_tipoDocumento) As String
        Dim l_doc_documento As New samm_datos.doc_documento(p_obj_item.a_int_id_documento, 0)
        Dim l_doc_documentoPadre As New samm_datos.doc_documento(l_doc_documento.a_int_id_documento, 0)
        Dim l_dtt_itemPadre As DataTable
        Dim l_str_retorno As String = ""

        ' A new item on a requisition is first inserted into the parent document as a planned
        ' copy. The item is pointed at the parent, its executed values are cleared, and after the
        ' insert the link and the executed values are put back.
        If p_obj_item.a_int_id = 0 And l_doc_documento.a_int_id_tipodocumento = p_k_enu_tipoDocumento_requisicion Then
            p_obj_item.a_int_id_documento = l_doc_documentoPadre.a_int_id
            Dim l_dbl_costoEjecutado As Double = p_obj_item.a_dbl_costoEjecutado
            Dim l_dbl_cantidadEjecutado As Double = p_obj_item.a_dbl_cantidadEjecutado
            Dim l_dbl_valorUnitarioEjecutado As Double = p_obj_item.a_dbl_valorUnitarioEjecutado
            s_limpiarEjecutadoEnItem(p_obj_item)
            l_str_retorno = p_obj_item.f_strInsertar(l_doc_documento.f_str_getUid(), l_doc_documento.f_str_getEid())
            p_obj_item.a_int_id_documento = l_doc_documento.a_int_id
            p_obj_item.a_dbl_costoEjecutado = l_dbl_costoEjecutado
            p_obj_item.a_dbl_cantidadEjecutado = l_dbl_cantidadEjecutado
            p_obj_item.a_dbl_valorUnitarioEjecutado = l_dbl_valorUnitarioEjecutado
            ' The error check comes after the restore, so the caller gets its executed values back
            ' even when the copy failed.
            If l_str_retorno <> "" Then Return l_str_retorno
            ' The new parent copy becomes this item's parent item. Setting id to 0 makes the
            ' caller insert the requisition item as a separate row.
            p_obj_item.a_int_id_itemDocumento = p_obj_item.a_int_id
            p_obj_item.a_int_id = 0
        End If

        If p_obj_item.a_int_id_itemDocumento = 0 Then
            ' And binds tighter than Or here. The link applies to a requisition or entry whose
            ' parent is a work order, or to a delivery note whose parent is a requisition. For
            ' example, an entry under a work order qualifies, and so does a delivery note under a
            ' requisition.
            If (l_doc_documento.a_int_id_tipodocumento = p_k_enu_tipoDocumento_requisicion Or l_doc_documento.a_int_id_tipodocumento = p_k_enu_tipoDocumento_entrada) And l_doc_documentoPadre.a_int_id_tipodocumento = p_k_enu_tipoDocumento_ot Or l_doc_documento.a_int_id_tipodocumento = p_k_enu_tipoDocumento_salida And l_doc_documentoPadre.a_int_id_tipodocumento = p_k_enu_tipoDocumento_requisicion Then
                ' Matching is by catalog only. If the parent has several items with the same
                ' catalog, the first row returned is used; if it has none, the item stays
                ' unlinked.
                l_dtt_itemPadre = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_doc_documentoPadre.a_int_id & " and id_catalogo=" & p_obj_item.a_int_id_catalogo, , "id", l_doc_documentoPadre.f_str_getEid())
                If l_dtt_itemPadre.Rows.Count > 0 Then
                    p_obj_item.a_int_id_itemDocumento = l_dtt_itemPadre.Rows(0)("id")
                End If
            End If
        End If

        Return l_str_retorno
    End Function

End Class
