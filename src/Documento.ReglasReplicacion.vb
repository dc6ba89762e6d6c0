' Copies quotation conditions and document attributes from an origin document to a destination,
' reads document-flow rules to pick a replication mode or a resulting state, and prepares item
' tables for pre-settlement. Both copy routines load each origin row by id, point it at the
' destination id and insert it, gathering all error text into one exception thrown after the loop.
' The three flow lookups share one query: rules for the exact origin state or for the wildcard
' state 0, where an exact match wins. s_preliquidarTempario rewrites items whose template bills
' everything and relies on bln_quitarHijosPreliquidacion to strip their descendants from the same
' table.
Imports capaDatos.samm_datos
Imports sellario.Keys

Partial Public Class Documento
''' <summary>
''' Every condition is attempted even after a failed insert, because errors are only concatenated
''' here and raised once at the end. The destination must already have its id, since each copy takes
''' p_obj_documentoDestino.a_int_id as its quotation id.
''' </summary>
Private Shared Sub s_replicarCondicionesCotizacion(ByVal p_obj_documentoDestino As capadatos.samm_datos.doc_documento, ByVal p_obj_documentoOrigen As capadatos.samm_datos.doc_documento, ByVal p_int_replicarItems As enu_replicarItems, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer)
    Dim dtt_condicion As DataTable = Nothing
    Dim str_error As String = ""
    ' Unless both documents are quotations, nothing is copied and no error is raised. Plain And
    ' evaluates both type checks.
    If Not (p_obj_documentoOrigen.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion And p_obj_documentoDestino.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion) Then Exit Sub
    dtt_condicion = doc_documento_cotizacion_condicion.f_dttdoc_documento_cotizacion_condiciones("[id_documento.cotizacion]=" & p_obj_documentoOrigen.a_int_id, "1", "id", p_str_eid)
    If Not dtt_condicion Is Nothing Then
        For Each row As DataRow In dtt_condicion.Rows
            ' Loading the condition by id and inserting it with only the quotation id changed
            ' produces a new copy attached to the destination.
            Dim Condicion As New doc_documento_cotizacion_condicion(CInt(row("id")), p_int_idUsuario)
            Condicion.a_int_id_documento_cotizacion = p_obj_documentoDestino.a_int_id
            str_error &= Condicion.f_strInsertar(p_str_uid, p_str_eid, Nothing)
        Next
    End If
    If str_error <> "" Then
        Throw New Exception("problema al replicar condiciones: " & str_error)
    End If
End Sub
''' <summary>
''' Applies the same load, re-point and insert pattern as the conditions copy, but to the origin's
''' attributes. It has no document-type check, so it runs for any pair of documents.
''' </summary>
Private Shared Sub s_replicarDocumentoAtributos(ByVal p_obj_documentoDestino As capadatos.samm_datos.doc_documento, ByVal p_obj_documentoOrigen As capadatos.samm_datos.doc_documento, ByVal p_int_replicarItems As enu_replicarItems, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer)
    Dim documentoAtributos As DataTable = capadatos.samm_datos.doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento=" & p_obj_documentoOrigen.a_int_id, "1", "id", p_str_eid)
    Dim str_error As String = ""
    For Each row As DataRow In documentoAtributos.Rows
        Dim at As New doc_documentoAtributo(CInt(row("id")), p_int_idUsuario)
        at.a_int_id_documento = p_obj_documentoDestino.a_int_id
        str_error &= at.f_strInsertar(p_str_uid, p_str_eid, Nothing)
    Next
    If str_error <> "" Then
        Throw New Exception("problema al replicar atributos: " & str_error)
    End If
End Sub
''' <summary>
''' Destination subtypes arrive as a comma-separated id list that is spliced into IN(...). Example:
''' with origin state 4 and rules for states 0 and 4, the state-4 rule's replicarItems is returned.
''' With only a state-0 rule, that rule is used. With no rule, the result is sinConfiguracion.
''' </summary>
Public Shared Function f_int_validaReplicarItemsEnFlujoDocumento(ByVal p_int_idSubtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_str_idSubtipoDestino As String, ByVal p_str_eidFlujo As String) As enu_replicarItems
    Dim dtt_flujoDocumento As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("(id_estadoTipoDocumento_origen=" & p_int_estadoOrigen & " or id_estadoTipoDocumento_origen=0) and id_subtipoDocumento_origen=" & p_int_idSubtipoOrigen & " and id_subtipoDocumento_destino in(" & p_str_idSubtipoDestino & ")", "", "id_estadoTipoDocumento_origen,replicarItems", p_str_eidFlujo)
    If dtt_flujoDocumento.Rows.Count > 0 Then
        For Each row As DataRow In dtt_flujoDocumento.Rows
            If CInt(row("id_estadoTipoDocumento_origen")) = p_int_estadoOrigen Then
                ' An exact state match returns at once, ahead of any wildcard rule.
                Return row("replicarItems")
            End If
        Next
        ' This is reached only when every returned rule is a wildcard (state 0). The first row the
        ' query returns then decides.
        Return dtt_flujoDocumento.Rows(0)("replicarItems")
    Else
        Return enu_replicarItems.sinConfiguracion
    End If
End Function
''' <summary>
''' Uses the same rule selection as f_int_validaReplicarItemsEnFlujoDocumento, but reads
''' replicarItemsActividades for replicating activity items.
''' </summary>
Public Shared Function f_int_validaReplicarItemsActividadesEnFlujoDocumento(ByVal p_int_idSubtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_str_idSubtipoDestino As String, ByVal p_str_eidFlujo As String) As enu_replicarItems
    Dim dtt_flujoDocumento As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("(id_estadoTipoDocumento_origen=" & p_int_estadoOrigen & " or id_estadoTipoDocumento_origen=0) and id_subtipoDocumento_origen=" & p_int_idSubtipoOrigen & " and id_subtipoDocumento_destino in(" & p_str_idSubtipoDestino & ")", "", "id_estadoTipoDocumento_origen,replicarItemsActividades", p_str_eidFlujo)
    If dtt_flujoDocumento.Rows.Count > 0 Then
        For Each row As DataRow In dtt_flujoDocumento.Rows
            If CInt(row("id_estadoTipoDocumento_origen")) = p_int_estadoOrigen Then
                Return row("replicarItemsActividades")
            End If
        Next
        Return dtt_flujoDocumento.Rows(0)("replicarItemsActividades")
    Else
        Return enu_replicarItems.sinConfiguracion
    End If
End Function
''' <summary>
''' Takes a single destination subtype rather than a list and returns the rule's resulting state.
''' Exact origin-state rules win over state-0 rules, and 0 is returned when no rule exists.
''' </summary>
Public Shared Function f_int_estadoDestinoEnFlujoDocumento(ByVal p_int_idSubtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_int_idSubtipoDestino As Integer, ByVal p_str_eidFlujo As String) As Integer
    Dim dtt_flujoDocumento As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("(id_estadoTipoDocumento_origen=" & p_int_estadoOrigen & " or id_estadoTipoDocumento_origen=0) and id_subtipoDocumento_origen=" & p_int_idSubtipoOrigen & " and id_subtipoDocumento_destino=" & p_int_idSubtipoDestino, "", "id_estadoTipoDocumento_origen,id_estadoTipoDocumento_resultado", p_str_eidFlujo)
    If dtt_flujoDocumento.Rows.Count > 0 Then
        For Each row As DataRow In dtt_flujoDocumento.Rows
            If CInt(row("id_estadoTipoDocumento_origen")) = p_int_estadoOrigen Then
                Return CInt(row("id_estadoTipoDocumento_resultado"))
            End If
        Next
        Return CInt(dtt_flujoDocumento.Rows(0)("id_estadoTipoDocumento_resultado"))
    Else
        Return 0
    End If
End Function
''' <summary>
''' True only when the document is a quotation, its parent is a work order, its subtype is a
''' pre-settlement subtype, and that subtype equals the one configured for the parent's subtype.
''' AndAlso skips the configuration lookup when the subtype is not pre-settlement.
''' </summary>
Private Shared Function f_bol_preliquidacionParaOT(p_obj_documento As capadatos.samm_datos.doc_documento, ByVal p_obj_documento_padre As capadatos.samm_datos.doc_documento, ByRef p_tipoPreliquidacion As enu_tipoPreliquidacion, ByVal p_str_eid As String) As Boolean
    If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion And p_obj_documento_padre.a_int_id_tipodocumento = enu_tipoDocumento.ot Then
        If f_bol_esPreliquidacion(New capadatos.samm_datos.doc_subtipoDocumento(p_obj_documento.a_int_id_subtipoDocumento, -1), p_str_eid) AndAlso p_obj_documento.a_int_id_subtipoDocumento = f_int_tipoPreliquidacion(p_obj_documento_padre.a_int_id_subtipoDocumento, p_tipoPreliquidacion, p_str_eid) Then
            Return True
        End If
    End If
    Return False
End Function
''' <summary>
''' Loads every 'ots' module setting once and narrows it per case with RowFilter on the setting
''' name. A positive valor is returned as the subtype, and a valor of 0 or less falls back to
''' enu_subTipoDocumento.preliquidacion. Example: valor 12 gives 12, and valor 0 gives
''' preliquidacion. A missing setting gives 5, and any other preliquidation type gives 0.
''' </summary>
Public Overloads Shared Function f_int_tipoPreliquidacion(ByVal p_tipoPre As enu_tipoPreliquidacion, ByVal p_str_eid_config As String) As Integer
    Dim dvw_config As New DataView(gen_config.f_dttgen_configes("modulo = 'ots'", "eid", "config, valor", p_str_eid_config), "", "", System.Data.DataViewRowState.CurrentRows)
    Select Case p_tipoPre
        Case enu_tipoPreliquidacion.subITotalCliente
            dvw_config.RowFilter = "config='" & enu_config.subtipoPreliquidacionCliente.ToString & "'"
            If dvw_config.ToTable.Rows.Count > 0 Then
                ' IIf evaluates both branches before choosing, so valor is read and converted even
                ' when the fallback is returned.
                Return CInt(IIf(CInt(dvw_config.ToTable.Rows(0).Item("valor")) > 0, dvw_config.ToTable.Rows(0).Item("valor"), enu_subTipoDocumento.preliquidacion))
            End If
            Return 5
        Case enu_tipoPreliquidacion.subITotalDistribuidor
            dvw_config.RowFilter = "config='" & enu_config.subtipoPreliquidacionDistribuidor.ToString & "'"
            If dvw_config.ToTable.Rows.Count > 0 Then
                Return CInt(IIf(CInt(dvw_config.ToTable.Rows(0).Item("valor")) > 0, dvw_config.ToTable.Rows(0).Item("valor"), enu_subTipoDocumento.preliquidacion))
            End If
            Return 5
        Case enu_tipoPreliquidacion.subITotalFabricante
            dvw_config.RowFilter = "config='" & enu_config.subtipoPreliquidacionFabricante.ToString & "'"
            If dvw_config.ToTable.Rows.Count > 0 Then
                Return CInt(IIf(CInt(dvw_config.ToTable.Rows(0).Item("valor")) > 0, dvw_config.ToTable.Rows(0).Item("valor"), enu_subTipoDocumento.preliquidacion))
            End If
            Return 5
    End Select
    Return 0
End Function
''' <summary>
''' Writes the header's client, distributor and maker percentages into every item through
''' f_strActualizar. It collects update errors and throws them together after all rows are tried.
''' </summary>
Private Shared Sub s_redistribuirItems(ByRef p_dttitems As DataTable, ByVal p_obj_OT As capadatos.samm_datos.doc_documento_ot, ByVal p_int_idUsuario As Integer)
    Dim obj_itemdocOT As doc_itemDocumento
    Dim str_error As String = ""
    If p_obj_OT.a_bol_distribuyeCentros Then
        ' When no row has a catalog, the three divisions below give Infinity or NaN. These values
        ' are never written, because the loop skips every row when int_numRows is 0.
        Dim int_numRows As Integer = p_dttitems.Select("id_catalogo>0").Length
        ' The header percentage is split evenly over the rows with a catalog, then divided by
        ' each item's planned quantity. For example, a client percentage of 30 over 3 catalog
        ' rows gives 10, and a quantity of 2 gives 5. The loop writes to every row with a nonzero
        ' planned quantity, including rows without a catalog, when any catalog row exists.
        Dim dbl_precioPreventa As Double = p_obj_OT.a_dbl_porcentajeCliente / int_numRows
        Dim dbl_precioCliente As Double = p_obj_OT.a_dbl_porcentajeDistribuidor / int_numRows
        Dim dbl_precioProveedor As Double = p_obj_OT.a_dbl_porcentajeFabricante / int_numRows
        For Each row As DataRow In p_dttitems.Rows
            obj_itemdocOT = New doc_itemDocumento(CInt(row.Item("id")), p_int_idUsuario)
            If int_numRows = 0 OrElse obj_itemdocOT.a_dbl_cantidadPlaneado = 0 Then Continue For
            obj_itemdocOT.a_dbl_porcentajeCliente = dbl_precioPreventa / obj_itemdocOT.a_dbl_cantidadPlaneado
            obj_itemdocOT.a_dbl_porcentajeDistribuidor = dbl_precioCliente / obj_itemdocOT.a_dbl_cantidadPlaneado
            obj_itemdocOT.a_dbl_porcentajeFabricante = dbl_precioProveedor / obj_itemdocOT.a_dbl_cantidadPlaneado
            str_error &= obj_itemdocOT.f_strActualizar(Nothing)
        Next
    Else
        ' Without center distribution, each item receives the header percentages unchanged,
        ' whatever its quantity or catalog.
        For Each row As DataRow In p_dttitems.Rows
            obj_itemdocOT = New doc_itemDocumento(CInt(row.Item("id")), p_int_idUsuario)
            obj_itemdocOT.a_dbl_porcentajeCliente = p_obj_OT.a_dbl_porcentajeCliente
            obj_itemdocOT.a_dbl_porcentajeDistribuidor = p_obj_OT.a_dbl_porcentajeDistribuidor
            obj_itemdocOT.a_dbl_porcentajeFabricante = p_obj_OT.a_dbl_porcentajeFabricante
            str_error &= obj_itemdocOT.f_strActualizar(Nothing)
        Next
    End If
    If str_error <> "" Then
        Throw New Exception("problema al redistribuir items: " & str_error)
    End If
End Sub
''' <summary>
''' Changes only the table passed in, not the database. Empty or missing input leaves it untouched.
''' </summary>
Private Shared Sub s_preliquidarTempario(ByRef p_dtt_items As DataTable)
    If p_dtt_items Is Nothing OrElse p_dtt_items.Rows Is Nothing OrElse p_dtt_items.Rows.Count = 0 Then Exit Sub
    Dim dtt_id_items As DataTable

    'Creo nueva tabla con la estructura de items para copiar información (se copia la informacion que irá con los items preliquidable mas no tempario).
    Dim dtt_items As New DataTable
    For Each col As DataColumn In p_dtt_items.Columns
        dtt_items.Columns.Add(col.ColumnName)
    Next
    'Agrego datos a la nueva tabla
    For Each row As DataRow In p_dtt_items.Rows
        dtt_items.Rows.Add(dtt_items.NewRow)
        For Each col As DataColumn In p_dtt_items.Columns
            dtt_items.Rows(dtt_items.Rows.Count - 1).Item(col.ColumnName) = row.Item(col.ColumnName)
        Next
    Next
    Dim catalogo_tempario As cat_catalogo_tempario = Nothing
    Dim bln_facturaTodo As Boolean = False
    ' Reads the template assigned to each active item in the table, aliased to id_item and
    ' id_tempario for the loop below.
    dtt_id_items = doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("active=1 and id_itemdocumento in (-1," & Miscelanea.f_str_campoToComas(p_dtt_items, "id", ",") & ")", "", "id_itemdocumento as id_item,[id_catalogo.tempario] as id_tempario", "")
    For Each row As DataRow In dtt_id_items.Rows
        ' The Select check skips items that an earlier bln_quitarHijosPreliquidacion call in this
        ' loop has already removed from the table.
        If row.Item("id_tempario") > 0 And p_dtt_items.Select("id=" & row.Item("id_item")).Length > 0 Then 'solo si tiene tempario asignado
            catalogo_tempario = New cat_catalogo_tempario(CInt(row.Item("id_tempario")), 0)
            If catalogo_tempario.a_bol_facturaTodo Then
                bln_facturaTodo = True
                ' Passing False keeps the billed item itself and strips only its eligible
                ' descendants.
                bln_quitarHijosPreliquidacion(CInt(row.Item("id_item")), p_dtt_items, False)
                'se actualizan datos de tempario para que se facture
                p_dtt_items.Rows(p_dtt_items.Rows.IndexOf(p_dtt_items.Select("id=" & row.Item("id_item"))(0))).Item("id_catalogo") = row.Item("id_tempario")
                p_dtt_items.Rows(p_dtt_items.Rows.IndexOf(p_dtt_items.Select("id=" & row.Item("id_item"))(0))).Item("precio") = DirectCast(catalogo_tempario, cat_catalogo).a_dbl_precioVenta
                p_dtt_items.Rows(p_dtt_items.Rows.IndexOf(p_dtt_items.Select("id=" & row.Item("id_item"))(0))).Item("porciva") = New gen_impuesto(DirectCast(catalogo_tempario, cat_catalogo).a_int_id_impuesto, -1).a_dbl_valor
            End If
        End If
    Next
    ' Any item whose parent row now has a catalog is detached to top level by setting id_superior
    ' to 0. Every referenced parent must still be in the table, since Select(...)(0) throws when
    ' nothing matches.
    For Each item_row As DataRow In p_dtt_items.Rows
        If item_row.Item("id_superior") > 0 Then
            Dim item_superior_row As DataRow = p_dtt_items.Rows(p_dtt_items.Rows.IndexOf(p_dtt_items.Select("id=" & item_row.Item("id_superior"))(0)))
            If item_superior_row.Item("id_catalogo") > 0 Then
                item_row.Item("id_superior") = 0
            End If
        End If
    Next
    ' When any tempario bills everything, the ByRef table is replaced, so the caller ends up
    ' with only the rows that have id_catalogo > 0.
    If bln_facturaTodo Then p_dtt_items = New System.Data.DataView(p_dtt_items, "id_catalogo>0  ", "", System.Data.DataViewRowState.CurrentRows).ToTable
End Sub
''' <summary>
''' Children are read from the database, not from the table, and handled depth-first before their
''' parent. An item is removed only when all its children were removed. Example: an item has child B
''' with no catalog and no children, and child C with a catalog that does not consolidate. B is
''' removed and C is kept, so cont is 1 of 2 and the item stays. Returns True only when this item's
''' row was actually removed.
''' </summary>
Private Shared Function bln_quitarHijosPreliquidacion(ByVal t_int_idItem As Integer, ByRef p_dtt_estructura As DataTable, ByVal p_bln_eliminaItemActual As Boolean) As Boolean
    Dim dtt_hijos As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_itemdocumento_superior=" & t_int_idItem, "", "id,id_catalogo", "")
    Dim cont As Integer = 0
    For Each row As DataRow In dtt_hijos.Rows
        If bln_quitarHijosPreliquidacion(CInt(row.Item("id")), p_dtt_estructura, True) Then cont += 1
    Next
    ' A leaf has no children, so cont 0 equals 0 and it is always checked for removal.
    If cont = dtt_hijos.Rows.Count Then
        ' The catalog id comes from the stored item, and a_int_id > 0 is taken to mean the item
        ' has a catalog.
        Dim obj_catalogo As New cat_catalogo(New doc_itemDocumento(t_int_idItem, 0).a_int_id_catalogo, 0)
        If obj_catalogo.a_int_id > 0 Then
            ' An item with a catalog is removed only below the top call, and only if its
            ' catalog consolidates at pre-settlement.
            If p_bln_eliminaItemActual AndAlso f_bln_consolidarAlPreliquidar(obj_catalogo) Then
                ' An item that is not in the table returns False, which also keeps its parent in
                ' place.
                If p_dtt_estructura.Select("id=" & t_int_idItem).Length > 0 Then
                    p_dtt_estructura.Rows.RemoveAt(p_dtt_estructura.Rows.IndexOf(p_dtt_estructura.Select("id=" & t_int_idItem)(0)))
                    p_dtt_estructura.AcceptChanges()
                    Return True
                End If
            End If
        Else
            ' An item without a catalog is removed below the top call regardless of any
            ' consolidation setting.
            If p_bln_eliminaItemActual Then
                If p_dtt_estructura.Select("id=" & t_int_idItem).Length > 0 Then
                    p_dtt_estructura.Rows.RemoveAt(p_dtt_estructura.Rows.IndexOf(p_dtt_estructura.Select("id=" & t_int_idItem)(0)))
                    p_dtt_estructura.AcceptChanges()
                    Return True
                End If
            End If
        End If
    End If
    Return False
End Function
End Class
