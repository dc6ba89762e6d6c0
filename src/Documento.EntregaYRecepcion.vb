' Handles receiving purchase-order items into a warehouse entry, delivering requisition items
' through an exit document, closing documents, and moving an order's planned costs onto its parent
' document; it also provides lookups on document flows and subtype attributes. Receipt and
' delivery run in a fixed chain: validate, store the chosen warehouse on each item, create the
' entry or exit header, create its items, change its state, then recalculate document details.
' Errors travel as message strings, and most steps run only while the accumulated result is still
' empty. Document objects are handed to the state change through a doc_documento variable and
' copied back afterwards.
Imports System.Runtime.InteropServices.ComTypes
Imports capadatos.samm_datos
Imports Microsoft.Win32.SafeHandles
Imports capadatos
Imports System.Web.HttpUtility
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json

Partial Public Class Documento

  ''' <summary>
  ''' Acts only when the order's parent document is of type ot, and otherwise returns an empty
  ''' string. Each order item with a catalog id above 0 has its executed values rebuilt from its
  ''' planned values. If costearValorIngreso is "1", its planned quantity and subtotal are also
  ''' added to a parent item's executed values. For example, an order item with quantity 3 and
  ''' subtotal 150 that matches a parent item already at 2 and 100 leaves that parent item at 5 and
  ''' 250. At the end the parent document is totalled, and the messages from every save are
  ''' concatenated.
  ''' </summary>
  Private Shared Function f_str_afectarCostosDeldocPadre(ByRef p_obj_documentoOC As doc_documento_ordenCompra, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String) As String
    Dim v_dtr_dtr As DataRow
    Dim v_str_resultado As String = ""

    Dim v_obj_catalogo As cat_catalogo
    Dim v_str_costearValorIngreso As String
    Dim v_dtt_itemsOC As DataTable
    Dim v_dtt_itemsSOL As DataTable
    Dim v_dtv_itemsSOL As DataView

    Dim v_obj_itemDoc As doc_itemDocumento


    v_str_costearValorIngreso = Aplicacion.f_str_parametroGeneral(enu_config.costearValorIngreso.ToString, "documentos", p_eid)
    ' Order items and parent-document items are read with the same column list, so rows from
    ' either table can be read the same way below.
    v_dtt_itemsOC = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documentoOC.a_int_id, "", "id,id_itemdocumento,cantidadPlaneado,totalPlaneado,id_catalogo,valorUnitarioPlaneado,subtotalPlaneado,dtoPlaneado,ivaPlaneado", p_eid)

    v_dtt_itemsSOL = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documentoOC.a_int_id_documento, "", "id,id_itemdocumento,cantidadPlaneado,totalPlaneado,id_catalogo,valorUnitarioPlaneado,subtotalPlaneado,dtoPlaneado,ivaPlaneado", p_eid)

    If New doc_documento(p_obj_documentoOC.a_int_id_documento, 0).a_int_id_tipodocumento = enu_tipoDocumento.ot Then
      For Each v_dtr_dtr In v_dtt_itemsOC.Rows
        v_dtv_itemsSOL = v_dtt_itemsSOL.DefaultView
        ' The same DefaultView is reused on every pass, so each new RowFilter replaces the
        ' previous one and leaves only parent items with this row's catalog id.
        v_dtv_itemsSOL.RowFilter = "id_catalogo=" & v_dtr_dtr("id_catalogo")
        If v_dtr_dtr("id_catalogo") > 0 Then
          v_obj_itemDoc = New doc_itemDocumento(v_dtr_dtr("id"), p_int_idUsuario)
          ' Executed values are cleared before planned values are copied into them, so repeated
          ' runs do not stack on earlier executed amounts.
          s_limpiarEjecutadoEnItem(v_obj_itemDoc)
          s_PlaneadoAEjecutado(v_obj_itemDoc)
          v_str_resultado &= v_obj_itemDoc.f_strActualizar()

          v_obj_catalogo = New cat_catalogo(v_dtr_dtr("id_catalogo"), p_int_idUsuario)

          If v_str_costearValorIngreso = "1" Then
            ' ToTable materializes the filtered rows; when several parent items share the catalog
            ' id, only the first one receives the amounts.
            If v_dtv_itemsSOL.ToTable.Rows.Count > 0 Then
              v_obj_itemDoc = New doc_itemDocumento(v_dtv_itemsSOL.ToTable.Rows(0)("id"), p_int_idUsuario)
              v_obj_itemDoc.a_dbl_cantidadEjecutado += v_dtr_dtr("cantidadPlaneado")
              v_obj_itemDoc.a_dbl_costoEjecutado += v_dtr_dtr("subtotalPlaneado")
              v_str_resultado &= f_str_guardarItemDocumento(v_obj_itemDoc, False, p_uid, p_eid, p_int_idUsuario)
            Else
              ' Without a catalog match, the item that the order row points to through
              ' id_itemdocumento is used instead, if there is one.
              If CInt(v_dtr_dtr("id_itemdocumento")) > 0 Then
                v_obj_itemDoc = New doc_itemDocumento(v_dtr_dtr("id_itemdocumento"), p_int_idUsuario)
                v_obj_itemDoc.a_dbl_costoEjecutado += v_dtr_dtr("subtotalPlaneado")
                v_obj_itemDoc.a_dbl_cantidadEjecutado += v_dtr_dtr("cantidadPlaneado")
                v_str_resultado &= f_str_guardarItemDocumento(v_obj_itemDoc, False, p_uid, p_eid, p_int_idUsuario)
              Else
                ' With no match and no linked item, the order item object is reused: it is
                ' cleared, its id is reset to 0 and it is pointed at the parent document, carrying
                ' only this row's subtotal and quantity as executed values.
                s_limpiarEjecutadoEnItem(v_obj_itemDoc)
                s_limpiarPlaneadoEnItem(v_obj_itemDoc)

                v_obj_itemDoc.a_int_id = 0
                v_obj_itemDoc.a_dbl_costoEjecutado = v_dtr_dtr("subtotalPlaneado")
                v_obj_itemDoc.a_dbl_cantidadEjecutado = v_dtr_dtr("cantidadPlaneado")
                v_obj_itemDoc.a_int_id_documento = p_obj_documentoOC.a_int_id_documento
                v_str_resultado &= f_str_guardarItemDocumento(v_obj_itemDoc, False, p_uid, p_eid, p_int_idUsuario)
              End If
            End If
          End If


        End If
        v_dtv_itemsSOL = Nothing
      Next
      'Total de la solicitud
      f_str_totalizarDocumento(p_obj_documentoOC.a_int_id_documento, False, p_eid, p_int_idUsuario)
    End If
    Return v_str_resultado
  End Function

  ''' <summary>
  ''' Returns True when the flow code has at least one flow row whose origin subtype is 0, and False
  ''' when it has none or the query returns Nothing. Single quotes in the code are doubled so they
  ''' cannot end the filter literal early.
  ''' </summary>
  Public Shared Function f_bol_CreaDocumentoSinEstadoInicial(ByVal p_str_flujoCodigo As String) As Boolean
    Dim v_dtt_tabla As DataTable




    v_dtt_tabla = doc_flujoDocumento.f_dttdoc_flujoDocumentos("flujoDocumento_codigo='" & Replace(p_str_flujoCodigo, "'", "''") & "' and id_subtipoDocumento_origen=0", , "id")

    If (v_dtt_tabla IsNot Nothing) AndAlso (v_dtt_tabla.Rows.Count > 0) Then
      Return True
    End If

    Return False

  End Function

  ''' <summary>
  ''' Sets the closing date, then closes related documents in cascade. The parent request is closed
  ''' only when p_bol_cierreSOL is set and the parent's subtype has cerrarSol. A purchase order is
  ''' closed through s_cerrarOrdenCompra. A requisition whose parent is also a requisition closes
  ''' through s_cerrarRequisicion.
  ''' </summary>
  Private Sub s_cerrarDocumento(ByRef p_obj_documento As doc_documento, ByVal p_dat_fechaCierre As Date, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String, ByVal p_bol_cierreSOL As Boolean)
    Dim v_int_idDoc As Integer
    Dim v_dtr_dtr As DataRow



    ' A Date compared with Nothing tests for the default value, so callers that pass no closing
    ' date get the current time.
    If p_dat_fechaCierre = Nothing Then
      p_obj_documento.a_dat_fechaCierre_ff = Now
      If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ot Then
        Dim v_dtt_tabla As DataTable
        Dim v_arr_fechasFin As ArrayList
        Dim v_dat_fechaFin As DateTime
        ' For an ot, the closing date becomes the latest end time among repair programmings that
        ' have a technical report. Each end time is desde_fh plus duracion in hours. For example,
        ' 08:00 for 2 hours and 10:00 for 3 hours give 10:00 and 13:00, so the closing date is
        ' 13:00.
        v_dtt_tabla = ort_programacion.f_dttort_programaciones("id_reporteTecnico>0 and id_tipoProgramacion=" & enu_ort_tipoProgramacion.Reparación & " and [id_documento.ot]=" & p_obj_documento.a_int_id, "desde_fh", "id,desde_fh,duracion", p_eid)
        v_arr_fechasFin = New ArrayList
        For Each v_dtr_dtr In v_dtt_tabla.Rows
          v_dat_fechaFin = v_dtr_dtr("desde_fh")
          v_dat_fechaFin = v_dat_fechaFin.AddHours(v_dtr_dtr("duracion"))
          v_arr_fechasFin.Add(v_dat_fechaFin)
        Next
        v_arr_fechasFin.Sort()
        ' When the ot has no such programming, the closing date stays at Now.
        If v_dtt_tabla.Rows.Count > 0 Then
          p_obj_documento.a_dat_fechaCierre_ff = v_arr_fechasFin(v_arr_fechasFin.Count - 1)
        End If
      End If
    Else
      p_obj_documento.a_dat_fechaCierre_ff = p_dat_fechaCierre
    End If

    v_int_idDoc = p_obj_documento.a_int_id_documento
    Dim v_obj_doc As New doc_documento(v_int_idDoc, p_int_idUsuario)
    Dim v_obj_subtipoDoc As New doc_subtipoDocumento(v_obj_doc.a_int_id_subtipoDocumento, p_int_idUsuario)


    If p_bol_cierreSOL And v_obj_subtipoDoc.a_bol_cerrarSol Then
      s_cerrarSolicitudPadre(p_obj_documento.a_int_id_documento, p_eid, p_uid, p_int_idUsuario, p_str_eidEstados, True)
    End If
    If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ordenCompra Then
      s_cerrarOrdenCompra(p_obj_documento, p_eid, p_uid, p_int_idUsuario, p_str_eidEstados)
    End If

    If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.requisicion And p_obj_documento.a_int_id_documento > 0 _
       And New doc_documento(p_obj_documento.a_int_id_documento, 0).a_int_id_tipodocumento = enu_tipoDocumento.requisicion Then
      s_cerrarRequisicion(New doc_documento(p_obj_documento.a_int_id_documento, p_int_idUsuario), p_obj_documento, p_eid, p_uid, p_int_idUsuario)
    End If
  End Sub

  ''' <summary>
  ''' The list starts with "-1", so it is never empty and can be placed directly inside an IN (...)
  ''' clause. A destination subtype reachable from origin 0 is added only if at least one state is
  ''' configured for it. For example, destinations 5 and 8, where only 5 has states, return "-1,5".
  ''' </summary>
  Public Shared Function f_str_subtiposValidos(ByVal p_int_tipoDocumento As Integer) As String
    Dim v_dtr_dtr As DataRow
    Dim v_dtt_tabla As DataTable
    Dim v_dtt_subtipos As DataTable
    Dim v_str_ids As String = "-1"
    v_dtt_tabla = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipodocumento_origen=0 and id_subtipoDocumento_destino in (select id from doc_subtipodocumento where id_tipodocumento=" & p_int_tipoDocumento & ")", , "id_subtipoDocumento_destino")
    For Each v_dtr_dtr In v_dtt_tabla.Rows
      v_dtt_subtipos = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("id_subtipodocumento=" & v_dtr_dtr("id_subtipoDocumento_destino"), "doc_estadoTipoDocumento_orden", "id_estadoTipoDocumento,doc_subtipoDocumento_id_tipoDocumento as id_tipoDocumento")
      If v_dtt_subtipos.Rows.Count > 0 Then
        v_str_ids &= "," & v_dtr_dtr("id_subtipoDocumento_destino")
      End If
    Next
    Return v_str_ids
  End Function

  ''' <summary>
  ''' True only when both conditions hold: the subtype has at least one active, mandatory,
  ''' non-variable attribute, and the crearDocAtributoObligatorio parameter is "1".
  ''' </summary>
  Public Shared Function f_bol_documentoConAtributosObligatorios(ByVal p_int_idsubTipoDoc As Integer, ByVal p_str_eid As String) As Boolean
    Dim v_dtt_tabla As DataTable


    v_dtt_tabla = doc_subtipoDocumento_atributo.f_dttdoc_subtipoDocumento_atributos("[id_subtipoDocumento]=" & p_int_idsubTipoDoc & " and cat_atributo_esObligatorio=1 and cat_atributo_esVariable=0 and active=1", "cat_atributo_id_seccionAtributo", "cat_atributo_id_tipoAtributo,cat_atributo_id_seccionAtributo,id_atributo,cat_atributo_atributo,-1 as ordenSeccion,''as valor,0 as id_opcionatributo,[subtipoDocumento_atributo] as valorDefecto, cat_atributo_esObligatorio as obligatorio,unidad", p_str_eid)

    If v_dtt_tabla.Rows.Count > 0 AndAlso
      Aplicacion.f_str_parametroGeneral(enu_config.crearDocAtributoObligatorio.ToString, "documentos", p_str_eid) = "1" Then
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Active non-variable attributes are returned with placeholder columns: ordenSeccion as -1, an
  ''' empty valor and option 0. After s_insertarSecciones has worked on the table, it is copied in
  ''' ordenSeccion then orden order.
  ''' </summary>
  Public Shared Function f_dtt_caracteristicasXSubtipo(ByVal p_int_idSubTipoDoc As Integer, ByVal p_str_eid As String) As DataTable
    Dim v_dtt_tabla As DataTable
    Dim v_dtv_tabla As DataView

    v_dtt_tabla = doc_subtipoDocumento_atributo.f_dttdoc_subtipoDocumento_atributos("[id_subtipoDocumento]=" & p_int_idSubTipoDoc & " and cat_atributo_esVariable=0 and active=1", "cat_atributo_id_seccionAtributo asc,orden asc", "id,cat_atributo_id_tipoAtributo,cat_atributo_id_seccionAtributo,id_atributo,cat_atributo_atributo,-1 as ordenSeccion,''as valor,0 as id_opcionatributo,[subtipoDocumento_atributo] as valorDefecto, [mostrarAPI] as mostrarAPI, cat_atributo_esObligatorio as obligatorio,unidad,orden", p_str_eid)

    s_insertarSecciones(v_dtt_tabla, p_str_eid)
    v_dtv_tabla = New DataView(v_dtt_tabla, "", "ordenSeccion asc,orden asc", DataViewRowState.CurrentRows)
    Return v_dtv_tabla.ToTable

  End Function


  ''' <summary>
  ''' Shorter overload that passes empty observations, an empty exit code and 0 as the receiving
  ''' user.
  ''' </summary>
  Public Shared Function f_str_entregarRQ(ByVal p_idRQ As Integer, ByVal p_int_tipoSalida As Integer, ByVal p_dtt As DataTable, ByVal p_int_idBodega As Integer, ByVal p_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
    Return f_str_entregarRQ(p_idRQ, p_int_tipoSalida, p_dtt, p_int_idBodega, "", "", p_idUsuario, p_str_eid, p_str_uid, 0)
  End Function

  ''' <summary>
  ''' Overload that passes 0 as the receiving user.
  ''' </summary>
  Public Shared Function f_str_entregarRQ(ByVal p_idRQ As Integer, ByVal p_int_tipoSalida As Integer, ByVal p_dtt As DataTable, ByVal p_int_idBodega As Integer, ByVal p_str_observaciones As String, ByVal p_str_docsalidaCodigo As String, ByVal p_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
    Return f_str_entregarRQ(p_idRQ, p_int_tipoSalida, p_dtt, p_int_idBodega, p_str_observaciones, p_str_docsalidaCodigo, p_idUsuario, p_str_eid, p_str_uid, 0)
  End Function

  ''' <summary>
  ''' Receives the rows of p_dtt with recibir above 0 into p_int_idBodega. It creates an entry
  ''' document, moves it to the CER received state and updates the location of each received catalog
  ''' item in that warehouse. The order moves to its executed state once nothing is pending. An
  ''' empty string means success; otherwise the first error message is returned and later steps are
  ''' skipped.
  ''' </summary>
  Public Shared Function f_str_recibirOC(ByVal p_idOC As Integer, ByVal p_int_tipoEntrada As Integer, ByVal p_dtt As DataTable, ByVal p_int_idBodega As Integer, ByVal p_str_observaciones As String, ByVal p_str_docEntradaCodigo As String, ByVal p_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
    Dim v_obj_OC As doc_documento_ordenCompra = New doc_documento_ordenCompra(p_idOC, p_idUsuario)
    Dim v_str_resultado As String = f_str_validarRecibidoOC(v_obj_OC, p_int_tipoEntrada)
    Dim v_int_idEstado_nuevo As Integer
    Dim v_dtr_dr As DataRow
    Dim v_obj_item As doc_itemDocumento
    Dim v_obj_entrada As doc_documento_entrada
    Dim v_dtt_bodega As DataTable
    Dim v_obj_catalogoBodega As cat_catalogo_bodega
    Dim v_dr_dr As DataRow
    Dim v_obj_documento As doc_documento

    ' This is the state for the new entry; the variable is later reused for the order's executed
    ' state.
    v_int_idEstado_nuevo = f_int_estadoDocumento("CER", enu_estadoTipoDocumento.recibido, p_str_eid)
    If v_str_resultado = "" Then
      'Almacena la bodega seleccionada en el item
      For Each v_dtr_dr In p_dtt.Rows
        ' The check on v_str_resultado stops further item updates after the first failure.
        If v_dtr_dr("recibir") > 0 And v_str_resultado = "" Then
          v_obj_item = New doc_itemDocumento(v_dtr_dr("id"), p_idUsuario)
          v_obj_item.a_int_id_bodega = p_int_idBodega
          v_str_resultado &= v_obj_item.f_strActualizar()
        End If
      Next

      'Crea la entrada de todos los items con cantidad positiva
      v_obj_entrada = Nothing
      ' v_obj_entrada starts as Nothing, and the steps below use it after this call.
      If v_str_resultado = "" Then v_str_resultado = f_str_crearEntrada(p_idOC, p_int_tipoEntrada, p_str_observaciones, v_obj_entrada, p_str_docEntradaCodigo, p_idUsuario, p_str_eid, p_str_uid)


      If v_str_resultado = "" Then
        v_str_resultado = f_str_crearItemsEntrada(v_obj_entrada, p_dtt, p_idUsuario)


        If v_str_resultado = "" Then
          ' The order's details are recalculated before any state change, so the pending-quantity
          ' check below sees the received amounts.
          v_str_resultado &= f_str_guardarDetalleDocumento(v_obj_OC.a_int_id, p_str_uid, p_str_eid, p_idUsuario, enu_tipoDocumento.ordenCompra)


          If v_str_resultado = "" Then
            'Cambia el estado de la entrada
            v_obj_documento = v_obj_entrada
            ' The entry goes through a doc_documento variable and is copied back, so v_obj_entrada
            ' refers to whatever object the state change leaves there.
            v_str_resultado = New Documento().f_str_cambiarEstadoDocumento(v_obj_documento, v_int_idEstado_nuevo, p_str_eid, p_str_uid, p_idUsuario, p_str_eid, p_str_eid)
            v_obj_entrada = v_obj_documento

            If v_str_resultado = "" Then
              For Each v_dr_dr In p_dtt.Rows
                If v_dr_dr("recibir") > 0 Then
                  ' The catalog-warehouse record is found through the catalog of the received
                  ' item; without an active record for that warehouse, the location is not stored.
                  v_dtt_bodega = cat_catalogo_bodega.f_dttcat_catalogo_bodegas("active=1 and id_bodega = " & p_int_idBodega & " and id_catalogo= (select id_catalogo from doc_itemDocumento where id = " & v_dr_dr("id") & ")", , "id", p_str_eid)
                  If v_dtt_bodega.Rows.Count > 0 Then
                    v_obj_catalogoBodega = New cat_catalogo_bodega(v_dtt_bodega.Rows(0).Item(0), p_idUsuario)
                    v_obj_catalogoBodega.a_str_localizacion = v_dr_dr("localizacion")
                    v_obj_catalogoBodega.f_strActualizar()
                  End If
                End If
              Next
              v_int_idEstado_nuevo = f_int_estadoDocumento("CER", enu_estadoTipoDocumento.ejecutado, p_str_eid)
              ' The order changes state only if it is not already executed and no item has
              ' cantidadplaneado above cantidadejecutado. For example, items at 10/10 and 4/4
              ' trigger the change, while any item at 10/6 keeps the order open.
              If New doc_documento(p_idOC, 0).a_int_id_estadoTipoDocumento <> v_int_idEstado_nuevo AndAlso (doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & v_obj_OC.a_int_id & " and cantidadplaneado>cantidadejecutado", , "id", p_str_eid).Rows.Count = 0) Then
                'Cambia el estado de la OC
                v_obj_documento = v_obj_OC
                v_str_resultado = New Documento().f_str_cambiarEstadoDocumento(v_obj_documento, v_int_idEstado_nuevo, p_str_eid, p_str_uid, p_idUsuario, p_str_eid, p_str_eid)
                v_obj_OC = v_obj_documento
              End If

            End If


          End If
        End If
      End If

    End If

    Return v_str_resultado

  End Function

  ''' <summary>
  ''' Delivers every row of p_dtt from p_int_idBodega through a new exit document of subtype
  ''' p_int_tipoSalida, then recalculates the details of the requisition and of its parent ot, if it
  ''' has one. The requisition is loaded with user -1.
  ''' </summary>
  Public Shared Function f_str_entregarRQ(ByVal p_idRQ As Integer, ByVal p_int_tipoSalida As Integer, ByVal p_dtt As DataTable, ByVal p_int_idBodega As Integer, ByVal p_str_observaciones As String, ByVal p_str_docsalidaCodigo As String, ByVal p_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuarioRecibe As Integer) As String
    Dim v_obj_RQ As doc_documento_requisicion = New doc_documento_requisicion(p_idRQ, -1)
    Dim v_str_resultado As String = f_str_validarEntregaRQ(v_obj_RQ, p_int_tipoSalida)
    Dim v_int_idEstado_nuevo As Integer
    Dim v_dtr_dr As DataRow
    Dim v_obj_item As doc_itemDocumento
    Dim v_obj_salida As doc_documento_salida
    Dim v_dtt_transiciones As DataTable
    Dim v_obj_documento As doc_documento


    v_dtt_transiciones = Nothing
    ' Default target state, used only when no CER transition is configured for the exit's current
    ' state.
    v_int_idEstado_nuevo = f_int_estadoDocumento("CER", enu_estadoTipoDocumento.entregado, p_str_eid)
    If v_str_resultado = "" Then
      'Almacena la bodega seleccionada en el item
      For Each v_dtr_dr In p_dtt.Rows
        ' Unlike receipt, every row is updated regardless of quantity, and update errors
        ' accumulate instead of stopping the loop.
        v_obj_item = New doc_itemDocumento(v_dtr_dr("id"), p_idUsuario)
        v_obj_item.a_int_id_bodega = p_int_idBodega
        v_str_resultado &= v_obj_item.f_strActualizar()
      Next

      ' Red-exit validation runs only after all warehouse updates succeed, and it runs against the
      ' rows being delivered.
      If v_str_resultado = "" Then v_str_resultado = Documento.f_str_validarSalidasRojo(p_idRQ, p_dtt, p_str_eid)
      If v_str_resultado = "" Then
        'Crea la salida de todos los items
        v_obj_salida = Nothing
        v_str_resultado = f_str_crearSalida(p_idRQ, p_int_tipoSalida, p_str_observaciones, v_obj_salida, p_str_docsalidaCodigo, p_idUsuario, p_str_eid, p_str_uid, p_int_idUsuarioRecibe)


        If v_str_resultado = "" Then
          v_str_resultado = f_str_crearItemsSalida(v_obj_salida, p_dtt, p_idUsuario)


          If v_str_resultado = "" Then
            ' p_int_tipoSalida is used as the subtype id. The first active transition from the
            ' exit's current state to a state coded CER supplies the target state.
            v_dtt_transiciones = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("active=1 and id_subtipodocumento=" & p_int_tipoSalida & " and doc_estadotipodocumento_destino_estadotipodocumento_codigo in('CER') and id_estadotipodocumento=" & v_obj_salida.a_int_id_estadoTipoDocumento)
            If v_dtt_transiciones.Rows.Count > 0 Then
              v_int_idEstado_nuevo = v_dtt_transiciones.Rows(0).Item("id_estadotipodocumento_destino")
            End If
            'Cambia el estado de la salida
            v_obj_documento = v_obj_salida
            v_str_resultado = New Documento().f_str_cambiarEstadoDocumento(v_obj_documento, v_int_idEstado_nuevo, p_str_eid, p_str_uid, p_idUsuario, p_str_eid, p_str_eid)
            v_obj_salida = v_obj_documento

            ' Detail recalculation runs even when the state change returned an error, and its
            ' messages are appended after that error.
            If v_obj_RQ.a_int_id_documento > 0 Then
              v_str_resultado &= f_str_guardarDetalleDocumento(v_obj_RQ.a_int_id_documento, p_str_uid, p_str_eid, p_idUsuario, enu_tipoDocumento.ot)
            End If
            v_str_resultado &= f_str_guardarDetalleDocumento(v_obj_RQ.a_int_id, p_str_uid, p_str_eid, p_idUsuario, enu_tipoDocumento.requisicion)


          End If
        End If
      End If

    End If

    Return v_str_resultado

  End Function

End Class
