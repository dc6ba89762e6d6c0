' Replicates one document's items, attributes and tempario links into another document when a flow
' moves a document from one subtype and state to another, and then changes the origin document's
' state. f_str_cambiarEstadoDocumentoyReplicarItems reads the flow configuration and calls
' f_str_replicarItems. That function chooses preliquidation or normal item copying, then copies
' attributes, quote conditions and totals. Afterwards the origin's state is changed and its
' comments are copied. Normal copying works in three stages: f_dtt_crearDatatableEstructuraItem
' builds an in-memory item tree, dbl_trmAaplicar fixes the exchange rate, and each item is then
' inserted with its parent id remapped. Steps report through returned strings where empty means
' success, and the orchestrating functions go on to later steps only while that text stays empty.
Imports capadatos.samm_datos
Imports System.Data.Common
Imports Newtonsoft.Json


Partial Public Class Documento
    ''' <summary>
    ''' Instances need no setup; the shared members here create one only to reach instance methods
    ''' such as f_str_cambiarEstadoDocumentoAPI and f_str_replicarComentarios.
    ''' </summary>
    Sub New()
    End Sub

    Private a_bol_actualizarPadre As Boolean = True
    Private a_int_idHistorico As Integer = 0
    Private m_documentosContraFlujo As String = ""

#Region "Atributos Replicar"

    ''' <summary>
    ''' Copies items from origin into destination when either replication mode is positive. If
    ''' copying reported no text, it then copies attributes (when the flow allows), quote conditions
    ''' and totals. Returns empty on success, otherwise the text of the step that reported it. When
    ''' both modes are zero or below, nothing happens and empty is returned. When
    ''' f_bol_preliquidacionParaOT passes but the type is ninguno, nothing is copied and every later
    ''' step is skipped.
    ''' </summary>
    Public Shared Function f_str_replicarItems(ByVal p_obj_documento_destino As doc_documento, ByVal p_obj_documento_origen As doc_documento, ByVal p_int_replicarItems As enu_replicarItems, ByVal p_int_replicarItemsActividades As enu_replicarItems _
                                               , ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_tipoPreliquidacion As enu_tipoPreliquidacion = enu_tipoPreliquidacion.ninguno, Optional ByVal p_bol_agruparCentro As Boolean = False, Optional ByVal p_bol_aprobarCotizacion As Boolean = True) As String

        Dim l_str_sql As String = ""
        Dim l_bol_replicoItems As Boolean
        Dim l_bol_hacerPreliquidacion As Boolean
        l_bol_replicoItems = False

        Dim l_bol_evaluarPreliquidacion As Boolean

        If (p_int_replicarItems > 0 Or p_int_replicarItemsActividades > 0) Then


            l_bol_evaluarPreliquidacion = IIf(p_tipoPreliquidacion = enu_tipoPreliquidacion.ninguno, True, False)


            ' Only f_bol_preliquidacionParaOT chooses the path; when it returns False the items go
            ' through f_str_replicarItemsNormales whatever preliquidation type was passed.
            l_bol_hacerPreliquidacion = f_bol_preliquidacionParaOT(p_obj_documento_destino, p_obj_documento_origen, p_tipoPreliquidacion, p_str_eid)
            If l_bol_hacerPreliquidacion Then
                If Not p_tipoPreliquidacion = enu_tipoPreliquidacion.ninguno Then

                    If l_bol_evaluarPreliquidacion Then

                        p_obj_documento_origen = New doc_documento_ot(p_obj_documento_origen.a_int_id, p_int_idUsuario)
                        p_obj_documento_destino = New doc_documento_cotizacion(p_obj_documento_destino.a_int_id, p_int_idUsuario)

                    End If


                    ' The preliquidation copy takes the origin as its first argument, whereas the
                    ' normal path below takes the destination first.
                    l_str_sql &= f_str_replicarItemsPreliquidacion(p_obj_documento_origen, p_obj_documento_destino, p_tipoPreliquidacion, p_int_replicarItems, p_int_replicarItemsActividades, 1, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_agruparCentro)
                    l_bol_replicoItems = True

                End If

            Else
                l_str_sql &= f_str_replicarItemsNormales(p_obj_documento_destino, p_obj_documento_origen, p_int_replicarItems, p_int_replicarItemsActividades, p_str_eid, p_str_uid, p_int_idUsuario)
                l_bol_replicoItems = True
            End If

            ' Attributes, conditions and totals follow only when items were actually replicated
            ' and that step returned nothing; otherwise the step's text is returned unchanged.
            If l_bol_replicoItems And l_str_sql = "" Then

                ' The flow row for origin subtype, destination subtype and origin state decides
                ' whether attributes follow the items.
                If f_bol_validarReplicarAtributos(p_obj_documento_origen.a_int_id_subtipoDocumento, p_obj_documento_destino.a_int_id_subtipoDocumento, p_obj_documento_origen.a_int_id_estadoTipoDocumento, p_str_eid) Then

                    'si se replica items se deben replicar los atributos
                    s_replicarDocumentoAtributos(p_obj_documento_destino, p_obj_documento_origen, p_int_replicarItems, p_str_eid, p_str_uid, p_int_idUsuario)
                End If

                s_replicarCondicionesCotizacion(p_obj_documento_destino, p_obj_documento_origen, p_int_replicarItems, p_str_eid, p_str_uid, p_int_idUsuario)


                ' Targets receiving executed quantities are only totalized, with False. Every
                ' other mode first saves the destination detail, passing p_bol_aprobarCotizacion
                ' through, and totalizes with True only if that save returns no text.
                If p_int_replicarItems = enu_replicarItems.ejecutadoAEjecutado Or p_int_replicarItems = enu_replicarItems.planeadoAEjecutado Then

                    l_str_sql = f_str_totalizarDocumento(p_obj_documento_destino.a_int_id, False, p_str_eid, p_int_idUsuario)
                Else
                    l_str_sql = f_str_guardarDetalleDocumento(p_obj_documento_destino.a_int_id, p_str_uid, p_str_eid, p_int_idUsuario, p_obj_documento_destino.a_int_id_tipodocumento, p_bol_aprobarCotizacion)
                    If l_str_sql = "" Then l_str_sql = f_str_totalizarDocumento(p_obj_documento_destino.a_int_id, True, p_str_eid, p_int_idUsuario)
                End If


            End If

        End If
        Return l_str_sql

    End Function


    ''' <summary>
    ''' Same as the overload that takes a token, called with an empty token.
    ''' </summary>
    Public Shared Function f_str_cambiarEstadoDocumentoyReplicarItems(ByVal p_obj_documento As doc_documento, ByVal p_str_eid As String, ByVal p_str_eidFlujo As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer) As String

        Return f_str_cambiarEstadoDocumentoyReplicarItems(p_obj_documento, p_str_eid, p_str_eidFlujo, p_str_eidConfig, p_str_uid, p_int_idUsuario, String.Empty)

    End Function

    ''' <summary>
    ''' Reloads the document referenced by p_obj_documento.a_int_id_documento and uses it as the
    ''' origin, with p_obj_documento as the destination. Both item replication modes are read from
    ''' the flow for origin subtype and state to destination subtype. It then copies items without
    ''' preliquidation, copies attributes, moves the origin to the flow's destination state and
    ''' copies comments, each step only if the previous one returned empty text.
    ''' </summary>
    Public Shared Function f_str_cambiarEstadoDocumentoyReplicarItems(ByVal p_obj_documento As doc_documento, ByVal p_str_eid As String, ByVal p_str_eidFlujo As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_token As String) As String

        Dim l_str_sql As String = ""


        Dim l_obj_documentoAnterior As New doc_documento(p_obj_documento.a_int_id_documento, p_int_idUsuario)
        Dim l_int_replicarItemsEnFlujo As enu_replicarItems = f_int_validaReplicarItemsEnFlujoDocumento(l_obj_documentoAnterior.a_int_id_subtipoDocumento, l_obj_documentoAnterior.a_int_id_estadoTipoDocumento, p_obj_documento.a_int_id_subtipoDocumento, p_str_eidFlujo)
        Dim l_int_replicarItemsActividadesEnFlujo As enu_replicarItems = f_int_validaReplicarItemsActividadesEnFlujoDocumento(l_obj_documentoAnterior.a_int_id_subtipoDocumento, l_obj_documentoAnterior.a_int_id_estadoTipoDocumento, p_obj_documento.a_int_id_subtipoDocumento, p_str_eidFlujo)
        l_str_sql = f_str_replicarItems(p_obj_documento, l_obj_documentoAnterior, l_int_replicarItemsEnFlujo, l_int_replicarItemsActividadesEnFlujo, p_str_uid, p_str_eid, p_int_idUsuario, enu_tipoPreliquidacion.ninguno, False)

        If l_str_sql = "" Then
            If f_bol_validarReplicarAtributos(l_obj_documentoAnterior.a_int_id_subtipoDocumento, p_obj_documento.a_int_id_subtipoDocumento, l_obj_documentoAnterior.a_int_id_estadoTipoDocumento, p_str_eidFlujo) Then
                s_replicarDocumentoAtributos(p_obj_documento, l_obj_documentoAnterior, l_int_replicarItemsEnFlujo, p_str_eid, p_str_uid, p_int_idUsuario)
            End If
            ' A destination state of zero or below is reported as errorFlujoDocumento and no state
            ' change is attempted.
            Dim l_id_estadoTipoDocumentoDestino As Integer = f_int_estadoDestinoEnFlujoDocumento(l_obj_documentoAnterior.a_int_id_subtipoDocumento, l_obj_documentoAnterior.a_int_id_estadoTipoDocumento, p_obj_documento.a_int_id_subtipoDocumento, p_str_eidFlujo)

            If l_id_estadoTipoDocumentoDestino > 0 Then
                ' The state change is applied to the origin document, not to p_obj_documento;
                ' apart from the ids, eids and token, every argument is a literal value.
                l_str_sql = New Documento().f_str_cambiarEstadoDocumentoAPI(l_obj_documentoAnterior, l_id_estadoTipoDocumentoDestino, p_str_eid, p_str_uid, p_int_idUsuario, p_str_eidConfig, p_str_eidFlujo, False, "", DateTime.MinValue, True, Nothing, Nothing, Nothing, True, "", p_str_token)
            Else
                l_str_sql = "errorFlujoDocumento"
            End If
        End If

        If l_str_sql = "" Then
            ' f_str_replicarComentarios is an instance method, so a temporary Documento is created
            ' just for this call and released afterwards.
            Dim l_doc_doc As New Documento
            l_str_sql = l_doc_doc.f_str_replicarComentarios(l_obj_documentoAnterior.a_int_id, p_obj_documento.a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
            l_doc_doc = Nothing
        End If

        Return l_str_sql
    End Function

    ''' <summary>
    ''' Copies the origin document's active attribute rows into the destination. The allowed list
    ''' holds active, non-variable attributes configured for either subtype. An attribute is copied
    ''' only when it matches exactly one row of that list. So with different subtypes, an attribute
    ''' configured for both matches twice and is not copied; with identical subtypes, each
    ''' configured attribute matches once.
    ''' </summary>
    Public Shared Function f_str_replicarAtributos(ByVal p_obj_documento_destino As doc_documento, ByVal p_obj_documento_origen As doc_documento, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String

        Dim l_str_sql As String = ""

        Dim l_dtt_atributosOrigen As DataTable = doc_subtipoDocumento_atributo.f_dttdoc_subtipoDocumento_atributos("([id_subtipoDocumento]=" & p_obj_documento_destino.a_int_id_subtipoDocumento & " or [id_subtipoDocumento]=" & p_obj_documento_origen.a_int_id_subtipoDocumento & ") and cat_atributo_esVariable=0 and active=1", "id_atributo", "id_atributo,id_subtipoDocumento", p_str_eid)
        Dim l_dtt_atributosDocumento As DataTable = doc_documentoAtributo.f_dttdoc_documentoAtributos("active = 1 and id_documento=" & p_obj_documento_origen.a_int_id, "", "id,id_atributo", p_str_eid)

        Dim l_doc_documentoAtributo As doc_documentoAtributo
        Dim l_int_coincidencias As Integer = 0


        For Each l_dtr_doc_atributo As DataRow In l_dtt_atributosDocumento.Rows
            l_int_coincidencias = 0

            For Each l_dtr_atributosOrigen As DataRow In l_dtt_atributosOrigen.Rows

                If CInt(l_dtr_doc_atributo.Item("id_atributo")) = CInt(l_dtr_atributosOrigen.Item("id_atributo")) Then
                    l_int_coincidencias += 1
                End If

            Next
            If l_int_coincidencias = 1 Then

                ' The origin attribute is loaded by its row id, pointed at the destination
                ' document and given id 0 before being inserted; each insert's returned text is
                ' appended to the result.
                l_doc_documentoAtributo = New doc_documentoAtributo(l_dtr_doc_atributo.Item("id"), p_int_idUsuario)
                l_doc_documentoAtributo.a_int_id_documento = p_obj_documento_destino.a_int_id
                l_doc_documentoAtributo.a_int_id = 0
                l_str_sql &= l_doc_documentoAtributo.f_strInsertar(p_str_uid, p_str_eid)
            End If

        Next


        Return l_str_sql
    End Function

    ''' <summary>
    ''' Same matching as f_str_replicarAtributos, but only the destination subtype's configuration
    ''' defines the allowed attributes. An origin attribute is therefore copied when the destination
    ''' subtype lists it once, whatever the origin subtype's configuration.
    ''' </summary>
    Public Shared Function f_str_replicarAtributosOTs(ByVal p_obj_documento_destino As doc_documento, ByVal p_obj_documento_origen As doc_documento, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String

        Dim l_str_sql As String = ""

        Dim l_dtt_atributosOrigen As DataTable = doc_subtipoDocumento_atributo.f_dttdoc_subtipoDocumento_atributos("[id_subtipoDocumento]=" & p_obj_documento_destino.a_int_id_subtipoDocumento & " and cat_atributo_esVariable=0 and active=1", "id_atributo", "id_atributo,id_subtipoDocumento", p_str_eid)
        Dim l_dtt_atributosDocumento As DataTable = doc_documentoAtributo.f_dttdoc_documentoAtributos("active = 1 and id_documento=" & p_obj_documento_origen.a_int_id, "", "id,id_atributo", p_str_eid)

        Dim l_doc_documentoAtributo As doc_documentoAtributo
        Dim l_int_coincidencias As Integer = 0


        For Each l_dtr_doc_atributo As DataRow In l_dtt_atributosDocumento.Rows
            l_int_coincidencias = 0

            For Each l_dtr_atributosOrigen As DataRow In l_dtt_atributosOrigen.Rows

                If CInt(l_dtr_doc_atributo.Item("id_atributo")) = CInt(l_dtr_atributosOrigen.Item("id_atributo")) Then
                    l_int_coincidencias += 1
                End If

            Next
            If l_int_coincidencias = 1 Then

                l_doc_documentoAtributo = New doc_documentoAtributo(l_dtr_doc_atributo.Item("id"), p_int_idUsuario)
                l_doc_documentoAtributo.a_int_id_documento = p_obj_documento_destino.a_int_id
                l_doc_documentoAtributo.a_int_id = 0
                l_str_sql &= l_doc_documentoAtributo.f_strInsertar(p_str_uid, p_str_eid)
            End If

        Next


        Return l_str_sql
    End Function

    ''' <summary>
    ''' Returns the replicarAtributos flag of the first flow row matching origin subtype,
    ''' destination subtype and origin state, and False when no row matches; any further matching
    ''' rows are ignored.
    ''' </summary>
    Public Shared Function f_bol_validarReplicarAtributos(ByVal p_id_subtipoDocumento_origen As Integer, ByVal p_id_subtipoDocumento_destino As Integer, ByVal p_id_estadoTipoDocumento_origen As Integer, ByVal p_str_eidFlujo As String) As Boolean
        Dim l_dtt_flujoDocumento As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_origen=" & p_id_subtipoDocumento_origen & "and id_subtipoDocumento_destino=" & p_id_subtipoDocumento_destino & " and id_estadoTipoDocumento_origen=" & p_id_estadoTipoDocumento_origen, "", "id_estadoTipoDocumento_origen,replicarAtributos", p_str_eidFlujo)
        If l_dtt_flujoDocumento.Rows.Count > 0 Then
            For Each l_dtr_flujoDocumento As DataRow In l_dtt_flujoDocumento.Rows
                Return l_dtr_flujoDocumento.Item("replicarAtributos")

            Next
            Return l_dtt_flujoDocumento.Rows(0).Item("replicarAtributos")
        End If
        Return False

    End Function

    ''' <summary>
    ''' Same lookup as f_bol_validarReplicarAtributos, reading the replicarItems flag instead.
    ''' </summary>
    Public Shared Function f_bol_validarReplicarItems(ByVal p_id_subtipoDocumento_origen As Integer, ByVal p_id_subtipoDocumento_destino As Integer, ByVal p_id_estadoTipoDocumento_origen As Integer, ByVal p_str_eidFlujo As String) As Boolean
        Dim l_dtt_flujoDocumento As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_origen=" & p_id_subtipoDocumento_origen & "and id_subtipoDocumento_destino=" & p_id_subtipoDocumento_destino & " and id_estadoTipoDocumento_origen=" & p_id_estadoTipoDocumento_origen, "", "id_estadoTipoDocumento_origen,replicarItems", p_str_eidFlujo)
        If l_dtt_flujoDocumento.Rows.Count > 0 Then
            For Each l_dtr_flujoDocumento As DataRow In l_dtt_flujoDocumento.Rows
                Return l_dtr_flujoDocumento.Item("replicarItems")

            Next
            Return l_dtt_flujoDocumento.Rows(0).Item("replicarItems")
        End If
        Return False

    End Function

    ''' <summary>
    ''' Returns the factor applied to origin item values and saves it as the TRM of one of the two
    ''' documents. Equal currencies give 1 and nothing is saved. If the origin currency id is above
    ''' 1, the factor is that currency's cambio and is stored on the origin, which is passed ByRef.
    ''' Otherwise, if the destination's id is above 1, the factor is the inverse of the
    ''' destination's cambio and is stored on the destination. A failed save throws rather than
    ''' returning text.
    ''' </summary>
    Public Shared Function dbl_trmAaplicar(ByRef p_obj_documentoOrigen As doc_documento, p_obj_documentoDestino As doc_documento) As Double
        Dim l_dbl_trmAaplicar As Double = 1
        Dim l_str_sql As String = ""
        If p_obj_documentoOrigen.a_int_id_moneda = p_obj_documentoDestino.a_int_id_moneda Then
            Return l_dbl_trmAaplicar
        End If

        ' When both currency ids exceed 1, only the origin currency's rate is used; when both are
        ' 1 or below but differ, 1 is returned and nothing is saved.
        If p_obj_documentoOrigen.a_int_id_moneda > 1 Then
            l_dbl_trmAaplicar = New gen_moneda(p_obj_documentoOrigen.a_int_id_moneda, -1).a_dbl_cambio
            p_obj_documentoOrigen.a_dbl_trm = l_dbl_trmAaplicar
            l_str_sql = p_obj_documentoOrigen.f_strActualizar

            If l_str_sql <> "" Then
                Throw New Exception("problema al aplicar TRM: " & l_str_sql)
            End If
        ElseIf p_obj_documentoDestino.a_int_id_moneda > 1 Then
            l_dbl_trmAaplicar = New gen_moneda(p_obj_documentoDestino.a_int_id_moneda, -1).a_dbl_cambio 'revisión 26-02-2014 
            ' Example: a destination cambio of 4000 gives 1 / 4000 = 0.00025.
            l_dbl_trmAaplicar = 1 / l_dbl_trmAaplicar
            p_obj_documentoDestino.a_dbl_trm = l_dbl_trmAaplicar
            l_str_sql = p_obj_documentoDestino.f_strActualizar

            If l_str_sql <> "" Then
                Throw New Exception("problema al aplicar TRM: " & l_str_sql)
            End If

        End If
        Return l_dbl_trmAaplicar
    End Function

    ''' <summary>
    ''' Copies the origin's items into the destination in ascending id_superior order. Each parent
    ''' reference is remapped to the newly inserted parent, and the item's tempario link is copied
    ''' too. p_bol_ReplicarSiempre is passed to the structure builder, where it forces inventory
    ''' items in and other items out regardless of flow configuration. Returns the concatenated text
    ''' of every insert.
    ''' </summary>
    Public Shared Function f_str_replicarItemsNormales(ByVal p_obj_documentoDestino As doc_documento, ByVal p_obj_documentoOrigen As doc_documento, ByVal p_int_replicarItems As enu_replicarItems, ByVal p_int_replicarItemsActividades As enu_replicarItems, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_bol_ReplicarSiempre As Boolean = False) As String
        Dim l_doc_item As doc_itemDocumento, l_str_sql As String = "",
        l_al_int_idItemsInsertados As New ArrayList, l_al_int_idItemsDocumentoInsertados As New ArrayList,
        l_dtt_estructura As DataTable, l_int_idItemsDocumentoSuperiorAnterior As Integer, l_dova_item As DataView, l_dova_pv As DataView

        Dim l_str_where As String = "id_documento=" & p_obj_documentoOrigen.a_int_id
        ' From a rental into a purchase order, only active items are taken. Catalog entries in the
        ' rental's active rental detail are excluded, and the rest must be active spare parts,
        ' activities, or other entries with no rental period.
        If p_obj_documentoDestino.a_int_id_tipodocumento = enu_tipoDocumento.ordenCompra And p_obj_documentoOrigen.a_int_id_tipodocumento = enu_tipoDocumento.alquiler Then
            l_str_where &= " and active = 1 and id_catalogo not in(select id_catalogo from equ_detalleAlquiler where active = 1 and [id_documento.alquiler]= " & p_obj_documentoOrigen.a_int_id & ") and (id_catalogo in( select id from [cat_catalogo.repuesto] where active=1) or id_catalogo in ( select id from [cat_catalogo.actividad] where active=1) or id_catalogo in ( select id from [cat_catalogo.otro] where active=1 and (periodoAlquiler=0 or periodoAlquiler is null)))"
        End If
        'Modificación 11 de Marzo 2014.
        Dim l_dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos(l_str_where, "id_itemdocumento_superior", "id,id_catalogo", p_str_eid)
        l_dtt_estructura = f_dtt_crearDatatableEstructuraItem(l_dtt_items, p_obj_documentoOrigen, p_obj_documentoDestino, p_str_eid, p_bol_ReplicarSiempre)

        ' Sorting by id_superior puts top-level rows (parent 0) first. A child is linked only to a
        ' parent inserted earlier in this order; otherwise its parent becomes 0.
        l_dova_item = New DataView(l_dtt_estructura, "", "id_superior", DataViewRowState.CurrentRows)
        l_dtt_estructura = l_dova_item.ToTable

        ' Computed once before the loop; this call may save a TRM on one document and throws if
        ' that save reports text.
        Dim l_dbl_trm As Double = dbl_trmAaplicar(p_obj_documentoOrigen, p_obj_documentoDestino)

        ' The origin's active tempario links, refiltered to the current item inside the loop.
        l_dova_pv = New DataView(doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("active=1 and id_documento=" & p_obj_documentoOrigen.a_int_id _
        , "1", "id_itemDocumento,[id_catalogo.tempario] as id_tempario", p_str_eid))


        For Each lrow_item As DataRow In l_dtt_estructura.Rows

            l_doc_item = New doc_itemDocumento(lrow_item.Item("id"), p_int_idUsuario)
            l_dova_pv.RowFilter = "id_itemDocumento=" & l_doc_item.a_int_id


            l_doc_item.a_int_id_documento = p_obj_documentoDestino.a_int_id
            ' When both documents share number and prefix, the item keeps its id_itemDocumento;
            ' otherwise it points back to the origin item's id.
            If p_obj_documentoDestino.a_int_documento_numero = p_obj_documentoOrigen.a_int_documento_numero And p_obj_documentoDestino.a_str_prefijo = p_obj_documentoOrigen.a_str_prefijo Then
                l_doc_item.a_int_id_itemDocumento = l_doc_item.a_int_id_itemDocumento
            Else
                l_doc_item.a_int_id_itemDocumento = l_doc_item.a_int_id
            End If

            ' The two ArrayLists are filled in step, so index i pairs an origin item id with the
            ' id read after its insert. Example: origin item 10 (parent 0) is inserted and reads
            ' back 50; origin item 11, whose parent is 10, finds 10 at index 0 and gets parent 50.
            l_int_idItemsDocumentoSuperiorAnterior = l_al_int_idItemsDocumentoInsertados.IndexOf(l_doc_item.a_int_id_itemDocumento_superior)

            If (l_int_idItemsDocumentoSuperiorAnterior >= 0) Then
                l_doc_item.a_int_id_itemDocumento_superior = l_al_int_idItemsInsertados(l_int_idItemsDocumentoSuperiorAnterior)
            Else
                l_doc_item.a_int_id_itemDocumento_superior = 0
            End If

            ' The replication modes and the TRM are applied to the item before its subtotals are
            ' recomputed for the destination document type.
            s_actualizarEjecutadosYPlaneados(l_doc_item, p_int_replicarItems, p_int_replicarItemsActividades, enu_tipoPreliquidacion.ninguno, l_dbl_trm, True)
            s_subtotales(l_doc_item, p_obj_documentoDestino.a_int_id_tipodocumento, p_int_idUsuario)
            l_al_int_idItemsDocumentoInsertados.Add(l_doc_item.a_int_id)
            l_str_sql &= l_doc_item.f_strInsertar(p_str_uid, p_str_eid)
            l_al_int_idItemsInsertados.Add(l_doc_item.a_int_id)
            ' Only the item's first tempario link is copied, attached to the destination document
            ' and the new item id.
            If (l_dova_pv.ToTable.Rows.Count > 0) Then
                Dim l_doc_pv As New doc_documento_catalogo_tempario(p_int_idUsuario)
                l_doc_pv.a_int_id_catalogo_tempario = l_dova_pv.ToTable.Rows(0)("id_tempario")
                l_doc_pv.a_int_id_documento = p_obj_documentoDestino.a_int_id
                l_doc_pv.a_int_id_itemDocumento = l_doc_item.a_int_id
                l_str_sql &= l_doc_pv.f_strInsertar(p_str_uid, p_str_eid)
            End If
        Next

        Return l_str_sql
    End Function

    ''' <summary>
    ''' Builds the in-memory list of origin items to copy, ancestors included, with item, id,
    ''' parent, catalog, price, discount, tax percent and urgency. Items with a catalog id are
    ''' included according to the flow's replication modes. Items without one are included only when
    ''' they have a tempario link, and take price and tax from the tempario. Ancestors added only
    ''' for structure carry no price, discount, tax or urgency.
    ''' </summary>
    Private Shared Function f_dtt_crearDatatableEstructuraItem(ByVal p_dtt As DataTable, ByVal p_obj_documentoOrigen As doc_documento, ByVal p_obj_documentoDestino As doc_documento, ByVal p_str_eid As String, Optional ByVal p_bol_ReplicarSiempre As Boolean = False) As DataTable
        Dim l_doc_item As doc_itemDocumento, l_dtt_itemsImpiduptos As New DataTable, l_cat_catalogo As cat_catalogo,
            l_drw_item As DataRow, l_int_tempario As Integer = 0, l_bol_facturaTodo As Boolean
        Dim l_al_int_idItemsInsertados As New ArrayList, l_bol_replica As Boolean
        Dim l_int_replicarItemsEnFlujo As enu_replicarItems, l_int_replicarItemsActividadesEnFlujo As enu_replicarItems
        ' Modes are read for the origin's subtype and state towards the destination subtype; both
        ' noReplica and sinConfiguracion exclude an item.
        l_int_replicarItemsEnFlujo = f_int_validaReplicarItemsEnFlujoDocumento(p_obj_documentoOrigen.a_int_id_subtipoDocumento, p_obj_documentoOrigen.a_int_id_estadoTipoDocumento, p_obj_documentoDestino.a_int_id_subtipoDocumento, p_str_eid)
        l_int_replicarItemsActividadesEnFlujo = f_int_validaReplicarItemsActividadesEnFlujoDocumento(p_obj_documentoOrigen.a_int_id_subtipoDocumento, p_obj_documentoOrigen.a_int_id_estadoTipoDocumento, p_obj_documentoDestino.a_int_id_subtipoDocumento, p_str_eid)

        l_bol_facturaTodo = False
        l_dtt_itemsImpiduptos.Columns.Add("item", GetType(String))
        l_dtt_itemsImpiduptos.Columns.Add("id", GetType(Integer))
        l_dtt_itemsImpiduptos.Columns.Add("id_superior", GetType(Integer))
        l_dtt_itemsImpiduptos.Columns.Add("id_catalogo", GetType(Integer))
        l_dtt_itemsImpiduptos.Columns.Add("precio", GetType(Double))
        l_dtt_itemsImpiduptos.Columns.Add("porciva", GetType(Double))
        l_dtt_itemsImpiduptos.Columns.Add("descuento", GetType(Double))
        l_dtt_itemsImpiduptos.Columns.Add("cantidad", GetType(Double))
        l_dtt_itemsImpiduptos.Columns.Add("urgente", GetType(Boolean))
        For Each lrow_item As DataRow In p_dtt.Rows
            If lrow_item.Item("id_catalogo") > 0 Then
                l_doc_item = New doc_itemDocumento(lrow_item("id"), -1)
                l_cat_catalogo = New cat_catalogo(lrow_item.Item("id_catalogo"), -1)
                ' Inventory-affecting catalog types follow the items mode and every other catalog
                ' type follows the activities mode. p_bol_ReplicarSiempre includes the former and
                ' excludes the latter without reading either mode.
                If New cat_tipoCatalogo(l_cat_catalogo.a_int_id_tipoCatalogo, -1).a_bol_afectaInventario Then
                    If Not p_bol_ReplicarSiempre Then
                        l_bol_replica = Not (l_int_replicarItemsEnFlujo = enu_replicarItems.noReplica) And Not (l_int_replicarItemsEnFlujo = enu_replicarItems.sinConfiguracion)
                    Else
                        l_bol_replica = True
                    End If
                Else
                    If Not p_bol_ReplicarSiempre Then
                        l_bol_replica = Not (l_int_replicarItemsActividadesEnFlujo = enu_replicarItems.noReplica) And Not (l_int_replicarItemsActividadesEnFlujo = enu_replicarItems.sinConfiguracion)
                    Else
                        l_bol_replica = False
                    End If

                End If
                If l_bol_replica Then

                    l_drw_item = l_dtt_itemsImpiduptos.NewRow()
                    l_drw_item.Item("item") = l_doc_item.a_str_itemDocumento
                    l_drw_item.Item("id") = l_doc_item.a_int_id
                    l_drw_item.Item("id_superior") = l_doc_item.a_int_id_itemDocumento_superior
                    l_drw_item.Item("id_catalogo") = lrow_item.Item("id_catalogo")
                    l_drw_item.Item("precio") = l_doc_item.a_dbl_valorUnitarioPlaneado
                    l_drw_item.Item("descuento") = l_doc_item.a_dbl_porcdto
                    l_drw_item.Item("porciva") = l_doc_item.a_dbl_porciva
                    l_drw_item.Item("urgente") = l_doc_item.a_bol_esUrgente
                    l_dtt_itemsImpiduptos.Rows.Add(l_drw_item)
                    l_al_int_idItemsInsertados.Add(l_doc_item.a_int_id)


                    ' Walks up the parent chain adding each ancestor not yet listed, stopping at a
                    ' parent already present or at parent 0. Example: for child 12 of 11 of
                    ' top-level 10, the walk adds 12, then 11, then 10; a later sibling of 12
                    ' stops at once because 11 is present.
                    While l_al_int_idItemsInsertados.Contains(l_doc_item.a_int_id_itemDocumento_superior) = False And l_doc_item.a_int_id_itemDocumento_superior > 0
                        l_doc_item = New doc_itemDocumento(l_doc_item.a_int_id_itemDocumento_superior, -1)
                        l_drw_item = l_dtt_itemsImpiduptos.NewRow()
                        l_drw_item.Item("item") = l_doc_item.a_str_itemDocumento
                        l_drw_item.Item("id") = l_doc_item.a_int_id
                        l_drw_item.Item("id_superior") = l_doc_item.a_int_id_itemDocumento_superior
                        l_drw_item.Item("id_catalogo") = l_doc_item.a_int_id_catalogo
                        l_dtt_itemsImpiduptos.Rows.Add(l_drw_item)
                        l_al_int_idItemsInsertados.Add(l_doc_item.a_int_id)
                    End While
                End If
            Else
                ' Items without a catalog id are matched by item id against the origin's active
                ' tempario links.
                Dim l_dova_pv As New DataView(doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios(" active=1  and id_documento=" & p_obj_documentoOrigen.a_int_id _
                                          , "1", "[id_catalogo.tempario] as tempario,id_itemDocumento,[cat_catalogo.tempario_facturaTodo]", p_str_eid))

                l_dova_pv.RowFilter = "id_itemDocumento='" & lrow_item.Item("id") & "'"
                If l_dova_pv.ToTable.Rows.Count > 0 Then
                    l_int_tempario = l_dova_pv.ToTable.Rows(0)("tempario")
                    ' The tempario id is written back into the source row, so this call also
                    ' modifies p_dtt.
                    lrow_item.Item("id_catalogo") = l_int_tempario
                    l_bol_facturaTodo = l_dova_pv.ToTable.Rows(0)("cat_catalogo.tempario_facturaTodo")
                    l_cat_catalogo = New cat_catalogo_tempario(l_int_tempario, -1)
                    l_doc_item = New doc_itemDocumento(lrow_item.Item("id"), -1)
                    l_drw_item = l_dtt_itemsImpiduptos.NewRow()
                    l_drw_item.Item("item") = l_doc_item.a_str_itemDocumento
                    l_drw_item.Item("id") = l_doc_item.a_int_id
                    l_drw_item.Item("id_superior") = l_doc_item.a_int_id_itemDocumento_superior
                    l_drw_item.Item("id_catalogo") = l_cat_catalogo.a_int_id
                    ' Price comes from the tempario's sale price and the tax percent from the
                    ' tempario's tax record, not from the item itself.
                    l_drw_item.Item("precio") = l_cat_catalogo.a_dbl_precioVenta
                    l_drw_item.Item("descuento") = l_doc_item.a_dbl_porcdto
                    l_drw_item.Item("porciva") = New gen_impuesto(l_cat_catalogo.a_int_id_impuesto, -1).a_dbl_valor
                    l_drw_item.Item("urgente") = l_doc_item.a_bol_esUrgente
                    l_dtt_itemsImpiduptos.Rows.Add(l_drw_item)
                    l_al_int_idItemsInsertados.Add(l_doc_item.a_int_id)

                    ' Same ancestor walk as for catalog items, so a tempario item's parents are
                    ' also present.
                    While l_al_int_idItemsInsertados.Contains(l_doc_item.a_int_id_itemDocumento_superior) = False And l_doc_item.a_int_id_itemDocumento_superior > 0
                        l_doc_item = New doc_itemDocumento(l_doc_item.a_int_id_itemDocumento_superior, -1)
                        l_drw_item = l_dtt_itemsImpiduptos.NewRow()
                        l_drw_item.Item("item") = l_doc_item.a_str_itemDocumento
                        l_drw_item.Item("id") = l_doc_item.a_int_id
                        l_drw_item.Item("id_superior") = l_doc_item.a_int_id_itemDocumento_superior
                        l_drw_item.Item("id_catalogo") = l_doc_item.a_int_id_catalogo
                        l_dtt_itemsImpiduptos.Rows.Add(l_drw_item)
                        l_al_int_idItemsInsertados.Add(l_doc_item.a_int_id)
                    End While
                End If
            End If

        Next

        ' Rows follow p_dtt's order, each item followed by any ancestors it pulled in; the caller
        ' re-sorts them by id_superior.
        Return l_dtt_itemsImpiduptos

    End Function

#End Region


End Class
