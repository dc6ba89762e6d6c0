' Builds the data behind a document's detail views from the catalog layer: its attribute sheet,
' its kit item discounts and quantities, the states it can move to, and its quotation versions.
' The attribute sheet reads the subtype's fixed attributes, fills in saved values, adds one header
' row per section, and then sorts everything into display order. The kit routines walk the item
' table through the id_sup parent links, passing a kit's discount limits and quantity down to its
' children. The quotation routines match related documents by their number and prefix.
Imports System.Data
Imports System.Data.SqlClient
Imports capadatos.samm_datos

Partial Public Class Documento

#Region "caracteristicas"
    ''' <summary>
    ''' Returns the document's non-variable, active subtype attributes as a sheet, with section
    ''' header rows mixed in. The value columns start blank ('' and 0) and are filled by
    ''' s_insertarValores. s_insertarSecciones depends on the ascending section order asked for
    ''' here, because it only detects a new section when the section id changes from the row before.
    ''' </summary>
    Public Shared Function f_dtt_caracteristicas(ByVal p_int_idDoc As Integer, ByVal p_str_eid As String) As DataTable
        Dim obj_documento As New doc_documento(p_int_idDoc, 0)
        Dim dtt As DataTable
        dtt = doc_subtipoDocumento_atributo.f_dttdoc_subtipoDocumento_atributos("[id_subtipoDocumento]=" & obj_documento.a_int_id_subtipoDocumento & " and cat_atributo_esVariable=0 and active=1", _
                                                                                "cat_atributo_id_seccionAtributo asc,orden asc ", _
                                                                                "cat_atributo_id_tipoAtributo,cat_atributo_id_seccionAtributo,id_atributo,cat_atributo_atributo,-1 as ordenSeccion,''as valor,0 as id_opcionatributo,[subtipoDocumento_atributo] as valorDefecto, cat_atributo_esObligatorio as obligatorio,unidad,orden", p_str_eid)
        ' Values must be filled before the header rows exist, so that header rows get no value
        ' lookup.
        Call s_insertarValores(p_int_idDoc, dtt, p_str_eid)
        Call s_insertarSecciones(dtt, p_str_eid)
        ' Header rows leave orden empty, and the DataView sorts empty values first, so each header
        ' lands ahead of its section's attributes.
        Return New DataView(dtt, "", "ordenSeccion asc,cat_atributo_id_seccionAtributo asc,orden asc", DataViewRowState.CurrentRows).ToTable
    End Function

    ''' <summary>
    ''' Saved values are read newest first, so index 0 is always the latest entry for an attribute.
    ''' Rows whose option text or free value is empty were already excluded by the query.
    ''' </summary>
    Private Shared Sub s_insertarValores(ByVal p_int_idDoc As Integer, ByRef p_dtt As DataTable, ByVal p_str_eid As String)
        Dim dtv As New DataView(doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento=" & p_int_idDoc & " and (case when id_opcionAtributo>0 then equ_opcionAtributo_opcionAtributo else documentoAtributo end) <>''", "fechaModificacion desc", "id,id_atributo,documentoAtributo,id_opcionAtributo,equ_opcionatributo_opcionatributo as valorOpcion,doc_documento_fechaCierre_ff as fecha", p_str_eid))
        Dim drw As DataRow
        Dim idx As Integer

        ' Adds three columns that the query does not return. They are filled only for attributes
        ' that have saved values.
        p_dtt.Columns.Add("id", GetType(Integer))
        p_dtt.Columns.Add("fechaToma", GetType(DateTime))
        p_dtt.Columns.Add("atributo", GetType(String))
        For Each drw In p_dtt.Rows
            dtv.RowFilter = "id_atributo=" & CInt(drw.Item("id_atributo"))
            drw.Item("valor") = ""
            ' Attribute type 5 and attributes with no saved value take the multi-value branch. A
            ' single-value attribute with no saved value therefore skips the loop and keeps valor
            ' empty.
            If CInt(drw.Item("cat_atributo_id_tipoAtributo")) <> 5 And dtv.Count > 0 Then
                drw.Item("id") = dtv(0).Item("id")
                drw.Item("id_opcionatributo") = dtv(0).Item("id_opcionatributo")
                drw.Item("valor") = "||" & CStr(dtv(0).Item("documentoAtributo"))
            Else
                idx = 0
                While idx < dtv.Count
                    ' Joins every saved option id with a leading separator. For example, options 3
                    ' and 7 give "||3||7", which the trim below turns into "3||7".
                    drw.Item("valor") = CStr(drw.Item("valor")) & "||" & CStr(dtv(idx).Item("id_opcionatributo"))
                    drw.Item("atributo") = dtv(0).Item("documentoAtributo")
                    idx += 1
                End While
            End If
            ' Removes the two-character separator at the front and dates the value with the close
            ' date from the newest saved entry. Because of the test above, dtv(0) always exists at
            ' this point.
            If CStr(drw.Item("valor")) <> "" Then
                drw.Item("valor") = drw.Item("valor").ToString.Substring(2)
                drw.Item("fechaToma") = dtv(0).Item("fecha")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Header rows are gathered in a list and added only after the loop, because adding rows to
    ''' p_dtt while For Each walks its Rows collection would break the enumeration.
    ''' </summary>
    Private Shared Sub s_insertarSecciones(ByRef p_dtt As DataTable, ByVal p_str_eid As String)
        Dim dtt_seccion As DataTable = cat_seccionAtributo.f_dttcat_seccionAtributos("", "id", "id,seccionAtributo,orden", p_str_eid)
        ' This starts at 0, so attributes with section id 0 at the start of the table get no
        ' header and keep ordenSeccion 0.
        Dim idSeccionAnterior As Integer = 0
        'Varible agregada
        Dim ordenSeccion As Integer = 0
        Dim drw_seccion, drw As DataRow
        Dim arr_filas() As DataRow
        Dim arr_encabezados As ArrayList = New ArrayList


        For Each drw_seccion In p_dtt.Rows
            ' A header is created only when the section id changes from the previous row. This
            ' counts on the rows arriving sorted by section.
            If CInt(drw_seccion.Item("cat_atributo_id_seccionatributo")) <> idSeccionAnterior Then
                drw = p_dtt.NewRow
                arr_filas = dtt_seccion.Select("id=" & CStr(drw_seccion.Item("cat_atributo_id_seccionatributo")))
                If arr_filas.Length > 0 Then
                    drw.Item("ordenSeccion") = arr_filas(0).Item("orden")
                    ordenSeccion = arr_filas(0).Item("orden")
                    drw.Item("cat_atributo_atributo") = arr_filas(0).Item("seccionAtributo")
                    drw.Item("cat_atributo_id_seccionatributo") = arr_filas(0).Item("id")
                Else
                    ' When the section is not in the catalog, the header sorts at -1 and its
                    ' section id is left empty.
                    drw.Item("ordenSeccion") = -1
                    ordenSeccion = -1
                    drw.Item("cat_atributo_atributo") = "[No seccion]"
                End If
                drw.Item("id_atributo") = 0
                drw.Item("obligatorio") = False
                arr_encabezados.Add(drw)
                idSeccionAnterior = CInt(drw_seccion.Item("cat_atributo_id_seccionatributo"))
            End If
            ' Every attribute row takes its section's orden, so the final sort groups attributes
            ' under their headers.
            drw_seccion.Item("ordenSeccion") = ordenSeccion
        Next
        For Each drw In arr_encabezados
            p_dtt.Rows.Add(drw)
            p_dtt.AcceptChanges()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Checks each grouping row (id_catalogo 0) for a link to a tempario on this document. When one
    ''' is linked, it marks the row, limits its discount to the commission range of the user's job
    ''' position for that tempario's subtype, and passes the discount and the quantity down to every
    ''' descendant. Quantities are recalculated only when asked to, or when they differ from the
    ''' stored planned quantity.
    ''' </summary>
    Shared Sub s_actualizarCantidadesHijosTemparios(ByRef p_dtt As DataTable, ByVal p_bol_recalculaCantidades As Boolean, ByVal a_int_idDocumento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_eid As String)
        Dim obj_usuario As New seg_usuario(p_int_idUsuario, -1)
        ' Loads the user's commission ranges per catalog subtype. The ranges are read with the
        ' fixed "01" rather than p_eid.
        Dim dtv_comisionCargo As New DataView(capadatos.samm_datos.com_comision.f_dttcom_comisiones("id_cargo=" & obj_usuario.a_int_id_cargo, "1", "id_subtipoCatalogo,descuentoMaximo,descuentoMinimo", "01"))
        Dim int_idItem As Integer
        Dim obj_item As doc_itemDocumento = Nothing
        Dim obj_catalogo As cat_catalogo = Nothing
        Dim dtt As DataTable = Nothing
        Dim dbl_porcDtoMaxTempario As Double = 0
        Dim dbl_porcDtoMinTempario As Double = 0
        Dim arl_temparios As New ArrayList
        Dim str_ids As String = ""
        Dim dtv_detalleTempario As DataView = Nothing
        Dim dtv_temparios As New DataView(doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("active=1 and id_documento=" & a_int_idDocumento, "id", "[id_catalogo.tempario] as tempario,id_itemDocumento,cat_catalogo_tempario_id_subTipoCatalogo,doc_itemdocumento_porcdto,doc_itemdocumento_cantidadPlaneado", p_eid))

        'Se crea lista de los temparios presentes en el produco
        For Each drw As DataRow In dtv_temparios.Table.Rows
            ' Collects the distinct tempario ids to build a single IN list, so that all standard
            ' detail quantities come back in one query.
            If Not arl_temparios.Contains(drw("tempario")) Then
                arl_temparios.Add(drw("tempario"))
            End If
        Next
        For Each itm As String In arl_temparios
            str_ids = str_ids & "," & itm
        Next
        ' dtv_detalleTempario stays Nothing when the document has no temparios. In that case no
        ' grouping row can match a tempario below, so it is never used.
        If Not str_ids = "" Then
            str_ids = str_ids.Remove(0, 1)
            dtv_detalleTempario = New DataView(capadatos.samm_datos.cat_detalleTempario.f_dttcat_detalleTemparios("[id_catalogo.tempario] in(" & str_ids & " )", "id", "id_catalogo,[id_catalogo.tempario] as id_tempario,cantidadEstandar", p_eid))
            dtv_detalleTempario.RowStateFilter = DataViewRowState.CurrentRows
        End If
        dtv_temparios.RowStateFilter = DataViewRowState.CurrentRows

        For Each drw As DataRow In p_dtt.Rows
            Select Case drw("id_catalogo").ToString
                Case "0"
                    int_idItem = CInt(drw("id"))
                    dtv_temparios.RowFilter = "id_itemDocumento=" & drw("id")
                    dtt = dtv_temparios.ToTable
                    ' An empty result means this grouping row is an ordinary group, not a kit.
                    If dtt.Rows.Count > 0 Then
                        drw("esTempario") = True
                        obj_item = New doc_itemDocumento(int_idItem, -1)
                        ' Picks the commission range of the tempario's subtype.
                        dtv_comisionCargo.RowFilter = "id_subtipoCatalogo=" & dtt.Rows(0).Item("cat_catalogo_tempario_id_subTipoCatalogo")
                        If dtv_comisionCargo.Count > 0 Then
                            dbl_porcDtoMinTempario = dtv_comisionCargo(0).Item("descuentoMinimo")
                            dbl_porcDtoMaxTempario = dtv_comisionCargo(0).Item("descuentoMaximo")
                            ' Limits the kit's own discount to the range before passing it down.
                            ' For example, 25 with a range of 5–20 becomes 20.
                            If CDbl(drw.Item("descuento")) > dbl_porcDtoMaxTempario Then
                                drw.Item("descuento") = dbl_porcDtoMaxTempario
                            End If
                            If CDbl(drw.Item("descuento")) < dbl_porcDtoMinTempario Then
                                drw.Item("descuento") = dbl_porcDtoMinTempario
                            End If
                            Call s_actualizarDescuentosHijosTempariosRecursiva(p_dtt, int_idItem, dtt.Rows(0).Item("tempario"), drw.Item("descuento"), drw.Item("descuentoValido"), dbl_porcDtoMaxTempario, dbl_porcDtoMinTempario)
                        Else
                            ' With no commission range, the discount counts as valid. It is passed
                            ' down, with no limits, only when it differs from the percentage
                            ' stored on the item.
                            drw("descuentoValido") = True
                            'Si el documento se carga desde la DB, actualiza los valores de Dto, de ser necesario
                            If Not CDbl(drw("descuento")) = CDbl(dtt.Rows(0).Item("doc_itemDocumento_porcdto")) Then
                                Call s_actualizarDescuentosHijosTempariosRecursiva(p_dtt, int_idItem, dtt.Rows(0).Item("tempario"), drw.Item("descuento"), True, 0, 0)
                            End If

                        End If
                        'Si el documento es cargado desde la DB, actualiza los valores de la cantidad, de ser necesario
                        If p_bol_recalculaCantidades Or Not CDbl(drw("cantidad")) = CDbl(dtt.Rows(0).Item("doc_itemDocumento_cantidadPlaneado")) Then
                            dtv_detalleTempario.RowFilter = "id_tempario=" & dtt.Rows(0).Item("tempario")
                            Call s_actualizarCantidadesHijosTempariosRecursiva(p_dtt, int_idItem, dtt.Rows(0).Item("tempario"), drw.Item("cantidad"), dtv_detalleTempario.ToTable())
                        End If
                    Else
                        drw("esTempario") = False
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Sets esTempario and descuentoValido on each descendant of p_int_idItem, recursing through
    ''' nested grouping rows with the same arguments. Leaf discounts change only for a facturaTodo
    ''' tempario or when a limit is non-zero.
    ''' </summary>
    Private Shared Sub s_actualizarDescuentosHijosTempariosRecursiva(ByRef p_dtt As DataTable, ByVal p_int_idItem As Integer, ByVal p_int_idTempario As Integer, ByVal p_dbl_descTempario As Double, ByVal p_bol_descuentoValido As Boolean, ByVal t_dbl_maximo As Double, ByVal t_dbl_minimo As Double)
        Dim dtt As DataTable
        Dim esFactura As Boolean = False
        Dim bol_esIncluido As Boolean

        ' A tempario flagged facturaTodo sets its leaf discounts from the kit discount. This
        ' lookup is repeated at every level of recursion.
        dtt = capadatos.samm_datos.cat_catalogo_tempario.f_dttcat_catalogo_temparios(" id = " & p_int_idTempario & " and facturaTodo = 1", "", "", "01")
        If dtt.Rows.Count > 0 Then esFactura = True

        For Each drw As DataRow In p_dtt.Rows
            If CInt(drw.Item("id_sup")) = p_int_idItem Then
                drw("esTempario") = True
                drw("descuentoValido") = p_bol_descuentoValido
                If CInt(drw.Item("id_catalogo")) = 0 Then
                    Call s_actualizarDescuentosHijosTempariosRecursiva(p_dtt, CInt(drw.Item("id")), p_int_idTempario, p_dbl_descTempario, p_bol_descuentoValido, t_dbl_maximo, t_dbl_minimo)
                Else
                    If esFactura.Equals(True) Then
                        ' Leaves included in facturaTodo take the kit discount. All other leaves
                        ' go back to the percentage stored on their own item.
                        bol_esIncluido = Catalogo.f_bln_incluidoEnFacturaTodo(New cat_catalogo(CInt(drw.Item("id_catalogo")), -1))
                        If bol_esIncluido = True Then
                            drw.Item("descuento") = p_dbl_descTempario
                        Else
                            drw.Item("descuento") = New doc_itemDocumento(CInt(drw.Item("id")), -1).a_dbl_porcdto
                        End If
                    End If
                    ' Limits of 0 mean no commission range was found. If both limits are 0, the
                    ' children keep their discount without clamping.
                    If t_dbl_maximo <> 0 Or t_dbl_minimo <> 0 Then
                        If CDbl(drw.Item("descuento")) > t_dbl_maximo Then
                            drw.Item("descuento") = t_dbl_maximo
                        End If
                        If CDbl(drw.Item("descuento")) < t_dbl_minimo Then
                            drw.Item("descuento") = t_dbl_minimo
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets each leaf descendant's quantity to its standard quantity times the kit quantity. Nested
    ''' groups receive the top kit's quantity, not their own. A leaf with no detail row for this
    ''' catalog and tempario keeps its quantity.
    ''' </summary>
    Private Shared Sub s_actualizarCantidadesHijosTempariosRecursiva(ByRef p_dtt As DataTable, ByVal p_int_idItem As Integer, ByVal p_int_idTempario As Integer, ByVal p_dbl_cantidadTempario As Double, ByVal p_dtt_detalleTemaprio As DataTable)
        Dim dtv As New DataView(p_dtt_detalleTemaprio)

        For Each drw As DataRow In p_dtt.Rows
            If CInt(drw.Item("id_sup")) = p_int_idItem Then
                drw("esTempario") = True
                If CInt(drw.Item("id_catalogo")) = 0 Then
                    Call s_actualizarCantidadesHijosTempariosRecursiva(p_dtt, CInt(drw.Item("id")), p_int_idTempario, p_dbl_cantidadTempario, p_dtt_detalleTemaprio)
                Else
                    dtv.RowFilter = "id_catalogo=" & CInt(drw.Item("id_catalogo")) & " and id_tempario=" & p_int_idTempario
                    If dtv.ToTable.Rows.Count > 0 Then
                        ' For example, a standard quantity of 2 in a kit of quantity 3 gives 6.
                        drw.Item("cantidad") = CDbl(dtv.ToTable.Rows(0).Item("cantidadEstandar")) * p_dbl_cantidadTempario
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Limits the discount of every row not flagged esTempario to the user's commission range for
    ''' the row's catalog subtype. It reads the esTempario flag written by
    ''' s_actualizarCantidadesHijosTemparios, and CBool needs a Boolean in that column on every row.
    ''' </summary>
    Shared Sub s_validarDescuentosNoEstanKITs(ByRef p_dtt As DataTable, ByVal p_int_idUsuario As Integer)
        Dim obj_usuario As New capadatos.samm_datos.seg_usuario(p_int_idUsuario, -1)
        Dim dtv_comisionCargo As New DataView(capadatos.samm_datos.com_comision.f_dttcom_comisiones("id_cargo=" & obj_usuario.a_int_id_cargo, "1", "id_subTipoCatalogo,descuentoMaximo,descuentoMinimo", "01"))
        Dim obj_catalogo As capadatos.samm_datos.cat_catalogo
        Dim obj_catalogoTipo As capadatos.samm_datos.cat_tipoCatalogo

        For Each drw_itemdocumento As DataRow In p_dtt.Rows
            obj_catalogo = New cat_catalogo(CInt(drw_itemdocumento("id_catalogo")), -1)
            obj_catalogoTipo = New cat_tipoCatalogo(obj_catalogo.a_int_id_tipoCatalogo, -1)
            dtv_comisionCargo.RowFilter = "id_subTipoCatalogo = " & obj_catalogo.a_int_id_subTipoCatalogo
            If Not CBool(drw_itemdocumento.Item("esTempario")) Then
                If dtv_comisionCargo.ToTable.Rows.Count > 0 Then
                    ' Raises the discount to the minimum first and then lowers it to the maximum.
                    ' Rows whose subtype has no range are left as they are.
                    If CDbl(drw_itemdocumento.Item("descuento")) < CDbl(dtv_comisionCargo.ToTable.Rows(0).Item("descuentoMinimo")) Then
                        drw_itemdocumento.Item("descuento") = CDbl(dtv_comisionCargo.ToTable.Rows(0).Item("descuentoMinimo"))
                    End If
                    If CDbl(drw_itemdocumento.Item("descuento")) > CDbl(dtv_comisionCargo.ToTable.Rows(0).Item("descuentoMaximo")) Then
                        drw_itemdocumento.Item("descuento") = CDbl(dtv_comisionCargo.ToTable.Rows(0).Item("descuentoMaximo"))
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the states the document can move to from its current state under its subtype,
    ''' ordered by the destination state's order.
    ''' </summary>
    Public Shared Function f_dtt_estadosDocumentoActual(ByVal p_int_idDocumento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, Optional ByVal p_int_rolActual As Integer = -1) As DataTable
        Dim obj As New doc_documento(p_int_idDocumento, p_int_idUsuario),
            dtt As DataTable,
            int_idConfiguracion As Integer = obj.a_int_id_tipodocumento

        dtt = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("active=1 and id_estadoTipoDocumento=" & obj.a_int_id_estadoTipoDocumento & " and id_subtipoDocumento=" & obj.a_int_id_subtipoDocumento, "doc_estadoTipoDocumento_destino_orden", "id_estadoTipoDocumento_destino as id,doc_estadoTipoDocumento_destino_estadotipoDocumento as estado,doc_estadoTipoDocumento_destino_estadotipoDocumento_codigo as codigo,doc_estadotipodocumento_destino_color as color,doc_estadotipodocumento_destino_orden as orden,doc_estadoTipoDocumento_destino_descripcion as descripcion,doc_estadoTipoDocumento_destino_afectaInventario as afectaInventario,doc_estadoTipoDocumento_destino_observacionesObligatorio as observacionesObligatorio,doc_estadoTipoDocumento_destino_motivoObligatorio as motivoObligatorio", p_str_eid)

        'No se filtra por estados moviemiento si es cotizacion, porque el cambio de versiones tambien se maneja de manera contable y genera movimiento

        'Si p_int_rolActual=-1 retorno todos los estados disponibles, de lo contrario aplico validacion 
        If p_int_rolActual > 1 Then
            ' Only a role above 1 filters the list by profile. The default -1, as well as 0 and 1,
            ' return every transition.
            dtt = f_dtt_validarEstadosPerfiles(dtt, p_int_rolActual, p_str_eid)
        End If

        Return dtt
    End Function

    ''' <summary>
    ''' Looks the transition table up backwards: it returns the origin states that have an active
    ''' transition into the given destination state.
    ''' </summary>
    Public Shared Function f_dtt_estadosDisponiblesParaCerrar(ByVal p_int_idEstadoCerrar As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As DataTable

        Dim dtt As DataTable

        dtt = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("active=1 and id_estadoTipoDocumento_destino=" & p_int_idEstadoCerrar, "doc_estadoTipoDocumento_destino_orden", "id_estadoTipoDocumento as id,doc_estadoTipoDocumento_estadotipoDocumento as estado,doc_estadoTipoDocumento_estadotipoDocumento_codigo as codigo,doc_estadotipodocumento_color as color,doc_estadotipodocumento_orden as orden", p_str_eid)

        Return dtt
    End Function

#Region "Versiones"
    ''' <summary>
    ''' Moves every other version of the quotation (same number and prefix, different id) to the
    ''' first matching state, except versions already in one of the excluded states. It returns the
    ''' joined messages of each state change.
    ''' </summary>
    Public Function f_str_cambiarVersionesAnteriores(ByRef p_obj_cotizacion As doc_documento_cotizacion, ByRef p_documento As Documento, ByVal p_str_eid As String, ByVal p_str_eidEstadoDocumento As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer) As String
        Dim dtt_docs As DataTable
        ' Finds the states of document type 4 with code CAN, sorted by order. The first match
        ' becomes the target state and the second, if there is one, is also excluded. When none is
        ' found, both ids stay 0.
        Dim dtt_estadoDoc As DataTable = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipoDocumento=" & 4 & " and estadoTipodocumento_codigo='CAN'", "orden", "id", p_str_eidEstadoDocumento)
        Dim int_idCad As Integer = 0
        Dim int_idVig As Integer = 0
        Dim int_idApr As Integer
        If dtt_estadoDoc.Rows.Count > 0 Then int_idCad = dtt_estadoDoc.Rows(0).Item("id")
        If dtt_estadoDoc.Rows.Count > 1 Then int_idVig = dtt_estadoDoc.Rows(1).Item("id")
        ' Approved versions are excluded as well, so they are never changed here.
        int_idApr = Documento.f_int_estadoDocumento("APR", enu_tipoDocumento.cotizacion, p_str_eidEstadoDocumento)
        'Apropado lo toma ciclo
        dtt_docs = doc_documento.f_dttdoc_documentos("id_estadoTipoDocumento<>" & int_idCad & " and id_estadoTipoDocumento<>" & int_idVig & " and id_estadoTipoDocumento<>" & int_idApr & " and documento_numero=" & p_obj_cotizacion.a_int_documento_numero & " and prefijo='" & Replace(p_obj_cotizacion.a_str_prefijo, "'", "''") & "' and id <> " & p_obj_cotizacion.a_int_id, "", "id", p_str_eid)


        Dim str_resultado As String = ""
        Dim obj_documento As capadatos.samm_datos.doc_documento
        For Each drw As DataRow In dtt_docs.Rows
            obj_documento = New doc_documento(CInt(drw.Item("id")), p_int_idUsuario)
            ' Each version goes through the normal state change, and every result string is
            ' appended in the order the rows come back.
            str_resultado = str_resultado & p_documento.f_str_cambiarEstadoDocumento(obj_documento, int_idCad, p_str_eid, p_str_uid, p_int_idUsuario, p_str_eidConfig, p_str_eidEstadoDocumento, "", DateTime.MinValue, True, Nothing, Nothing, Nothing)
        Next
        f_str_cambiarVersionesAnteriores = str_resultado
    End Function

    ''' <summary>
    ''' Gives the next version number for a quotation's number and prefix. Versions are sorted
    ''' descending, so row 0 holds the highest one: versions 1, 2 and 3 give 4, and none gives 1.
    ''' </summary>
    Public Shared Function f_int_versionCotizacion(ByRef p_obj_documentoGen As doc_documento, ByVal p_str_eid As String) As Integer
        Dim dtt_versiones As DataTable
        ' Doubles single quotes in the prefix so it stays one string literal inside the filter.
        dtt_versiones = doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("doc_documento_cotizacion_documento_numero=" & p_obj_documentoGen.a_int_documento_numero & " and doc_documento_cotizacion_prefijo='" & Replace(p_obj_documentoGen.a_str_prefijo, "'", "''") & "'", "version desc", "version", p_str_eid)
        If dtt_versiones.Rows.Count > 0 Then
            Return CInt(dtt_versiones.Rows(0).Item("version")) + 1
        Else
            Return 1
        End If
    End Function
#End Region

End Class
