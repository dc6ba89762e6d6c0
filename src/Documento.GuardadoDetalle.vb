' Saves a document's detail items from a DataTable and reports problems as text, where an empty
' result means every step returned no message. The f_str_guardarDetalleDocumento overloads first
' pass the items through f_dtt_validarDatos and then hand the resulting table to
' f_str_guardarItems. That method splits the rows into catalogue rows (id_catalogo>0) and
' non-catalogue rows (id_catalogo=0) and saves the catalogue rows first, writing their computed
' values back into a copy. It then saves the non-catalogue rows using those values, and totalizes
' the document. f_bol_elementosAConsolidar separately checks the items against the catalogue types
' listed in the 'consolidaPreliquidacion' setting.
Imports System.Web.HttpContext
Imports capadatos
Imports sellario.Aplicacion
Imports Microsoft.VisualBasic
Imports System.Collections.Generic 'para listas
Imports System.Xml.Serialization
Imports System.Security.Cryptography

Partial Public Class Documento


    ''' <summary>
    ''' Returns True at the first row whose id_superior is above zero and whose catalogue item's
    ''' subtype belongs to a tipoCatalogo listed in the 'consolidaPreliquidacion' setting; returns
    ''' False when the setting is missing or nothing matches. Example: setting "3,7" and a row with
    ''' id_superior 12 whose item maps to type 7 gives True. The table must have id_catalogo and
    ''' id_superior columns.
    ''' </summary>
    Public shared Function f_bol_elementosAConsolidar(p_dtt_items As Data.DataTable) As Boolean
        Dim bol_aConsolidar As Boolean = False
        ' Only the first returned row's "valor" is used, as a comma-separated list of type ids.
        Dim dttConfig As Data.DataTable = capadatos.samm_datos.gen_config.f_dttgen_configes("config='consolidaPreliquidacion'", "", "valor", String.Empty) 'CREADO EN 23032012
        Dim arrTipoCatalogo As ArrayList = New ArrayList
        If dttConfig.Rows.Count > 0 Then
            Dim cadenaTipoCatalogo As String = dttConfig.Rows(0)("valor").ToString
            ' Each element goes through CInt, so an element that is not a number, such as the
            ' empty piece after a trailing comma, throws instead of being skipped.
            For i = 0 To cadenaTipoCatalogo.Split(",").Length - 1
                Dim elementoTipoCat As String = cadenaTipoCatalogo.Split(",")(i)
                arrTipoCatalogo.Add(CInt(elementoTipoCat))
            Next
        End If

        'RECORRER LOS ITEMS DEL DOCUMENTO
        Dim drw As Object
        For Each drw In p_dtt_items.Rows
            'SI EL ITEM ES SUBTEMPARIO
            '-----------------------------------
            Dim item As New capadatos.samm_datos.cat_catalogo(drw("id_catalogo"), 0)
            ' Top-level rows (id_superior 0) are never checked against the configured types.
            If CInt(drw("id_superior")) > 0 Then  'SI TIENE UN ID DE SUPERIOR DIFERENTE DE CERO
                If arrTipoCatalogo.Contains(New capadatos.samm_datos.cat_subtipoCatalogo(item.a_int_id_subTipoCatalogo, 0).a_int_id_tipoCatalogo()) Then
                    'SI ENCUENTRA UN ITEM DEL TIPO CONFIGURADO DETIENE LA CONSOLIDACION
                    bol_aConsolidar = True
                    ' One match is enough, so the scan stops here.
                    Exit For
                End If
            End If
            item = Nothing
        Next
        Return bol_aConsolidar
    End Function


    ''' <summary>
    ''' Overload that validates a caller-supplied table; the table returned by f_dtt_validarDatos
    ''' replaces p_dtt before it is saved.
    ''' </summary>
    Public Shared Function f_str_guardarDetalleDocumento(p_dtt As Data.DataTable, p_idDocumento As Integer, p_uid As String, p_eid As String, p_idUsuario As Integer, p_enu_idTipoDocumento As Enumerados.enu_tipoDocumento) As String
        Dim str_res As String = ""

        'VALIDAR.
        p_dtt = f_dtt_validarDatos(New capadatos.samm_datos.doc_documento(p_idDocumento, 0), p_idUsuario, p_dtt, p_eid, p_uid)

        'GUARDAR ITEMS
        str_res = f_str_guardarItems(p_dtt, p_idDocumento, p_uid, p_eid, p_idUsuario, p_enu_idTipoDocumento)

        Return str_res
    End Function

    ''' <summary>
    ''' Same as the next overload with p_bol_aplicarDescuento set to True.
    ''' </summary>
    Public Shared Function f_str_guardarDetalleDocumento(p_idDocumento As Integer, p_uid As String, p_eid As String, p_idUsuario As Integer, p_enu_idTipoDocumento As Enumerados.enu_tipoDocumento) As String
        Return f_str_guardarDetalleDocumento(p_idDocumento, p_uid, p_eid, p_idUsuario, p_enu_idTipoDocumento, True)
    End Function

    ''' <summary>
    ''' Passes Nothing as the table, so the rows saved are whatever f_dtt_validarDatos returns for
    ''' this document, with the discount flag forwarded.
    ''' </summary>
    Public Shared Function f_str_guardarDetalleDocumento(p_idDocumento As Integer, p_uid As String, p_eid As String, p_idUsuario As Integer, p_enu_idTipoDocumento As Enumerados.enu_tipoDocumento, p_bol_aplicarDescuento As Boolean) As String
        Dim str_res As String = ""

        'VALIDAR.
        Dim dttItems As Data.DataTable = f_dtt_validarDatos(New capadatos.samm_datos.doc_documento(p_idDocumento, 0), p_idUsuario, Nothing, p_eid, p_uid, False, p_bol_aplicarDescuento)

        'GUARDAR ITEMS
        str_res = f_str_guardarItems(dttItems, p_idDocumento, p_uid, p_eid, p_idUsuario, p_enu_idTipoDocumento)

        Return str_res
    End Function

    ''' <summary>
    ''' Saves every item row and returns the concatenated messages from each save and from
    ''' totalizing. Catalogue rows are processed before non-catalogue rows, because a non-catalogue
    ''' row's totals are built from the catalogue rows under it (id_sup equal to its id).
    ''' </summary>
    Public Shared Function f_str_guardarItems(p_dtt As Data.DataTable, p_idDocumento As Integer, p_uid As String, p_eid As String, p_idUsuario As Integer, p_enu_idTipoDocumento As Enumerados.enu_tipoDocumento) As String
        Dim str_res As String = ""
        Dim int_idItemDocumento As Integer = 0
        Dim itd As capadatos.samm_datos.doc_itemDocumento = Nothing
        Dim bol_controlPropiedadesTipoDocumento As Boolean = False


        'VARIABLES NECESARIAS PARA EL CALCULO DEL IVA, DESCUENTO ... - INICIO -
        Dim DblCantidadPadre As Double = 0
        Dim DblCantidad As Double = 0
        Dim DblValorUnitario As Double = 0
        Dim DblSubtotal As Double = 0
        Dim DblIva As Double = 0
        Dim DblDescuento As Double = 0
        Dim DblTotal As Double = 0
        Dim DblCosto As Double = 0
        Dim DblSubtotalFact As Double = 0
        Dim DblIvaFact As Double = 0
        Dim DblTotalFact As Double = 0
        Dim intCantItems As Integer = 0
        Dim tmpObj As capadatos.samm_datos.cat_catalogo_tempario = Nothing
        'VARIABLES NECESARIAS PARA EL CALCULO DEL IVA, DESCUENTO ... - FIN -

        Dim dve_catalogo_tempario As New DataView(capadatos.samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("active=1 and id_documento=" & p_idDocumento, "1", "[id_catalogo.tempario] as tempario,id_itemDocumento,[cat_catalogo.tempario_facturaTodo]", p_eid))
        Dim bol_facturarTodoTempario As Boolean = False


        'VERIFICACIONES DE LIMITES DE TIPO DOCUMENTO.
        '-------------------------------------------
        'PROPIEDADES TIPO DE DOCUMENTO
        Dim bol_puedeSerMayor As Boolean
        Dim bol_puedeSerMenor As Boolean
        ' The flag starts False, so the document type's limits are loaded on every call.
        If bol_controlPropiedadesTipoDocumento = False Then
            ' puedeSerMayor/puedeSerMenor decide below whether a row's cantidad may be above or
            ' below its cantidadPadre.
            Dim tid As New capadatos.samm_datos.doc_tipoDocumento(p_enu_idTipoDocumento, p_idUsuario)
            bol_puedeSerMayor = tid.a_bol_puedeSerMayor
            bol_puedeSerMenor = tid.a_bol_puedeSerMenor

            bol_controlPropiedadesTipoDocumento = True
        End If


        'VALIDAR COLUMNAS SI LAS TIENE, SI NO DEVUELVE EN BLANCO (DBNull.value)
        '-------------------------
        If Not p_dtt.Columns.Contains("descuento_P") Then p_dtt.Columns.Add("descuento_P", GetType(Double))
        ' These added columns, and descuento_P above, let the later drw(...) reads and writes work
        ' on any input table; in existing rows the new cells are DBNull, whose ToString is "", so
        ' the blank checks below treat them as empty.
        If Not p_dtt.Columns.Contains("descuento_E") Then p_dtt.Columns.Add("descuento_E", GetType(Double))
        If Not p_dtt.Columns.Contains("iva_P") Then p_dtt.Columns.Add("iva_P", GetType(Double))
        If Not p_dtt.Columns.Contains("iva_E") Then p_dtt.Columns.Add("iva_E", GetType(Double))
        If Not p_dtt.Columns.Contains("subtotal_P") Then p_dtt.Columns.Add("subtotal_P", GetType(Double))
        If Not p_dtt.Columns.Contains("subtotal_E") Then p_dtt.Columns.Add("subtotal_E", GetType(Double))
        If Not p_dtt.Columns.Contains("total_P") Then p_dtt.Columns.Add("total_P", GetType(Double))
        If Not p_dtt.Columns.Contains("total_E") Then p_dtt.Columns.Add("total_E", GetType(Double))
        If Not p_dtt.Columns.Contains("costo_P") Then p_dtt.Columns.Add("costo_P", GetType(Double))
        If Not p_dtt.Columns.Contains("costo_E") Then p_dtt.Columns.Add("costo_E", GetType(Double))
        If Not p_dtt.Columns.Contains("id_centroCosto") Then p_dtt.Columns.Add("id_centroCosto", GetType(Double))
        If Not p_dtt.Columns.Contains("id_incoterm") Then p_dtt.Columns.Add("id_incoterm", GetType(Double))
        If Not p_dtt.Columns.Contains("cantidad_E") Then p_dtt.Columns.Add("cantidad_E", GetType(Double))
        If Not p_dtt.Columns.Contains("vlrbase") Then p_dtt.Columns.Add("vlrbase", GetType(Double))
        If Not p_dtt.Columns.Contains("id_listaprecio") Then p_dtt.Columns.Add("id_listaprecio", GetType(Double))
        If Not p_dtt.Columns.Contains("porcedescuento") Then p_dtt.Columns.Add("porcedescuento", GetType(Double))
        If Not p_dtt.Columns.Contains("cantAuxiliar") Then p_dtt.Columns.Add("cantAuxiliar", GetType(Double))
        If Not p_dtt.Columns.Contains("vlrlista") Then p_dtt.Columns.Add("vlrlista", GetType(Double))

        'SEPARAR LOS ITEMS EN NO CATALOGO Y CATALOGO
        '-------------------------------------------
        Dim dvw As New DataView(p_dtt)
        ' Deleted rows are left out, and the sort puts the deepest nivel first, so children are
        ' iterated before their parents.
        dvw.RowStateFilter = DataViewRowState.CurrentRows
        dvw.Sort = "nivel desc,id_sup desc,id_catalogo desc"
        dvw.RowFilter = "id_catalogo>0"
        ' ToTable makes a separate copy, so values written into these rows later do not reach
        ' p_dtt.
        Dim dtt_itemsCatalogo As Data.DataTable = dvw.ToTable
        dtt_itemsCatalogo.TableName = "items"
        dvw.RowFilter = "id_catalogo=0"
        ' Rows whose id_catalogo is negative or null fall into neither table and are not saved.
        Dim dtt_itemsNOCatalogo As Data.DataTable = dvw.ToTable


        'CREAR ITEMS DE DOCUMENTO.
        '    DIO ITEMS CON CATALOGO

        For Each drw As Data.DataRow In dtt_itemsCatalogo.Rows
            ' Each row's "id" loads the existing item, whose fields are then overwritten from the
            ' row.
            itd = New capadatos.samm_datos.doc_itemDocumento(drw("id"), p_idUsuario)
            With itd
                .a_bol_esUrgente = drw("urgente")
                .a_str_itemDocumento = drw("item")
                'BEGIN - FECHA 10-04-2014 -----------------------------------------------------------------------------------------------------------
                'validacion por si la tabla trae o no el campo id_listaprecio
                If dtt_itemsCatalogo.Columns.Contains("id_listaprecio") Then
                    'validacion de vacio diferente de cadena vacia
                    If drw("id_listaprecio").ToString <> "" Then
                        If drw("id_listaprecio") <> "" Then
                            .a_int_id_listaprecio = drw("id_listaprecio")
                            ''validacion de vacio diferente de cadena vacia
                            If .a_int_id_listaprecio > 0 Then
                                If drw("vlrlista") <> "" Then
                                    .a_dbl_vrenlista = drw("vlrlista")
                                End If
                            End If
                        End If
                    End If
                End If

                If dtt_itemsCatalogo.Columns.Contains("vlrbase") Then
                    'validacion de vacio diferente de cadena vacia
                    If drw("vlrbase").ToString <> "" Then
                        ' CDbl keeps the decimals, so 12.6 stays 12.6.
                        .a_dbl_vrbase = CDbl(drw("vlrbase"))
                    End If
                End If

                'END - FECHA 10-04-2014 -----------------------------------------------------------------------------------------------------------
                'BEGIN - FECHA 17-04-2014 ------------------------------------------------------------------------------------------------------------------------------------
                If drw("porcedescuento").ToString <> "" Then
                    ' Only a positive percentage is kept; zero, negative or blank becomes -1.
                    ' Example: "5" gives 5, "0" gives -1.
                    If CDbl(drw("porcedescuento")) > 0 Then
                        .a_dbl_porcdescuento = drw("porcedescuento")
                    Else
                        .a_dbl_porcdescuento = -1
                    End If
                Else
                    .a_dbl_porcdescuento = -1
                End If
                'END - FECHA 17-04-2014 ------------------------------------------------------------------------------------------------------------------------------------

                '180612 - 1.4.2
                If drw("precio").ToString <> "" Then
                    ' The document and its currency are loaded for each row that has a price.
                    Dim doc As New capadatos.samm_datos.doc_documento(p_idDocumento, 1)

                    Dim gen_moneda As New capadatos.samm_datos.gen_moneda(doc.a_int_id_moneda, 1)
                    ' Drops the currency abbreviation from the shown price and keeps the text
                    ' before it. Example: "1500USD" with abbreviation "USD" gives "1500".
                    Dim DblPrecio() As String = drw("precio").ToString.Split(gen_moneda.a_str_abreviatura)
                    If DblPrecio.Length > 0 Then
                        .a_dbl_valorUnitarioPlaneado = DblPrecio(0)
                    Else
                        .a_dbl_valorUnitarioPlaneado = drw("precio")
                    End If
                End If
                '1.4.2 - 180612

                If drw("porciva").ToString <> "" Then .a_dbl_porciva = drw("porciva")
                If drw("descuento").ToString <> "" Then .a_dbl_porcdto = drw("descuento")
                If drw("id_centroCosto").ToString <> "" Then .a_int_id_centroCosto = drw("id_centroCosto")
                If drw("id_incoterm").ToString <> "" Then .a_int_id_incoterm = drw("id_incoterm")
                ' The cantidad set here is replaced by the document-type rules that follow. If
                ' both flags allow it, cantidad is taken as is; otherwise it is compared with
                ' cantidadPadre and set to -1 when it breaks the limit. Example: cantidadPadre 10,
                ' cantidad 12 and puedeSerMayor False gives -1.
                If drw("cantidad").ToString <> "" Then .a_dbl_cantidadPlaneado = drw("cantidad")
                '180714 - 1.4.10
                If drw("cantAuxiliar").ToString <> "" Then .a_dbl_cantAuxiliar = drw("cantAuxiliar")
                '1.4.10 - 180714

                If bol_puedeSerMayor And bol_puedeSerMenor Then
                    
                    .a_dbl_cantidadPlaneado = drw("cantidad")
                ElseIf Not bol_puedeSerMayor And Not bol_puedeSerMenor Then
                   
                    ' Neither larger nor smaller allowed: the quantity must equal the parent
                    ' quantity.
                    If CDbl(drw("cantidadPadre")) = CDbl(drw("cantidad")) Then                        
                        .a_dbl_cantidadPlaneado = drw("cantidad")
                    Else
                        
                        .a_dbl_cantidadPlaneado = -1
                    End If

                ElseIf Not bol_puedeSerMayor Then
                   
                    ' Only smaller allowed: a quantity up to the parent's is kept.
                    If CDbl(drw("cantidadPadre")) >= CDbl(drw("cantidad")) Then
                        .a_dbl_cantidadPlaneado = drw("cantidad")
                    Else
                        
                        .a_dbl_cantidadPlaneado = -1
                    End If
                Else
                    If Not bol_puedeSerMenor Then
                        
                        ' Only larger allowed: a quantity from the parent's upward is kept.
                        If CDbl(drw("cantidadPadre")) <= CDbl(drw("cantidad")) Then
                            itd.a_dbl_cantidadPlaneado = drw("cantidad")
                        Else                            
                            itd.a_dbl_cantidadPlaneado = -1
                        End If
                    End If
                End If

                If dtt_itemsCatalogo.Columns.Contains("detalle") Then .a_str_detalle = drw("detalle")
                ' Each item is saved twice, flag True then False. Any returned text is appended to
                ' str_res, and a non-empty str_res later skips the non-catalogue pass and the
                ' totalizing.
                str_res &= f_str_guardarItemDocumento(itd, p_enu_idTipoDocumento, True, Nothing, p_uid, .f_str_getEid(), p_idUsuario, False, -1, 0, "")
                str_res &= f_str_guardarItemDocumento(itd, p_enu_idTipoDocumento, False, Nothing, p_uid, .f_str_getEid(), p_idUsuario, False, -1, 0, "") 'para que se guarde el movimiento

                'actualizar el record y guardarlo.
                drw("descuento_P") = .a_dbl_dtoPlaneado
                drw("descuento_E") = .a_dbl_dtoEjecutado
                drw("iva_P") = .a_dbl_ivaPlaneado
                drw("iva_E") = .a_dbl_ivaEjecutado
                drw("subtotal_P") = .a_dbl_subtotalPlaneado
                drw("subtotal_E") = .a_dbl_subtotalEjecutado
                drw("total_P") = .a_dbl_totalPlaneado
                drw("total_E") = .a_dbl_totalEjecutado
                drw("costo_P") = .a_dbl_costoPlaneado
                drw("costo_E") = .a_dbl_costoEjecutado
                drw("cantidad_E") = .a_dbl_cantidadEjecutado
            End With
        Next

        ' From here dvw reads the catalogue copy that now holds the saved values.
        dvw.Table = dtt_itemsCatalogo 'SIGUIENTE

        ' Non-catalogue rows are processed only when every catalogue save returned no message.
        If str_res = "" Then

            'ITEMS NO CATALOGO.
            '-----------------
            For Each drw As Data.DataRow In dtt_itemsNOCatalogo.Rows
                'CREAR ITEMS DE DOCUMENTO.
                itd = New capadatos.samm_datos.doc_itemDocumento(drw("id"), p_idUsuario)
                ' Reset on every row, so a row with no tempario link never inherits the previous
                ' row's flag.
                bol_facturarTodoTempario = False
                ' The id is compared as quoted text against the id_itemDocumento column.
                dve_catalogo_tempario.RowFilter = "id_itemDocumento='" & drw("id") & "'"
                If dve_catalogo_tempario.ToTable.Rows.Count > 0 Then
                    ' Only the first link found for this item decides the facturaTodo flag.
                    bol_facturarTodoTempario = dve_catalogo_tempario.ToTable.Rows(0)("cat_catalogo.tempario_facturaTodo")
                End If

                'SE AGREGA LA VALIDACION PARA EL TEMPARIO, YA QUE EL VALOR DEL ITEM DEL
                'TEMPARIO SE ESTA OBTENIENDO DESDE EL TOTAL DEL MISMO TEMPARIO
                'VARIABLE PARA SABER QUE SI ES LA CONSOLIDACION DE TEMPARIO
                Dim bol_obtenerTotalPadre As Boolean =
                    (Not CBool(drw("esTempario")) Or
                    (CBool(drw("esTempario")) And
                    Not bol_facturarTodoTempario))

                'CALCULAR.
                s_actualizarFila(drw, DblCantidadPadre, DblCantidad, DblValorUnitario, DblSubtotal, DblIva, DblDescuento, DblTotal, DblCosto, DblSubtotalFact, DblIvaFact, DblTotalFact)
                ' Collects this row's direct children: catalogue children from the copy and
                ' non-catalogue children from the same table, merged and passed to
                ' calcularCategorias together with bol_obtenerTotalPadre.
                dvw.RowFilter = "id_sup='" & drw("id") & "'"
                ' Sort and row-state filter are set again on each pass before the id_sup filter.
                dtt_itemsNOCatalogo.DefaultView.Sort = "nivel desc,id_sup desc,id_catalogo desc"
                dtt_itemsNOCatalogo.DefaultView.RowStateFilter = DataViewRowState.CurrentRows
                dtt_itemsNOCatalogo.DefaultView.RowFilter = "id_sup='" & drw("id") & "'"
                Dim dtt_totalPadre As Data.DataTable = dvw.ToTable
                dtt_totalPadre.Merge(dtt_itemsNOCatalogo.DefaultView.ToTable)
                calcularCategorias(drw, dtt_totalPadre, bol_obtenerTotalPadre)

                'CREAR ITEMS DE DOCUMENTO.
                With itd
                    .a_str_itemDocumento = drw("item")
                    ' A DBNull cantAuxiliar has an empty ToString, so a missing value becomes 1.
                    If drw("cantAuxiliar") Is Nothing Or drw("cantAuxiliar").ToString = "" Then
                        .a_dbl_cantAuxiliar = 1
                    Else
                        .a_dbl_cantAuxiliar = drw("cantAuxiliar")
                    End If
                    ' bol_obtenerTotalPadre is True for non-tempario rows and for tempario rows
                    ' without facturaTodo; those rows take their planned values straight from the
                    ' row.
                    If bol_obtenerTotalPadre Then
                        ' When the item has a tempario applied, the unit price is derived from the
                        ' row subtotal. Example: subtotal_P 300 and cantidad 4 give 75. The
                        ' cantidad check avoids dividing by zero.
                        If int_idTemparioAplicado(itd, dve_catalogo_tempario) > 0 And (CDbl(drw("cantidad")) <> 0) Then
                            .a_dbl_valorUnitarioPlaneado = CDbl(drw("subtotal_P")) / CDbl(drw("cantidad"))
                        End If
                        .a_dbl_porcdto = drw("descuento")
                        .a_dbl_cantidadPlaneado = drw("cantidad")
                        .a_dbl_cantidadEjecutado = drw("cantidad_E")
                        'valores para guardar
                        .a_dbl_dtoPlaneado = drw("descuento_P")
                        'valores para guardar
                        .a_dbl_ivaPlaneado = drw("iva_P")
                        'valores para guardar
                        .a_dbl_subtotalPlaneado = drw("subtotal_P")
                        'valores para guardar
                        .a_dbl_totalPlaneado = drw("total_P")
                        .a_dbl_costoPlaneado = drw("costo_P")
                    Else
                        '190612
                        'al entrar acá se usa valor del tempario, si coincide podemos tomarlo del padre
                        tmpObj = New capadatos.samm_datos.cat_catalogo_tempario(dve_catalogo_tempario.ToTable.Rows(0)("tempario"), 0)
                        ' A tempario with no sale price falls back to the row's values, as in the
                        ' other branch.
                        If tmpObj.a_dbl_precioVenta = 0 Then
                            .a_dbl_porcdto = drw("descuento")
                            .a_dbl_cantidadPlaneado = drw("cantidad")
                            .a_dbl_cantidadEjecutado = drw("cantidad_E")
                            .a_dbl_dtoPlaneado = drw("descuento_P")
                            .a_dbl_ivaPlaneado = drw("iva_P")
                            .a_dbl_subtotalPlaneado = drw("subtotal_P")
                            .a_dbl_totalPlaneado = drw("total_P")
                            .a_dbl_costoPlaneado = drw("costo_P")
                            If drw("cantAuxiliar") Is Nothing Or drw("cantAuxiliar").ToString = "" Then
                                .a_dbl_cantAuxiliar = 1
                            Else
                                .a_dbl_cantAuxiliar = drw("cantAuxiliar")
                            End If
                        Else

                            ' The tempario sale price is the unit value unless f_dbl_cobrar
                            ' supplies one below.
                            Dim valor As Double = tmpObj.a_dbl_precioVenta
                            'CONDICION EN EL TEMPARIO PARA LOS ITEMS TEMPARIOS
                            If int_idTemparioAplicado(itd, dve_catalogo_tempario) > 0 And (CDbl(drw("cantidad")) <> 0) Then
                                ' The item carries the tempario id only for the f_dbl_cobrar call
                                ' and is set back to 0 before saving.
                                .a_int_id_catalogo = tmpObj.a_int_id()
                                valor = f_dbl_cobrar(tmpObj, itd, New capadatos.samm_datos.doc_documento(itd.a_int_id_documento, 0).a_int_id_tipodocumento, p_uid, p_eid, p_idUsuario)
                                .a_dbl_valorUnitarioPlaneado = valor
                                .a_int_id_catalogo = 0
                            End If
                            If drw("cantAuxiliar") Is Nothing Or drw("cantAuxiliar").ToString = "" Then
                                .a_dbl_cantAuxiliar = 1
                            Else
                                .a_dbl_cantAuxiliar = drw("cantAuxiliar")
                            End If
                            .a_dbl_porcdto = drw("descuento")
                            .a_dbl_porciva = drw("porciva")
                            .a_dbl_cantidadPlaneado = drw("cantidad")
                            ' The planned subtotal is the consolidated children's sum plus this
                            ' tempario's own value times cantidad and cantAuxiliar.
                            .a_dbl_subtotalPlaneado = f_dbl_sumarItemsConslidados(drw, dtt_itemsNOCatalogo.DefaultView, dvw.Table.DefaultView) + (valor * .a_dbl_cantidadPlaneado * .a_dbl_cantAuxiliar)
                            ' The discount applies only to the tempario's own value and not to the
                            ' consolidated sum. Example: consolidated 200, value 50, quantity 2,
                            ' cantAux 1, 10% discount and 19% IVA give subtotal 300, discount 10,
                            ' net 290, IVA 55.1 and total 345.1.
                            .a_dbl_dtoPlaneado = (valor * .a_dbl_cantidadPlaneado * .a_dbl_cantAuxiliar * .a_dbl_porcdto) / 100
                            .a_dbl_subtotalPlaneado -= .a_dbl_dtoPlaneado
                            .a_dbl_ivaPlaneado = (.a_dbl_subtotalPlaneado * .a_dbl_porciva) / 100
                            .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado + .a_dbl_ivaPlaneado
                            .a_dbl_costoPlaneado = drw("costo_P")

                            Dim docCotizacion As New capadatos.samm_datos.doc_documento_cotizacion(p_idDocumento, p_idUsuario)
                            If docCotizacion.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion Then
                                If docCotizacion.a_bol_esAIU Then
                                    '1.4.1 - 190612
                                    .a_dbl_ivaPlaneado = 0
                                    .a_dbl_totalEjecutado = .a_dbl_subtotalEjecutado + .a_dbl_subtotalEjecutado * (docCotizacion.a_dbl_procentajeU / 100) + .a_dbl_subtotalEjecutado * (docCotizacion.a_dbl_procentajeA / 100) + .a_dbl_subtotalEjecutado * (docCotizacion.a_dbl_procentajeI / 100)
                                    .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado + .a_dbl_subtotalPlaneado * (docCotizacion.a_dbl_procentajeU / 100) + .a_dbl_subtotalPlaneado * (docCotizacion.a_dbl_procentajeA / 100) + .a_dbl_subtotalPlaneado * (docCotizacion.a_dbl_procentajeI / 100)
                                End If
                            End If



                        End If
                    End If
                    ' Executed values always come from the row, whichever branch set the planned
                    ' values.
                    .a_dbl_subtotalEjecutado = drw("subtotal_E")
                    .a_dbl_dtoEjecutado = drw("descuento_E")
                    .a_dbl_ivaEjecutado = drw("iva_E")
                    .a_dbl_totalEjecutado = drw("total_E")
                    .a_dbl_costoEjecutado = drw("costo_E") '190612 - 1.4.1 
                    'guardar items.
                    str_res &= f_str_guardarItemDocumento(itd, p_enu_idTipoDocumento, True, p_uid, p_eid, p_idUsuario, 0, "")
                    str_res &= f_str_guardarItemDocumento(itd, p_enu_idTipoDocumento, False, p_uid, p_eid, p_idUsuario, 0, "") 'para que se guarde el movimiento
                End With
            Next
        End If

        ' Totalizing runs only when the input had rows and no save returned a message. It uses the
        ' document id of the last item handled, first for normal items (False) and then for cost
        ' items (True).
        If p_dtt.Rows.Count > 0 And str_res = "" Then
            'totalizar documento.
            'items normales
            str_res &= f_str_totalizarDocumento(itd.a_int_id_documento, False, p_eid, p_idUsuario)
            'items de costo
            str_res &= f_str_totalizarDocumento(itd.a_int_id_documento, True, p_eid, p_idUsuario)
        End If

        ' An empty string means every save and totalization returned no message.
        Return str_res
    End Function

End Class
