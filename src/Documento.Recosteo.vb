' Builds SQL text, and answers closing questions, for the document-flow layer: mass-closing work
' orders into a pre-settlement, recalculating item costs and prorating executed values. The
' string-returning methods do not run their statements; each appends the SQL returned by the
' data-object helpers (f_strInsertar, f_strActualizar, state changes, totalization) and returns
' the whole string to the caller. The closing checks read flow, subtype-state and profile tables
' and decide whether a document's current state may move to the closed or approved state.
' f_dtt_validarDatos prepares the item table (level, tempario, discount columns) that
' f_str_replicarItemsCierreMasivoOTS hands to f_str_guardarDetalleDocumento.
Imports capadatos
Imports capadatos.samm_datos
Imports System.Data
Imports System.Data.Common

Partial Public Class Documento

    Public Shared Function f_str_replicarItemsCierreMasivoOTS(ByVal p_int_idPreliquidacion As Integer, ByVal p_str_idOts As String, ByVal p_str_notasCambioEstado As String, ByVal p_int_idUsuario As Integer,
                                                 ByVal p_str_eid As String, ByVal p_str_eidConfig As String, ByVal p_str_eidEstado As String, ByVal p_str_uid As String, ByVal p_dtt_reportes As DataTable) As String
        Dim l_str_sql As String = ""
        ' The pre-settlement is loaded once and shared by every work order in the loop, so its
        ' subtype drives the replication decisions for all of them.
        Dim l_obj_pre = New doc_documento_cotizacion(p_int_idPreliquidacion, p_int_idUsuario)
        ' One view over the caller's report table is reused for every work order; only its
        ' RowFilter changes per iteration.
        Dim dtv_reportes = New DataView(p_dtt_reportes, "", "", DataViewRowState.CurrentRows)
        Dim l_obj_documento = New Documento

        ' p_str_idOts is a comma-separated id list; each segment becomes one work order, and the
        ' per-order SQL (replicate items, close, nest items) is appended in that order.
        For Each id_doc In (p_str_idOts).Split(",")
            Dim l_obj_ot = New doc_documento_ot(id_doc, p_int_idUsuario)

            ' The flow rules for this work order's subtype and state against the pre-settlement
            ' subtype decide how items and activity items are replicated.
            Dim enu_replicarItems = f_int_validaReplicarItemsEnFlujoDocumento(l_obj_ot.a_int_id_subtipoDocumento, l_obj_ot.a_int_id_estadoTipoDocumento, l_obj_pre.a_int_id_subtipoDocumento, p_str_eid)
            Dim enu_replicarItemsAct = f_int_validaReplicarItemsActividadesEnFlujoDocumento(l_obj_ot.a_int_id_subtipoDocumento, l_obj_ot.a_int_id_estadoTipoDocumento, l_obj_pre.a_int_id_subtipoDocumento, p_str_eid)

            l_str_sql &= f_str_replicarItemsPreliquidacion(l_obj_ot, l_obj_pre, enu_tipoPreliquidacion.ninguno, enu_replicarItems, enu_replicarItemsAct, 1, p_int_idUsuario, p_str_eid, p_str_uid)
            Dim l_strArrReportes() As String = Nothing
            ' Selects the reports for this work order; when several match, only the first row's
            ' URL is attached to the close.
            dtv_reportes.RowFilter = "idOT = " & l_obj_ot.a_int_id
            If dtv_reportes.Count > 0 Then
                Dim l_arr = New ArrayList
                l_arr.Add(dtv_reportes.ToTable.Rows(0)("URL_reporte"))

                l_strArrReportes = l_arr.ToArray(GetType(String))
            End If

            ' Closes the work order and passes the optional report URL array, which stays Nothing
            ' when no report row matched.
            l_str_sql &= l_obj_documento.f_str_cambiarEstadoDocumento(l_obj_ot, enu_estadoDocumento.cerrado, p_str_eid, p_str_uid, p_int_idUsuario, p_str_eidConfig, p_str_eidEstado,
                                                                       p_str_notasCambioEstado, Nothing, True,,, l_strArrReportes)

            ' Runs after replication so the pre-settlement's top-level items can be grouped under
            ' a header item for this work order.
            l_str_sql &= f_str_actualizarItemsPreliquidacion(p_int_idPreliquidacion, l_obj_ot, p_int_idUsuario, p_str_eid, p_str_uid)
        Next

        ' After all work orders, the pre-settlement's detail is validated and saved once, using
        ' its document type.
        l_str_sql &= f_str_guardarDetalleDocumento(f_dtt_validarDatos(l_obj_pre, p_int_idUsuario, Nothing, p_str_eid, p_str_uid), p_int_idPreliquidacion,
                                                  p_str_uid, p_str_eid, p_int_idUsuario, l_obj_pre.a_int_id_tipodocumento())
        Return l_str_sql
    End Function

    ''' <summary>
    ''' Adds to the pre-settlement a header item labelled with the work order's prefix and number,
    ''' for example "OT - 125", then points every top-level item of the pre-settlement at that
    ''' header as its parent.
    ''' </summary>
    Private Shared Function f_str_actualizarItemsPreliquidacion(ByVal p_int_idPreliquidacion As Integer, ByVal p_obj_OT As doc_documento,
                                                                ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_sql As String = ""

        Dim l_obj_itemOT = New doc_itemDocumento(p_int_idUsuario)
        l_obj_itemOT.a_str_itemDocumento = p_obj_OT.a_str_prefijo & " - " & p_obj_OT.a_int_documento_numero
        l_obj_itemOT.a_int_id_documento = p_int_idPreliquidacion

        l_str_sql &= l_obj_itemOT.f_strInsertar(p_str_uid, p_str_eid)

        ' Only items whose superior id is 0 are picked, so items already nested under an earlier
        ' header keep their parent.
        Dim l_dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_itemDocumento<>0 and id_itemDocumento_superior=0 and id_documento=" & p_int_idPreliquidacion, "", "id", p_str_eid)

        For Each ldtr_item As DataRow In l_dtt_items.Rows
            Dim l_obj_item = New doc_itemDocumento(ldtr_item("id"), p_int_idUsuario)

            ' Uses the id the new header item holds after f_strInsertar was called on it.
            l_obj_item.a_int_id_itemDocumento_superior = l_obj_itemOT.a_int_id

            l_str_sql &= l_obj_item.f_strActualizar()
        Next

        Return l_str_sql
    End Function

    ''' <summary>
    ''' Returns the item table ready for saving: loaded from the database when p_dtt is Nothing,
    ''' otherwise the caller's table, with missing helper columns added and child quantities and
    ''' discounts adjusted.
    ''' </summary>
    Public Shared Function f_dtt_validarDatos(ByVal p_obj_documento As doc_documento, ByVal p_int_idUsuario As Integer, ByVal p_dtt As DataTable,
                                                 ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bln_recalcularCnt As Boolean, Optional ByVal p_bol_aplicarDescuento As Boolean = True) As DataTable
        Dim l_bol_tienePermisoEditarTempario As Boolean

        Dim l_obj_seg As New Seguridad

        If p_dtt Is Nothing Then
            ' The aliases matter: f_dtt_calcularNivel reads "id_sup", and the other helpers work
            ' on these short names rather than the database column names.
            p_dtt = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and  id_documento=" & p_obj_documento.a_int_id, "", "id,id_itemDocumento_superior as id_sup," &
           "id_catalogo,id_usuario_modifico,itemDocumento as item,valorUnitarioPlaneado as precio,cantidadPlaneado as cantidad,cantidadEjecutado as cantidad_E," &
           "porciva,porcdto as descuento,dtoPlaneado as descuento_P,dtoEjecutado as descuento_E,ivaPlaneado as iva_P,ivaEjecutado as iva_E,esUrgente as urgente," &
           "subtotalPlaneado as subtotal_P,subtotalEjecutado as subtotal_E,totalPlaneado as total_P,totalEjecutado as total_E,costoPlaneado as costo_P," &
           "costoEjecutado as costo_E,costear,doc_itemDocumento_padre_cantidadPlaneado as cantidadPadre,cantAuxiliar", p_str_eid)
        End If

        ' Columns are added only when absent, so a table the caller already prepared keeps its
        ' level, tempario and discount values; the level is computed only together with the new
        ' column.
        If Not p_dtt.Columns.Contains("nivel") Then
            p_dtt.Columns.Add(f_dcol_nuevaColumna("nivel", 0))
            p_dtt = f_dtt_calcularNivel(p_dtt)
        End If
        If Not p_dtt.Columns.Contains("esTempario") Then
            p_dtt.Columns.Add(f_dcol_nuevaColumna("esTempario", False))
        End If
        If Not p_dtt.Columns.Contains("descuentoValido") Then
            p_dtt.Columns.Add(f_dcol_nuevaColumna("descuentoValido", False))
        End If

        ' Permissions are loaded for the profile of the given user before the item-document
        ' permission is queried.
        l_obj_seg.s_setPermisos(New seg_usuario(p_int_idUsuario, 0).a_int_id_perfil)

        Dim l_enu_tipoDocumento As enu_tipoDocumento = p_obj_documento.a_int_id_tipodocumento()
        l_bol_tienePermisoEditarTempario = l_obj_seg.f_bol_tienePermisoItemDocumento(l_enu_tipoDocumento, "editarTempario")

        ' Child quantities of tempario items are updated on the table in place;
        ' p_bln_recalcularCnt is passed through to decide recalculation.
        s_actualizarCantidadesHijosTemparios(p_dtt, p_bln_recalcularCnt, p_obj_documento.a_int_id, p_int_idUsuario, p_str_eid)

        ' Discount validation for non-KIT items runs unless the caller passes
        ' p_bol_aplicarDescuento = False.
        If p_bol_aplicarDescuento Then
            s_validarDescuentosNoEstanKITs(p_dtt, p_int_idUsuario)
        End If

        Return p_dtt
    End Function

    ''' <summary>
    ''' Fills "nivel" for each row with its depth in the item tree, using one view over the same
    ''' table for the parent lookups.
    ''' </summary>
    Private Shared Function f_dtt_calcularNivel(ByVal p_dtt As DataTable) As DataTable
        Dim l_dtv_items As New DataView(p_dtt)

        For Each ldtr_item As DataRow In p_dtt.Rows
            ldtr_item("nivel") = f_int_nivelXItem(ldtr_item("id_sup"), l_dtv_items)
        Next

        Return p_dtt
    End Function

    ''' <summary>
    ''' Walks up the parent chain through the shared view: each found parent adds 1, and a missing
    ''' parent ends at 0. Example: item C has id_sup 7, row 7 has id_sup 3, row 3 has id_sup 0 and
    ''' no row has id 0, so C gets 2. The view's RowFilter is overwritten on each call.
    ''' </summary>
    Private Shared Function f_int_nivelXItem(ByVal p_id_sup As Integer, ByVal p_dtv As DataView) As Integer
        p_dtv.RowFilter = "id=" & p_id_sup
        If p_dtv.ToTable.Rows.Count > 0 Then
            Return f_int_nivelXItem(p_dtv.ToTable.Rows(0)("id_sup"), p_dtv) + 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Checks three rules in order and stops setting true after the first failure: a flow rule from
    ''' the current subtype and state to the closed state, an active subtype-state transition to it,
    ''' and the profile's right over the closed state.
    ''' </summary>
    Public Shared Function f_bln_puedeCerrarXreglasEstado(ByVal p_obj_documento As doc_documento, ByVal p_int_idPerfil As Integer, ByVal p_str_eid As String) As Boolean
        Dim l_bln_puedeCerrar As Boolean = True
        Dim l_enu_tipoDocumento As enu_tipoDocumento = p_obj_documento.a_int_id_tipodocumento()
        Dim l_int_estadoCerrado As Integer
        ' Quotations close into the "APR" state code, every other document type into "CER".
        Dim l_str_codigoCerrado As String = IIf(l_enu_tipoDocumento = enu_tipoDocumento.cotizacion, "APR", "CER")

        l_int_estadoCerrado = f_int_estadoDocumento(l_str_codigoCerrado, p_obj_documento.a_int_id_tipodocumento(), p_str_eid)

        ' Requests skip the flow-rule check and go straight to the subtype-state check.
        If l_enu_tipoDocumento <> enu_tipoDocumento.solicitud Then
            Dim l_dtt_flujo As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_origen=" & p_obj_documento.a_int_id_subtipoDocumento &
                                                                                        " and id_estadotipodocumento_origen=" & p_obj_documento.a_int_id_estadoTipoDocumento &
                                                                                        "and id_estadotipodocumento_resultado=" & l_int_estadoCerrado, "", "id_estadotipodocumento_resultado as id", p_str_eid)
            If l_dtt_flujo.Rows.Count = 0 Then
                l_bln_puedeCerrar = False
            End If
        End If

        If l_bln_puedeCerrar Then
            Dim l_dtt_estados As DataTable = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("id_subtipodocumento=" & p_obj_documento.a_int_id_subtipoDocumento &
                                                                                        " and id_estadotipodocumento=" & p_obj_documento.a_int_id_estadoTipoDocumento &
                                                                                        " and id_estadotipodocumento_destino=" & l_int_estadoCerrado & " and active=1", "", "id", p_str_eid)
            If l_dtt_estados.Rows.Count = 0 Then
                l_bln_puedeCerrar = False
            End If
        End If

        ' Profile 1 skips the per-profile check entirely.
        If l_bln_puedeCerrar And p_int_idPerfil <> 1 Then
            Dim l_dtt_perfiles As DataTable = doc_estadoTipoDocumento_perfil.f_dttdoc_estadoTipoDocumento_perfiles("id_perfil=" & p_int_idPerfil &
                                                                                        " and id_estadotipodocumento=" & l_int_estadoCerrado & " and active=1", "", "id", p_str_eid)
            If l_dtt_perfiles.Rows.Count = 0 Then
                l_bln_puedeCerrar = False
            End If
        End If

        Return l_bln_puedeCerrar
    End Function

    ''' <summary>
    ''' Establece si una no conformidad, verificacion, calibracion... es cerrable
    ''' </summary>
    Public Shared Function f_bln_puedeCerrar(ByVal p_int_idSupTipoDocumento As enu_subTipoDocumento,
                                         ByVal p_int_idEstado As Integer, ByVal p_int_nousado As Integer, ByVal p_str_eid As String,
                                         Optional p_int_rolActual As Integer = -1) As Boolean

        ' Starts false and turns true only if one of the reachable destination states is the
        ' finishing state.
        Dim l_bln_puedeCerrar As Boolean = False

        ' Destination states come from the active subtype-state rows for the document's current
        ' state.
        Dim l_str_filtro As String = "active=1 and id_estadoTipoDocumento=" & p_int_idEstado & _
                                     " and id_subtipoDocumento=" & p_int_idSupTipoDocumento

        Dim l_dtt_estados = doc_estadoTipoDocumento_subtipoDocumento. _
            f_dttdoc_estadoTipoDocumento_subtipoDocumentos(l_str_filtro,
                                                            "doc_estadoTipoDocumento_destino_orden",
                                                            "id_estadoTipoDocumento_destino as id," &
                                                            "doc_estadoTipoDocumento_destino_estadotipoDocumento as estado," &
                                                            "doc_estadoTipoDocumento_destino_estadotipoDocumento_codigo as codigo," &
                                                            "doc_estadotipodocumento_destino_color as color," &
                                                            "doc_estadotipodocumento_destino_orden as orden", p_str_eid)

        ' Roles above 1 narrow the destinations to states their profile may use; the default -1, 0
        ' and 1 keep the full list.
        If p_int_rolActual > 1 Then
            l_dtt_estados = f_dtt_validarEstadosPerfiles(l_dtt_estados, p_int_rolActual, p_str_eid)
        End If

        Dim l_str_codigoCerrado As String = "CER"
        'Se establece en APROBADO, porque hay dos estados que se visualizan el mismo lugar y con el mismo color, "aprobado" y "cerrado",
        'el estado que se debe ver en el Ready para el comercial es aprobado, Y en SSAM solo debe verse cerrado
        Dim l_obj_subtipoDocumento As New doc_subtipoDocumento(p_int_idSupTipoDocumento, 0)
        ' Only quotations that are not pre-settlements finish in "APR"; pre-settlements and all
        ' other types finish in "CER".
        If l_obj_subtipoDocumento.a_int_id_tipoDocumento = enu_tipoDocumento.cotizacion And Not f_bol_esPreliquidacion(l_obj_subtipoDocumento, p_str_eid) Then
            l_str_codigoCerrado = "APR"
        End If

        Dim l_int_estadoFinalizar As Integer = f_int_estadoDocumento(l_str_codigoCerrado, l_obj_subtipoDocumento.a_int_id_tipoDocumento, p_str_eid)

        For Each ldrw_estado As DataRow In l_dtt_estados.Rows
            If ldrw_estado("id") = l_int_estadoFinalizar Then
                l_bln_puedeCerrar = True
            End If
        Next

        Return l_bln_puedeCerrar

    End Function

    ''' <summary>
    ''' Scales each item's executed values by the ratio between the new total and the document's
    ''' planned total, then appends the document totalization. Example: planned total 1000, new
    ''' total 1500, an item planned at 200 gets an executed total of 300; subtotal, VAT, discount
    ''' and unit value use the same factor.
    ''' </summary>
    Public Shared Function f_str_ponderarItems(ByRef p_obj_documento As doc_documento, ByVal p_dbl_nuevoTotal As Double, ByVal p_int_idUsuario As Integer,
                                               ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_sql As String = ""
        Dim l_dtt_items As DataTable
        Dim l_obj_item As doc_itemDocumento

        ' With a new total of zero or less no item is touched and only the totalization SQL is
        ' returned.
        If p_dbl_nuevoTotal > 0 Then
            l_dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documento.a_int_id, "", "id,id_itemDocumento_superior,valorUnitarioPlaneado", p_str_eid)

            ' The planned total must be non-zero because it is the divisor for every item.
            If CStr(p_obj_documento.a_dbl_totalPlaneado) <> "" And p_obj_documento.a_dbl_totalPlaneado <> 0 Then
                For Each ldtr_item As DataRow In l_dtt_items.Rows
                    l_obj_item = New doc_itemDocumento(ldtr_item("id"), p_int_idUsuario)

                    l_obj_item.a_dbl_totalEjecutado = l_obj_item.a_dbl_totalPlaneado * p_dbl_nuevoTotal / p_obj_documento.a_dbl_totalPlaneado
                    l_obj_item.a_dbl_subtotalEjecutado = l_obj_item.a_dbl_subtotalPlaneado * p_dbl_nuevoTotal / p_obj_documento.a_dbl_totalPlaneado
                    l_obj_item.a_dbl_ivaEjecutado = l_obj_item.a_dbl_ivaPlaneado * p_dbl_nuevoTotal / p_obj_documento.a_dbl_totalPlaneado
                    l_obj_item.a_dbl_dtoEjecutado = l_obj_item.a_dbl_dtoPlaneado * p_dbl_nuevoTotal / p_obj_documento.a_dbl_totalPlaneado
                    l_obj_item.a_dbl_valorUnitarioEjecutado = l_obj_item.a_dbl_valorUnitarioPlaneado * p_dbl_nuevoTotal / p_obj_documento.a_dbl_totalPlaneado

                    l_str_sql &= l_obj_item.f_strActualizar()
                Next
            End If
        End If

        ' Totalization is appended in every case, with the flag set to False.
        l_str_sql &= f_str_totalizarDocumento(p_obj_documento.a_int_id, False, p_str_eid, p_int_idUsuario)

        Return l_str_sql
    End Function

    ''' <summary>
    ''' Keeps only the states the role's profile has active rows for, returning a new table; the
    ''' passed table itself is not filtered.
    ''' </summary>
    Public Shared Function f_dtt_validarEstadosPerfiles(ByRef p_dtt_estados As DataTable, ByVal p_int_rolActual As Integer, ByVal p_str_eid As String) As DataTable
        Dim l_dtt_perfiles As DataTable = doc_estadoTipoDocumento_perfil.f_dttdoc_estadoTipoDocumento_perfiles("active=1 and id_perfil=" & p_int_rolActual, "", "id_estadoTipoDocumento", p_str_eid)

        If l_dtt_perfiles.Rows.Count > 0 Then
            ' The profile's state ids are joined with commas into an "id in (...)" filter on the
            ' states table.
            Dim l_dtv_estados As New DataView(p_dtt_estados, "id in (" & Miscelanea.f_str_campoToComas(l_dtt_perfiles, "id_estadoTipoDocumento", ",") & ")", "", DataViewRowState.CurrentRows)
            Return l_dtv_estados.ToTable
        Else
            ' A profile with no active states yields an empty table with the same columns, so
            ' callers loop over zero rows.
            Dim l_dtv_vacio As New DataView(p_dtt_estados, "1=0", "", DataViewRowState.CurrentRows)
            Return l_dtv_vacio.ToTable
        End If
    End Function

    ''' <summary>
    ''' Copies every flow rule that starts at the state with the given code so the same transitions
    ''' start at p_obj_estado instead.
    ''' </summary>
    Public Shared Sub s_copiarReglasDeFlujoDocumento(ByVal p_obj_estado As doc_estadoTipoDocumento, p_str_codigoEstadoDesde As String, p_int_idUsuario As String)

        Dim l_int_idEstadoDesde As Integer = f_int_estadoDocumento(p_str_codigoEstadoDesde, p_obj_estado.a_int_id_tipoDocumento, p_obj_estado.f_str_getEid)

        ' When the code resolves to no state id above 0, nothing is copied.
        If l_int_idEstadoDesde > 0 Then
            Dim l_dtt_flujoDocDesde As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_estadoTipoDocumento_origen=" & l_int_idEstadoDesde, "", "id", p_obj_estado.f_str_getEid)

            For Each ldtr_flujo As DataRow In l_dtt_flujoDocDesde.Rows
                Dim l_obj_flujo = New doc_flujoDocumento(ldtr_flujo("id"), p_int_idUsuario)

                ' Each existing rule is loaded, only its origin is swapped to the new state, and
                ' it is inserted as a new row with the state's uid and eid.
                l_obj_flujo.a_int_id_estadoTipoDocumento_origen = p_obj_estado.a_int_id

                l_obj_flujo.f_strInsertar(p_obj_estado.f_str_getUid, p_obj_estado.f_str_getEid)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Recalculates executed costs of the document's items from the sources chosen by the flags and
    ''' returns the SQL; several flags may be set and their SQL is appended in order.
    ''' </summary>
    Public Shared Function f_str_recostear(ByVal p_int_idDocumento As Integer, ByVal p_bol_actividades As Boolean, ByVal p_bol_repuestos As Boolean, ByVal p_bol_ordenCompra As Boolean, ByVal p_bol_gastos As Boolean,
                                           ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String

        Dim l_str_sql As String = ""

        If p_bol_actividades Then
            l_str_sql = "noImplementado"
        End If

        If p_bol_repuestos Then
            Dim ldtr_item As DataRow
            ' Only items whose catalog subtype belongs to the spare-parts catalog type are
            ' re-costed.
            Dim l_dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento & " and cat_catalogo_id_subtipoCatalogo in (select id from cat_subtipocatalogo where id_tipoCatalogo=" & enu_tipoCatalogo.repuesto & ")", "", "id,id_catalogo", p_str_eid)
            For Each ldtr_item In l_dtt_items.Rows
                Dim l_obj_item As New doc_itemDocumento(ldtr_item("id"), p_int_idUsuario)

                ' The executed cost comes from inventory costing using the item's catalog entry,
                ' executed quantity and warehouse.
                l_obj_item.a_dbl_costoEjecutado = f_dbl_costearInventario(l_obj_item.a_int_id_catalogo, l_obj_item.a_dbl_cantidadEjecutado, l_obj_item.a_int_id_bodega, p_str_eid)

                l_str_sql &= l_obj_item.f_strActualizar()
            Next
        End If

        If p_bol_ordenCompra Then
            Dim ldtr_item As DataRow
            ' Items of purchase documents whose parent item belongs to this document are read; the
            ' filter string ends in a group-by on the parent item id so each row sums executed
            ' subtotal and quantity per item of this document.
            Dim l_dtt_item As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("doc_itemdocumento_padre_id_documento=" & p_int_idDocumento & " and doc_documento_id_subtipodocumento in( select id from doc_subtipodocumento where active=1 and id_tipodocumento=" & enu_tipoDocumento.compra & ")) group by (id_itemdocumento", "id_itemdocumento", " sum(subtotalejecutado) as ejecutado,sum(cantidadEjecutado) as cantidad, id_itemdocumento as idItemOT", p_str_eid)

            For Each ldtr_item In l_dtt_item.Rows
                Dim l_obj_item As New doc_itemDocumento(ldtr_item("idItemOT"), p_int_idUsuario)

                ' Items without a catalog entry are skipped; for the rest, cost and executed
                ' quantity are replaced with the purchase sums.
                If l_obj_item.a_int_id_catalogo > 0 Then
                    l_obj_item.a_dbl_costoEjecutado = ldtr_item("ejecutado")
                    l_obj_item.a_dbl_cantidadEjecutado = ldtr_item("cantidad")

                    l_str_sql &= l_obj_item.f_strActualizar()
                End If
            Next
        End If

        If p_bol_gastos Then
            Dim l_lista As New ArrayList

            Dim ldtv_gasto As DataView
            Dim ldtr_item As DataRow
            ' Items are the document's items whose catalog appears in the document's active
            ' expense details; the detail table lists expense id, catalog, value and quantity for
            ' each item.
            Dim l_dtt_item As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento & " and id_catalogo in (select gas_detallegasto_id_catalogo from view_gas_documento_ot_detallegasto where active=1 and [id_documento.ot]=" & p_int_idDocumento & ")", "", "id", p_str_eid)
            Dim l_dtt_detallegasto As DataTable = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("[id_documento.ot]=" & p_int_idDocumento, "", "id_itemdocumento as idItem, gas_detallegasto_id_gasto as idGas,gas_detallegasto_id_catalogo as idCat,gas_detallegasto_valor as valor, gas_detallegasto_cantidad as cantidad", p_str_eid)
            ldtv_gasto = New DataView(l_dtt_detallegasto)

            For Each ldtr_item In l_dtt_item.Rows
                Dim l_obj_item As New doc_itemDocumento(ldtr_item("id"), p_int_idUsuario)

                ' Matches expense details by both catalog and item, so each item only sees its own
                ' expense lines.
                ldtv_gasto.RowFilter = "idCat=" & l_obj_item.a_int_id_catalogo & " and idItem=" & l_obj_item.a_int_id
                ldtv_gasto.RowStateFilter = DataViewRowState.CurrentRows

                ' The executed cost is cleared first and its update appended before expense lines
                ' are saved against the item.
                l_obj_item.a_dbl_costoEjecutado = 0
                l_str_sql &= l_obj_item.f_strActualizar()

                If ldtv_gasto.Count > 0 Then
                    ' The item is loaded again from its id before saving expense lines.
                    l_obj_item = New doc_itemDocumento(ldtr_item("id"), p_int_idUsuario)
                    For i As Integer = 0 To ldtv_gasto.Count - 1
                        ' l_lista spans all items in this call, so each expense id is saved once
                        ' even if it matches several items.
                        If l_lista.IndexOf(ldtv_gasto.Item(i).Item("idGas")) = -1 Then
                            l_str_sql &= f_str_guardarItemDocumento(l_obj_item, False, l_obj_item.f_str_getUid, p_str_eid, p_int_idUsuario, True, ldtv_gasto.Item(i).Item("idGas"))
                            l_lista.Add(ldtv_gasto.Item(i).Item("idGas"))
                        End If
                    Next
                End If
            Next
        End If

        ' The document is totalized twice, with the flag True and then False, after all item
        ' updates.
        l_str_sql &= f_str_totalizarDocumento(p_int_idDocumento, True, p_str_eid, p_int_idUsuario)
        l_str_sql &= f_str_totalizarDocumento(p_int_idDocumento, False, p_str_eid, p_int_idUsuario)

        Return l_str_sql
    End Function

End Class
