' Moves a document to a new state and carries out the side effects that move implies. It validates
' the transition and the required notes and reasons, then closes the document or returns its
' items. For inventory-affecting states it updates stock, splitting a transfer into an outbound
' pass and then an inbound pass. It saves the state with history and e-mail, replicates comments,
' and moves linked rental and parent documents through recursive calls. It ends with an
' integration point and a configured final stored procedure. Most later stages run only while the
' accumulated result string is still empty, so the first stage that returns text stops them; an
' empty result means success.
Imports capadatos.samm_datos


Imports System.Data.Common
Imports sellario.samm_Archivos
Imports Newtonsoft.Json

Imports System.Web


Partial Public Class Documento

    ''' <summary>
    ''' The result is empty on success; otherwise it is a validation key, a "val_"-prefixed message,
    ''' an "actualizeBodegas@" or "actualizeBodegas#" marker, or a callee's error text.
    ''' p_obj_documento is ByRef and its state id is overwritten before saving, so the caller sees
    ''' the state actually stored. That state can be the type's NUE state rather than
    ''' p_int_idEstado.
    ''' </summary>
    Public Function f_str_cambiarEstadoDocumentoAPI(ByRef p_obj_documento As doc_documento, _
                                   ByVal p_int_idEstado As Integer, _
                                   ByVal p_eid As String, _
                                   ByVal p_uid As String, ByVal p_int_idUsuario As Integer, _
                                   ByVal p_str_eid_configNOSEUSA As String, _
                                   ByVal p_str_eidEstadosNOSEUSA As String, _
                                   ByVal p_bol_comentario As Boolean, _
                                   Optional ByVal p_str_notas As String = "", _
                                   Optional ByVal p_dat_fechaCierre As Date = Nothing, _
                                   Optional ByVal p_bol_cierreSOL As Boolean = True, _
                                   Optional ByVal p_dtt_correosAlternativos As DataTable = Nothing, _
                                   Optional ByVal p_strV_rutaReporte() As String = Nothing, _
                                   Optional ByVal p_strV_rutaAdjuntos() As String = Nothing, _
                                   Optional ByVal p_bol_afectarInventario As Boolean = True, _
                                   Optional ByVal p_str_responderA As String = "", _
                                   Optional ByVal p_str_token As String = "") As String

        Dim l_str_retorno As String = ""
        ' The target state is loaded once. Its flags (afectaInventario, observacionesObligatorio,
        ' motivoObligatorio) and its code (CER, CAN, CUR, APR, PER) choose every branch below.
        Dim l_obj_estado As New doc_estadoTipoDocumento(p_int_idEstado, p_int_idUsuario)
        Dim l_obj_tipoDocumento As New doc_tipoDocumento(p_obj_documento.a_int_id_tipodocumento, p_int_idUsuario)

        ' This eid, taken from the target state, is passed in the eid position to many later
        ' lookups and updates instead of p_eid.
        Dim l_str_eidEstadoActual As String = l_obj_estado.f_str_getEid()
        ' This table is handed to the stock and parent-item updates and is later read for its row
        ' count in the purchase-order check.
        Dim l_dtt_detallesAlquiler As DataTable = Nothing
        Dim l_int_idAlquiler As Integer = 0

        Dim l_str_SPFinal As String = ""
        Dim l_str_validacion As String
        ' Validacions SP con eid,uid,Id estado destino

        l_int_idAlquiler = f_int_alquilerenDOCS(p_obj_documento.a_int_id_documento, l_str_eidEstadoActual)
        ' The validation runs first, but its result can still be replaced. A missing observation
        ' overwrites it unconditionally, while a missing reason is reported only when nothing else
        ' has failed.
        l_str_validacion = f_str_ejecutarValidacion(p_obj_documento, l_obj_estado, p_dat_fechaCierre, p_int_idUsuario, l_int_idAlquiler, p_eid, p_uid)
        'Validacion si requiere SP CModal
        Dim l_dtt_estadoSPFinal As DataTable = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("id_estadoTipoDocumento=" & p_obj_documento.a_int_id_estadoTipoDocumento & " and id_subtipoDocumento=" & p_obj_documento.a_int_id_subtipoDocumento & " and id_estadoTipoDocumento_destino=" & l_obj_estado.a_int_id & " and active=1", "", "id,estadoTipoDocumento_subtipoDocumento, sp_ejecucionfinal", p_eid)
        ' The final procedure is kept only when the active flow row for this origin state, subtype
        ' and target names one containing "ejf_". Otherwise l_str_SPFinal stays empty but is still
        ' passed to f_str_ejecutarSPFinal near the end.
        If l_dtt_estadoSPFinal.Rows.Count > 0 Then
            If l_dtt_estadoSPFinal.Rows(0)("sp_ejecucionfinal").ToString.Contains("ejf_") Then
                l_str_SPFinal = l_dtt_estadoSPFinal.Rows(0)("sp_ejecucionfinal").ToString
            End If
        End If
        ' Reasons configured for the target state.
        Dim l_dtt_configuraciones As DataTable = doc_motivoestado.f_dttdoc_motivoestados("id_estadoTipoDocumento in (" & l_obj_estado.a_int_id & ")", "", "id,id_estadoTipoDocumento,motivoEstado", p_eid)

        ' This table is filled only in the DEV return branch below.
        Dim l_dtt_flujoDocumento As DataTable
        ' Example: the target requires observations and p_str_notas is "". The method returns
        ' "observacionObligatorio" even if the validation above produced a different message.
        If l_obj_estado.a_bol_observacionesObligatorio And p_str_notas = String.Empty Then
            l_str_validacion = "observacionObligatorio"
        End If
        ' A reason is demanded only when the target state has at least one configured reason row.
        ' A state flagged motivoObligatorio but with no reasons lets a document with
        ' id_motivoestado 0 pass.
        If l_obj_estado.a_bol_motivoObligatorio And p_obj_documento.a_int_id_motivoestado = 0 And l_str_validacion = "" And l_dtt_configuraciones.Rows.Count > 0 Then
            l_str_validacion = "motivoObligatorio"
        End If
        ' Every validation failure returns here, before any data has been changed.
        If l_str_validacion <> "" Then
            Return l_str_validacion
        End If
        'SOLO LICITUDES PARA CASO 22
        Dim l_str_devolverElementosOT As String
        ' Rows(0) requires the devolverElementosOT setting to exist for the documentos module. Its
        ' text value is compared with 1 in the next branch.
        l_str_devolverElementosOT = gen_config.f_dttgen_configes("modulo = 'documentos' and config='devolverElementosOT'", "eid", "id, config,valor", p_eid).Rows(0)("valor").ToString
        'VALIDACION DE ELEMENTOS
        If (l_obj_estado.a_bol_afectaInventario Or l_obj_estado.a_str_estadoTipoDocumento_codigo = "CER" Or (p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion And (l_obj_estado.a_str_estadoTipoDocumento_codigo = "APR" Or l_obj_estado.a_str_estadoTipoDocumento_codigo = "PER"))) Then

            ' Return-from-work-order case. All four conditions must hold: the setting is 1, the
            ' target state affects inventory, the subtype code is DEV, and the document referenced
            ' by a_int_id_documento is an OT.
            If l_str_devolverElementosOT = 1 And l_obj_estado.a_bol_afectaInventario And (New doc_subtipoDocumento(p_obj_documento.a_int_id_subtipoDocumento, -1)).a_str_subtipoDocumento_codigo = "DEV" And (New doc_documento(p_obj_documento.a_int_id_documento, -1)).a_int_id_tipodocumento() = enu_tipoDocumento.ot Then
                ' This uses the same filter as the final-procedure lookup, so the return runs only
                ' when this exact transition is configured and active.
                l_dtt_flujoDocumento = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("id_estadoTipoDocumento=" & p_obj_documento.a_int_id_estadoTipoDocumento & " and id_subtipoDocumento=" & p_obj_documento.a_int_id_subtipoDocumento & " and id_estadoTipoDocumento_destino=" & l_obj_estado.a_int_id & " and active=1", "", "id,estadoTipoDocumento_subtipoDocumento", p_eid)
                If l_dtt_flujoDocumento.Rows.Count > 0 Then
                    l_str_retorno = doc_itemDocumento.f_str_ejecutar_devolverDeOT(p_obj_documento.a_int_id, "_devolverDeOT", p_eid, p_int_idUsuario)
                End If
                ' If no flow row was found, l_str_retorno is still empty and the branch counts as
                ' success. Either way, success clears the class-level a_bol_actualizarPadre flag.
                If l_str_retorno.Equals("") Then
                    a_bol_actualizarPadre = False
                Else
                    ' A failed return is prefixed with "val_" and stops the method before any
                    ' stock change.
                    Return "val_" & l_str_retorno
                End If
            ElseIf l_obj_tipoDocumento.a_int_id = 8 Or (l_obj_estado.a_bol_afectaInventario And l_obj_tipoDocumento.a_bol_esSalida) Then
                Dim l_str_validacionSalida As String

                ' Type 8, or an outgoing document entering an inventory-affecting state, must pass
                ' f_str_validarSalidasRojo before it is closed. Any text that function returns
                ' goes back to the caller unchanged.
                l_str_validacionSalida = f_str_validarSalidasRojo(p_obj_documento.a_int_id, l_str_eidEstadoActual)
                If l_str_validacionSalida = "" Then
                    s_cerrarDocumento(p_obj_documento, p_dat_fechaCierre, p_eid, p_uid, p_int_idUsuario, l_str_eidEstadoActual, p_bol_cierreSOL)
                Else
                    Return l_str_validacionSalida
                End If
            Else
                ' All remaining cases in this group are closed directly without the outgoing
                ' check. These are CER, quotation APR or PER, and inventory-affecting non-outgoing
                ' documents.
                s_cerrarDocumento(p_obj_documento, p_dat_fechaCierre, p_eid, p_uid, p_int_idUsuario, l_str_eidEstadoActual, p_bol_cierreSOL)
            End If
        End If

        ' Cancelling an OT cancels its programaciones of type 3 that reference the OT.
        If l_obj_estado.a_str_estadoTipoDocumento_codigo = "CAN" And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ot Then
            ' SE BORRAN LAS PROGRAMACIONES PENDIENTES ASOCIADAS AL CONSUMO INTERVALO
            Dim l_dttProgramaciones As DataTable = ort_programacion.f_dttort_programaciones("id_tipoprogramacion=" & 3 & " AND [id_documento.ot]=" & p_obj_documento.a_int_id, "", "id", p_eid)
            For Each dr As DataRow In l_dttProgramaciones.Rows
                ' Each schedule is cancelled separately and the returned text is discarded, so a
                ' failure here does not stop the state change.
                Call Programacion.f_str_cancelarProgramacion(dr("id"), 0, False, p_int_idUsuario, p_eid)
            Next

        End If

        'ajusta solicitud cancelada para documentos de recepcion de alquiler. 
        ' OJO PUEDE QUE PARA LOS OTROS TIPOS DE DOCUMENTO SE DEBA AJUSTAR
        If l_obj_estado.a_str_estadoTipoDocumento_codigo = "CAN" And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.entrada Then

            ' Quantities are readjusted only if this document has a history row in some active
            ' inventory-affecting state. A document that never reached such a state skips the
            ' adjustment.
            Dim l_dtt_doc_documento_estadoTipoDocumento As DataTable = doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento =" & p_obj_documento.a_int_id & " and id_estadoTipodocumento in (select id from doc_estadoTipoDocumento where active =1 and afectaInventario = 1) ", "", "top 1 id ", l_str_eidEstadoActual)
            If l_dtt_doc_documento_estadoTipoDocumento.Rows.Count > 0 Then
                ' When the returned id differs from this document, that document's not-received
                ' quantities are adjusted against this one. When it equals this document, the
                ' document's own real quantities are recalculated instead.
                Dim l_int_idPadre As Integer = f_str_revisarPadresDev(p_obj_documento, p_int_idUsuario)
                'AJUSTA CANTIDAD PEDIDO CON LA SALIDA DEL PADRE 
                If l_int_idPadre <> p_obj_documento.a_int_id Then
                    Call doc_documento.f_str_ajusteCantidadArrumeNoRecibidos(l_int_idPadre, p_obj_documento.a_int_id, p_int_idUsuario, p_eid)
                Else
                    'AJUSTA LAS CANTIDADES REALES DE LA SOLICITUD
                    Call doc_documento.f_str_ajusteCantidadArrume(l_int_idPadre, p_int_idUsuario, p_eid)
                End If

            End If

        ElseIf l_obj_estado.a_str_estadoTipoDocumento_codigo = "CAN" And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
            Dim l_dtt_doc_documento_estadoTipoDocumento As DataTable = doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento =" & p_obj_documento.a_int_id & " and id_estadoTipodocumento in (select id from doc_estadoTipoDocumento where active =1 and afectaInventario = 1) ", "", "top 1 id ", l_str_eidEstadoActual)
            If l_dtt_doc_documento_estadoTipoDocumento.Rows.Count > 0 Then
                ' Cancelled outgoing documents use the same history check, but always recalculate
                ' quantities on whatever id f_str_revisarPadresDev returns.
                Call doc_documento.f_str_ajusteCantidadArrume(f_str_revisarPadresDev(p_obj_documento, p_int_idUsuario), p_int_idUsuario, p_eid)
            End If
        End If


        'SI CIERRA UNA RECEPCION SE LLAMA A ACTUALIZAR ESTADO DE LOS ELEMENTOS 
        If l_obj_estado.a_str_estadoTipoDocumento_codigo = "CUR" And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion Then
            ' Moving a quotation to CUR turns each item's planned values into executed ones and
            ' saves it. Update messages are appended to l_str_retorno, and any text left there
            ' blocks the later stages unless the stock stage overwrites it.
            Dim l_dtt_itemsDocumento As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documento.a_int_id, "", "id", l_str_eidEstadoActual)
            Dim l_obj_itemDocumento As doc_itemDocumento
            For Each dr As DataRow In l_dtt_itemsDocumento.Rows
                l_obj_itemDocumento = New doc_itemDocumento(dr("id"), p_int_idUsuario)

                Call s_PlaneadoAEjecutado(l_obj_itemDocumento)
                l_str_retorno &= l_obj_itemDocumento.f_strActualizar(Nothing)
            Next
        End If
        ' Stock moves only when the target state affects inventory and the caller has not passed
        ' p_bol_afectarInventario = False.
        If l_obj_estado.a_bol_afectaInventario And p_bol_afectarInventario Then
            If f_bol_validarBodegas(p_obj_documento, p_eid, p_int_idUsuario, l_str_retorno) Then
                'crea trazas ejecutadas y planeadas 

                If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.traslado Then
                    ' A transfer runs as two passes over the same document. First come the origin
                    ' warehouse items and an outbound stock update (True). Only if that returns
                    ' empty do the destination warehouse items and an inbound update (False)
                    ' follow.
                    Dim l_obj_traslado As New doc_documento_traslado(p_obj_documento.a_int_id, p_int_idUsuario)
                    Dim l_dbl_costoItems_bodegaOrigen As Double = f_dbl_calcularCostoXItems(l_obj_traslado.a_int_id, l_obj_traslado.a_int_id_bodega_origen, p_eid, p_int_idUsuario)
                    Dim l_dbl_costoBodega_bodegaDestino As Double = f_dbl_calcularCostoBodega(l_obj_traslado.a_int_id_bodega_destino, p_eid, p_int_idUsuario)
                    'crear las salidas y actualiza el costo
                    Call f_str_actualizarBodegaItems(l_obj_traslado.a_int_id, l_obj_traslado.a_int_id_bodega_origen, p_eid, p_int_idUsuario)
                    l_str_retorno = f_str_actualizarExistencias(p_obj_documento.a_int_id, True, p_eid, p_uid, p_int_idUsuario, l_str_eidEstadoActual, l_dtt_detallesAlquiler)
                    If l_str_retorno = "" Then
                        'crear las entradas y actualiza el costo
                        Call f_str_actualizarBodegaItems(l_obj_traslado.a_int_id, l_obj_traslado.a_int_id_bodega_destino, p_eid, p_int_idUsuario)
                        l_str_retorno = f_str_actualizarExistencias(p_obj_documento.a_int_id, False, p_eid, p_uid, p_int_idUsuario, l_str_eidEstadoActual, l_dtt_detallesAlquiler)
                    End If
                Else
                    ' For every other type, the stock direction comes from the document type's
                    ' a_bol_esSalida flag.
                    l_str_retorno = f_str_actualizarExistencias(p_obj_documento.a_int_id, l_obj_tipoDocumento.a_bol_esSalida, p_eid, p_uid, p_int_idUsuario, l_str_eidEstadoActual, l_dtt_detallesAlquiler)
                End If
                ' On stock success the parent items are updated and l_str_retorno is set to the
                ' m_documentosContraFlujo sentinel. That sentinel is what opens the save block
                ' below.
                If l_str_retorno = "" Then
                    'El id del documento entrada
                    If l_int_idAlquiler > 0 Then
                        ' The condition holds only for salida documents. A rental-linked entry
                        ' therefore keeps l_str_retorno empty, does not update parent items, and
                        ' skips the save, history and mail block.
                        If Not p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.entrada And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
                            'ojo en entradas hay una descarga si y una entrada no.. y no es necesario actualizar
                            Call f_str_actualizarItemsPadre(p_obj_documento.a_int_id, False, p_uid, p_eid, p_int_idUsuario, l_dtt_detallesAlquiler, enu_actualizaDocumentosPadre.noestablecido)
                            l_str_retorno = m_documentosContraFlujo
                        End If
                    Else

                        Call f_str_actualizarItemsPadre(p_obj_documento.a_int_id, False, p_uid, p_eid, p_int_idUsuario, l_dtt_detallesAlquiler, enu_actualizaDocumentosPadre.noestablecido)

                        ' AndAlso short-circuits, so the parent is loaded and its items queried
                        ' only when rental details exist. Example: the parent is a purchase order
                        ' and no item has cantidadPlaneado > cantidadEjecutado (say 10 planned and
                        ' 10 executed). The order is then moved to CER.
                        Dim l_bol_ejecutaCer_SobraRecibir As Boolean = l_dtt_detallesAlquiler.Rows.Count > 0 AndAlso (New doc_documento(p_obj_documento.a_int_id_documento, p_int_idUsuario)).a_int_id_tipodocumento = enu_tipoDocumento.ordenCompra AndAlso doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento = " & p_obj_documento.a_int_id_documento & " and cantidadPlaneado>cantidadEjecutado", "", "id", p_eid).Rows.Count = 0
                        If l_bol_ejecutaCer_SobraRecibir Then
                            Dim l_obj_Documento_cer = New Documento()
                            ' This recursive call runs on a fresh Documento instance and its
                            ' result is discarded, so a failure to close the purchase order does
                            ' not affect this document.
                            Call l_obj_Documento_cer.f_str_cambiarEstadoDocumento(New doc_documento(p_obj_documento.a_int_id_documento, p_int_idUsuario), f_int_estadoDocumento("CER", enu_tipoDocumento.ordenCompra, p_eid), p_eid, p_uid, p_int_idUsuario, "", "", "", Nothing, True, Nothing, Nothing, Nothing)
                        End If

                        l_str_retorno = m_documentosContraFlujo
                    End If
                End If
            Else
                If l_obj_tipoDocumento.a_bol_esSalida Then
                    ' The warehouse check failed. "@" marks an outgoing type and "#" an incoming
                    ' one, and either non-empty marker skips the save and every later stage that
                    ' needs an empty result.
                    l_str_retorno = "actualizeBodegas@"
                Else
                    l_str_retorno = "actualizeBodegas#"
                End If
            End If
        End If

        ' The new state is written, history is added and mail is sent only inside this block. That
        ' happens only after the stock stage has produced the sentinel.
        If l_str_retorno = m_documentosContraFlujo Then

            Dim l_obj_doc_documento_alquiler As New doc_documento_alquiler(p_obj_documento.a_int_id_documento, "-1")
            Dim dtt_doc_documento_estadoTipoDocumento As DataTable = doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento =" & p_obj_documento.a_int_id, "", "top 1 id ", l_str_eidEstadoActual)
            Dim l_dtt_alquilerRecepcion = doc_documento_alquiler.f_dttdoc_documento_alquileres("id = (select case when doc_documento_entrada_id_documento = 0 then null else doc_documento_entrada_id_documento end from view_doc_documento_entrada where id = " & p_obj_documento.a_int_id & ")", "", "", l_str_eidEstadoActual)


            ' The state falls back to the NUE state of the subtype's document type unless one of
            ' three things holds. The rental runs ejecutaDevolucion, no rental reception is linked
            ' through view_doc_documento_entrada, or the document is an entry that already has a
            ' history row.
            If Not (l_obj_doc_documento_alquiler.a_bol_ejecutaDevolucion Or l_dtt_alquilerRecepcion.Rows.Count = 0 Or (p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.entrada And dtt_doc_documento_estadoTipoDocumento.Rows.Count > 0)) Then
                ' Rows(0) requires a NUE state to exist for the document type of the subtype.
                p_int_idEstado = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipoDocumento = (select id_tipoDocumento from doc_subtipoDocumento where id = " & p_obj_documento.a_int_id_subtipoDocumento & ") and estadoTipoDocumento_codigo = 'NUE'", "", "id", "").Rows(0)("id")
            End If

            p_obj_documento.a_int_id_estadoTipoDocumento = p_int_idEstado

            Dim l_dtt_doc_documento_estadoTipoDocumentoPR As DataTable = doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento =" & p_obj_documento.a_int_id & " and id_estadoTipodocumento in (select id from doc_estadoTipoDocumento where active =1 and afectaInventario = 1) ", "", "top 1 id ", l_str_eidEstadoActual)
            Dim l_dtt_doc_subtipoDocumento_ejecutaDevolucion As DataTable = doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id=" & l_obj_doc_documento_alquiler.a_int_id_subtipoDocumento & " and active =1 and ejecutaDevolucion = 1", "", "", p_eid)
            Dim l_dtt_doc_estadoTipoDocumento_Inventario As DataTable = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id = " & p_int_idEstado & " and active=1 and afectaInventario = 1  ", "", "", p_eid)
            Dim l_obj_doc_estadoTipoDocumento As New doc_estadoTipoDocumento(p_int_idEstado, -1)

            Dim l_dtt_itemDocumento As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento = " & p_obj_documento.a_int_id & "", "", "", "")

            ' The save result replaces the sentinel. Only an empty result lets the cost
            ' adjustment, history and mail go ahead.
            l_str_retorno = p_obj_documento.f_strActualizar(Nothing)
            If l_str_retorno = "" Then
                ' An outgoing document whose parent is an OT has the parent's executed quantities
                ' and costs readjusted after the save.
                If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.salida And p_obj_documento.a_int_id_documento > 0 And (New doc_documento(p_obj_documento.a_int_id_documento, -1)).a_int_id_tipodocumento = enu_tipoDocumento.ot Then
                    l_str_retorno = doc_documento.f_str_ajustarCantidadesCostosejecutados(p_obj_documento.a_int_id_documento)
                End If
                If l_str_retorno = "" Then
                    Dim l_obj_correo As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_eid)
                    'Agerar historico
                    l_str_retorno = f_str_agregarHistorico(p_obj_documento, p_int_idEstado, p_eid, p_uid, p_int_idUsuario, p_str_notas, p_bol_comentario)

                    If l_obj_correo.f_bol_validarEnviodeCorreos Then
                        l_obj_correo.f_str_enviarCorreoCambioEstado(p_obj_documento, p_eid, p_uid, p_int_idUsuario, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, p_str_responderA)
                    End If
                End If

            End If
        End If
        If l_str_retorno = "" Then
            Dim l_obj_documento As New Documento
            ' Comments are replicated from the document referenced by a_int_id_documento onto this
            ' document, on a separate Documento instance.
            l_str_retorno = l_obj_documento.f_str_replicarComentarios(p_obj_documento.a_int_id_documento, p_obj_documento.a_int_id, p_int_idUsuario, l_str_eidEstadoActual, p_uid)
            l_obj_documento = Nothing
        End If

        If l_str_retorno = "" Then
            Dim l_dat_fechaCierreItemDoc As Date = p_dat_fechaCierre
            ' This branch runs for a rental-linked document whose target state affects inventory.
            ' The non-serialized reservation result and the equipment-trace result are
            ' concatenated, so either message keeps l_str_retorno non-empty.
            If l_int_idAlquiler > 0 And l_obj_estado.a_bol_afectaInventario = True Then
                Dim l_strEstadoAlquiler As String = ""
                ' Only the local copy defaults to Now. The equipment-trace update on the next
                ' lines still receives the original p_dat_fechaCierre.
                If l_dat_fechaCierreItemDoc = Nothing Then l_dat_fechaCierreItemDoc = Now
                l_str_retorno = doc_Alquiler.f_str_EjecReservarNoserializados(p_obj_documento, l_int_idAlquiler, p_uid, l_dat_fechaCierreItemDoc, l_str_eidEstadoActual, p_int_idUsuario)
                'ACTUALIZA DETALLE DEL ALQUILER
                l_str_retorno = l_str_retorno & Equipo.f_str_actualizarTrazasEquipoAlquiler(p_obj_documento, p_dat_fechaCierre, p_int_idUsuario)
                Dim l_int_idEstadoAlquiler As Integer = 0
                ' A salida moves the rental to CUR with the "alquilerdespacho" note.
                If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.salida Then
                    l_int_idEstadoAlquiler = f_int_estadoDocumento("CUR", enu_tipoDocumento.alquiler, p_eid)
                    l_strEstadoAlquiler = Aplicacion.f_str_textoRecurso("res_mensajes", "alquilerdespacho")
                ElseIf p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.entrada Then
                    Dim l_doc_alquiler As New doc_documento(l_int_idAlquiler, p_int_idUsuario)
                    Dim l_dttDetallesAlquilerCerrado As DataTable = equ_detalleAlquiler.f_dttequ_detalleAlquileres("[id_documento.alquiler]=" & l_doc_alquiler.a_int_id, "", "", "")
                    ' The rental moves to DEV only when every equipment row is at estadoalquiler 3
                    ' with a tercero other than the rental's client, and no catalog row still has
                    ' cantidadalquilada > 0. Example: three equipment rows at state 3 and all
                    ' catalog rows at 0 gives 3 = 3, so DEV. One row still at state 2 gives 2 ≠ 3,
                    ' so nothing changes.
                    If l_dttDetallesAlquilerCerrado.Select("id_equipo > 0 and estadoalquiler = 3 and equ_equipo_id_tercero not  in (" & l_doc_alquiler.a_int_id_tercero_cliente & ")  ").Length = l_dttDetallesAlquilerCerrado.Select("id_equipo > 0").Length And l_dttDetallesAlquilerCerrado.Select("id_catalogo > 0 and cantidadalquilada >0  ").Length = 0 Then
                        l_int_idEstadoAlquiler = f_int_estadoDocumento("DEV", enu_tipoDocumento.alquiler, p_eid)
                        l_strEstadoAlquiler = Aplicacion.f_str_textoRecurso("res_mensajes", "alquilerdevuelto")
                    End If
                Else
                    ' Any other type only sets the note text. l_int_idEstadoAlquiler stays 0, so
                    ' the rental state is not changed.
                    l_strEstadoAlquiler = Aplicacion.f_str_textoRecurso("res_mensajes", "alquilercancelado")
                End If
                If l_int_idEstadoAlquiler > 0 Then
                    Dim l_objDocumento As New doc_documento(l_int_idAlquiler, p_int_idUsuario)
                    ' This recursive call's result replaces the reservation and trace messages
                    ' gathered above.
                    l_str_retorno = (New Documento).f_str_cambiarEstadoDocumento(l_objDocumento, l_int_idEstadoAlquiler, p_eid, p_uid, p_int_idUsuario, p_str_eid_configNOSEUSA, p_str_eid_configNOSEUSA, p_bol_comentario, l_strEstadoAlquiler, Nothing, True, Nothing, Nothing, Nothing, True, "")
                End If

            Else
                ' This branch runs when no rental is linked or the target state does not affect
                ' inventory. Its objects are built from l_int_idAlquiler even when that id is 0.
                Dim l_obj_doc_documento_ot As New doc_documento_ot(p_obj_documento.a_int_id, -1)
                Dim l_obj_doc_documento_alquiler_interno As New doc_documento(l_int_idAlquiler, p_int_idUsuario)
                Dim l_dtt_detallesAlquilerAAQ As DataTable = equ_detalleAlquiler.f_dttequ_detalleAlquileres("active = 1 and [id_documento.alquiler]=" & l_obj_doc_documento_alquiler_interno.a_int_id, "", "", "")
                'Actualización estados y fechas de salida y devolución 
                Dim l_strEstadoAlquilerInterno As String = ""
                Dim l_int_idEstadoAlquilerInterno As Integer = 0
                ' si se cancela el despacho se cancela el alquiler 
                If l_int_idAlquiler > 0 And l_obj_estado.a_str_estadoTipoDocumento_codigo = "CAN" And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ot Then
                    ' The rental actions below apply only to a cancelled OT that has active rental
                    ' detail items tied to its item documents.
                    Dim l_dttitems As DataTable = alq_detallealquiler_itemdocumento.f_dttalq_detallealquiler_itemdocumentos(" active = 1 and doc_itemDocumento_id_documento = " & p_obj_documento.a_int_id, "", "", "")

                    If l_dttitems.Rows.Count > 0 Then

                        ' If the OT's equipment has a rental detail at estadoalquiler 2, the
                        ' equipment state is changed. Only when no other active equipment of the
                        ' rental remains at state 2 is the reservation removed and the rental sent
                        ' back to NUE with the "alquilercancelado" note.
                        If l_dtt_detallesAlquilerAAQ.Select("id_equipo = (" & l_obj_doc_documento_ot.a_int_id_equipo & ") and estadoalquiler=2 ").Length > 0 Then
                            Call f_str_cambiarEstadoEquipo(l_obj_doc_documento_ot.a_int_id_equipo, l_obj_doc_documento_alquiler_interno.a_int_id, p_obj_documento.a_int_id, p_int_idUsuario)
                            If Not l_dtt_detallesAlquilerAAQ.Select("active = 1 and id_equipo > 0 and (estadoalquiler=2) and id_equipo not in(" & l_obj_doc_documento_ot.a_int_id_equipo & ")").Length = 0 Then

                            Else

                                ' This result is overwritten by the recursive rental state change
                                ' two lines below.
                                l_str_retorno = doc_Alquiler.f_str_eliminarEquipoReservado(l_obj_doc_documento_ot.a_int_id_equipo, l_int_idAlquiler, False, p_eid, p_int_idUsuario, p_uid)
                                l_int_idEstadoAlquilerInterno = f_int_estadoDocumento("NUE", enu_tipoDocumento.alquiler, p_eid)

                                l_strEstadoAlquilerInterno = Aplicacion.f_str_textoRecurso("res_mensajes", "alquilercancelado")
                                l_str_retorno = (New Documento).f_str_cambiarEstadoDocumento(l_obj_doc_documento_alquiler_interno, l_int_idEstadoAlquilerInterno, p_eid, p_uid, p_int_idUsuario, p_str_eid_configNOSEUSA, p_str_eid_configNOSEUSA, p_bol_comentario, l_strEstadoAlquilerInterno, Nothing, True, Nothing, Nothing, Nothing, True, "")

                            End If
                        End If

                        ' The equipment is checked against the same detail table read above. At
                        ' estadoalquiler 3, and with no other equipment at state 2, the rental
                        ' goes back to CUR with the "alquilerDevolucionCancelada" note.
                        If l_dtt_detallesAlquilerAAQ.Select("id_equipo = (" & l_obj_doc_documento_ot.a_int_id_equipo & ") and estadoalquiler=3 ").Length > 0 Then

                            Call f_str_cambiarEstadoEquipo(l_obj_doc_documento_ot.a_int_id_equipo, l_obj_doc_documento_alquiler_interno.a_int_id, p_obj_documento.a_int_id, p_int_idUsuario)
                            If Not l_dtt_detallesAlquilerAAQ.Select("active = 1 and id_equipo > 0 and (estadoalquiler=2) and id_equipo not in(" & l_obj_doc_documento_ot.a_int_id_equipo & ")").Length = 0 Then

                            Else
                                l_str_retorno = doc_Alquiler.f_str_eliminarEquipoReservado(l_obj_doc_documento_ot.a_int_id_equipo, l_int_idAlquiler, False, p_eid, p_int_idUsuario, p_uid)

                                l_int_idEstadoAlquilerInterno = f_int_estadoDocumento("CUR", enu_tipoDocumento.alquiler, p_eid)
                                l_strEstadoAlquilerInterno = Aplicacion.f_str_textoRecurso("res_mensajes", "alquilerDevolucionCancelada")

                                l_str_retorno = (New Documento).f_str_cambiarEstadoDocumento(l_obj_doc_documento_alquiler_interno, l_int_idEstadoAlquilerInterno, p_eid, p_uid, p_int_idUsuario, p_str_eid_configNOSEUSA, p_str_eid_configNOSEUSA, p_bol_comentario, l_strEstadoAlquilerInterno, Nothing, True, Nothing, Nothing, Nothing, True, "")
                            End If
                        End If

                    End If

                End If

                If l_int_idAlquiler > 0 And l_obj_estado.a_str_estadoTipoDocumento_codigo = "CER" Then
                    ' On CER, the rental detail dates are updated with l_dat_fechaCierreItemDoc.
                    ' In this branch that value is p_dat_fechaCierre unchanged, because the
                    ' default to Now happens only in the other branch.
                    l_str_retorno = doc_Alquiler.f_str_actualizarFechasDetalleAlquiler(p_obj_documento, l_int_idAlquiler, p_uid, l_dat_fechaCierreItemDoc, l_str_eidEstadoActual, p_int_idUsuario)
                End If
            End If
        End If

        'Ejecucion del punto de integracion.
        If l_str_retorno = "" Then
            ' The integration point for this state runs only after every earlier stage has
            ' succeeded, and it receives the caller's token.
            l_str_retorno = f_str_consumirPuntoIntegracionXEstadoDocumento(p_obj_documento, l_obj_estado, p_str_token, p_int_idUsuario, l_str_eidEstadoActual)
        End If


        If l_str_retorno = "" Then
            ' For document type 5, every item's parent planned quantity must equal its parent
            ' executed quantity. A mismatch only skips the rest of this block; it is not returned
            ' to the caller.
            If l_obj_tipoDocumento.a_int_id = 5 Then
                Dim l_dtt_doc_itemDocumento_RecepcionOT = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento = " & p_obj_documento.a_int_id & "", "", "", "")

                Dim ltxt_error As String = ""
                For Each dr_doc_itemDocumento_RecepcionOT As DataRow In l_dtt_doc_itemDocumento_RecepcionOT.Rows
                    If Not dr_doc_itemDocumento_RecepcionOT("doc_itemDocumento_padre_cantidadPlaneado") = dr_doc_itemDocumento_RecepcionOT("doc_itemDocumento_padre_cantidadEjecutado") Then
                        ltxt_error = "Items incompleto"
                    End If
                Next


                If ltxt_error = "" Then
                    Dim l_int_id_doc_documento_recepcionOT = p_obj_documento.a_int_id_documento
                    Dim l_obj_doc_documento_recepcionOT As New doc_documento(l_int_id_doc_documento_recepcionOT, p_int_idUsuario)


                    If l_obj_doc_documento_recepcionOT.a_int_id_subtipoDocumento > 0 Then

                        ' The parent is loaded a second time. This copy receives the new state,
                        ' while the first copy keeps the old state id and is used for history,
                        ' mail and the OT check below.
                        Dim l_obj_doc_documento_remision As New doc_documento(l_int_id_doc_documento_recepcionOT, p_int_idUsuario)

                        ' The flow lookup searches from the parent's current state and subtype to
                        ' destination subtype 6 with code GenEnt. A matching row gives the
                        ' parent's resulting state.
                        Dim l_dtt_doc_flujoDocumento As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipoDocumento_destino = " & 6 & " and flujoDocumento_codigo = 'GenEnt' and id_estadoTipoDocumento_origen = " & l_obj_doc_documento_remision.a_int_id_estadoTipoDocumento & " and id_subtipoDocumento_origen=" & l_obj_doc_documento_remision.a_int_id_subtipoDocumento, "", "", "")
                        If (l_dtt_doc_flujoDocumento.Rows.Count > 0) Then

                            l_obj_doc_documento_remision.a_int_id_estadoTipoDocumento = l_dtt_doc_flujoDocumento.Rows(0)("id_estadoTipoDocumento_resultado")
                            ' The save result is not checked. The history call that follows passes
                            ' the new state id explicitly.
                            l_obj_doc_documento_remision.f_strActualizar(Nothing)
                            Dim l_obj_correo As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_eid)
                            'Agerar historico
                            l_str_retorno = f_str_agregarHistorico(l_obj_doc_documento_recepcionOT, l_obj_doc_documento_remision.a_int_id_estadoTipoDocumento, p_eid, p_uid, p_int_idUsuario, p_str_notas, p_bol_comentario)

                            If l_obj_correo.f_bol_validarEnviodeCorreos Then
                                ' Unlike the main mail call, this mail result is kept and can stop
                                ' the warranty step.
                                l_str_retorno = l_obj_correo.f_str_enviarCorreoCambioEstado(l_obj_doc_documento_recepcionOT, p_eid, p_uid, p_int_idUsuario, p_dtt_correosAlternativos, p_strV_rutaReporte, p_strV_rutaAdjuntos, p_str_responderA)
                            End If
                        End If
                        If l_str_retorno = "" Then
                            ' The warranty applies when the parent is an OT whose state, as loaded
                            ' before the change above, is CER. The first activity item with
                            ' dias_garantia > 0 sets fechaGarantia_ff to Now plus those days, for
                            ' example 30 days gives today + 30.
                            If l_obj_doc_documento_recepcionOT.a_int_id_tipodocumento() = enu_tipoDocumento.ot Then
                                Dim l_dtt_doc_itemDocumento As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento =" & l_obj_doc_documento_recepcionOT.a_int_id, "", "", p_eid)
                                Dim l_obj_cat_catalagoItem As cat_catalogo
                                Dim l_obj_cat_catalago_actividad As cat_catalogo_actividad
                                Dim l_obj_estadoDocumento As doc_estadoTipoDocumento
                                Dim l_obj_doc_documento_ot_garantias As doc_documento_ot
                                For Each dr_doc_itemDocumento As DataRow In l_dtt_doc_itemDocumento.Rows

                                    l_obj_cat_catalagoItem = New cat_catalogo(dr_doc_itemDocumento("id_catalogo"), p_eid)
                                    If l_obj_cat_catalagoItem.a_int_id_tipoCatalogo = enu_cat_tipoCatalogo.actividad Then
                                        l_obj_cat_catalago_actividad = New cat_catalogo_actividad(l_obj_cat_catalagoItem.a_int_id, p_eid)
                                        l_obj_doc_documento_ot_garantias = New doc_documento_ot(l_obj_doc_documento_recepcionOT.a_int_id, p_eid)
                                        l_obj_estadoDocumento = New doc_estadoTipoDocumento(l_obj_doc_documento_recepcionOT.a_int_id_estadoTipoDocumento, p_eid)


                                        If l_obj_estadoDocumento.a_str_estadoTipoDocumento_codigo = "CER" Then

                                            If l_obj_cat_catalago_actividad.a_int_dias_garantia > 0 Then

                                                l_obj_doc_documento_ot_garantias.a_dat_fechaGarantia_ff = Now.AddDays(l_obj_cat_catalago_actividad.a_int_dias_garantia)
                                                l_obj_doc_documento_ot_garantias.f_strActualizar(Nothing)

                                                ' Only the first qualifying activity sets the
                                                ' warranty date; later activities are ignored.
                                                Exit For
                                            End If
                                        End If

                                    End If

                                Next

                            End If
                        End If
                    End If
                End If
            End If
        End If

        If l_str_retorno = "" And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.entrada And l_obj_estado.a_bol_afectaInventario Then
            ' Serial numbers are moved only for entry documents in an inventory-affecting state,
            ' and only after all earlier stages have succeeded.
            l_str_retorno = f_str_moverSerialesEntrada(p_obj_documento, p_int_idUsuario, p_eid)
        End If

        'Ejecucion del sp final
        If l_str_retorno = "" Then
            ' Any non-empty output from the final procedure is returned at once, skipping the OT
            ' warranty step below.
            l_str_SPFinal = f_str_ejecutarSPFinal(l_str_SPFinal, p_obj_documento, l_obj_estado, p_int_idUsuario, p_eid, p_uid)
            If l_str_SPFinal <> "" Then Return l_str_SPFinal
        End If


        If l_str_retorno = "" Then
            ' The same warranty rule is applied to the document itself when it is an OT. Here the
            ' state is read from a newly constructed doc_documento_ot, not from p_obj_documento.
            If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ot Then
                Dim l_dtt_doc_itemDocumento_solicitud = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento =" & p_obj_documento.a_int_id, "", "", p_eid)
                Dim l_obj_cat_catalagoItem As cat_catalogo
                Dim l_obj_cat_catalago_actividad As cat_catalogo_actividad
                Dim l_obj_estadoDocumento As doc_estadoTipoDocumento
                Dim l_obj_doc_documento_ot_garantias As doc_documento_ot
                For Each dr_doc_itemDocumento_solicitud As DataRow In l_dtt_doc_itemDocumento_solicitud.Rows
                    l_obj_cat_catalagoItem = New cat_catalogo(dr_doc_itemDocumento_solicitud("id_catalogo"), p_eid)
                    If l_obj_cat_catalagoItem.a_int_id_tipoCatalogo = enu_cat_tipoCatalogo.actividad Then
                        l_obj_cat_catalago_actividad = New cat_catalogo_actividad(l_obj_cat_catalagoItem.a_int_id, p_eid)
                        l_obj_doc_documento_ot_garantias = New doc_documento_ot(p_obj_documento.a_int_id, p_eid)
                        l_obj_estadoDocumento = New doc_estadoTipoDocumento(l_obj_doc_documento_ot_garantias.a_int_id_estadoTipoDocumento, p_eid)

                        If l_obj_estadoDocumento.a_str_estadoTipoDocumento_codigo = "CER" Then

                            If l_obj_cat_catalago_actividad.a_int_dias_garantia > 0 Then

                                l_obj_doc_documento_ot_garantias.a_dat_fechaGarantia_ff = Now.AddDays(l_obj_cat_catalago_actividad.a_int_dias_garantia)
                                l_obj_doc_documento_ot_garantias.f_strActualizar(Nothing)

                                Exit For
                            End If
                        End If

                    End If

                Next
            End If

        End If

        ' The sentinel is returned unchanged if it is still held at this point. Any other text, or
        ' an empty string meaning every stage completed, is returned below.
        If l_str_retorno = m_documentosContraFlujo Then
            Return m_documentosContraFlujo
        End If

        Return l_str_retorno
    End Function

End Class
