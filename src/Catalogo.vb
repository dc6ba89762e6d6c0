' Groups service routines over catalog items: tempario activities and their supports, price lists,
' warehouse stock records, document items and report lookup. The tropicalization routines set each
' activity detail's tropicalized quantity in one of three ways: from the sum of its support
' durations, from the average executed quantity in closed documents, or from a percentage of its
' standard quantity. Write routines build filter strings, load one record at a time, change fields
' and call its save method, which returns "" on success and a message otherwise. Price routines
' return DataTables whose columns are aliased to the same names, so results from different tables
' can be merged.
Imports capadatos.samm_datos

Public Module Catalogo

    ''' <summary>
    ''' Returns the highest tropicalized quantity among the tempario details that use the given
    ''' catalog, or -1 when none has one. The -1 keeps "no value" apart from a real 0.
    ''' </summary>
    Public Function f_dbl_tiempoTropicalizado(ByVal p_int_id_actividad As Integer, ByVal p_str_eid As String) As Double
        Dim dtt_actividadExistente As DataTable = cat_detalleTempario.f_dttcat_detalleTemparios("id_catalogo=" & p_int_id_actividad, "1", "max(cantidadTropicalizada)", p_str_eid)
        If dtt_actividadExistente.Rows.Count > 0 Then
            ' An aggregate over no matching rows comes back as DBNull, not as an empty table, so
            ' the Rows.Count check alone is not enough; the type name is compared before the cast
            ' so that DBNull never reaches CType.
            If Not dtt_actividadExistente.Rows(0).Item(0).GetType().ToString() = "System.DBNull" Then
                Return CType(dtt_actividadExistente.Rows(0).Item(0), Double)
            End If
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Dada un temparaio tropicaliza todas sus actividades 28/10/2014
    ''' </summary>
    ''' <param name="p_int_idTempario"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function f_str_tropicalizarActividades(ByVal p_int_idTempario As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim dtt_actividadesTempario As DataTable
        Dim str_resultado As String = ""
        ' Only details whose catalog subtype belongs to the Activity catalog type are loaded;
        ' spare parts and other items in the same tempario are left out.
        dtt_actividadesTempario = cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario]=" & p_int_idTempario & " and cat_catalogo_id_subtipocatalogo in (select id from cat_subtipocatalogo where id_tipocatalogo = " & SubTipoCatalogo.Actividad & ")", "", "id,id_catalogo", p_str_eid)

        If dtt_actividadesTempario.Rows.Count > 0 Then
            ' All supports for every loaded detail are read in one query, and the DataView is
            ' refiltered per detail below, so there is one query in all rather than one per
            ' activity.
            Dim dtv_soportes As New DataView(cat_soporteActividad.f_dttcat_soporteActividades("id_detalletempario In (" + Miscelanea.f_str_campoToComas(dtt_actividadesTempario, cat_detalleTempario.Columnas.id, ",") + ")", "", "id_detalletempario,duracion", p_str_eid))
            Dim obj_actividadTemp As cat_detalleTempario
            For Each drr_detalleTempario As DataRow In dtt_actividadesTempario.Rows
                dtv_soportes.RowFilter = "id_detalletempario=" & drr_detalleTempario("id").ToString()
                ' Details with no supports are skipped and keep their current tropicalized
                ' quantity, rather than being reset to 0.
                If dtv_soportes.Count > 0 Then
                    obj_actividadTemp = New cat_detalleTempario(CType(drr_detalleTempario("id"), Integer), p_int_idUsuario)
                    ' The quantity is reset before the sum so that the result is only the total of
                    ' the current supports. Example: supports of 0.5 and 1.25 give 1.75, whatever
                    ' the stored value was.
                    obj_actividadTemp.a_dbl_cantidadTropicalizada = 0
                    For contador As Integer = 0 To dtv_soportes.Count - 1
                        obj_actividadTemp.a_dbl_cantidadTropicalizada += CType(dtv_soportes.Item(contador)("duracion"), Double) 'ojo no tener encuenta orden 
                    Next
                    ' Messages from every update are concatenated and the loop keeps going after a
                    ' failure, so an empty result means each update returned "".
                    str_resultado = str_resultado + obj_actividadTemp.f_strActualizar(Nothing)
                End If
            Next
        End If
        Return str_resultado
    End Function
    ''' <summary>
    ''' Dado un catalogo verifica si este se encuentra en algun temario 29/10/2014
    ''' </summary>
    ''' <param name="p_int_idCatalogo"></param>
    ''' <param name="p_int_idSistema"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function f_bln_elementoEnCatalogo(ByVal p_int_idCatalogo As String, ByVal p_int_idSistema As Integer, ByVal p_int_idTempario As Integer) As Boolean
        Dim dtt_catalogosTempario As DataTable
        ' The caller's text is reduced to a clean integer list before it goes into the IN clause.
        ' When nothing numeric is left, False is returned without querying, which also avoids an
        ' empty "in ()".
        Dim str_idsCatalogo As String = f_str_listaEnteros(p_int_idCatalogo)
        If str_idsCatalogo = "" Then Return False
        dtt_catalogosTempario = cat_detalleTempario.f_dttcat_detalleTemparios("id_sistema=" & p_int_idSistema & " and id_catalogo in (" & str_idsCatalogo & ") and [id_catalogo.tempario]=" & p_int_idTempario, "", "id", "")
        Return dtt_catalogosTempario.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Splits on commas, trims each piece and keeps only the pieces Long.TryParse accepts, writing
    ''' them back in invariant form. Example: " 007, x,12" gives "7,12"; Nothing or "" gives "".
    ''' </summary>
    Private Function f_str_listaEnteros(ByVal p_str_lista As String) As String
        Dim lst_valores As New System.Collections.Generic.List(Of String)
        If p_str_lista IsNot Nothing Then
            For Each str_valor As String In p_str_lista.Split(","c)
                Dim lng_valor As Long
                If Long.TryParse(str_valor.Trim(), lng_valor) Then
                    lst_valores.Add(lng_valor.ToString(System.Globalization.CultureInfo.InvariantCulture))
                End If
            Next
        End If
        Return String.Join(",", lst_valores)
    End Function

    ''' <summary>
    ''' Sets each activity's tropicalized quantity to the average executed quantity of that catalog
    ''' on documents closed strictly between the two dates (both bounds are exclusive). Both the
    ''' supports and the detail are rescaled. Processing stops at the first error message, and that
    ''' message is returned; "" means every update succeeded.
    ''' </summary>
    Public Function f_str_tropicalizarPorHistorico(ByVal p_int_idTempario As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eidItemDocumento As String, ByVal p_str_eidEstadoTipoDocumento As String, ByVal p_str_eidDetalleTempario As String, ByVal p_dat_fechaDesde As Date, ByVal p_dat_fechaHasta As Date) As String
        Dim dtt_documentosHistorico As DataTable
        Dim obj_itemTempario As cat_detalleTempario
        Dim dtv_temparios As DataView
        Dim str_mensaje As String

        'Documentos cerrados o ppresupuestados
        dtt_documentosHistorico = doc_itemDocumento.f_dttdoc_itemDocumentos("id_catalogo in " & _
                                                                            "(select id_catalogo from cat_detalleTempario " & _
                                                                            "where active=1 and [id_catalogo.tempario]=" & p_int_idTempario & ") and doc_documento_fechaCierre_ff<" & Idae.f_str_fechaBD(p_dat_fechaHasta) & " and doc_documento_fechaCierre_ff>" & _
                                                                            Idae.f_str_fechaBD(p_dat_fechaDesde) & " and doc_documento_id_estadoTipoDocumento=" & Documento.f_int_estadoDocumento("CER", enu_TipoDocumento.CierreOts, p_str_eidEstadoTipoDocumento) & _
                                                                            ")" & _
                                                                            " group by(id_catalogo", "id_catalogo", "id_catalogo,avg(cantidadEjecutado)as cantidad", p_str_eidItemDocumento)

        ' The view holds every activity detail of the tempario. It is refiltered by catalog for
        ' each historical row, so a catalog that appears in several details of the tempario
        ' updates each one.
        dtv_temparios = New DataView(cat_detalleTempario.f_dttcat_detalleTemparios("cat_catalogo_id_subtipoCatalogo in (select id from cat_subtipoCatalogo where id_tipoCatalogo=" & enu_tipoCatalogo.actividad & ") and [id_catalogo.tempario]=" & p_int_idTempario, "id_catalogo", "id,id_catalogo", p_str_eidDetalleTempario))
        str_mensaje = ""
        For Each drs_actividad As DataRow In dtt_documentosHistorico.Rows
            If CType(drs_actividad("cantidad"), Double) > 0 Then 'no se tienen encuenta actividades que existan en temparios pero no han sido usados en estdoCerrado o p
                dtv_temparios.RowFilter = "id_catalogo=" & drs_actividad("id_catalogo").ToString()
                ' ToTable copies the filtered rows, so the inner loop works on a snapshot that no
                ' later RowFilter change can alter.
                For Each drs_DetalleTempario As DataRow In dtv_temparios.ToTable.Rows
                    obj_itemTempario = New cat_detalleTempario(CType(drs_DetalleTempario("id"), Integer), p_int_idUsuario)
                    str_mensaje = f_str_actualizarSoporte(obj_itemTempario, CType(drs_actividad("cantidad"), Double), p_int_idUsuario)
                    obj_itemTempario.a_dbl_cantidadTropicalizada = CType(drs_actividad("cantidad"), Double)
                    ' The detail is saved only when all of its supports were saved. A support
                    ' failure leaves the detail's stored quantity as it was.
                    If str_mensaje = "" Then str_mensaje = obj_itemTempario.f_strActualizar(Nothing)
                    If Not str_mensaje = "" Then Exit For
                Next
                ' The outer exit stops all further catalogs after the first message. Records
                ' already saved before the failure are not undone here.
                If Not str_mensaje = "" Then Exit For
            End If

        Next
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Scales every support duration of a detail by new quantity / current tropicalized quantity,
    ''' so the supports keep their proportions and add up to the new quantity. Returns the first
    ''' save message, or "".
    ''' </summary>
    Public Function f_str_actualizarSoporte(ByVal p_detalle As cat_detalleTempario, ByVal p_dbl_duracion As Double, ByVal p_int_idUsuario As Integer) As String
        Dim dtt_soporteActividad As DataTable
        Dim obj_soporteActividad As cat_soporteActividad
        Dim str_mensaje As String = ""

        ' The supports are read with the detail's own eid, so they come from the same source the
        ' detail was loaded from.
        dtt_soporteActividad = cat_soporteActividad.f_dttcat_soporteActividades("id_detalleTempario=" & p_detalle.a_int_id, "", "id,duracion", p_detalle.f_str_getEid())
        For Each drw_soporteActividad As DataRow In dtt_soporteActividad.Rows
            obj_soporteActividad = New cat_soporteActividad(drw_soporteActividad("id"), p_int_idUsuario)
            ' The ratio uses the detail's tropicalized quantity as it stands at the call, so
            ' callers pass the detail before changing it. When that quantity is 0 there is no
            ' ratio, and the supports keep their durations. Example: duration 0.5, new 4 and
            ' current 2 give 1.0.
            If p_detalle.a_dbl_cantidadTropicalizada = 0 Then Exit For
            obj_soporteActividad.a_dbl_duracion = obj_soporteActividad.a_dbl_duracion * (p_dbl_duracion / p_detalle.a_dbl_cantidadTropicalizada)
            str_mensaje = obj_soporteActividad.f_strActualizar(Nothing)
            ' Processing stops at the first failed save; the supports before it keep their new
            ' durations.
            If Not str_mensaje = "" Then Exit For
        Next
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Sets every activity's tropicalized quantity to its standard quantity increased by the given
    ''' percentage. Example: standard 2 with 25 gives 2 × 125 / 100 = 2.5; with -10 it gives 1.8;
    ''' with -100 it gives 0. The first failed save stops the loop, and its message is returned.
    ''' </summary>
    Public Function f_str_tropicalizarPorPorcentaje(ByVal p_int_idTempario As Integer, ByVal p_int_idUsuario As Integer, ByVal p_dbl_porcentaje As Double, ByVal p_eid_detalleTempario As String) As String
        Dim dtt_temparios As DataTable
        Dim obj_itemTempario As cat_detalleTempario
        Dim str_mensaje As String = ""
        dtt_temparios = cat_detalleTempario.f_dttcat_detalleTemparios("cat_catalogo_id_subtipoCatalogo in (select id from cat_subtipoCatalogo where id_tipoCatalogo=" & enu_tipoCatalogo.actividad & ") and [id_catalogo.tempario]=" & p_int_idTempario, "", "id", p_eid_detalleTempario)
        For Each drw_itemTempario As DataRow In dtt_temparios.Rows
            obj_itemTempario = New cat_detalleTempario(CType(drw_itemTempario("id"), Integer), p_int_idUsuario)
            obj_itemTempario.a_dbl_cantidadTropicalizada = obj_itemTempario.a_dbl_cantidadEstandar * ((100 + p_dbl_porcentaje) / 100)
            str_mensaje = obj_itemTempario.f_strActualizar(Nothing)
            If Not str_mensaje = "" Then Exit For
        Next
        Return str_mensaje
    End Function

    ''' <summary>
    ''' Returns the name of another catalog that already uses the inventory code, or "" when the
    ''' code is free. Excluding p_int_idActual lets a record keep its own code when it is edited.
    ''' </summary>
    Public Function f_str_validarCodigo(ByVal p_str_codigo As String, ByVal p_int_idActual As Integer, ByVal p_str_eidCatalogo As String) As String
        Dim dtt_catalogos As DataTable
        ' Single quotes are doubled so the code stays one SQL string literal; for example, A'B
        ' becomes A''B.
        dtt_catalogos = cat_catalogo.f_dttcat_catalogos("id<> " & p_int_idActual & " and codigoInventario='" & Replace(p_str_codigo, "'", "''") & "'", "", "id,catalogo", p_str_eidCatalogo)
        If dtt_catalogos.Rows.Count > 0 Then
            Return dtt_catalogos.Rows(0).Item(cat_catalogo.Columnas.catalogo).ToString
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Dado un catalogo, un tercero, una moneda unas resulta la listasde precio inferidas la id de estas y sus porcentajes de descuento 19/11/2014
    ''' </summary>
    ''' <param name="p_int_idCatalogo"></param>
    ''' <param name="p_int_moneda"></param>
    ''' <param name="p_int_tercero"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function f_dtt_listasDePrecioXCatalogo(ByVal p_int_idCatalogo As Integer, ByVal p_int_moneda As Integer, ByVal p_int_tercero As Integer) As DataTable
        Dim dtt_idCatalogos As DataTable
        Dim dtt_idCatalogosTipo As DataTable
        Dim dtt_esprivado As DataTable

        Dim obj_catalogo As New cat_catalogo(p_int_idCatalogo, 1)
        Dim dtt_res As New DataTable
        ' The catalog and all three price queries use the fixed eid "01" rather than one passed in
        ' by the caller.
        Dim str_eidCatalogo As String = "01"
        Dim str_where As String
        Dim str_where2 As String
        '11/10/2019 listas de precio de catalogo 
        Dim str_where_para_lista_precio_Catalogo = "id_catalogo  = " & p_int_idCatalogo & " and active =  1 and ((id_listaprecio in (select id_listaprecio from ter_tercero_listaprecio where id_tercero = " & p_int_tercero & " and active  =  1  ) AND CAT_LISTAPRECIO_ESPRIVADO=1 ) OR cat_listaprecio_esprivado = 0 ) and active = 1 and cat_listaprecio_id_moneda =" & p_int_moneda & ""
        ' The aliases here (precioventa, id_listaprecio, lista_precio, catalogo_listaprecio,
        ' id_moneda, vlr_base, porcentaje) are repeated in the other two queries so that
        ' DataTable.Merge lines up their columns. Prices from this source are used as stored, with
        ' porcentaje 0.
        dtt_esprivado = cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios(str_where_para_lista_precio_Catalogo, "", "CAST(precioventa AS float) as precioventa ,id_listaprecio,cat_listaprecio_listaprecio as lista_precio,catalogo_listaprecio, cat_listaprecio_id_moneda as id_moneda,CAST (cat_catalogo_precioventa AS FLOAT) as vlr_base ,CAST(0 AS FLOAT) as porcentaje", str_eidCatalogo)
        If dtt_esprivado.Rows.Count > 0 Then
            dtt_res = dtt_esprivado
        End If
        If dtt_res IsNot Nothing AndAlso dtt_res.Rows.Count > 0 Then
            ' Lists that already have an explicit catalog price are excluded from the type-level
            ' query so that no list appears twice; "1 = 1" keeps the AND chain valid when there is
            ' nothing to exclude.
            str_where = "and  id_listaprecio not in(" & Miscelanea.f_str_campoToComas(dtt_res, "id_listaprecio", ",") & ")"
        Else
            str_where = "and 1 = 1"
        End If

        'ListaPrecio Catalogo_TipoCatalogo_listaPrecio
        str_where = " porcentaje > 0  " & str_where & "  and id_tipocatalogo  = " & obj_catalogo.a_int_id_tipoCatalogo & " and active =  1 and ((id_listaprecio in (select id_listaprecio from ter_tercero_listaprecio where id_tercero = " & p_int_tercero & " and active  =  1 ) AND CAT_LISTAPRECIO_ESPRIVADO=1) OR cat_listaprecio_esprivado = 0 ) and active = 1 and cat_listaprecio_id_moneda = " & p_int_moneda & ""
        Dim str_filtro As String = ""

        'Precargar Listas de precio 
        'Listado Lista PRecioCreado Para el CATALOGO
        dtt_idCatalogosTipo = cat_tipoCatalogo_listaPrecio.f_dttcat_tipoCatalogo_listaPrecios(str_where, str_filtro, " cast( (" & CStr(obj_catalogo.a_dbl_precioVenta).Replace(",", ".") & " - " & "(" & CStr(obj_catalogo.a_dbl_precioVenta).Replace(",", ".") & "*(porcentaje/100))) as float) as precioventa,id_listaprecio,cat_listaprecio_listaprecio as lista_precio,'' as catalogo_listaprecio, cat_listaprecio_id_moneda as id_moneda, CAST (" & CStr(obj_catalogo.a_dbl_precioVenta).Replace(",", ".") & " AS FLOAT) as vlr_base,CAST( porcentaje AS FLOAT)as porcentaje", str_eidCatalogo)
        If dtt_idCatalogosTipo.Rows.Count > 0 Then
            If dtt_res IsNot Nothing AndAlso dtt_res.Rows.Count > 0 Then
                ' A copy is merged, so rows are added to the accumulated table while the query
                ' result stays separate from it.
                dtt_res.Merge(dtt_idCatalogosTipo.Copy)
            Else
                dtt_res = dtt_idCatalogosTipo
            End If
        End If

        'Traer Lista_Precio pues no han sido cargadas
        If dtt_res IsNot Nothing AndAlso dtt_res.Rows.Count > 0 Then
            ' This exclusion covers the lists from both earlier sources. Here the column is named
            ' id because the query reads the price list table directly.
            str_where2 = "and id not in(" & Miscelanea.f_str_campoToComas(dtt_res, "id_listaprecio", ",") & ") "
        Else
            str_where2 = " AND 1 = 1"
        End If
        Dim str_select2 As String
        str_filtro = ""

        ' The filter is <> 0 rather than > 0, so a negative discount is kept and raises the price:
        ' base 200 at -10 gives 220.
        str_where2 = " porcentajeDescuento <> 0 " & str_where2 & "  and  ( id  in (select id_listaprecio from ter_tercero_listaprecio where id_tercero = " & p_int_tercero & " and active =  1 AND ESPRIVADO=1 )  or esprivado = 0) and active = 1 and id_moneda = " & p_int_moneda & ""

        str_select2 = " cast(" & CStr(obj_catalogo.a_dbl_precioVenta).Replace(",", ".") & " - " & "(" & CStr(obj_catalogo.a_dbl_precioVenta).Replace(",", ".") & " *( porcentajedescuento/100) ) as float) as precioventa,id as id_listaprecio,listaprecio as lista_precio, '' as catalogo_listaprecio, id_moneda,cast (" & CStr(obj_catalogo.a_dbl_precioVenta).Replace(",", ".") & " as float) as vlr_base,cast(porcentajedescuento as float) as porcentaje"
        dtt_idCatalogos = cat_listaPrecio.f_dttcat_listaPrecios(str_where2, str_filtro, str_select2, str_eidCatalogo)
        If dtt_idCatalogos.Rows.Count > 0 Then
            If dtt_res IsNot Nothing AndAlso dtt_res.Rows.Count > 0 Then
                dtt_res.Merge(dtt_idCatalogos.Copy)
            Else
                dtt_res = dtt_idCatalogos
            End If
        End If
        ' When no source yields rows, the empty DataTable created at the start is returned; it has
        ' no columns.
        Return dtt_res
    End Function

    ''' <summary>
    ''' Dado un catalogo y una bodega resulta los precios de compra del catalogo en la bodega 19/11/2014
    ''' </summary>
    ''' <param name="p_int_idCatalogo"></param>
    ''' <param name="p_int_idBodega"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function dtt_preciosCompraXCatalogo(ByVal p_int_idCatalogo As Integer, ByVal p_int_idBodega As Integer, ByVal p_str_eidCatalogo As String) As DataTable
        ' The purchase cost for the warehouse is returned under the same aliases as the price list
        ' rows, with the warehouse name as lista_precio and 0 for id_listaprecio and porcentaje.
        ' No id_moneda column is selected.
        Return cat_catalogo_bodega.f_dttcat_catalogo_bodegas("id_catalogo=" & p_int_idCatalogo & " and id_bodega=" & p_int_idBodega, "1", "gen_bodega_bodega as lista_precio, costo as precioventa,'' as catalogo_listaprecio,0 as id_listaprecio,cat_catalogo_precioVenta as vlr_base, 0 as porcentaje", p_str_eidCatalogo)
    End Function
    ''' <summary>
    ''' Obtiene el porcentaje de descuento del catalogo en las listas de precio del tercero del documento
    ''' </summary>
    ''' <param name="p_int_id_documento"></param>
    ''' <param name="p_int_id_catalogo"></param>
    ''' <param name="p_int_moneda"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function dtt_preciosCompraXCatalogoDTO(ByVal p_int_id_documento As Integer, ByVal p_int_id_catalogo As Integer, ByVal p_int_moneda As Integer) As String
        ' The document, the third party, the price lists and the catalog price rows are all read
        ' with the fixed eid "01".
        Dim obj_documento As New doc_documento(p_int_id_documento, "01")
        Dim obj_tercero As New ter_tercero(obj_documento.a_int_id_tercero_cliente, "01")
        Dim int_id_listaprecio As String = ""
        'Facturas
        If obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.entrada Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ordenCompra Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.traslado Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.alquiler Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.gasto Then
            Dim str_ids As String
            Dim obj_listaprecio As cat_listaPrecio
            Dim dtt_listaprecioCatalogo As DataTable
            str_ids = Miscelanea.f_str_campoToComas((ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in (" & obj_documento.a_int_id_tercero_cliente & ")", "", "", "")), ter_tercero_listaprecio.Columnas.id_listaprecio, ",")
            If str_ids <> "" Then
                For Each str_id As String In str_ids.Split(",")
                    ' Tokens that are not numeric are skipped, so a stray empty piece from the
                    ' split never reaches the constructor.
                    If Miscelanea.EsNumero(str_id) Then
                        obj_listaprecio = New cat_listaPrecio(str_id, "01")
                        If obj_listaprecio.a_int_id_moneda = p_int_moneda And obj_listaprecio.a_bol_paraCompra Then
                            dtt_listaprecioCatalogo = cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_listaprecio=" & obj_listaprecio.a_int_id & " and id_catalogo =" & p_int_id_catalogo, "", "id,porcDto", "01")
                            For Each drw_listapre As DataRow In dtt_listaprecioCatalogo.Rows
                                If Not IsDBNull(drw_listapre("porcDto")) Then
                                    If drw_listapre("porcDto") > 0 Then
                                        ' Despite its name, the variable receives the discount
                                        ' percentage itself, converted to text; for example,
                                        ' porcDto 12.5 becomes "12.5" in the current culture's
                                        ' format.
                                        int_id_listaprecio = drw_listapre("porcDto")
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' A non-empty value ends the search, so the first list in the returned order
                    ' that gives a positive discount wins.
                    If Not int_id_listaprecio = "" Then Exit For
                Next
            End If
        ElseIf obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.solicitud Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ot Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.requisicion Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.requisicion Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion Or obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
            'COMPRAS

            Dim str_ids_2 As String
            Dim obj_listaprecio_2 As cat_listaPrecio
            Dim dtt_listaprecioCatalogo_cp As DataTable
            str_ids_2 = Miscelanea.f_str_campoToComas((ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in (" & obj_documento.a_int_id_tercero_cliente & ")", "", "", "")), ter_tercero_listaprecio.Columnas.id_listaprecio, ",")
            If str_ids_2 <> "" Then
                For Each str_id As String In str_ids_2.Split(",")
                    If Miscelanea.EsNumero(str_id) Then
                        obj_listaprecio_2 = New cat_listaPrecio(str_id, "01")
                        If obj_listaprecio_2.a_int_id_moneda = p_int_moneda And Not obj_listaprecio_2.a_bol_paraCompra Then
                            dtt_listaprecioCatalogo_cp = cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_listaprecio=" & obj_listaprecio_2.a_int_id & " and id_catalogo =" & p_int_id_catalogo, "", "id,porcDto", "01")
                            For Each drw_listapre As DataRow In dtt_listaprecioCatalogo_cp.Rows
                                If Not IsDBNull(drw_listapre("porcDto")) Then
                                    If drw_listapre("porcDto") > 0 Then
                                        int_id_listaprecio = drw_listapre("porcDto")
                                        Exit For
                                    End If
                                End If
                            Next
                        ElseIf p_int_moneda = 0 Then
                            Dim dtt_listaprecioGeneral As DataTable
                            dtt_listaprecioGeneral = cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_listaprecio=" & obj_listaprecio_2.a_int_id & " and id_catalogo =" & p_int_id_catalogo, "", "id,porcDto", "01")
                            For Each drw_listapre As DataRow In dtt_listaprecioGeneral.Rows
                                If Not IsDBNull(drw_listapre("porcDto")) Then
                                    If drw_listapre("porcDto") > 0 Then
                                        int_id_listaprecio = drw_listapre("porcDto")
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If Not int_id_listaprecio = "" Then Exit For
                Next
            End If
        End If
        Return int_id_listaprecio
    End Function

    ''' <summary>
    ''' Builds "campo not in (0,…)" from the id_listaprecio column. The leading 0 keeps the list
    ''' syntactically valid, and an empty table gives "1=1". Example: rows 4 and 9 with field id
    ''' give "id not in (0,4,9) ".
    ''' </summary>
    Private Function f_str_filtroLista(ByVal p_dtt As DataTable, ByVal p_str_nombreCampo As String) As String
        Dim str_where As String = "1=1"
        If p_dtt.Rows.Count > 0 Then
            str_where = p_str_nombreCampo & " not in (0"
            For Each drw As DataRow In p_dtt.Rows
                str_where += "," & drw("id_listaprecio").ToString
            Next
            str_where += ") "
        End If
        Return str_where
    End Function

    ''' <summary>
    ''' Dada una version de un catalogo copia todos los detalles de tempario de una version a otra 19/11/2014
    ''' </summary>
    ''' <param name="p_obj_versionEquipo"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_str_uid"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function f_str_copiarDetalleANuevaVersion(ByRef p_obj_versionEquipo As cat_versionEquipo, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer) As String
        Dim dtt_detallesTempario As DataTable
        Dim dtt_catalogoTempario As DataTable
        Dim obj_versionEquipoTempario As cat_versionEquipo_detalleTempario
        Dim str_resultado As String = ""

        dtt_catalogoTempario = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("active=1 and [id_catalogo.equipo]=" & p_obj_versionEquipo.a_int_id_catalogo_equipo, "", "[id_catalogo.tempario] as id_tempario", p_str_eid)
        For Each drr_catalogo As DataRow In dtt_catalogoTempario.Rows
            dtt_detallesTempario = cat_detalleTempario.f_dttcat_detalleTemparios("active=1 and [id_catalogo.tempario]=" & drr_catalogo("id_tempario"), "", "id,id_catalogo", p_str_eid)
            For Each drr_detalleTempario As DataRow In dtt_detallesTempario.Rows
                obj_versionEquipoTempario = New cat_versionEquipo_detalleTempario(p_int_idUsuario)
                obj_versionEquipoTempario.a_int_id_versionEquipo = p_obj_versionEquipo.a_int_id
                obj_versionEquipoTempario.a_int_id_detalleTempario = drr_detalleTempario("id")
                str_resultado += obj_versionEquipoTempario.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            Next
        Next
        Return str_resultado
    End Function


    Public Function f_bln_incluidoEnFacturaTodo(ByVal p_obj_catalogo As capadatos.samm_datos.cat_catalogo) As Boolean
        ' The facturaTodo parameter is a comma list of catalog type ids. When it is empty, the
        ' decision falls back to whether the catalog's type affects inventory.
        Dim str_facturarTodo As String = Aplicacion.f_str_parametroGeneral(enu_config.facturaTodo.ToString(), "catalogo", p_obj_catalogo.f_str_getEid())
        If str_facturarTodo = "" Then
            Return (New cat_tipoCatalogo(p_obj_catalogo.a_int_id_tipoCatalogo, -1)).a_bol_afectaInventario
        Else
            ' The match is on the exact text of each piece: "3,7" matches type 7 but not 17, and
            ' "3, 7" does not match 7 because the piece is " 7".
            Return Array.IndexOf(str_facturarTodo.Split(","), CStr(p_obj_catalogo.a_int_id_tipoCatalogo)) <> -1
        End If
    End Function

    Public Function f_bol_esActividad(ByRef p_item As doc_itemDocumento) As Boolean
        Dim obj_catalogo As New cat_catalogo(p_item.a_int_id_catalogo, -1)
        ' The catalog is loaded again from the item's catalog id, so the answer reflects the
        ' stored catalog type, not any field of the item.
        Return obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.actividad
    End Function

    Public Function f_bol_esActividad(ByRef p_int_idCatalogo As Integer) As Boolean
        Dim obj_catalogo As New cat_catalogo(p_int_idCatalogo, -1)
        Return obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.actividad
    End Function

    Public Function dbl_sumatoriaTempario(ByVal t_tempario As capadatos.samm_datos.cat_catalogo_tempario, ByVal p_eid As String) As Double
        Dim dtt_detallesTempario As DataTable
        Dim dbl_suma As Double
        Dim obj_catalogo As capadatos.samm_datos.cat_catalogo = Nothing

        ' The select aliases the catalog price as valor. The loop below reads cantidadestandar in
        ' lower case, which works because DataRow column lookup by name ignores case.
        dtt_detallesTempario = cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario]=" & t_tempario.a_int_id, "", "id_catalogo,cat_catalogo_precioVenta as valor,cantidadEstandar", t_tempario.f_str_getEid())
        dbl_suma = 0
        For Each drr_detalleTempario As DataRow In dtt_detallesTempario.Rows
            ' DBNull values are overwritten with 0 in the in-memory rows so the arithmetic below
            ' never meets DBNull.
            If Miscelanea.f_bol_esDBNULL(drr_detalleTempario("valor").GetType()) Then drr_detalleTempario("valor") = 0
            If Miscelanea.f_bol_esDBNULL(drr_detalleTempario("cantidadestandar").GetType()) Then drr_detalleTempario("cantidadestandar") = 0
            ' When the tempario bills everything, only catalogs included by
            ' f_bln_incluidoEnFacturaTodo count. Inventory items add price × standard quantity.
            ' Other items do the same when the cobroActividadHora parameter is not "0", and
            ' otherwise add their price once. Example: valor 50 and quantity 3 add 150 or 50.
            If t_tempario.a_bol_facturaTodo Then
                obj_catalogo = New capadatos.samm_datos.cat_catalogo(drr_detalleTempario("id_catalogo"), -1)
                If f_bln_incluidoEnFacturaTodo(obj_catalogo) Then
                    If (New cat_tipoCatalogo(obj_catalogo.a_int_id_tipoCatalogo, -1).a_bol_afectaInventario) Then
                        dbl_suma += (drr_detalleTempario("valor") * drr_detalleTempario("cantidadestandar"))
                    ElseIf Aplicacion.f_str_parametroGeneral(enu_config.cobroActividadHora.ToString(), "ots", p_eid) <> "0" Then
                        dbl_suma += (drr_detalleTempario("valor") * drr_detalleTempario("cantidadestandar"))
                    Else
                        dbl_suma += drr_detalleTempario("valor")
                    End If
                End If
            Else
                ' Without facturaTodo, each detail adds only its price, whatever its quantity.
                dbl_suma += drr_detalleTempario("valor")
            End If

        Next
        Return dbl_suma
    End Function

    ''' <summary>
    ''' Overwrites the destination stock record's available, on-hand and reserved quantities with
    ''' the given values; it does not add to them. Only when that save returns "" is the origin
    ''' record deactivated, so a failed update leaves the origin active.
    ''' </summary>
    Public Function f_str_actualizarExistencia(ByVal p_int_destino As Integer, ByVal p_int_origen As Integer, ByVal p_dbl_existencia As Double, ByVal p_dbl_reservado As Double, ByVal p_dbl_disponible As Double, ByVal p_int_usuario As Integer) As String
        Dim str_mensaje As String = ""

        'Actualizo existencias 
        Dim obj_catalogo_bodega As New cat_catalogo_bodega(p_int_destino, p_int_usuario)

        obj_catalogo_bodega.a_dbl_disponible = p_dbl_disponible
        obj_catalogo_bodega.a_dbl_existencia = p_dbl_existencia
        obj_catalogo_bodega.a_dbl_reservado = p_dbl_reservado
        str_mensaje = obj_catalogo_bodega.f_strActualizar(Nothing)
        obj_catalogo_bodega = Nothing
        If str_mensaje = "" Then
            'Actualizo el origen
            Dim obj_catalogo_bodegaOrigen As New cat_catalogo_bodega(p_int_origen, p_int_usuario)

            obj_catalogo_bodegaOrigen.a_bol_active = False

            str_mensaje = obj_catalogo_bodegaOrigen.f_strActivar(Nothing)
            obj_catalogo_bodegaOrigen = Nothing
        End If


        Return str_mensaje

    End Function

    ''' <summary>
    ''' Retires an origin stock record and re-creates its stock under another catalog. p_int_origen
    ''' loads a cat_catalogo_bodega record, while p_int_destino is written to a_int_id_catalogo, so
    ''' here it is a catalog id.
    ''' </summary>
    Public Function f_str_insertarExistencia(ByVal p_int_origen As Integer, ByVal p_int_usuario As Integer, ByVal p_int_destino As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String) As String
        Dim str_mensaje As String = ""

        'Actualizo el origen
        Dim obj_catalogo_bodegaOrigen As New cat_catalogo_bodega(p_int_origen, p_int_usuario)

        obj_catalogo_bodegaOrigen.a_bol_active = False

        ' Deactivation runs while the object still holds the origin's id. Only afterwards are the
        ' id cleared, the record reactivated and the catalog switched, so the insert writes a new
        ' row that carries the origin's other loaded fields.
        str_mensaje = obj_catalogo_bodegaOrigen.f_strActivar(Nothing)
        obj_catalogo_bodegaOrigen.a_int_id = 0
        obj_catalogo_bodegaOrigen.a_bol_active = True
        obj_catalogo_bodegaOrigen.a_int_id_catalogo = p_int_destino
        ' The insert is skipped if deactivation failed, so the stock is never held both by an
        ' active origin and by a new destination row.
        If str_mensaje = "" Then str_mensaje = obj_catalogo_bodegaOrigen.f_strInsertar(p_str_uid, p_str_eid, Nothing)
        obj_catalogo_bodegaOrigen = Nothing
        Return str_mensaje
    End Function

    ''' <summary>
    ''' Loads the active stock records of a catalog by finding cat_catalogo_bodega by name, through
    ''' reflection, in the assembly that contains cat_atributo. Returns Nothing when the type name
    ''' does not resolve.
    ''' </summary>
    Public Function f_dtt_cargarDatosCatalogos(ByVal p_int_catalogo As Integer, ByVal p_str_eid As String) As DataTable
        Dim dtt_resultado As DataTable = Nothing

        Dim tpe_tipo As Type
        Dim ass_ensamblado = System.Reflection.Assembly.GetAssembly(GetType(cat_atributo))
        tpe_tipo = ass_ensamblado.GetType("capadatos.samm_datos.cat_catalogo_bodega")

        Dim mtd_metodo As System.Reflection.MethodInfo
        Dim obj_instancia As System.Object
        Dim obj_resultado As Object
        Dim str_resultado As String = Nothing

        If Not (tpe_tipo Is Nothing) Then
            mtd_metodo = tpe_tipo.GetMethod("f_dttcat_catalogo_bodegas")

            obj_instancia = Nothing
            obj_resultado = Nothing

            Dim obj_parametros(3) As Object
            obj_parametros(0) = "active=1 and id_catalogo=" & p_int_catalogo
            obj_parametros(1) = ""
            obj_parametros(2) = ""
            obj_parametros(3) = p_str_eid

            'Invoco el método 
            obj_resultado = mtd_metodo.Invoke(obj_instancia, obj_parametros)

            'El resultado lo casteo al tipo del método. 
            dtt_resultado = obj_resultado
        End If
        Return dtt_resultado
    End Function

    ''' <summary>
    ''' Resolves a class by the table name passed in and calls its Shared f_strActivarXID with the
    ''' origin id as text, "0", the user and Nothing. A table name that does not resolve to a type
    ''' does nothing.
    ''' </summary>
    Public Sub s_eliminarOrigen(ByVal p_str_tabla As String, ByVal p_int_origen As Integer, ByVal p_int_usuario As Integer)
        Dim tpe_tipo As Type
        Dim ass_ensamblado = System.Reflection.Assembly.GetAssembly(GetType(cat_atributo))
        tpe_tipo = ass_ensamblado.GetType("capadatos.samm_datos." & p_str_tabla)

        Dim mtd_metodo As System.Reflection.MethodInfo
        Dim obj_instancia As System.Object
        Dim obj_resultado As Object
        Dim str_resultado As String = Nothing

        If Not (tpe_tipo Is Nothing) Then
            mtd_metodo = tpe_tipo.GetMethod("f_strActivarXID")

            'Valores para parametros
            obj_instancia = Nothing
            Dim obj_parametros(3) As Object
            obj_parametros(0) = CStr(p_int_origen)
            obj_parametros(1) = "0"
            obj_parametros(2) = p_int_usuario
            obj_parametros(3) = Nothing

            'Invoco el método 
            obj_resultado = mtd_metodo.Invoke(obj_instancia, obj_parametros)

            'El resultado lo casteo al tipo del método. 
            str_resultado = obj_resultado

        End If
    End Sub


    ''' <summary>
    ''' Points every active document item from the origin catalog to the destination catalog, one
    ''' save per item. The first failure ends the loop, and its message is returned; items saved
    ''' before it stay moved.
    ''' </summary>
    Public Function f_str_actualizarItems(ByVal p_int_destino As Integer, ByVal p_int_origen As Integer, ByVal p_int_usuario As Integer) As String
        Dim dtt_items As DataTable
        Dim obj_item As doc_itemDocumento
        Dim str_resultado As String = ""
        'Mientras haya items por atualizar
        dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_catalogo=" & p_int_origen, "", "id", "")

        For Each drw_item As DataRow In dtt_items.Rows
            obj_item = New doc_itemDocumento(drw_item(doc_itemDocumento.Columnas.id), p_int_usuario)
            obj_item.a_int_id_catalogo = p_int_destino
            str_resultado += obj_item.f_strActualizar(Nothing)
            If Not str_resultado = "" Then
                Exit For
            End If
        Next
        Return str_resultado
    End Function


    ''' <summary>
    ''' Finds the first format report in the cat_catalogo_tempario category, ordered by
    ''' rep_reporte_orden. A super administrator sees every such report; any other user sees only
    ''' reports whose functionality is active for their profile. Returns 0 when none is found.
    ''' </summary>
    Public Function f_int_obtener_idReporte(p_str_eid As String, ByVal p_int_idUsuario As Integer) As Integer
        'Busco el id del reporte 
        Dim dtt_reportes As DataTable
        Dim int_idreporte As Integer = 0

        Dim obj_seg_usuario As New seg_usuario(p_int_idUsuario, p_int_idUsuario)
        If obj_seg_usuario.a_int_id_perfil = enu_perfil.superAdministrador Then
            dtt_reportes = rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria = 'cat_catalogo_tempario' and active = 1 and id_reporte in (select id from rep_reporte where esformato = 1)", "rep_reporte_orden asc", "", p_str_eid)
        Else
            dtt_reportes = rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria = 'cat_catalogo_tempario'" _
                                                                         & " and active = 1" _
                                                                         & " and id_reporte in (select id from rep_reporte where esformato = 1)" _
                                                                         & " and rep_reporte_id_funcionalidad in (select id_funcionalidad from seg_perfil_funcionalidad where active = 1 and id_perfil = '" & obj_seg_usuario.a_int_id_perfil & "')", "rep_reporte_orden asc", "", p_str_eid)
        End If

        If dtt_reportes.Rows.Count > 0 Then
            ' Only the first row is used, so the report with the lowest order that the user may
            ' see is the one returned.
            int_idreporte = dtt_reportes.Rows(0).Item("id_reporte").ToString
        End If

        Return int_idreporte
    End Function
End Module
