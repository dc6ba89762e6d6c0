' Works out and carries totals for a document's categories and items. It rolls costed item rows up
' into category rows, reads configuration to decide whether a document subtype is a
' pre-liquidation, and moves planned item values into executed ones. It also copies items from one
' document into another while rewiring parent links, sums consolidated prices through a category
' tree, and copies item localizations. Data passes through DataRow cells addressed by column name,
' and Option Strict Off lets `+=` and `=` work late-bound on those Object cells.
Option Strict Off
Imports capadatos.fenvovel_datos
Imports Newtonsoft.Json
Imports System.Web.Services
Imports System.Web
Imports System.Web.Script.Serialization

Partial Public Class Documento

#Region "adicionales"

    ''' <summary>
    ''' Rolls the item rows up into the category row `p_dtr`. Only items flagged `costear` count.
    ''' `cantidad_E` is always reset, but `cantidad` is reset only for normal categories. The money
    ''' columns (`subtotal`, `total`, `costo`, `precio`, `descuento`, `iva`) are not reset here, so
    ''' they add onto whatever the row already holds.
    ''' </summary>
    Private Shared Sub calcularCategorias(ByRef p_dtr As DataRow, _
                                          ByVal p_dtt_items As DataTable, _
                                          ByVal p_bln_categoriaNormal As Boolean)

        ' Running sum of `cantidad*precio` over costed items; it is used only to decide whether
        ' the discount percentage is recomputed.
        Dim a_dbl_cantidadSumaPrecios As Double = 0
        Dim a_dtr_itemrows As DataRow

        p_dtr("cantidad_E") = 0
        If p_bln_categoriaNormal Then p_dtr("cantidad") = 0

        For Each a_dtr_itemrows In p_dtt_items.Rows

            If CType(a_dtr_itemrows("costear"), Boolean) Then
                If p_bln_categoriaNormal Then
                    With p_dtr
                        .Item("cantidad") += CType(a_dtr_itemrows("cantidad"), Double)
                        .Item("cantidad_E") += CType(a_dtr_itemrows("cantidad_E"), Double)
                    End With
                Else
                    ' For a non-normal category, `cantidad_E` is overwritten for each costed item,
                    ' so the last costed item decides whether it is 1 or 0.
                    p_dtr("cantidad_E") = IIf(CType(a_dtr_itemrows("cantidad_E"), Double) > 0, 1, 0)
                End If


                With p_dtr
                    .Item("subtotal_P") += CType(a_dtr_itemrows("subtotal_P"), Double)
                    .Item("subtotal_E") += CType(a_dtr_itemrows("subtotal_E"), Double)
                    .Item("total_P") += CType(a_dtr_itemrows("total_P"), Double)
                    .Item("total_E") += CType(a_dtr_itemrows("total_E"), Double)
                    .Item("costo_P") += CType(a_dtr_itemrows("costo_P"), Double)
                    .Item("costo_E") += CType(a_dtr_itemrows("costo_E"), Double)
                    .Item("precio") += CType(a_dtr_itemrows("precio"), Double)
                    .Item("descuento_P") += CType(a_dtr_itemrows("descuento_P"), Double)
                    .Item("descuento_E") += CType(a_dtr_itemrows("descuento_E"), Double)
                    .Item("iva_P") += CType(a_dtr_itemrows("iva_P"), Double)
                    .Item("iva_E") += CType(a_dtr_itemrows("iva_E"), Double)

                    a_dbl_cantidadSumaPrecios += CType(a_dtr_itemrows("cantidad"), Double) * CType(a_dtr_itemrows("precio"), Double)
                End With

            End If
        Next


        ' The percentage is worked out on the totals just summed. For example, `descuento_P` 20
        ' and `subtotal_P` 80 give 20*100/(20+80) = 20.
        If a_dbl_cantidadSumaPrecios > 0 Then
            ' Top-level rows (`id_sup` 0) get the percentage only when normal, and nested rows
            ' only when not normal; every other case keeps the existing `descuento`.
            If p_dtr("id_sup") = 0 Then
                If p_bln_categoriaNormal Then
                    p_dtr("descuento") = CType(p_dtr("descuento_P"), Double) * 100 / (CType(p_dtr("descuento_P"), Double) + CType(p_dtr("subtotal_P"), Double))
                End If
            Else
                If Not p_bln_categoriaNormal Then
                    p_dtr("descuento") = CType(p_dtr("descuento_P"), Double) * 100 / (CType(p_dtr("descuento_P"), Double) + CType(p_dtr("subtotal_P"), Double))
                End If
            End If
        End If


        ' A VAT rate is derived only when none is set and there is a positive subtotal. For
        ' example, `Iva_P` 19 on `subtotal_P` 100 gives `porciva` 19.
        If p_dtr("porciva") = 0.0 And CType(p_dtr("subtotal_P"), Double) > 0 Then
            p_dtr("porciva") = CType(p_dtr("Iva_P"), Double) * 100 / CType(p_dtr("subtotal_P"), Double)
        End If

    End Sub

    'actualiza la fila de una categoría con las totalizaciones de sus ítem...
    Private Shared Sub s_actualizarFila(ByRef p_dtr As DataRow, _
                                ByVal p_cantidad As Double, _
                                ByVal p_dbl_descuento_P As Double, _
                                ByVal p_dbl_descuento_E As Double, _
                                ByVal p_dbl_iva_P As Double, _
                                ByVal p_dbl_iva_E As Double, _
                                ByVal p_dbl_subTotal_P As Double, _
                                ByVal p_dbl_subTotal_E As Double, _
                                ByVal p_dbl_total_P As Double, _
                                ByVal p_dbl_total_E As Double, _
                                ByVal p_dbl_costo_P As Double, _
                                ByVal p_dbl_costo_E As Double)

        ' `cantidad` is kept as it was on tempario rows, while every money column is overwritten
        ' with the given values.
        If Not CType(p_dtr("esTempario"), Boolean) Then
            p_dtr("cantidad") = p_cantidad
        End If

        p_dtr("descuento_P") = p_dbl_descuento_P
        p_dtr("descuento_E") = p_dbl_descuento_E
        p_dtr("iva_P") = p_dbl_iva_P
        p_dtr("iva_E") = p_dbl_iva_E
        p_dtr("subtotal_P") = p_dbl_subTotal_P
        p_dtr("subtotal_E") = p_dbl_subTotal_E
        p_dtr("total_P") = p_dbl_total_P
        p_dtr("total_E") = p_dbl_total_E
        p_dtr("costo_P") = p_dbl_costo_P
        p_dtr("costo_E") = p_dbl_costo_E
    End Sub

#End Region

#Region "complementarias"

    ''' <summary>
    ''' Returns True when the subtype's id appears in any of the three pre-liquidation lists
    ''' (customer, distributor, manufacturer) configured for module 'ots' and this eid. When no such
    ''' configuration rows exist, it returns False.
    ''' </summary>
    Public Shared Function f_bol_esPreliquidacion(ByVal p_subtipodocumento As doc_subtipoDocumento, ByVal p_str_eid As String) As Boolean
        Dim a_dtt_configs As DataTable
        Dim a_str_valor As String
        Dim a_dtr_fila As DataRow
        Dim a_bol_esPreliquidacion As Boolean

        ' A single query fetches all three config keys. Each row's `valor` holds a comma-separated
        ' list of subtype ids.
        a_dtt_configs = gen_config.f_dttgen_configes("config in ('" & enu_config.subtipoPreliquidacionCliente.ToString() & "','" _
                                                & enu_config.subtipoPreliquidacionFabricante.ToString() & "','" _
                                                & enu_config.subtipoPreliquidacionDistribuidor.ToString() & "') AND modulo = 'ots' AND eid='" & p_str_eid & "'", "eid", "config, valor, descripcion", p_str_eid)
        a_bol_esPreliquidacion = False
        For Each a_dtr_fila In a_dtt_configs.Rows
            ' After the first match the remaining rows are skipped, so a later list cannot undo a
            ' True.
            If Not a_bol_esPreliquidacion Then
                Select Case a_dtr_fila("config").ToString()
                    Case enu_config.subtipoPreliquidacionCliente.ToString()
                        a_str_valor = a_dtr_fila("valor")
                        For Each x As String In a_str_valor.Split(","c)
                            ' This is a late-bound Integer-to-String comparison, so each list
                            ' entry is converted and compared numerically.
                            If p_subtipodocumento.a_int_id = x Then
                                a_bol_esPreliquidacion = True
                            End If
                        Next
                    Case enu_config.subtipoPreliquidacionDistribuidor.ToString()
                        a_str_valor = a_dtr_fila("valor")
                        For Each x As String In a_str_valor.Split(","c)
                            If p_subtipodocumento.a_int_id = x Then
                                a_bol_esPreliquidacion = True
                            End If
                        Next
                    Case enu_config.subtipoPreliquidacionFabricante.ToString()
                        a_str_valor = a_dtr_fila("valor")
                        For Each x As String In a_str_valor.Split(","c)
                            If p_subtipodocumento.a_int_id = x Then
                                a_bol_esPreliquidacion = True
                            End If
                        Next
                End Select
            End If
        Next

        Return a_bol_esPreliquidacion
    End Function

    ''' <summary>
    ''' Turns the document's planned item values into executed values and returns the joined results
    ''' of the saves. It then retotals the document identified by `a_int_id_documento`.
    ''' </summary>
    Private Function f_str_ejecutarItemsDesdeOCaOT(ByRef p_obj_documento As doc_documento, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer) As String
        Dim a_obj_itemEjecutado As doc_itemDocumento
        Dim a_str_itemsEjecutados As String
        Dim a_str_costearValorIngreso As String
        Dim a_obj_catalogo As cat_catalogo
        Dim a_dtt_items As DataTable
        Dim a_dtr_item As DataRow

        ' When this general parameter is "1", inventory items are costed at their incoming value.
        ' When it has any other value, inventory items are left untouched.
        a_str_costearValorIngreso = Aplicacion.f_str_parametroGeneral(enu_config.costearValorIngreso.ToString(), "documentos", p_eid)

        a_dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & CStr(p_obj_documento.a_int_id), "", "id,id_itemdocumento,cantidadPlaneado,totalPlaneado,id_catalogo,valorUnitarioPlaneado,subtotalPlaneado,dtoPlaneado,ivaPlaneado", p_eid)
        a_str_itemsEjecutados = ""
        For Each a_dtr_item In a_dtt_items.Rows
            ' Rows without a catalog entry are skipped entirely.
            If a_dtr_item("id_catalogo") > 0 Then
                a_obj_catalogo = New cat_catalogo(a_dtr_item("id_catalogo"), p_int_idUsuario)
                ' The catalog type decides the path. Inventory items save either the linked item
                ' or a new item, and only under the parameter above. Other items only update an
                ' existing linked item.
                If New cat_tipoCatalogo(a_obj_catalogo.a_int_id_tipoCatalogo, p_int_idUsuario).a_bol_afectaInventario Then

                    If a_str_costearValorIngreso = "1" Then
                        ' The row is linked to an earlier item, so the planned figures accumulate
                        ' onto that item's executed totals instead of replacing them.
                        If CType(a_dtr_item("id_itemdocumento"), Integer) > 0 Then
                            a_obj_itemEjecutado = New doc_itemDocumento(a_dtr_item("id_itemdocumento"), p_int_idUsuario)
                            With a_obj_itemEjecutado
                                .a_dbl_cantidadEjecutado += a_dtr_item("cantidadPlaneado")
                                .a_dbl_costoEjecutado += a_dtr_item("totalPlaneado")
                                ' The unit value is replaced, not added, because a unit price does
                                ' not sum.
                                a_obj_itemEjecutado.a_dbl_valorUnitarioEjecutado = a_dtr_item("valorUnitarioPlaneado")
                                .a_dbl_subtotalEjecutado += a_dtr_item("subtotalPlaneado")
                                .a_dbl_dtoEjecutado += a_dtr_item("dtoPlaneado")
                            End With
                            ' Executed VAT is forced to 0, so `totalEjecutado` grows by
                            ' `subtotalPlaneado` alone. For example, a planned subtotal of 100
                            ' adds 100 even if `ivaPlaneado` is 19.
                            a_obj_itemEjecutado.a_dbl_ivaEjecutado = 0
                            With a_obj_itemEjecutado
                                .a_dbl_totalEjecutado += a_dtr_item("subtotalPlaneado")
                            End With
                            a_str_itemsEjecutados += f_str_guardarItemDocumento(a_obj_itemEjecutado, False, p_uid, p_eid, p_int_idUsuario, True, 0, "")
                        Else
                            ' With no linked item, the row's own item is loaded, its planned side
                            ' is zeroed, and its executed side is filled from the planned figures.
                            a_obj_itemEjecutado = New doc_itemDocumento(a_dtr_item("id"), p_int_idUsuario)
                            a_obj_itemEjecutado.a_dbl_cantidadPlaneado = 0
                            a_obj_itemEjecutado.a_dbl_valorUnitarioPlaneado = 0
                            a_obj_itemEjecutado.a_dbl_ivaPlaneado = 0
                            a_obj_itemEjecutado.a_dbl_dtoPlaneado = 0
                            a_obj_itemEjecutado.a_dbl_subtotalPlaneado = 0
                            a_obj_itemEjecutado.a_dbl_totalPlaneado = 0
                            a_obj_itemEjecutado.a_dbl_costoPlaneado = 0
                            a_obj_itemEjecutado.a_dbl_porcdto = 0
                            a_obj_itemEjecutado.a_dbl_porciva = 0

                            a_obj_itemEjecutado.a_dbl_cantidadEjecutado = a_dtr_item("cantidadPlaneado")
                            a_obj_itemEjecutado.a_dbl_costoEjecutado = a_dtr_item("totalPlaneado")
                            a_obj_itemEjecutado.a_dbl_valorUnitarioEjecutado = a_dtr_item("valorUnitarioPlaneado")
                            a_obj_itemEjecutado.a_dbl_subtotalEjecutado = a_dtr_item("subtotalPlaneado")
                            a_obj_itemEjecutado.a_dbl_ivaEjecutado = 0
                            a_obj_itemEjecutado.a_dbl_dtoEjecutado = a_dtr_item("dtoPlaneado")
                            a_obj_itemEjecutado.a_dbl_totalEjecutado = a_dtr_item("subtotalPlaneado")

                            ' The item is pointed at the document's `a_int_id_documento`, and its
                            ' id is cleared to 0 so the save creates a new item instead of
                            ' changing the loaded one.
                            a_obj_itemEjecutado.a_int_id_documento = p_obj_documento.a_int_id_documento
                            a_obj_itemEjecutado.a_int_id = 0
                            a_str_itemsEjecutados += f_str_guardarItemDocumento(a_obj_itemEjecutado, False, p_uid, p_eid, p_int_idUsuario, True, 0, "")
                        End If
                    End If
                Else
                    ' Items that do not affect inventory are updated only when already linked.
                    ' Their executed values are overwritten rather than accumulated, and the
                    ' result of `f_strActualizar` is not added to the returned string.
                    If CType(a_dtr_item("id_itemdocumento"), Integer) > 0 Then
                        a_obj_itemEjecutado = New doc_itemDocumento(a_dtr_item("id_itemdocumento"), p_int_idUsuario)
                        a_obj_itemEjecutado.a_dbl_cantidadEjecutado = a_dtr_item("cantidadPlaneado")
                        a_obj_itemEjecutado.a_dbl_valorUnitarioEjecutado = a_dtr_item("valorUnitarioPlaneado")
                        a_obj_itemEjecutado.a_dbl_subtotalEjecutado = a_dtr_item("subtotalPlaneado")
                        a_obj_itemEjecutado.a_dbl_dtoEjecutado = a_dtr_item("dtoPlaneado")

                        a_obj_itemEjecutado.a_dbl_ivaEjecutado = 0

                        a_obj_itemEjecutado.a_dbl_totalEjecutado = a_dtr_item("subtotalPlaneado")
                        a_obj_itemEjecutado.f_strActualizar(Nothing)
                    End If
                End If
            End If
        Next
        ' The totals are recomputed once after all the items have been saved.
        f_str_totalizarDocumento(p_obj_documento.a_int_id_documento, False, p_eid, p_int_idUsuario)

        Return a_str_itemsEjecutados
    End Function

    'Debe replicar en el objeto documento Destino, los items del documento de Origen
    Private Shared Function f_str_replicarItemsARQdesdeCOT(ByVal p_obj_documentoDestino As doc_documento, _
                                                  ByVal p_obj_documentoOrigen As doc_documento, _
                                                 ByVal p_obj_documentoComparacion As doc_documento, _
                                                 ByVal p_int_replicarItems As enu_replicarItems, _
                                                  ByVal p_int_replicarItemsActividades As enu_replicarItems, _
                                                  ByVal p_str_eid As String, _
                                                  ByVal p_str_uid As String, _
                                                  ByVal p_int_idUsuario As Integer, _
                                                  Optional ByVal p_bol_ReplicarSiempre As Boolean = False) As String
        ' Source-id and new-id lists, filled in step so that equal indexes pair a replicated
        ' item's id before `f_strInsertar` with the id it holds after.
        Dim a_obj_itemDestino As doc_itemDocumento
        Dim a_str_itemsNuevos As String
        Dim a_dtt_items As DataTable
        Dim a_dtt_itemsComparacion As DataTable
        Dim a_dtv_itemsDestino As DataView
        Dim a_dtv_itemsComparacion As DataView
        Dim a_dtv_temparioDocumento As DataView
        Dim a_lst_itemsReplicados_superiores, a_lst_itemsReplicados_nuevo As ArrayList
        Dim a_int_indiceItemReplicado As Integer
        Dim a_dblTrm As Double
        Dim a_dtr_item As DataRow

        a_str_itemsNuevos = ""
        a_lst_itemsReplicados_superiores = New ArrayList

        a_lst_itemsReplicados_nuevo = New ArrayList
        ' Only the catalog ids of the comparison document's items are needed. An origin item is
        ' copied only if its catalog also appears there.
        a_dtt_itemsComparacion = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & CStr(p_obj_documentoComparacion.a_int_id), _
                                                                       "id_itemdocumento_superior", "id,id_catalogo", p_str_eid)
        a_dtv_itemsComparacion = New DataView(a_dtt_itemsComparacion, "", "", DataViewRowState.CurrentRows)

        a_dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & CStr(p_obj_documentoOrigen.a_int_id), _
                                                                      "id_itemdocumento_superior", "id,id_catalogo", p_str_eid)

        ' The origin rows are reshaped into the item structure for the destination before being
        ' sorted.
        a_dtt_items = f_dtt_crearDatatableEstructuraItem(a_dtt_items, p_obj_documentoOrigen, p_obj_documentoDestino, p_str_eid, p_bol_ReplicarSiempre)

        ' Sorting by `id_superior` puts rows with no superior first. A child's parent is remapped
        ' only if that parent was replicated earlier in this loop.
        a_dtv_itemsDestino = New DataView(a_dtt_items, "", "id_superior", DataViewRowState.CurrentRows)
        a_dtt_items = a_dtv_itemsDestino.ToTable()

        ' A single exchange rate is chosen for the pair of documents and applied to every
        ' replicated item.
        a_dblTrm = dbl_trmAaplicar(p_obj_documentoOrigen, p_obj_documentoDestino)

        a_dtv_temparioDocumento = New DataView(doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("active=1 and id_documento=" & p_obj_documentoOrigen.a_int_id, "1", "id_itemDocumento,[id_catalogo.tempario] as id_tempario", p_str_eid))

        For Each a_dtr_item In a_dtt_items.Rows
            If CType(a_dtr_item("id_catalogo"), Integer) > 0 Then
                ' The filter is reset for each item, so the presence check looks only at the
                ' current catalog id.
                a_dtv_itemsComparacion.RowFilter = "id_catalogo=" & CType(a_dtr_item("id_catalogo"), Integer)
                If a_dtv_itemsComparacion.ToTable().Rows.Count > 0 Then
                    'se crea ítem para el nuevo documento
                    a_obj_itemDestino = New doc_itemDocumento(a_dtr_item("id"), p_int_idUsuario)
                    'agregado para el manejo de estructura del tempario
                    a_dtv_temparioDocumento.RowFilter = "id_itemDocumento=" & a_obj_itemDestino.a_int_id
                    a_obj_itemDestino.a_int_id_documento = p_obj_documentoDestino.a_int_id
                    ' The copy keeps a reference to the origin item through
                    ' `a_int_id_itemDocumento`.
                    a_obj_itemDestino.a_int_id_itemDocumento = a_obj_itemDestino.a_int_id
                    ' The origin superior is looked up among the items already replicated. When it
                    ' is found, the copy hangs from that item's new id; otherwise the copy becomes
                    ' top-level (0).
                    a_int_indiceItemReplicado = a_lst_itemsReplicados_nuevo.IndexOf(a_obj_itemDestino.a_int_id_itemDocumento_superior)
                    If a_int_indiceItemReplicado >= 0 Then
                        a_obj_itemDestino.a_int_id_itemDocumento_superior = a_lst_itemsReplicados_superiores(a_int_indiceItemReplicado)
                    Else
                        a_obj_itemDestino.a_int_id_itemDocumento_superior = 0
                    End If
                    ' Executed and planned values are set under the given replication modes with
                    ' no pre-liquidation type, converted at the rate chosen above. Subtotals are
                    ' then recomputed for the destination document type.
                    s_actualizarEjecutadosYPlaneados(a_obj_itemDestino, p_int_replicarItems, p_int_replicarItemsActividades, enu_tipoPreliquidacion.ninguno, a_dblTrm, True)
                    s_subtotales(a_obj_itemDestino, p_obj_documentoDestino.a_int_id_tipodocumento, p_int_idUsuario)
                    a_lst_itemsReplicados_nuevo.Add(a_obj_itemDestino.a_int_id)
                    a_str_itemsNuevos += a_obj_itemDestino.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                    a_lst_itemsReplicados_superiores.Add(a_obj_itemDestino.a_int_id)
                End If
            End If
        Next

        Return (a_str_itemsNuevos)

    End Function


    ''' <summary>
    ''' Returns the consolidated `precio*cantidad` of a row. A row with no catalog is treated as a
    ''' category and sums its sub-categories recursively plus its direct items. Items whose catalog
    ''' `f_bln_incluidoEnFacturaTodo` accepts are skipped. For example, a category holding 2×10 and
    ''' 1×5, neither skipped, gives 25.
    ''' </summary>
    Public Shared Function f_dbl_sumarItemsConslidados(ByVal p_dtr_item As DataRow, ByVal p_dtv_categorias As DataView, ByVal p_dtv_item As DataView) As Double
        Dim a_dbl_totalConsolidado As Double = 0
        Dim a_obj_testigoCatalogo As cat_catalogo = Nothing
        Dim p_dtr_subCategoria As DataRow
        Dim p_dtr_item_nuevo As DataRow

        If p_dtr_item("id_catalogo") = 0 Then

            ' The shared views are refiltered at every level. `ToTable` takes a snapshot first, so
            ' the recursion can change the filter without disturbing this loop, but the views are
            ' left with the last filter applied.
            p_dtv_categorias.RowFilter = "id_sup=" & p_dtr_item("id")
            For Each p_dtr_subCategoria In p_dtv_categorias.ToTable().Rows
                a_dbl_totalConsolidado += f_dbl_sumarItemsConslidados(p_dtr_subCategoria, p_dtv_categorias, p_dtv_item)
            Next

            p_dtv_item.RowFilter = "id_sup=" & p_dtr_item("id")

            For Each p_dtr_item_nuevo In p_dtv_item.ToTable().Rows
                a_obj_testigoCatalogo = New cat_catalogo(p_dtr_item_nuevo("id_catalogo"), -1)
                If Not Catalogo.f_bln_incluidoEnFacturaTodo(a_obj_testigoCatalogo) Then
                    a_dbl_totalConsolidado += CType(p_dtr_item_nuevo("precio"), Double) * CType(p_dtr_item_nuevo("cantidad"), Double)
                End If
            Next
        Else
            ' A row with a catalog is a leaf and contributes its own price times quantity, or 0
            ' when it is skipped.
            a_obj_testigoCatalogo = New cat_catalogo(p_dtr_item("id_catalogo"), -1)
            If Not Catalogo.f_bln_incluidoEnFacturaTodo(a_obj_testigoCatalogo) Then
                a_dbl_totalConsolidado = CType(p_dtr_item("precio"), Double) * CType(p_dtr_item("cantidad"), Double)
            End If
        End If
        Return a_dbl_totalConsolidado
    End Function
    'AGREGADO PARA CORREGIR EL ERROR DE LOCALIZACION DE ITEMS NUEVOS 12-03-2014
    Public Shared Function f_str_registrarLocalizaciones(ByVal p_int_viejo As Integer, ByVal p_int_nuevo As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_usuario As Integer) As String
        Dim a_obj_localizacion_itemDocumento As gen_localizacion_itemDocumento = Nothing
        Dim a_str_newdocs As String = ""
        Dim a_dtt_localzaciones As DataTable
        a_dtt_localzaciones = gen_localizacion_itemDocumento.f_dttgen_localizacion_itemDocumentos("id_itemDocumento=" & p_int_viejo, "", "", p_str_eid)
        For Each a_dtr_local As DataRow In a_dtt_localzaciones.Rows
            a_obj_localizacion_itemDocumento = New gen_localizacion_itemDocumento(CInt(a_dtr_local.Item("id")), p_int_usuario)
            ' Clearing the id makes the insert create a new record, and the item id moves the copy
            ' onto the new item.
            a_obj_localizacion_itemDocumento.a_int_id = 0
            a_obj_localizacion_itemDocumento.a_int_id_itemDocumento = p_int_nuevo
            ' Inserting continues only while no result has been returned. Once an insert returns a
            ' non-empty string the loop stops, so at most one record yields a result.
            If a_str_newdocs = "" Then
                a_str_newdocs = a_obj_localizacion_itemDocumento.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            Else
                Exit For
            End If
        Next
        Return a_str_newdocs
    End Function

#End Region

End Class
