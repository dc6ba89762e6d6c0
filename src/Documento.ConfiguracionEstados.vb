' Shared helpers for document workflow configuration. They keep the orden sequence of a document
' type's states and validate subtype consecutives. They also count open work orders and requests
' per equipment, check allowed flows, and pick a subtype's initial state. Others compute a
' response deadline from priority and working hours and read edit and liquidation rules. Each
' builds a filter string for the capadatos table functions, which take filter, sort, column list
' and eid in that order. Results are message strings in which "" means success, and the approval
' state change runs close, save, parent adjustment, history, mail and comment replication in that
' order.
Option Strict Off
Imports System.Web.HttpContext
Imports capadatos.cap_general
Imports capadatos.samm_datos
Imports capadatos


Partial Public Class Documento

#Region "Funciones"


    ''' <summary>
    ''' Sets every planned figure of the item (quantity, cost, discount, tax, subtotal, total and
    ''' unit value) to 0; the item is ByRef and changed in place, and all other fields keep their
    ''' values.
    ''' </summary>
    Private Shared Sub s_limpiarPlaneadoEnItem(ByRef p_item As doc_itemDocumento)
        With p_item
            .a_dbl_cantidadPlaneado = 0
            .a_dbl_costoPlaneado = 0
            .a_dbl_dtoPlaneado = 0
            .a_dbl_ivaPlaneado = 0
            .a_dbl_subtotalPlaneado = 0
            .a_dbl_totalPlaneado = 0
            .a_dbl_valorUnitarioPlaneado = 0
        End With
    End Sub

    ''' <summary>
    ''' Revisa cual es el estado ultimo y lo asigna como estado actual
    ''' </summary>
    ''' <param name="p_obj_estadoDocumento">Estado sobre el que se establece el orden</param>
    Public Shared Function f_str_establecerOrdenIns(ByRef p_obj_estadoDocumento As doc_estadoTipoDocumento, ByVal p_eid As String, ByVal p_idUsuario As Integer) As String
        ' Collects the messages returned by each saved state; it stays "" when every save returns
        ' "".
        Dim r_str_msg As String = ""
        ' Loads id and orden for every state of the same document type, highest orden first, so
        ' Rows(0) holds the current maximum.
        Dim dst_documentos As DataTable = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipoDocumento=" & p_obj_estadoDocumento.a_int_id_tipoDocumento, "orden desc", "id,orden", p_eid)
        ' Keeps only the states at or above the requested position; these are the ones that must
        ' move up one place to make room.
        Dim dsv_documentos As DataView = New DataView(dst_documentos, "orden>=" & p_obj_estadoDocumento.a_int_orden, "", DataViewRowState.CurrentRows)
        If dsv_documentos.ToTable.Rows.Count > 0 Then
            ' Example: with orders 1, 2, 3 and a new state at 2, the new state stays at 2 while
            ' the old 2 is saved as 3 and the old 3 as 4.
            For Each dtr_oden As DataRow In dsv_documentos.ToTable.Rows
                Dim objEstadoDocumento As New doc_estadoTipoDocumento(dtr_oden("id"), p_idUsuario)
                objEstadoDocumento.a_int_orden = CInt(dtr_oden("orden")) + 1
                r_str_msg &= objEstadoDocumento.f_strActualizar()
            Next
        ElseIf dst_documentos.Rows.Count > 0 Then
            ' No state sits at or above the requested position, so the new state goes right after
            ' the highest one: with orders 1, 2, 3 and a request of 7 it becomes 4. With no states
            ' at all the requested orden stays as given.
            p_obj_estadoDocumento.a_int_orden = CInt(dst_documentos.Rows(0)("orden")) + 1
        End If
        Return r_str_msg
    End Function
    ''' <summary>
    ''' Moves a state from p_int_ordenAnterior to the orden now held in p_obj_estadoDocumento,
    ''' saving the affected rows and returning their concatenated messages.
    ''' </summary>
    Public Shared Function f_str_establecerOrdenUpd(ByRef p_obj_estadoDocumento As doc_estadoTipoDocumento, ByVal p_int_ordenAnterior As Integer, ByVal p_eid As String, ByVal p_idUsuario As Integer) As String
        Dim r_str_msg As String = ""
        ' The filter matches both id and id_tipoDocumento, so only the edited state's own row is
        ' loaded.
        Dim dst_documentos As DataTable = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id=" & CStr(p_obj_estadoDocumento.a_int_id) & " And id_tipoDocumento= " & CStr(p_obj_estadoDocumento.a_int_id_tipoDocumento), "orden desc", "id,orden", p_eid)
        Dim dsv_documentos As DataView = New DataView(dst_documentos, "", "", DataViewRowState.CurrentRows)

        Dim int_ordenTemp As Integer = 0
        ' An unchanged orden needs no work and returns an empty message.
        If p_obj_estadoDocumento.a_int_orden = p_int_ordenAnterior Then
            Return r_str_msg
        ElseIf p_obj_estadoDocumento.a_int_orden > p_int_ordenAnterior Then
            ' Moving to a larger orden selects rows in [old, new): old 2 and new 4 selects orden 2
            ' and 3.
            dsv_documentos.RowFilter = "orden>=" & p_int_ordenAnterior & " and orden<" & p_obj_estadoDocumento.a_int_orden
            int_ordenTemp = p_obj_estadoDocumento.a_int_orden
        Else
            ' Moving to a smaller orden selects rows in [new, old): old 5 and new 2 selects orden
            ' 2, 3 and 4.
            dsv_documentos.RowFilter = "orden<" & p_int_ordenAnterior & " and orden>=" & p_obj_estadoDocumento.a_int_orden
            int_ordenTemp = p_obj_estadoDocumento.a_int_orden
        End If
        If dsv_documentos.ToTable.Rows.Count > 0 Then
            For Each dtr_oden As DataRow In dsv_documentos.ToTable.Rows
                ' Each selected row is loaded by id, given the new orden and saved, and its
                ' message is appended.
                Dim objEstadoDocumento As New doc_estadoTipoDocumento(dtr_oden("id"), p_idUsuario)
                objEstadoDocumento.a_int_orden = p_obj_estadoDocumento.a_int_orden
                r_str_msg &= objEstadoDocumento.f_strActualizar()
            Next
        End If
        ' Rows(0) is read without a count check, so the state's row is expected to exist; the new
        ' orden is capped at the orden stored in that row.
        If p_obj_estadoDocumento.a_int_orden > CInt(dst_documentos.Rows(0)("orden")) Then
            p_obj_estadoDocumento.a_int_orden = CInt(dst_documentos.Rows(0)("orden"))
        End If
        Return r_str_msg
    End Function

    ''' <summary>
    ''' Valid means no subtype of the same document type and prefix already has a higher
    ''' consecutive: if prefix FA is at 100, then 100 is valid and 90 is not.
    ''' </summary>
    Public Shared Function f_bol_consecutivoValido(p_obj_subtipoDoc As doc_subtipoDocumento, p_eid As String) As Boolean
        ' Single quotes in the prefix are doubled so it can sit inside the quoted filter text.
        Dim r_int_existeConsecutivo As Integer = doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id_tipoDocumento=" & p_obj_subtipoDoc.a_int_id_tipoDocumento & " and prefijo='" & Replace(p_obj_subtipoDoc.a_str_prefijo, "'", "''") & "' and consecutivo>" & p_obj_subtipoDoc.a_int_consecutivo, "", "id", p_eid).Rows.Count
        Return r_int_existeConsecutivo = 0
    End Function

    ''' <summary>
    ''' Cuenta los documentos activos del equipo
    ''' </summary>
    Public Shared Function f_str_numeroDocumentosOTCurso(ByVal p_ind_idEquipo As Integer, ByVal p_eid As String) As Integer
        ' Counts the equipment's work orders whose state code is neither 'can' nor 'cer', asking
        ' the data layer for a single count(id) aliased cantidad.
        Dim idsDocumentos As DataTable = doc_documento_ot.f_dttdoc_documento_otes("id_equipo=" & p_ind_idEquipo & " and doc_documento_ot_doc_estadoTipoDocumento_estadoTipodocumento_codigo <>'can' and doc_documento_ot_doc_estadoTipoDocumento_estadoTipodocumento_codigo <>'cer'", "1", "count(id) as cantidad", p_eid)
        ' An empty cantidad yields 0; otherwise the value is converted to Integer implicitly,
        ' which Option Strict Off permits.
        If Not idsDocumentos.Rows(0)("cantidad").ToString = "" Then
            Return idsDocumentos.Rows(0)("cantidad")
        Else
            Return 0
        End If

    End Function
    Public Shared Function f_str_numeroDocumentosSOLCurso(ByVal p_ind_idEquipo As Integer, ByVal p_eid As String) As Integer
        ' Same count as the work-order version but over the equipment's requests, with the same
        ' excluded codes and the same empty-to-zero rule.
        Dim idsDocumentos As DataTable = doc_documento_solicitud.f_dttdoc_documento_solicitudes("id_equipo=" & p_ind_idEquipo & " and doc_documento_solicitud_doc_estadoTipoDocumento_estadoTipodocumento_codigo <>'can' and doc_documento_solicitud_doc_estadoTipoDocumento_estadoTipodocumento_codigo <>'cer'", "1", "count(id) as cantidad", p_eid)
        If Not idsDocumentos.Rows(0)("cantidad").ToString = "" Then
            Return idsDocumentos.Rows(0)("cantidad")
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Llena esta propiedad con la prueba evaluando varios campos del documento
    ''' </summary>
    ''' <param name="p_obj">Objeto documento</param>
    ''' <param name="p_enu_tipo">Tipo del documento nuevo que quiero validar, 
    ''' no el que esta en el objeto por que este objeto sirve para todos los 
    ''' tipos de documentos</param>
    Public Shared Function f_bln_puedeCrear(ByVal p_obj As doc_documento, ByVal p_enu_tipo As enu_tipoDocumento, ByVal p_str_eid As String) As Boolean
        Dim dst_tipos As DataTable
        Dim msg As String = ""
        ' Creation is allowed only if a flow row exists whose origin is the document's own subtype
        ' and current state and whose destination subtype belongs to p_enu_tipo; only whether any
        ' row exists matters.
        dst_tipos = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipodocumento_origen=" & p_obj.a_int_id_subtipoDocumento & " and id_estadotipodocumento_origen=" & p_obj.a_int_id_estadoTipoDocumento & " and doc_subtipodocumento_destino_id_tipodocumento=" & CInt(p_enu_tipo), "", "id", p_str_eid)
        Return (dst_tipos.Rows.Count > 0)
    End Function

    ''' <summary>
    ''' Devuelve el estado inicial configurado para un subtipo de documento
    ''' </summary>
    ''' <param name="p_enu_subtipo">Codigo del subtipo del documento a consultar</param>
    ''' <returns>Retorna el ID del estado</returns>
    Public Shared Function f_int_estadoInicial(ByVal p_enu_subtipo As enu_subTipoDocumento, ByVal p_str_eid As String) As Integer
        Dim dst As DataTable
        Dim int_estado As Integer
        If p_enu_subtipo = enu_subTipoDocumento.generico Then
            ' For the generic subtype, states are filtered by id_tipodocumento equal to the
            ' subtype's numeric value and sorted by orden, so Rows(0) is the first state.
            dst = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipodocumento=" & CInt(p_enu_subtipo), "orden", "id", p_str_eid)
            If dst.Rows.Count > 0 Then
                Return dst.Rows(0)("id")
            Else
                ' With no state rows, either branch throws instead of returning a value, so
                ' callers must handle the exception.
                Throw New Exception("ERROR: configurar estados de los subtipos de documentos")
            End If
        Else
            ' Other subtypes read their active state links sorted by the state's orden, with the
            ' document type aliased as id_tipoDocumento; Rows(0) is the first configured state.
            dst = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos(" active = 1 and id_subtipodocumento=" & CInt(p_enu_subtipo), "doc_estadoTipoDocumento_orden", "id_estadoTipoDocumento,doc_subtipoDocumento_id_tipoDocumento as id_tipoDocumento", p_str_eid)
            If dst.Rows.Count > 0 Then
                If dst.Rows(0)("id_tipoDocumento") = enu_tipoDocumento.ot Then
                    ' For work orders, the general parameter aprobarAlCrearOT in the ots group set
                    ' to "1" replaces the first state with the OT state coded APR, as resolved by
                    ' f_int_estadoDocumento.
                    If Aplicacion.f_str_parametroGeneral(enu_config.aprobarAlCrearOT.ToString, "ots", p_str_eid) = "1" Then
                        int_estado = f_int_estadoDocumento("APR", enu_tipoDocumento.ot, p_str_eid)
                    Else
                        int_estado = dst.Rows(0)("id_estadoTipoDocumento")
                    End If
                Else
                    int_estado = dst.Rows(0)("id_estadoTipoDocumento")
                End If
                Return int_estado
            Else
                Throw New Exception("ERROR: configurar estados de los subtipos de documentos")
            End If
        End If
    End Function

    ''' <summary>
    ''' Computes the response deadline: hours come from the equipment's contract or from the
    ''' priority, and are then spent over daily working windows starting at p_dat_fechaInicial.
    ''' </summary>
    Public Shared Function f_dat_fechaLimite(ByVal p_int_id_prioridad As Integer, ByVal p_dat_fechaInicial As Date, ByVal p_obj_equipo As equ_equipo) As Date
        Dim dtt_equipos As DataTable = Nothing
        Dim dat_fechaLimite As Date = p_dat_fechaInicial
        Dim dtt_configProgramacion As DataTable
        Dim int_horasRespuesta As Integer
        Dim horasDescuento As Integer
        Dim obj_estrategia As doc_estrategiaPrioridad = Nothing
        Dim usuario As New seg_usuario(1, -1)
        Dim str_eid As String = ""
        int_horasRespuesta = 0
        'Buscar el tiempo limite de respuesta en la tabla del contrato del equipo
        Dim dst_contratos As DataTable
        Dim obj_prioridad As doc_prioridadDocumento
        If p_obj_equipo.a_int_id > 0 Then
            ' The contract path runs only for a saved equipment (id > 0) under contract; the
            ' contract ids are then read from dtt_equipos as a comma list.
            If Equipo.f_bln_enContrato(p_obj_equipo, dtt_equipos) Then
                ' Sorting by tiempoLimite ascending makes Rows(0) the shortest limit among the
                ' equipment's contracts for this priority, together with its strategy.
                dst_contratos = cnt_tiempoRespuesta.f_dttcnt_tiempoRespuestas("id_prioridadDocumento=" & p_int_id_prioridad & " and id_contrato in (" & Miscelanea.f_str_campoToComas(dtt_equipos, "id_contrato", ",") & ")", "tiempoLimite", "id_estrategiaPrioridad,tiempolimite", p_obj_equipo.f_str_getEid)
                If dst_contratos.Rows.Count > 0 Then
                    obj_estrategia = New doc_estrategiaPrioridad(dst_contratos.Rows(0)("id_estrategiaprioridad"), -1)
                    int_horasRespuesta = dst_contratos.Rows(0)("tiempoLimite")
                End If
            End If
        End If
        ' A zero limit, or no contract, falls back to the priority's own response time and
        ' strategy, replacing any contract strategy.
        If int_horasRespuesta = 0 Then
            'Buscar el tiempo limite en la configuracion general de prioridad si no estaba en el contrato
            obj_prioridad = New doc_prioridadDocumento(p_int_id_prioridad, -1)
            int_horasRespuesta = obj_prioridad.a_int_tiempoRespuesta
            obj_estrategia = New doc_estrategiaPrioridad(obj_prioridad.a_int_id_estrategiaPrioridad, -1)
        End If
        ' The eid for the configuration lookup is the equipment's, else the strategy's when it has
        ' an id, else that of user 1.
        If p_obj_equipo.a_int_id > 0 Then
            str_eid = p_obj_equipo.f_str_getEid
        Else
            If Not obj_estrategia Is Nothing AndAlso obj_estrategia.a_int_id > 0 Then
                str_eid = obj_estrategia.f_str_getEid
            Else
                str_eid = usuario.f_str_getEid
            End If
        End If
        ' InicialFecha keeps the starting total for the loop guard.
        Dim InicialFecha As Integer = int_horasRespuesta
        ' Both config rows are read unsorted, and Rows(0) and Rows(1) are passed in that order as
        ' the two times of each day's window.
        dtt_configProgramacion = gen_config.f_dttgen_configes("config='horaFinProgramacion' or config='horaInicioProgramacion'", "", "Valor", str_eid)
        ' With fewer than two rows, or an empty first value, the start date is returned unchanged.
        If Not dtt_configProgramacion Is Nothing AndAlso dtt_configProgramacion.Rows.Count > 1 Then
            ' Comparing with Nothing means comparing with Date.MinValue, which any convertible
            ' value meets, so the test in effect only needs a non-empty first value that CDate can
            ' convert.
            If dtt_configProgramacion.Rows(0)("Valor") <> "" AndAlso _
               CDate(dtt_configProgramacion.Rows(0)("Valor")) >= Nothing Then
                ' Each pass subtracts the hours that f_int_descontarHoras reports for a window
                ' rebuilt from dat_fechaLimite's current date and the two configured times, until
                ' no hours remain.
                Do While int_horasRespuesta > 0
                    horasDescuento = int_horasRespuesta
                    int_horasRespuesta -= f_int_descontarHoras(dat_fechaLimite, int_horasRespuesta, obj_estrategia, CDate(dat_fechaLimite.ToString("dd/MM/yyyy") & " " & dtt_configProgramacion.Rows(0)("Valor")), CDate(dat_fechaLimite.ToString("dd/MM/yyyy") & " " & dtt_configProgramacion.Rows(1)("Valor")), p_obj_equipo.f_str_getEid)
                    ' If the remaining hours still equal the starting total and the date lies more
                    ' than seven days past the start, the date resets to the start and the loop
                    ' stops.
                    If InicialFecha = int_horasRespuesta And dat_fechaLimite > p_dat_fechaInicial.AddDays(7) Then
                        dat_fechaLimite = p_dat_fechaInicial
                        int_horasRespuesta = 0
                    End If
                Loop
                If int_horasRespuesta = 0 Then
                    Return dat_fechaLimite
                Else
                    ' The loop ended below zero, so the deadline moves to the Rows(1) hour plus
                    ' the negative remainder, keeping the minutes. At 14:30 with 18:00 and -2
                    ' left, it adds -14 + 18 - 2 = 2 hours, giving 16:30.
                    Return dat_fechaLimite.AddHours((dat_fechaLimite.Hour * -1) + CDbl(Format(CDate(dtt_configProgramacion.Rows(1)("Valor")), "%H")) + int_horasRespuesta)
                End If
            Else
                Return dat_fechaLimite
            End If
        Else
            Return dat_fechaLimite
        End If
    End Function

    ''' <summary>
    ''' Determina si un documento puede editar su contenido
    ''' </summary>
    Public Shared Function f_bln_puedeEditar(ByVal p_obj_documento As doc_documento) As Boolean
        ' Editability comes only from the editaDocumento flag of the document's current state,
        ' loaded with user -1.
        Return New doc_estadoTipoDocumento(p_obj_documento.a_int_id_estadoTipoDocumento, -1).a_bol_editaDocumento
    End Function

    ''' <summary>
    ''' Determina si un documento puede editar su contenido
    ''' </summary>
    Public Shared Function f_bln_puedeEditar(ByVal p_int_idDoc As Integer) As Boolean
        ' Loads the document by id and applies the same state rule.
        Return f_bln_puedeEditar(New doc_documento(p_int_idDoc, -1))
    End Function

    ''' <summary>
    ''' Valida si el movimiento es borrable
    ''' </summary>
    Public Function f_str_validarDocumento(ByRef p_obj_documento As doc_documento)
        ' Finds active liquidation details that use this document as their movement, querying with
        ' an empty eid.
        Dim detalleLiquidacion As DataTable = capadatos.samm_datos.alq_detalleLiquidacion.f_dttalq_detalleLiquidaciones("active = 1 and id_documento_movimiento = " & p_obj_documento.a_int_id, "", "", "")
        Dim r_str_msj As String = ""
        ' Any such row returns the alquilerOTLiquidacion resource text prefixed with val_; no rows
        ' returns "".
        If detalleLiquidacion.Rows.Count > 0 Then r_str_msj = "val_" & Aplicacion.f_str_textoRecurso("res_mensajes", "alquilerOTLiquidacion")
        Return r_str_msj
    End Function

#Region "CrossDocking"

    ''' <summary>
    ''' Gestiona el cambio de estado de un documento cuando esta siendo aprobado
    ''' para pasarlo a su estado equivalente en doc_estadoTipoDocumento
    ''' </summary>
    ''' <param name="p_obj_documento">Documento asociado que se va cambiar de estado</param>
    ''' <param name="p_int_idEstado">ID del estado nuevo del documento</param>
    ''' <param name="p_eid">eid de la empresa del estado</param>
    ''' <param name="p_uid">uid del usuario que realiza el cambio de estado</param>
    ''' <param name="p_str_eid_configNOSEUSA">eid de la empresa donde se busca la configuracion</param>
    ''' <param name="p_str_eidEstadosNOSEUSA">eid de la empresa donde se buscan los estados</param>
    ''' <param name="p_bol_comentario">Indica si al cambiar de estado se pide un comentario</param>
    ''' <param name="p_bol_cierreSOL">Indica si la solicitud se cierra</param>
    Function f_str_cambiarEstadoDocumentoAprobarCot(ByRef p_obj_documento As doc_documento, ByVal p_int_idEstado As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid_configNOSEUSA As String, ByVal p_str_eidEstadosNOSEUSA As String, ByVal p_bol_comentario As Boolean, Optional ByVal p_str_notas As String = "", Optional ByVal p_dat_fechaCierre As Date = Nothing, Optional ByVal p_bol_cierreSOL As Boolean = True, Optional ByVal p_dtt_correosAlternativos As DataTable = Nothing, Optional p_strV_rutaReporte As String() = Nothing, Optional p_strV_rutaAdjuntos As String() = Nothing, Optional ByVal p_bol_afectarInventario As Boolean = True, Optional p_str_responderA As String = "") As String
        Dim r_str_msg As String = ""
        ' The new state's eid is used for closing, replicating comments and the history lookup,
        ' while p_eid goes to history, mail and the notification object.
        Dim obj_estado As New doc_estadoTipoDocumento(p_int_idEstado, p_int_idUsuario)
        Dim obj_tipo As New doc_tipoDocumento(p_obj_documento.a_int_id_tipodocumento, p_int_idUsuario)
        Dim eid As String = obj_estado.f_str_getEid()
        Dim idDocumentoEliminar As Integer = 0
        Dim bol_tablaTemporal As Integer = 0

        ' The document is closed before its state changes, with p_dat_fechaCierre and
        ' p_bol_cierreSOL passed on.
        s_cerrarDocumento(p_obj_documento, p_dat_fechaCierre, p_eid, p_uid, p_int_idUsuario, eid, p_bol_cierreSOL)

        ' r_str_msg is still empty here, so the state change runs only when
        ' m_documentosContraFlujo is also empty.
        If r_str_msg = m_documentosContraFlujo Then
            'Cambia el estado actual del documento
            Dim dst_estados As DataTable = doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento =" & p_obj_documento.a_int_id, "", "top 1 id ", eid)
            ' The new state is set on the caller's ByRef object and saved; a non-empty save result
            ' skips the rest of this block.
            p_obj_documento.a_int_id_estadoTipoDocumento = p_int_idEstado
            r_str_msg = p_obj_documento.f_strActualizar
            If r_str_msg = "" Then
                'si es entregarequipo 
                If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.salida And p_obj_documento.a_int_id_documento > 0 And New capadatos.samm_datos.doc_documento(p_obj_documento.a_int_id_documento, -1).a_int_id_tipodocumento = enu_tipoDocumento.ot Then
                    r_str_msg = capadatos.samm_datos.doc_documento.f_str_ajustarCantidadesCostosejecutados(p_obj_documento.a_int_id_documento)
                End If
                ' A failed adjustment returns at once, before history or mail.
                If r_str_msg <> "" Then Return r_str_msg
                Dim OBJSamm_notificacion As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_eid)
                'Agrega el estado al histórico
                r_str_msg = f_str_agregarHistorico(p_obj_documento, p_int_idEstado, p_eid, p_uid, p_int_idUsuario, p_str_notas, p_bol_comentario)
                If OBJSamm_notificacion.f_bol_validarEnviodeCorreos Then
                    '------------------------------------------------
                    'Enviar correo de aviso de cambio de estado del documento
                    '------------------------------------------------
                    OBJSamm_notificacion.f_str_enviarCorreoCambioEstado(p_obj_documento, p_eid, p_uid, p_int_idUsuario, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, p_str_responderA)
                End If
            End If
        End If
        If r_str_msg = "" Then
            Dim OBJDocumento As New Documento
            ' Comments are copied from the parent document (a_int_id_documento) to this one, only
            ' when every earlier step returned "".
            r_str_msg = OBJDocumento.f_str_replicarComentarios(p_obj_documento.a_int_id_documento, p_obj_documento.a_int_id, p_int_idUsuario, eid, p_uid)
            OBJDocumento = Nothing
        End If

        If r_str_msg = m_documentosContraFlujo Then Return m_documentosContraFlujo
        Return r_str_msg
    End Function

#End Region

#End Region

End Class
