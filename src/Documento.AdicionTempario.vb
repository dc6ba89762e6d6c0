' Builds and maintains the item trees of documents. It expands a tempario catalog into nested
' items grouped by system and subtype, with derived quantities and prorated prices. It copies
' linked items into a new document while remapping parent links, and adds executed quantities up
' chains of linked items. It also answers status questions about document hierarchies. Data
' arrives as DataTables from the data layer's static query helpers, which take SQL filter text,
' and every item is persisted through an overload of f_str_guardarItemDocumento whose returned
' text is concatenated; an empty string is what lets the tempario expansion go on.
Imports System.Web
Imports Newtonsoft.Json
Imports capadatos.samm_datos
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient

Partial Public Class Documento

    ''' <summary>
    ''' For each row's item, walks up the chain of items it points to through
    ''' a_int_id_itemDocumento, adding the item's executed quantity to every item on that chain and
    ''' saving each one.
    ''' </summary>
    Private Function f_str_actualizarItemsDocumentoPadres(p_dtt_items As DataTable, p_eid As String, p_uid As String, p_int_idUsuario As Integer) As String
        Dim l_str_resultado As String = ""
        Dim l_obj_nuevoItem As doc_itemDocumento
        Dim l_obj_itemPadre As doc_itemDocumento
        Dim l_dbl_incremento As Double
        For Each dr As DataRow In p_dtt_items.Rows
            l_obj_nuevoItem = New doc_itemDocumento(CInt(dr("id")), p_int_idUsuario)
            ' The increment is fixed per row and is not re-read from ancestors. For example, an
            ' item with 5 executed that links to B (10) which links to C (7) leaves B at 15 and C
            ' at 12.
            l_dbl_incremento = l_obj_nuevoItem.a_dbl_cantidadEjecutado
            ' The loop ends when the current item has no link (0 or negative).
            Do While l_obj_nuevoItem.a_int_id_itemDocumento > 0
                l_obj_itemPadre = New doc_itemDocumento(l_obj_nuevoItem.a_int_id_itemDocumento, p_int_idUsuario)
                With l_obj_itemPadre
                    .a_dbl_cantidadEjecutado += l_dbl_incremento
                End With

                l_str_resultado &= f_str_guardarItemDocumento(l_obj_itemPadre, False, p_uid, p_eid, p_int_idUsuario, True, 0, "")
                ' The parent is read again after saving. The next step adds the same increment
                ' and follows the parent's own link.
                l_obj_nuevoItem = New doc_itemDocumento(l_obj_itemPadre.a_int_id, p_int_idUsuario)
                ' The parent has already been incremented and saved at this point. Clearing the
                ' link stops the climb at the first ancestor whose document is a workspace, so
                ' items above it are never touched.
                If New doc_documento(l_obj_nuevoItem.a_int_id_documento, p_int_idUsuario).a_int_id_tipodocumento = enu_doc_tipoDoc.espacio_trabajo Then
                    l_obj_nuevoItem.a_int_id_itemDocumento = 0
                End If
            Loop

        Next
        Return l_str_resultado

    End Function


    ''' <summary>
    ''' Copies into the destination document those items of the origin document that are referenced
    ''' by active items of the previous origin document, rebuilding their parent-child links among
    ''' the copies.
    ''' </summary>
    Private Function f_str_crearItemsDelNuevoDocumento(p_int_idDocumentoAnteriorOrigen As Integer, p_int_idDocumentoOrigen As Integer, p_int_idDocumentoDestino As Integer, p_int_idTipoDocumento As Integer, p_uid As String, p_eid As String, p_int_idUsuario As Integer) As String

        ' The subquery picks origin items whose id appears as id_itemDocumento of an active,
        ' linked item in the previous document. Rows come sorted by their superior id, and only
        ' the id and superior id columns are read.
        Dim l_dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("(id in (select id_itemDocumento from doc_itemDocumento where id_documento=" & p_int_idDocumentoAnteriorOrigen & " and id_itemDocumento>0 and active=1)) and (id_documento=" & p_int_idDocumentoOrigen & ")", "id_itemDocumento_superior", "id,id_itemDocumento_superior", p_eid)
        Dim l_arr_agregados As New ArrayList
        Dim l_obj_itemOriginal As doc_itemDocumento
        Dim l_int_idNuevoSuperior As Integer
        For Each dr As DataRow In l_dtt_items.Rows
            ' Maps the original superior id to the id of its copy. A parent not copied earlier in
            ' this loop, or not selected at all, yields 0.
            l_int_idNuevoSuperior = f_int_superior(CInt(dr("id_itemDocumento_superior")), l_arr_agregados)
            l_obj_itemOriginal = New doc_itemDocumento(CInt(dr("id")), p_int_idUsuario)
            ' The copy keeps a link back to the item it was copied from.
            l_obj_itemOriginal.a_int_id_itemDocumento = l_obj_itemOriginal.a_int_id
            l_obj_itemOriginal.a_int_id_itemDocumento_superior = l_int_idNuevoSuperior
            l_obj_itemOriginal.a_int_id_documento = p_int_idDocumentoDestino
            ' The id is reset to 0 before saving; the id read back after the save is the copy's id
            ' used in the mapping below.
            l_obj_itemOriginal.a_int_id = 0
            f_str_guardarItemDocumento(l_obj_itemOriginal, p_int_idTipoDocumento, False, Nothing, p_uid, p_eid, p_int_idUsuario, True, -1, 0, "")
            ' Mapping entries have the form "oldId@newId", for example "15@230".
            l_arr_agregados.Add(dr("id").ToString & "@" & l_obj_itemOriginal.a_int_id)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Linear search over "oldId@newId" entries. For 15 with an entry "15@230" it returns 230; with
    ''' no match it returns 0. A malformed entry would make CInt throw.
    ''' </summary>
    Private Function f_int_superior(p_int_idSuperior As Integer, p_agregados As ArrayList) As Integer
        Dim l_str_valor As String = ""
        For Each l_str_valor In p_agregados
            If CInt(l_str_valor.Split("@"c)(0)) = p_int_idSuperior Then
                Return CInt(l_str_valor.Split("@"c)(1))
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Selects only the document's items whose catalog subtype is active and belongs to a catalog
    ''' type flagged as affecting inventory, then hands them to f_str_actualizarItemsPadre with the
    ''' chosen update mode.
    ''' </summary>
    Public Function f_str_actualizarDocumentosDespuesDePreguntar(p_int_idDocumento As Integer, p_uid As String, p_eid As String, p_int_idUsuario As Integer, p_str_eidConfig As String, p_str_eidEstados As String, p_int_actualizar As enu_actualizaDocumentosPadre) As String
        Dim l_dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento & " and cat_catalogo_id_subtipoCatalogo in (select cat_subtipoCatalogo.id from cat_subtipoCatalogo inner join cat_tipoCatalogo on cat_tipocatalogo.id=cat_subtipoCatalogo.id_tipocatalogo where cat_subtipoCatalogo.active=1 and cat_tipoCatalogo.afectaInventario=1)", "", "id,id_catalogo,id_bodega,id_itemdocumento,cantidadPlaneado,cantidadEjecutado,valorUnitarioPlaneado,valorUnitarioEjecutado,totalEjecutado", p_eid)
        Return f_str_actualizarItemsPadre(p_int_idDocumento, False, p_uid, p_eid, p_int_idUsuario, l_dtt_items, p_int_actualizar)
    End Function
    Public Shared Function f_int_estadoDocumento(p_str_codigo As String, p_int_id_tipoDocumento As Integer, p_eid As String) As Integer
        ' Single quotes in the code are doubled before it is placed in the filter text. The first
        ' matching state id is returned, or 0 when the type has no state with that code.
        Dim l_dtt_estado As DataTable = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipoDocumento=" & p_int_id_tipoDocumento & " and estadoTipoDocumento_codigo='" & Replace(p_str_codigo, "'", "''") & "'", "", "id", p_eid)
        If l_dtt_estado.Rows.Count > 0 Then
            Return CInt(l_dtt_estado.Rows(0)("id"))
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Adds the visit's tempario tree first and then its loose catalog items; both results are
    ''' concatenated.
    ''' </summary>
    Public Function f_str_insertarItemContrato(p_obj_visita As cnt_visitaFija, p_obj_ot As doc_documento_ot, p_uid As String, p_eid As String, p_int_idUsuario As Integer) As String
        Dim l_str_resultado As String = ""
        l_str_resultado = f_str_agregarItemsTemparioDesdeVisita(p_obj_visita, p_obj_ot, p_uid, p_eid, p_int_idUsuario)
        l_str_resultado &= f_str_agregarItemsCatalogoVisita(p_obj_visita, p_obj_ot, p_uid, p_eid, p_int_idUsuario)
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Builds a three-level tree under one root item: root, then one header per system, then one
    ''' header per subtype, with the tempario's detail items beneath.
    ''' </summary>
    Public Function f_str_agregarItemsTempario(ByVal p_int_idTempario As Integer, ByVal p_int_idDocumento As Integer, p_int_idItemTempario As Integer, p_int_idTipoDoc As Integer, p_dbl_precioVentaTotales As Double, p_dbl_precioVentaTemparios As Double, p_uid As String, p_eid As String, p_idUsuario As Integer)
        ' Sorting by system, then subtype, then parent detail keeps rows of the same system and
        ' subtype adjacent, which the grouping loop below depends on.
        Dim l_dtt_tempario As DataTable = cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario]=" & p_int_idTempario, "id_sistema,cat_catalogo_id_subtipoCatalogo,id_detalleTempario_padre", "id,id_catalogo,cat_catalogo_catalogo as catalogo,id_sistema,cat_sistema_sistema as sistema,cat_catalogo_id_subtipoCatalogo as id_subtipoCatalogo,id_detalleTempario_padre,cantidadTropicalizada as cantidadT,cantidadestandar as cantidadE", p_eid)
        Dim l_dtt_soportes As DataTable = cat_soporteActividad.f_dttcat_soporteActividades("id_detalleTempario in (select id from cat_detalleTempario where [id_catalogo.tempario] in (" & p_int_idTempario & "))", "", "id,id_detalleTempario,id_cargo,seg_cargo_cargo as cargo,seg_cargo_valorHora as valorHora,duracion as duracionPlaneada", p_eid)
        Dim l_dtw_soportes As New DataView(l_dtt_soportes, "", "", DataViewRowState.CurrentRows)
        Dim l_int_subtipoPadre As Integer = -1
        Dim l_obj_itemPadre As doc_itemDocumento
        Dim l_obj_subtipoCatalogo As cat_subtipoCatalogo
        Dim l_int_idItemSubtipo As Integer
        Dim l_str_resultado As String = ""
        Dim l_int_idItemSistema As Integer
        Dim l_int_idItemPadre As Integer
        Dim l_int_idSubtipo As Integer
        ' With no existing item given, a new root named after the tempario catalog is created with
        ' a planned quantity of 1. Otherwise the given item becomes the root.
        If p_int_idItemTempario = 0 Then
            l_obj_itemPadre = New doc_itemDocumento(p_idUsuario)

            l_obj_itemPadre.a_int_id_catalogo = 0
            l_obj_itemPadre.a_int_id_documento = p_int_idDocumento

            l_obj_itemPadre.a_str_itemDocumento = New cat_catalogo(p_int_idTempario, -1).a_str_catalogo
            l_obj_itemPadre.a_dbl_cantidadPlaneado = 1
            l_str_resultado = f_str_guardarItemDocumento(l_obj_itemPadre, p_int_idTipoDoc, True, Nothing, p_uid, p_eid, p_idUsuario, True, -1, 0, "")
        Else
            l_obj_itemPadre = New doc_itemDocumento(p_int_idItemTempario, p_idUsuario)

        End If
        ' Nothing further is built if saving the root, or updating the tempario catalog link,
        ' returned text.
        If l_str_resultado = "" Then
            l_int_idItemPadre = l_obj_itemPadre.a_int_id
            l_str_resultado = f_str_actualizarCatalogoTempario_Documento(p_int_idDocumento, p_int_idTempario, l_obj_itemPadre.a_int_id, p_uid, p_eid, p_idUsuario)
            If l_str_resultado = "" Then
                ' l_int_idItemSistema starts at 0. Rows whose system is 0 therefore take the first
                ' branch at once, and their subtype headers hang directly under the root with no
                ' system header.
                l_int_idItemSistema = 0
                l_int_idItemSubtipo = 0
                For Each l_dr_tempario As DataRow In l_dtt_tempario.Rows
                    ' Same system as the previous row: only a new subtype needs a header.
                    If l_int_idItemSistema = CInt(l_dr_tempario("id_sistema")) Then
                        l_int_idSubtipo = l_dr_tempario("id_subtipoCatalogo")
                        ' Children are added once per subtype header, because s_agregarItemsHijos
                        ' takes every row of that system and subtype in one call; later rows of
                        ' the same subtype are skipped here.
                        If Not l_int_subtipoPadre = l_int_idSubtipo Then
                            l_obj_subtipoCatalogo = New cat_subtipoCatalogo(l_int_idSubtipo, p_idUsuario)
                            l_obj_itemPadre = New doc_itemDocumento(p_idUsuario)
                            l_obj_itemPadre.a_int_id_catalogo = 0
                            ' l_int_idItemSubtipo holds the current system header's id; while it
                            ' is 0 the header goes under the root.
                            l_obj_itemPadre.a_int_id_itemDocumento_superior = IIf(l_int_idItemSubtipo = 0, l_int_idItemPadre, l_int_idItemSubtipo)
                            l_obj_itemPadre.a_int_id_documento = p_int_idDocumento
                            l_obj_itemPadre.a_str_itemDocumento = IIf(l_int_idSubtipo = 0, "", l_obj_subtipoCatalogo.a_str_subtipoCatalogo).ToString
                            l_str_resultado &= f_str_guardarItemDocumento(l_obj_itemPadre, p_int_idTipoDoc, True, Nothing, p_uid, p_eid, p_idUsuario, True, -1, 0, "")
                            s_agregarItemsHijos(l_dtt_tempario, l_dtw_soportes, p_int_idDocumento, p_int_idTempario, l_int_idSubtipo, 0, l_obj_itemPadre.a_int_id, l_int_idItemSistema, p_dbl_precioVentaTotales, p_dbl_precioVentaTemparios, p_uid, p_eid, p_idUsuario)
                            l_int_subtipoPadre = l_int_idSubtipo
                        End If
                    Else
                        ' A new system gets its own header under the root, and the subtype tracker
                        ' is reset so its first subtype always gets a header.
                        l_int_idItemSistema = l_dr_tempario("id_sistema")
                        l_obj_itemPadre = New doc_itemDocumento(p_idUsuario)
                        l_obj_itemPadre.a_int_id_catalogo = 0
                        l_obj_itemPadre.a_int_id_itemDocumento_superior = l_int_idItemPadre
                        l_obj_itemPadre.a_int_id_documento = p_int_idDocumento
                        l_obj_itemPadre.a_str_itemDocumento = IIf(l_int_idItemSistema = 0, "", New cat_sistema(l_int_idItemSistema, p_idUsuario).a_str_sistema)
                        l_str_resultado &= f_str_guardarItemDocumento(l_obj_itemPadre, p_int_idTipoDoc, True, Nothing, p_uid, p_eid, p_idUsuario, True, -1, 0, "")
                        l_int_idItemSubtipo = l_obj_itemPadre.a_int_id
                        l_int_subtipoPadre = -1
                        l_int_idSubtipo = l_dr_tempario("id_subtipoCatalogo")
                        If Not l_int_subtipoPadre = l_int_idSubtipo Then
                            l_obj_subtipoCatalogo = New cat_subtipoCatalogo(l_int_idSubtipo, p_idUsuario)
                            l_obj_itemPadre = New doc_itemDocumento(p_idUsuario)
                            l_obj_itemPadre.a_int_id_catalogo = 0
                            l_obj_itemPadre.a_int_id_itemDocumento_superior = IIf(l_int_idItemSubtipo = 0, l_int_idItemPadre, l_int_idItemSubtipo)
                            l_obj_itemPadre.a_int_id_documento = p_int_idDocumento
                            l_obj_itemPadre.a_str_itemDocumento = IIf(l_int_idSubtipo = 0, "", l_obj_subtipoCatalogo.a_str_subtipoCatalogo).ToString
                            l_str_resultado &= f_str_guardarItemDocumento(l_obj_itemPadre, p_int_idTipoDoc, True, Nothing, p_uid, p_eid, p_idUsuario, True, -1, 0, "")
                            s_agregarItemsHijos(l_dtt_tempario, l_dtw_soportes, p_int_idDocumento, p_int_idTempario, l_int_idSubtipo, 0, l_obj_itemPadre.a_int_id, l_int_idItemSistema, p_dbl_precioVentaTotales, p_dbl_precioVentaTemparios, p_uid, p_eid, p_idUsuario)
                            l_int_subtipoPadre = l_int_idSubtipo
                        End If
                    End If
                Next
            End If
        End If
        Return l_str_resultado
    End Function
    Private Function f_str_agregarItemsTemparioDesdeVisita(p_obj_visita As cnt_visitaFija, p_obj_ot As doc_documento_ot, p_uid As String, p_eid As String, p_int_idUsuario As Integer) As String
        Dim l_obj_catalogo As cat_catalogo_tempario
        Dim l_dbl_precio As Double
        Dim l_dbl_costo As Double
        Dim l_str_resultado As String = ""
        ' Unlike the other methods here, this loads with the calling user's id.
        l_obj_catalogo = New cat_catalogo_tempario(p_obj_visita.a_int_id_catalogo_tempario, p_int_idUsuario)
        l_dbl_precio = l_obj_catalogo.a_dbl_precioVenta
        ' The sum computed by Catalogo.dbl_sumatoriaTempario is passed as the totals value and the
        ' tempario's own sale price as the tempario value. s_agregarItemsHijos uses their ratio to
        ' prorate item prices.
        l_dbl_costo = Catalogo.dbl_sumatoriaTempario(l_obj_catalogo, p_eid)
        l_str_resultado = f_str_agregarItemsTempario(p_obj_visita.a_int_id_catalogo_tempario, p_obj_ot.a_int_id, 0, p_obj_ot.a_int_id_tipodocumento, l_dbl_costo, l_dbl_precio, p_uid, p_eid, p_int_idUsuario)
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Adds one item per detail row of the given subtype, parent detail and system, setting planned
    ''' quantity and planned unit value for each.
    ''' </summary>
    Private Sub s_agregarItemsHijos(ByRef p_dtt As DataTable, p_dtv_soporte As DataView, p_int_idOT As Integer, p_int_idTempario As Integer, p_int_idSubTipo As Integer, p_int_idDetallePadre As Integer, p_int_idItemPadre As Integer, p_int_idSistema As Integer, p_dbl_precioVentaTotales As Double, p_dbl_precioVentaTemparios As Double, p_uid As String, p_eid As String, p_int_idUsuario As Integer)
        Dim l_obj_item As doc_itemDocumento
        Dim l_obj_cat As cat_catalogo
        Dim l_int_idCatalogo As Integer
        ' With the callers here passing 0 as parent detail, only detail rows that have no parent
        ' detail become items.
        Dim l_dtv_items As New DataView(p_dtt, "id_subtipoCatalogo=" & p_int_idSubTipo & " and id_detalleTempario_padre =" & p_int_idDetallePadre & " and id_sistema=" & p_int_idSistema, "", DataViewRowState.CurrentRows)
        Dim l_int_idTempario As Integer
        For l_int_fila As Integer = 0 To l_dtv_items.Count - 1
            l_int_idCatalogo = l_dtv_items(l_int_fila).Item("id_catalogo")
            l_int_idTempario = l_dtv_items(l_int_fila).Item("id")
            l_obj_item = New doc_itemDocumento(p_int_idUsuario)
            l_obj_item.a_int_id_catalogo = l_int_idCatalogo
            l_obj_item.a_int_id_documento = p_int_idOT
            l_obj_item.a_str_itemDocumento = l_dtv_items(l_int_fila).Item("catalogo")
            l_obj_item.a_int_id_itemDocumento_superior = p_int_idItemPadre
            l_obj_cat = New cat_catalogo(l_int_idCatalogo, p_int_idUsuario)
            With l_obj_item
                ' Support items take their quantity from the total planned duration of the
                ' detail's support activities, falling back first to the tropicalized and then to
                ' the standard quantity when that total is 0. Other items always use the standard
                ' quantity.
                If l_obj_cat.a_int_id_subTipoCatalogo = enu_subtipocatalogo.soporte Then
                    ' The shared support view's filter is overwritten for each row and stays set
                    ' after the call.
                    p_dtv_soporte.RowFilter = "id_detalleTempario=" & l_int_idTempario
                    .a_dbl_cantidadPlaneado = f_dbl_cantidadSoportes(p_dtv_soporte.ToTable)
                    If .a_dbl_cantidadPlaneado = 0 Then
                        l_obj_item.a_dbl_cantidadPlaneado = l_dtv_items(l_int_fila).Item("cantidadT")
                    End If
                    If .a_dbl_cantidadPlaneado = 0 Then
                        l_obj_item.a_dbl_cantidadPlaneado = l_dtv_items(l_int_fila).Item("cantidadE")
                    End If
                Else
                    .a_dbl_cantidadPlaneado = l_dtv_items(l_int_fila).Item("cantidadE")
                End If
            End With
            ' Only catalogs included in the all-inclusive invoice get a prorated price. Others get
            ' zero unit value and zero planned cost.
            If p_int_idTempario > 0 And Catalogo.f_bln_incluidoEnFacturaTodo(l_obj_cat) Then
                With l_obj_item
                    If Not p_dbl_precioVentaTotales = 0 Then
                        ' Line value equals the catalog price times quantity, scaled by tempario
                        ' price over totals. Then it is divided by quantity, leaving a unit value
                        ' of catalog price times that ratio. For example, with price 1200, totals
                        ' 1000, catalog price 50 and quantity 2, the line value is 120 and the
                        ' unit value is 60. When totals is 0 the formula is skipped and the
                        ' initial value is still divided.
                        .a_dbl_valorUnitarioPlaneado = (p_dbl_precioVentaTemparios * (l_obj_cat.a_dbl_precioVenta * .a_dbl_cantidadPlaneado)) / p_dbl_precioVentaTotales
                    End If
                    If Not .a_dbl_cantidadPlaneado = 0 Then
                        .a_dbl_valorUnitarioPlaneado = .a_dbl_valorUnitarioPlaneado / .a_dbl_cantidadPlaneado
                    End If
                End With
            Else
                l_obj_item.a_dbl_valorUnitarioPlaneado = 0
                l_obj_item.a_dbl_costoPlaneado = 0
            End If
            f_str_guardarItemDocumento(l_obj_item, True, p_uid, p_eid, p_int_idUsuario, False, 0, "")
        Next
    End Sub
    ''' <summary>
    ''' Sums the planned durations; an empty table gives 0, which triggers the quantity fallbacks. A
    ''' DBNull duration makes CDbl throw.
    ''' </summary>
    Private Function f_dbl_cantidadSoportes(p_dtt As DataTable) As Double
        Dim l_dbl_cant As Double = 0
        For Each l_dtr_duracion As DataRow In p_dtt.Rows
            l_dbl_cant += CDbl(l_dtr_duracion("duracionPlaneada"))
        Next
        Return l_dbl_cant
    End Function
    ''' <summary>
    ''' Each catalog attached to the visit becomes a top-level item of the work order, with no
    ''' superior and saved with the workspace document type.
    ''' </summary>
    Private Function f_str_agregarItemsCatalogoVisita(p_obj_visita As cnt_visitaFija, p_obj_ot As doc_documento_ot, p_uid As String, p_eid As String, p_int_idUsuario As Integer) As String
        Dim l_dtt_catalogos As DataTable = cnt_visitaFija_catalogo.f_dttcnt_visitaFija_catalogos("id_visitaFija=" & p_obj_visita.a_int_id, "", "id_catalogo,cat_catalogo_catalogo as catalogo", p_eid)
        Dim l_obj_doc As doc_itemDocumento
        Dim l_str_resultado As String = ""
        For Each dr As DataRow In l_dtt_catalogos.Rows
            l_obj_doc = New doc_itemDocumento(p_int_idUsuario)
            l_obj_doc.a_int_id_catalogo = dr("id_catalogo")
            l_obj_doc.a_int_id_documento = p_obj_ot.a_int_id
            l_obj_doc.a_str_itemDocumento = dr("catalogo")
            l_str_resultado &= f_str_guardarItemDocumento(l_obj_doc, enu_doc_tipoDoc.espacio_trabajo, True, Nothing, p_uid, p_eid, p_int_idUsuario, True, -1, 0, "")

        Next


        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Returns the first column of the first view row whose id_itemdocumento matches the item, or
    ''' 0. The view's filter is left set to that item.
    ''' </summary>
    Private Shared Function int_idTemparioAplicado(p_obj_item As doc_itemDocumento, p_dtv_tempario As DataView) As Integer
        int_idTemparioAplicado = 0
        p_dtv_tempario.RowFilter = "id_itemdocumento=" & p_obj_item.a_int_id
        If p_dtv_tempario.ToTable.Rows.Count > 0 Then
            int_idTemparioAplicado = p_dtv_tempario.ToTable.Rows(0).Item(0)
        End If

    End Function

    ''' <summary>
    ''' Climbs the document's parent chain until it reaches the first ancestor of quotation type. It
    ''' copies that ancestor's three percentages into the given quotation and returns the result of
    ''' saving it, or an empty string when no ancestor is a quotation.
    ''' </summary>
    Public Shared Function f_str_buscarPadreCotizacion(p_obj_cotizacion As doc_documento_cotizacion, p_int_idUsuario As Integer) As String
        Dim l_obj_doc As doc_documento = p_obj_cotizacion
        f_str_buscarPadreCotizacion = ""
        Do While l_obj_doc.a_int_id_documento > 0
            l_obj_doc = New doc_documento_cotizacion(l_obj_doc.a_int_id_documento, p_int_idUsuario)
            If l_obj_doc.a_int_id_tipodocumento = enu_doc_tipoDoc.cotizacion Then
                p_obj_cotizacion.a_dbl_procentajeA = CType(l_obj_doc, doc_documento_cotizacion).a_dbl_procentajeA
                p_obj_cotizacion.a_dbl_procentajeI = CType(l_obj_doc, doc_documento_cotizacion).a_dbl_procentajeI
                p_obj_cotizacion.a_dbl_procentajeU = CType(l_obj_doc, doc_documento_cotizacion).a_dbl_procentajeU
                f_str_buscarPadreCotizacion = p_obj_cotizacion.f_strActualizar(Nothing)
                Exit Do
            End If
        Loop
    End Function
    ''' <summary>
    ''' Every column rejects DBNull and carries a default, so rows made with NewRow start fully
    ''' populated: numbers at 0, text empty, urgente False and costear True.
    ''' </summary>
    Public Shared Function f_dtt_tablaParaActualizarItems() As DataTable
        f_dtt_tablaParaActualizarItems = New DataTable
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("id", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("nivel", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("id_sup", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("id_catalogo", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("id_listaprecio", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("item", ""))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("precio", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("cantidad", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("cantidad_E", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("cantidadPadre", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("porciva", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("descuento", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("descuento_P", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("descuento_E", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("iva_P", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("iva_E", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("urgente", False))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("subtotal_P", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("subtotal_E", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("total_P", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("total_E", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("costo_P", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("costo_E", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("costear", True))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("id_centroCosto", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("id_incoterm", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("vlrbase", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("porcedescuento", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("cantAuxiliar", 0))
        f_dtt_tablaParaActualizarItems.Columns.Add(f_dcol_nuevaColumna("vlrlista", 0))
    End Function
    ''' <summary>
    ''' No DataType is set, so the column keeps the DataColumn default type.
    ''' </summary>
    Private Shared Function f_dcol_nuevaColumna(p_str_nombre As String, p_str_valorDefecto As Object) As DataColumn
        f_dcol_nuevaColumna = New DataColumn
        f_dcol_nuevaColumna.AllowDBNull = False
        f_dcol_nuevaColumna.ColumnName = p_str_nombre
        f_dcol_nuevaColumna.DefaultValue = p_str_valorDefecto
    End Function

    Public Shared Function f_bln_existeDocumentoXsubtipoDoc(p_int_idSubtipo As Integer, p_str_eidDocumento As String) As Boolean


        f_bln_existeDocumentoXsubtipoDoc = False
        Dim l_dtb_conteo As DataTable
        l_dtb_conteo = doc_documento.f_dttdoc_documentos("id_subtipodocumento=" & p_int_idSubtipo, "1", "count(id) as cantidad", p_str_eidDocumento)
        ' A count query returns one row; a DBNull or non-positive count means no document of that
        ' subtype exists.
        If l_dtb_conteo.Rows(0).Item("cantidad").GetType().ToString = "System.DBNull" OrElse CInt(l_dtb_conteo.Rows(0).Item("cantidad")) <= 0 Then
            Return f_bln_existeDocumentoXsubtipoDoc
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' True only when every child document is in state CAN and, recursively, so are all of its own
    ''' children. A document with no children counts as cancellable, because 0 CAN rows equal 0
    ''' rows.
    ''' </summary>
    Public Shared Function f_bln_puedeCancelar(p_obj_doc As doc_documento) As Boolean
        Dim l_dtt_estados As DataTable = doc_documento.f_dttdoc_documentos("id_documento=" & p_obj_doc.a_int_id, "", "id,doc_estadotipodocumento_estadotipodocumento_codigo as codigo", p_obj_doc.f_str_getEid)
        Dim l_dtv_estados As New DataView(l_dtt_estados, "codigo='CAN'", "", DataViewRowState.CurrentRows)
        f_bln_puedeCancelar = True
        If l_dtv_estados.Count = l_dtt_estados.Rows.Count Then
            For Each dr As DataRow In l_dtt_estados.Rows
                If f_bln_puedeCancelar Then
                    ' Once a child fails, the remaining children are not checked.
                    f_bln_puedeCancelar = f_bln_puedeCancelar(New doc_documento(CInt(dr("id")), -1))
                End If
            Next
        Else
            f_bln_puedeCancelar = False
        End If

    End Function

    ''' <summary>
    ''' True only when the document has a parent found as a request and no other child of that
    ''' parent is outside state CAN. False when there is no parent or the parent is not found.
    ''' </summary>
    Public Shared Function f_bol_puedeCancelarPadre(p_int_doc As Integer) As Boolean
        f_bol_puedeCancelarPadre = False
        Dim l_obj_dtb As New doc_documento(p_int_doc, 1)
        Dim l_dtt_estados As DataTable
        Dim l_dtt_tmp As DataTable
        If l_obj_dtb.a_int_id_documento > 0 Then
            l_dtt_tmp = doc_documento_solicitud.f_dttdoc_documento_solicitudes("id=" & l_obj_dtb.a_int_id_documento, "", "id,doc_documento_solicitud_id_documento as id_documento", "")
            If l_dtt_tmp.Rows.Count > 0 Then
                ' The document itself is excluded, so it does not block its own parent.
                l_dtt_estados = doc_documento.f_dttdoc_documentos("id_documento=" & l_dtt_tmp.Rows(0).Item("id") & " and doc_estadoTipoDocumento_estadoTipoDocumento_codigo <> 'CAN' and id <>" & p_int_doc, "", "id", "")
                If l_dtt_estados.Rows.Count = 0 Then
                    f_bol_puedeCancelarPadre = True
                End If
            End If

        End If
    End Function

    ''' <summary>
    ''' Returns the first cell of the first row produced by doc_documento_ot.f_dtt_CMM, or an empty
    ''' string when no rows come back.
    ''' </summary>
    Public Shared Function f_str_CMM(p_int_idDocumento As String, p_str_procedimiento As String) As String
        f_str_CMM = ""
        Dim l_dtt_tmp As DataTable = doc_documento_ot.f_dtt_CMM(p_int_idDocumento, p_str_procedimiento)
        If l_dtt_tmp.Rows.Count > 0 Then
            f_str_CMM = l_dtt_tmp.Rows(0).Item(0)
        End If
    End Function
End Class
