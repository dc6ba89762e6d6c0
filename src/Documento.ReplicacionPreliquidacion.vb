' Copies the items of a work-order document into a quotation document as a preliquidation for one
' payer type (cliente, distribuidor or fabricante), scaling each item's quantity by that payer's
' percentage. The main function loads the source items, sorts them by their superior id, and for
' each row reloads the item, rescales its quantity, remaps its parent to an already inserted copy,
' inserts it into the destination and retotals the destination after every insert.
' s_actualizarEjecutadosYPlaneados sends each item to s_EjecutadoAPlaneado or s_PlaneadoAPlaneado,
' and both end by zeroing the executed fields through s_limpiarEjecutadoEnItem. Two parallel
' ArrayLists pair each source item id with its new id at the same index. For distributor
' preliquidations both lists are passed by reference to s_agruparCentrosCosto, which splits costs
' across cost centres and keeps appending pairs to them.
Imports capadatos
Imports System.Data.Common
Imports Newtonsoft.Json
Imports System.Web


Partial Public Class Documento
    ''' <summary>
    ''' Builds the destination items one source row at a time, so a child can only be re-parented to
    ''' a copy that was inserted earlier in the loop. Otherwise its superior falls back to 0.
    ''' Nothing in the body changes str_mensaje, so the result is the empty message it starts with.
    ''' p_bol_agruparCentros is only used when the preliquidation is for the distributor.
    ''' </summary>
    Private Shared Function f_str_replicarItemsPreliquidacion(ByVal p_obj_documentoOrigen As capadatos.samm_datos.doc_documento_ot,
                                                            ByVal p_obj_documentoDestino As capadatos.samm_datos.doc_documento_cotizacion,
                                                            ByVal p_tipoPreliquidacion As sellario.enu_tipoPreliquidacion,
                                                            ByVal p_int_replicarItems As sellario.enu_replicarItems,
                                                            ByVal p_int_replicarItemsActividades As sellario.enu_replicarItems,
                                                            ByVal p_dbl_trm As Double,
                                                            ByVal p_int_idUsuario As Integer,
                                                            ByVal p_str_eid As String,
                                                            ByVal p_str_uid As String, Optional ByVal p_bol_agruparCentros As Boolean = True) As String

        '*****
        'Esta funcion replica los itemas del documento origen de preliquidacion.
        '*****

        'Definicion variables de trabajo
        Dim bol_replicarItemReal As Boolean
        Dim bol_cantidadPlaneada As Boolean
        Dim enu_replicarItemsItem As enu_replicarItems
        ' Working table of source rows. It is reassigned by each loading and restructuring step,
        ' and the loop at the end writes the new ids back into it.
        Dim dtt_itemDocumento As DataTable
        ' New item ids, appended after each insert at the same index as the matching source id in
        ' lst_ids_origen.
        Dim list_intId As New ArrayList
        ' Source item ids, appended just before each insert. Parent lookups use IndexOf on this
        ' list and then read list_intId at that index.
        Dim lst_ids_origen As New ArrayList
        Dim obj_catalogo As capadatos.samm_datos.cat_catalogo 'Objeto iten de documento
        Dim obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento 'Objeto iten de documento
        Dim obj_catalogo_tempario As capadatos.samm_datos.cat_catalogo_tempario 'Objeto catalogo tempario
        Dim str_mensaje As String = ""
        Dim bol_totalPorcentajePreliquidacion As Boolean
        Dim bol_distribuyeCentros As Boolean

        'Preliquidacion automatica
        bol_totalPorcentajePreliquidacion = (p_obj_documentoOrigen.a_dbl_porcentajeCliente + p_obj_documentoOrigen.a_dbl_porcentajeDistribuidor + p_obj_documentoOrigen.a_dbl_porcentajeFabricante = 100)
        'Si o no distribuye centros de costo
        bol_distribuyeCentros = p_obj_documentoOrigen.a_bol_distribuyeCentros

        obj_catalogo = Nothing
        obj_catalogo_tempario = Nothing

        ' The sum check is an exact Double comparison: 50 + 30 + 20 takes this branch, and 50 + 30
        ' + 19.9 does not. When the three payer percentages cover the whole document, every item
        ' is loaded and passed to s_redistribuirItems. Otherwise only rows relevant to the chosen
        ' payer are kept.
        If (bol_totalPorcentajePreliquidacion) Then

            dtt_itemDocumento = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documentoOrigen.a_int_id, "id_itemdocumento_superior", "id,id_catalogo", p_str_eid)

            s_redistribuirItems(dtt_itemDocumento, p_obj_documentoOrigen, p_int_idUsuario)
        Else

            ' The percentage column name comes from the enum member name. For distribuidor and
            ' source document 15 the filter is "(id_catalogo=0 or porcentajedistribuidor>0) and
            ' id_documento=15". Rows without a catalog are always kept, and items whose share for
            ' this payer is 0 are dropped.
            dtt_itemDocumento = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("(id_catalogo=0 or porcentaje" & p_tipoPreliquidacion.ToString & ">0) and id_documento=" & p_obj_documentoOrigen.a_int_id, "id_itemdocumento_superior", "id,id_catalogo", p_str_eid)

        End If

        ' Later steps read the id, id_catalogo and id_superior columns of the returned table by
        ' name, so it must carry all three.
        dtt_itemDocumento = f_dtt_crearDatatableEstructuraItem(dtt_itemDocumento, p_obj_documentoOrigen, p_obj_documentoDestino, p_str_eid, False)

        s_preliquidarTempario(dtt_itemDocumento)

        'Agregando columna de dtt temporal para generar el ID nuevo
        dtt_itemDocumento.Columns.Add("id_nuevo")
        ' Both added columns are String typed and start as DBNull. id_nuevo is filled after each
        ' row's insert so that later rows can find their parent's new id, and id_superior_nuevo
        ' records the parent each copy ended up with.
        dtt_itemDocumento.Columns.Add("id_superior_nuevo")

        Dim obj_dtv_linea As DataView
        ' Sorting by id_superior and copying with ToTable fixes the processing order. Rows with
        ' smaller parent ids come first, which is what lets the parent lookups further down find
        ' parents that have already been inserted.
        obj_dtv_linea = New DataView(dtt_itemDocumento, "", "id_superior", DataViewRowState.CurrentRows)
        dtt_itemDocumento = obj_dtv_linea.ToTable

        'Recorriendo la tabla, segun lo que se busca tendremos filtros diferentes.
        For Each dr_linea As DataRow In dtt_itemDocumento.Rows

            'Busco el item correspondiente a la linea del origen
            obj_itemDocumento = New capadatos.samm_datos.doc_itemDocumento(dr_linea.Item("id"), p_int_idUsuario)

            ' A catalog object is loaded only when the stored item has no catalog but the working
            ' row carries a different one. That object is needed only for the tempario "bill
            ' everything" branch below, so a Nothing here skips that branch. CInt requires
            ' id_catalogo to be non-null on every row.
            If obj_itemDocumento.a_int_id_catalogo = 0 And obj_itemDocumento.a_int_id_catalogo <> CInt(dr_linea.Item("id_catalogo")) Then

                obj_catalogo = New capadatos.samm_datos.cat_catalogo(dr_linea.Item("id_catalogo"), -1)

            Else

                obj_catalogo = Nothing

            End If

            ' Activities follow their own replication mode. Every other item follows
            ' p_int_replicarItems.
            If Catalogo.f_bol_esActividad(obj_itemDocumento) Then
                enu_replicarItemsItem = p_int_replicarItemsActividades
            Else
                enu_replicarItemsItem = p_int_replicarItems
            End If

            ' Decides which side the quantity is read from: planeadoAEjecutado and
            ' planeadoAPlaneado read the planned quantity, and the other modes read the executed
            ' one.
            bol_cantidadPlaneada = IIf(enu_replicarItemsItem = enu_replicarItems.planeadoAEjecutado Or enu_replicarItemsItem = enu_replicarItems.planeadoAPlaneado, True, False)

            ' Decides which side the scaled quantity is written to. ejecutadoAPlaneado and
            ' planeadoAPlaneado write the planned quantity, and the other modes write the executed
            ' quantity. For example, planeadoAEjecutado reads the planned side and writes the
            ' executed side.
            bol_replicarItemReal = IIf(enu_replicarItemsItem = enu_replicarItems.ejecutadoAPlaneado Or enu_replicarItemsItem = enu_replicarItems.planeadoAPlaneado, True, False)

            'Preliquidacion automatica
            If bol_distribuyeCentros Then

                ' With cost centres, the quantity is scaled by share over total. For example,
                ' share 40, quantity 5 and total 200 give 40 * 5 / 200 = 1. IIf evaluates both
                ' branches, so a zero total yields Infinity or NaN, and only a share above 0 with
                ' a nonzero total keeps that result; otherwise 0 is kept.
                Dim dblCantidad As Double
                Dim dblTotal As Double

                dblCantidad = IIf(bol_cantidadPlaneada, obj_itemDocumento.a_dbl_cantidadPlaneado, obj_itemDocumento.a_dbl_cantidadEjecutado)
                ' The total is read from the same side as the quantity, so the share is always
                ' divided by a total that matches its quantity.
                dblTotal = IIf(bol_cantidadPlaneada, obj_itemDocumento.a_dbl_totalPlaneado, obj_itemDocumento.a_dbl_totalEjecutado)

                If bol_replicarItemReal Then

                    ' Only the field on the chosen side is overwritten. A payer type outside these
                    ' three cases leaves the quantity as it was.
                    Select Case p_tipoPreliquidacion
                        Case enu_tipoPreliquidacion.cliente
                            obj_itemDocumento.a_dbl_cantidadPlaneado = IIf(obj_itemDocumento.a_dbl_porcentajeCliente > 0 AndAlso dblTotal <> 0, obj_itemDocumento.a_dbl_porcentajeCliente * dblCantidad / dblTotal, 0)
                        Case enu_tipoPreliquidacion.distribuidor
                            obj_itemDocumento.a_dbl_cantidadPlaneado = IIf(obj_itemDocumento.a_dbl_porcentajeDistribuidor > 0 AndAlso dblTotal <> 0, obj_itemDocumento.a_dbl_porcentajeDistribuidor * dblCantidad / dblTotal, 0)
                        Case enu_tipoPreliquidacion.fabricante
                            obj_itemDocumento.a_dbl_cantidadPlaneado = IIf(obj_itemDocumento.a_dbl_porcentajeFabricante > 0 AndAlso dblTotal <> 0, obj_itemDocumento.a_dbl_porcentajeFabricante * dblCantidad / dblTotal, 0)
                    End Select

                Else
                    Select Case p_tipoPreliquidacion
                        Case enu_tipoPreliquidacion.cliente
                            obj_itemDocumento.a_dbl_cantidadEjecutado = IIf(obj_itemDocumento.a_dbl_porcentajeCliente > 0 AndAlso dblTotal <> 0, obj_itemDocumento.a_dbl_porcentajeCliente * dblCantidad / dblTotal, 0)
                        Case enu_tipoPreliquidacion.distribuidor
                            obj_itemDocumento.a_dbl_cantidadEjecutado = IIf(obj_itemDocumento.a_dbl_porcentajeDistribuidor > 0 AndAlso dblTotal <> 0, obj_itemDocumento.a_dbl_porcentajeDistribuidor * dblCantidad / dblTotal, 0)
                        Case enu_tipoPreliquidacion.fabricante
                            obj_itemDocumento.a_dbl_cantidadEjecutado = IIf(obj_itemDocumento.a_dbl_porcentajeFabricante > 0 AndAlso dblTotal <> 0, obj_itemDocumento.a_dbl_porcentajeFabricante * dblCantidad / dblTotal, 0)
                    End Select

                End If

            Else
                'Aplica metodo de preliquidación para las cantidades segun el porcentaje de facturacion

                Dim dblCantidad As Double
                ' Without cost centres the share is applied as a plain percentage. For example,
                ' porcentajeCliente 25 with quantity 8 gives 25 * 8 / 100 = 2, and a share of 0 or
                ' less gives 0.
                dblCantidad = IIf(bol_cantidadPlaneada, obj_itemDocumento.a_dbl_cantidadPlaneado, obj_itemDocumento.a_dbl_cantidadEjecutado)
                'Preliquidacion quemada
                If (Not IsNothing(obj_catalogo)) AndAlso obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.Temparios AndAlso New capadatos.samm_datos.cat_catalogo_tempario(obj_catalogo.a_int_id, -1).a_bol_facturaTodo Then

                    ' Tempario items marked to bill everything skip the percentage scaling
                    ' entirely. A planned quantity of 0 becomes 1, the VAT rate comes from the
                    ' catalog's tax, and the planned unit price is computed by f_dbl_cobrar for a
                    ' quotation.
                    obj_catalogo_tempario = New capadatos.samm_datos.cat_catalogo_tempario(obj_catalogo.a_int_id, -1)

                    If obj_itemDocumento.a_dbl_cantidadPlaneado = 0 Then
                        obj_itemDocumento.a_dbl_cantidadPlaneado = 1
                    End If

                    obj_itemDocumento.a_dbl_porciva = New capadatos.samm_datos.gen_impuesto(obj_catalogo.a_int_id_impuesto, -1).a_dbl_valor

                    ' The tempario id is used as the catalog only for the pricing and subtotal
                    ' calls that follow. Just before the insert the catalog is reset from the
                    ' working row.
                    obj_itemDocumento.a_int_id_catalogo = obj_catalogo_tempario.a_int_id

                    obj_itemDocumento.a_dbl_valorUnitarioPlaneado = f_dbl_cobrar(obj_catalogo_tempario, obj_itemDocumento, enu_tipoDocumento.cotizacion, p_str_uid, p_str_eid, p_int_idUsuario)

                Else
                    ' The ratio of 100 is the same in both directions, so only the target field
                    ' differs between these two Select blocks.
                    If bol_replicarItemReal Then
                        Select Case p_tipoPreliquidacion
                            Case enu_tipoPreliquidacion.cliente
                                obj_itemDocumento.a_dbl_cantidadPlaneado = IIf(obj_itemDocumento.a_dbl_porcentajeCliente > 0, obj_itemDocumento.a_dbl_porcentajeCliente * dblCantidad / 100, 0)
                            Case enu_tipoPreliquidacion.distribuidor
                                obj_itemDocumento.a_dbl_cantidadPlaneado = IIf(obj_itemDocumento.a_dbl_porcentajeDistribuidor > 0, obj_itemDocumento.a_dbl_porcentajeDistribuidor * dblCantidad / 100, 0)
                            Case enu_tipoPreliquidacion.fabricante
                                obj_itemDocumento.a_dbl_cantidadPlaneado = IIf(obj_itemDocumento.a_dbl_porcentajeFabricante > 0, obj_itemDocumento.a_dbl_porcentajeFabricante * dblCantidad / 100, 0)
                        End Select
                    Else
                        Select Case p_tipoPreliquidacion
                            Case enu_tipoPreliquidacion.cliente
                                obj_itemDocumento.a_dbl_cantidadEjecutado = IIf(obj_itemDocumento.a_dbl_porcentajeCliente > 0, obj_itemDocumento.a_dbl_porcentajeCliente * dblCantidad / 100, 0)
                            Case enu_tipoPreliquidacion.distribuidor
                                obj_itemDocumento.a_dbl_cantidadEjecutado = IIf(obj_itemDocumento.a_dbl_porcentajeDistribuidor > 0, obj_itemDocumento.a_dbl_porcentajeDistribuidor * dblCantidad / 100, 0)
                            Case enu_tipoPreliquidacion.fabricante
                                obj_itemDocumento.a_dbl_cantidadEjecutado = IIf(obj_itemDocumento.a_dbl_porcentajeFabricante > 0, obj_itemDocumento.a_dbl_porcentajeFabricante * dblCantidad / 100, 0)
                        End Select
                    End If

                End If
            End If

            'Copyto el ID original ITEM DOCUMENTO PLANEADO
            obj_itemDocumento.a_int_id_itemDocumento = obj_itemDocumento.a_int_id

            'Busco superior, si es 0 lo mantengo asi
            If obj_itemDocumento.a_int_id_itemDocumento_superior = 0 Then
                ' Root items stay at the top level of the destination.
                obj_itemDocumento.a_int_id_itemDocumento_superior = 0
            Else
                ' A parent that has not been copied yet cannot be referenced, so the item is
                ' attached at the top level instead.
                If lst_ids_origen.IndexOf(obj_itemDocumento.a_int_id_itemDocumento_superior) = -1 Then
                    obj_itemDocumento.a_int_id_itemDocumento_superior = 0
                Else
                    ' Maps the source parent to its copy through the shared index. For example, if
                    ' source parent 40 sits at index 2 and list_intId(2) is 913, the new superior
                    ' is 913.
                    obj_itemDocumento.a_int_id_itemDocumento_superior = list_intId.Item(lst_ids_origen.IndexOf(obj_itemDocumento.a_int_id_itemDocumento_superior))
                End If
            End If

            'Se actualizan los ejecutados y planeados para ser consistentes con el estado de los items
            s_actualizarEjecutadosYPlaneados(obj_itemDocumento, p_int_replicarItems, p_int_replicarItemsActividades, p_tipoPreliquidacion, p_dbl_trm, False)
            ' The last argument of the call above is False, so the quantities computed earlier
            ' survive it. For ejecutadoAPlaneado and planeadoAPlaneado the executed fields are
            ' zeroed once more before subtotals are computed.
            If bol_replicarItemReal Then
                s_limpiarEjecutadoEnItem(obj_itemDocumento)
            End If

            'Hallo los subtitulos
            sellario.Documento.s_subtotales(obj_itemDocumento, p_obj_documentoOrigen.a_int_id_tipodocumento(), p_int_idUsuario)

            'Si se llegare a permitir cambiar el padre de un item en la creación de preliquidación automatica o manual,
            'debo validar que no exista mas de una coincidencia con el id_itemDocumenti de otros items para evitar informacion errada

            'PUNTO DE CONTROL
            'tengo un item valido para ingresarlo al documento
            obj_itemDocumento.a_int_id_documento = p_obj_documentoDestino.a_int_id
            ' The source id must be stored before it is cleared, so that its index lines up with
            ' the new id appended after the insert.
            lst_ids_origen.Add(obj_itemDocumento.a_int_id) 'Guardando id()
            ' The id is cleared before the insert. Afterwards the object's a_int_id is what gets
            ' recorded as the new id.
            obj_itemDocumento.a_int_id = 0

            ' Looks the parent up among the working rows by source id. Its id_nuevo is set only if
            ' that parent was already inserted earlier in this loop.
            Dim dtv_lineaPadre As New DataView(dtt_itemDocumento) 'Creo una tabla temporal para buscar el item padre
            dtv_lineaPadre.RowStateFilter = DataViewRowState.CurrentRows 'Solo consulto items que se van a guardar
            dtv_lineaPadre.RowFilter = "id='" & dr_linea.Item("id_superior") & "'" 'Solo de que pertenecen al mismo padre
            If dtv_lineaPadre.ToTable.Rows.Count > 0 Then
                ' This holds once the parent row's id_nuevo has been written after its insert.
                If (dtv_lineaPadre.ToTable.Rows(0).Item("id_nuevo").ToString <> DBNull.Value.ToString) Then
                    ' f_bol_itemsPRECOMBINADOS is evaluated over the whole table for every row
                    ' that has an inserted parent. When it returns True, the superior keeps the
                    ' value from the list mapping above.
                    Dim bol_itemsPrecombinados As Boolean = f_bol_itemsPRECOMBINADOS(dtt_itemDocumento)
                    If Not (bol_itemsPrecombinados) Then
                        obj_itemDocumento.a_int_id_itemDocumento_superior = dtv_lineaPadre.ToTable.Rows(0).Item("id_nuevo") 'Cambio el id del superior por nuevo id del superior
                        dr_linea.Item("id_superior_nuevo") = dtv_lineaPadre.ToTable.Rows(0).Item("id_nuevo")
                    End If
                End If
            End If

            'Actulizo tabla temporal con el consecutivo nuevo
            dtt_itemDocumento.AcceptChanges()
            'Elimino tabla temporal
            dtv_lineaPadre = Nothing


            'Guardo item
            obj_itemDocumento.a_int_id_catalogo = dr_linea.Item("id_catalogo")
            ' The catalog id set on the line above undoes the tempario swap. The stored item
            ' therefore keeps the row's catalog even when its price was taken from the tempario.
            obj_itemDocumento.f_strInsertar(p_str_uid, p_str_eid, Nothing)

            'Actulizo tabla temporal con el consecutivo nuevo
            dr_linea.Item("id_nuevo") = obj_itemDocumento.a_int_id
            ' Records where the copy ended up, including a fallback to 0, so later rows that read
            ' id_nuevo through the DataView see the final values.
            dr_linea.Item("id_superior_nuevo") = obj_itemDocumento.a_int_id_itemDocumento_superior
            ' Appending here, right after the insert, keeps list_intId aligned with the source id
            ' appended to lst_ids_origen before the insert.
            list_intId.Add(obj_itemDocumento.a_int_id) 'Guardando id()


            'Hago el proceso de totalizar doc
            f_str_totalizarDocumento(p_obj_documentoDestino.a_int_id, True, p_str_eid, p_int_idUsuario)
        Next

        'Determino si debo agrupar el item de la preliquidacion por c.C
        If p_tipoPreliquidacion = enu_tipoPreliquidacion.distribuidor Then
            'Realmente entro para validar que lo que tenga que hacer
            s_agruparCentrosCosto(p_bol_agruparCentros, p_obj_documentoOrigen, list_intId, lst_ids_origen, p_int_idUsuario, p_str_uid, p_str_eid)
        End If

        ' The message is returned only after any cost-centre grouping for distributor
        ' preliquidations has finished.
        Return str_mensaje

    End Function

    ''' <summary>
    ''' Splits the source document's items across its active cost centres. The new-id and source-id
    ''' lists come in by reference and are extended at matching indexes, so that parent ids of later
    ''' copies can be resolved. bolPrimerElemento is set once before the loops, so only the first
    ''' item handled across all centres is updated in place.
    ''' </summary>
    Private Shared Sub s_agruparCentrosCosto(ByVal p_bol_agruparCentros As Boolean, ByVal p_obj_documentoOrigen As capadatos.samm_datos.doc_documento_ot, ByRef p_intV_nuevo As ArrayList, ByRef p_intV_origen As ArrayList, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String)
        Dim bolPrimerElemento As Boolean = True
        ' Cost centres are looked up by the origin's a_int_id_documento, while the items below are
        ' looked up by its a_int_id.
        Dim dttCentroCosto As DataTable = capadatos.samm_datos.doc_documento_ot_centroCosto.f_dttdoc_documento_ot_centroCostos("active=1 and [id_documento.ot]=" & p_obj_documentoOrigen.a_int_id_documento, "", "porcentaje,doc_centroCosto_centroCosto", p_str_eid)
        ' With one cost centre or none, nothing is regrouped or copied.
        If dttCentroCosto.Rows.Count > 1 Then
            Dim dttItems As DataTable = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documentoOrigen.a_int_id, "a_int_id_itemDocumento_superior", "id,a_dbl_costoPlaneado", p_str_eid)
            Dim objItem As capadatos.samm_datos.doc_itemDocumento
            ' Grouping mode adds one header item per centre to the source document and places that
            ' centre's copies under it. The other mode copies the whole document once per centre.
            If p_bol_agruparCentros Then
                'Si se va a agrupar los centros de costo, se crea un item con la descripcion de cada centro de cost y se agrupan los items en él.
                Dim lst_grupos As New ArrayList
                For Each drwCentroCosto As DataRow In dttCentroCosto.Rows
                    ' The header item is named after the centre and inserted first, so its new id
                    ' can serve as the superior of that centre's items.
                    objItem = New capadatos.samm_datos.doc_itemDocumento(p_int_idUsuario)
                    objItem.a_str_itemDocumento = drwCentroCosto.Item("doc_centroCosto_centroCosto").ToString
                    objItem.a_int_id_documento = p_obj_documentoOrigen.a_int_id
                    objItem.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                    Dim intSuperior As Integer = objItem.a_int_id
                    ' Collects header ids, so that items which were placed under an earlier
                    ' centre's header are moved under the current one.
                    lst_grupos.Add(intSuperior)
                    For Each drwItems As DataRow In dttItems.Rows
                        ' Each item is reloaded from storage for every centre, so the cost is
                        ' always scaled from the stored value and never from an earlier centre's
                        ' share.
                        objItem = New capadatos.samm_datos.doc_itemDocumento(drwItems.Item("id"), p_int_idUsuario)
                        If objItem.a_int_id_catalogo > 0 Then
                            ' Only catalog items get a share of the cost. For example,
                            ' costoPlaneado 1000 with a centre at 30 gives 1000 * 30 / 100 = 300,
                            ' and items with catalog 0 keep their cost.
                            objItem.a_dbl_costoPlaneado = (CDbl(drwItems.Item("a_dbl_costoPlaneado")) * (CDbl(drwCentroCosto.Item("porcentaje")) / 100))
                        End If
                        ' Root items and items under any header built here go under the current
                        ' centre's header. Deeper items keep their own parent.
                        If objItem.a_int_id_itemDocumento_superior = 0 OrElse lst_grupos.Contains(objItem.a_int_id_itemDocumento_superior) Then
                            objItem.a_int_id_itemDocumento_superior = intSuperior
                        End If
                        ' The very first item is updated in place. Every later item, including all
                        ' items of later centres, is inserted as a new copy.
                        If bolPrimerElemento Then
                            bolPrimerElemento = False
                            objItem.f_strActualizar(Nothing)
                        Else
                            ' A nested item's parent is translated to its copy through the shared
                            ' lists. IndexOf returns the first occurrence, and the source parent
                            ' id must already be present in p_intV_origen.
                            If objItem.a_int_id_itemDocumento_superior > 0 AndAlso objItem.a_int_id_itemDocumento_superior <> intSuperior Then
                                objItem.a_int_id_itemDocumento_superior = p_intV_nuevo(p_intV_origen.IndexOf(objItem.a_int_id_itemDocumento_superior))
                            End If
                            ' The source id is appended before the id is cleared and the new id
                            ' after the insert, which keeps both lists index-aligned for later
                            ' lookups.
                            p_intV_origen.Add((objItem.a_int_id))
                            objItem.a_int_id = 0
                            objItem.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                            p_intV_nuevo.Add(objItem.a_int_id)
                        End If
                    Next
                Next

            Else
                'Se crea una cotizacio e item por cada ot preliquidada con sus respectivos items
                For Each drwCentroCosto As DataRow In dttCentroCosto.Rows
                    ' The source document object is renamed after each centre in turn.
                    p_obj_documentoOrigen.a_str_documento = drwCentroCosto.Item("doc_centroCosto_centroCosto").ToString
                    If bolPrimerElemento Then
                        ' The first centre reuses the existing document and its items, updating
                        ' only their scaled cost. bolPrimerElemento is cleared inside the item
                        ' loop, so it stays True only if there are no items.
                        p_obj_documentoOrigen.f_strActualizar(Nothing)
                        For Each drwItems As DataRow In dttItems.Rows
                            objItem = New capadatos.samm_datos.doc_itemDocumento(drwItems.Item("id"), p_int_idUsuario)
                            If objItem.a_int_id_catalogo > 0 Then
                                objItem.a_dbl_costoPlaneado = (CDbl(drwItems.Item("a_dbl_costoPlaneado")) * (CDbl(drwCentroCosto.Item("porcentaje")) / 100))
                            End If
                            'El primer item del ciclo validar si debe usar la cotizacion original o crear una nueva.
                            bolPrimerElemento = False
                            objItem.f_strActualizar(Nothing)
                        Next

                    Else
                        ' Each later centre inserts the same document object again as a new
                        ' document. Its a_int_id after that insert becomes the document id of the
                        ' copied items.
                        p_obj_documentoOrigen.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                        For Each drwItems As DataRow In dttItems.Rows
                            objItem = New capadatos.samm_datos.doc_itemDocumento(drwItems.Item("id"), p_int_idUsuario)
                            If objItem.a_int_id_catalogo > 0 Then
                                objItem.a_dbl_costoPlaneado = (CDbl(drwItems.Item("a_dbl_costoPlaneado")) * (CDbl(drwCentroCosto.Item("porcentaje")) / 100))
                            End If
                            If objItem.a_int_id_itemDocumento_superior > 0 Then
                                ' LastIndexOf picks the most recent copy of the parent, which is
                                ' the one made for this centre. For example, if parent 40 was
                                ' copied to 950 for centre 2 and to 980 for centre 3, a child
                                ' handled under centre 3 gets 980. The parent must come before the
                                ' child in dttItems.
                                objItem.a_int_id_itemDocumento_superior = p_intV_nuevo(p_intV_origen.LastIndexOf(objItem.a_int_id_itemDocumento_superior))
                            End If
                            objItem.a_int_id_documento = p_obj_documentoOrigen.a_int_id
                            p_intV_origen.Add(objItem.a_int_id)
                            objItem.a_int_id = 0
                            objItem.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                            p_intV_nuevo.Add(objItem.a_int_id)
                        Next
                    End If
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Chooses how planned values are rebuilt for one item. Activities switch to their own mode,
    ''' which is only a local change because the parameter is ByVal. With a preliquidation type, the
    ''' two planned-source modes go to s_PlaneadoAPlaneado and all others go to
    ''' s_EjecutadoAPlaneado. With ninguno, only ejecutadoAPlaneado and planeadoAPlaneado act, and
    ''' other modes leave the item untouched.
    ''' </summary>
    Private Shared Sub s_actualizarEjecutadosYPlaneados(ByRef p_item As capadatos.samm_datos.doc_itemDocumento, ByVal p_int_replicarItems As sellario.enu_replicarItems, ByVal p_int_replicarItemsActividades As enu_replicarItems, ByVal p_tipoPreliquidacion As enu_tipoPreliquidacion, ByVal p_dbl_trm As Double, Optional ByVal p_bol_modificarCantidades As Boolean = True)

        Dim bol_replicarItemReal As Boolean

        If Catalogo.f_bol_esActividad(p_item) Then
            p_int_replicarItems = p_int_replicarItemsActividades
        End If

        If p_tipoPreliquidacion <> enu_tipoPreliquidacion.ninguno Then

            bol_replicarItemReal = IIf(p_int_replicarItems = enu_replicarItems.planeadoAEjecutado Or p_int_replicarItems = enu_replicarItems.planeadoAPlaneado, True, False)

            'Preliquidacion automatica
            If bol_replicarItemReal Then
                s_PlaneadoAPlaneado(p_item, p_tipoPreliquidacion, p_dbl_trm, p_bol_modificarCantidades)
            Else
                s_EjecutadoAPlaneado(p_item, p_tipoPreliquidacion, p_dbl_trm, p_bol_modificarCantidades)
            End If

        Else 'Replicado de items
            If p_int_replicarItems = enu_replicarItems.ejecutadoAPlaneado Then
                s_EjecutadoAPlaneado(p_item, p_tipoPreliquidacion, p_dbl_trm, p_bol_modificarCantidades)
            ElseIf p_int_replicarItems = enu_replicarItems.planeadoAPlaneado Then
                s_PlaneadoAPlaneado(p_item, p_tipoPreliquidacion, p_dbl_trm, p_bol_modificarCantidades)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the planned side from the executed side, scaling subtotal and total by the payer's
    ''' share, and then zeroes the executed side.
    ''' </summary>
    Private Shared Sub s_EjecutadoAPlaneado(ByRef p_item As capadatos.samm_datos.doc_itemDocumento, ByVal p_tipoPreliquidacion As enu_tipoPreliquidacion, ByVal p_dbl_trm As Double, ByVal p_bol_modificarCantidades As Boolean)

        'Salvo en la preliquidacion de distribuidor y fabricante se iguala el costoPlaneado al CostoEjecutado, para
        'mantener el costo de la OT.
        If p_tipoPreliquidacion <> enu_tipoPreliquidacion.distribuidor AndAlso p_tipoPreliquidacion <> enu_tipoPreliquidacion.fabricante Then
            ' For cliente and ninguno the planned cost is overwritten with the executed cost.
            ' Distributor and manufacturer keep their planned cost.
            p_item.a_dbl_costoPlaneado = p_item.a_dbl_costoEjecutado
        End If

        'Actualizando ejecutado u planeado
        If p_bol_modificarCantidades Then
            ' When called with False, as the replication loop does, the quantity computed by the
            ' caller is preserved.
            p_item.a_dbl_cantidadPlaneado = p_item.a_dbl_cantidadEjecutado
        End If

        'Proceso de copia de valores
        If p_tipoPreliquidacion = enu_tipoPreliquidacion.ninguno Then
            ' Without a payer the values are copied unchanged. Each payer branch below scales them
            ' instead: for example, totalEjecutado 500 with porcentajeCliente 40 gives 200.
            p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalEjecutado
            p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalEjecutado
        End If

        If p_tipoPreliquidacion = enu_tipoPreliquidacion.cliente Then
            p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalEjecutado * (p_item.a_dbl_porcentajeCliente / 100)
            p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalEjecutado * (p_item.a_dbl_porcentajeCliente / 100)
        End If

        If p_tipoPreliquidacion = enu_tipoPreliquidacion.distribuidor Then
            p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalEjecutado * (p_item.a_dbl_porcentajeDistribuidor / 100)
            p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalEjecutado * (p_item.a_dbl_porcentajeDistribuidor / 100)
        End If

        If p_tipoPreliquidacion = enu_tipoPreliquidacion.fabricante Then
            p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalEjecutado * (p_item.a_dbl_porcentajeFabricante / 100)
            p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalEjecutado * (p_item.a_dbl_porcentajeFabricante / 100)
        End If

        ' Discount and VAT are copied without the payer share.
        p_item.a_dbl_dtoPlaneado = p_item.a_dbl_dtoEjecutado
        p_item.a_dbl_ivaPlaneado = p_item.a_dbl_ivaEjecutado
        ' A positive rate multiplies the unit value, so 10 with a rate of 4000 gives 40000. A rate
        ' of 0 or less copies the value unchanged.
        If p_dbl_trm > 0 Then
            p_item.a_dbl_valorUnitarioPlaneado = p_item.a_dbl_valorUnitarioEjecutado * p_dbl_trm
        Else
            p_item.a_dbl_valorUnitarioPlaneado = p_item.a_dbl_valorUnitarioEjecutado
        End If

        'Limpio estructura del item ejecutado, esto se hace ya que si cambio de super debo escribir en la nueva BD los datos
        'en la nueva BD o comparar con el item y en este caso no debe estar ejecutado trabajado
        s_limpiarEjecutadoEnItem(p_item)
    End Sub

    ''' <summary>
    ''' Adjusts an item whose planned values are already in place. The rate is applied only when it
    ''' is positive, a quantity fallback may apply, and the executed side is zeroed at the end.
    ''' </summary>
    Private Shared Sub s_PlaneadoAPlaneado(ByRef p_item As capadatos.samm_datos.doc_itemDocumento, ByVal p_tipoPreliquidacion As enu_tipoPreliquidacion, ByVal p_dbl_trm As Double, ByVal p_bol_modificarCantidades As Boolean)
        Dim obj_catalogo As capadatos.samm_datos.cat_catalogo
        Dim tbl_itemDocumento_tempario As DataTable
        ' Finds tempario links for the item itself or for its superior. With item 55 under
        ' superior 40, rows with id_itemDocumento 55 or 40 match, and the >0 guards mean a
        ' superior of 0 never matches.
        tbl_itemDocumento_tempario = capadatos.samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("(id_itemDocumento>0 and id_itemDocumento=" & p_item.a_int_id & ")or(id_itemDocumento>0 and id_itemDocumento=" & p_item.a_int_id_itemDocumento_superior & ")", "", "[id_catalogo.tempario]", "")

        obj_catalogo = Nothing
        If p_dbl_trm > 0 Then

            ' Items linked to a tempario have their totals, subtotals and VAT multiplied by the
            ' rate, with the payer share also applied to totals and subtotals. For example, total
            ' 100 with cliente 50 and rate 3 gives 150. Unlinked items only have their unit value
            ' converted.
            If tbl_itemDocumento_tempario.Rows.Count > 0 Then

                If p_tipoPreliquidacion = enu_tipoPreliquidacion.ninguno Then
                    p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalPlaneado * p_dbl_trm
                    p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalPlaneado * p_dbl_trm
                End If

                If p_tipoPreliquidacion = enu_tipoPreliquidacion.cliente Then
                    p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalPlaneado * (p_item.a_dbl_porcentajeCliente / 100) * p_dbl_trm
                    p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalPlaneado * (p_item.a_dbl_porcentajeCliente / 100) * p_dbl_trm
                End If

                If p_tipoPreliquidacion = enu_tipoPreliquidacion.distribuidor Then
                    p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalPlaneado * (p_item.a_dbl_porcentajeDistribuidor / 100) * p_dbl_trm
                    p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalPlaneado * (p_item.a_dbl_porcentajeDistribuidor / 100) * p_dbl_trm
                End If

                If p_tipoPreliquidacion = enu_tipoPreliquidacion.fabricante Then
                    p_item.a_dbl_totalPlaneado = p_item.a_dbl_totalPlaneado * (p_item.a_dbl_porcentajeFabricante / 100) * p_dbl_trm
                    p_item.a_dbl_subtotalPlaneado = p_item.a_dbl_subtotalPlaneado * (p_item.a_dbl_porcentajeFabricante / 100) * p_dbl_trm
                End If

                p_item.a_dbl_ivaPlaneado = p_item.a_dbl_ivaPlaneado * p_dbl_trm

            Else
                p_item.a_dbl_valorUnitarioPlaneado = p_item.a_dbl_valorUnitarioPlaneado * p_dbl_trm
            End If

        End If

        ' A tempario link takes priority when picking the catalog whose type is checked below.
        ' Only the first matching row is used.
        If tbl_itemDocumento_tempario.Rows.Count > 0 Then
            obj_catalogo = New capadatos.samm_datos.cat_catalogo(tbl_itemDocumento_tempario.Rows(0).Item("id_catalogo.tempario"), -1)
        Else
            obj_catalogo = New capadatos.samm_datos.cat_catalogo(p_item.a_int_id_catalogo, -1)
        End If

        Dim obj_tipoCatalogo As New capadatos.samm_datos.cat_tipoCatalogo(obj_catalogo.a_int_id_tipoCatalogo, -1)
        ' Only a zero planned quantity on a catalog type that does not affect inventory falls back
        ' to the executed quantity, and only when quantities may be modified.
        If p_item.a_dbl_cantidadPlaneado = 0 And Not obj_tipoCatalogo.a_bol_afectaInventario Then

            If p_bol_modificarCantidades Then
                p_item.a_dbl_cantidadPlaneado = p_item.a_dbl_cantidadEjecutado
            End If

        End If

        ' Runs last, after the executed quantity may have been copied into the planned side above.
        s_limpiarEjecutadoEnItem(p_item)

    End Sub

    ''' <summary>
    ''' Copies six planned values onto the executed side. Cost is not part of the copy.
    ''' </summary>
    Protected Shared Sub s_PlaneadoAEjecutado(ByRef p_obj_item As capadatos.samm_datos.doc_itemDocumento)
        p_obj_item.a_dbl_cantidadEjecutado = p_obj_item.a_dbl_cantidadPlaneado
        p_obj_item.a_dbl_valorUnitarioEjecutado = p_obj_item.a_dbl_valorUnitarioPlaneado
        p_obj_item.a_dbl_dtoEjecutado = p_obj_item.a_dbl_dtoPlaneado
        p_obj_item.a_dbl_ivaEjecutado = p_obj_item.a_dbl_ivaPlaneado
        p_obj_item.a_dbl_subtotalEjecutado = p_obj_item.a_dbl_subtotalPlaneado
        p_obj_item.a_dbl_totalEjecutado = p_obj_item.a_dbl_totalPlaneado
    End Sub

    'Limpio estructura de valores ejecutados del item
    Private Shared Sub s_limpiarEjecutadoEnItem(ByRef p_item As capadatos.samm_datos.doc_itemDocumento)

        ' Zeroes all seven executed fields, including cost, and leaves the planned fields
        ' untouched. Callers therefore copy executed values to the planned side before calling
        ' this.
        With p_item
            .a_dbl_cantidadEjecutado = 0
            .a_dbl_costoEjecutado = 0
            .a_dbl_dtoEjecutado = 0
            .a_dbl_ivaEjecutado = 0
            .a_dbl_subtotalEjecutado = 0
            .a_dbl_totalEjecutado = 0
            .a_dbl_valorUnitarioEjecutado = 0
        End With

    End Sub


End Class
