' Handles expenses (gastos) against work orders (OTs): it creates an expense header and its detail
' lines, links each detail to OTs, and turns those details into item lines on each OT when the
' expense is approved for an advance or legalized. f_str_legalizarGasto reads the costoGastos
' parameter and picks a route. f_str_legalizar spreads each detail's quantity evenly over its OTs
' as executed quantity, while f_str_legalizar_prorrateo splits cost by reported hours; on success
' the expense is closed. Link rows in gas_documento_ot_detalleGasto tie a detail to an OT and to
' the OT item it produced, and each route updates them after saving the item. Items sit under a
' category parent item in the OT, and s_totalCategoria rolls child amounts into those parents;
' errors come back as concatenated message strings where empty means success.
Imports System.Web.HttpContext
Imports Newtonsoft.Json.Linq
Imports capaDatos.samm_datos

''' <summary>
''' Mixes shared helpers with one instance method, f_str_ajustarGastosOtsReporte; it inherits
''' Documento, whose f_str_guardarItemDocumento, f_dbl_cobrar, f_int_estadoDocumento and
''' f_str_totalizarDocumento are called either unqualified or through Documento.
''' </summary>
Public Class Gasto
    Inherits Documento
    ''' <summary>
    '''fecha:16/04/2014
    '''Descripcion:2 encaminar a la funcion pertinente para legalizar los gastos
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_legalizarGasto(ByVal p_gasto As gas_gasto, p_str_uid As String, p_str_eid As String, p_int_idUsuario As Integer) As String
        ' An empty message means every step succeeded; any text returned by the helpers is passed
        ' back to the caller unchanged.
        Dim l_str_mensaje As String = ""
        'Validamos si se usa el costeo hora efectiva ó el costeo por prorrateo de gastos a ots 
        Dim l_str_Costeo As String = Aplicacion.f_str_parametroGeneral("costeoGastos", "ots", p_str_eid)

        ' A costoGastos value of "1" or an unset (empty) parameter selects even distribution per
        ' OT, and "2" selects prorating by reported hours. Any other value runs neither branch, so
        ' the function returns an empty string without touching the expense.
        If l_str_Costeo = "1" Or l_str_Costeo = "" Then
            l_str_mensaje = f_str_legalizar(p_gasto, p_str_uid, p_str_eid, p_int_idUsuario)

            'Validamos si se puede legalizar el gasto 
            If l_str_mensaje = "" Then
                'Si se sa legalizado el gasto se procede a aprobar el gasto que esta siendo legalizado
                'Si es un gasto registrado entonces se registra como aprobado el  usuario actual 
                If p_gasto.a_int_id_tipogasto = enu_tipoGasto.registroGastos Then
                    ' Only expenses of the registroGastos type record the legalizing user as
                    ' approver; other types keep whatever approver they already had.
                    p_gasto.a_int_id_usuario_aprobo = p_int_idUsuario
                End If

                ' Closing the expense with state code CER happens only after the legalization
                ' helper returned no message, so a failed legalization leaves the expense in its
                ' prior state.
                p_gasto.a_int_id_estadoTipoDocumento = f_int_estadoDocumento("CER", enu_tipoDocumento.gas_gasto, p_str_eid)

                ' l_str_mensaje is empty at this point, so the result is just the outcome of
                ' saving the header.
                l_str_mensaje = l_str_mensaje & p_gasto.f_strActualizar()

            End If
        End If

        ' Same closing sequence as the branch above, but driven by the hour-based prorating
        ' helper; the two branches are exclusive because the parameter cannot hold both values.
        If l_str_Costeo = "2" Then
            'Validamos si se puede legalizar el gasto 

            l_str_mensaje = f_str_legalizar_prorrateo(p_gasto, p_str_uid, p_str_eid, p_int_idUsuario)

            If l_str_mensaje = "" Then
                If p_gasto.a_int_id_tipogasto = enu_tipoGasto.registroGastos Then
                    p_gasto.a_int_id_usuario_aprobo = p_int_idUsuario
                End If
                p_gasto.a_int_id_estadoTipoDocumento = f_int_estadoDocumento("CER", enu_tipoDocumento.gas_gasto, p_str_eid)
                l_str_mensaje = l_str_mensaje & p_gasto.f_strActualizar()
            End If
        End If
        Return l_str_mensaje
    End Function


    ''' <summary>
    ''' fecha:2017-10-24 
    ''' descripcion: crea itembitem donde necesite adelanto de fondos 
    ''' </summary>
    ''' <param name="p_gasto"></param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Function f_str_aprobarAdelantoDeFondos(ByVal p_gasto As gas_gasto, p_str_uid As String, p_str_eid As String, p_int_idUsuario As Integer) As String
        ' Approves the expense for a fund advance and mirrors each detail onto its OTs as planned,
        ' not executed, quantities. The header is marked APR first; then each detail's share is
        ' added to a matching OT item or a new one, and the link rows are pointed at those items.
        ' Each touched OT is re-totaled, and the messages from every save are concatenated and
        ' returned.
        Dim l_dtt_gastos, l_dtt_documento_ot_detalleGAsto, l_dtt_ItemDocumento As DataTable
        Dim l_int_id_catalogo As Integer
        Dim l_gas_documento_ot_detalleGAsto As gas_documento_ot_detalleGasto
        Dim l_str_mensaje As String = ""
        'Marcamos estado aprobado Y quedan solicitado
        p_gasto.a_int_id_estadoTipoDocumento = f_int_estadoDocumento("APR", enu_tipoDocumento.gas_gasto, p_str_eid)
        p_gasto.a_int_id_usuario_aprobo = p_int_idUsuario
        ' The header update runs before any item work, so the expense stays approved even if later
        ' item saves report errors.
        l_str_mensaje = p_gasto.f_strActualizar()

        ' All detail lines of the expense are processed here, without an active filter.
        l_dtt_gastos = gas_detalleGasto.f_dttgas_detalleGastos("id_gasto= " & p_gasto.a_int_id, "", "id, id_catalogo", p_gasto.f_str_getEid())
        For Each l_dtr_gasto As DataRow In l_dtt_gastos.Rows
            ' Holds the detail row id, not a catalog id; the fallback query below uses it as
            ' id_detalleGasto.
            l_int_id_catalogo = l_dtr_gasto("id")
            ' Prefers links of this expense and catalog that already point at an OT item, that is,
            ' a detail that was mirrored before.
            l_dtt_documento_ot_detalleGAsto = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_itemdocumento>0 and gas_detallegasto_id_gasto=" & p_gasto.a_int_id & " and gas_detalleGasto_id_catalogo = " & l_dtr_gasto("id_catalogo"), "id_detallegasto", "id,id_detallegasto,[id_documento.ot]", p_gasto.f_str_getEid())

            'Primera vez que legalizar
            If l_dtt_documento_ot_detalleGAsto.Rows.Count = 0 Then
                ' When no such link exists, falls back to the active links of this detail, which
                ' have no item yet.
                l_dtt_documento_ot_detalleGAsto = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_detalleGasto = " & l_int_id_catalogo & "  and active = 1", "id_detallegasto", "id, id_detallegasto, [id_documento.ot]", p_gasto.f_str_getEid())
            End If

            Dim l_dtv_detalleGasto As New DataView(l_dtt_documento_ot_detalleGAsto, "", "", DataViewRowState.CurrentRows)
            Dim l_int_id_itemdocumento_superior As Integer = 0
            ' Collects the distinct OT ids touched by this detail so each is re-totaled once after
            ' the inner loop; the list is recreated for every detail line.
            Dim l_arreglo As New ArrayList
            Dim l_doc_itemDocumento_cats As DataTable = Nothing
            ' se toma el valor unitario y la cantidad que se reportó horas respecto a ese gasto

            Dim l_doc_itemDocumento As doc_itemDocumento
            Dim l_pry_gastos As New gas_detalleGasto(l_dtr_gasto("id"), p_int_idUsuario)

            ' Restricts the links to the current detail so that the share below counts only its
            ' own rows.
            l_dtv_detalleGasto.RowFilter = "id_detallegasto=" & l_dtr_gasto("id")
            l_dtt_ItemDocumento = l_dtv_detalleGasto.ToTable()

            ' Each link row gets an equal share of the detail quantity: a quantity of 6 over 3
            ' link rows gives 2 per OT item.
            Dim l_dbl_cantidad_item As Double = l_pry_gastos.a_dbl_cantidad / l_dtt_ItemDocumento.Rows.Count

            For Each l_dtr_detalleGasto As DataRow In l_dtt_ItemDocumento.Rows
                'Validamos que no exista el item en la ot 
                'Si existe se coloca
                Dim l_itemDocumento As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_dtr_detalleGasto("id_documento.ot") & " and id_catalogo=" & l_pry_gastos.a_int_id_catalogo, "", "id,id_catalogo", p_str_eid)
                ' Si no existe en la categoria de la ot se busca si hay existe categoria may-cat

                'Validamos que no exista la categoria
                l_doc_itemDocumento_cats = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento in (" & CInt(l_dtr_detalleGasto("id_documento.ot")) & " ) and id_itemdocumento_superior>0 and cat_catalogo_id_subtipocatalogo in ( select id from cat_subtipocatalogo where active=1 and id_tipocatalogo in (6)) ", "", "", "")
                ' Reset for every link so a parent found for one OT is not carried over to
                ' another.
                l_int_id_itemdocumento_superior = 0
                Dim l_set_tipoGasto As New gas_tipoGasto(p_gasto.a_int_id_tipogasto, p_int_idUsuario)

                ' The first category item found in the OT supplies the parent id; such an item has
                ' a parent of its own and a catalog subtype belonging to catalog type 6. Otherwise
                ' a new parent item named after the expense type is created in the OT and saved as
                ' planned.
                If l_doc_itemDocumento_cats.Rows.Count > 0 Then
                    l_int_id_itemdocumento_superior = l_doc_itemDocumento_cats.Rows(0)("id_itemdocumento_superior")
                Else
                    l_doc_itemDocumento = New doc_itemDocumento(p_int_idUsuario)
                    l_doc_itemDocumento.a_int_id_documento = l_dtr_detalleGasto("id_documento.ot")
                    l_doc_itemDocumento.a_str_itemDocumento = l_set_tipoGasto.a_str_tipoGasto

                    l_str_mensaje &= f_str_guardarItemDocumento(l_doc_itemDocumento, True, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "")
                    ' The save fills in the new item's id, which becomes the parent of the item
                    ' handled below.
                    l_int_id_itemdocumento_superior = l_doc_itemDocumento.a_int_id

                End If

                ' When an item with the detail's catalog is already in the OT, the share is added
                ' to its planned quantity and the item is moved under the chosen parent. Its
                ' planned unit value is then recalculated through f_dbl_cobrar with mode 2.
                If l_itemDocumento.Rows.Count > 0 Then
                    l_doc_itemDocumento = New doc_itemDocumento(l_itemDocumento.Rows(0)("id"), p_int_idUsuario)
                    l_doc_itemDocumento.a_dbl_cantidadPlaneado += l_dbl_cantidad_item
                    l_doc_itemDocumento.a_int_id_itemDocumento_superior = l_int_id_itemdocumento_superior

                    l_doc_itemDocumento.a_dbl_valorUnitarioPlaneado = Documento.f_dbl_cobrar(New cat_catalogo(l_pry_gastos.a_int_id_catalogo, -1), l_doc_itemDocumento, 2, l_pry_gastos.f_str_getUid, l_pry_gastos.f_str_getEid, p_int_idUsuario)
                    l_str_mensaje &= f_str_guardarItemDocumento(l_doc_itemDocumento, True, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "")

                Else
                    ' Otherwise a new planned item is built under the parent, named with the
                    ' detail text and priced through f_dbl_cobrar before its quantity is set.
                    l_doc_itemDocumento = New doc_itemDocumento(p_int_idUsuario)

                    l_doc_itemDocumento.a_int_id_documento = l_dtr_detalleGasto("id_documento.ot")
                    l_doc_itemDocumento.a_int_id_itemDocumento_superior = l_int_id_itemdocumento_superior

                    Dim l_cat(0) As cat_catalogo
                    l_cat(0) = New cat_catalogo(l_pry_gastos.a_int_id_catalogo, p_int_idUsuario)
                    l_doc_itemDocumento.a_int_id_catalogo = l_cat(0).a_int_id
                    l_doc_itemDocumento.a_str_itemDocumento = l_pry_gastos.a_str_detalleGasto

                    l_doc_itemDocumento.a_dbl_valorUnitarioPlaneado = Documento.f_dbl_cobrar(l_cat(0), l_doc_itemDocumento, 2, l_pry_gastos.f_str_getUid, l_pry_gastos.f_str_getEid, p_int_idUsuario)

                    l_doc_itemDocumento.a_dbl_cantidadPlaneado = l_dbl_cantidad_item
                    l_str_mensaje &= f_str_guardarItemDocumento(l_doc_itemDocumento, True, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "")

                End If
                ' Points the link row at the item just saved, so a later call finds it through the
                ' id_itemdocumento>0 query above.
                l_gas_documento_ot_detalleGAsto = New gas_documento_ot_detalleGasto(l_dtr_detalleGasto("id"), p_int_idUsuario)
                l_gas_documento_ot_detalleGAsto.a_int_id_itemDocumento = l_doc_itemDocumento.a_int_id
                l_str_mensaje &= l_gas_documento_ot_detalleGAsto.f_strActualizar()

                ' ArrayList.IndexOf compares with Equals, so the same OT id arriving through
                ' several links is stored only once.
                If l_arreglo.IndexOf(l_dtr_detalleGasto("id_documento.ot")) = -1 Then
                    l_arreglo.Add(l_dtr_detalleGasto("id_documento.ot"))
                End If
            Next

            ' Reloads all items of each touched OT, rolls child planned values into their category
            ' parents, then totals the OT document as planned.
            For i As Integer = 0 To l_arreglo.Count - 1
                l_dtt_ItemDocumento = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_arreglo.Item(i), "", "", p_str_eid)
                Dim l_dtv_itemdocumento As New DataView(l_dtt_ItemDocumento, "", "", DataViewRowState.CurrentRows)
                s_totalCategoria(l_dtv_itemdocumento, True, p_int_idUsuario)
                f_str_totalizarDocumento(l_arreglo.Item(i), True, p_str_eid, p_int_idUsuario)
            Next

        Next

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Legalizes an expense by splitting each detail's cost over its OTs in proportion to the hours
    ''' reported in their programming entries of type 6. Every detail is validated first; on any
    ''' failure a history note is written on each linked OT and the function returns without
    ''' changing items. Otherwise executed quantity and prorated cost are added to the item each
    ''' link already points to. A success note is then written, and the detail document of each OT
    ''' is saved.
    ''' </summary>
    Public Shared Function f_str_legalizar_prorrateo(ByVal p_gasto As gas_gasto, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_dbl_valor_gasto, l_cantidad_gasto, l_costo_item_gasto, l_horas_rep_gasto, l_duracion_ot, l_horas_rep_ot As Double

        Dim l_str_mensaje As String = ""
        Dim l_str_mensaje_legalizacion As String = ""
        Dim l_gas_gasto As gas_detalleGasto
        Dim l_gas_documento_ot_detalleGAsto As gas_documento_ot_detalleGasto
        Dim l_dtt_gastos, l_dtt_pry_programacion, l_dtt_documentos_ots, l_dtt_documento_ot_detalleGAsto As DataTable
        Dim l_doc_itemDocumento As doc_itemDocumento
        ' Only active details are loaded; the two link queries below keep only active links that
        ' already point to an OT item.
        l_dtt_gastos = gas_detalleGasto.f_dttgas_detalleGastos("id_gasto= " & p_gasto.a_int_id & " and active = 1", "", "id,valor,cantidad,id_catalogo", p_gasto.f_str_getEid())
        l_dtt_documento_ot_detalleGAsto = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_detallegasto in ( select id from gas_detallegasto where id_gasto =" & p_gasto.a_int_id & " and active = 1) and active =  1  and id_itemdocumento > 0", "id_detallegasto", "id,id_detallegasto,[id_documento.ot],id_itemDocumento", p_gasto.f_str_getEid())
        ' Distinct OT ids of those links; this is the set that receives history notes, both on
        ' failure and on success.
        l_dtt_documentos_ots = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_detallegasto in ( select id from gas_detallegasto where id_gasto =" & p_gasto.a_int_id & " and active = 1) and active =  1  and id_itemdocumento > 0", "[id_documento.ot]", "distinct([id_documento.ot]) as [id_documento.ot] ", p_gasto.f_str_getEid())

        'Validamos si existe detalle en el gasto 
        If l_dtt_gastos.Rows.Count > 0 Then

            Dim l_dtv_detalleGasto As New DataView(l_dtt_documento_ot_detalleGAsto, "", "", DataViewRowState.CurrentRows)
            'Recorremos el detalle de gastos para validar los requisitos obligatorios que debe tener el detalle  para efectuar la legalizacion
            For Each l_dtr_gasto As DataRow In l_dtt_gastos.Rows
                ' Any detail with a value or quantity of zero or less sets the ValorRegistrado
                ' message; it is assigned rather than appended, so several bad details still yield
                ' one copy.
                If (CDbl(l_dtr_gasto("valor")) <= 0) Or (l_dtr_gasto("cantidad").ToString <= 0) Then
                    l_str_mensaje = Aplicacion.f_str_textoRecurso("res_mensajes", "ValorRegistrado") & ","

                End If
            Next

            'Recorremos el detalle de gastos yt validamos que todas las ots que afectan  en el gasto deben suar al menos 1 hora en el calendario de actividades para poder legalizar
            For Each l_dtr_gasto As DataRow In l_dtt_gastos.Rows
                ' Sums the durations of type 6 programming entries over all OTs linked to this
                ' detail. A SQL SUM over no rows gives NULL, which reads as an empty string in the
                ' check below.
                l_dtt_pry_programacion = ort_programacion.f_dttort_programaciones("id_tipoProgramacion  = 6 and [id_documento.ot] in (select [id_documento.ot] from [gas_documento.ot_detalleGasto]  where id_detalleGasto = " & l_dtr_gasto("id").ToString & ")) --", "", " sum(duracion) as duracion_rp_ots", p_str_eid)
                ' The first detail whose OTs have no reported hours appends SumaHoras and ends the
                ' loop, so the message holds at most one such note.
                If l_dtt_pry_programacion.Rows.Count <= 0 Or l_dtt_pry_programacion.Rows(0)("duracion_rp_ots").ToString = "" Then
                    l_str_mensaje &= Aplicacion.f_str_textoRecurso("res_mensajes", "SumaHoras")
                    Exit For
                End If
            Next

            'Si no se llenan los requisitos se registra el historico y no se legaliza
            If l_str_mensaje <> "" Then

                ' The note carries the expense number, a fixed resource text and the collected
                ' validation messages.
                Dim l_mensaje_historico As String = "Legalizacion de gasto No " & p_gasto.a_int_numero & "  " & Aplicacion.f_str_textoRecurso("res_mensajes", "no_horas_reportasdas_ot") & l_str_mensaje

                s_crear_historico(l_dtt_documentos_ots, l_mensaje_historico, p_int_idUsuario, p_str_eid, p_str_uid)
                ' Returns the validation text; because it is non-empty, f_str_legalizarGasto does
                ' not close the expense.
                Return l_str_mensaje

            End If
            'recorremos el gasto para hacer la legalizacion
            For Each l_dtr_detalleGasto As DataRow In l_dtt_gastos.Rows


                ' Links of this detail that already point to an OT item; links without an item are
                ' not legalized here.
                l_dtt_documento_ot_detalleGAsto = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_detallegasto = " & CInt(l_dtr_detalleGasto("id")) & " and active =  1  and id_itemdocumento > 0", "id_detallegasto", "id,id_detallegasto,[id_documento.ot],id_itemDocumento", p_gasto.f_str_getEid())

                l_gas_gasto = New gas_detalleGasto(l_dtr_detalleGasto("id"), p_int_idUsuario)
                l_dbl_valor_gasto = l_dtr_detalleGasto("valor").ToString
                l_cantidad_gasto = l_dtr_detalleGasto("cantidad").ToString

                l_horas_rep_gasto = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_detalleGAsto = " & l_dtr_detalleGasto("id").ToString & " and active  =  1 and [id_itemDocumento] > 0 ", "[id_documento.ot]", "[id_documento.ot]", p_str_eid).Rows.Count
                l_dtt_pry_programacion = ort_programacion.f_dttort_programaciones("id_tipoProgramacion  = 6 and [id_documento.ot] in (select [id_documento.ot] from [gas_documento.ot_detalleGasto]  where id_detalleGasto = " & l_dtr_detalleGasto("id").ToString & ")) --", "", " sum(duracion) as duracion_rp_ots", p_str_eid)
                l_costo_item_gasto = l_gas_gasto.a_dbl_cantidad / l_horas_rep_gasto
                ' Total hours reported over every OT linked to this detail, used as the prorating
                ' denominator; the validation loop already rejected an empty sum for this same
                ' detail.
                l_duracion_ot = l_dtt_pry_programacion.Rows(0)("duracion_rp_ots").ToString

                For Each l_dtr_ot As DataRow In l_dtt_documento_ot_detalleGAsto.Rows
                    ' Hours reported on this single OT, summed over its active type 6 programming
                    ' entries.
                    l_dtt_pry_programacion = ort_programacion.f_dttort_programaciones("[id_documento.ot] =  " & l_dtr_ot("id_documento.ot") & " and active = 1 and id_tipoProgramacion  = 6 ) group by ([id_documento.ot]", "[id_documento.ot]", "sum(duracion) as horas_rep_ot ", p_str_eid)

                    If l_dtt_pry_programacion.Rows.Count > 0 Then

                        If l_dtt_pry_programacion.Rows.Count > 0 Then

                            'se realiza la legalizacion
                            l_doc_itemDocumento = New doc_itemDocumento(l_dtr_ot("id_itemDocumento"), p_int_idUsuario)

                            ' The OT's share of cost is value × quantity × OT hours ÷ total hours.
                            ' With value 100, quantity 3 and OTs reporting 4 and 6 hours, the
                            ' first item gets 100×3×4/10 = 120 and the second gets 180.
                            l_horas_rep_ot = l_dtt_pry_programacion.Rows(0)("horas_rep_ot").ToString

                            'Se calcula el costo des la actividad
                            l_costo_item_gasto = l_dbl_valor_gasto * l_cantidad_gasto * l_horas_rep_ot / l_duracion_ot
                            ' Each OT item receives the full detail quantity as executed quantity
                            ' while only the cost is prorated; both are added to what the item
                            ' already held.
                            l_doc_itemDocumento.a_dbl_cantidadEjecutado = l_doc_itemDocumento.a_dbl_cantidadEjecutado + l_cantidad_gasto
                            l_doc_itemDocumento.a_dbl_costoEjecutado = l_doc_itemDocumento.a_dbl_costoEjecutado + l_costo_item_gasto
                            ' Snapshot of the accumulated cost, written back after the save below.
                            Dim l_dbl_cantidadEjecutado As Double = l_doc_itemDocumento.a_dbl_cantidadEjecutado
                            Dim l_dbl_costoEjecutado As Double = l_doc_itemDocumento.a_dbl_costoEjecutado
                            ' Reassigns the item's OT, catalog and name from the link and the
                            ' detail before pricing and saving it.
                            l_doc_itemDocumento.a_int_id_documento = l_dtr_ot("id_documento.ot")
                            l_doc_itemDocumento.a_int_id_catalogo = l_dtr_detalleGasto("id_catalogo").ToString

                            l_doc_itemDocumento.a_str_itemDocumento = (New cat_catalogo(l_dtr_detalleGasto("id_catalogo"), p_int_idUsuario)).a_str_catalogo
                            ' The executed unit value comes from f_dbl_cobrar in mode 2 for the
                            ' detail's catalog.
                            l_doc_itemDocumento.a_dbl_valorUnitarioEjecutado = Documento.f_dbl_cobrar(New cat_catalogo(l_doc_itemDocumento.a_int_id_catalogo, -1), l_doc_itemDocumento, 2, l_gas_gasto.f_str_getUid, l_gas_gasto.f_str_getEid, p_int_idUsuario)
                            l_str_mensaje_legalizacion &= Documento.f_str_guardarItemDocumento(l_doc_itemDocumento, False, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "")
                            'se coloca el costo en la categoria
                            l_doc_itemDocumento.a_dbl_costoEjecutado = l_dbl_costoEjecutado
                            ' The accumulated prorated cost captured before the save has just been
                            ' restored, and the item is updated again, so that value is the one
                            ' finally stored.
                            l_str_mensaje_legalizacion &= l_doc_itemDocumento.f_strActualizar()

                            'actualizamos la legalizacion en el gasto
                            l_gas_documento_ot_detalleGAsto = New gas_documento_ot_detalleGasto(l_dtr_ot("id"), p_int_idUsuario)
                            l_gas_documento_ot_detalleGAsto.a_int_id_itemDocumento = l_doc_itemDocumento.a_int_id
                            l_str_mensaje_legalizacion &= l_gas_documento_ot_detalleGAsto.f_strActualizar

                        End If

                    End If
                Next
            Next
        End If
        ' This branch also runs when the expense has no active details, because then no save
        ' produced a message.
        If l_str_mensaje_legalizacion = "" Then
            Dim mensaje_historico As String = "Legalizacion de gasto No " & p_gasto.a_int_numero & "   Exitosa"
            s_crear_historico(l_dtt_documentos_ots, mensaje_historico, p_int_idUsuario, p_str_eid, p_str_uid)
            'registrar el detalle del documento  de todas las ots que tengan reportes de horas contra este detalle de gasto
            l_dtt_documento_ot_detalleGAsto = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("gas_detallegasto_id_gasto=" & p_gasto.a_int_id & " and active =  1  and id_itemdocumento > 0 ) group by ([id_documento.ot]", "[id_documento.ot]", "[id_documento.ot]", p_gasto.f_str_getEid())
            For Each l_dtr_ot As DataRow In l_dtt_documento_ot_detalleGAsto.Rows
                Documento.f_str_guardarDetalleDocumento(l_dtr_ot("id_documento.ot").ToString(), p_str_uid, p_str_eid, p_int_idUsuario, enu_tipoDocumento.ot)
            Next
        End If
        Return l_str_mensaje_legalizacion
    End Function
    'Fecha:17/04/20123
    'Descripcion:- funcion para crear el histórico de las notas
    'Parma: datatable nombrer y oid de ots
    Public Shared Sub s_crear_historico(ByVal p_dtt As DataTable, ByVal p_str_mensaje As String, ByVal p_str_idusuario As String, ByVal p_str_eid As String, ByVal p_str_uid As String)
        ' Adds one status-history record per row of p_dtt, each carrying the given note and the
        ' OT's current state, so writing the note leaves the OT's state as it was. Each row needs
        ' an id_documento.ot column; an empty table writes nothing.
        Dim l_ot As doc_documento_ot
        Dim l_doc_documento_estadoTipoDocumento As doc_documento_estadoTipoDocumento
        For Each l_dtr As DataRow In p_dtt.Rows

            l_ot = New doc_documento_ot(l_dtr("id_documento.ot"), p_str_idusuario)
            l_doc_documento_estadoTipoDocumento = New doc_documento_estadoTipoDocumento(p_str_idusuario)

            l_doc_documento_estadoTipoDocumento.a_int_id_documento = l_dtr("id_documento.ot")
            l_doc_documento_estadoTipoDocumento.a_str_notas = p_str_mensaje
            l_doc_documento_estadoTipoDocumento.a_int_id_estadoTipoDocumento = l_ot.a_int_id_estadoTipoDocumento
            l_doc_documento_estadoTipoDocumento.f_strInsertar(p_str_uid, p_str_eid)
        Next
    End Sub
    ''' <summary>
    ''' fecha:16/04/2014 
    '''Descripcion:1 funcion para legalizar el gasto segun su detalle y registrar el detalle como item en su respectiva ot
    ''' </summary>
    ''' <param name="p_gasto"></param>
    ''' <param name="p_str_uid"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_legalizar(ByVal p_gasto As gas_gasto, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        ' Legalizes by spreading each detail's quantity evenly over the distinct OTs it is linked
        ' to. The share is recorded as executed quantity on an OT item with the detail's catalog;
        ' when the OT has none, a category parent and an item are created. After each link it
        ' re-totals the OT's categories, saves the OT's detail document and points the link at the
        ' item. Returns the concatenated messages, or noDetalleGasto when the expense has no
        ' detail lines.
        Dim l_dtt_gastos, l_dtt_documento_ot_detalleGAsto As DataTable
        Dim l_pry_ItemDocumento As doc_itemDocumento
        Dim l_gas_gasto As gas_detalleGasto
        Dim l_gas_documento_ot_detalleGAsto As gas_documento_ot_detalleGasto
        ' All details of the expense are loaded here, without an active filter.
        l_dtt_gastos = gas_detalleGasto.f_dttgas_detalleGastos("id_gasto= " & p_gasto.a_int_id, "", "id", p_gasto.f_str_getEid())

        ' All links of the expense, ordered by detail; the view below is re-filtered for each
        ' detail instead of querying again.
        l_dtt_documento_ot_detalleGAsto = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("gas_detallegasto_id_gasto=" & p_gasto.a_int_id, "id_detallegasto", "id,id_detallegasto,[id_documento.ot]", p_gasto.f_str_getEid())
        Dim l_dtv_detalleGasto As New DataView(l_dtt_documento_ot_detalleGAsto, "", "", DataViewRowState.CurrentRows)
        Dim l_int_id_itemdocumento_superior As Integer = 0
        l_pry_ItemDocumento = Nothing
        Dim mensaje As String = ""
        ' Ids of items already credited. The list spans all details, so an item reached again
        ' through another link or detail is not credited twice.
        Dim l_arreglo As New ArrayList
        If l_dtt_gastos.Rows.Count > 0 Then
            For Each l_dtr_gasto As DataRow In l_dtt_gastos.Rows
                l_gas_gasto = New gas_detalleGasto(l_dtr_gasto("id"), p_int_idUsuario)
                l_dtv_detalleGasto.RowFilter = "id_detallegasto=" & l_dtr_gasto("id")
                Dim l_dtt_ItemDocumento As DataTable = l_dtv_detalleGasto.ToTable()
                ' The share is divided by distinct OTs, not by link rows: a quantity of 10 linked
                ' to OTs 5, 5 and 7 gives 10 / 2 = 5 per OT.
                Dim l_dbl_cantidad_item As Double = l_gas_gasto.a_dbl_cantidad / l_dtv_detalleGasto.ToTable(True, "id_documento.ot").Rows.Count
                For Each l_dtr_detalleGasto As DataRow In l_dtt_ItemDocumento.Rows
                    'Validamos que no exista el item en la ot 
                    'Si existe se coloca
                    Dim l_itemDocumento As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_dtr_detalleGasto("id_documento.ot") & " and id_catalogo=" & l_gas_gasto.a_int_id_catalogo, "", "id,id_catalogo", p_str_eid)
                    ' An OT item with the detail's catalog already exists; it is credited only the
                    ' first time it is seen.
                    If l_itemDocumento.Rows.Count > 0 Then
                        If l_arreglo.IndexOf(l_itemDocumento.Rows(0)("id")) = -1 Then
                            l_arreglo.Add(l_itemDocumento.Rows(0)("id"))
                            l_pry_ItemDocumento = New doc_itemDocumento(l_itemDocumento.Rows(0)("id"), p_int_idUsuario)
                            l_pry_ItemDocumento.a_dbl_cantidadEjecutado += l_dbl_cantidad_item
                            ' An item without an executed unit value takes its planned unit value,
                            ' or the detail's value when nothing was planned. An item that is
                            ' already priced keeps both its price and its detail text.
                            If l_pry_ItemDocumento.a_dbl_valorUnitarioEjecutado = 0 Then
                                If l_pry_ItemDocumento.a_dbl_valorUnitarioPlaneado = 0 Then
                                    l_pry_ItemDocumento.a_dbl_valorUnitarioEjecutado = l_gas_gasto.a_dbl_valor
                                Else
                                    l_pry_ItemDocumento.a_dbl_valorUnitarioEjecutado = l_pry_ItemDocumento.a_dbl_valorUnitarioPlaneado
                                End If
                                l_pry_ItemDocumento.a_str_detalle = l_gas_gasto.a_str_detalleGasto

                            End If
                            ' Saved with state code CER as the last argument, like the other item
                            ' saves in this legalization.
                            mensaje &= f_str_guardarItemDocumento(l_pry_ItemDocumento, False, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "CER")

                            'Colocamos el valor y cantidad al item superior que contiene el tipo de gasto

                            If l_pry_ItemDocumento.a_int_id_itemdocumento_superior > 0 Then
                                ' The parent item is loaded and saved again through
                                ' f_str_guardarItemDocumento right after its child changed.
                                Dim l_row As New doc_itemDocumento(l_pry_ItemDocumento.a_int_id_itemdocumento_superior, p_int_idUsuario)
                                mensaje &= f_str_guardarItemDocumento(l_row, False, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "")

                            End If

                        Else
                            'si ya encerro en una categoria existente entonces no agrega nada porque ya se colocó
                            l_pry_ItemDocumento = New doc_itemDocumento(l_itemDocumento.Rows(0)("id"), p_int_idUsuario)
                        End If

                    Else
                        ' Looks for a category parent in this OT and reuses its parent id. A match
                        ' is an item that has a parent and whose catalog belongs to an active
                        ' detail linked to the same OT.
                        Dim l_dtt_itemDocumento_ots As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_itemdocumento_superior>0 and id_documento=" & CInt(l_dtr_detalleGasto("id_documento.ot")) & " and  id_catalogo in (select id_catalogo from gas_detallegasto where active=1 and id in ( select  id_detallegasto from [gas_documento.ot_detallegasto]  where active=1 and [id_documento.ot]=" & CInt(l_dtr_detalleGasto("id_documento.ot")) & " ))", "", "id_itemDocumento_superior", p_str_eid)
                        'Validamos si la ot tiene un padre de gsategoria de gastos

                        If l_dtt_itemDocumento_ots.Rows.Count > 0 Then
                            l_pry_ItemDocumento = New doc_itemDocumento(l_dtt_itemDocumento_ots.Rows(0)("id_itemDocumento_superior"), p_int_idUsuario)
                        Else
                            'Si la ot no tiene padre entonces lo creamos 
                            l_pry_ItemDocumento = New doc_itemDocumento(p_int_idUsuario)
                            ' Creates the parent in the OT, named after the expense type, when
                            ' none exists.
                            l_pry_ItemDocumento.a_int_id_documento = l_dtr_detalleGasto("id_documento.ot")

                            Dim l_gasto_Set_tipoGasto As New gas_tipoGasto(p_gasto.a_int_id_tipogasto, p_int_idUsuario)
                            l_pry_ItemDocumento.a_str_itemDocumento = l_gasto_Set_tipoGasto.a_str_tipoGasto
                            mensaje &= f_str_guardarItemDocumento(l_pry_ItemDocumento, False, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "CER")
                        End If
                        ' Whichever parent was found or created becomes the parent of the new
                        ' item.
                        l_int_id_itemdocumento_superior = l_pry_ItemDocumento.a_int_id

                        'Creamos un item y lo colocamos debajo de la categoria de gastos con las siguientes especificaciones
                        l_pry_ItemDocumento = New doc_itemDocumento(p_int_idUsuario)
                        l_pry_ItemDocumento.a_int_id_documento = l_dtr_detalleGasto("id_documento.ot")
                        l_pry_ItemDocumento.a_int_id_itemDocumento_superior = l_int_id_itemdocumento_superior

                        Dim l_set_Catalogo As New cat_catalogo(l_gas_gasto.a_int_id_catalogo, p_int_idUsuario)
                        l_pry_ItemDocumento.a_int_id_catalogo = l_set_Catalogo.a_int_id

                        l_pry_ItemDocumento.a_str_itemDocumento = l_gas_gasto.a_str_detalleGasto
                        ' The new item is priced as executed through f_dbl_cobrar mode 2 and then
                        ' receives the evenly split quantity.
                        l_pry_ItemDocumento.a_dbl_valorUnitarioEjecutado = Documento.f_dbl_cobrar(l_set_Catalogo, l_pry_ItemDocumento, 2, l_gas_gasto.f_str_getUid, l_gas_gasto.f_str_getEid, p_int_idUsuario)

                        l_pry_ItemDocumento.a_dbl_cantidadEjecutado = l_dbl_cantidad_item
                        mensaje &= f_str_guardarItemDocumento(l_pry_ItemDocumento, False, p_str_uid, p_str_eid, p_int_idUsuario, True, p_gasto.a_int_id, "CER")
                        ' Recording the new id keeps a second link to the same OT from crediting
                        ' this item again.
                        l_arreglo.Add(l_pry_ItemDocumento.a_int_id)
                    End If

                    ' Re-totals the executed values of every category parent in this OT after each
                    ' link, so parents include the item just saved.
                    Dim l_dtt_itemdocumento_totales As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_dtr_detalleGasto("id_documento.ot"), "", "", p_str_eid)
                    Dim l_dtv_itemDocumento_totales As New DataView(l_dtt_itemdocumento_totales, "", "", DataViewRowState.CurrentRows)

                    s_totalCategoria(l_dtv_itemDocumento_totales, False, p_int_idUsuario)

                    If Not l_pry_ItemDocumento Is Nothing Then
                        'se coloca el id del item en el documento rep horas

                        l_gas_documento_ot_detalleGAsto = New gas_documento_ot_detalleGasto(l_dtr_detalleGasto("id"), p_int_idUsuario)
                        ' Points the link at the credited item; the OT's detail document is saved
                        ' before the link itself is updated.
                        l_gas_documento_ot_detalleGAsto.a_int_id_itemDocumento = l_pry_ItemDocumento.a_int_id
                        mensaje &= Documento.f_str_guardarDetalleDocumento(l_gas_documento_ot_detalleGAsto.a_int_id_documento_ot, p_str_uid, p_str_eid, p_int_idUsuario, enu_tipoDocumento.ot)
                        mensaje &= l_gas_documento_ot_detalleGAsto.f_strActualizar()


                    End If

                Next
            Next

        Else
            ' Returned instead of an empty string when there is nothing to legalize; since it is
            ' non-empty, f_str_legalizarGasto does not close the expense.
            mensaje = "noDetalleGasto"
        End If

        Return mensaje

    End Function

    ''' <summary>
    ''' fecha:16/04/2014 Completada: NO
    '''Descripcion:1.2 funcion para totalizar el items padre CATEGORI
    ''' </summary>
    ''' <param name="p_dtv"></param>
    ''' <param name="p_bln_planeado"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <remarks></remarks>
    Private Shared Sub s_totalCategoria(ByVal p_dtv As DataView, ByVal p_bln_planeado As Boolean, ByVal p_int_idUsuario As Integer)
        ' For each top-level item (parent id 0) that has children, resets its planned or executed
        ' cost and total, chosen by p_bln_planeado, to the sum of its direct children's stored
        ' values. A parent with children costing 30 and 70 ends with cost 100. Only one level is
        ' summed, and items without children are left untouched.
        Dim l_doc_itemdocumento As doc_itemDocumento
        ' The outer loop walks a snapshot table, so changing RowFilter inside it does not disturb
        ' the iteration; the caller's view is left with the last child filter applied.
        For Each l_dtr As DataRow In p_dtv.ToTable().Rows
            If l_dtr("id_itemDocumento_superior") = 0 Then
                l_doc_itemdocumento = New doc_itemDocumento(l_dtr("id"), p_int_idUsuario)
                p_dtv.RowFilter = "id_itemDocumento_superior=" & l_dtr("id")
                If p_dtv.ToTable().Rows.Count > 0 Then
                    If p_bln_planeado Then
                        l_doc_itemdocumento.a_dbl_costoPlaneado = 0
                        l_doc_itemdocumento.a_dbl_totalPlaneado = 0
                        For Each l_dtr2 As DataRow In p_dtv.ToTable().Rows
                            l_doc_itemdocumento.a_dbl_costoPlaneado += l_dtr2("costoPlaneado")
                            l_doc_itemdocumento.a_dbl_totalPlaneado += l_dtr2("totalPlaneado")

                        Next

                    Else
                        l_doc_itemdocumento.a_dbl_costoEjecutado = 0
                        l_doc_itemdocumento.a_dbl_totalEjecutado = 0
                        For Each l_dtr2 As DataRow In p_dtv.ToTable().Rows
                            l_doc_itemdocumento.a_dbl_costoEjecutado += l_dtr2("costoEjecutado")
                            l_doc_itemdocumento.a_dbl_totalEjecutado += l_dtr2("totalEjecutado")

                        Next


                    End If
                    ' The update result is discarded, so failures here do not reach the callers'
                    ' messages.
                    l_doc_itemdocumento.f_strActualizar()

                End If

            End If


        Next
    End Sub
    ''' <summary>
    ''' fecha:16/04/2014
    '''Descripcion:3 funcion para crear el gasto y su detalle
    ''' </summary>
    ''' <param name="p_dtt_gastos"></param>
    ''' <param name="p_str_detalleGasto"></param>
    ''' <param name="p_dat_fecha"></param>
    ''' <param name="p_str_ots"></param>
    ''' <param name="p_int_idUsuarioActual"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function s_crearGasto(ByRef p_dtt_gastos As DataTable, ByVal p_str_detalleGasto As String, ByVal p_dat_fecha As Date, ByVal p_str_ots As String, ByVal p_int_idUsuarioActual As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String) As Integer

        ' Creates an expense header with type 2 and state NUE, then one detail per row of
        ' p_dtt_gastos; with no rows nothing is inserted. The rows must provide idCatalogo,
        ' cantidad, valor and detalleGasto. Returns the header's id.
        Dim l_gas_gasto As New gas_gasto(p_int_idUsuarioActual)
        Dim l_bln_nuevoGasto As Boolean = False
        If p_dtt_gastos.Rows.Count > 0 Then
            l_gas_gasto.a_str_gasto() = p_str_detalleGasto
            l_gas_gasto.a_dat_fecha_ff() = p_dat_fecha
            l_gas_gasto.a_int_id_tipogasto() = 2
            l_gas_gasto.a_int_id_estadoTipoDocumento = Documento.f_int_estadoDocumento("NUE", enu_tipoDocumento.gas_gasto, p_str_eid)
            l_gas_gasto.a_int_id_usuario_solicitante() = p_int_idUsuarioActual
            l_gas_gasto.a_bol_consignado() = False
            ' The expense number is taken from the id assigned by the insert, so the header is
            ' inserted and then updated a second time.
            l_gas_gasto.f_strInsertar(p_str_uid, p_str_eid)
            l_gas_gasto.a_int_numero = l_gas_gasto.a_int_id
            l_gas_gasto.f_strActualizar()

            For Each l_dr As DataRow In p_dtt_gastos.Rows
                Dim l_int_idCatalogo As Integer = l_dr("idCatalogo")

                ' Every detail gets the same date and OT list; rows with catalog 0, or with a
                ' catalog and date already present, are skipped inside s_crearDetalleGasto.
                s_crearDetalleGasto(l_gas_gasto.a_int_id, l_dr("cantidad"), l_dr("valor"), l_dr("idCatalogo"), p_dat_fecha, p_str_ots, l_dr("detalleGasto"), p_int_idUsuarioActual, p_str_uid, p_str_eid)
            Next
        End If
        Return l_gas_gasto.a_int_id
    End Function
    ''' <summary>
    ''' fecha: 16/04/2014
    '''Descripcion:4 funcion para crear los detallesde un nuevo gasto solo crea un detalle de  genera una cadena 
    ''' </summary>
    ''' <param name="p_int_idGasto"></param>
    ''' <param name="p_int_cantidad"></param>
    ''' <param name="p_int_valor"></param>
    ''' <param name="p_int_idCatalogo"></param>
    ''' <param name="p_dat_fecha"></param>
    ''' <param name="p_str_ots"></param>
    ''' <param name="p_str_detalle"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <param name="p_str_uid"></param>
    ''' <param name="p_str_eid"></param>
    ''' <remarks></remarks>
    Public Shared Sub s_crearDetalleGasto(ByVal p_int_idGasto As Integer, ByVal p_int_cantidad As Double, ByVal p_int_valor As Double, ByVal p_int_idCatalogo As Integer, ByVal p_dat_fecha As Date, ByVal p_str_ots As String, ByVal p_str_detalle As String, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String)
        ' Inserts one detail line unless its catalog is 0 or the expense already has a detail with
        ' the same catalog and date-time. It then links the detail to each OT in p_str_ots and
        ' lets f_str_ajustarGastosOtsReporte create or attach the matching OT items. Messages from
        ' both calls are overwritten and not returned.
        Dim l_catalogo As cat_catalogo
        Dim l_gas_gasto As gas_detalleGasto
        Dim l_str_mensaje As String = ""
        Dim l_bln_nuevo As Boolean
        If p_int_idCatalogo <> 0 Then
            'id_detallegasto 
            l_bln_nuevo = True
            ' The duplicate-check key is the expense, the catalog and the date formatted with its
            ' time by Idae.f_str_fechaBD_hora.
            Dim l_dtt_gastos As DataTable = gas_detalleGasto.f_dttgas_detalleGastos("id_gasto=" & p_int_idGasto & " and fecha_ff =" & Idae.f_str_fechaBD_hora(p_dat_fecha) & "  and id_catalogo=" & p_int_idCatalogo, "", "id", p_str_eid)

            If l_dtt_gastos.Rows.Count > 0 Then l_bln_nuevo = False
            If l_bln_nuevo Then

                l_gas_gasto = New gas_detalleGasto(p_int_idUsuario)

                l_catalogo = New cat_catalogo(p_int_idCatalogo, p_int_idUsuario)
                l_gas_gasto.a_dat_fecha_ff = p_dat_fecha
                l_gas_gasto.a_int_id_catalogo = p_int_idCatalogo
                l_gas_gasto.a_int_id_gasto = p_int_idGasto
                l_gas_gasto.a_dbl_cantidad = p_int_cantidad
                l_gas_gasto.a_dbl_valor = p_int_valor
                l_gas_gasto.a_str_detalleGasto = p_str_detalle
                'Grabamos el detalle del gasto
                l_gas_gasto.f_strInsertar(p_str_uid, p_str_eid)
                Dim l_pr As New doc_itemDocumento(p_int_idUsuario)
                ' p_str_ots is turned into a list of OT ids, and a link row is written per OT for
                ' the new detail id, which exists only after the insert above.
                l_str_mensaje = (New gas_documento_ot_detalleGasto(p_int_idUsuario)).f_str_actualizarXdetalleGasto(Miscelanea.f_intV_crearLista(p_str_ots), l_gas_gasto.a_int_id, p_str_eid, p_str_uid)
                ' The item adjustment is an instance method, so a fresh Gasto is created to call
                ' it, with report id 0.
                l_str_mensaje = (New Gasto).f_str_ajustarGastosOtsReporte(0, l_gas_gasto.a_int_id, l_gas_gasto.a_int_id_gasto, p_int_idUsuario, p_str_eid, p_str_uid)

            End If

        End If
    End Sub

    ''' <summary>
    ''' fecha:16/04/2014
    '''Descripcion:5 funcion que valida si un gasto ya se ha cerrado => totalmente legalizado
    ''' </summary>
    ''' <param name="p_int_idGasto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_bol_gastoEstadoLegalizado(ByVal p_int_idGasto As Integer, ByVal p_int_idUsuario As Integer, ByVal p_eid As String) As Boolean
        ' True when the expense's state id equals the id of the state with code CER and document
        ' type 0; if that state is not found, the comparison is against 0.
        Dim l_gas_gasto As gas_gasto
        l_gas_gasto = New gas_gasto(p_int_idGasto, p_int_idUsuario)
        Dim l_int_idEstadoTipoDoc As Integer = 0
        Dim l_dtt As DataTable
        l_dtt = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("estadoTipoDocumento_codigo='CER' and id_tipoDocumento=0", "", "id", p_eid)
        If l_dtt.Rows.Count > 0 Then l_int_idEstadoTipoDoc = l_dtt.Rows(0)("id")
        If l_gas_gasto.a_int_id_estadoTipoDocumento = l_int_idEstadoTipoDoc Then
            Return True

        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the next expense number: the highest stored numero plus 1 (41 gives 42), or 1 when
    ''' no expense exists.
    ''' </summary>
    Public Shared Function f_int_siguenteGasto(ByVal p_str_eid As String) As Integer
        Dim l_dtt As DataTable
        l_dtt = gas_gasto.f_dttgas_gastos("", "numero desc", "top 1 numero", p_str_eid)
        If l_dtt.Rows.Count > 0 Then
            Return l_dtt.Rows(0)("numero") + 1

        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' devuelve si el gasto tiene detalle para acceder  llenar legalizar
    ''' </summary>
    ''' <param name="p_int_gasto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_bol_tieneDetalleGasto(ByVal p_int_gasto As Integer) As Boolean
        ' True when any detail row exists for the expense, active or not; the query passes an
        ' empty eid.
        Dim l_bol As Boolean = False
        Dim l_dtt As DataTable = gas_detalleGasto.f_dttgas_detalleGastos("id_gasto=" & p_int_gasto, "", "", "")
        If l_dtt.Rows.Count > 0 Then l_bol = True
        l_dtt = Nothing
        Return l_bol
    End Function

    ''' <summary>
    ''' FECHA:24-01-2015
    '''Descripcion:  Funcion para; insertar nueva actividad si el detalle de gastos esta asociado a una ot que no tenga este gasto
    ''' reacomodar las actividades si el documento del timer fue cambiado 
    ''' reacomodar actividades si el gasto es afectado bo prorrateo
    ''' reacomodar actividades si el gasto es afectado bo catalogo 
    ''' </summary>
    ''' <param name="p_int_reporte"></param>
    ''' <param name="p_int_detallegasto"></param>
    ''' <param name="p_int_gasto"></param>
    ''' <param name="p_int_usuario"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_str_uid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function f_str_ajustarGastosOtsReporte(ByVal p_int_reporte As Integer, ByVal p_int_detallegasto As Integer, ByVal p_int_gasto As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        'Implementacion rentabilidad.
        'Programacion detras => Actividad
        'dtt_documento_ot_detalle contiene actividadDetallepor detallegasto
        Dim l_dtt_documento_ot_detalle, l_dtt_detalleDetallegasto, l_dttdocumentotems, l_dtt_doc_itemdocument As DataTable
        ' Keeps OT items in line with one detail line of an expense, in two passes. The first
        ' pass, for each OT linked to the detail, refreshes linked items, attaches links to an OT
        ' item of the same catalog with the quantity added as planned, or creates a planned item.
        ' The second pass gives each parentless linked item of the expense a parent, reusing one
        ' from the same OT or creating one. Returns the concatenated messages.
        Dim l_int_item As Integer

        'Objetos segun finalidad
        Dim l_doc_itemdocumento As doc_itemDocumento
        Dim l_gas_documento_ot_detallegasto As gas_documento_ot_detalleGasto

        'Buscamos todos las actividade=s asociadas a las ots del detalle de gasto.
        Dim l_str_Mensaje As String = ""
        ' All links of the expense's active details; the in-memory Select calls below use it to
        ' check which OT and detail pairs already have a link.
        l_dtt_documento_ot_detalle = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("[id_documento.ot]>0 and id_detallegasto in(select id from gas_detallegasto where active=1 and id_gasto=" & p_int_gasto & ")", "", "", p_str_eid)

        'Obtenemos el detalle de gasto
        l_dtt_detalleDetallegasto = gas_detalleGasto.f_dttgas_detalleGastos("active=1 and  id=" & p_int_detallegasto, "", "", p_str_eid)

        'Obtenemos las ots que son dueñas de la actividades 
        l_dtt_doc_itemdocument = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("[id_documento.ot]>0 and active=1 and id_detallegasto in(" & p_int_detallegasto & ")", "[id_documento.ot]", "distinct [id_documento.ot]as ot ", p_str_eid)

        'Traemos todas la actividades de las ots dueñas que se trajeron anteriormente
        l_dttdocumentotems = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento>0 and active=1 and id_documento in(" & Miscelanea.f_str_campoToComas(l_dtt_doc_itemdocument, "ot", ",") & ")", "", "", p_str_eid)

        'Inicializamos los objetos.
        l_gas_documento_ot_detallegasto = Nothing
        l_doc_itemdocumento = Nothing
        Dim l_doc_itemDocumento_cats As doc_itemDocumento = Nothing

        'Iniciamos el for de arriba-abajo
        For Each drv_detalleDetalleGasto As DataRow In l_dtt_detalleDetallegasto.Rows
            ' Loops over the detail, which has at most one row since it is filtered by id, and
            ' over its distinct OTs.
            For Each drv_ot As DataRow In l_dtt_doc_itemdocument.Rows
                ' A link already exists for this OT and detail pair.
                If l_dtt_documento_ot_detalle.Select("[id_documento.ot]='" & drv_ot("ot") & "' and id_detallegasto='" & drv_detalleDetalleGasto("id") & "'").Length > 0 Then
                    For Each drv As DataRow In l_dtt_documento_ot_detalle.Select("[id_documento.ot]=" & drv_ot("ot") & " and id_detallegasto=" & drv_detalleDetalleGasto("id"))
                        'buscamos si la actividad existe en la tabla de items correspondiente a la ot de la actividad.
                        If l_dttdocumentotems.Select("id_documento=" & drv_ot("ot") & " and id =" & drv("id_itemdocumento")).Length > 0 Then
                            ' The link's item is an active item of this OT, so only its catalog
                            ' and name are refreshed from the detail.
                            l_doc_itemdocumento = New doc_itemDocumento(drv("id_itemdocumento"), p_int_usuario)

                            l_doc_itemdocumento.a_int_id_catalogo = drv_detalleDetalleGasto("id_catalogo")
                            l_doc_itemdocumento.a_str_itemDocumento = drv_detalleDetalleGasto("detallegasto")
                            l_str_Mensaje &= l_doc_itemdocumento.f_strActualizar()
                        Else

                            ' Otherwise an OT item with the same catalog is reused: the link is
                            ' pointed at it and the detail quantity is added to its planned
                            ' quantity.
                            If l_dttdocumentotems.Select("id_documento='" & drv_ot("ot") & "' and id_catalogo ='" & drv_detalleDetalleGasto("id_catalogo") & "'").Length > 0 Then
                                l_gas_documento_ot_detallegasto = New gas_documento_ot_detalleGasto(drv("id"), p_int_usuario)
                                l_gas_documento_ot_detallegasto.a_int_id_itemDocumento = l_dttdocumentotems.Select("id_documento=" & drv_ot("ot") & " and id_catalogo =" & drv_detalleDetalleGasto("id_catalogo"))(0)("id")

                                l_str_Mensaje &= l_gas_documento_ot_detallegasto.f_strActualizar()
                                'Ponermos las cantidades planificadasen planificadas


                                Dim l_doc_itemdocument2 As New doc_itemDocumento(l_gas_documento_ot_detallegasto.a_int_id_itemDocumento, p_int_usuario)
                                l_doc_itemdocument2.a_dbl_cantidadPlaneado += drv_detalleDetalleGasto("cantidad")
                                l_str_Mensaje &= l_doc_itemdocument2.f_strActualizar()
                            Else

                                'Traemos la configuracion de gastos para saber si permite crear actividades por detallegasot
                                Dim l_gas_gasto As New gas_gasto(p_int_gasto, -1)
                                ' Creating a new item from an existing link is allowed only when
                                ' the expense type code is REG; other types leave the link as it
                                ' was.
                                Dim l_gas_tipogasto As New gas_tipoGasto(l_gas_gasto.a_int_id_tipogasto, -1)
                                If l_gas_tipogasto.a_str_tipoGasto_codigo = "REG" Then

                                    'Si el detalle no existe en la ot creamos la actividad
                                    l_doc_itemdocumento = New doc_itemDocumento(p_int_usuario)
                                    l_gas_documento_ot_detallegasto = New gas_documento_ot_detalleGasto(drv("id"), p_int_usuario)
                                    Dim l_cat As New cat_catalogo(drv_detalleDetalleGasto("id_catalogo"), p_int_usuario)
                                    ' The planned unit price comes from the catalog's sales price
                                    ' here, while the no-link branch below uses the detail's
                                    ' value.
                                    l_doc_itemdocumento.a_dbl_valorUnitarioPlaneado = l_cat.a_dbl_precioVenta

                                    l_doc_itemdocumento.a_int_id_documento = drv_ot("ot")
                                    l_doc_itemdocumento.a_int_id_catalogo = drv_detalleDetalleGasto("id_catalogo")
                                    l_doc_itemdocumento.a_str_itemDocumento = drv_detalleDetalleGasto("detallegasto")
                                    l_doc_itemdocumento.a_dbl_cantidadPlaneado = drv_detalleDetalleGasto("cantidad")
                                    l_str_Mensaje &= Documento.f_str_guardarItemDocumento(l_doc_itemdocumento, True, p_str_uid, p_str_eid, p_int_usuario, True, 0, "")
                                    l_gas_documento_ot_detallegasto.a_int_id_itemDocumento = l_doc_itemdocumento.a_int_id
                                    l_gas_documento_ot_detallegasto.a_int_id_detalleGasto = drv_detalleDetalleGasto("id")

                                    l_gas_documento_ot_detallegasto.a_int_id_documento_ot = drv_ot("ot")
                                    l_str_Mensaje &= l_gas_documento_ot_detallegasto.f_strActualizar()
                                End If

                            End If
                        End If
                    Next
                Else

                    ' No link exists for this pair, so a new link row is inserted; it points at an
                    ' existing item of the same catalog when there is one.
                    If l_dttdocumentotems.Select("id_documento='" & drv_ot("ot") & "' and id_catalogo ='" & drv_detalleDetalleGasto("id_catalogo") & "'").Length > 0 Then
                        l_gas_documento_ot_detallegasto = New gas_documento_ot_detalleGasto(p_int_usuario)
                        l_gas_documento_ot_detallegasto.a_int_id_itemDocumento = l_dttdocumentotems.Select("id_documento='" & drv_ot("ot") & "' and id_catalogo ='" & drv_detalleDetalleGasto("id_catalogo") & "'")(0)("id")
                        l_gas_documento_ot_detallegasto.a_int_id_detalleGasto = drv_detalleDetalleGasto("id")

                        l_gas_documento_ot_detallegasto.a_int_id_documento_ot = drv_ot("ot")
                        l_str_Mensaje &= l_gas_documento_ot_detallegasto.f_strInsertar(p_str_uid, p_str_eid)


                    Else

                        ' Otherwise a planned item is created from the detail, and a link is
                        ' inserted for it.
                        l_doc_itemdocumento = New doc_itemDocumento(p_int_usuario)
                        l_gas_documento_ot_detallegasto = New gas_documento_ot_detalleGasto(p_int_usuario)

                        l_doc_itemdocumento.a_dbl_valorUnitarioPlaneado = drv_detalleDetalleGasto("valor")
                        l_doc_itemdocumento.a_int_id_documento = drv_ot("ot")
                        l_doc_itemdocumento.a_int_id_catalogo = drv_detalleDetalleGasto("id_catalogo")
                        l_doc_itemdocumento.a_str_itemDocumento = drv_detalleDetalleGasto("detallegasto")
                        l_doc_itemdocumento.a_dbl_cantidadPlaneado = drv_detalleDetalleGasto("cantidad")
                        l_str_Mensaje &= Documento.f_str_guardarItemDocumento(l_doc_itemdocumento, True, p_str_uid, p_str_eid, p_int_usuario, True, 0, "")
                        l_gas_documento_ot_detallegasto.a_int_id_itemDocumento = l_doc_itemdocumento.a_int_id
                        l_gas_documento_ot_detallegasto.a_int_id_detalleGasto = drv_detalleDetalleGasto("id")


                        l_gas_documento_ot_detallegasto.a_int_id_documento_ot = drv_ot("ot")
                        l_str_Mensaje &= l_gas_documento_ot_detallegasto.f_strInsertar(p_str_uid, p_str_eid)
                    End If

                End If

                ' Reloads the OT items after each OT so the next iteration sees items created in
                ' this one.
                l_dttdocumentotems = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento>0 and active=1 and id_documento in(" & Miscelanea.f_str_campoToComas(l_dtt_doc_itemdocument, "ot", ",") & ")", "", "", p_str_eid)

            Next
        Next

        'Buscamos Todas las actividades que no tengan item de arriba hacia abajo
        l_dtt_documento_ot_detalle = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos(" id_itemdocumento in (select id from doc_itemdocumento where active=1) and id_itemdocumento>0  and active= 1 and [id_documento.ot]>0 and active=1 and id_detallegasto in(select id from gas_detallegasto where active=1 and id_gasto=" & p_int_gasto & ")", "", "[id_documento.ot] as id_ot ,id_itemdocumento,doc_itemdocumento_id_itemdocumento as id_itempadre", p_str_eid)
        ' id_itempadre is the parent id of each link's item as loaded. The updates below do not
        ' refresh this table, so parentless rows stay parentless in memory.
        l_dtt_documento_ot_detalle.DefaultView.RowFilter = "id_itempadre=0"
        l_int_item = 0
        ' Accumulates "id_ot not in" clauses so an OT handled on an earlier row is excluded from
        ' later filters.
        Dim l_whereBeforePadree As String = " and 1=1"
        Dim l_arr_id_ot As New ArrayList
        ' Iterates a snapshot of the parentless rows. Several rows of the same OT can appear, and
        ' for every row after the first the exclusion makes the filters below return no rows.
        For Each l_dr As DataRow In l_dtt_documento_ot_detalle.DefaultView.ToTable().Rows
            l_dtt_documento_ot_detalle.DefaultView.RowFilter = "id_itempadre>0 and id_ot ='" & l_dr("id_ot") & "' " & l_whereBeforePadree
            l_int_item = 0
            'Validamos si existe actividad debajo de donde vaya a ir
            If l_dtt_documento_ot_detalle.DefaultView.ToTable().Rows.Count > 0 Then
                'Se asocia detalledetalleout a la actividad superior

                l_int_item = l_dtt_documento_ot_detalle.DefaultView.ToTable().Rows(0)("id_itempadre")

                ' An item of this OT that already has a parent supplies that parent for all
                ' parentless items of the OT.
                l_dtt_documento_ot_detalle.DefaultView.RowFilter = "id_itempadre=0 and id_ot ='" & l_dr("id_ot") & "' " & l_whereBeforePadree
                For Each drvDeta As DataRow In l_dtt_documento_ot_detalle.DefaultView.ToTable().Rows

                    l_doc_itemdocumento = New doc_itemDocumento(drvDeta("id_itemdocumento"), p_int_usuario)

                    l_doc_itemdocumento.a_int_id_itemDocumento_superior = l_int_item
                    l_doc_itemdocumento.f_strActualizar()
                Next

            Else
                'Si no tiene actividad entonces se le crea una

                l_dtt_doc_itemdocument = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and  id_itemdocumento_superior>0 and id_documento=" & CInt(l_dr("id_ot")) & " and  id_catalogo in (select id_catalogo from gas_detallegasto where active=1 and id in ( select  id_detallegasto from [gas_documento.ot_detallegasto]  where active=1 and [id_documento.ot]=" & CInt(l_dr("id_ot")) & " ))", "", "id_itemDocumento_superior", p_str_eid)

                ' Without such a sibling, a category parent is looked up the same way as in
                ' f_str_legalizar; failing that, a parent named with the relaciongastos resource
                ' text is inserted into the OT.
                If l_dtt_doc_itemdocument.Rows.Count > 0 Then
                    l_int_item = l_dtt_doc_itemdocument.Rows(0)("id_itemdocumento_superior")
                Else

                    l_doc_itemdocumento = New doc_itemDocumento(p_int_usuario)
                    l_doc_itemdocumento.a_str_itemDocumento = Aplicacion.f_str_textoRecurso("res_etiquetas_gas", "relaciongastos")
                    l_doc_itemdocumento.a_int_id_documento = l_dr("id_ot")
                    l_doc_itemdocumento.f_strInsertar(p_str_uid, p_str_eid)
                    l_int_item = l_doc_itemdocumento.a_int_id
                End If

                ' Assigns the chosen parent to each parentless item of this OT.
                l_dtt_documento_ot_detalle.DefaultView.RowFilter = "id_itempadre=0 and id_ot ='" & l_dr("id_ot") & "' " & l_whereBeforePadree
                For Each drvDeta As DataRow In l_dtt_documento_ot_detalle.DefaultView.ToTable().Rows

                    l_doc_itemdocumento = New doc_itemDocumento(drvDeta("id_itemdocumento"), p_int_usuario)

                    l_doc_itemdocumento.a_int_id_itemDocumento_superior = l_int_item
                    l_doc_itemdocumento.f_strActualizar()
                Next

            End If
            l_whereBeforePadree &= " and id_ot not in ('" & l_dr("id_ot") & "') "
        Next
        Return l_str_Mensaje
    End Function


End Class
