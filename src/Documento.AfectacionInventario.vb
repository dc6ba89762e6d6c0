' Applies an inventory-affecting document to warehouse stock and then pushes its executed
' quantities up the chain of parent documents. f_str_actualizarExistencias adjusts stock per
' catalog and warehouse, sets each item's executed quantity and fills a table of affected items.
' f_str_actualizarItemsPadre takes that table, adds the quantities to the parent items through
' f_actualizarItemsDocumento, links unmatched items with f_str_confirmarItemsHuerfanos, and calls
' itself one level higher each time. When document directions differ, the pairs involved are
' recorded in m_documentosContraFlujo instead, or an exit remission is generated through
' s_nuevoDocSalida.
Imports capadatos.samm_datos
Imports System.Data.Common

Partial Public Class Documento

    ''' <summary>
    ''' Builds, rather than runs, the SQL text for one document. Each step's statement text is
    ''' appended to one string, so the caller gets every update at once. A logic error is appended
    ''' to the same string with a "; errorDE Logica" prefix, so a non-empty result does not by
    ''' itself mean success. p_dtt_itemsAfectados is always replaced with a new table that has one
    ''' row per processed item, for use by f_str_actualizarItemsPadre.
    ''' </summary>
    Private Function f_str_actualizarExistencias(ByVal p_int_idDocumento As Integer, ByVal p_bol_salida As Boolean, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String, ByRef p_dtt_itemsAfectados As DataTable) As String
        Dim t_str_query As String = ""
        Dim t_obj_catalogoBodega As cat_catalogo_bodega
        Dim t_obj_catalogo As cat_catalogo
        Dim t_dbl_costo As Double
        Dim t_drw_itemAfectado As DataRow
        Dim t_dtt_items As DataTable
        Dim t_obj_itemDocumento As doc_itemDocumento
        Dim t_int_decimales As Integer
        Dim t_obj_documento As doc_documento
        ' Rounding precision for stock quantities comes from the general config, read with the
        ' company id when gen_config is multi-company and with "01" otherwise.
        t_int_decimales = Aplicacion.f_str_parametroGeneral(enu_config.decimalesFloat.ToString, "general", IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config") = True, p_eid, "01"))
        t_obj_documento = New doc_documento(p_int_idDocumento, 0)

        ' Only items whose catalog subtype is active and whose catalog type has afectaInventario=1
        ' are loaded. Other lines of the document are neither moved in stock nor marked as
        ' executed here.
        t_dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento & " and cat_catalogo_id_subtipoCatalogo in (select cat_subtipoCatalogo.id from cat_subtipoCatalogo inner join cat_tipoCatalogo on cat_tipocatalogo.id=cat_subtipoCatalogo.id_tipocatalogo where cat_subtipoCatalogo.active=1 and cat_tipoCatalogo.afectaInventario=1)", "", "id,id_catalogo,id_bodega,cantidadPlaneado,cantidadEjecutado,valorUnitarioPlaneado,valorUnitarioEjecutado", p_eid)
        Dim t_int_idUsuario As Integer = p_int_idUsuario
        Dim t_obj_documentoPadre As New doc_documento(p_int_idDocumento, 0)
        p_dtt_itemsAfectados = New DataTable
        p_dtt_itemsAfectados.Columns.Add(New DataColumn("id", GetType(Integer)))
        p_dtt_itemsAfectados.Columns.Add(New DataColumn("id_itemdocumento", GetType(Integer)))
        p_dtt_itemsAfectados.Columns.Add(New DataColumn("cantidadEjecutado", GetType(Double)))
        p_dtt_itemsAfectados.Columns.Add(New DataColumn("totalEjecutado", GetType(Double)))
        p_dtt_itemsAfectados.Columns.Add(New DataColumn("id_catalogo", GetType(Integer)))
        p_dtt_itemsAfectados.Columns.Add(New DataColumn("id_bodega", GetType(Integer)))
        ' For each item, find its catalog-warehouse record, change the stock, possibly recompute
        ' the cost, then save the item and record it as affected.
        For Each t_drw_items As DataRow In t_dtt_items.Rows
            Dim t_dtt_catalogos_bodegas As DataTable
            Dim t_dtv_bodegasItems As DataView

            ' All active catalog-warehouse rows for the company are loaded. The view is then
            ' filtered in memory to the item's catalog and warehouse.
            t_dtt_catalogos_bodegas = cat_catalogo_bodega.f_dttcat_catalogo_bodegas("active=1 ", "", "id,id_catalogo,id_bodega", p_eid)
            t_dtv_bodegasItems = New DataView(t_dtt_catalogos_bodegas, "", "", DataViewRowState.CurrentRows)
            t_obj_catalogo = New cat_catalogo(t_drw_items("id_catalogo"), t_int_idUsuario)
            t_obj_itemDocumento = New doc_itemDocumento(t_drw_items("id"), t_int_idUsuario)
            ' Executing the document means the planned quantity counts as executed in full. The
            ' value is saved with the item further down, even for items whose type does not affect
            ' inventory.
            t_obj_itemDocumento.a_dbl_cantidadEjecutado = t_obj_itemDocumento.a_dbl_cantidadPlaneado
            Dim t_obj_tipoCatalogo As cat_tipoCatalogo = New cat_tipoCatalogo(t_obj_catalogo.a_int_id_tipoCatalogo, t_int_idUsuario)
            If t_obj_tipoCatalogo.a_bol_afectaInventario = True Then
                t_dtv_bodegasItems.RowFilter = "id_catalogo=" & t_obj_catalogo.a_int_id & " and id_bodega=" & t_drw_items("id_bodega").ToString
                ' A catalog and warehouse pair must map to at most one record. When there are
                ' duplicates, an error is appended and the stock is left untouched for this item.
                If t_dtv_bodegasItems.ToTable.Rows.Count > 1 Then
                    t_str_query &= "; errorDE Logica (datos duplicados en catalogo '" & t_obj_catalogo.a_str_codigoInventario & "', bodega '" & New gen_bodega(t_drw_items("id_bodega"), 0).a_str_bodega & "')"
                Else
                    t_dbl_costo = -1
                    If t_dtv_bodegasItems.ToTable.Rows.Count > 0 Then
                        t_obj_catalogoBodega = New cat_catalogo_bodega(t_dtv_bodegasItems.ToTable.Rows(0)("id"), t_int_idUsuario)
                        t_dbl_costo = t_obj_catalogoBodega.a_dbl_costo
                    Else
                        ' No record exists yet for this catalog in this warehouse, so a new one is
                        ' built here. Its id stays 0, which later sends it down the insert path.
                        t_obj_catalogoBodega = New cat_catalogo_bodega(t_int_idUsuario)
                        t_obj_catalogoBodega.a_int_id_bodega = t_drw_items("id_bodega")
                        t_obj_catalogoBodega.a_int_id_catalogo = t_obj_catalogo.a_int_id
                    End If
                    If p_bol_salida = True Then
                        ' Exits subtract the planned quantity, rounded to the configured decimals.
                        ' For example, stock 10.5 minus 3.25 with 2 decimals gives 7.25. Nothing
                        ' here stops the result from going negative.
                        t_obj_catalogoBodega.a_dbl_existencia = Math.Round(t_obj_catalogoBodega.a_dbl_existencia - t_obj_itemDocumento.a_dbl_cantidadPlaneado, t_int_decimales)
                        ' Catalog type 2 carries warranty data. On exit, the item gets an expiry
                        ' of now plus the warranty days and a copy of the warranty hours.
                        If t_obj_tipoCatalogo.a_int_id = 2 Then
                            Dim t_obj_catalogo_repuesto As New cat_catalogo_repuesto(t_obj_catalogo.a_int_id, t_int_idUsuario)
                            t_obj_itemDocumento.a_dat_vencimientoGarantia_ff = Now.AddDays(t_obj_catalogo_repuesto.a_int_garantiaDias)
                            t_obj_itemDocumento.a_dbl_horasGarantia = t_obj_catalogo_repuesto.a_int_garantiaHoras
                        End If
                    Else
                        t_obj_catalogoBodega.a_dbl_existencia = Math.Round(t_obj_catalogoBodega.a_dbl_existencia + t_obj_itemDocumento.a_dbl_cantidadPlaneado, t_int_decimales)
                        ' Returns only add stock back. The stored cost is recomputed only for real
                        ' entries.
                        If f_bln_esDevolucion(t_obj_itemDocumento) = False Then
                            If t_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.traslado Then
                                ' For a transfer, cost is only set on the destination warehouse
                                ' side. An entry into any other warehouse keeps its current cost.
                                If t_obj_catalogoBodega.a_int_id_bodega = New doc_documento_traslado(p_int_idDocumento, 0).a_int_id_bodega_destino Then
                                    t_dtv_bodegasItems.RowFilter = "id_catalogo=" & t_obj_catalogo.a_int_id & " and id_bodega=" & New doc_documento_traslado(p_int_idDocumento, 0).a_int_id_bodega_origen.ToString
                                    ' The origin cost is copied only when the origin has exactly
                                    ' one record and the destination has no cost yet. In every
                                    ' other case the cost is computed from the item, the parent's
                                    ' exchange rate and the current record.
                                    If t_dtv_bodegasItems.ToTable.Rows.Count = 1 And t_obj_catalogoBodega.a_dbl_costo = 0 Then
                                        t_obj_catalogoBodega.a_dbl_costo = New cat_catalogo_bodega(t_dtv_bodegasItems.ToTable.Rows(0)("id"), 0).a_dbl_costo
                                    Else
                                        t_obj_catalogoBodega.a_dbl_costo = f_dbl_costoEnBodegaParaTraslado(t_obj_itemDocumento, t_obj_documentoPadre.a_dbl_trm, t_obj_catalogoBodega)
                                    End If
                                Else
                                End If
                            Else
                                ' A cost recomputation needs a positive planned unit value.
                                ' Zero-valued entries change quantity but leave the cost as it
                                ' was.
                                If t_obj_itemDocumento.a_dbl_valorUnitarioPlaneado > 0 Then
                                    t_obj_catalogoBodega.a_dbl_costo = f_dbl_costoEnBodega(t_obj_itemDocumento, t_obj_documentoPadre.a_dbl_trm, t_obj_catalogoBodega)
                                End If
                            End If
                        End If
                    End If

                    ' An id above 0 means the record already exists and gets an update. An id of 0
                    ' means a record built above, which gets an insert. Each record takes exactly
                    ' one of the two.
                    If t_obj_catalogoBodega.a_int_id > 0 Then
                        t_str_query &= t_obj_catalogoBodega.f_strActualizar(Nothing)
                    End If
                    If t_obj_catalogoBodega.a_int_id = 0 Then
                        t_str_query &= t_obj_catalogoBodega.f_strInsertar(p_uid, p_eid, Nothing)
                    End If

                    ' Location-level stock is adjusted only when the warehouse uses locations and
                    ' the accumulated query text is still empty at this point.
                    If New gen_bodega(t_obj_catalogoBodega.a_int_id_bodega, 0).a_bol_usaLocalizacion And t_str_query = "" Then
                        t_str_query &= f_str_ajustarExistenciasLocalizaciones(t_obj_catalogoBodega, t_obj_itemDocumento.a_int_id, p_bol_salida, p_int_idUsuario, p_eid, p_uid)
                    End If
                End If
            End If

            'modificamos las cantidades ejecutadas
            t_str_query &= f_str_guardarItemDocumento(t_obj_itemDocumento, t_obj_documentoPadre.a_int_id_tipodocumento, False, Nothing, p_uid, p_eid, t_int_idUsuario, False, -1, 0, "")
            ' The affected row keeps the item's own parent-item link in id_itemdocumento. The
            ' parent update step follows that link to find which parent item to increase.
            ' DataTable column names ignore case, so "id_itemDocumento" matches the
            ' "id_itemdocumento" column.
            t_drw_itemAfectado = p_dtt_itemsAfectados.NewRow
            t_drw_itemAfectado("id") = t_obj_itemDocumento.a_int_id
            t_drw_itemAfectado("id_itemDocumento") = t_obj_itemDocumento.a_int_id_itemDocumento
            t_drw_itemAfectado("id_catalogo") = t_obj_itemDocumento.a_int_id_catalogo
            t_drw_itemAfectado("id_bodega") = t_obj_itemDocumento.a_int_id_bodega
            t_drw_itemAfectado("cantidadEjecutado") = t_obj_itemDocumento.a_dbl_cantidadEjecutado
            t_drw_itemAfectado("totalEjecutado") = t_obj_itemDocumento.a_dbl_totalEjecutado
            p_dtt_itemsAfectados.Rows.Add(t_drw_itemAfectado)
        Next

        ' Document totals are recalculated once, after all items, so they reflect the executed
        ' values just set.
        t_str_query &= f_str_totalizarDocumento(p_int_idDocumento, False, p_eid, p_int_idUsuario)

        Return t_str_query
    End Function

    ''' <summary>
    ''' Walks one level up from a document to its parent and applies the executed quantities in
    ''' p_dtt_itemsAfectados to the parent's items. It then calls itself with the parent's id, so
    ''' the whole chain is updated. The mode parameter selects the action when directions differ:
    ''' "si" updates anyway, "noestablecido" only records the affected documents, and "no" stops.
    ''' The return value is always "".
    ''' </summary>
    Private Function f_str_actualizarItemsPadre(ByRef p_int_idDocumento As Integer, ByVal p_bol_planeado As Boolean, ByVal p_uid As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer, ByVal p_dtt_itemsAfectados As DataTable, Optional ByVal p_int_actualizaDocumentos As enu_actualizaDocumentosPadre = enu_actualizaDocumentosPadre.noestablecido) As String


        Dim t_obj_documento As doc_documento = New doc_documento(p_int_idDocumento, p_int_idUsuario)
        ' The parent is the document referenced by a_int_id_documento. When that is 0, a document
        ' with id 0 is loaded, and only its type is used further on.
        Dim t_obj_documentoPadre As New doc_documento(t_obj_documento.a_int_id_documento, p_int_idUsuario)
        Dim t_obj_tipoDocumento As New doc_tipoDocumento(t_obj_documento.a_int_id_tipodocumento, p_int_idUsuario)
        Dim t_obj_tipoDocumentoPadre As New doc_tipoDocumento(t_obj_documentoPadre.a_int_id_tipodocumento, p_int_idUsuario)
        Dim t_str_respuesta As String = ""

        ' When the document has no parent document, its items can still point to items in other
        ' documents. Those links are handled item by item here.
        If t_obj_documento.a_int_id_documento = 0 Then

            Dim t_dtt_itemsDoc As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento, "", "", p_eid)
            ' Items with id_itemDocumento=0 have no parent item. If every item is like that, the
            ' counts match and nothing is done. For example, with 3 items of which 1 is unlinked,
            ' 1 differs from 3, so the view is refiltered to the 2 linked items.
            Dim t_dtv_itemsHuerfanos As New DataView(t_dtt_itemsDoc, "id_itemDocumento=0", "", DataViewRowState.CurrentRows)
            If t_dtv_itemsHuerfanos.ToTable.Rows.Count <> t_dtt_itemsDoc.Rows.Count Then
                t_dtv_itemsHuerfanos.RowFilter = "id_itemDocumento>0"
                If p_int_actualizaDocumentos = enu_actualizaDocumentosPadre.si Then
                    f_str_actualizarItemsDocumentoPadres(t_dtv_itemsHuerfanos.ToTable, p_eid, p_uid, p_int_idUsuario)
                ElseIf p_int_actualizaDocumentos = enu_actualizaDocumentosPadre.noestablecido Then
                    ' The list is rebuilt with this document's id, then "$", then the descriptions
                    ' of the parent documents involved.
                    m_documentosContraFlujo = t_obj_documento.a_int_id & "$" & f_str_documentosAfectadosAlActualizarItems(t_dtv_itemsHuerfanos.ToTable, p_eid, p_int_idUsuario)
                End If
            End If

        Else
            ' An exit under an exit, or an entry under an entry, is a normal flow. The parent
            ' items take the quantities directly.
            If t_obj_tipoDocumento.a_bol_esSalida = t_obj_tipoDocumentoPadre.a_bol_esSalida Then
                t_str_respuesta = f_actualizarItemsDocumento(t_obj_documento, t_obj_tipoDocumento, p_dtt_itemsAfectados, p_bol_planeado, p_uid, p_eid, p_int_idUsuario, p_int_actualizaDocumentos)
                ' "_" means f_actualizarItemsDocumento stopped on a counter-flow parent in "no"
                ' mode. In that case the chain is not followed further.
                If t_str_respuesta <> "_" Then
                    f_str_confirmarItemsHuerfanos(p_int_idDocumento, t_obj_documentoPadre.a_int_id, p_eid, p_uid, p_int_idUsuario)
                    ' Work orders and requests end the upward walk. For any other parent type, the
                    ' call repeats with the item links moved up one level.
                    If t_obj_documentoPadre.a_int_id_tipodocumento <> enu_tipoDocumento.ot And t_obj_documentoPadre.a_int_id_tipodocumento <> enu_tipoDocumento.solicitud Then
                        Call f_str_actualizarItemsPadre(t_obj_documento.a_int_id_documento, p_bol_planeado, p_uid, p_eid, p_int_idUsuario, f_dtt_itemsAfectados(p_dtt_itemsAfectados), enu_actualizaDocumentosPadre.noestablecido)
                    End If
                End If
            ElseIf p_int_actualizaDocumentos <> enu_actualizaDocumentosPadre.no Then 'Porque además de no actualizar los padres, quiere decir que este otro padre ya fue actulizado
                If p_int_actualizaDocumentos = enu_actualizaDocumentosPadre.noestablecido Then
                    ' Each counter-flow pair is appended as ",parentId|childId" after the header
                    ' written at the top of the chain.
                    m_documentosContraFlujo &= "," & t_obj_documentoPadre.a_int_id & "|" & t_obj_documento.a_int_id
                    t_str_respuesta = f_actualizarItemsDocumento(t_obj_documento, t_obj_tipoDocumento, p_dtt_itemsAfectados, p_bol_planeado, p_uid, p_eid, p_int_idUsuario, IIf(a_bol_actualizarPadre, enu_actualizaDocumentosPadre.si, enu_actualizaDocumentosPadre.no))
                ElseIf p_int_actualizaDocumentos = enu_actualizaDocumentosPadre.si Then
                    t_str_respuesta = f_actualizarItemsDocumento(t_obj_documento, t_obj_tipoDocumento, p_dtt_itemsAfectados, p_bol_planeado, p_uid, p_eid, p_int_idUsuario, IIf(a_bol_actualizarPadre, enu_actualizaDocumentosPadre.si, enu_actualizaDocumentosPadre.no))
                    ' Non-return documents get a generated exit remission after their parent is
                    ' updated, then the chain continues upward. Returns stop here.
                    If t_obj_documento.a_int_id_subtipoDocumento <> enu_subTipoDocumento.devolucion Then
                        If t_str_respuesta <> "_" Then
                            t_str_respuesta = f_str_confirmarItemsHuerfanos(t_obj_documento.a_int_id, t_obj_documentoPadre.a_int_id, p_eid, p_uid, p_int_idUsuario)
                            s_nuevoDocSalida(t_obj_documento, t_obj_documentoPadre, p_int_idUsuario)
                            Call f_str_actualizarItemsPadre(t_obj_documento.a_int_id_documento, p_bol_planeado, p_uid, p_eid, p_int_idUsuario, f_dtt_itemsAfectados(p_dtt_itemsAfectados), enu_actualizaDocumentosPadre.noestablecido)
                        End If
                    Else
                        'remision de retorno
                    End If
                End If
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Changes the given table in place and returns the same instance. Each row's parent-item id is
    ''' replaced by that parent item's own parent link, which moves the rows one level up for the
    ''' next recursive call. For example, a row pointing to item 50, whose parent link is 20, ends
    ''' up pointing to 20, or to 0 if item 50 has none.
    ''' </summary>
    Private Shared Function f_dtt_itemsAfectados(ByVal p_dtt_itemsHijo As DataTable) As DataTable
        For Each t_drw_item As DataRow In p_dtt_itemsHijo.Rows
            t_drw_item("id_itemdocumento") = New doc_itemDocumento(t_drw_item("id_itemdocumento"), 0).a_int_id_itemDocumento
        Next
        Return p_dtt_itemsHijo
    End Function
    ''' <summary>
    ''' Declared without a return type and always returns "". The new exit document copies its
    ''' header from the parent, while its items are created from the current document.
    ''' </summary>
    Private Function s_nuevoDocSalida(ByVal t_obj_documento As doc_documento, ByVal t_obj_documentoPadre As doc_documento, ByVal p_int_idUsuario As Integer)
        'Caso hay un devolucion de peedido de entrada que modifica la cantidad ejecutada del pedido de entrada
        'entonces: tambien aplica para devoluciones de compra o venta 
        'generamos una remision de salida con los datos del pedido de entrada para descontar lo que se esta
        'devolviendo
        Dim t_obj_documentoSalida As New doc_documento_salida(p_int_idUsuario)
        t_obj_documentoSalida.a_int_id_documento = 0
        ' The initial state is looked up for the remission subtype, with the document's company id
        ' when the state table is multi-company and "01" otherwise.
        t_obj_documentoSalida.a_int_id_estadoTipoDocumento = f_int_estadoInicial(enu_subTipoDocumento.remision, IIf(Aplicacion.f_bol_tablaMultiempresa("doc_estadoTipoDocumento"), t_obj_documento.f_str_getEid(), "01"))
        t_obj_documentoSalida.a_int_id_subtipoDocumento = enu_subTipoDocumento.remision
        t_obj_documentoSalida.a_str_prefijo = New doc_subtipoDocumento(enu_subTipoDocumento.remision, p_int_idUsuario).a_str_prefijo
        t_obj_documentoSalida.a_dat_fecha_fh = t_obj_documentoPadre.a_dat_fecha_fh
        t_obj_documentoSalida.a_dat_fechaLimite_fh = t_obj_documentoPadre.a_dat_fechaLimite_fh
        t_obj_documentoSalida.a_dat_fechaSugerida_fh = t_obj_documentoPadre.a_dat_fechaSugerida_fh
        t_obj_documentoSalida.a_dbl_costo = t_obj_documentoPadre.a_dbl_costo
        t_obj_documentoSalida.a_dbl_descuento = t_obj_documentoPadre.a_dbl_descuento
        t_obj_documentoSalida.a_dbl_iva = t_obj_documentoPadre.a_dbl_iva
        t_obj_documentoSalida.a_dbl_rentabilidad = t_obj_documentoPadre.a_dbl_rentabilidad
        t_obj_documentoSalida.a_dbl_subtotal = t_obj_documentoPadre.a_dbl_subtotal
        t_obj_documentoSalida.a_dbl_total = t_obj_documentoPadre.a_dbl_total
        t_obj_documentoSalida.a_dbl_trm = t_obj_documentoPadre.a_dbl_trm
        t_obj_documentoSalida.a_int_id_moneda = t_obj_documentoPadre.a_int_id_moneda
        t_obj_documentoSalida.a_int_id_prioridadDocumento = t_obj_documentoPadre.a_int_id_prioridadDocumento
        t_obj_documentoSalida.a_int_id_tercero_cliente = t_obj_documentoPadre.a_int_id_tercero_cliente
        t_obj_documentoSalida.a_int_id_tercero_proveedor = t_obj_documentoPadre.a_int_id_tercero_proveedor
        t_obj_documentoSalida.a_str_documento = t_obj_documentoPadre.a_str_documento
        t_obj_documentoSalida.a_str_documento_codigo = t_obj_documentoPadre.a_str_documento_codigo
        t_obj_documentoSalida.a_str_documento_salida = t_obj_documentoPadre.a_str_documento
        ' The insert must run before the items are created, because the items need the new
        ' document's id.
        t_obj_documentoSalida.f_strInsertar(t_obj_documento.f_str_getUid(), t_obj_documento.f_str_getEid(), Nothing)
        'creamos los items del nuevo documento de salida
        Call f_str_crearItemsDelNuevoDocumento(t_obj_documento.a_int_id, t_obj_documentoSalida.a_int_id_tipodocumento, t_obj_documento.a_int_id_documento, t_obj_documentoSalida.a_int_id, t_obj_documento.f_str_getUid, t_obj_documento.f_str_getEid, p_int_idUsuario)
        'ahora cerramos el nuevo documento de salida
        Call f_str_cambiarEstadoDocumento(t_obj_documentoSalida, f_int_estadoDocumento("CER", enu_tipoDocumento.salida, t_obj_documento.f_str_getEid), t_obj_documento.f_str_getEid, t_obj_documento.f_str_getUid, p_int_idUsuario, "", "", "", Date.MinValue, True, Nothing, Nothing, Nothing)
        Return ""
    End Function

    ''' <summary>
    ''' For each affected row that has a parent item, loads that item and its document. In the same
    ''' direction, the executed quantity is added and the item is saved. In counter-flow, the mode
    ''' decides the action. Processing stops and "_" is returned as soon as a counter-flow parent is
    ''' met in "no" mode; otherwise the result is "".
    ''' </summary>
    Private Function f_actualizarItemsDocumento(ByVal p_obj_documento As doc_documento, ByVal p_tipoDocumento As doc_tipoDocumento, ByVal p_dtt_items As DataTable, ByVal p_bol_planeado As Boolean, ByVal p_uid As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer, ByVal p_int_actualizaDocumentos As enu_actualizaDocumentosPadre) As String

        For Each t_drw_item As DataRow In p_dtt_items.Rows
            ' Rows with parent-item id 0 have nothing to update above them and are skipped.
            If CInt(t_drw_item("id_itemDocumento")) > 0 Then
                Dim t_obj_item As doc_itemDocumento = New doc_itemDocumento(t_drw_item("id_itemDocumento"), p_int_idUsuario)
                Dim t_obj_documentoPadre As New doc_documento(t_obj_item.a_int_id_documento, p_int_idUsuario)
                Dim t_obj_tipoDocumentoPadre As New doc_tipoDocumento(t_obj_documentoPadre.a_int_id_tipodocumento, p_int_idUsuario)
                'Para cuando es un documento de entrada...
                If t_obj_tipoDocumentoPadre.a_bol_esSalida = p_tipoDocumento.a_bol_esSalida Then
                    ' The child's executed quantity is added to the parent's, and the parent item
                    ' takes on the child's warehouse.
                    t_obj_item.a_dbl_cantidadEjecutado += t_drw_item("cantidadEjecutado")
                    t_obj_item.a_int_id_bodega = t_drw_item("id_bodega")
                    f_str_guardarItemDocumento(t_obj_item, p_obj_documento.a_int_id_tipodocumento, p_bol_planeado, Nothing, p_uid, p_eid, p_int_idUsuario, True, -1, 0, "")
                Else
                    If p_int_actualizaDocumentos = enu_actualizaDocumentosPadre.noestablecido Then
                        ' Only the pair of documents is recorded. The parent item is left
                        ' unchanged.
                        m_documentosContraFlujo &= "," & t_obj_documentoPadre.a_int_id & "|" & p_obj_documento.a_int_id
                    Else
                        If p_int_actualizaDocumentos = enu_actualizaDocumentosPadre.si Then
                            ' A cost of -1 is passed to the save when the old item is not a
                            ' return.
                            Dim t_dbl_costoEjecutado As Double = -1
                            Dim t_obj_viejoItem As doc_itemDocumento = New doc_itemDocumento(t_drw_item("id"), p_int_idUsuario)
                            t_obj_item.a_int_id_bodega = t_drw_item("id_bodega")
                            If f_bln_esDevolucion(t_obj_viejoItem) = True Then
                                t_obj_item.a_dbl_cantidadEjecutado -= t_drw_item("cantidadEjecutado")
                                ' A return lowers the parent's executed quantity and cost. For
                                ' example, a parent cost of 500 with 2 units returned at 100 each
                                ' gives 500 - 2*100 = 300.
                                t_dbl_costoEjecutado = t_obj_item.a_dbl_costoEjecutado - (t_drw_item("cantidadEjecutado") * f_dbl_valorUnitarioDevolucion(t_obj_viejoItem))
                            End If
                            f_str_guardarItemDocumento(t_obj_item, p_obj_documento.a_int_id_tipodocumento, p_bol_planeado, Nothing, p_uid, p_eid, p_int_idUsuario, True, t_dbl_costoEjecutado, 0, "")
                        ElseIf p_int_actualizaDocumentos = enu_actualizaDocumentosPadre.no Then
                            Return "_"
                        End If
                    End If
                End If
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Makes sure every catalog in a child document has a matching item in the parent document. It
    ''' works in two passes and returns the accumulated statement text.
    ''' </summary>
    Private Function f_str_confirmarItemsHuerfanos(ByVal p_int_idDocumento As Integer, ByVal p_int_idDocumentoPadre As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer) As String
        'revisamos que no hayan items hijos sin confirmacion
        Dim t_dtt_items As DataTable
        Dim t_str_query As String = ""
        Dim t_dtv_items As DataView
        Dim t_int_id_item As Integer = 0
        Dim t_obj_itemDocumento As doc_itemDocumento
        ' First pass, for child catalogs that do not exist among the parent's active items at all.
        t_dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento & " and id_catalogo>0 and id_catalogo not in (select id_catalogo from doc_itemDocumento where active=1 and id_documento=" & p_int_idDocumentoPadre & ")", "", "id", p_eid)
        For Each t_drw_item As DataRow In t_dtt_items.Rows
            t_obj_itemDocumento = New doc_itemDocumento(t_drw_item("id"), p_int_idUsuario)
            ' Setting the id to 0 and clearing the planned values turns the loaded child item into
            ' a new parent item. Only its executed figures are carried over.
            t_obj_itemDocumento.a_int_id = 0
            t_obj_itemDocumento.a_int_id_itemDocumento_superior = 0
            t_obj_itemDocumento.a_int_id_documento = p_int_idDocumentoPadre
            t_obj_itemDocumento.a_dbl_cantidadPlaneado = 0
            t_obj_itemDocumento.a_dbl_costoPlaneado = 0
            t_obj_itemDocumento.a_dbl_dtoPlaneado = 0
            t_obj_itemDocumento.a_dbl_ivaPlaneado = 0
            t_obj_itemDocumento.a_dbl_subtotalPlaneado = 0
            t_obj_itemDocumento.a_dbl_totalPlaneado = 0
            t_obj_itemDocumento.a_dbl_valorUnitarioPlaneado = 0
            t_str_query &= f_str_guardarItemDocumento(t_obj_itemDocumento, New doc_documento(p_int_idDocumento, 0).a_int_id_tipodocumento, False, Nothing, p_uid, p_eid, p_int_idUsuario, False, t_obj_itemDocumento.a_dbl_costoEjecutado, 0, "")
            ' The id read back after the save is used as the new parent item's id. The child is
            ' reloaded so that only its link changes, not the fields cleared above.
            t_int_id_item = t_obj_itemDocumento.a_int_id
            t_obj_itemDocumento = New doc_itemDocumento(t_drw_item("id"), p_int_idUsuario)
            t_obj_itemDocumento.a_int_id_itemDocumento = t_int_id_item
            t_str_query &= t_obj_itemDocumento.f_strActualizar(Nothing)
        Next

        ' The second pass runs only when the first pass produced no statement text.
        If t_str_query = "" Then
            ' Second pass, for unlinked child items whose catalog already exists in the parent.
            t_dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento & " and id_itemdocumento=0 and id_catalogo>0 and id_catalogo in(select id_catalogo from doc_itemdocumento where active=1 and id_documento=" & p_int_idDocumentoPadre & ")", "", "id,id_catalogo", p_eid)
            If t_dtt_items.Rows.Count > 0 Then

                ' The parent's items for those catalogs are loaded sorted by catalog, so each
                ' child is linked to the first parent item found with the same catalog.
                t_dtv_items = New DataView(doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumentoPadre & " and id_catalogo in (" & Miscelanea.f_str_campoToComas(t_dtt_items, "id_catalogo", ",") & ")", "id_catalogo", "id,id_catalogo", ""), "", "", DataViewRowState.CurrentRows)
                For Each t_drw_item As DataRow In t_dtt_items.Rows
                    t_obj_itemDocumento = New doc_itemDocumento(t_drw_item("id"), p_int_idUsuario)
                    t_dtv_items.RowFilter = "id_catalogo=" & t_drw_item("id_catalogo")
                    ' If no parent item with this catalog is found, the child stays unlinked and
                    ' nothing is written for it.
                    If t_dtv_items.Count > 0 Then
                        t_obj_itemDocumento.a_int_id_itemDocumento = t_dtv_items(0)("id")
                        t_str_query &= t_obj_itemDocumento.f_strActualizar(Nothing)
                    End If
                Next


            End If
        End If
        Return t_str_query
    End Function

    ''' <summary>
    ''' Builds a display list of the distinct parent documents referenced by the given items. Each
    ''' entry is ",prefix - number  document". The rows must include the column
    ''' doc_itemDocumento_padre_id_documento, which the full item listing used by the caller
    ''' contains.
    ''' </summary>
    Private Function f_str_documentosAfectadosAlActualizarItems(ByVal p_dtt_itemsConPadre As DataTable, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim t_str_documentosAfectados As String = ""
        Dim t_int_id_documento As Integer
        Dim t_obj_documento As doc_documento
        Dim t_arl_documentosAfectados As New ArrayList
        For Each t_drw_item As DataRow In p_dtt_itemsConPadre.Rows
            t_int_id_documento = t_drw_item("doc_itemDocumento_padre_id_documento")
            ' The ArrayList keeps each parent document id only once, so a document with several
            ' linked items is listed a single time.
            If t_arl_documentosAfectados.IndexOf(t_int_id_documento) < 0 Then
                t_arl_documentosAfectados.Add(t_int_id_documento)
                t_obj_documento = New doc_documento(t_int_id_documento, p_int_idUsuario)
                t_str_documentosAfectados &= "," & t_obj_documento.a_str_prefijo & " - " & t_obj_documento.a_int_documento_numero & "  " & t_obj_documento.a_str_documento
            End If
        Next
        If t_str_documentosAfectados = "" Then
            Return ""
        Else
            Return t_str_documentosAfectados
        End If

    End Function
End Class
