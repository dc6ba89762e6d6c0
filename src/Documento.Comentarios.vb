' Shared helpers on the document class that work on stored records through the data-layer types:
' re-saving destination items linked to a source document's items, checking whether a document's
' outgoing items would leave warehouse or location stock negative, creating a work order from a
' template, and building tables that trace a document's parent chain or a quotation's other
' versions. Each method loads what it needs by id and company code (eid), then returns a blocking
' message, an id, a flag or a DataTable. No state is kept between calls. Most lookups use filter
' strings built from the ids passed in.
Imports capadatos.samm_datos
Partial Public Class Documento

    ''' <summary>
    ''' Pairs items by link: a destination item matches when its id_itemDocumento equals a source
    ''' item's id. Each match is reloaded by its own id and saved with f_strActualizar, and the
    ''' first non-empty string a save returns is the result. Returns an empty string when either
    ''' document has no items or nothing matches.
    ''' </summary>
    Public Shared Function f_str_actualizarItems(ByVal p_obj_origen As doc_documento, ByVal p_obj_destino As doc_documento, ByVal p_str_eid As String, ByVal p_int_usuario As Integer) As String
        Dim dtt_origen As DataTable
        Dim dtt_destino As DataTable
        Dim obj_itemOrigen As doc_itemDocumento
        ' Both item lists are filtered only by document id, within company p_str_eid.
        dtt_origen = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_origen.a_int_id, "", "", p_str_eid)
        dtt_destino = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_destino.a_int_id, "", "", p_str_eid)
        obj_itemOrigen = Nothing
        Dim bloqueo As String = ""

        If Not dtt_destino Is Nothing AndAlso dtt_destino.Rows.Count > 0 Then
            If Not dtt_origen Is Nothing AndAlso dtt_origen.Rows.Count > 0 Then
                For Each rw_itemorigen As DataRow In dtt_origen.Rows
                    For Each rw_itemDestino As DataRow In dtt_destino.Rows
                        If rw_itemorigen("id") = rw_itemDestino("id_itemDocumento") Then
                            obj_itemOrigen = New doc_itemDocumento(rw_itemDestino("id"), p_int_usuario)
                            obj_itemOrigen.a_int_id_itemDocumento = 0 'Para dejarle al detalle la comparación por ID
                            ' Once a save has returned a non-empty string, any later match skips
                            ' saving and leaves the inner loop. The outer loop keeps scanning but
                            ' saves nothing more.
                            If bloqueo = "" Then
                                bloqueo = obj_itemOrigen.f_strActualizar()
                            Else
                                Exit For
                            End If
                        End If
                    Next
                Next
            End If
        End If
        Return bloqueo

    End Function

    ''' <summary>
    ''' Valida que en caso de que no se pueda tener existencia negativa (bodegas sin localizacion)
    ''' no se vayan a sacar mas elementos de los que hay
    ''' </summary>
    ''' <param name="p_int_idDocumento"></param>
    ''' <param name="p_eid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_validarSalidasRojo(ByVal p_int_idDocumento As Integer, ByVal p_dtt_elementosAentregar As DataTable, ByVal p_eid As String)
        ' Returns "noPermiteSalidasRojo" when a stock check fails, and an empty string otherwise.
        ' No check runs unless the manejaAlmacen parameter is "1". bol_puedeDespachar is reset to
        ' True for each warehouse row, and the warehouse loop stops at the first row that leaves
        ' it False.
        Dim cantidadInventario As Double, bol_puedeDespachar As Boolean = True
        Dim rws_elemento() As DataRow
        Dim dtt_localizaciones As DataTable, dtt_localizaciones_items As DataTable
        ' Both queries cover only active items of this document whose catalog subtype belongs to a
        ' catalog type with afectainventario=1. The first loads the locations those items use,
        ' with their existencia, and the second loads the item-to-location rows with the quantity
        ' taken from each.
        dtt_localizaciones = gen_localizacion.f_dttgen_localizaciones("active=1 and id in( select genitem.id_localizacion from view_gen_localizacion_itemDocumento genitem where genitem.active=1 and genitem.id_itemdocumento in (select item.id from view_doc_itemdocumento item where item.active=1 and item.cat_catalogo_id_subtipocatalogo in ( select  id from cat_subtipocatalogo where  active=1 and  id_tipocatalogo in (select id from cat_tipocatalogo where id>0 and active=1 and afectainventario=1 ) ) and item.id_documento=" & p_int_idDocumento & " ))", , , p_eid)
        dtt_localizaciones_items = gen_localizacion_itemDocumento.f_dttgen_localizacion_itemDocumentos(" id_itemdocumento in(select item.id from view_doc_itemdocumento item where item.active=1 and  item.cat_catalogo_id_subtipocatalogo in ( select  id from cat_subtipocatalogo where  active=1 and  id_tipocatalogo in (select id from cat_tipocatalogo where id>0 and active=1 and afectainventario=1 ) )and item.id_documento=" & p_int_idDocumento & " )", , , p_eid)
        ' Both settings are read for the given company when gen_config is multi-company, otherwise
        ' for company "01". int_decimalesFloat sets the rounding used by every stock comparison
        ' below.
        Dim str_manejaBodega As String = Aplicacion.f_str_parametroGeneral(enu_config.manejaAlmacen.ToString, "catalogo", IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), p_eid, "01")), int_decimalesFloat As Integer = Aplicacion.f_str_parametroGeneral(enu_config.decimalesFloat.ToString, "general", IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), p_eid, "01"))
        Dim obj_cat As cat_catalogo = Nothing
        Dim obj_tipoCat As cat_tipoCatalogo = Nothing

        If str_manejaBodega = "1" Then
            Dim dtt_bodegas As DataTable

            ' Each row is read below for id_catalogo, id_item, id_bodega, permiteSalidasEnRojo,
            ' existencia and cantidadPlaneada.
            dtt_bodegas = doc_documento.f_dtt_cat_catalogo_bodegas_itemDocumento(p_int_idDocumento)

            For Each rw_bodega As DataRow In dtt_bodegas.Rows
                obj_cat = New cat_catalogo(rw_bodega("id_catalogo"), 0)
                obj_tipoCat = New cat_tipoCatalogo(obj_cat.a_int_id_tipoCatalogo, 0)
                bol_puedeDespachar = True

                ' An item that appears in the delivery table with entregar = 0 is not being sent,
                ' so the stock checks are skipped for its row.
                If Not p_dtt_elementosAentregar Is Nothing Then
                    rws_elemento = p_dtt_elementosAentregar.Select("id=" & rw_bodega("id_item"))
                    If rws_elemento.Length > 0 Then
                        If rws_elemento(0)("entregar") = 0 Then
                            bol_puedeDespachar = False
                        End If
                    End If
                End If

                If Not rw_bodega("permiteSalidasEnRojo") And bol_puedeDespachar Then
                    ' With locations, every item-to-location row of the document is checked
                    ' against its location's existencia, not only the rows of this warehouse or
                    ' item. Without locations, the warehouse row's own existencia is used.
                    If New gen_bodega(rw_bodega("id_bodega"), 0).a_bol_usaLocalizacion Then
                        For Each rw_localizaciones As DataRow In dtt_localizaciones_items.Rows
                            ' DefaultView is the table's shared view, so its RowFilter is set
                            ' again for each location row, and ToTable copies just the filtered
                            ' rows.
                            Dim dvw_filtro As DataView = dtt_localizaciones.DefaultView

                            dvw_filtro.RowFilter = "id=" & rw_localizaciones("id_localizacion")
                            If dvw_filtro.ToTable.Rows.Count > 0 Then
                                ' Each side is rounded before subtracting, and the difference is
                                ' rounded again, so gaps below the configured precision do not
                                ' block. Example with 2 decimals: existencia 5.004 becomes 5.00
                                ' and cantidad 5.006 becomes 5.01, giving -0.01, which blocks.
                                ' Against cantidad 5.003 the result is 0.00, which passes.
                                cantidadInventario = Math.Round(dvw_filtro.ToTable.Rows(0)("existencia"), int_decimalesFloat) - Math.Round(rw_localizaciones("cantidad"), int_decimalesFloat)
                                cantidadInventario = Math.Round(cantidadInventario, int_decimalesFloat)
                                If cantidadInventario < 0 Then
                                    bol_puedeDespachar = False
                                    Exit For
                                End If
                            End If


                            dvw_filtro = Nothing
                        Next
                        ' A negative location only ends the inner loop, so this check also stops
                        ' the warehouse loop and keeps the False result.
                        If Not bol_puedeDespachar Then
                            Exit For
                        End If
                    Else
                        If Not rw_bodega("existencia") Is DBNull.Value Then
                            ' When the caller passes quantities to deliver, the "entregar" value
                            ' replaces the planned quantity as the amount being taken out. An item
                            ' missing from that table is not delivered, so nothing is taken out for it.
                            If Not p_dtt_elementosAentregar Is Nothing AndAlso p_dtt_elementosAentregar.Columns.Contains("entregar") Then
                                cantidadInventario = Math.Round(rw_bodega("existencia"), int_decimalesFloat)
                                If rws_elemento.Length > 0 Then cantidadInventario -= Math.Round(rws_elemento(0)("entregar"), int_decimalesFloat)
                            Else
                                ' Without delivery quantities, the planned quantity is what leaves
                                ' the warehouse. Example: existencia 10 and cantidadPlaneada 12
                                ' give -2, which blocks.
                                cantidadInventario = Math.Round(rw_bodega("existencia"), int_decimalesFloat) - Math.Round(rw_bodega("cantidadPlaneada"), int_decimalesFloat)
                            End If
                            cantidadInventario = Math.Round(cantidadInventario, int_decimalesFloat)

                            If cantidadInventario < 0 Then
                                bol_puedeDespachar = False
                                Exit For
                            End If
                        Else
                            ' With no existencia value, the row blocks only when the item's
                            ' catalog type affects inventory.
                            If obj_tipoCat.a_bol_afectaInventario Then
                                bol_puedeDespachar = False
                                Exit For
                            End If
                        End If
                    End If
                End If


            Next
        End If
        If Not bol_puedeDespachar Then Return "noPermiteSalidasRojo"
        Return ""
    End Function

    ''' <summary>
    ''' Overload with no delivery quantities, so the branch without locations subtracts
    ''' cantidadPlaneada.
    ''' </summary>
    Private Shared Function f_str_validarSalidasRojo(ByVal p_int_idDocumento As Integer, ByVal p_eid As String)
        Return f_str_validarSalidasRojo(p_int_idDocumento, Nothing, p_eid)
    End Function

    ''' <summary>
    ''' Builds a new work order from the template p_obj_ot. The address, phone and zone come from
    ''' the branch, and the prefix comes from the subtype. The description is the equipment serial,
    ''' equipment, branch and client names joined by spaces. Messages from f_strInsertar are
    ''' appended to p_str_error, and the id the object holds after inserting is returned.
    ''' </summary>
    Public Shared Function f_int_crearOT(ByVal p_obj_ot As doc_documento_ot, ByVal p_int_subtipoDocumento As Integer, ByVal p_int_equipo As Integer, ByVal p_int_idTipoServicio As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByRef p_str_error As String) As Integer
        Dim obj_ot As doc_documento_ot
        Dim obj_sucursal As ter_sucursal
        Dim obj_tercero As ter_tercero
        Dim obj_equipo As equ_equipo

        obj_ot = New doc_documento_ot(p_int_idUsuario)
        obj_equipo = New equ_equipo(p_int_equipo, 0)
        obj_sucursal = New ter_sucursal(p_obj_ot.a_int_id_sucursal, 0)
        obj_tercero = New ter_tercero(p_obj_ot.a_int_id_tercero_cliente, 0)

        obj_ot.a_str_documento_ot = obj_equipo.a_str_equipo_serial & " " & obj_equipo.a_str_equipo & " " & obj_sucursal.a_str_sucursal & " " & obj_tercero.a_str_tercero
        obj_ot.a_int_id_subtipoDocumento = p_int_subtipoDocumento
        obj_ot.a_str_prefijo = (New doc_subtipoDocumento(obj_ot.a_int_id_subtipoDocumento, 0)).a_str_prefijo
        obj_ot.a_int_id_estadoTipoDocumento = f_int_estadoInicial(obj_ot.a_int_id_subtipoDocumento, p_str_eid)
        ' Zero leaves the order with no parent document, which is the value
        ' f_dtt_comentariosPadres treats as the end of a chain.
        obj_ot.a_int_id_documento = 0
        obj_ot.a_int_id_departamentoSolicitud = p_obj_ot.a_int_id_departamentoSolicitud
        obj_ot.a_dat_fecha_fh = Now
        obj_ot.a_dat_fechaSugerida_fh = p_obj_ot.a_dat_fechaSugerida_fh
        obj_ot.a_int_id_equipo = p_int_equipo
        obj_ot.a_int_id_moneda = 1
        obj_ot.a_int_id_prioridadDocumento = p_obj_ot.a_int_id_prioridadDocumento
        ' The due date is derived from the chosen priority, counted from the current time.
        obj_ot.a_dat_fechaLimite_fh = f_dat_fechaLimite(obj_ot.a_int_id_prioridadDocumento, Now, p_int_idUsuario)
        obj_ot.a_int_id_sucursal = p_obj_ot.a_int_id_sucursal
        obj_ot.a_int_id_tercero_cliente = p_obj_ot.a_int_id_tercero_cliente
        obj_ot.a_int_id_tercero_proveedor = p_obj_ot.a_int_id_tercero_proveedor
        obj_ot.a_int_id_tipoServicio = p_int_idTipoServicio
        obj_ot.a_str_motivoServicio = p_obj_ot.a_str_motivoServicio
        obj_ot.a_str_direccionUbicacion = obj_sucursal.a_str_Direccion
        obj_ot.a_str_telefono = obj_sucursal.a_str_telefono
        obj_ot.a_str_cargo = p_obj_ot.a_str_cargo
        obj_ot.a_str_contacto = p_obj_ot.a_str_contacto
        obj_ot.a_int_id_zona = obj_sucursal.a_int_id_zona
        obj_ot.a_bol_enTaller = p_obj_ot.a_bol_enTaller

        p_str_error &= obj_ot.f_strInsertar(p_str_uid, p_str_eid)
        Return obj_ot.a_int_id
    End Function

    ''' <summary>
    ''' Loads p_int_id as a document comment and returns True for a super-administrator profile, or
    ''' when the comment's a_int_id_usuarioOriginal equals p_int_usuario. Any other user gets False.
    ''' </summary>
    Public Shared Function f_bol_creadoporusuarioActual(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer, ByVal p_str_empresa As String) As Boolean
        Dim obj_comentario As doc_documentoComentario = New doc_documentoComentario(p_int_id, 0)
        Dim obj_usuario As seg_usuario = New seg_usuario(p_int_usuario, 0)
        Dim bol_puedeVer As Boolean = False 'False , se requerirá que tenga permiso
        Dim dtt_permisos As DataTable = Nothing
        If obj_usuario.a_int_id_perfil = enu_perfil.superAdministrador Then
            bol_puedeVer = True
        ElseIf obj_comentario.a_int_id_usuarioOriginal = p_int_usuario Then
            bol_puedeVer = True
        Else
            bol_puedeVer = False
        End If

        Return bol_puedeVer

    End Function

    ''' <summary>
    ''' Walks up the parent chain from document p_int_id. While the current row has id_documento
    ''' &gt; 0, it adds a row with the child id, the parent id and the parent's prefijo_numero
    ''' label, then loads that parent. Example: 30 -&gt; 20 -&gt; 10 -&gt; 0 yields rows (30, 20)
    ''' and (20, 10). A document with no parent yields an empty table.
    ''' </summary>
    Public Shared Function f_dtt_comentariosPadres(ByVal p_int_id As Integer, ByVal p_str_eid As String) As DataTable
        Dim dtt_docPadre As DataTable = doc_documento.f_dttdoc_documentos("id=" & p_int_id, , "id,id_documento", p_str_eid)
        Dim dtt_padres As DataTable = New DataTable
        Dim int_pos As Integer = 0
        Dim obj_padre As doc_documento

        dtt_padres.Columns.Add("id", GetType(String))
        dtt_padres.Columns.Add("padre", GetType(String))
        dtt_padres.Columns.Add("item", GetType(String))
        While Not dtt_docPadre Is Nothing AndAlso dtt_docPadre.Rows.Count > 0 AndAlso CInt(dtt_docPadre.Rows(0)("id_documento")) > 0
            For Each rw_doc As DataRow In dtt_docPadre.Rows
                dtt_padres.Rows.Add(dtt_padres.NewRow)
                dtt_padres.Rows.Item(dtt_padres.Rows.Count - 1)("id") = rw_doc("id").ToString
                dtt_padres.Rows.Item(dtt_padres.Rows.Count - 1)("padre") = rw_doc("id_documento").ToString
                obj_padre = New doc_documento(rw_doc("id_documento"), 0)
                dtt_padres.Rows.Item(dtt_padres.Rows.Count - 1)("item") = obj_padre.a_str_prefijo & "_" & obj_padre.a_int_documento_numero
                obj_padre = Nothing
            Next
            ' int_pos walks the added rows in order, so each row's parent is looked up once. When
            ' it catches up with the end of the table, the loop ends.
            If int_pos < dtt_padres.Rows.Count Then
                dtt_docPadre = doc_documento.f_dttdoc_documentos("id=" & dtt_padres.Rows(int_pos)("padre"), , "id,id_documento", p_str_eid)
                int_pos += 1
            Else
                dtt_docPadre = Nothing
            End If
        End While
        Return dtt_padres
    End Function

    ''' <summary>
    ''' For a quotation, lists every other version with the same parent document, prefix and number,
    ''' newest first, whether older or newer than this one. Both id and padre hold that version's
    ''' id, and item reads like "Q - 7 (2)". Any other document type returns Nothing.
    ''' </summary>
    Public Shared Function f_dtt_comentariosVersionesAnteriores(ByVal p_int_id As Integer, ByVal p_str_eid As String) As DataTable
        Dim obj_documento As doc_documento_cotizacion = New doc_documento_cotizacion(p_int_id, p_str_eid)
        Dim dtt_versionesAnteriores As DataTable
        Dim dtt_padres As DataTable
        Dim int_pos As Integer = 0

        If obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion Then
            dtt_versionesAnteriores = doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("version <>" & obj_documento.a_int_version & _
                                                                                               " AND doc_documento_cotizacion_id_documento=" & obj_documento.a_int_id_documento & _
                                                                                               " AND doc_documento_cotizacion_prefijo='" & obj_documento.a_str_prefijo & _
                                                                                               "' AND doc_documento_cotizacion_documento_numero=" & obj_documento.a_int_documento_numero, "version desc", "id,version", p_str_eid)

            dtt_padres = New DataTable
            int_pos = 0

            dtt_padres.Columns.Add("id", GetType(String))
            dtt_padres.Columns.Add("padre", GetType(String))
            dtt_padres.Columns.Add("item", GetType(String))
            For Each rw_doc As DataRow In dtt_versionesAnteriores.Rows
                dtt_padres.Rows.Add(dtt_padres.NewRow)
                dtt_padres.Rows.Item(dtt_padres.Rows.Count - 1)("id") = rw_doc("id").ToString
                dtt_padres.Rows.Item(dtt_padres.Rows.Count - 1)("padre") = rw_doc("id").ToString
                dtt_padres.Rows.Item(dtt_padres.Rows.Count - 1)("item") = obj_documento.a_str_prefijo & " - " & obj_documento.a_int_documento_numero & " (" & rw_doc("version").ToString & ")"
            Next

            Return dtt_padres
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Marks the reason inactive and saves it through f_strActivar instead of removing it,
    ''' returning that call's string.
    ''' </summary>
    Public Shared Function f_str_eliminarMotivoCambioEstado(ByVal p_int_idMotivo As Integer, ByVal p_int_idUsuario As Integer) As String
        Dim str_bloqueo As String = ""
        Dim obj_motivo As doc_motivoestado = New doc_motivoestado(p_int_idMotivo, p_int_idUsuario)

        obj_motivo.a_bol_active = False
        str_bloqueo = obj_motivo.f_strActivar()

        Return str_bloqueo
    End Function

    ''' <summary>
    ''' Reads usarRecordatorio from the documentos module. With several rows, the first after
    ''' sorting by eid wins. valor is converted implicitly to Boolean, so it must hold boolean or
    ''' numeric text. No row gives False.
    ''' </summary>
    Public Shared Function f_bol_usarRecordatorios(ByVal p_str_eid As String) As Boolean
        Dim bol_usarRecordatorios As Boolean = False
        Dim dtt_parametros As DataTable = gen_config.f_dttgen_configes("modulo = 'documentos' and config='usarRecordatorio'", "eid", "id, config,valor", p_str_eid)

        If dtt_parametros.Rows.Count > 0 Then
            bol_usarRecordatorios = dtt_parametros.Rows(0)("valor")
        End If
        dtt_parametros = Nothing
        Return bol_usarRecordatorios
    End Function

    ''' <summary>
    ''' Resolves text of the form prefix-number to a document id. Example: "FAC-123" searches
    ''' prefijo 'FAC' with documento_numero 123. "FAC-12-3" also searches 12, since only the first
    ''' two parts are read. Returns 0 when there is no dash, when the number part is not an integer,
    ''' or when the search finds zero or several documents.
    ''' </summary>
    Public Shared Function f_int_idDocXnumero(ByVal p_str_numero As String, ByVal p_str_eid As String) As Integer
        Dim int_nume As Integer
        Dim dtt_doc As DataTable
        Dim str_prefijo As String = p_str_numero.Split("-"c)(0)

        If p_str_numero.Contains("-") Then
            If Integer.TryParse(p_str_numero.Split("-"c)(1), int_nume) Then
                ' Quotes in the prefix are doubled so it stays a single literal in the filter,
                ' while the number is already an Integer.
                dtt_doc = doc_documento.f_dttdoc_documentos("prefijo='" & str_prefijo.Replace("'", "''") & "' and documento_numero=" & int_nume, , "id", p_str_eid)
                If dtt_doc.Rows.Count = 1 Then
                    Return dtt_doc.Rows(0)("id")
                End If
            End If
        End If
        Return 0
    End Function

End Class
