Option Strict Off
Imports capadatos.samm_datos
Imports System.Math
Imports Microsoft.VisualBasic.CallType
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Web


Partial Public Class Documento

#Region "Funciones y subrutinas estáticas"

#Region "f_int_calcularID"
    ''' <summary>
    ''' Picks the id of an open reminder comment for the current user. In automatic mode it takes
    ''' the oldest overdue one. With a current comment it steps to the next or previous reminder by
    ''' date. Without one it takes today's next reminder, or failing that today's latest past one. A
    ''' return of 0 means nothing was found.
    ''' </summary>
    Public Shared Function f_int_calcularID(ByVal p_obj As doc_documentoComentario, ByVal p_bol_sigAnt As Boolean, ByVal p_str_filtro As String, ByVal p_int_usuarioActual As Integer, ByVal p_str_eid As String, ByVal p_bol_automatico As Boolean) As Integer
        Dim id As Integer = 0

        Dim dtt_ids As New DataTable
        Dim hora_actual As DateTime = New DateTime
        Dim hora_anterior As DateTime = New DateTime
        dtt_ids = Nothing
        Try
            If p_bol_automatico = True Then
                If Now.Minute > 2 And Now.Minute < 59 Then
                    hora_anterior = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute + 1, 0)
                    hora_actual = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute - 1, 0)
                ElseIf Now.Minute > 57 And Now.Minute < 59 Then
                    hora_anterior = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour + 1, 1, 0)
                    hora_actual = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute - 1, 0)
                ElseIf Now.Minute > 0 And Now.Minute < 2 Then
                    hora_anterior = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute + 1, 0)
                    hora_actual = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, 0, 0).AddMinutes(-1)
                ElseIf Now.Minute = 0 Then
                    hora_actual = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, 1, 0)
                    hora_anterior = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, 0, 0).AddMinutes(-1)
                ElseIf Now.Minute = 2 Then
                    hora_anterior = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute + 1, 0)
                    hora_actual = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, 1, 0)
                ElseIf Now.Minute = 58 Then
                    hora_anterior = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour + 1, 1, 0)
                    hora_actual = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute - 1, 0)
                ElseIf Now.Minute = 59 Then
                    hora_anterior = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, 0, 0).AddHours(1)
                    hora_actual = New DateTime(Now.Year, Now.Month, Now.Day, Now.Hour, Now.Minute - 1, 0)
                End If


                ' Open comments of this user whose reminder time is before now are read oldest
                ' first, optionally limited to documents matching p_str_filtro, so the first row
                ' is the longest-overdue reminder.
                dtt_ids = doc_documentoComentario.f_dttdoc_documentoComentarios("cerrada=0 and id_usuario = " & p_int_usuarioActual & "and fechaRecordar_fh <" & samm_datos.Idae.f_str_fechaBD_hora(CDate(Now.ToString("dd/MM/yyyy HH:mm:ss"))) & IIf(p_str_filtro <> "", " and id_documento in (select id from view_doc_documento where " & p_str_filtro & ")", ""), " fechaRecordar_fh", "id,fechaRecordar_fh", p_str_eid)
                If dtt_ids.Rows.Count <> 0 Then
                    For Each fila As DataRow In dtt_ids.Rows
                        id = fila("id")
                        Exit For
                    Next
                End If
            Else
                ' id starts as the current comment's own id and changes only if a neighbour is
                ' found, which lets the check below detect "no neighbour".
                If Not p_obj Is Nothing Then
                    id = p_obj.a_int_id
                    dtt_ids = Nothing
                    If p_bol_sigAnt Then 'Cuando es siguiente
                        ' Rows with the same reminder time as the current comment are fetched but
                        ' then skipped by the strict comparison below. For example, with the
                        ' current comment at 10:00 and others at 10:00 and 10:30, the 10:30 one is
                        ' chosen.
                        dtt_ids = doc_documentoComentario.f_dttdoc_documentoComentarios(" id<>" & p_obj.a_int_id.ToString & " and cerrada=0    and  fechaRecordar_fh >= " & samm_datos.Idae.f_str_fechaBD_hora(p_obj.a_dat_fechaRecordar_fh) & "  and    id_documento in (select id from view_doc_documento where " & IIf(p_str_filtro <> "", p_str_filtro, "1=1") & " )and id_usuario=" & p_int_usuarioActual, " fechaRecordar_fh asc", "id,fechaRecordar_fh", p_str_eid)
                        If dtt_ids.Rows.Count <> 0 Then
                            For Each fila As DataRow In dtt_ids.Rows
                                If fila("fechaRecordar_fh") > p_obj.a_dat_fechaRecordar_fh Then
                                    id = fila("id")
                                    Exit For
                                End If
                            Next
                        End If
                    Else 'cuando es anterior
                        ' This mirrors the "next" case, with descending order and a strict
                        ' less-than, so the nearest strictly earlier reminder is chosen.
                        dtt_ids = doc_documentoComentario.f_dttdoc_documentoComentarios(" id<>" & p_obj.a_int_id.ToString & " and cerrada=0    and  fechaRecordar_fh <= " & samm_datos.Idae.f_str_fechaBD_hora(p_obj.a_dat_fechaRecordar_fh) & "  and    id_documento in (select id from view_doc_documento where " & IIf(p_str_filtro <> "", p_str_filtro, "1=1") & " ) and id_usuario=" & p_int_usuarioActual, " fechaRecordar_fh desc", "id,fechaRecordar_fh", p_str_eid)
                        If dtt_ids.Rows.Count <> 0 Then
                            For Each fila As DataRow In dtt_ids.Rows
                                If fila("fechaRecordar_fh") < p_obj.a_dat_fechaRecordar_fh Then
                                    id = fila("id")
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' If no neighbour was found, 0 is returned instead of the same comment, so
                    ' callers stop instead of showing it again.
                    If id = p_obj.a_int_id Then id = 0
                Else
                    ' With no current comment, the earliest open reminder between now and 23:59
                    ' today is preferred.
                    dtt_ids = doc_documentoComentario.f_dttdoc_documentoComentarios(" fechaRecordar_fh <=" & samm_datos.Idae.f_str_fechaBD_hora(CDate(Now.ToString("dd/MM/yyyy 23:59"))) & "   and  fechaRecordar_fh >= " & samm_datos.Idae.f_str_fechaBD_hora(CDate(Now.ToString())) & "  and cerrada=0  and    id_documento in (select id from view_doc_documento where " & IIf(p_str_filtro <> "", p_str_filtro, "1=1") & " ) and id_usuario=" & p_int_usuarioActual, " fechaRecordar_fh asc", "id,fechaRecordar_fh,cerrada", p_str_eid)
                    If dtt_ids.Rows.Count <> 0 Then
                        id = dtt_ids.Rows(0)("id")
                    Else
                        ' If nothing remains later today, the latest open reminder from midnight
                        ' up to now is used instead.
                        dtt_ids = doc_documentoComentario.f_dttdoc_documentoComentarios("fechaRecordar_fh >= " & samm_datos.Idae.f_str_fechaBD_hora(CDate(Now.ToString("dd/MM/yyyy 00:00"))) & "  and fechaRecordar_fh <= " & samm_datos.Idae.f_str_fechaBD_hora(CDate(Now.ToString())) & "  and cerrada=0  and    id_documento in (select id from view_doc_documento where " & IIf(p_str_filtro <> "", p_str_filtro, "1=1") & " ) and id_usuario=" & p_int_usuarioActual, " fechaRecordar_fh desc", "id,fechaRecordar_fh,cerrada", p_str_eid)
                        If dtt_ids.Rows.Count <> 0 Then
                            id = dtt_ids.Rows(0)("id")
                        End If
                    End If
                End If
            End If


            Return id
        Catch ex As Exception
            ' Any error gives 0, which callers cannot tell apart from "no reminder found".
            Return 0
        End Try

    End Function
#End Region


    Public Shared Function f_bol_tieneSucursal(ByVal p_int_tipoDocumento As Integer) As Boolean
        ' The document type number is turned into its enumeration name to form the object name
        ' checked for the column. A number with no matching enumeration member becomes its digits
        ' as text.
        Return Aplicacion.f_bol_existeColumna("doc_documento." & CType(p_int_tipoDocumento, enu_tipoDocumento).ToString, "id_sucursal")
    End Function

    Public Shared Function f_bol_tieneEquipo(ByVal p_int_tipoDocumento As Integer) As Boolean
        Return Aplicacion.f_bol_existeColumna("doc_documento." & CType(p_int_tipoDocumento, enu_tipoDocumento).ToString, "id_equipo")
    End Function

    Private Sub s_cancelarProgramacionesOT(ByVal p_obj_documento As doc_documento, ByVal p_int_idUsuario As Integer)
        ' Every programming of this work order is loaded except those of type grp_Adicion and
        ' preventivo.
        Dim dtt_programaciones As DataTable = ort_programacion.f_dttort_programaciones("[id_documento.ot]=" & p_obj_documento.a_int_id & "and [id_tipoProgramacion] <> " & CType(enu_ort_tipoProgramacion.grp_Adicion, Integer) & "and [id_tipoProgramacion] <> " & CType(enu_ort_tipoProgramacion.preventivo, Integer), "", "id", p_obj_documento.f_str_getEid)
        ' The cancellation reason is looked up once and reused for every programming.
        Dim int_idMotivoCancelacion As Integer = Programacion.f_dtt_idMotivoCancelacion(p_obj_documento)
        For Each fila As DataRow In dtt_programaciones.Rows
            Programacion.f_str_cancelarProgramacion(fila("id"), int_idMotivoCancelacion, False, p_int_idUsuario, p_obj_documento.f_str_getEid)
        Next
    End Sub

    Private Shared Function f_str_validarEntregaRQ(ByVal t_RQ As doc_documento_requisicion, ByVal p_int_tipoSalida As Integer) As String
        Dim str_sql As String = ""
        Dim replicar As enu_replicarItems

        ' An empty string means the flow from the requisition's subtype and state to this output
        ' type is configured. Otherwise the caller gets a text starting with "errorFlujoDocumento"
        ' that lists those ids.
        replicar = f_int_validaReplicarItemsEnFlujoDocumento(t_RQ.a_int_id_subtipoDocumento, t_RQ.a_int_id_estadoTipoDocumento, p_int_tipoSalida, t_RQ.f_str_getEid)
        If replicar = enu_replicarItems.sinConfiguracion Then
            str_sql = "errorFlujoDocumento= idsubOr:" & t_RQ.a_int_id_subtipoDocumento & " -idEstOr:" & t_RQ.a_int_id_estadoTipoDocumento & " -idSal:" & p_int_tipoSalida & "-eid:" & t_RQ.f_str_getEid
        End If

        Return str_sql
    End Function

    Private Shared Function f_str_validarRecibidoOC(ByVal t_OC As doc_documento_ordenCompra, ByVal p_int_tipoEntrada As Integer) As String
        Dim str_sql As String = ""
        Dim replicar As enu_replicarItems

        ' This is the same check for a purchase order and an entry type. The message uses the same
        ' labels as the requisition check.
        replicar = f_int_validaReplicarItemsEnFlujoDocumento(t_OC.a_int_id_subtipoDocumento, t_OC.a_int_id_estadoTipoDocumento, p_int_tipoEntrada, t_OC.f_str_getEid)
        If replicar = enu_replicarItems.sinConfiguracion Then
            str_sql = "errorFlujoDocumento= idsubOr:" & t_OC.a_int_id_subtipoDocumento & " -idEstOr:" & t_OC.a_int_id_estadoTipoDocumento & " -idSal:" & p_int_tipoEntrada & "-eid:" & t_OC.f_str_getEid
        End If

        Return str_sql
    End Function


    Private Shared Function f_str_crearItemsSalida(ByVal p_obj_salida As doc_documento_salida, ByVal p_dtt_itemsEntrega As DataTable, ByVal p_int_idUsuario As Integer) As String
        Dim str_retorno As String = ""
        Dim it_item_salida As doc_itemDocumento
        For Each fila As DataRow In p_dtt_itemsEntrega.Rows
            ' Only rows with a positive "entregar" quantity produce an output item. Rows with 0 or
            ' a negative value are skipped.
            If fila("entregar") > 0 Then
                ' The new item is built from the source item's data. Before insertion it is moved
                ' to the output document, linked back to the id it was loaded from, and left with
                ' no parent item.
                it_item_salida = New doc_itemDocumento(fila("id"), p_int_idUsuario)
                it_item_salida.a_int_id_documento = p_obj_salida.a_int_id
                It_item_salida.a_int_id_itemDocumento = It_item_salida.a_int_id
                It_item_salida.a_int_id_itemDocumento_superior = 0
                ' "detalle" is optional in the caller's table and is copied only when that column
                ' exists.
                If p_dtt_itemsEntrega.Columns().Contains("detalle") Then It_item_salida.a_str_detalle = fila("detalle")

                ' This call runs before the planned quantity is set, so the quantity to deliver
                ' then overrides whatever planned quantity it leaves. s_subtotales after it
                ' recalculates the amounts with that quantity.
                s_actualizarEjecutadosYPlaneados(it_item_salida, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, enu_tipoPreliquidacion.ninguno, p_obj_salida.a_dbl_trm, True)

                it_item_salida.a_dbl_cantidadPlaneado = fila("entregar")

                s_subtotales(it_item_salida, p_obj_salida.a_int_id_tipodocumento, p_int_idUsuario)
                ' The text from each insert and each localization registration is appended in row
                ' order and returned as one string.
                str_retorno += it_item_salida.f_strInsertar(p_obj_salida.f_str_getUid, p_obj_salida.f_str_getEid, Nothing)
                ' Localizations are registered from the source item id to the new item.
                str_retorno += f_str_registrarLocalizaciones(CInt(fila("id")), it_item_salida.a_int_id, p_obj_salida.f_str_getUid, p_obj_salida.f_str_getEid, p_int_idUsuario)
            End If
        Next

        Return str_retorno
    End Function

    Private Shared Function f_str_crearItemsEntrada(ByVal p_obj_entrada As doc_documento_entrada, ByVal p_dtt_itemsRecibidos As DataTable, ByVal p_int_idUsuario As Integer) As String
        Dim str_retorno As String = ""
        Dim it_item_entrada As doc_itemDocumento
        For Each fila As DataRow In p_dtt_itemsRecibidos.Rows
            ' As with deliveries, only rows with a positive "recibir" quantity are processed.
            If fila("recibir") > 0 Then
                it_item_entrada = New doc_itemDocumento(fila("id"), p_int_idUsuario)
                ' The purchase order is loaded for every received row, from the entry's
                ' a_int_id_documento.
                Dim dso_oc As New doc_documento_ordenCompra(p_obj_entrada.a_int_id_documento, -1)
                Dim int_id_moneda As Integer = dso_oc.a_int_id_moneda

                ' For a currency other than 1, the prices and totals are multiplied by the
                ' currency's exchange rate. For example, a unit value of 10 with a rate of 4000
                ' becomes 40000.
                If int_id_moneda <> 1 Then '1=PESOS
                    Dim obj_moneda As New gen_moneda(int_id_moneda, -1)
                    Dim dbl_cambio As Double = obj_moneda.a_dbl_cambio

                    Dim dbl_preUnitE As Double = 0
                    Dim dbl_subE_solicitado As Double = 0
                    Dim dbl_subE As Double = 0
                    Dim dbl_preUnitP As Double = 0
                    Dim dbl_subP As Double = 0
                    Dim dbl_totP As Double = 0

                    dbl_preUnitE = it_item_entrada.a_dbl_valorUnitarioEjecutado
                    dbl_preUnitP = it_item_entrada.a_dbl_valorUnitarioPlaneado
                    dbl_subE = it_item_entrada.a_dbl_subtotalEjecutado
                    dbl_subP = it_item_entrada.a_dbl_subtotalPlaneado
                    dbl_totP = it_item_entrada.a_dbl_totalPlaneado
                    dbl_subE_solicitado = it_item_entrada.a_dbl_valorUnitarioEjecutado

                    it_item_entrada.a_dbl_valorUnitarioEjecutado = dbl_preUnitE * dbl_cambio
                    it_item_entrada.a_dbl_valorUnitarioPlaneado = dbl_preUnitP * dbl_cambio
                    it_item_entrada.a_dbl_subtotalEjecutado = dbl_subE * dbl_cambio
                    it_item_entrada.a_dbl_subtotalPlaneado = dbl_subP * dbl_cambio
                    it_item_entrada.a_dbl_totalPlaneado = dbl_totP * dbl_cambio
                    ' The executed total is set from the converted planned total.
                    it_item_entrada.a_dbl_totalEjecutado = dbl_totP * dbl_cambio

                End If

                ' The item is moved to the entry and linked to the item it was loaded from, with
                ' no parent.
                it_item_entrada.a_int_id_documento = p_obj_entrada.a_int_id
                It_item_entrada.a_int_id_itemDocumento = It_item_entrada.a_int_id
                It_item_entrada.a_int_id_itemDocumento_superior = 0
                If p_dtt_itemsRecibidos.Columns().Contains("detalle") Then It_item_entrada.a_str_detalle = fila("detalle")

                ' As with deliveries, planned quantities are replaced after this call and
                ' subtotals are recalculated. Unlike deliveries, no localizations are registered
                ' for entries.
                s_actualizarEjecutadosYPlaneados(it_item_entrada, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, enu_tipoPreliquidacion.ninguno, p_obj_entrada.a_dbl_trm, True)
                it_item_entrada.a_dbl_cantidadPlaneado = fila("recibir")
                s_subtotales(it_item_entrada, p_obj_entrada.a_int_id_tipodocumento, p_int_idUsuario)

                str_retorno += it_item_entrada.f_strInsertar(p_obj_entrada.f_str_getUid, p_obj_entrada.f_str_getEid, Nothing)
            End If
        Next
        Return str_retorno
    End Function

    Private Shared Function f_bln_todosLosItemsEjecutado(ByVal p_obj_documento As doc_documento) As Boolean
        ' Only items with a catalog id above 0 are counted.
        Dim dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_catalogo>0 and id_documento=" & p_obj_documento.a_int_id, "", "cantidadPlaneado,cantidadEjecutado,id_catalogo", p_obj_documento.f_str_getEid)
        Dim bln_ejecutado As Boolean = False

        If dtt_items.Rows.Count > 0 Then
            ' True only when no item has more planned than executed. For example, items at 5/5 and
            ' 3/1 give False. A document with no such items gives False, not True.
            bln_ejecutado = dtt_items.Select("cantidadPlaneado>cantidadEjecutado").Length = 0
        End If
        Return bln_ejecutado
    End Function

#End Region

End Class
