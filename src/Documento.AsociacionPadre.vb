' Builds links between documents in the Documento class using the document-flow table. It copies
' reminders from a source document to a destination, resolves the preliquidation subtype for a
' closed OT from general configuration, and attaches a document to a parent or detaches it.
' Association runs in a fixed order: a possible parent state move, then f_str_validarAsociacion
' (flow check plus toolbar permission), then writes to the child's parent field and its latest
' history row. The validators return short codes such as flujoInvalido or |permisoInvalido, joined
' together, and an empty string means success. The remaining members are thin overloads that fill
' in default arguments and delegate.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports capadatos
Imports System.Net.Mail


Partial Public Class Documento


    ''' <summary>
    ''' Copies reminders from the origin document to the destination when the condition below holds
    ''' and a flow row matches. The row must match the origin document's state as the flow's origin
    ''' state, plus both subtypes. The first matching row's replicarcomentario value chooses the two
    ''' Boolean flags passed to f_str_copiarRecordatorios. Returns that call's text, or an empty
    ''' string when nothing is copied.
    ''' </summary>
    Public Function f_str_replicarComentariosAprobar(p_int_DOCorigen As Integer, p_int_DOCdestino As Integer, p_int_usuario As Integer, p_str_eid As String, p_str_uid As String) As String
        'SOLO APLICA PARA OTS 
        'MIRAR QUE CUANDO SE GUARDA COMO OT DE UNA SOLICITUD,se sacan recordatorios activos de la solicutud y si en FLUJO el estado resultado es la aprobacion, pues se copian los recordatorios a la OT 
        Dim str_resultado As String = ""
        ' Holds the origin document's state id when copying is allowed, and 0 otherwise. A value
        ' of 0 skips the flow lookup entirely.
        Dim int_EstadoAprobadoOT As Integer = 0
        Dim int_subtipoORIGEN As Integer
        Dim int_subtipoDESTINO As Integer
        Dim obj_DOCdestino As capadatos.samm_datos.doc_documento
        Dim obj_EstadoOrigen As capadatos.samm_datos.doc_estadoTipoDocumento
        Dim obj_DOCorigen As capadatos.samm_datos.doc_documento
        ' Both documents are loaded by id. Their subtypes and the destination's state drive every
        ' decision below.
        obj_DOCorigen = New capadatos.samm_datos.doc_documento(p_int_DOCorigen, enu_doc_documento.id)
        obj_DOCdestino = New capadatos.samm_datos.doc_documento(p_int_DOCdestino, enu_doc_documento.id)
        int_subtipoORIGEN = obj_DOCorigen.a_int_id_subtipoDocumento
        int_subtipoDESTINO = obj_DOCdestino.a_int_id_subtipoDocumento
        ' The state object is loaded from the destination document's state id, so the NUE check
        ' below tests the destination, not the origin.
        obj_EstadoOrigen = New capadatos.samm_datos.doc_estadoTipoDocumento(obj_DOCdestino.a_int_id_estadoTipoDocumento, enu_doc_estadoTipoDocumento.id)
        ' And binds tighter than Or, so this reads: destination state code is NUE, or
        ' (aprobarAlCrearOT for module ots is "1" and the destination is an OT in its APR state).
        ' Or and And do not short-circuit, so the parameter lookup and the APR state lookup run on
        ' every call. Example: a destination in NUE with the parameter at "0" still enters the
        ' branch.
        If obj_EstadoOrigen.a_str_estadoTipoDocumento_codigo = "NUE" Or Aplicacion.f_str_parametroGeneral(enu_config.aprobarAlCrearOT.ToString, "ots", p_str_eid) = "1" And obj_DOCdestino.a_int_id_tipodocumento = enu_tipoDocumento.ot And obj_DOCdestino.a_int_id_estadoTipoDocumento = f_int_estadoDocumento("APR", enu_tipodocumento.ot, p_str_eid) Then
            int_EstadoAprobadoOT = obj_DOCorigen.a_int_id_estadoTipoDocumento
        Else
            int_EstadoAprobadoOT = 0
        End If
        If int_EstadoAprobadoOT > 0 Then
            ' Each subtype must be above zero as well as equal to the document's value, so a
            ' document with subtype 0 never matches a flow row. Example: origin state 7 with
            ' subtypes 3 and 5 gives id_estadoTipoDocumento_origen=7, id_subtipodocumento_origen=3
            ' and id_subtipodocumento_destino=5.
            Dim str_filtro As String = " id_estadoTipoDocumento_origen=" & int_EstadoAprobadoOT & " and  id_subtipodocumento_origen>0 and id_subtipodocumento_origen=" & int_subtipoORIGEN & "  and id_subtipodocumento_destino> 0 and id_subtipodocumento_destino=" & int_subtipoDESTINO
            Dim dtt_Comentarios As DataTable = capadatos.samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos(str_filtro, "", "", "")
            If dtt_Comentarios.Rows.Count > 0 Then
                ' Only the first returned row is read, and a value matching none of the four cases
                ' leaves the result empty. In order, the cases pass the Boolean pairs False/True,
                ' True/True, False/False and True/False as the third and fourth arguments.
                Select Case CInt(dtt_Comentarios.Rows(0)("replicarcomentario"))
                    Case enu_replicarComentario.aprobadoOrigenConRecodatoriosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, False, True, p_int_usuario, p_str_eid, p_str_uid)

                    Case enu_replicarComentario.origenConTodosRecordatoriosResueltosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, True, True, p_int_usuario, p_str_eid, p_str_uid)

                    Case enu_replicarComentario.origenSinRecordatoriosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, False, False, p_int_usuario, p_str_eid, p_str_uid)

                    Case enu_replicarComentario.origenSinRecordatoriosResueltosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, True, False, p_int_usuario, p_str_eid, p_str_uid)

                End Select
            End If
            dtt_Comentarios = Nothing
        End If
        Return str_resultado

    End Function
    ''' <summary>
    ''' Same steps as f_str_replicarComentariosAprobar, except that the origin document's state is
    ''' matched against the flow's result state rather than its origin state.
    ''' </summary>
    Public Function f_str_replicarComentarios(p_int_DOCorigen As Integer, p_int_DOCdestino As Integer, p_int_usuario As Integer, p_str_eid As String, p_str_uid As String) As String
        'SOLO APLICA PARA OTS 
        'MIRAR QUE CUANDO SE GUARDA COMO OT DE UNA SOLICITUD,se sacan recordatorios activos de la solicutud y si en FLUJO el estado resultado es la aprobacion, pues se copian los recordatorios a la OT 
        Dim str_resultado As String = ""
        Dim int_EstadoAprobadoOT As Integer = 0
        Dim int_subtipoORIGEN As Integer
        Dim int_subtipoDESTINO As Integer
        Dim obj_DOCdestino As capadatos.samm_datos.doc_documento
        Dim obj_EstadoOrigen As capadatos.samm_datos.doc_estadoTipoDocumento
        Dim obj_DOCorigen As capadatos.samm_datos.doc_documento
        obj_DOCorigen = New capadatos.samm_datos.doc_documento(p_int_DOCorigen, enu_doc_documento.id)
        obj_DOCdestino = New capadatos.samm_datos.doc_documento(p_int_DOCdestino, enu_doc_documento.id)
        int_subtipoORIGEN = obj_DOCorigen.a_int_id_subtipoDocumento
        int_subtipoDESTINO = obj_DOCdestino.a_int_id_subtipoDocumento
        obj_EstadoOrigen = New capadatos.samm_datos.doc_estadoTipoDocumento(obj_DOCdestino.a_int_id_estadoTipoDocumento, enu_doc_estadoTipoDocumento.id)
        If obj_EstadoOrigen.a_str_estadoTipoDocumento_codigo = "NUE" Or Aplicacion.f_str_parametroGeneral(enu_config.aprobarAlCrearOT.ToString, "ots", p_str_eid) = "1" And obj_DOCdestino.a_int_id_tipodocumento = enu_tipoDocumento.ot And obj_DOCdestino.a_int_id_estadoTipoDocumento = f_int_estadoDocumento("APR", enu_tipodocumento.ot, p_str_eid) Then
            int_EstadoAprobadoOT = obj_DOCorigen.a_int_id_estadoTipoDocumento
        Else
            int_EstadoAprobadoOT = 0
        End If
        If int_EstadoAprobadoOT > 0 Then
            ' Filters on id_estadoTipoDocumento_resultado. This filter is the only line that
            ' differs from the approval variant above.
            Dim str_filtro As String = " id_estadoTipoDocumento_resultado=" & int_EstadoAprobadoOT & " and  id_subtipodocumento_origen>0 and id_subtipodocumento_origen=" & int_subtipoORIGEN & "  and id_subtipodocumento_destino> 0 and id_subtipodocumento_destino=" & int_subtipoDESTINO
            Dim dtt_Comentarios As DataTable = capadatos.samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos(str_filtro, "", "", "")
            If dtt_Comentarios.Rows.Count > 0 Then
                Select Case CInt(dtt_Comentarios.Rows(0)("replicarcomentario"))
                    Case enu_replicarComentario.aprobadoOrigenConRecodatoriosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, False, True, p_int_usuario, p_str_eid, p_str_uid)

                    Case enu_replicarComentario.origenConTodosRecordatoriosResueltosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, True, True, p_int_usuario, p_str_eid, p_str_uid)

                    Case enu_replicarComentario.origenSinRecordatoriosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, False, False, p_int_usuario, p_str_eid, p_str_uid)

                    Case enu_replicarComentario.origenSinRecordatoriosResueltosAprobado
                        str_resultado = capadatos.samm_datos.doc_documentoComentario.f_str_copiarRecordatorios(p_int_DOCorigen, p_int_DOCdestino, True, False, p_int_usuario, p_str_eid, p_str_uid)

                End Select
            End If
            dtt_Comentarios = Nothing
        End If
        Return str_resultado

    End Function


    ''' <summary>
    ''' Overload that passes False for the final Boolean argument of the seven-parameter
    ''' f_str_agregarHistorico.
    ''' </summary>
    Public Function f_str_agregarHistorico(p_obj_documento As capadatos.samm_datos.doc_documento, p_int_idEstado As Integer, p_eid As String, p_uid As String, p_int_idUsuario As Integer, p_str_notas As String) As String
        Return f_str_agregarHistorico(p_obj_documento, p_int_idEstado, p_eid, p_uid, p_int_idUsuario, p_str_notas, False)
    End Function
    ''' <summary>
    ''' Shared entry point that creates a new Documento instance so callers without one can reach
    ''' the instance method. The comments flag is forwarded unchanged.
    ''' </summary>
    Public Shared Function f_str_agregarHistoricoContratos(p_obj_documento As capadatos.samm_datos.doc_documento, p_int_idEstado As Integer, p_str_eid As String, p_str_uid As String, p_int_idUsuario As Integer, p_str_notas As String, p_bol_comentarios As Boolean) As String
        Return New Documento().f_str_agregarHistorico(p_obj_documento, p_int_idEstado, p_str_eid, p_str_uid, p_int_idUsuario, p_str_notas, p_bol_comentarios)
    End Function

    ''' <summary>
    ''' Overload without the comment flag. It forwards False for that flag, True for the inventory
    ''' flag and an empty reply-to value, and keeps the other optional values the caller gave.
    ''' </summary>
    Public Function f_str_cambiarEstadoDocumento(ByRef p_obj_documento As capadatos.samm_datos.doc_documento, p_int_idEstado As Integer, p_eid As String, p_uid As String, p_int_idUsuario As Integer, _
                                                 p_str_eid_configNOSEUSA As String, p_str_eidEstadosNOSEUSA As String, _
                                                 Optional p_str_notas As String = "", Optional p_dat_fechaCierre As Date = Nothing, Optional p_bol_cierreSOL As Boolean = True, Optional p_dtt_correosAlternativos As DataTable = Nothing, Optional p_strV_rutaReporte As String() = Nothing, Optional p_strV_rutaAdjuntos As String() = Nothing) As String
        Return f_str_cambiarEstadoDocumento(p_obj_documento, p_int_idEstado, p_eid, p_uid, p_int_idUsuario, p_str_eid_configNOSEUSA, p_str_eidEstadosNOSEUSA, False, p_str_notas, p_dat_fechaCierre, p_bol_cierreSOL, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, True, "")
    End Function
    ''' <summary>
    ''' Delegates every argument to f_str_cambiarEstadoDocumentoAPI and adds an empty string as its
    ''' last argument.
    ''' </summary>
    Public Function f_str_cambiarEstadoDocumento(ByRef p_obj_documento As capadatos.samm_datos.doc_documento, p_int_idEstado As Integer, p_eid As String, p_uid As String, p_int_idUsuario As Integer, _
                                                p_str_eid_configNOSEUSA As String, p_str_eidEstadosNOSEUSA As String, p_bol_comentario As Boolean, _
                                                Optional p_str_notas As String = "", Optional p_dat_fechaCierre As Date = Nothing, Optional p_bol_cierreSOL As Boolean = True, Optional p_dtt_correosAlternativos As DataTable = Nothing, Optional p_strV_rutaReporte As String() = Nothing, Optional p_strV_rutaAdjuntos As String() = Nothing, Optional p_bol_afectarInventario As Boolean = True, Optional ByVal p_str_responderA As String = "") As String

        Return Me.f_str_cambiarEstadoDocumentoAPI(p_obj_documento, p_int_idEstado, p_eid, p_uid, p_int_idUsuario, p_str_eid_configNOSEUSA, p_str_eidEstadosNOSEUSA, p_bol_comentario, p_str_notas, p_dat_fechaCierre, p_bol_cierreSOL, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, p_bol_afectarInventario, p_str_responderA, "")

    End Function

    ''' <summary>
    ''' Overload that forwards every argument unchanged and inserts False just before the ByRef
    ''' t_str_error.
    ''' </summary>
    Public Shared Sub s_aprobarCotizacion(p_int_idCot As Integer, p_str_crearOT As String, p_bol_requisicion As Boolean, p_int_idTipoServicio As Integer, _
                                        p_int_idDepartamento As Integer, p_bol_enTaller As Boolean, p_int_idSubtipoOT As Integer, _
                                        p_int_idSubtipoRQ As Integer, p_str_notas As String, p_int_idUsuario As Integer, p_str_eid As String, p_str_uid As String, ByRef t_str_error As String)
        s_aprobarCotizacion(p_int_idCot, p_str_crearOT, p_bol_requisicion, p_int_idTipoServicio, _
                                        p_int_idDepartamento, p_bol_enTaller, p_int_idSubtipoOT, _
                                        p_int_idSubtipoRQ, p_str_notas, p_int_idUsuario, p_str_eid, p_str_uid, False, t_str_error)
    End Sub

    ''' <summary>
    ''' Returns the destination subtype of a flow that starts at p_int_subtipoDocumentoORIGEN and
    ''' ends in the OT state coded CER. The flow can be limited to the destination subtypes
    ''' configured for the requested preliquidation type. The default 5 is returned when no config
    ''' row or no flow row is found. When p_tipoPre is ninguno on entry and a flow is found, it is
    ''' set ByRef to the type whose configured list holds the found subtype.
    ''' </summary>
    Public Overloads Shared Function f_int_tipoPreliquidacion(p_int_subtipoDocumentoORIGEN As Integer, ByRef p_tipoPre As enu_tipoPreliquidacion, p_str_eid_config As String) As Integer
        ' Loads every config row of module ots for this eid, with only the config and valor
        ' columns. The same table is later scanned by fp_tipoPreliquidacion.
        Dim dtt_config As DataTable = capadatos.samm_datos.gen_config.f_dttgen_configes("modulo = 'ots'", "eid", "config, valor", p_str_eid_config)

        Dim dtv_config As DataView = New DataView(dtt_config, "", "", DataViewRowState.CurrentRows)
        Dim dtt_PRE As DataTable = Nothing
        Dim str_filtroPre = "id_subtipoDocumento_origen=" & p_int_subtipoDocumentoORIGEN & " and id_estadoTipodocumento_resultado=" & Documento.f_int_estadoDocumento("CER", enu_tipodocumento.ot, p_str_eid_config).ToString
        Dim int_idSubtipoPre As Integer = 5
        ' Each named type narrows dtv_config to its single config entry. For ninguno or any other
        ' value the RowFilter stays empty, so the view keeps every ots config row and the flow
        ' query runs without a destination restriction.
        Select Case p_tipoPre
            'En la configuracion se da el subtipo de requisicion de cada tipo de Preliquidacion
            Case enu_tipoPreliquidacion.cliente
                dtv_config.RowFilter = "config='" & enu_config.subtipoPreliquidacionCliente.ToString & "'"
                If dtv_config.ToTable.Rows.Count > 0 Then
                    ' valor is pasted as-is into an IN list, so it must hold comma-separated
                    ' subtype ids. Example: "12,14" gives id_subtipoDocumento_destino in(12,14).
                    str_filtroPre &= "  and id_subtipoDocumento_destino in(" & dtv_config.ToTable.Rows(0)("valor").ToString & ")"
                End If

            Case enu_tipoPreliquidacion.distribuidor
                dtv_config.RowFilter = "config='" & enu_config.subtipoPreliquidacionDistribuidor.ToString & "'"
                If dtv_config.ToTable.Rows.Count > 0 Then
                    str_filtroPre &= "  and id_subtipoDocumento_destino in(" & dtv_config.ToTable.Rows(0)("valor").ToString & ")"
                End If


            Case enu_tipoPreliquidacion.fabricante
                dtv_config.RowFilter = "config='" & enu_config.subtipoPreliquidacionFabricante.ToString & "'"
                If dtv_config.ToTable.Rows.Count > 0 Then
                    str_filtroPre &= "  and id_subtipoDocumento_destino in(" & dtv_config.ToTable.Rows(0)("valor").ToString & ")"
                End If
        End Select
        ' Counts the rows left by the filter set above. If the requested type has no config entry,
        ' no flow query runs and 5 is returned with p_tipoPre unchanged.
        If dtv_config.ToTable.Rows.Count > 0 Then
            dtt_PRE = capadatos.samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos(str_filtroPre, "", "", p_str_eid_config)
            If dtt_PRE.Rows.Count > 0 Then
                'el subtipo es unico para todos los casos de preliquidaciones de esta cotizacion
                'primero buscamos si existe la preliquidacion si es pedida por tipo de cliente
                int_idSubtipoPre = CInt(dtt_PRE.Rows(0)("id_subtipoDocumento_destino"))
                If p_tipoPre = enu_tipoPreliquidacion.ninguno Then
                    p_tipoPre = fp_tipoPreliquidacion(int_idSubtipoPre, dtt_config)
                End If

            End If
        End If
        Return int_idSubtipoPre
    End Function
    ''' <summary>
    ''' Scans config rows in table order and returns the type of the first row that is one of the
    ''' three preliquidation entries and whose valor contains p_idPreliquidacion according to
    ''' Miscelanea.f_bol_campoEnListado. Returns ninguno when no row matches. Rows are late-bound
    ''' Objects, so the comparisons rely on VB runtime conversion.
    ''' </summary>
    Private Shared Function fp_tipoPreliquidacion(p_idPreliquidacion As Integer, p_dttConfig As DataTable) As enu_tipoPreliquidacion
        For Each dtr As Object In p_dttConfig.Rows
            If dtr("config") = enu_config.subtipoPreliquidacionCliente.ToString AndAlso Miscelanea.f_bol_campoEnListado(dtr("valor"), p_idPreliquidacion) Then
                Return enu_tipoPreliquidacion.cliente
            End If
            If dtr("config") = enu_config.subtipoPreliquidacionDistribuidor.ToString AndAlso Miscelanea.f_bol_campoEnListado(dtr("valor"), p_idPreliquidacion) Then
                Return enu_tipoPreliquidacion.distribuidor
            End If
            If dtr("config") = enu_config.subtipoPreliquidacionFabricante.ToString AndAlso Miscelanea.f_bol_campoEnListado(dtr("valor"), p_idPreliquidacion) Then
                Return enu_tipoPreliquidacion.fabricante
            End If
        Next
        Return enu_tipoPreliquidacion.ninguno
    End Function

    ''' <summary>
    ''' Sets or clears the parent link of document p_int_doc and records the change, returning the
    ''' joined error text (empty on success). p_bol_asociar True writes p_int_padre as the parent,
    ''' and False writes 0. In both cases the history note is p_str_mensaje, the user's login name,
    ''' " el " and the current time.
    ''' </summary>
    Public Shared Function f_str_AsociarDesasociarDOCPADRE(p_int_doc As Integer, p_int_padre As Integer, p_int_usuario As Integer, p_str_eid As String, p_str_uid As String, p_bol_asociar As Boolean, p_str_mensaje As String) As String
        Dim str_error As String = ""
        ' Loaded with the id-and-user constructor. This same object is written back only after
        ' validation passes.
        Dim obj_DOC As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(p_int_doc, p_int_usuario)
        Dim obj_DocEstHist As capadatos.samm_datos.doc_documento_estadoTipoDocumento = Nothing
        Dim dtt_DocEstHist As DataTable
        ' Ordering by id descending with top 1 returns just the id of the child's newest active
        ' history row.
        dtt_DocEstHist = capadatos.samm_datos.doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos(" active= 1 and id_documento=" & p_int_doc, " id desc", " top 1 id ", p_str_eid)
        ' When the child has no active history row, the parent's state is changed and logged here,
        ' if the user may make the association. This happens before f_str_validarAsociacion runs,
        ' so those writes remain if the flow check below then rejects it.
        If dtt_DocEstHist.Rows.Count = 0 Then
            Dim obj_DocPadre As capadatos.samm_datos.doc_documento
            Dim dtt_flujoDOC As DataTable
            obj_DocPadre = New capadatos.samm_datos.doc_documento(p_int_padre, p_int_usuario)
            ' The parent is loaded twice more by id to read its subtype and state, and the child
            ' once to read its subtype. Only the result-state column is selected.
            dtt_flujoDOC = capadatos.samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos(" active=1 and id_subtipodocumento_origen=" & New capadatos.samm_datos.doc_documento(p_int_padre, enu_doc_solicitud.id).a_int_id_subtipoDocumento & " and id_estadoTipodocumento_origen=" & New capadatos.samm_datos.doc_documento(p_int_padre, enu_doc_solicitud.id).a_int_id_estadoTipoDocumento & " and id_subtipoDocumento_destino=" & New capadatos.samm_datos.doc_documento(p_int_doc, enu_doc_solicitud.id).a_int_id_subtipoDocumento, "", "id_estadoTipodocumento_resultado", "")
            ' Requires an active flow from the parent's current subtype and state to the child's
            ' subtype. The parent moves to that flow's result state. With no match, or without the
            ' permission, the parent is not moved and the validation below rejects the association.
            If dtt_flujoDOC.Rows.Count > 0 AndAlso Documento.f_str_docvalidopermisoAsociacion(p_int_doc, p_int_padre, p_int_usuario) = "" Then
                ' The result state comes from the first flow row returned. If several flows match,
                ' the others are ignored.
                obj_DocPadre.a_int_id_estadoTipoDocumento = CInt(dtt_flujoDOC.Rows(0)("id_estadoTipodocumento_resultado"))

                str_error &= obj_DocPadre.f_strActualizar(Nothing)
                Dim obj_docEstTipoDocHistorico As capadatos.samm_datos.doc_documento_estadoTipoDocumento = New capadatos.samm_datos.doc_documento_estadoTipoDocumento(p_int_usuario)
                obj_docEstTipoDocHistorico.a_int_id_documento = p_int_padre
                obj_docEstTipoDocHistorico.a_int_id_estadoTipoDocumento = CInt(dtt_flujoDOC.Rows(0)("id_estadoTipodocumento_resultado"))
                ' The note reads "<message> <user> el <time>.", with the time from Now.ToString in
                ' the current culture's format.
                obj_docEstTipoDocHistorico.a_str_notas = p_str_mensaje & " " & New capadatos.samm_datos.seg_usuario(p_int_usuario, enu_seg_usuario.id).a_str_usuario & " el " & Now.ToString & "."
                str_error &= obj_docEstTipoDocHistorico.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            End If
            ' An id of 0 marks a new history row, so the write step below inserts it instead of
            ' updating.
            obj_DocEstHist = New capadatos.samm_datos.doc_documento_estadoTipoDocumento(0, p_int_usuario)
        Else
            ' Loads the existing newest history row so that only its notes are overwritten in
            ' place.
            obj_DocEstHist = New capadatos.samm_datos.doc_documento_estadoTipoDocumento(CInt(dtt_DocEstHist.Rows(0)("id")), p_int_usuario)
        End If
        dtt_DocEstHist = Nothing
        ' Text returned by the parent update and history insert above is kept ahead of the
        ' validation result.
        str_error &= Documento.f_str_validarAsociacion(p_int_doc, p_int_padre, p_int_usuario, p_str_eid, p_str_uid)
        ' Any text from the earlier parent writes or from validation skips both the child update
        ' and the history write.
        If str_error = "" Then

            If p_bol_asociar Then
                obj_DOC.a_int_id_documento = p_int_padre
                obj_DocEstHist.a_str_notas = p_str_mensaje & " " & New capadatos.samm_datos.seg_usuario(p_int_usuario, enu_seg_usuario.id).a_str_usuario & " el " & Now.ToString & "."
            Else
                obj_DOC.a_int_id_documento = 0
                obj_DocEstHist.a_str_notas = p_str_mensaje & " " & New capadatos.samm_datos.seg_usuario(p_int_usuario, enu_seg_usuario.id).a_str_usuario & " el " & Now.ToString & "."
            End If

            ' Plain assignment is enough here because str_error is empty at this point. Only the
            ' update's text and the history write's text are returned.
            str_error = obj_DOC.f_strActualizar(Nothing)

            ' A new row takes the child's current state id. An existing row keeps its state, and
            ' only its notes change.
            If obj_DocEstHist.a_int_id = 0 Then
                obj_DocEstHist.a_int_id_documento = p_int_doc
                obj_DocEstHist.a_int_id_estadoTipoDocumento = obj_DOC.a_int_id_estadoTipoDocumento
                str_error &= obj_DocEstHist.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            Else
                str_error &= obj_DocEstHist.f_strActualizar(Nothing)
            End If
        End If
        Return str_error
    End Function
    ''' <summary>
    ''' Runs the flow check and then the permission check, and joins their codes. Example:
    ''' "flujoInvalido|permisoInvalido" when both fail. Both checks pass without querying when
    ''' p_int_padre is 0 or negative, so a parent id of 0 always validates.
    ''' </summary>
    Public Shared Function f_str_validarAsociacion(p_int_doc As Integer, p_int_padre As Integer, p_int_usuario As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim str_error As String = ""
        str_error = Documento.f_str_docValidoAsociacion(p_int_doc, p_int_padre)
        str_error &= Documento.f_str_docvalidopermisoAsociacion(p_int_doc, p_int_padre, p_int_usuario)
        Return str_error
    End Function

    ''' <summary>
    ''' Returns flujoInvalido when no active flow leads from the parent's subtype and current state
    ''' to the child's subtype. Example: parent subtype 3 in state 7 with child subtype 5 needs an
    ''' active flow row with origin 3, origin state 7 and destination 5.
    ''' </summary>
    Public Shared Function f_str_docValidoAsociacion(p_int_doc As Integer, p_int_padre As Integer) As String
        Dim str_error As String = ""
        If p_int_padre > 0 Then
            Dim dtt_flujoDOC As DataTable
            dtt_flujoDOC = capadatos.samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos(" active=1 and id_subtipodocumento_origen=" & New capadatos.samm_datos.doc_documento(p_int_padre, enu_doc_solicitud.id).a_int_id_subtipoDocumento & " and id_estadoTipodocumento_origen=" & New capadatos.samm_datos.doc_documento(p_int_padre, enu_doc_solicitud.id).a_int_id_estadoTipoDocumento & " and id_subtipoDocumento_destino=" & New capadatos.samm_datos.doc_documento(p_int_doc, enu_doc_solicitud.id).a_int_id_subtipoDocumento, "", "", "")
            If dtt_flujoDOC.Rows.Count = 0 Then
                str_error = "flujoInvalido"
            End If
        End If
        Return str_error
    End Function

    ''' <summary>
    ''' Returns |itemsInvalido when the child and the compared document both already carry active
    ''' items. Example: child 10 with 2 items and parent 4 with 3 fails, while 0 items on either
    ''' side returns empty. With p_int_padre at 0, the compared document is the child's stored
    ''' parent, a_int_id_documento.
    ''' </summary>
    Public Shared Function f_str_docvalidoItemsAsociacion(p_int_doc As Integer, p_int_padre As Integer, p_str_eid As String) As String
        Dim dtt_items As DataTable
        Dim str_error As String = ""
        Dim int_items_ACTUALESDOCPADRE As Integer = 0
        Dim int_items_DOCPADRE As Integer = 0
        Dim obj_doc_HIJO As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(p_int_doc, enu_doc_documento.id)
        ' One query fetches the active items of both documents. The two counts are then taken from
        ' that same table through successive row filters on one view.
        dtt_items = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and( id_documento=" & p_int_doc & IIf(p_int_padre = 0, " or id_documento= " & obj_doc_HIJO.a_int_id_documento, " or id_documento=" & p_int_padre) & ")", "", "", p_str_eid)
        Dim dtv_actual As DataView = dtt_items.DefaultView
        dtv_actual.RowStateFilter = DataViewRowState.CurrentRows
        dtv_actual.RowFilter = "id_documento='" & p_int_doc & "'"
        int_items_ACTUALESDOCPADRE = dtv_actual.ToTable.Rows.Count
        dtv_actual.RowFilter = "id_documento='" & IIf(p_int_padre = 0, obj_doc_HIJO.a_int_id_documento, p_int_padre) & "'"
        int_items_DOCPADRE = dtv_actual.ToTable.Rows.Count
        dtv_actual = Nothing
        If int_items_DOCPADRE > 0 And int_items_ACTUALESDOCPADRE > 0 Then
            str_error = "|itemsInvalido"
        End If
        Return str_error
    End Function

    ''' <summary>
    ''' Checks that the user's profile has a toolbar permission. The parent's document type selects
    ''' the object name, and the child's type selects the gen* item. A type outside the listed cases
    ''' leaves its string empty. Returns |permisoInvalido on failure, and returns empty without
    ''' checking when p_int_padre is 0 or less.
    ''' </summary>
    Public Shared Function f_str_docvalidopermisoAsociacion(p_int_doc As Integer, p_int_padre As Integer, p_int_usuario As Integer) As String
        Dim obj_Seguridad As Seguridad
        Dim str_error As String = ""
        Dim str_nombreObjeto As String = ""
        Dim str_item As String = ""
        Dim obj_Usuario As capadatos.samm_datos.seg_usuario

        Select Case New capadatos.samm_datos.doc_documento(p_int_padre, enu_doc_solicitud.id).a_int_id_tipodocumento
            Case enu_tipoDocumento.alquiler
                str_nombreObjeto = "doc_documento_alquiler"
            Case enu_tipoDocumento.cotizacion
                str_nombreObjeto = "doc_documento_cotizacion"
            Case enu_tipoDocumento.entrada
                str_nombreObjeto = "doc_documento_entrada"
            Case enu_tipoDocumento.ordenCompra
                str_nombreObjeto = "doc_documento_ordencompra"
            Case enu_tipoDocumento.ot
                str_nombreObjeto = "doc_documento_ot"
            Case enu_tipoDocumento.requisicion
                str_nombreObjeto = "doc_documento_requisicion"
            Case enu_tipoDocumento.salida
                str_nombreObjeto = "doc_documento_salida"
            Case enu_tipoDocumento.solicitud
                str_nombreObjeto = "doc_documento_solicitud"
            Case enu_tipoDocumento.traslado
                str_nombreObjeto = "doc_documento_traslado"
        End Select
        Select Case New capadatos.samm_datos.doc_documento(p_int_doc, enu_doc_solicitud.id).a_int_id_tipodocumento
            Case enu_tipoDocumento.cotizacion
                str_item = "genCot"
            Case enu_tipoDocumento.entrada
                str_item = "genEnt"
            Case enu_tipoDocumento.ordenCompra
                str_item = "genOC"
            Case enu_tipoDocumento.ot
                str_item = "genOT"
            Case enu_tipoDocumento.requisicion
                str_item = "genReq"
            Case enu_tipoDocumento.salida
                str_item = "genSal"
            Case enu_tipoDocumento.solicitud
                str_item = "genSol"
            Case enu_tipoDocumento.traslado
                str_item = "genTras"
            Case enu_tipoDocumento.alquiler
                str_item = "genAlq"
        End Select
        obj_Seguridad = New Seguridad()

        If p_int_padre > 0 Then
            obj_Usuario = New capadatos.samm_datos.seg_usuario(p_int_usuario, enu_seg_usuario.id)
            obj_Seguridad.s_setPermisos(obj_Usuario.a_int_id_perfil)

            ' The profile's permissions are loaded just above, and the toolbar test then receives
            ' the same profile id together with the object and item names.
            If Not obj_Seguridad.f_bol_tienePermisoEnBarraHerramientas(obj_Usuario.a_int_id_perfil, str_nombreObjeto, str_item) Then
                str_error = "|permisoInvalido"
            End If
            obj_Usuario = Nothing
        End If
        Return str_error
    End Function

    ''' <summary>
    ''' Sorts items by their catalog subtype. Subtypes listed in the comma-separated
    ''' consolidaPreliquidacion config value count as pre-combined, and all others count as
    ''' standard.
    ''' </summary>
    Public Shared Function f_bol_itemsPRECOMBINADOS(p_dtt_items As DataTable) As Boolean
        Dim bol_Precombinado As Boolean = False
        Dim bol_PreEstandar As Boolean = False
        Dim dtt_configPRECOMBINADOS As DataTable
        Dim lst_catalogosPRECOMBINADOS As ArrayList
        dtt_configPRECOMBINADOS = capadatos.samm_datos.gen_config.f_dttgen_configes("config='consolidaPreliquidacion'", "", "valor", "")
        lst_catalogosPRECOMBINADOS = New ArrayList
        If dtt_configPRECOMBINADOS.Rows.Count > 0 Then
            Dim str_idcatPRECOMBINADOS As String = dtt_configPRECOMBINADOS.Rows(0)("valor").ToString
            ' Entries are stored as strings without trimming and compared with each subtype's
            ' ToString form. A value such as "2, 4" stores " 4", which never matches subtype 4.
            For Each str_idcat As String In str_idcatPRECOMBINADOS.Split(","c)
                lst_catalogosPRECOMBINADOS.Add(str_idcat)
            Next
        End If
        For Each dtr As Object In p_dtt_items.Rows
            ' Each item row costs one catalog lookup, made only to read a_int_id_subTipoCatalogo.
            ' id_catalogo must convert to Integer.
            Dim obj_catalogo As capadatos.samm_datos.cat_catalogo = New capadatos.samm_datos.cat_catalogo(CInt(dtr("id_catalogo")), -1)
            If lst_catalogosPRECOMBINADOS.Contains(obj_catalogo.a_int_id_subTipoCatalogo.ToString()) Then
                bol_Precombinado = True
            Else
                bol_PreEstandar = True
            End If
            obj_catalogo = Nothing
        Next

        ' Returns True when both kinds are present or the table has no rows, and False when only
        ' one kind occurs. Example: config "2,4" with item subtypes 2, 2 and 9 gives True, and
        ' subtypes 2 and 4 alone give False.
        Return bol_Precombinado = bol_PreEstandar

    End Function

End Class
