' Shared helpers of the Documento partial class that read and change item, catalog, tempario and
' scheduling rows through the capadatos.samm_datos data classes. Every query is a filter string
' built by concatenating ids, usually with the eid passed through. Several helpers walk the item
' hierarchy through a_int_id_itemDocumento_superior, either upward to the item that holds a
' tempario assignment or downward through child items. Others add up hourly costs, compute unit
' values for returns, convert currency, or pass "0" to the f_strActivarXID methods and append the
' text they return.
Imports capadatos.samm_datos
Imports capadatos.samm_datos.ort_programacion
Imports System.Math
Imports sellario.gestion_programacion
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Partial Public Class Documento

#Region "Devoluciones"

#Region "NO USADOS actualmente"

    ''' <summary>
    ''' Returns the visit value when the item's OT has at least one fixed-visit row and the service
    ''' value otherwise, but only when the item already uses the SAMMVC catalog. If the SAMMVC
    ''' catalog exists and the item uses a different one, it inserts a new SAMMVC line in the same
    ''' document and returns 0. If no SAMMVC catalog row exists, it returns the default 0 and
    ''' inserts nothing.
    ''' </summary>
    Private Shared Function f_dbl_validarItemXvisitaContrato(ByVal p_obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento,
                                                        ByVal p_dbl_valorVisita As Double,
                                                        ByVal p_dbl_valorServicio As Double, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As Double
        Dim dbl_valor As Double

        ' Any fixed-visit row whose OT document is this item's document counts as programmed.
        Dim bol_Programado As Boolean = capadatos.samm_datos.cnt_visitaFija.f_dttcnt_visitaFijas("[id_documento.ot]=" & p_obj_itemDocumento.a_int_id_documento, "", "id", p_str_eid).Rows.Count > 0

        Dim dtt_catalogo As DataTable = capadatos.samm_datos.cat_catalogo.f_dttcat_catalogos("catalogo_codigo='" & enu_catalogoPredeterminado.SAMMVC.ToString & "'", "", "id", p_str_eid)
        Dim dvw_busqueda As DataView
        Dim int_idCatalogo As Integer
        If dtt_catalogo.Rows.Count > 0 Then
            int_idCatalogo = dtt_catalogo.Rows(0)("id")
            ' The view filters only the rows already limited to code SAMMVC, so it matches only
            ' when the item's own catalog id is the SAMMVC catalog id.
            dvw_busqueda = New DataView(dtt_catalogo, "id=" & p_obj_itemDocumento.a_int_id_catalogo, "", DataViewRowState.CurrentRows)

            If dvw_busqueda.Count > 0 Then
                'si está programado debe tomar el valor de la visita sino toma el valor de servicio
                If bol_Programado Then
                    dbl_valor = p_dbl_valorVisita
                Else
                    dbl_valor = p_dbl_valorServicio
                End If
            Else

                ' The new line gets id 0, quantity 1, the SAMMVC catalog and the chosen visit or
                ' service value as its planned unit price. It is inserted with the given item's
                ' uid.
                With New capadatos.samm_datos.doc_itemDocumento(0, p_int_idUsuario)
                    .a_bol_afectoInventario = False
                    .a_bol_costear = True
                    .a_dbl_cantidadPlaneado = 1
                    .a_dbl_valorUnitarioPlaneado = IIf(bol_Programado, p_dbl_valorVisita, p_dbl_valorServicio)
                    .a_int_id_catalogo = int_idCatalogo
                    .a_int_id_documento = p_obj_itemDocumento.a_int_id_documento
                    .a_str_itemDocumento = enu_catalogoPredeterminado.SAMMVC.ToString
                    .f_strInsertar(p_obj_itemDocumento.f_str_getUid, p_str_eid)
                End With
                dbl_valor = 0 'se setea en cero porque la primera vez que crea el item no se ha digitado las segundas
            End If
        End If
        Return dbl_valor

    End Function


    ''' <summary>
    ''' Adds up the valorHora of every support row for activity p_int_idActividad within the item's
    ''' tempario. The result starts at -1, so -1 means no row had a Double valorHora. The first
    ''' usable row resets the total to 0. Example: valorHora 10 and 15 give -1 → 0 → 10 → 25.
    ''' Duration is fetched but not used in the sum.
    ''' </summary>
    Private Shared Function f_dbl_agregacionSoportes(ByVal p_int_idActividad As Integer, p_obj_itemdocumento As capadatos.samm_datos.doc_itemDocumento, p_uid As String, p_eid As String, p_int_idUsuario As Integer) As Double
        'Busca las actividades de un tempario xitem con el mismo idActividad
        Dim dbl_valor As Double = -1
        Dim dtt_soportesActividades As DataTable
        Dim str_id As String = ""

        dtt_soportesActividades = capadatos.samm_datos.cat_soporteActividad.f_dttcat_soporteActividades("[cat_detalleTempario_id_catalogo.tempario]=" & f_int_idTemparioXitem(p_obj_itemdocumento) & " and cat_detalleTempario_id_catalogo=" & p_int_idActividad, "", "id,id_cargo,seg_cargo_cargo as cargo,duracion,seg_cargo_valorHora as valorHora", p_eid)

        For Each dtr_FilaData As DataRow In dtt_soportesActividades.Rows
            ' DBNull and values of any other type fail this test and are skipped.
            If TypeOf dtr_FilaData("valorHora") Is Double Then
                If dbl_valor = -1 Then 'fue agregado el soporte
                    dbl_valor = 0
                End If
                dbl_valor += dtr_FilaData("valorHora")
            End If
        Next
        Return dbl_valor
    End Function

    ''' <summary>
    ''' Finds the tempario id for an item from the document's tempario assignment rows. A row for
    ''' the item itself wins. Otherwise the parent's row is used, and when the parent has none, the
    ''' search restarts from the grandparent. Returns -1 when nothing matches. Example: item 30
    ''' under 20 under 10, with a row only for 10 holding tempario 5. The first row is neither 30
    ''' nor 20, so the parent of 20 (which is 10) is loaded, and the recursive call finds 10's own
    ''' row and returns 5.
    ''' </summary>
    Public Shared Function f_int_idTemparioXitem(ByVal p_obj_item As capadatos.samm_datos.doc_itemDocumento) As Integer
        Dim dtt_temparios As DataTable = capadatos.samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & p_obj_item.a_int_id_documento, "", "id_itemDocumento,[id_Catalogo.tempario] as idTempario", p_obj_item.f_str_getEid)
        Dim idTempario As Integer = -1
        Dim idItemsuperior As Integer = 0
        Dim dtr_propias As DataRow() = dtt_temparios.Select("id_itemdocumento=" & p_obj_item.a_int_id)
        If dtr_propias.Length > 0 Then Return CInt(dtr_propias(0)("idTempario"))
        For Each dtrFila As DataRow In dtt_temparios.Rows
            ' Rows are checked in table order and the loop stops at the first hit. A row
            ' matching the item itself is taken before this loop.
            If dtrFila("id_itemdocumento") = p_obj_item.a_int_id Then
                idTempario = dtrFila("idTempario")
                Exit For
            End If

            ' Items without a positive parent id never climb, so they get -1 unless they have
            ' their own row.
            If p_obj_item.a_int_id_itemDocumento_superior > 0 Then
                If dtrFila("id_itemdocumento") = p_obj_item.a_int_id_itemDocumento_superior Then
                    idTempario = dtrFila("idTempario")
                    Exit For
                Else
                    ' The parent is loaded only to read its own parent id. This is repeated for
                    ' every row that does not match the parent.
                    idItemsuperior = New capadatos.samm_datos.doc_itemDocumento(p_obj_item.a_int_id_itemDocumento_superior, -1).a_int_id_itemDocumento_superior
                    If idItemsuperior > 0 Then
                        ' The recursive call reloads the assignments for the grandparent's own
                        ' document. It stops the loop only on a positive result.
                        idTempario = f_int_idTemparioXitem(New capadatos.samm_datos.doc_itemDocumento(idItemsuperior, -1))
                        If idTempario > 0 Then
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        Return idTempario
    End Function

    ''' <summary>
    ''' True when the item sits under an item that has a tempario assignment, and False when the
    ''' item itself has one. The ByRef parameter is only read; the walk moves a local reference.
    ''' </summary>
    Public Shared Function f_bol_perteneceATempario(ByRef p_obj_itemDocumento As capadatos.samm_datos.doc_itemDocumento, ByVal p_str_eid As String) As Boolean
        'compara un item para verificar si está en el tempario o si esta debajo del tempario
        Dim dtt_temparios As DataTable = capadatos.samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & p_obj_itemDocumento.a_int_id_documento, "", "id_itemdocumento,[id_catalogo.tempario] as id_tempario", p_str_eid)
        If dtt_temparios.Select("id_itemdocumento=" & p_obj_itemDocumento.a_int_id).Length > 0 Then Return False
        Dim obj_itemdocumento As capadatos.samm_datos.doc_itemDocumento
        obj_itemdocumento = p_obj_itemDocumento
        ' The walk moves from parent to parent until the current item has an assignment row or its
        ' id is no longer positive. Both conditions are evaluated because And does not
        ' short-circuit.
        While obj_itemdocumento.a_int_id > 0 And dtt_temparios.Select("id_itemdocumento=" & obj_itemdocumento.a_int_id).Length = 0
            obj_itemdocumento = New capadatos.samm_datos.doc_itemDocumento(obj_itemdocumento.a_int_id_itemDocumento_superior, -1)
        End While
        ' Tells apart stopping on an assigned ancestor, which gives True, from running past the
        ' top of the chain, which gives False.
        Return dtt_temparios.Select("id_itemdocumento=" & obj_itemdocumento.a_int_id).Length > 0
    End Function

    ''' <summary>
    ''' Depth-first search below item id p_obj_item for the first descendant whose catalog is
    ''' p_obj_catalogo. Children are tried in query order, and each child's subtree is searched
    ''' before the next child. Returns a doc_itemDocumento, or Nothing when the id is not positive
    ''' or nothing matches.
    ''' </summary>
    Private Shared Function f_obj_itemCorrespondienteaTempario(ByVal p_obj_item As Integer, ByVal p_obj_catalogo As capadatos.samm_datos.cat_catalogo, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As Object
        If p_obj_item > 0 Then
            ' Children are chosen by parent id alone, without filtering on document or active
            ' state.
            Dim dttItems As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_itemDocumento_superior=" & p_obj_item, "", "id,id_catalogo", p_eid)

            For Each dtrFila As DataRow In dttItems.Rows

                ' A matching child is returned at once; otherwise its subtree is searched and the
                ' next child is tried when nothing is found there.
                If dtrFila("id_catalogo") = p_obj_catalogo.a_int_id Then
                    Return New capadatos.samm_datos.doc_itemDocumento(dtrFila("id"), p_int_idUsuario)
                Else
                    Dim obj_encontrado As Object = f_obj_itemCorrespondienteaTempario(CInt(dtrFila("id")), p_obj_catalogo, p_eid, p_int_idUsuario)
                    If obj_encontrado IsNot Nothing Then
                        Return obj_encontrado
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sums seg_usuario_costoHora over every scheduling row that has the same technical report and
    ''' activity as the given row, which includes the row itself. Example: rates 20, null and 30
    ''' give 50.
    ''' </summary>
    Private Shared Function f_dbl_valorActividadTodosLosTecnicos(ByVal p_obj_programacion As capadatos.samm_datos.ort_programacion, ByVal p_str_eid As String) As Double
        Dim dtt_programacion As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and [id_catalogo.actividad]=" & p_obj_programacion.a_int_id_catalogo_actividad, "",
                                                                                                                "id,id_usuario,seg_usuario_costoHora", p_str_eid)
        Dim dbl_valorTodosLosTecnicos As Double = 0
        For Each dtr_fila As DataRow In dtt_programacion.Rows
            ' Null rates are detected by comparing the value's type name with "System.DBNull".
            If dtr_fila("seg_usuario_costoHora").GetType.ToString <> "System.DBNull" Then
                dbl_valorTodosLosTecnicos += dtr_fila("seg_usuario_costoHora")
            End If
        Next
        Return dbl_valorTodosLosTecnicos
    End Function

    ''' <summary>
    ''' Works through the active children of p_int_idSuperior within the document. When there are
    ''' none, it passes "0" to f_strActivarXID for p_int_idSuperior. Otherwise it first recurses
    ''' into children with catalog 0, then queries the active children again so that changes made by
    ''' the recursion are seen. If none are left, it passes "0" for the parent too. All returned
    ''' texts are appended. Example: category A holding only an empty category B leads to calls for
    ''' B and then for A.
    ''' </summary>
    Public Shared Function f_str_validarCategoriasSinHijos(ByVal p_int_idSuperior As Integer, ByVal p_int_idDocumento As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim dtt_documentos As DataTable = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_itemDocumento_superior=" & p_int_idSuperior & " and id_documento=" & p_int_idDocumento, "", "id,id_catalogo", p_str_eid)
        Dim str_Resultado As String = ""
        If dtt_documentos.Rows.Count = 0 Then
            str_Resultado += capadatos.samm_datos.doc_itemDocumento.f_strActivarXID(p_int_idSuperior, "0", p_int_idUsuario)
            Return str_Resultado
        Else
            For Each dtr_fila As DataRow In dtt_documentos.Rows
                If dtr_fila("id_catalogo") = 0 Then
                    str_Resultado += f_str_validarCategoriasSinHijos(dtr_fila("id"), p_int_idDocumento, p_str_eid, p_int_idUsuario)
                End If
            Next

            dtt_documentos = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_itemDocumento_superior=" & p_int_idSuperior & " and id_documento=" & p_int_idDocumento, "", "id", p_str_eid)
            If dtt_documentos.Rows.Count = 0 Then
                str_Resultado += capadatos.samm_datos.doc_itemDocumento.f_strActivarXID(p_int_idSuperior, "0", p_int_idUsuario)
            End If
            Return str_Resultado
        End If
    End Function

    Public Shared Function f_bol_tieneTemparios(ByVal p_int_idDocumento As Integer, ByVal p_str_eid As String) As Boolean

        Dim dt As DataTable = capadatos.samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & p_int_idDocumento, "",
                                                                                                                       "id", p_str_eid)
        If dt.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same check as f_bol_tieneTemparios, but only tempario rows whose catalog has facturaTodo=1
    ''' count.
    ''' </summary>
    Public Shared Function f_bol_tieneTempariosFacturaTodo(ByVal p_int_idDocumento As Integer, ByVal p_str_eid As String) As Boolean

        Dim dt As DataTable = capadatos.samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & p_int_idDocumento & " and [cat_catalogo.tempario_facturaTodo]=1", "",
                                                                                                                       "id", p_str_eid)
        If dt.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' For every item of the document, checks coverage against the document referenced by
    ''' p_obj_Documento.a_int_id_documento. An item that references another item needs that item to
    ''' belong to the referenced document and to have an executed quantity of at least this item's
    ''' planned quantity. Any other item needs some item in the referenced document with the same
    ''' catalog and cantidadEjecutado of at least its quantity.
    ''' </summary>
    Public Shared Function f_bol_itemsPadreEnDocActual(ByVal p_obj_Documento As capadatos.samm_datos.doc_documento, ByVal p_str_eid As String) As Boolean
        Dim bol_resultado As Boolean = True
        Dim dtt_items As DataTable = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_Documento.a_int_id, "", "id,id_catalogo,id_itemdocumento,cantidadPlaneado as cantidad", p_str_eid)
        Dim obj_doc_itemDocumento As capadatos.samm_datos.doc_itemDocumento
        For Each dtr_fila As DataRow In dtt_items.Rows
            ' A failure is acted on at the start of the next row. The failing row's later check
            ' still runs, and a failure on the last row is returned after the loop.
            If bol_resultado = False Then
                Return False
            End If
            If dtr_fila("id_itemdocumento") > 0 Then
                obj_doc_itemDocumento = New capadatos.samm_datos.doc_itemDocumento(dtr_fila("id_itemdocumento"), 0)
                If obj_doc_itemDocumento.a_int_id_documento <> p_obj_Documento.a_int_id_documento Then
                    bol_resultado = False
                End If
                If dtr_fila("cantidad") > obj_doc_itemDocumento.a_dbl_cantidadEjecutado Then
                    bol_resultado = False
                End If
            Else
                ' Example: a row with catalog 7 and quantity 3 passes only if the referenced
                ' document has an item with catalog 7 and cantidadEjecutado of 3 or more.
                Dim dtt_ItemsMismoCatalogo As DataTable = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_Documento.a_int_id_documento & " AND id_catalogo=" & dtr_fila("id_catalogo") & " AND cantidadEjecutado>=" & dtr_fila("cantidad"), "", "id", p_str_eid)
                If dtt_ItemsMismoCatalogo.Rows.Count = 0 Then
                    bol_resultado = False
                End If
            End If
        Next
        Return bol_resultado
    End Function

    ''' <summary>
    ''' Unit value for a returned item. When the item points at an invoiced item, the value is that
    ''' item's costoEjecutado divided by its cantidadEjecutado. Otherwise the invoice is taken as
    ''' the document referenced by the item's document, and the first invoice item with the same
    ''' catalog and a positive executed quantity supplies cost divided by quantity. Example: cost
    ''' 500 over quantity 4 gives 125. Returns 0 when nothing qualifies.
    ''' </summary>
    Private Shared Function f_dbl_valorUnitarioDevolucion(ByVal p_obj_item As capadatos.samm_datos.doc_itemDocumento) As Double
        Dim int_id_documento_factura As Integer
        Dim dbl_valor_unitario As Double = 0
        If p_obj_item.a_int_id_itemDocumento > 0 Then
            'devolucion desde la factura
            Dim obj_ItemFacturado As New capadatos.samm_datos.doc_itemDocumento(p_obj_item.a_int_id_itemDocumento, -1)
            If obj_ItemFacturado.a_dbl_cantidadEjecutado > 0 Then
                dbl_valor_unitario = obj_ItemFacturado.a_dbl_costoEjecutado / obj_ItemFacturado.a_dbl_cantidadEjecutado
            End If
        Else
            ' devolucion sin hacer referencia a la factura 
            'Ubicar la factura
            int_id_documento_factura = New capadatos.samm_datos.doc_documento(New capadatos.samm_datos.doc_documento(p_obj_item.a_int_id_documento, -1).a_int_id_documento, -1).a_int_id

            'Buscar en la factura el item con el mismo catalogo
            Dim dtt_items As DataTable = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & int_id_documento_factura & " and id_catalogo=" & p_obj_item.a_int_id_catalogo, "", "costoEjecutado,cantidadEjecutado", p_obj_item.f_str_getEid)

            Dim int_contador_fila As Int32 = 0
            ' Scanning stops at the first nonzero unit value. A row with positive quantity but
            ' zero cost leaves the value at 0, so scanning continues.
            While dbl_valor_unitario = 0 And int_contador_fila < dtt_items.Rows.Count
                If dtt_items.Rows(int_contador_fila)("cantidadEjecutado") > 0 Then
                    dbl_valor_unitario = dtt_items.Rows(int_contador_fila)("costoEjecutado") / dtt_items.Rows(int_contador_fila)("cantidadEjecutado")
                End If
                int_contador_fila += 1
            End While


            'Buscar entre los items con el mismo catalogo el costo unitario
            'v2.0.3.7 Validar que tenga cantidad facturada
        End If
        Return dbl_valor_unitario
    End Function


    ''' <summary>
    ''' True when the item's document has the devolucion subtype and the document it references is
    ''' an OT. Both sides are always evaluated, and the item's document is constructed twice.
    ''' </summary>
    Private Shared Function f_bln_esDevolucion(ByVal p_obj_item As capadatos.samm_datos.doc_itemDocumento) As Boolean

        Return New capadatos.samm_datos.doc_documento(New capadatos.samm_datos.doc_documento(p_obj_item.a_int_id_documento, -1).a_int_id_documento, -1).a_int_id_tipodocumento() = enu_tipoDocumento.ot And New capadatos.samm_datos.doc_documento(p_obj_item.a_int_id_documento, -1).a_int_id_subtipoDocumento = enu_subTipoDocumento.devolucion

    End Function

    ''' <summary>
    ''' For every row of p_dtt, read by its id column, passes "0" to f_strActivarXID on each of the
    ''' item's localization rows, then on the item itself, then on the first tempario assignment row
    ''' that references the item. All returned texts are concatenated. The document's assignments
    ''' are loaded once, and only the row filter changes per item.
    ''' </summary>
    Public Shared Function f_str_validarCategoriasSinHijos(ByVal p_int_idDocumento As Integer, p_dtt As DataTable, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim str_Resultado As String = ""

        Dim dtt_temparioLocalizaciones As DataTable = Nothing

        p_dtt.TableName = "items"

        Dim dvw_fltrartemparios As New DataView(capadatos.samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & p_int_idDocumento, "1", "id,[id_catalogo.tempario] as tempario,id_itemDocumento,[cat_catalogo.tempario_facturaTodo]", p_str_eid))

        For Each dtr_Fila As DataRow In p_dtt.Rows
            dtt_temparioLocalizaciones = capadatos.samm_datos.gen_localizacion_itemDocumento.f_dttgen_localizacion_itemDocumentos("id_itemDocumento=" & dtr_Fila("id"), "", "", p_str_eid)
            For Each dtr_fillas As DataRow In dtt_temparioLocalizaciones.Rows
                str_Resultado += capadatos.samm_datos.gen_localizacion_itemDocumento.f_strActivarXID(dtr_fillas("id"), "0", p_int_idUsuario)
            Next
            str_Resultado += capadatos.samm_datos.doc_itemDocumento.f_strActivarXID(dtr_Fila("id"), "0", p_int_idUsuario)
            ' The id is written as a quoted literal, and the DataView filter compares it against
            ' the id_itemDocumento column.
            dvw_fltrartemparios.RowFilter = "id_itemDocumento='" & dtr_Fila("id") & "'"
            If dvw_fltrartemparios.ToTable.Rows.Count > 0 Then
                str_Resultado += capadatos.samm_datos.doc_documento_catalogo_tempario.f_strActivarXID(dvw_fltrartemparios.ToTable.Rows(0)("id"), "0", p_int_idUsuario)
            End If

        Next
        Return str_Resultado
    End Function

    ''' <summary>
    ''' Currency 0 (pesos) returns the value unchanged. Any other currency divides by its exchange
    ''' rate, for example 1000 at cambio 4 gives 250. The result is returned as Object because no
    ''' return type is declared. A zero rate produces infinity, because Double division does not
    ''' throw.
    ''' </summary>
    Public Shared Function f_dbl_convertirValorXMoneda(ByVal p_dbl_valor As Double, ByVal p_int_moneda As Integer)

        If p_int_moneda = 0 Then 'pesos
            Return p_dbl_valor
        End If
        Dim obj_gen_moneda As New capadatos.samm_datos.gen_moneda(p_int_moneda, -1)

        Return p_dbl_valor * (1 / obj_gen_moneda.a_dbl_cambio)
    End Function

    ''' <summary>
    ''' Sums costoHora × duracion over active type-6 scheduling rows for OT p_int_ot and activity
    ''' p_int_actividad. Rows on the technical report of scheduling row p_int_pro are excluded. The
    ''' filter text closes a parenthesis and appends a GROUP BY on the OT, so its result depends on
    ''' how f_dttort_programaciones wraps the condition. Example: 20 × 1.5 plus 30 × 2 gives 90.
    ''' </summary>
    Private Shared Function f_dbl_obtenerCostoActividadXOT(ByVal p_int_ot As Integer, ByVal p_int_actividad As Integer, ByVal p_int_pro As Integer) As Double
        Dim dbl_costoXOT As Double = 0
        Dim dt_ejecutadoXProgramacionXOT As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones(" id_tipoprogramacion= 6 and active=1 and [id_documento.ot] in(" & p_int_ot & ")" &
                                                                                                                    " and [id_catalogo.actividad] in (" & p_int_actividad & ") " &
                                                                                                                    " and id_reportetecnico not in ( select id_reportetecnico from ort_programacion where id in( " & p_int_pro & "))  ) group by ([id_documento.ot]  ", "[id_documento.ot]",
                                                                                                                    " ISNULL(sum(seg_usuario_costoHora* duracion),0) as total  ", "")

        ' No matching group means no row, and the cost stays 0.
        If dt_ejecutadoXProgramacionXOT.Rows.Count > 0 Then
            dbl_costoXOT = dt_ejecutadoXProgramacionXOT.Rows(0)("total")
        End If
        Return dbl_costoXOT
    End Function
#End Region

#End Region

End Class
