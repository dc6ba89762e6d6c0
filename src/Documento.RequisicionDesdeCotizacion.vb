' Builds a requisition document from a quote, moves a quote to its APR state, and derives a
' remision (exit) document from a purchase order. The requisition path inserts the header and its
' first state-history row. It then copies content from one of three sources: the quote's parent
' order, a given parent order whose state is advanced through the document flow table, or the
' quote itself. Afterwards it relinks each new item to its source item. The purchase-order path
' creates the exit header first and only afterwards copies and relinks items. Most steps report
' failures as appended error text, and several later steps run only while that text is empty.
Imports capadatos
Imports System.Web
Imports System.Web.Services.Protocols
Imports System.Math
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json

Partial Public Class Documento
#Region "Metodos Friend"

    ''' <summary>
    ''' p_bol_crearOt picks the source. When False, the quote itself, or its parent document, feeds
    ''' items, attributes and comments. When True, the order given by p_int_idPadre feeds them, or
    ''' the quote's parent document when p_int_idPadre is 0. Errors accumulate in t_str_error, and
    ''' the item-linking block runs only if both inserts left it empty.
    ''' </summary>
    Private Shared Sub s_crearRequisicion(ByVal p_obj_cotizacion As samm_datos.doc_documento_cotizacion, ByVal p_int_idPadre As Integer,
                                          ByVal p_int_idSubtipoRQ As Integer, ByVal p_bol_crearOt As Boolean,
                                          ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String,
                                          ByVal p_str_uid As String, ByRef t_str_error As String)
        Dim v_obj_requisicion As New samm_datos.doc_documento_requisicion(p_int_idUsuario)
        Dim v_dttr_items As DataTable
        Dim v_obj_do As samm_datos.doc_documento_ot = Nothing
        Dim v_obj_documento As samm_datos.doc_documento = Nothing
        Dim v_dttd_doci As DataTable = Nothing
        Dim v_obj_doc_ddi As samm_datos.doc_itemDocumento
        Dim r_obj_item As DataRow
        Dim v_obj_estado As samm_datos.doc_documento_estadoTipoDocumento
        Dim v_obj_sucursal As New samm_datos.ter_sucursal(p_obj_cotizacion.a_int_id_sucursal, 0)
        Dim v_obj_tercero As New samm_datos.ter_tercero(p_obj_cotizacion.a_int_id_tercero_cliente, 0)
        Dim v_dttr_prioridad As DataTable = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & _
                                                                                                           Replace(New samm_datos.doc_prioridadDocumento(p_obj_cotizacion.a_int_id_prioridadDocumento, 0).a_str_prioridadDocumento_codigo, "'", "''") & "' and id_tipodocumento=" & enu_tipoDocumento.requisicion,
                                                                                                           , "id", p_str_eid)
        Dim r_obj_item_ori As DataRow
        Dim v_int_idEstadoIn As Integer
        Dim v_dttr_flujo As DataTable
        Dim v_obj_estadoO As samm_datos.doc_documento_estadoTipoDocumento


        v_obj_requisicion.a_str_documento_requisicion = p_obj_cotizacion.a_str_documento
        ' A subtype of 0 or less falls back to the generic requisition subtype. The prefix and
        ' initial state set on the next lines both derive from whichever subtype wins.
        v_obj_requisicion.a_int_id_subtipoDocumento = IIf(p_int_idSubtipoRQ > 0, p_int_idSubtipoRQ, enu_subTipoDocumento.requisicion)
        v_obj_requisicion.a_str_prefijo = New samm_datos.doc_subtipoDocumento(v_obj_requisicion.a_int_id_subtipoDocumento, 0).a_str_prefijo

        v_obj_requisicion.a_int_id_estadoTipoDocumento = f_int_estadoInicial(v_obj_requisicion.a_int_id_subtipoDocumento, p_str_eid)

        ' Sets the requisition's parent. Without an order, the parent is the quote itself. With an
        ' order, it is the explicit parent when one is given, else the quote's own parent.
        If Not p_bol_crearOt Then

            v_obj_requisicion.a_int_id_documento = p_obj_cotizacion.a_int_id
        Else
            If p_int_idPadre > 0 Then
                v_obj_requisicion.a_int_id_documento = p_int_idPadre
            Else
                v_obj_requisicion.a_int_id_documento = p_obj_cotizacion.a_int_id_documento
            End If
        End If

        v_obj_requisicion.a_dat_fecha_fh = Now

        v_obj_requisicion.a_dat_fechaSugerida_fh = p_obj_cotizacion.a_dat_fechaSugerida_fh

        v_obj_requisicion.a_int_id_moneda = 1

        ' When no requisition priority shares the code, the requisition keeps its default
        ' priority, and the deadline below is computed from that.
        If v_dttr_prioridad.Rows.Count > 0 Then
            v_obj_requisicion.a_int_id_prioridadDocumento = v_dttr_prioridad.Rows(0).Item(0)
        End If

        ' The deadline is now plus the priority's response hours, as computed by
        ' f_dat_fechaLimite.
        v_obj_requisicion.a_dat_fechaLimite_fh = f_dat_fechaLimite(v_obj_requisicion.a_int_id_prioridadDocumento, Now, p_int_idUsuario)
        v_obj_requisicion.a_int_id_sucursal = v_obj_sucursal.a_int_id

        v_obj_requisicion.a_int_id_tercero_cliente = v_obj_tercero.a_int_id

        ' A branch id of 0 means the quote has no branch, so delivery address, phone and requester
        ' come from the client instead.
        If v_obj_sucursal.a_int_id <> 0 Then
            v_obj_requisicion.a_str_direccionEntrega = v_obj_sucursal.a_str_Direccion
            v_obj_requisicion.a_str_telefonoEntrega = v_obj_sucursal.a_str_telefono
            v_obj_requisicion.a_str_solicitante = v_obj_sucursal.a_str_contacto
        Else
            v_obj_requisicion.a_str_direccionEntrega = v_obj_tercero.a_str_direccion
            v_obj_requisicion.a_str_telefonoEntrega = v_obj_tercero.a_str_telefono
            v_obj_requisicion.a_str_solicitante = v_obj_tercero.a_str_contacto
        End If

        t_str_error &= v_obj_requisicion.f_strInsertar(p_str_uid, p_str_eid)

        v_obj_estado = New samm_datos.doc_documento_estadoTipoDocumento(p_int_idUsuario)
        v_obj_estado.a_int_id_documento = v_obj_requisicion.a_int_id
        v_obj_estado.a_int_id_estadoTipoDocumento = v_obj_requisicion.a_int_id_estadoTipoDocumento
        t_str_error &= v_obj_estado.f_strInsertar(p_str_uid, p_str_eid)

        If t_str_error = "" Then
            If p_bol_crearOt Then
                ' With p_int_idPadre equal to 0, items come from the quote's parent order without
                ' a flow check, and that order's state is left unchanged.
                If p_int_idPadre = 0 Then

                    v_obj_do = New samm_datos.doc_documento_ot(p_obj_cotizacion.a_int_id_documento, p_int_idUsuario)
                    t_str_error &= f_str_replicarItemsARQdesdeCOT(New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario), v_obj_do, p_obj_cotizacion, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, p_str_eid, p_str_uid, p_int_idUsuario, True)
                    v_dttr_items = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_cotizacion.a_int_id_documento, , "id,id_itemDocumento", p_str_eid)
                Else

                    ' With an explicit parent order, item replication and attribute replication
                    ' each depend on a flow check between the order's subtype and state and the
                    ' requisition's subtype. Comments are replicated regardless.
                    v_obj_do = New samm_datos.doc_documento_ot(p_int_idPadre, p_int_idUsuario)

                    If f_bol_validarReplicarItems(v_obj_do.a_int_id_subtipoDocumento, _
                                                  New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario).a_int_id_subtipoDocumento, _
                                                  v_obj_do.a_int_id_estadoTipoDocumento, p_str_eid) Then
                        t_str_error &= f_str_replicarItemsARQdesdeCOT(New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario), v_obj_do, p_obj_cotizacion, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, p_str_eid, p_str_uid, p_int_idUsuario, True)
                        v_dttr_items = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idPadre, , "id,id_itemDocumento", p_str_eid)
                    End If
                    If f_bol_validarReplicarAtributos(v_obj_do.a_int_id_subtipoDocumento, _
                                                  New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario).a_int_id_subtipoDocumento, _
                                                  v_obj_do.a_int_id_estadoTipoDocumento, p_str_eid) Then

                        f_str_replicarAtributosOTs(New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario), v_obj_do, p_str_uid, p_str_eid, p_int_idUsuario)
                    End If

                    Call New Documento().f_str_replicarComentariosAprobar(v_obj_do.a_int_id, New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario).a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)


                    ' Flow rows from the order's subtype and current state to the requisition's
                    ' subtype. Only id_estadoTipoDocumento_resultado is read below.
                    v_dttr_flujo = samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_origen=" & v_obj_do.a_int_id_subtipoDocumento & _
                                                                                          "and id_subtipoDocumento_destino=" & New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario).a_int_id_subtipoDocumento & _
                                                                                          " and id_estadoTipoDocumento_origen=" & v_obj_do.a_int_id_estadoTipoDocumento, _
                                                                                          , "id_estadoTipoDocumento_origen,replicarItems,id_estadoTipoDocumento_resultado", p_str_eid)

                    ' Keeps the result state of the last flow row. The filter already pins the
                    ' origin to the order's current state. With no matching flow row the order
                    ' keeps its current state at the next steps.
                    v_int_idEstadoIn = v_obj_do.a_int_id_estadoTipoDocumento
                    For Each r_obj_item_ori In v_dttr_flujo.Rows
                        v_int_idEstadoIn = r_obj_item_ori("id_estadoTipoDocumento_resultado")
                    Next
                    v_obj_estadoO = New samm_datos.doc_documento_estadoTipoDocumento(p_int_idUsuario)

                    ' The order's state is set and a history row is written for it, and only then
                    ' is the order row itself updated.
                    v_obj_do.a_int_id_estadoTipoDocumento = v_int_idEstadoIn

                    v_obj_estadoO.a_int_id_documento = v_obj_do.a_int_id
                    v_obj_estadoO.a_int_id_estadoTipoDocumento = v_obj_do.a_int_id_estadoTipoDocumento
                    v_obj_estadoO.f_strInsertar(p_str_uid, p_str_eid)
                    t_str_error &= v_obj_do.f_strActualizar()

                End If
            End If
            ' Links each requisition item back to its source. When a requisition row's
            ' id_itemdocumento equals a source row's id_itemdocumento, the requisition item's
            ' id_itemDocumento is replaced with that source row's id. Example: requisition item 77
            ' with id_itemdocumento 15, matched against source row id 40 with id_itemdocumento 15,
            ' ends up pointing at 40. Exit For keeps only the first match for each requisition
            ' item.
            v_dttd_doci = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & v_obj_requisicion.a_int_id, , "id,id_itemDocumento", p_str_eid)

            For Each r_obj_item In v_dttd_doci.Rows
                For Each r_obj_item_ori In v_dttr_items.Rows
                    If r_obj_item("id_itemdocumento") = r_obj_item_ori.Item("id_itemdocumento") Then
                        v_obj_doc_ddi = New samm_datos.doc_itemDocumento(r_obj_item.Item("id"), p_int_idUsuario)
                        v_obj_doc_ddi.a_int_id_itemDocumento = r_obj_item_ori.Item("id")
                        t_str_error &= v_obj_doc_ddi.f_strActualizar()
                        Exit For
                    End If
                Next
            Next
        End If

        ' The quote path runs after the linking block whatever t_str_error holds at that point.
        If Not p_bol_crearOt Then
            ' Only whether the quote has any items matters here. An empty or missing table
            ' switches the source to the quote's parent document.
            v_dttr_items = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_cotizacion.a_int_id, , "id", p_str_eid)

            If Not v_dttr_items Is Nothing Then
                If v_dttr_items.Rows.Count = 0 Then
                    v_obj_documento = New samm_datos.doc_documento(p_obj_cotizacion.a_int_id_documento, p_int_idUsuario)
                Else
                    v_obj_documento = New samm_datos.doc_documento(p_obj_cotizacion.a_int_id, p_int_idUsuario)
                End If
            Else
                v_obj_documento = New samm_datos.doc_documento(p_obj_cotizacion.a_int_id_documento, p_int_idUsuario)
            End If

            ' Replication uses the quote, or its parent document when the quote has no items.
            Dim v_obj_docRQ As samm_datos.doc_documento = v_obj_documento

            ' Item replication and attribute replication are each gated by the source document's
            ' subtype and state against the requisition's subtype. Comments are copied without a
            ' check.
            If f_bol_validarReplicarItems(v_obj_docRQ.a_int_id_subtipoDocumento, _
                                      New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario).a_int_id_subtipoDocumento, _
                                      v_obj_docRQ.a_int_id_estadoTipoDocumento, p_str_eid) Then

                t_str_error &= f_str_replicarItemsNormales(New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario), v_obj_docRQ, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, p_str_eid, p_str_uid, p_int_idUsuario, True)
            End If
            If f_bol_validarReplicarAtributos(v_obj_docRQ.a_int_id_subtipoDocumento, _
                              New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario).a_int_id_subtipoDocumento, _
                              v_obj_docRQ.a_int_id_estadoTipoDocumento, p_str_eid) Then

                f_str_replicarAtributosOTs(New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario), v_obj_docRQ, p_str_uid, p_str_eid, p_int_idUsuario)
            End If
            Call New Documento().f_str_replicarComentariosAprobar(v_obj_docRQ.a_int_id, New samm_datos.doc_documento(v_obj_requisicion.a_int_id, p_int_idUsuario).a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
        End If

    End Sub

    ''' <summary>
    ''' Adds the priority's response time as hours. A priority with 48 and a start at 08:00 Monday
    ''' gives 08:00 Wednesday.
    ''' </summary>
    Private Shared Function f_dat_fechaLimite(ByVal p_int_idPrioridad As Integer, ByVal p_dat_fecha As DateTime, ByVal p_int_idUsuario As Integer) As DateTime
        Dim v_obj_prioridad As New samm_datos.doc_prioridadDocumento(p_int_idPrioridad, p_int_idUsuario)

        Return p_dat_fecha.AddHours(v_obj_prioridad.a_int_tiempoRespuesta)
    End Function
    ''' <summary>
    ''' Moves the quote to the cotizacion state coded APR, then updates earlier versions only if
    ''' that change returned no error. t_str_error is assigned rather than appended, so any text
    ''' already in it is replaced by the result.
    ''' </summary>
    Private Shared Sub s_cambiarEstadoCotizacion(ByRef p_obj_cotizacion As samm_datos.doc_documento_cotizacion,
                                           ByVal p_str_crearOt As String, ByVal p_str_notas As String, ByVal p_int_idUsuario As Integer,
                                           ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_comentario As Boolean, ByRef t_str_error As String)
        Dim v_obj_documento As New Documento()

        t_str_error = v_obj_documento.f_str_cambiarEstadoDocumento(p_obj_cotizacion,
                                                                   f_int_estadoDocumento("APR", enu_tipoDocumento.cotizacion, p_str_eid), p_str_eid, p_str_uid, p_int_idUsuario,
                                                                   p_str_eid, p_str_eid, p_bol_comentario:=p_bol_comentario, p_str_notas:=p_str_notas)
        If t_str_error = "" Then
            t_str_error = New Documento().f_str_cambiarVersionesAnteriores(p_obj_cotizacion, v_obj_documento, p_str_eid, p_str_eid, p_str_eid, p_str_uid, p_int_idUsuario)
        End If

    End Sub
    ''' <summary>
    ''' Acts only when the purchase order's parent document belongs to an exit type. Costs are
    ''' pushed to the parent first, and the order is totalized only if that step returned no error.
    ''' </summary>
    Private Shared Sub s_cerrarOrdenCompra(ByRef p_obj_documentoOC As samm_datos.doc_documento,
                              ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String)

        Dim v_obj_ordenC As New samm_datos.doc_documento_ordenCompra(p_obj_documentoOC.a_int_id, p_int_idUsuario)
        Dim v_obj_documento As samm_datos.doc_documento
        Dim v_obj_tipo As samm_datos.doc_tipoDocumento
        Dim v_str_error As String = ""

        v_obj_documento = New samm_datos.doc_documento(v_obj_ordenC.a_int_id_documento, p_int_idUsuario)
        v_obj_tipo = New samm_datos.doc_tipoDocumento(v_obj_documento.a_int_id_tipodocumento, p_int_idUsuario)
        If v_obj_tipo.a_bol_esSalida Then
            v_str_error = f_str_afectarCostosDeldocPadre(v_obj_ordenC, p_eid, p_uid, p_int_idUsuario, p_str_eidEstados)
            If v_str_error = "" Then

                v_str_error = f_str_totalizarDocumento(p_obj_documentoOC.a_int_id, False, p_eid, p_int_idUsuario)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Translates a priority into the priority of another document type that has the same code,
    ''' doubling single quotes for the filter literal. Returns the first matching id, or 0 when the
    ''' target type has no priority with that code.
    ''' </summary>
    Protected Friend Shared Function f_int_prioridadDeOtroDoc(ByVal p_int_idPrioridad As Integer, ByVal p_enu_tipoDocumento As enu_tipoDocumento, ByVal p_str_eid As String) As Integer
        Dim v_obj_prioridad As New samm_datos.doc_prioridadDocumento(p_int_idPrioridad, 0)
        Dim v_dttr_rows As DataTable

        v_dttr_rows = samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridaddocumento_codigo='" & Replace(v_obj_prioridad.a_str_prioridadDocumento_codigo, "'", "''") & "' and id_tipodocumento=" & p_enu_tipoDocumento, , "id", p_str_eid)

        If v_dttr_rows.Rows.Count > 0 Then
            Return v_dttr_rows.Rows(0).Item("id")
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Creates a remision header only when the purchase order has at least one item whose catalog
    ''' type affects inventory; otherwise it returns Nothing before anything is written. Header
    ''' fields are copied from the order, the parent is the order's own parent, and state and
    ''' priority are resolved with p_str_eidEstados. It also returns Nothing when the insert reports
    ''' an error, so callers must check for Nothing.
    ''' </summary>
    Private Shared Function f_obj_crearDocumentoSalida(ByRef p_obj_documentoOC As samm_datos.doc_documento_ordenCompra, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String) As samm_datos.doc_documento_salida
        Dim v_dttr_items As DataTable = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("cat_catalogo_id_subtipoCatalogo in (select id from cat_subtipoCatalogo where id_tipocatalogo in(select id from cat_tipoCatalogo where afectaInventario=1)) and id_documento=" & p_obj_documentoOC.a_int_id, , "id", p_eid)
        Dim v_obj_doc_salida As samm_datos.doc_documento_salida
        Dim v_str_error As String

        If v_dttr_items.Rows.Count = 0 Then
            Return Nothing
        End If

        v_str_error = ""
        v_obj_doc_salida = New samm_datos.doc_documento_salida(p_int_idUsuario)

        v_obj_doc_salida.a_dat_fecha_fh = Now
        v_obj_doc_salida.a_int_id_documento = p_obj_documentoOC.a_int_id_documento
        v_obj_doc_salida.a_int_id_estadoTipoDocumento = f_int_estadoInicial(enu_subTipoDocumento.remision, p_str_eidEstados)
        v_obj_doc_salida.a_int_id_prioridadDocumento = f_int_prioridadDeOtroDoc(p_obj_documentoOC.a_int_id_prioridadDocumento, enu_tipoDocumento.salida, p_str_eidEstados)
        v_obj_doc_salida.a_int_id_subtipoDocumento = enu_subTipoDocumento.remision
        v_obj_doc_salida.a_int_id_tercero_cliente = p_obj_documentoOC.a_int_id_tercero_cliente
        v_obj_doc_salida.a_int_id_tercero_proveedor = p_obj_documentoOC.a_int_id_tercero_proveedor
        v_obj_doc_salida.a_str_asunto = p_obj_documentoOC.a_str_asunto
        v_obj_doc_salida.a_str_direccionEntrega = p_obj_documentoOC.a_str_direccionEntrega
        v_obj_doc_salida.a_str_documento = p_obj_documentoOC.a_str_documento
        v_obj_doc_salida.a_str_documento_codigo = p_obj_documentoOC.a_str_documento_codigo
        v_obj_doc_salida.a_str_observaciones = p_obj_documentoOC.a_str_observaciones
        v_obj_doc_salida.a_str_prefijo = New samm_datos.doc_subtipoDocumento(v_obj_doc_salida.a_int_id_subtipoDocumento, -1).a_str_prefijo
        v_obj_doc_salida.a_str_solicitante = p_obj_documentoOC.a_str_solicitante
        v_obj_doc_salida.a_str_telefonoEntrega = p_obj_documentoOC.a_str_telefonoEntrega

        v_str_error = v_obj_doc_salida.f_strInsertar(p_uid, p_eid)

        If v_str_error = "" Then
            Return v_obj_doc_salida
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Must run after the exit header exists. Items are replicated into it using the replication
    ''' modes that the flow table gives for the order's subtype and state toward the exit subtype.
    ''' </summary>
    Private Shared Function f_str_configurarItemsDocumentoSalida(ByRef p_obj_doc_salida As samm_datos.doc_documento_salida, _
                                                            ByRef p_obj_documentoOC As samm_datos.doc_documento_ordenCompra, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String) As String
        Dim v_str_error As String = ""
        Dim v_dttr_items As DataTable
        Dim v_obj_itemD As samm_datos.doc_itemDocumento, v_obj_item As samm_datos.doc_itemDocumento
        Dim r_obj_item_D As DataRow


        v_str_error = f_str_replicarItems(p_obj_doc_salida, p_obj_documentoOC, f_int_validaReplicarItemsEnFlujoDocumento(p_obj_documentoOC.a_int_id_subtipoDocumento, p_obj_documentoOC.a_int_id_estadoTipoDocumento, p_obj_doc_salida.a_int_id_subtipoDocumento, p_str_eidEstados),
                                           f_int_validaReplicarItemsActividadesEnFlujoDocumento(p_obj_documentoOC.a_int_id_subtipoDocumento, p_obj_documentoOC.a_int_id_estadoTipoDocumento, p_obj_doc_salida.a_int_id_subtipoDocumento, p_str_eidEstados), p_uid, p_eid, p_int_idUsuario, enu_tipoPreliquidacion.ninguno, False, True)

        v_dttr_items = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_doc_salida.a_int_id, , "id,id_itemDocumento", p_eid)

        ' Each exit item with a positive id_itemDocumento is re-pointed to the id_itemDocumento of
        ' the item it currently references, moving the link one step up the chain. Example: exit
        ' item 900 referencing item 500, whose id_itemDocumento is 120, ends up referencing 120.
        ' Rows holding 0 are left unchanged, and errors from every update are concatenated into
        ' the returned text.
        For Each r_obj_item_D In v_dttr_items.Rows
            If r_obj_item_D("id_itemDocumento") > 0 Then

                v_obj_itemD = New samm_datos.doc_itemDocumento(r_obj_item_D("id_itemDocumento"), p_int_idUsuario)
                v_obj_item = New samm_datos.doc_itemDocumento(r_obj_item_D("id"), p_int_idUsuario)

                v_obj_item.a_int_id_itemDocumento = v_obj_itemD.a_int_id_itemDocumento

                v_str_error &= v_obj_item.f_strActualizar()
            End If
        Next

        Return v_str_error
    End Function

#End Region

End Class
