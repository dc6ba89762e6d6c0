' Approves quotations and builds what follows from them: work orders, requisitions, rentals and
' item replication into the document a quotation references. The approval entry points run their
' steps in a fixed order and pass one error string by reference. Each creation step appends to
' that string, and most later steps run only while it is still empty. Helpers alongside them sum
' planned quantities across sibling documents, decide whether a catalog consolidates at
' pre-liquidation, and list the destination subtypes that the document flow allows.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math
Imports capadatos.samm_datos
Partial Public Class Documento


    ''' <summary>
    ''' Returns the text "planned/total" for one catalog item. The planned part sums
    ''' cantidadPlaneado of that catalog over every non-cancelled document that references the same
    ''' document and has the same document type. The total part sums the same catalog in the
    ''' referenced document itself. For example, two siblings planning 3 and 2 against a referenced
    ''' document planning 10 give "5/10". With no referenced document (id 0) the result is "0/0".
    ''' </summary>
    Public Shared Function f_str_calcularCantidadSolicitada(ByVal p_int_idDocumento As Integer, ByVal p_int_idItem As Integer, ByVal p_str_eid As String) As String
        Dim l_obj_documento As New doc_documento(p_int_idDocumento, 0)
        Dim l_obj_item As New doc_itemDocumento(p_int_idItem, 0)
        Dim l_obj_documentoHijo As doc_documento
        Dim l_DTT_documentos As DataTable
        Dim l_DTT_items As DataTable
        Dim l_DRW_documentos As DataRow
        Dim l_DRW_items As DataRow
        Dim l_dbl_cantidadPlaneada As Double = 0
        Dim l_dbl_cantidadTotal As Double = 0

        If l_obj_documento.a_int_id_documento > 0 Then
            ' The query excludes siblings whose state has code 'CAN' and keeps only siblings of
            ' the same document type, so other kinds of child documents don't count toward the
            ' planned amount.
            l_DTT_documentos = doc_documento.f_dttdoc_documentos("id_documento=" & l_obj_documento.a_int_id_documento & "and [id_estadoTipoDocumento] not in (select id from doc_estadoTipoDocumento where estadoTipoDocumento_codigo='CAN') and [doc_subtipoDocumento_id_tipoDocumento] =" & l_obj_documento.a_int_id_tipodocumento, "", "id", p_str_eid)

            For Each l_DRW_documentos In l_DTT_documentos.Rows
                l_obj_documentoHijo = New doc_documento(l_DRW_documentos("id"), 0)
                l_DTT_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_obj_documentoHijo.a_int_id & " and id_catalogo=" & l_obj_item.a_int_id_catalogo, "", "cantidadPlaneado", p_str_eid)
                For Each l_DRW_items In l_DTT_items.Rows
                    ' The DataRow value is late-bound under Option Strict Off, so each
                    ' cantidadPlaneado is converted to Double as it is added.
                    l_dbl_cantidadPlaneada += l_DRW_items("cantidadPlaneado")

                Next
            Next
            l_DTT_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_obj_documento.a_int_id_documento & " and id_catalogo=" & l_obj_item.a_int_id_catalogo, "", "cantidadPlaneado", p_str_eid)

            For Each l_DRW_items In l_DTT_items.Rows
                l_dbl_cantidadTotal += l_DRW_items("cantidadPlaneado")

            Next
        End If
        ' Joining Doubles with & formats them with the current culture, so a fractional amount may
        ' appear with a comma as the decimal separator.
        Return l_dbl_cantidadPlaneada & "/" & l_dbl_cantidadTotal


    End Function

    ''' <summary>
    ''' Decides whether items of a catalog are consolidated at pre-liquidation. If the general
    ''' parameter is empty, catalogs whose type does not affect inventory consolidate. Otherwise the
    ''' parameter is read as a comma-separated list of catalog type ids. For example, "3,7" yields
    ''' True for type 7 and False for type 5.
    ''' </summary>
    Private Shared Function f_bln_consolidarAlPreliquidar(ByVal p_obj_catalogo As cat_catalogo) As Boolean
        Dim l_str_resultado As String
        Dim l_obj_tipoCatalogo As cat_tipoCatalogo
        l_str_resultado = Aplicacion.f_str_parametroGeneral(enu_config.consolidaPreliquidacion.ToString, "ots", p_obj_catalogo.f_str_getEid)


        If l_str_resultado = "" Then

            l_obj_tipoCatalogo = New cat_tipoCatalogo(p_obj_catalogo.a_int_id_tipoCatalogo, 0)
            Return Not l_obj_tipoCatalogo.a_bol_afectaInventario
        Else
            ' Each list entry is compared as exact text with the type id, so an entry written as "
            ' 7" would not match type 7.
            Return Not (Array.IndexOf(l_str_resultado.Split(","), CStr(p_obj_catalogo.a_int_id_tipoCatalogo)) = -1)
        End If
    End Function

    ''' <summary>
    ''' Lists the destination subtypes (columns id and subtipodocumento) that the flow allows from
    ''' an origin subtype and state into a destination document type. Flow rows whose origin state
    ''' is 0 match any origin state.
    ''' </summary>
    Public Shared Function f_dtt_estadosDestinoEnFlujoDocumento(ByVal p_int_idSubtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_int_idtipoDestino As Integer, ByVal p_str_eidFlujo As String) As Data.DataTable
        Dim l_dtt_estados As Data.DataTable


        l_dtt_estados = doc_flujoDocumento.f_dttdoc_flujoDocumentos("(id_estadoTipoDocumento_origen=" & p_int_estadoOrigen & " or id_estadoTipoDocumento_origen=0) and id_subtipoDocumento_origen=" & p_int_idSubtipoOrigen & " and doc_subtipoDocumento_destino_id_tipoDocumento =" & p_int_idtipoDestino, "", "id_subTipoDocumento_destino as id,doc_subtipoDocumento_destino_subtipoDocumento as subtipodocumento", p_str_eidFlujo)

        Return l_dtt_estados
    End Function

    ''' <summary>
    ''' Approval variant for quotations tied to a parent work order. Unlike s_aprobarCotizacion it
    ''' does not change the quotation's state. The error text accumulates in t_str_error, and each
    ''' requisition step is skipped once that text is non-empty.
    ''' </summary>
    Public Shared Sub s_aprobarCotizacionOT(ByVal p_int_idSubtipoRQOT As Integer, ByVal p_bol_requisicionOT As Boolean, ByVal p_str_checkotPadre As String, ByVal p_int_idCot As Integer, ByVal p_str_crearOT As String, ByVal p_bol_requisicion As Boolean, ByVal p_int_idTipoServicio As Integer, ByVal p_int_idDepartamento As Integer, ByVal p_bol_enTaller As Boolean, ByVal p_int_idSubtipoOT As Integer, ByVal p_int_idSubtipoRQ As Integer, ByVal p_str_notas As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_comentario As Boolean, ByRef t_str_error As String)
        Dim l_int_idOT As Integer = 0
        Dim l_bol_esAseguirOT As Boolean = False

        Dim l_obj_cotizacion As New doc_documento_cotizacion(p_int_idCot, p_int_idUsuario)
        ' The string flag is converted to Boolean at runtime (Option Strict Off), so it must hold
        ' text that converts, such as "True" or "False". When set, the quotation's planned items
        ' are replicated and updated against the document it references, and no new work order is
        ' created.
        If p_str_checkotPadre Then
            t_str_error = t_str_error & Documento.f_str_replicarItemsNormales(New doc_documento(l_obj_cotizacion.a_int_id_documento, 0), l_obj_cotizacion, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado, p_str_eid, p_str_uid, p_int_idUsuario, False)

            t_str_error = t_str_error & f_str_actualizarItems(l_obj_cotizacion, New doc_documento(l_obj_cotizacion.a_int_id_documento, 0), p_str_eid, p_int_idUsuario)


            l_bol_esAseguirOT = True
        End If


        ' The comparison > 0 converts the string to a number. l_bol_esAseguirOT is set even if
        ' creation is skipped because of an earlier error, and in that case l_int_idOT stays 0.
        If p_str_crearOT > 0 And p_str_checkotPadre = False Then
            If t_str_error = "" Then
                l_int_idOT = f_int_crearOT(l_obj_cotizacion, p_int_idDepartamento, p_int_idTipoServicio, p_bol_enTaller, p_int_idSubtipoOT, p_int_idUsuario, p_str_eid, p_str_uid, t_str_error)
            End If
            l_bol_esAseguirOT = True
        End If

        If p_bol_requisicion Then
            If t_str_error = "" Then


                Dim finternaRQ As Boolean = False

                ' This requisition hangs from the quotation itself and is always flagged as not
                ' internal.
                Call Documento.s_crearRequisicion(l_obj_cotizacion, l_obj_cotizacion.a_int_id, p_int_idSubtipoRQ, finternaRQ, p_int_idUsuario, p_str_eid, p_str_uid, t_str_error)

            End If
        End If

        If p_bol_requisicionOT Then
            If t_str_error = "" Then

                ' This requisition is tied to the new work order's id, or to 0 when the
                ' parent-order branch ran instead. It is flagged as internal whenever either
                ' branch above ran.
                Call Documento.s_crearRequisicion(l_obj_cotizacion, l_int_idOT, p_int_idSubtipoRQOT, l_bol_esAseguirOT, p_int_idUsuario, p_str_eid, p_str_uid, t_str_error)

            End If
        End If

    End Sub
    ''' <summary>
    ''' Full approval. The numeric mode in p_str_crearOT picks one follow-up: 1 replicates items
    ''' into the referenced document, 2 creates a work order, and 3 creates a rental. Any other
    ''' value does none of these. An optional requisition comes next, and the quotation's state
    ''' change always runs last.
    ''' </summary>
    Public Shared Sub s_aprobarCotizacion(ByVal p_int_idCot As Integer, ByVal p_str_crearOT As String, ByVal p_bol_requisicion As Boolean, ByVal p_int_idTipoServicio As Integer, ByVal p_int_idDepartamento As Integer, ByVal p_bol_enTaller As Boolean, ByVal p_int_idSubtipoOT As Integer, ByVal p_int_idSubtipoRQ As Integer, ByVal p_str_notas As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_comentario As Boolean, ByRef t_str_error As String)
        Dim l_int_idOT As Integer = 0
        Dim l_bol_esAseguirOT As Boolean = False
        Dim l_obj_cotizacion As New doc_documento_cotizacion(p_int_idCot, p_int_idUsuario)

        ' Mode 1 runs without checking t_str_error, so it proceeds even when the caller passes in
        ' an existing error.
        If p_str_crearOT = 1 Then
            t_str_error = t_str_error & Documento.f_str_replicarItemsNormales(New doc_documento(l_obj_cotizacion.a_int_id_documento, 0), l_obj_cotizacion, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado, p_str_eid, p_str_uid, p_int_idUsuario, False)

            t_str_error = t_str_error & f_str_actualizarItems(l_obj_cotizacion, New doc_documento(l_obj_cotizacion.a_int_id_documento, 0), p_str_eid, p_int_idUsuario)


            l_bol_esAseguirOT = True
        ElseIf p_str_crearOT = 2 Then
            If t_str_error = "" Then
                l_int_idOT = f_int_crearOT(l_obj_cotizacion, p_int_idDepartamento, p_int_idTipoServicio, p_bol_enTaller, p_int_idSubtipoOT, p_int_idUsuario, p_str_eid, p_str_uid, t_str_error)
            End If
            l_bol_esAseguirOT = True
        ElseIf p_str_crearOT = 3 Then

            ' The rental step receives no error string, so a failure there does not stop the
            ' requisition or the state change.
            Call s_crearAlquilerDesdeCotizacion(l_obj_cotizacion, p_int_idUsuario, p_str_eid, p_str_uid)

        End If

        If p_bol_requisicion Then
            If t_str_error = "" Then
                ' l_int_idOT is non-zero only in mode 2, so in the other modes the requisition is
                ' created with work order id 0.
                Call Documento.s_crearRequisicion(l_obj_cotizacion, l_int_idOT, p_int_idSubtipoRQ, l_bol_esAseguirOT, p_int_idUsuario, p_str_eid, p_str_uid, t_str_error)
            End If
        End If

        ' This runs whatever t_str_error holds, and it receives the mode so the state change can
        ' take the follow-up into account.
        Call s_cambiarEstadoCotizacion(l_obj_cotizacion, p_str_crearOT, p_str_notas, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_comentario, t_str_error)


    End Sub
    ''' <summary>
    ''' Moves the quotation to the 'APR' state with no follow-up documents. The return value is
    ''' Object, because no type is declared. Here t_str_error is overwritten rather than appended
    ''' to. If the quotation is already approved, a resource message is returned instead.
    ''' </summary>
    Public Shared Function s_soloaprobarCotizacion(ByVal p_int_idCot As Integer, ByVal p_str_crearOT As String, ByVal p_str_notas As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_comentario As Boolean, ByRef t_str_error As String, ByVal p_strV_rutaReporte() As String)
        Dim l_int_idOT As Integer = 0
        Dim l_bol_esAseguirOT As Boolean = False
        Dim l_obj_cotizacion As New doc_documento_cotizacion(p_int_idCot, p_int_idUsuario)
        Dim l_obj_documento As New Documento
        If l_obj_cotizacion.a_int_id_estadoTipoDocumento <> l_obj_documento.f_int_estadoDocumento("APR", enu_tipoDocumento.cotizacion, p_str_eid) Then
            ' #12:00:00 AM# is the default Date value. After a successful state change, earlier
            ' versions of the quotation are updated next.
            t_str_error = l_obj_documento.f_str_cambiarEstadoDocumentoAprobarCot(l_obj_cotizacion, l_obj_documento.f_int_estadoDocumento("APR", enu_tipoDocumento.cotizacion, p_str_eid), p_str_eid, p_str_uid, p_int_idUsuario, p_str_eid, p_str_eid, p_bol_comentario, p_str_notas, #12:00:00 AM#, True, Nothing, p_strV_rutaReporte, Nothing, True, "")
            If t_str_error = "" Then
                t_str_error = New Documento().f_str_cambiarVersionesAnteriores(l_obj_cotizacion, l_obj_documento, p_str_eid, p_str_eid, p_str_eid, p_str_uid, p_int_idUsuario)
            End If
        Else
            t_str_error = Aplicacion.f_str_textoRecurso("res_etiquetas_doc", "cotizacionAprobada")
        End If


        Return t_str_error
    End Function

    ''' <summary>
    ''' Runs the approval validation and returns only the text between the first and second
    ''' underscore of its message. For example, "E_Sin precio" becomes "Sin precio". An empty
    ''' message is returned unchanged. A non-empty message must contain an underscore, or the index
    ''' 1 lookup fails.
    ''' </summary>
    Public Shared Function s_verificarAprobarCotizacion(ByVal p_int_idCot As Integer, ByVal p_str_crearOT As String, ByVal p_str_notas As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String)

        Dim mensaje As String = New Documento().f_str_verificarAprobarCotizacion(p_int_idCot, p_str_crearOT, p_str_notas, p_int_idUsuario, p_str_eid, p_str_uid)
        If mensaje <> "" Then
            mensaje = mensaje.Split("_")(1)
        End If
        Return mensaje
    End Function

    ''' <summary>
    ''' Looks up the 'APR' state of quotations and its eid, works out the rental flag for the
    ''' referenced document in that state, and delegates to f_str_ejecutarValidacion. The change
    ''' date is passed uninitialised, which means it holds the default Date.
    ''' </summary>
    Public Function f_str_verificarAprobarCotizacion(ByVal p_int_idCot As Integer, ByVal p_str_crearOT As String, ByVal p_str_notas As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_dat_FechaCambioActual As Date
        Dim l_int_estadoAprobado As Integer = f_int_estadoDocumento("APR", enu_tipoDocumento.cotizacion, p_str_eid)
        Dim l_obj_estadoAprobado As New doc_estadoTipoDocumento(l_int_estadoAprobado, p_int_idUsuario)
        Dim l_str_nombreEstado As String = l_obj_estadoAprobado.f_str_getEid
        Dim l_int_idTipoCat As Integer = 0
        Dim l_bol_esPropio As Boolean = False
        Dim l_obj_cotizacion As New doc_documento_cotizacion(p_int_idCot, p_int_idUsuario)
        Dim l_int_crearAlquilerenDOCS As Integer = 0

        l_int_crearAlquilerenDOCS = f_int_alquilerenDOCS(l_obj_cotizacion.a_int_id_documento, l_str_nombreEstado)

        Return f_str_ejecutarValidacion(l_obj_cotizacion, l_obj_estadoAprobado, l_dat_FechaCambioActual, p_int_idUsuario, l_int_crearAlquilerenDOCS, p_str_eid, p_str_uid)
    End Function


    ''' <summary>
    ''' Builds, inserts and fills a work order from a quotation. If the quotation has a child
    ''' request, that request's data is used; otherwise the quotation's own data is used. The id of
    ''' the new order is returned.
    ''' </summary>
    Private Shared Function f_int_crearOT(ByVal p_obj_cotizacion As doc_documento_cotizacion, ByVal p_int_idDepartamento As Integer, ByVal p_int_idTipoServicio As Integer, ByVal p_bol_enTaller As Boolean, ByVal p_int_idSubtipoOT As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByRef t_str_error As String) As Integer
        Dim l_dttPrioridadesDisponibles As Data.DataTable = Nothing
        Dim l_obj_equipo As equ_equipo = Nothing
        Dim l_obj_sucursal As ter_sucursal = Nothing
        Dim l_obj_tercero As ter_tercero = Nothing
        Dim l_dttDocumentosHijos As Data.DataTable
        Dim l_obj_estadoTipoDocumento As doc_documento_estadoTipoDocumento
        Dim l_obj_ordenT As New doc_documento_ot(p_int_idUsuario)
        Dim l_obj_solicitud As doc_documento_solicitud = Nothing
        l_dttDocumentosHijos = doc_documento.f_dtt_documentoshijos(p_obj_cotizacion.a_int_id)
        Dim l_obj_documento As doc_documento
        ' The child documents are filtered in memory by type. The RowFilter compares the
        ' tipodocumento column against the enum value written as text.
        Dim l_dvw_documentosHijos As DataView = l_dttDocumentosHijos.DefaultView
        l_dvw_documentosHijos.RowStateFilter = DataViewRowState.CurrentRows
        l_dvw_documentosHijos.RowFilter = "tipodocumento='" & enu_tipoDocumento.solicitud & "'"
        If l_dvw_documentosHijos.ToTable.Rows.Count > 0 Then
            ' When there are several child requests, only the first row of the filtered table is
            ' used.
            l_obj_solicitud = New doc_documento_solicitud(l_dvw_documentosHijos.ToTable.Rows(0)("id"), 0)
            l_obj_equipo = New equ_equipo(l_obj_solicitud.a_int_id_equipo, 0)
            l_obj_sucursal = New ter_sucursal(l_obj_solicitud.a_int_id_sucursal, 0)
            l_obj_tercero = New ter_tercero(l_obj_solicitud.a_int_id_tercero_cliente, 0)
            ' The priority is matched by code: the source document's priority code is looked up
            ' among the priorities defined for work orders.
            l_dttPrioridadesDisponibles = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & New doc_prioridadDocumento(l_obj_solicitud.a_int_id_prioridadDocumento, 0).a_str_prioridadDocumento_codigo & "' and id_tipodocumento=" & enu_tipoDocumento.ordenTrabajo, "", "id", p_str_eid)

            l_obj_ordenT.a_int_id_sucursal = l_obj_solicitud.a_int_id_sucursal
            l_obj_ordenT.a_str_motivoServicio = l_obj_solicitud.a_str_motivoServicio
            ' In this branch the quotation's text becomes the initial diagnosis and the request
            ' supplies the service reason. In the else branch the quotation's text becomes the
            ' service reason instead.
            l_obj_ordenT.a_str_diagnosticoInicial = p_obj_cotizacion.a_str_documento_cotizacion
            l_obj_ordenT.a_int_id_tercero_cliente = l_obj_solicitud.a_int_id_tercero_cliente
            l_obj_ordenT.a_int_id_tercero_proveedor = l_obj_solicitud.a_int_id_tercero_proveedor
            l_obj_ordenT.a_dat_fechaSugerida_fh = l_obj_solicitud.a_dat_fechaSugerida_fh
            l_obj_ordenT.a_int_id_equipo = l_obj_solicitud.a_int_id_equipo
            l_obj_ordenT.a_str_cargo = l_obj_solicitud.a_str_cargo
            l_obj_ordenT.a_str_contacto = l_obj_solicitud.a_str_solicitante
            l_obj_ordenT.a_str_fax = l_obj_solicitud.a_str_fax
            l_obj_ordenT.a_str_email = l_obj_solicitud.a_str_email
            l_obj_ordenT.a_str_telefono = l_obj_solicitud.a_str_telefono
            l_obj_ordenT.a_str_direccionUbicacion = l_obj_solicitud.a_str_direccion
            l_obj_ordenT.a_int_id_zona = l_obj_solicitud.a_int_id_zona
        Else
            l_obj_equipo = New equ_equipo(p_obj_cotizacion.a_int_id_equipo, 0)
            l_obj_sucursal = New ter_sucursal(p_obj_cotizacion.a_int_id_sucursal, 0)
            l_obj_tercero = New ter_tercero(p_obj_cotizacion.a_int_id_tercero_cliente, 0)
            l_dttPrioridadesDisponibles = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & New doc_prioridadDocumento(p_obj_cotizacion.a_int_id_prioridadDocumento, 0).a_str_prioridadDocumento_codigo & "' and id_tipodocumento=" & enu_tipoDocumento.ordenTrabajo, "", "id", p_str_eid)

            l_obj_ordenT.a_int_id_sucursal = p_obj_cotizacion.a_int_id_sucursal
            l_obj_ordenT.a_str_motivoServicio = p_obj_cotizacion.a_str_documento_cotizacion
            l_obj_ordenT.a_int_id_tercero_cliente = p_obj_cotizacion.a_int_id_tercero_cliente
            l_obj_ordenT.a_int_id_tercero_proveedor = p_obj_cotizacion.a_int_id_tercero_proveedor
            l_obj_ordenT.a_dat_fechaSugerida_fh = p_obj_cotizacion.a_dat_fechaSugerida_fh
            l_obj_ordenT.a_int_id_equipo = p_obj_cotizacion.a_int_id_equipo
            l_obj_ordenT.a_str_cargo = p_obj_cotizacion.a_str_cargo
            l_obj_ordenT.a_str_contacto = p_obj_cotizacion.a_str_contacto
            l_obj_ordenT.a_str_email = p_obj_cotizacion.a_str_email
            ' Quotations carry no zone, so the zone comes from the branch.
            l_obj_ordenT.a_int_id_zona = l_obj_sucursal.a_int_id_zona
        End If
        l_dvw_documentosHijos = Nothing
        ' The order's description is the equipment serial, equipment name, branch name and third
        ' party name, joined with single spaces.
        l_obj_ordenT.a_str_documento_ot = l_obj_equipo.a_str_equipo_serial & " " & l_obj_equipo.a_str_equipo & " " & l_obj_sucursal.a_str_sucursal & " " & l_obj_tercero.a_str_tercero
        ' A subtype of 0 or less falls back to the default work order subtype. The prefix and the
        ' initial state both come from whichever subtype is chosen.
        l_obj_ordenT.a_int_id_subtipoDocumento = IIf(p_int_idSubtipoOT > 0, p_int_idSubtipoOT, enu_subTipoDocumento.ordenTrabajo)
        l_obj_ordenT.a_str_prefijo = New doc_subtipoDocumento(l_obj_ordenT.a_int_id_subtipoDocumento, 0).a_str_prefijo
        l_obj_ordenT.a_int_id_estadoTipoDocumento = f_int_estadoInicial(l_obj_ordenT.a_int_id_subtipoDocumento, p_str_eid)
        ' Linking the order to the quotation matters later, because it is how the quotation is
        ' reloaded before attributes and comments are copied.
        l_obj_ordenT.a_int_id_documento = p_obj_cotizacion.a_int_id
        l_obj_ordenT.a_int_id_departamentoSolicitud = p_int_idDepartamento
        l_obj_ordenT.a_dat_fecha_fh = Now
        ' The currency is always set to id 1.
        l_obj_ordenT.a_int_id_moneda = 1
        If l_dttPrioridadesDisponibles.Rows.Count > 0 Then
            l_obj_ordenT.a_int_id_prioridadDocumento = l_dttPrioridadesDisponibles.Rows(0).Item(0)
        Else
            ' If no work order priority shares the source's code, the priority coded 'MEDIA' is
            ' used. If that is missing too, the priority is left unset.
            l_dttPrioridadesDisponibles = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='MEDIA' and id_tipodocumento=" & enu_tipoDocumento.ordenTrabajo, "", "id", p_str_eid)
            If l_dttPrioridadesDisponibles.Rows.Count > 0 Then
                l_obj_ordenT.a_int_id_prioridadDocumento = l_dttPrioridadesDisponibles.Rows(0).Item(0)
            End If
        End If

        ' The deadline is computed from the chosen priority, counting from now.
        l_obj_ordenT.a_dat_fechaLimite_fh = f_dat_fechaLimite(l_obj_ordenT.a_int_id_prioridadDocumento, Now, p_int_idUsuario)

        l_obj_ordenT.a_int_id_tipoServicio = p_int_idTipoServicio

        ' Address and phone are taken from the branch only when the source left them empty. In the
        ' quotation branch they are never set, so they always come from the branch.
        If l_obj_ordenT.a_str_direccionUbicacion = "" Then
            l_obj_ordenT.a_str_direccionUbicacion = l_obj_sucursal.a_str_Direccion
        End If
        If l_obj_ordenT.a_str_telefono = "" Then
            l_obj_ordenT.a_str_telefono = l_obj_sucursal.a_str_telefono
        End If

        l_obj_ordenT.a_bol_enTaller = p_bol_enTaller
        t_str_error = t_str_error & l_obj_ordenT.f_strInsertar(p_str_uid, p_str_eid, Nothing)

        ' Records the work order's initial state in its state history once the work order was
        ' inserted. The result of this insert is added to t_str_error.
        If t_str_error = "" Then
            l_obj_estadoTipoDocumento = New doc_documento_estadoTipoDocumento(p_int_idUsuario)
            l_obj_estadoTipoDocumento.a_int_id_documento = l_obj_ordenT.a_int_id
            l_obj_estadoTipoDocumento.a_int_id_estadoTipoDocumento = l_obj_ordenT.a_int_id_estadoTipoDocumento
            t_str_error = t_str_error & l_obj_estadoTipoDocumento.f_strInsertar(p_str_uid, p_str_eid, Nothing)
        End If

        ' Planned quantities of the quotation's items are copied as planned quantities of the
        ' order, with no pre-liquidation type.
        If t_str_error = "" Then
            t_str_error = t_str_error & f_str_replicarItems(l_obj_ordenT, p_obj_cotizacion, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado, p_str_uid, p_str_eid, p_int_idUsuario, enu_tipoPreliquidacion.ninguno, False, True)
        End If


        If t_str_error = "" Then
            'Copiar atributos
            'es necesario replicar los atributos ?
            l_obj_documento = New doc_documento(l_obj_ordenT.a_int_id_documento, p_int_idUsuario)
            If f_bol_validarReplicarAtributos(l_obj_documento.a_int_id_subtipoDocumento, l_obj_ordenT.a_int_id_subtipoDocumento, l_obj_documento.a_int_id_estadoTipoDocumento, p_str_eid) Then
                ' The result replaces t_str_error instead of being appended to it. The flow rule
                ' for origin subtype, destination subtype and origin state decides whether
                ' attributes are copied at all.
                t_str_error = f_str_replicarAtributosOTs(l_obj_ordenT, p_obj_cotizacion, p_str_uid, p_str_eid, p_int_idUsuario)
            End If
            'Copiar comentarios
            Dim l_obj_Documento2 As New Documento
            ' Comments are copied from the quotation to the new order. Any error text this call
            ' returns is discarded.
            Call l_obj_Documento2.f_str_replicarComentariosAprobar(l_obj_documento.a_int_id, l_obj_ordenT.a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
            l_obj_Documento2 = Nothing
        End If
        ' The id is returned even when t_str_error is non-empty, so callers need to check the
        ' error string as well as the id.
        Return l_obj_ordenT.a_int_id
    End Function

End Class
