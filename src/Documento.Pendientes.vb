' Groups document-workflow helpers of the Documento class that sit on top of the capadatos entity
' classes. Most of them query those entities with SQL filter fragments built by string
' concatenation, then read or update the returned rows. One flow decides whether a requisition can
' be closed by comparing its items with the items of its active output child documents. Other
' methods build a work order from a request and pick the first print-format report the user's
' profile may see. Others flag reminder comments or open pending items tied to a document's
' equipment or third party, and turn selected pending items into document items. The rest
' deactivate a document contact, finalize a comment thread and locate a purchase-return ancestor.
Imports sellario.Aplicacion
Imports sellario.Miscelanea
Imports System.Web.UI.WebControls
Imports capadatos.samm_datos
Imports capadatos.cla_datos
Imports System.Web
Partial Public Class Documento

#Region "PUTOS DE DOCOS"


#Region "problemas 201612232041"
#Region "flujo"
    ''' <summary>
    ''' Decides whether the requisition p_obj_documento is fully satisfied, then either moves it to
    ''' the "CER" state or advances the child document and re-saves the parent; the boolean flag
    ''' carries the verdict from the item comparison to the final state change.
    ''' </summary>
    Private Sub s_cerrarRequisicion(ByVal p_obj_documento As doc_documento, ByVal p_obj_documentoHijo As doc_documento, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_usuario As Integer)
        ' Starts True, so a requisition that reaches the first check with all items executed keeps
        ' this value without further work.
        Dim l_bol_tieneMsEjecutadoQuePlaneado As Boolean = True
        ' Loads the items of active child documents whose subtype belongs to an active output
        ' document type (essalida=1), i.e. what the children have planned against this
        ' requisition.
        Dim l_dtt_itemDocumento = doc_itemDocumento.f_dttdoc_itemDocumentos(" doc_documento_id_subtipodocumento in( select id from doc_subtipodocumento where active=1 and id_tipodocumento in (select id from doc_tipodocumento where essalida=1 and active=1) )  and active=1 and  " +
                                                                " id_documento in (select id from doc_documento where active=1 and  id_documento= " + CStr(p_obj_documento.a_int_id) + ")", "", "id_documento,cantidadplaneado,cantidadejecutado,id_catalogo", "")
        ' Loads the requisition's own items; their planned and executed quantities are compared
        ' against the children's items below.
        Dim l_dtt_itemDocumentoConEntradasRelacionadas = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" + CStr(p_obj_documento.a_int_id), "", "id_documento,cantidadplaneado,cantidadejecutado,id_catalogo", "")
        ' Keeps only items whose executed quantity already reaches the planned one; if that
        ' filtered count equals the full count (including the 0 >= 0 case of no items) the
        ' requisition counts as complete.
        l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.RowFilter = "cantidadejecutado>=cantidadplaneado"
        If l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.ToTable.Rows.Count >= l_dtt_itemDocumentoConEntradasRelacionadas.Rows.Count Then
            l_bol_tieneMsEjecutadoQuePlaneado = True
        Else
            ' Both filters are cleared so the distinct-catalog counts in the next check use every
            ' row of each table.
            l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.RowFilter = ""
            l_dtt_itemDocumento.DefaultView.RowFilter = ""
            'valido que lo pedido sea igual a todo lo que esta como item del documento
            If CDbl(l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.ToTable(True, {"id_catalogo"}).Compute("count ( id_catalogo)", "1=1 and id_catalogo > 0")) = CDbl(l_dtt_itemDocumento.DefaultView.ToTable(True, {"id_catalogo"}).Compute("count ( id_catalogo)", "1=1")) Then
                ' Narrows the requisition's rows to those still short (executed below planned)
                ' whose catalog also appears among the children's items, using f_str_campoToComas
                ' to build the comma-separated catalog list.
                l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.RowFilter = " cantidadejecutado < cantidadplaneado and id_catalogo in(" + f_str_campoToComas(l_dtt_itemDocumento, "id_Catalogo", ",") + ")"
                ' The filtered rows are checked against the child-catalog condition again, and the
                ' walk below only runs when that count matches the number of short rows.
                If l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.ToTable.Select(" id_catalogo in(" + f_str_campoToComas(l_dtt_itemDocumento, "id_Catalogo", ",") + ")").Length = l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.ToTable.Rows.Count Then
                    If l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.ToTable.Rows.Count > 0 Then
                        ' solo analizo los obsoletos que tienen diferencia con respecto al ejecutado está en 0
                        ' para la cantidad calculada que estan pedidas y no ejecutadas 
                        ' señores le voy a preguntar al documento de entrada para ver si la podido satisfacer 
                        For Each l_dtr As DataRow In l_dtt_itemDocumentoConEntradasRelacionadas.DefaultView.ToTable.Rows
                            ' The short item's catalog must appear in the children; otherwise the
                            ' flag turns False.
                            If l_dtt_itemDocumento.Select("id_catalogo=" & l_dtr("id_Catalogo")).Length > 0 Then
                                ' Example: requisition planned 10 and executed 4, children plan 6
                                ' of that catalog, so 6 + 4 = 10 >= 10 and the item counts as
                                ' covered; with children planning 5 the sum is 9 and the flag
                                ' turns False.
                                If CDbl(l_dtt_itemDocumento.Compute("sum(cantidadplaneado)", "id_catalogo=" & l_dtr("id_Catalogo"))) + l_dtr("cantidadejecutado") >= l_dtr("cantidadplaneado") Then
                                    'si mis súbditos me bajaron todo esto entonces todo ok xD
                                    l_bol_tieneMsEjecutadoQuePlaneado = True
                                Else
                                    'no joda mis súbditos todavia no me han bajado todo lo que quiero
                                    l_bol_tieneMsEjecutadoQuePlaneado = False
                                    ' Leaves the loop at the first shortfall, so one uncovered
                                    ' item is enough to keep the requisition open.
                                    Exit For
                                End If
                            Else
                                ' No Exit For here, so later rows of the loop are still evaluated
                                ' and assign the flag again.
                                l_bol_tieneMsEjecutadoQuePlaneado = False
                                'si no los tengo en el documento hijo 
                            End If
                        Next
                    Else
                        'si no tengo un ejecutado mayor a 0 ps no la puedo cerrar creo 
                        l_bol_tieneMsEjecutadoQuePlaneado = False
                    End If
                Else
                    'si no tengo todos los item siguientes ps no esta completa ps no la puedo finalizar creo 
                    l_bol_tieneMsEjecutadoQuePlaneado = False
                End If
            Else
                ' Reached when the number of distinct positive catalogs in the requisition differs
                ' from the number of distinct catalogs in its children.
                l_bol_tieneMsEjecutadoQuePlaneado = False
            End If
        End If
        ' Closing also requires the document not to be in the "CER" state yet and its current
        ' state to be among those f_dtt_estadosDisponiblesParaCerrar returns for this user as able
        ' to move to "CER".
        If l_bol_tieneMsEjecutadoQuePlaneado And p_obj_documento.a_int_id_estadoTipoDocumento <> f_int_estadoDocumento("CER", enu_tipoDocumento.requisicion, p_str_eid) _
            And f_dtt_estadosDisponiblesParaCerrar(f_int_estadoDocumento("CER", enu_tipoDocumento.requisicion, p_str_eid), p_int_usuario, p_str_eid).Select("id =" + CStr(p_obj_documento.a_int_id_estadoTipoDocumento)).Length > 0 Then
            ' Moves the requisition to the "CER" state resolved for the requisition type in
            ' company p_str_eid, stamped with the current time.
            f_str_cambiarEstadoDocumento(p_obj_documento, f_int_estadoDocumento("CER", enu_tipoDocumento.requisicion, p_str_eid), p_str_eid, p_str_uid, p_int_usuario, p_str_eid, p_str_eid, False, "", Now, True, Nothing, Nothing, Nothing, False, "")
        Else
            ' When the requisition cannot be closed, the child document is processed by
            ' f_str_cambiarEstadoDocumentoyReplicarItems and the parent is then persisted through
            ' f_strActualizar.
            f_str_cambiarEstadoDocumentoyReplicarItems(p_obj_documentoHijo, p_str_eid, p_str_eid, p_str_eid, p_str_uid, p_int_usuario)
            p_obj_documento.f_strActualizar(Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Returns the id of the subtype whose prefix matches p_str_prefijo among those returned for
    ''' the given enumeration; when no row matches, indexing the empty Select result raises an
    ''' exception.
    ''' </summary>
    Public Function f_int_obtener_subtipoXprefijo(ByVal p_str_prefijo As String, ByVal p_int_enumeracion As Integer) As Integer
        Dim l_int_respuesta As Integer
        Dim l_dtt_subtipos As DataTable = f_dtt_obtenerSubtipodocumento(p_int_enumeracion)
        ' The id is read as text and converted implicitly to Integer on assignment.
        l_int_respuesta = l_dtt_subtipos.Select("prefijo='" + p_str_prefijo + "'")(0)("id").ToString
        Return l_int_respuesta
    End Function
    ''' <summary>
    ''' Creates and inserts a work order from a request, copying its equipment, branch, client,
    ''' supplier, priority, reason and code. Insertion messages are appended to the ByRef
    ''' p_str_error, and the method returns the work order's a_int_id after the insert.
    ''' </summary>
    Public Shared Function f_int_crearOT(ByVal p_obj_sol As doc_documento_solicitud, ByVal p_int_subtipoDocumento As Integer, ByVal p_int_idTipoServicio As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByRef p_str_error As String) As Integer
        Dim l_obj_ot As New doc_documento_ot(p_int_idUsuario)
        Dim l_obj_eq As New equ_equipo(p_obj_sol.a_int_id_equipo, p_int_idUsuario)
        Dim l_obj_sucursal As New ter_sucursal(p_obj_sol.a_int_id_sucursal, -1)
        Dim l_obj_tercero As New ter_tercero(p_obj_sol.a_int_id_tercero_cliente, -1)
        With l_obj_ot
            ' The description is the equipment serial, equipment name, branch name and third-party
            ' name joined by single spaces.
            .a_str_documento_ot = l_obj_eq.a_str_equipo_serial + " " + l_obj_eq.a_str_equipo + " " + l_obj_sucursal.a_str_sucursal + " " + l_obj_tercero.a_str_tercero
            .a_int_id_subtipoDocumento = p_int_subtipoDocumento
            .a_str_prefijo = New doc_subtipoDocumento(.a_int_id_subtipoDocumento, -1).a_str_prefijo
            ' The prefix and initial state are both derived from the subtype just assigned, so the
            ' subtype must be set before these two lines.
            .a_int_id_estadoTipoDocumento = f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_documento = p_obj_sol.a_int_id
            .a_int_id_departamentoSolicitud = p_obj_sol.a_int_id_departamentoSolicitud
            .a_dat_fecha_fh = Now
            .a_dat_fechaSugerida_fh = p_obj_sol.a_dat_fechaSugerida_fh
            .a_int_id_equipo = l_obj_eq.a_int_id
            .a_int_id_moneda = 1
            .a_int_id_prioridadDocumento = p_obj_sol.a_int_id_prioridadDocumento
            ' The due date is computed from the request's priority, copied on the previous line,
            ' starting from the current time.
            .a_dat_fechaLimite_fh = f_dat_fechaLimite(.a_int_id_prioridadDocumento, Now, p_int_idUsuario)
            .a_int_id_sucursal = p_obj_sol.a_int_id_sucursal
            .a_int_id_tercero_cliente = p_obj_sol.a_int_id_tercero_cliente
            .a_int_id_tercero_proveedor = p_obj_sol.a_int_id_tercero_proveedor
            .a_int_id_tipoServicio = p_int_idTipoServicio
            .a_str_motivoServicio = p_obj_sol.a_str_motivoServicio
            .a_str_direccionUbicacion = l_obj_sucursal.a_str_Direccion
            .a_str_telefono = l_obj_sucursal.a_str_telefono
            .a_str_cargo = p_obj_sol.a_str_cargo
            .a_str_trabajos = p_obj_sol.a_str_documento_codigo
            .a_int_id_zona = l_obj_sucursal.a_int_id_zona
            ' += keeps any text already in p_str_error, so callers can accumulate messages across
            ' several calls.
            p_str_error += .f_strInsertar(p_str_uid, p_str_eid, Nothing)
        End With
        ' Returns a_int_id read after f_strInsertar.
        Return l_obj_ot.a_int_id
    End Function
    ''' <summary>
    ''' Finds the first print-format report (esformato = '1') whose category equals the document's
    ''' subtype code, ordered by rep_reporte_orden; returns 0 when the document is not found active
    ''' or no report qualifies.
    ''' </summary>
    Public Shared Function f_int_obtener_idReporte(ByVal p_int_id_documento As Integer, ByVal p_idUsuario As Integer, ByVal p_str_eid As String) As Integer
        Dim l_str_sql As String
        Dim l_dtt_doc As DataTable
        Dim l_dtt_reporte As DataTable
        Dim l_int_reporte As Integer
        Dim l_obj_usr As New seg_usuario(p_idUsuario, p_idUsuario)
        l_dtt_doc = doc_documento.f_dttdoc_documentos("id = '" + CStr(p_int_id_documento) + "' and active = 1", "", "", p_str_eid)
        If l_dtt_doc.Rows.Count > 0 Then
            ' Single quotes in the subtype code are doubled so the value can sit inside the quoted
            ' filter literal.
            l_str_sql = l_dtt_doc.Rows(0)("doc_subtipoDocumento_subtipoDocumento_codigo").ToString.Replace("'", "''")
            ' A super-administrator profile sees every format report of the category; any other
            ' profile is limited to reports whose functionality is active for that profile in
            ' seg_perfil_funcionalidad.
            If l_obj_usr.a_int_id_perfil = enu_perfil.superAdministrador Then
                l_dtt_reporte = rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria ='" + l_str_sql + "' and active = 1 and id_reporte in (select id from rep_reporte where esformato = '1')", "rep_reporte_orden asc", "", p_str_eid)
            Else
                l_dtt_reporte = rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria ='" + l_str_sql + "' and active = 1 and id_reporte in (select id from rep_reporte where esformato = '1' ) and rep_reporte_id_funcionalidad in (select id_funcionalidad from seg_perfil_funcionalidad where active = 1 and id_perfil = '" + CStr(l_obj_usr.a_int_id_perfil) + "')", "rep_reporte_orden asc", "", p_str_eid)
            End If
            If l_dtt_reporte.Rows.Count > 0 Then
                ' Only the first row is used, i.e. the report with the lowest order value.
                l_int_reporte = l_dtt_reporte.Rows(0)("id_reporte").ToString
            End If
        End If
        Return l_int_reporte
    End Function
#End Region
#End Region
    ''' <summary>
    ''' Returns True when reminder comments (recordar=1) exist in the scope that fits the document
    ''' type, with the query built the same way as in f_bol_documentosPendientes.
    ''' </summary>
    Public Shared Function f_bol_comentariosPendientes(ByVal p_int_idDocumento As Integer, ByVal p_str_empresaActual As String) As Boolean
        Dim l_bol_retorno As Boolean = False
        Dim l_dtt_comentarios As DataTable = Nothing
        Dim l_obj_documento As New doc_documento(p_int_idDocumento, -1)
        Dim l_enu_tipoDocumento As enu_tipoDocumento = l_obj_documento.a_int_id_tipodocumento
        Dim l_int_idEquipo As Integer = 0
        Dim l_int_idTercero As Integer = 0
        ' For requests and work orders with equipment, comments from any active work order,
        ' request or quotation of that equipment count; without equipment (id 0 or less), the
        ' client third party is used instead.
        Select Case l_enu_tipoDocumento
            Case enu_tipoDocumento.solicitud
                l_int_idEquipo = New doc_documento_solicitud(p_int_idDocumento, -1).a_int_id_equipo
                If l_int_idEquipo > 0 Then
                    l_dtt_comentarios = doc_documentoComentario.f_dttdoc_documentoComentarios("recordar=1 and (id_documento in(select id from [doc_documento.ot] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.solicitud] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.cotizacion] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") )", "", "id,comentario,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                Else
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_cliente
                    l_dtt_comentarios = doc_documentoComentario.f_dttdoc_documentoComentarios("recordar=1 and doc_documento_id_tercero_cliente=" + CStr(l_int_idTercero), "", "id,comentario,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                End If
            Case enu_tipoDocumento.ordenTrabajo
                l_int_idEquipo = New doc_documento_ot(p_int_idDocumento, -1).a_int_id_equipo
                If l_int_idEquipo > 0 Then
                    l_dtt_comentarios = doc_documentoComentario.f_dttdoc_documentoComentarios("recordar=1 and (id_documento in(select id from [doc_documento.ot] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.solicitud] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.cotizacion] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") )", "", "id,comentario,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                Else
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_cliente
                    l_dtt_comentarios = doc_documentoComentario.f_dttdoc_documentoComentarios("recordar=1 and doc_documento_id_tercero_cliente=" + CStr(l_int_idTercero), "", "id,comentario,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                End If
            Case Else
                ' Other document types look at the client when their type is an output type and at
                ' the supplier otherwise.
                If New doc_tipoDocumento(l_enu_tipoDocumento, -1).a_bol_esSalida Then
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_cliente
                    l_dtt_comentarios = doc_documentoComentario.f_dttdoc_documentoComentarios("recordar=1 and doc_documento_id_tercero_cliente=" + CStr(l_int_idTercero), "", "id,comentario,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                Else
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_proveedor
                    l_dtt_comentarios = doc_documentoComentario.f_dttdoc_documentoComentarios("recordar=1 and doc_documento_id_tercero_proveedor=" + CStr(l_int_idTercero), "", "id,comentario,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                End If
        End Select
        ' Any row at all makes the result True; the comment text and the document label selected
        ' in the columns are not inspected here.
        If l_dtt_comentarios.Rows.Count > 0 Then
            l_bol_retorno = True
        End If
        Return l_bol_retorno
    End Function
    ''' <summary>
    ''' Returns True when pending items not yet dismissed (olvidar=0) exist, scoped by equipment,
    ''' client or supplier exactly as f_bol_comentariosPendientes scopes comments.
    ''' </summary>
    Public Shared Function f_bol_documentosPendientes(ByVal p_int_idDocumento As Integer, ByVal p_str_empresaActual As String) As Boolean
        Dim l_bol_retorno As Boolean = False
        Dim l_dtt_pendientes As DataTable = Nothing
        Dim l_obj_documento As New doc_documento(p_int_idDocumento, -1)
        Dim l_enu_tipoDocumento As enu_tipoDocumento = l_obj_documento.a_int_id_tipodocumento
        Dim l_int_idEquipo As Integer = 0
        Dim l_int_idTercero As Integer = 0
        Select Case l_enu_tipoDocumento
            Case enu_tipoDocumento.solicitud
                l_int_idEquipo = New doc_documento_solicitud(p_int_idDocumento, -1).a_int_id_equipo
                If l_int_idEquipo > 0 Then
                    l_dtt_pendientes = doc_pendienteDocumento.f_dttdoc_pendienteDocumentos("olvidar=0 and (id_documento in(select id from [doc_documento.ot] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.solicitud] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.cotizacion] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") )", "", "id,pendienteDocumento,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                Else
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_cliente
                    l_dtt_pendientes = doc_pendienteDocumento.f_dttdoc_pendienteDocumentos("olvidar=0 and doc_documento_id_tercero_cliente=" + CStr(l_int_idTercero), "", "id,pendienteDocumento,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                End If
            Case enu_tipoDocumento.ordenTrabajo
                l_int_idEquipo = New doc_documento_ot(p_int_idDocumento, -1).a_int_id_equipo
                If l_int_idEquipo > 0 Then
                    l_dtt_pendientes = doc_pendienteDocumento.f_dttdoc_pendienteDocumentos("olvidar=0 and (id_documento in(select id from [doc_documento.ot] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.solicitud] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") or id_documento in(select id from [doc_documento.cotizacion] where active=1 and id_equipo=" + CStr(l_int_idEquipo) + ") )", "", "id,pendienteDocumento,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                Else
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_cliente
                    l_dtt_pendientes = doc_pendienteDocumento.f_dttdoc_pendienteDocumentos("olvidar=0 and doc_documento_id_tercero_cliente=" + CStr(l_int_idTercero), "", "id,pendienteDocumento,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                End If
            Case Else
                If New doc_tipoDocumento(l_enu_tipoDocumento, -1).a_bol_esSalida Then
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_cliente
                    l_dtt_pendientes = doc_pendienteDocumento.f_dttdoc_pendienteDocumentos("olvidar=0 and doc_documento_id_tercero_cliente=" + CStr(l_int_idTercero), "", "id,pendienteDocumento,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                Else
                    l_int_idTercero = l_obj_documento.a_int_id_tercero_proveedor
                    l_dtt_pendientes = doc_pendienteDocumento.f_dttdoc_pendienteDocumentos("olvidar=0 and doc_documento_id_tercero_proveedor=" + CStr(l_int_idTercero), "", "id,pendienteDocumento,fechaCreacion,[doc_documento_prefijo]+'-'+cast([doc_documento_documento_numero]as varchar(200)) as documento", p_str_empresaActual)
                End If
        End Select
        If l_dtt_pendientes.Rows.Count > 0 Then
            l_bol_retorno = True
        End If
        Return l_bol_retorno
    End Function
    ''' <summary>
    ''' Turns the pending items whose ids are listed in p_str_sugeridos, expected as a parenthesized
    ''' list such as "(3,7)", into items of document p_int_idDocumento and links each new item back
    ''' to its pending item.
    ''' </summary>
    Public Shared Function f_bol_agregarSugeridosADocumento(ByVal p_str_sugeridos As String, ByVal p_int_idDocumento As Integer, ByVal p_int_usuarioActual As Integer, ByVal p_str_empresaActual As String, ByVal p_str_licencia As String) As Boolean
        Dim l_dtt_pendientesdocumento As DataTable
        ' A non-null list may contain only whitespace, parentheses, commas, single quotes and
        ' digits; anything else returns False before any query runs.
        If p_str_sugeridos IsNot Nothing AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(p_str_sugeridos, "^[\s\(\),'0-9]*$") Then
            Return False
        End If
        ' The list is appended directly after "id in ", so it must carry its own parentheses.
        l_dtt_pendientesdocumento = doc_pendienteDocumento.f_dttdoc_pendienteDocumentos("id in " + p_str_sugeridos, "", "", p_str_empresaActual)
        Dim l_obj_insertarItemDocumento As doc_itemDocumento
        Dim l_str_resultado As String = ""
        For Each l_dtr_fila As DataRow In l_dtt_pendientesdocumento.Rows
            l_obj_insertarItemDocumento = New doc_itemDocumento(p_int_usuarioActual)
            With l_obj_insertarItemDocumento
                .a_dbl_cantidadPlaneado = l_dtr_fila("cantidad")
                .a_int_id_catalogo = l_dtr_fila("id_catalogo")
                .a_int_id_documento = p_int_idDocumento
                .a_str_itemDocumento = l_dtr_fila("cat_catalogo_catalogo")
                .a_str_detalle = l_dtr_fila("pendienteDocumento")
            End With
            ' Each pending row yields one item with its quantity as planned quantity, its catalog
            ' and catalog name, and its text as detail; an empty string from the save means
            ' success.
            l_str_resultado = f_str_guardarItemDocumento(l_obj_insertarItemDocumento, True, p_str_licencia, p_str_empresaActual, p_int_usuarioActual, True, 0, "")
            ' The link record is written only after a successful save, because it needs the new
            ' item's id.
            If l_str_resultado = "" Then
                Dim l_obj_pendienteDocumento_doc_itemDocumento As New doc_pendienteDocumento_doc_itemDocumento(p_int_usuarioActual)
                With l_obj_pendienteDocumento_doc_itemDocumento
                    .a_int_id_itemDocumento = l_obj_insertarItemDocumento.a_int_id
                    .a_int_id_pendienteDocumento = l_dtr_fila("id")
                    l_str_resultado = .f_strInsertar(p_str_licencia, p_str_empresaActual, Nothing)
                End With
            End If
        Next
        ' l_str_resultado is reassigned on every row, so the result reflects the last row
        ' processed; with no matching rows it stays empty and True is returned.
        Return l_str_resultado = ""
    End Function
    ''' <summary>
    ''' Deactivates the first active contact link of the document and returns the update message;
    ''' returns an empty string when the document has no active contact.
    ''' </summary>
    Public Function f_str_InhabilitarContacto(ByVal p_int_documento As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_mensaje As String = ""
        Dim l_obj_contacto_documento As doc_documento_contacto
        Dim l_dtt_contacto_documento As DataTable = doc_documento_contacto.f_dttdoc_documento_contactos("active =1 and id_documento = " + CStr(p_int_documento) + " ", "",
        "id,id_documento,id_contacto", p_str_eid)
        If l_dtt_contacto_documento.Rows.Count > 0 Then
            l_obj_contacto_documento = New doc_documento_contacto(l_dtt_contacto_documento.Rows(0).Item("id"), p_int_usuario)
            l_obj_contacto_documento.a_bol_active = False
            l_str_mensaje = l_obj_contacto_documento.f_strActualizar(Nothing)
        End If
        Return l_str_mensaje
    End Function
    ''' <summary>
    ''' Marks every comment of a thread as finalized, but only when p_str_chb is exactly "True" and
    ''' no comment in the thread remains unchecked; otherwise it returns a localized message or an
    ''' empty string.
    ''' </summary>
    Public Function f_str_finalizarComentarios(ByVal p_int_id As Integer, ByVal p_str_chb As String, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_mensaje As String = ""
        Dim l_dtt_comentarios_documento As DataTable
        Dim l_int_idComentario As Integer
        Dim l_obj_comentarioOriginal As doc_documentoComentario
        Dim l_dtt_comentarios_documentoTodos As DataTable
        If p_str_chb = "True" Then
            l_obj_comentarioOriginal = New doc_documentoComentario(p_int_id, p_int_usuario)
            ' The thread root is the parent comment when one is set (id above 0), else the comment
            ' itself, so a reply or the root resolve to the same thread.
            If l_obj_comentarioOriginal.a_int_id_documentoComentario > 0 Then
                l_int_idComentario = l_obj_comentarioOriginal.a_int_id_documentoComentario
            Else
                l_int_idComentario = l_obj_comentarioOriginal.a_int_id()
            End If
            'valido que todos los comentarios del hilo esten sin revisar y ahi si lo cierra
            l_dtt_comentarios_documento = doc_documentoComentario.f_dttdoc_documentoComentarios("active=1 and (id=" + CStr(l_int_idComentario) + " or id_documentoComentario=" + CStr(l_int_idComentario) + " )and cerrada=0 and id_usuario > 0", "", "id,active,id_documentoComentario", p_str_eid)
            If l_dtt_comentarios_documento.Rows.Count <= 0 Then
                ' The thread is reloaded for the update because the previous query returned only
                ' the comments still open, which is empty on this path.
                l_dtt_comentarios_documentoTodos = doc_documentoComentario.f_dttdoc_documentoComentarios("active=1 and id=" + CStr(l_int_idComentario) + " or id_documentoComentario=" + CStr(l_int_idComentario) + "", "", "id,active,id_documentoComentario", p_str_eid)
                For Each l_dr_documentoComentario As DataRow In l_dtt_comentarios_documentoTodos.Rows
                    Dim l_obj_documentoComentario As New doc_documentoComentario(l_dr_documentoComentario("id"), p_int_usuario)
                    ' Each comment is loaded and saved on its own with finalizado set to 1, so a
                    ' thread of n comments costs n loads and n updates.
                    l_obj_documentoComentario.a_int_finalizado = 1
                    l_obj_documentoComentario.f_strActualizar(Nothing)
                Next
            Else
                ' Returned when at least one comment in the thread is still unchecked; nothing is
                ' updated in that case.
                l_str_mensaje = f_str_textoRecurso("res_etiquetas", "finalizarComentarios")
            End If
        End If
        Return l_str_mensaje
    End Function
    ''' <summary>
    ''' Returns the document's own id unless its grandparent is a purchase return, in which case the
    ''' grandparent's id is returned; the function has no declared return type, so it returns
    ''' Object.
    ''' </summary>
    Public Function f_str_revisarPadresDev(ByRef p_obj_documento As doc_documento, ByVal p_int_idUsuario As Integer)
        Dim l_int_padre As Integer = p_obj_documento.a_int_id
        ' Example: document 30 whose parent 20 is not a purchase return and whose grandparent 10
        ' is one returns 10; if 30 is itself a purchase return it returns 30.
        If p_obj_documento.a_int_id_tipodocumento <> enu_tipoDocumento.devolucionCompra Then
            Dim l_obj_documentopadre As New doc_documento(p_obj_documento.a_int_id_documento, p_int_idUsuario)
            If l_obj_documentopadre.a_int_id_tipodocumento <> enu_tipoDocumento.devolucionCompra Then
                Dim l_obj_documentopadrePadre As New doc_documento(l_obj_documentopadre.a_int_id_documento, p_int_idUsuario)
                If l_obj_documentopadrePadre.a_int_id_tipodocumento = enu_tipoDocumento.devolucionCompra Then
                    l_int_padre = l_obj_documentopadrePadre.a_int_id
                End If
            Else
                ' When the direct parent is a purchase return, the value set at the start, the
                ' document's own id, is kept.
                l_int_padre = p_obj_documento.a_int_id
            End If
        End If
        ' Only two levels up are examined; a purchase return further up the chain is not reached.
        Return l_int_padre
    End Function

#End Region


End Class
