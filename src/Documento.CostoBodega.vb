' Builds an outgoing (salida) document from a requisition, works out a warehouse unit cost under
' the configured cost strategy, adds up invoiceable item values and sibling-document quantities,
' joins technical report text fields, and copies items between documents. Data objects are loaded
' by id through their constructors, and tables are read through filter strings built in place.
' f_str_crearSalida runs in a fixed order: insert, then history, then comment replication. Each
' step runs only when the one before it returned an empty string. Both cost functions read the
' strategy from gen_config on every call and return -1 when no strategy row exists.
Imports System.Data.OleDb
Imports capadatos.samm_datos
Imports Newtonsoft.Json.Linq

Imports System.Web.Script.Services
Imports System.Web.Services
Imports Newtonsoft.Json
Imports adminConfig

Partial Public Class Documento
    ''' <summary>
    ''' Creates a salida for requisition p_int_idRQ and returns "" on success or an error text.
    ''' p_obj_salida is replaced with a new object before anything is saved, so the caller receives
    ''' it even when a later step fails.
    ''' </summary>
    Private Shared Function f_str_crearSalida(ByVal p_int_idRQ As Integer, ByVal p_int_tipoSalida As Integer, ByVal p_str_observaciones As String, ByRef p_obj_salida As doc_documento_salida, ByVal p_str_codigo As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuarioRecibe As Integer) As String
        Dim l_obj_rq As New doc_documento_requisicion(p_int_idRQ, p_int_idUsuario)
        p_obj_salida = New doc_documento_salida(0, p_int_idUsuario)
        Dim l_str_retorno As String = ""
        ' Header data, delivery data and dates are copied from the requisition. The observations,
        ' receiving user, code and subtype come from the caller.
        p_obj_salida.a_str_documento_salida = l_obj_rq.a_str_documento_requisicion
        p_obj_salida.a_str_telefonoEntrega = l_obj_rq.a_str_telefonoEntrega
        p_obj_salida.a_str_direccionEntrega = l_obj_rq.a_str_direccionEntrega
        p_obj_salida.a_str_asunto = l_obj_rq.a_str_asunto
        p_obj_salida.a_str_observaciones = p_str_observaciones
        p_obj_salida.a_str_solicitante = l_obj_rq.a_str_solicitante
        p_obj_salida.a_int_id_usuario_recibe = p_int_idUsuarioRecibe
        p_obj_salida.a_int_id_sucursal = l_obj_rq.a_int_id_sucursal
        Dim l_obj_docPadre As New doc_documento(0, p_int_idUsuario)
        p_obj_salida.a_str_documento_codigo = p_str_codigo
        Dim l_obj_subtipoDocumento As New doc_subtipoDocumento(p_int_tipoSalida, -1)
        ' The document number and prefix are read from the subtype's consecutivo and prefijo at
        ' build time.
        p_obj_salida.a_int_documento_numero = l_obj_subtipoDocumento.a_int_consecutivo
        p_obj_salida.a_str_prefijo = l_obj_subtipoDocumento.a_str_prefijo
        ' All monetary totals and the TRM start at zero on the new document.
        p_obj_salida.a_dbl_subtotal = 0
        p_obj_salida.a_dbl_descuento = 0
        p_obj_salida.a_dbl_iva = 0
        p_obj_salida.a_dbl_total = 0
        p_obj_salida.a_dbl_costo = 0
        p_obj_salida.a_dbl_rentabilidad = 0
        p_obj_salida.a_dbl_trm = 0
        p_obj_salida.a_dat_fecha_fh = Now
        p_obj_salida.a_dat_fechaSugerida_fh = l_obj_rq.a_dat_fechaSugerida_fh
        p_obj_salida.a_dat_fechaCierre_ff = l_obj_rq.a_dat_fechaCierre_ff
        p_obj_salida.a_int_id_subtipoDocumento = p_int_tipoSalida
        p_obj_salida.a_int_id_tercero_cliente = l_obj_rq.a_int_id_tercero_cliente
        p_obj_salida.a_int_id_documento = p_int_idRQ
        p_obj_salida.a_int_id_tercero_proveedor = l_obj_rq.a_int_id_tercero_proveedor
        Dim l_dt_prioridades As System.Data.DataTable
        Dim l_obj_prioridad As New doc_prioridadDocumento(l_obj_rq.a_int_id_prioridadDocumento, p_int_idUsuario)
        ' Looks up the priority with the same code as the requisition's priority, but for
        ' tipoDocumento 6, doubling single quotes in the code. If no row matches, the priority and
        ' fechaLimite keep the constructor's values.
        l_dt_prioridades = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & Replace(l_obj_prioridad.a_str_prioridadDocumento_codigo, "'", "''") & "' and id_tipoDocumento=" & 6, "", "id", p_str_eid)
        If l_dt_prioridades.Rows.Count > 0 Then
            p_obj_salida.a_int_id_prioridadDocumento = CInt(l_dt_prioridades.Rows(0).Item("id"))
            p_obj_salida.a_dat_fechaLimite_fh = f_dat_fechaLimite(p_obj_salida.a_int_id_prioridadDocumento, Now, p_int_idUsuario)
        End If
        p_obj_salida.a_int_id_moneda = 1
        p_obj_salida.a_int_id_motivoestado = 0
        ' The initial state is resolved from the salida subtype, not copied from the requisition.
        p_obj_salida.a_int_id_estadoTipoDocumento = f_int_estadoInicial(p_obj_salida.a_int_id_subtipoDocumento, p_str_eid)

        Dim l_obj_documento As New doc_documento(p_obj_salida.a_int_id_documento, p_int_idUsuario)
        ' The flow from the parent's subtype and current state to the salida subtype must be
        ' configured. When it is sinConfiguracion, nothing is inserted and "errorFlujoDocumento"
        ' is returned.
        Dim l_int_replicarItems As enu_replicarItems = f_int_validaReplicarItemsEnFlujoDocumento(l_obj_documento.a_int_id_subtipoDocumento, l_obj_documento.a_int_id_estadoTipoDocumento, p_obj_salida.a_int_id_subtipoDocumento, p_str_eid)
        If l_int_replicarItems <> enu_replicarItems.sinConfiguracion Then
            l_str_retorno = p_obj_salida.f_strInsertar(p_str_uid, p_str_eid, Nothing)
        Else
            l_str_retorno = "errorFlujoDocumento"
        End If

        ' History is written only after a successful insert, using the salida's initial state.
        If l_str_retorno = "" Then
            l_str_retorno = New Documento().f_str_agregarHistorico(p_obj_salida, p_obj_salida.a_int_id_estadoTipoDocumento, p_str_eid, p_str_uid, p_int_idUsuario, "")
        End If

        If l_str_retorno = "" Then 'replicar comentarios de la requisición
            With New Documento()
                ' Comments are copied from the requisition id to the new salida's id.
                l_str_retorno = .f_str_replicarComentarios(p_obj_salida.a_int_id_documento, p_obj_salida.a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
            End With
        End If
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' Recursively sums planned value for an item tree. An item with catalog 0 acts as a group and
    ''' adds up its children, found by id_itemDocumento_superior. A leaf adds valorUnitarioPlaneado
    ''' × cantidadPlaneado only when its catalog is included in the invoice. Example: a group with
    ''' child A (10 × 3, included) and child B (excluded) returns 30. A group with no children
    ''' returns 0.
    ''' </summary>
    Public Shared Function f_dbl_sumatoriaItemsFacturaTodo(ByVal p_int_idItem As Integer, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As Double
        Dim l_obj_item As New doc_itemDocumento(p_int_idItem, p_int_idUsuario)
        Dim l_dbl_retorno As Double = 0
        If l_obj_item.a_int_id_catalogo = 0 Then
            Dim l_dt_hijos As System.Data.DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_itemDocumento_superior=" & p_int_idItem, "", "id,id_itemdocumento_superior as id_sup,valorUnitarioPlaneado,cantidadPlaneado", p_eid)
            For Each l_row_item As DataRow In l_dt_hijos.Rows
                l_dbl_retorno += f_dbl_sumatoriaItemsFacturaTodo(CInt(l_row_item.Item("id")), p_eid, p_int_idUsuario)
            Next
        Else
            Dim l_obj_catalogo As New cat_catalogo(l_obj_item.a_int_id_catalogo, p_int_idUsuario)
            If Catalogo.f_bln_incluidoEnFacturaTodo(l_obj_catalogo) Then
                l_dbl_retorno = l_obj_item.a_dbl_valorUnitarioPlaneado * l_obj_item.a_dbl_cantidadPlaneado
            Else
                l_dbl_retorno = 0
            End If

        End If
        Return l_dbl_retorno
    End Function
    ''' <summary>
    ''' Returns the new warehouse unit cost after an entry of p_item. It returns -1 if there is no
    ''' strategy row, or if the stored strategy is none of the three handled values.
    ''' </summary>
    Private Function f_dbl_costoEnBodega(ByVal p_item As doc_itemDocumento, ByVal p_dbl_trm As Double, ByVal p_cat_bodega As cat_catalogo_bodega) As Double
        Dim l_dbl_valorUnitario As Double = p_item.a_dbl_valorUnitarioPlaneado
        Dim l_dbl_nuevoPrecio As Double = -1
        Dim l_int_estrategiaCosto As enu_estrategiaCosto


        ' The strategy row is read under the item's company when gen_config is multi-company, and
        ' under "01" otherwise.
        Dim l_dt_estrategia As System.Data.DataTable = gen_config.f_dttgen_configes("config='" & enu_config.estrategiaCosto.ToString & "'", "", "valor", IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), p_item.f_str_getEid, "01"))
        If l_dt_estrategia.Rows.Count > 0 Then
            l_int_estrategiaCosto = CInt(l_dt_estrategia.Rows(0).Item("valor"))
            ' A positive TRM converts the unit value. A TRM of zero or below leaves it unchanged.
            If p_dbl_trm > 0 Then
                l_dbl_valorUnitario *= p_dbl_trm
            End If


            ' With no current warehouse cost, the entry's discounted price is the cost. Example:
            ' price 100 with porcdto 10 gives 90.
            If p_cat_bodega.a_dbl_costo = 0 Then
                l_dbl_nuevoPrecio = l_dbl_valorUnitario - (l_dbl_valorUnitario * (p_item.a_dbl_porcdto / 100))
            Else
                If l_int_estrategiaCosto = enu_estrategiaCosto.promedio Then
                    If p_cat_bodega.a_dbl_existencia <> 0 Then
                        ' This weighted average treats existencia as already including the
                        ' entering quantity, so that quantity is subtracted back out. Example:
                        ' existencia 10, cost 50, entry of 4 at 80 with no discount gives
                        ' ((10−4)×50 + 80×4)/10 = 62. Zero existencia gives 0.
                        l_dbl_nuevoPrecio = (((p_cat_bodega.a_dbl_existencia - p_item.a_dbl_cantidadPlaneado) * p_cat_bodega.a_dbl_costo) + ((l_dbl_valorUnitario - (l_dbl_valorUnitario * (p_item.a_dbl_porcdto / 100))) * p_item.a_dbl_cantidadPlaneado)) / p_cat_bodega.a_dbl_existencia
                    Else
                        l_dbl_nuevoPrecio = 0
                    End If
                ElseIf l_int_estrategiaCosto = enu_estrategiaCosto.ultimo Then
                    l_dbl_nuevoPrecio = l_dbl_valorUnitario - (l_dbl_valorUnitario * (p_item.a_dbl_porcdto / 100))
                ElseIf l_int_estrategiaCosto = enu_estrategiaCosto.maximo Then
                    ' Maximo keeps whichever is larger: the discounted entry price or the current
                    ' warehouse cost.
                    If l_dbl_valorUnitario - (l_dbl_valorUnitario * (p_item.a_dbl_porcdto / 100)) > p_cat_bodega.a_dbl_costo Then
                        l_dbl_nuevoPrecio = l_dbl_valorUnitario - (l_dbl_valorUnitario * (p_item.a_dbl_porcdto / 100))
                    Else
                        l_dbl_nuevoPrecio = p_cat_bodega.a_dbl_costo
                    End If
                End If

            End If
        End If

        Return l_dbl_nuevoPrecio
    End Function

    ''' <summary>
    ''' Transfer variant of f_dbl_costoEnBodega. The unit value is costoPlaneado / cantidadPlaneado
    ''' and no discount is applied. With cantidadPlaneado 0, the Double division yields Infinity or
    ''' NaN rather than raising an error.
    ''' </summary>
    Private Function f_dbl_costoEnBodegaParaTraslado(ByVal p_item As doc_itemDocumento, ByVal p_dbl_trm As Double, ByVal p_cat_bodega As cat_catalogo_bodega) As Double
        Dim l_dbl_valorUnitario As Double = p_item.a_dbl_costoPlaneado / p_item.a_dbl_cantidadPlaneado
        Dim l_dbl_nuevoPrecio As Double = -1
        Dim l_int_estrategiaCosto As enu_estrategiaCosto


        Dim l_dt_estrategia As System.Data.DataTable = gen_config.f_dttgen_configes("config='" & enu_config.estrategiaCosto.ToString & "'", "", "valor", IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), p_item.f_str_getEid, "01"))
        If l_dt_estrategia.Rows.Count > 0 Then
            l_int_estrategiaCosto = CInt(l_dt_estrategia.Rows(0).Item("valor"))
            If p_dbl_trm > 0 Then
                l_dbl_valorUnitario *= p_dbl_trm
            End If


            If p_cat_bodega.a_dbl_costo = 0 Then ' Si el costo de la bodega es 0, el costo se mantiene y el valor de entrada se actualiza
                l_dbl_nuevoPrecio = l_dbl_valorUnitario
            Else
                If p_cat_bodega.a_dbl_existencia = 0 Then ' Si la existencia es 0, el costo se mantiene y el valor de entrada se actualiza
                    ' Unlike f_dbl_costoEnBodega, which returns 0 here, zero existencia makes the
                    ' entry's unit value the cost.
                    l_dbl_nuevoPrecio = l_dbl_valorUnitario
                Else
                    If l_int_estrategiaCosto = enu_estrategiaCosto.promedio Then
                        ' Same weighted average without a discount. Example: existencia 10, cost
                        ' 50, transfer of 4 at unit 80 gives (6×50 + 4×80)/10 = 62.
                        l_dbl_nuevoPrecio = (((p_cat_bodega.a_dbl_existencia - p_item.a_dbl_cantidadPlaneado) * p_cat_bodega.a_dbl_costo) + l_dbl_valorUnitario * p_item.a_dbl_cantidadPlaneado) / p_cat_bodega.a_dbl_existencia
                    ElseIf l_int_estrategiaCosto = enu_estrategiaCosto.ultimo Then
                        l_dbl_nuevoPrecio = l_dbl_valorUnitario
                    ElseIf l_int_estrategiaCosto = enu_estrategiaCosto.maximo Then
                        If l_dbl_valorUnitario > p_cat_bodega.a_dbl_costo Then
                            l_dbl_nuevoPrecio = l_dbl_valorUnitario
                        Else
                            l_dbl_nuevoPrecio = p_cat_bodega.a_dbl_costo
                        End If
                    End If
                End If
            End If
        End If

        Return l_dbl_nuevoPrecio
    End Function
    ''' <summary>
    ''' Sums cantidadPlaneado of every item copied from source item p_int_idItem across all
    ''' documents that share p_int_idDocumento's parent and tipoDocumento, leaving out cancelled
    ''' (CAN) ones. The document itself is included in the sum.
    ''' </summary>
    Public Shared Function f_dbl_cantidadSolicitadaItemsHermanos(ByVal p_int_idDocumento As Integer, ByVal p_int_idItem As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As Double
        Dim l_obj_documento As New doc_documento(p_int_idDocumento, p_int_idUsuario)
        ' This query runs before the parent check, using the parent id as loaded, even when that
        ' id is 0.
        Dim l_dt_documentosHermano As System.Data.DataTable = doc_documento.f_dttdoc_documentos("[id_documento]=" & l_obj_documento.a_int_id_documento & " and [id_estadoTipoDocumento] not in (select id from doc_estadoTipoDocumento where estadoTipoDocumento_codigo='CAN') and [doc_subtipoDocumento_id_tipoDocumento] = " & l_obj_documento.a_int_id_tipodocumento, "", "id", p_str_eid)
        Dim l_dbl_cantidadSolicitada As Double = 0
        ' A document with no parent yields 0, whatever the query returned.
        If l_obj_documento.a_int_id_documento > 0 Then
            For Each l_row_documento As System.Data.DataRow In l_dt_documentosHermano.Rows
                Dim l_dt_itemsHermanos As System.Data.DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("[id_documento]=" & l_row_documento.Item("id") & "and [id_itemDocumento]=" & p_int_idItem, "", "id,cantidadPlaneado", p_str_eid)
                For Each l_row_itemHermano As System.Data.DataRow In l_dt_itemsHermanos.Rows
                    ' Matches come from f_int_crearItemDocumento, which stores the source item's
                    ' id in id_itemDocumento on each copy.
                    l_dbl_cantidadSolicitada += l_row_itemHermano.Item("cantidadPlaneado")
                Next
            Next
        End If
        Return l_dbl_cantidadSolicitada
    End Function

#Region "Se usaba antes de añadir los complementos en cada trabajo"


    ''' <summary>
    ''' Joins the trabajos text of the rows for report p_int_idReporte, newest fechaCreacion first,
    ''' separated by single spaces. With no rows, it returns "".
    ''' </summary>
    Public Shared Function f_str_recalcularTrabajos(ByVal p_int_idReporte As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
        Dim l_dt_trabajos As System.Data.DataTable

        Dim l_str_trabajos As String = ""

        l_dt_trabajos = ort_reporteTecnico.f_dttort_reporteTecnicos("[id]=" & p_int_idReporte, "[fechaCreacion] desc", "trabajos", p_str_eid)
        For Each l_row_reporte As DataRow In l_dt_trabajos.Rows
            If l_str_trabajos <> "" Then
                l_str_trabajos &= " " & l_row_reporte.Item("trabajos")
            Else
                l_str_trabajos &= l_row_reporte.Item("trabajos")
            End If

        Next
        Return l_str_trabajos
    End Function

    ''' <summary>
    ''' Same joining as f_str_recalcularTrabajos, applied to the recomendaciones column.
    ''' </summary>
    Public Shared Function f_str_recalcularRecomendaciones(ByVal p_int_idReporte As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
        Dim l_dt_recomendaciones As System.Data.DataTable
        Dim l_str_recomendaciones As String = ""

        l_dt_recomendaciones = ort_reporteTecnico.f_dttort_reporteTecnicos("[id]=" & p_int_idReporte, "[fechaCreacion] desc", "recomendaciones", p_str_eid)
        For Each l_row_recomendacion As DataRow In l_dt_recomendaciones.Rows
            If l_str_recomendaciones <> "" Then
                l_str_recomendaciones &= " " & l_row_recomendacion.Item("recomendaciones")
            Else
                l_str_recomendaciones &= l_row_recomendacion.Item("recomendaciones")
            End If

        Next
        Return l_str_recomendaciones
    End Function

    ''' <summary>
    ''' Same joining as f_str_recalcularTrabajos, applied to the compromisos column.
    ''' </summary>
    Public Shared Function f_str_recalcularCompromisos(ByVal p_int_idReporte As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
        Dim l_dt_compromisos As System.Data.DataTable
        Dim l_str_compromisos As String = ""

        l_dt_compromisos = ort_reporteTecnico.f_dttort_reporteTecnicos("[id]=" & p_int_idReporte, "[fechaCreacion] desc", "compromisos", p_str_eid)

        For Each l_row_compromiso As DataRow In l_dt_compromisos.Rows
            If l_str_compromisos <> "" Then
                l_str_compromisos &= " " & l_row_compromiso.Item("compromisos")
            Else
                l_str_compromisos &= l_row_compromiso.Item("compromisos")
            End If

        Next
        Return l_str_compromisos
    End Function
#End Region


    ''' <summary>
    ''' Copies item p_int_idItemPadre into document p_int_idDocumento under p_int_idItemSuperior,
    ''' saves the copy and returns the id read from it after saving.
    ''' </summary>
    Public Shared Function f_int_crearItemDocumento(ByVal p_int_idItemPadre As Integer, ByVal p_int_idItemSuperior As Integer, ByVal p_int_idDocumento As Integer, ByVal p_uid As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As Integer
        Dim l_obj_itemACopiar As New doc_itemDocumento(p_int_idItemPadre, p_int_idUsuario)

        Dim l_obj_doc As New doc_documento(p_int_idDocumento, p_int_idUsuario)
        ' The target document's parent is loaded only for its tipoDocumento, which is checked
        ' together with the target's subtype.
        Dim l_obj_docPadre As New doc_documento(l_obj_doc.a_int_id_documento, p_int_idUsuario)

        Dim l_int_subTipoDoc As Integer = l_obj_doc.a_int_id_subtipoDocumento
        Dim l_int_tipoDoc As Integer = l_obj_docPadre.a_int_id_tipodocumento

        With l_obj_itemACopiar
            .a_int_id_documento = p_int_idDocumento
            ' The copy keeps a link back to its source item, which
            ' f_dbl_cantidadSolicitadaItemsHermanos uses to find sibling quantities.
            .a_int_id_itemDocumento = p_int_idItemPadre
            .a_int_id_itemDocumento_superior = p_int_idItemSuperior

            ' For subtype 12 under a parent of tipo 2, the planned quantity is taken from the
            ' executed quantity.
            If l_int_subTipoDoc = 12 And l_int_tipoDoc = 2 Then
                .a_dbl_cantidadPlaneado = .a_dbl_cantidadEjecutado
            End If

            ' Clearing the id separates the copy from the source record. The id returned at the
            ' end is whatever the save leaves on the object.
            .a_int_id = 0
            If l_obj_doc.a_int_id_subtipoDocumento = enu_subTipoDocumento.devolucion Then
                ' For a devolucion, the unit value is executed cost divided by executed quantity,
                ' computed before s_limpiarEjecutadoEnItem runs on the item. An executed quantity
                ' of 0 yields Infinity or NaN.
                .a_dbl_valorUnitarioPlaneado = .a_dbl_costoEjecutado / .a_dbl_cantidadEjecutado
            End If
            s_limpiarEjecutadoEnItem(l_obj_itemACopiar)
            f_str_guardarItemDocumento(l_obj_itemACopiar, True, p_uid, p_eid, p_int_idUsuario, True, 0, "")
        End With
        Return l_obj_itemACopiar.a_int_id()
    End Function
End Class
