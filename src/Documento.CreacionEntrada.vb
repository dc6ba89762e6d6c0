' Builds and saves doc_documento_entrada records hung from a parent document, then runs the
' follow-up work after the save. Both public creators copy caller values into a new entity and
' replace its state with the subtype's initial state. They then check that the flow from the
' parent's subtype and state is configured and, for entradaTaller under a work order, that the
' order has an equipment, before calling f_strInsertar. Each returns "OK|id|prefix-number" or an
' error text. The second creator also saves contacts, registers an equipment traceability movement
' and calls f_str_accionesAlCrearDocumento for history, e-mail and the parent state change.
Option Strict Off
Option Explicit On
Imports capadatos.samm_datos
Partial Public Class Documento


    ''' <summary>
    ''' Creates the entry and hands the entity back through p_obj_entrada, so the caller can keep
    ''' working with it. It does not save contacts, traceability or creation actions. Integer ids
    ''' use -1 for "not given". Because Option Strict is Off, id_usuario_recibe is a string compared
    ''' numerically with -1, so it must hold numeric text.
    ''' </summary>
    Public Shared Function f_str_crearDocumentoEntradaRecibir(ByVal p_int_iddocPadre As String, ByVal documento_entrada As String, _
                                                       ByVal telefonoEntrega As String, ByVal direccionEntrega As String, _
                                                       ByVal asunto As String, ByVal observaciones As String, _
                                                       ByVal solicitante As String, _
                                                       ByVal id_usuario_recibe As String, _
                                                       ByVal id_tercero_transportador As Integer, _
                                                       ByVal id_sucursal As Integer, _
                                                       ByVal documento_codigo As String, ByVal documento_numero As String, _
                                                       ByVal subtotal As String, ByVal descuento As String, _
                                                       ByVal iva As String, ByVal total As String, _
                                                       ByVal costo As String, ByVal rentabilidad As String, _
                                                       ByVal trm As String, ByVal fecha_fh As String, ByVal fechaSugerida_fh As String, _
                                                       ByVal fechaCierre_ff As String, ByVal fechaLimite_fh As String, _
                                                       ByVal id_subTipoDocumento As Integer, ByVal id_tercero_cliente As Integer, ByVal id_documento As Integer, _
                                                       ByVal id_tercero_proveedor As Integer, ByVal id_prioridadDocumento As Integer, _
                                                       ByVal id_moneda As Integer, ByVal id_estadoTipoDocumento As Integer, ByVal id_motivoEstado As Integer, _
                                                       ByVal esPorAjuste As String, ByVal p_idEquipo As Integer, ByVal ids_contactos As String, _
                                                       ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByRef p_obj_entrada As doc_documento_entrada) As String


        ' Stays empty while every step succeeds; the first non-empty value decides the final error
        ' text.
        Dim r_Str_resultado As String
        Dim r_obj_documento_entrada As New doc_documento_entrada(p_int_idUsuario)
        Dim r_obj_documentoPadre As doc_documento
        r_Str_resultado = ""
        Dim r_obj_documentoOC As doc_documento_ordenCompra
        Dim l_dbl_subtotalPlaneadoOC, l_dbl_trmOC, ll_aux As Double
        Dim l_obj_monedaOC As gen_moneda
        ' When the currency is not 1, the amounts are rebuilt from the parent purchase order and
        ' the entry is stored in currency 1. Example: a planned subtotal of 100 and a rate of 4000
        ' give 400000, which replaces the caller's subtotal, total and costo alike. The trm
        ' argument and the descuento and iva amounts are left as passed.
        If id_moneda <> 1 Then
            ' p_int_iddocPadre is the purchase order id here, so this branch needs a non-empty
            ' parent id.
            r_obj_documentoOC = New doc_documento_ordenCompra(p_int_iddocPadre, -1)
            l_dbl_subtotalPlaneadoOC = r_obj_documentoOC.a_dbl_subtotalPlaneado
            l_obj_monedaOC = New gen_moneda(id_moneda, -1)
            l_dbl_trmOC = l_obj_monedaOC.a_dbl_cambio
            ll_aux = l_dbl_subtotalPlaneadoOC * l_dbl_trmOC
            subtotal = ll_aux.ToString
            ll_aux = l_dbl_subtotalPlaneadoOC * l_dbl_trmOC
            total = ll_aux.ToString
            ll_aux = l_dbl_subtotalPlaneadoOC * l_dbl_trmOC
            costo = ll_aux.ToString

            ' Set to 1 before the -1 check further down, so the converted entry is always saved in
            ' currency 1.
            id_moneda = 1
        End If

        r_obj_documento_entrada.a_str_documento_entrada = documento_entrada
        r_obj_documento_entrada.a_str_telefonoEntrega = telefonoEntrega
        r_obj_documento_entrada.a_str_direccionEntrega = direccionEntrega
        r_obj_documento_entrada.a_str_asunto = asunto
        r_obj_documento_entrada.a_str_observaciones = observaciones
        r_obj_documento_entrada.a_str_solicitante = solicitante
        If id_usuario_recibe <> -1 Then
            r_obj_documento_entrada.a_int_id_usuario_recibe = id_usuario_recibe
        End If
        If id_tercero_transportador <> -1 Then
            r_obj_documento_entrada.a_int_id_tercero_transportador = id_tercero_transportador
        End If
        If id_sucursal <> -1 Then
            r_obj_documento_entrada.a_int_id_sucursal = id_sucursal
        End If
        r_obj_documentoPadre = New doc_documento(p_int_idUsuario)
        r_obj_documento_entrada.a_str_documento_codigo = documento_codigo
        If documento_numero <> "" Then
            r_obj_documento_entrada.a_int_documento_numero = documento_numero
        End If
        ' The prefix is read from the subtype row even when id_subTipoDocumento is -1. It forms
        ' part of the "prefix-number" text in the OK result.
        r_obj_documento_entrada.a_str_prefijo = New doc_subtipoDocumento(id_subTipoDocumento, -1).a_str_prefijo
        ' Each empty amount becomes 0. A non-empty one goes through implicit string-to-Double
        ' conversion and so must be numeric text in the current culture.
        If subtotal <> "" Then
            r_obj_documento_entrada.a_dbl_subtotal = subtotal
        Else
            r_obj_documento_entrada.a_dbl_subtotal = 0
        End If
        If descuento <> "" Then
            r_obj_documento_entrada.a_dbl_descuento = descuento
        Else
            r_obj_documento_entrada.a_dbl_descuento = 0
        End If
        If iva <> "" Then
            r_obj_documento_entrada.a_dbl_iva = iva
        Else
            r_obj_documento_entrada.a_dbl_iva = 0
        End If
        If total <> "" Then
            r_obj_documento_entrada.a_dbl_total = total
        Else
            r_obj_documento_entrada.a_dbl_total = 0
        End If
        If costo <> "" Then
            r_obj_documento_entrada.a_dbl_costo = costo
        Else
            r_obj_documento_entrada.a_dbl_costo = 0
        End If
        If rentabilidad <> "" Then
            r_obj_documento_entrada.a_dbl_rentabilidad = rentabilidad
        Else
            r_obj_documento_entrada.a_dbl_rentabilidad = 0
        End If
        If trm <> "" Then
            r_obj_documento_entrada.a_dbl_trm = trm
        Else
            r_obj_documento_entrada.a_dbl_trm = 0
        End If
        If fecha_fh <> "" Then
            ' A document date later than the current moment is rejected. It returns at once,
            ' before p_obj_entrada is assigned, so the caller's reference keeps whatever it held
            ' before the call.
            If CDate(fecha_fh) <= Now Then
                r_obj_documento_entrada.a_dat_fecha_fh = fecha_fh
                r_Str_resultado = ""
            Else
                r_Str_resultado = "fechaInvalida"
                Return r_Str_resultado
            End If
        End If
        If fechaSugerida_fh <> "" Then
            r_obj_documento_entrada.a_dat_fechaSugerida_fh = fechaSugerida_fh
        End If
        If fechaCierre_ff <> "" Then
            r_obj_documento_entrada.a_dat_fechaCierre_ff = fechaCierre_ff
        End If
        If fechaLimite_fh <> "" Then
            r_obj_documento_entrada.a_dat_fechaLimite_fh = fechaLimite_fh
        End If
        If id_subTipoDocumento <> -1 Then
            r_obj_documento_entrada.a_int_id_subtipoDocumento = id_subTipoDocumento
        End If
        If id_tercero_cliente <> -1 Then
            r_obj_documento_entrada.a_int_id_tercero_cliente = id_tercero_cliente
        End If
        If id_documento <> -1 Then
            r_obj_documento_entrada.a_int_id_documento = id_documento
        End If
        If id_tercero_proveedor <> -1 Then
            r_obj_documento_entrada.a_int_id_tercero_proveedor = id_tercero_proveedor
        End If
        If id_prioridadDocumento <> -1 Then
            r_obj_documento_entrada.a_int_id_prioridadDocumento = id_prioridadDocumento
        End If
        ' After the conversion block above, this always stores 1 for any non-1 currency that came
        ' in.
        If id_moneda <> -1 Then
            r_obj_documento_entrada.a_int_id_moneda = id_moneda
        End If
        If id_estadoTipoDocumento <> -1 Then
            r_obj_documento_entrada.a_int_id_estadoTipoDocumento = id_estadoTipoDocumento
        End If
        If id_motivoEstado <> -1 Then
            r_obj_documento_entrada.a_int_id_motivoestado = id_motivoEstado
        End If
        r_obj_documento_entrada.a_bol_esPorAjuste = esPorAjuste
        ' A non-empty parent id overrides the id_documento argument, so the parent link wins over
        ' the plain document id.
        If p_int_iddocPadre <> "" Then
            r_obj_documento_entrada.a_int_id_documento = p_int_iddocPadre
        End If

        'se asigna el estado inicial del documento
        r_obj_documento_entrada.a_int_id_estadoTipoDocumento = f_int_estadoInicial(r_obj_documento_entrada.a_int_id_subtipoDocumento, p_str_eid)

        ' The parent is loaded from the id resolved above. Its subtype and state, together with
        ' the new subtype, select the flow configuration.
        Dim r_obj_doc_Padre As doc_documento = New doc_documento(r_obj_documento_entrada.a_int_id_documento, p_int_idUsuario) ' se tiene en cuenta si se debe o no replicar el item de la orden de trabajo (documento origen) 
        Dim r_enu_replicarItem As enu_replicarItems
        ' A result of sinConfiguracion means no flow from that parent subtype and state to this
        ' subtype exists. Nothing is inserted in that case and the error below is returned.
        r_enu_replicarItem = f_int_validaReplicarItemsEnFlujoDocumento(r_obj_doc_Padre.a_int_id_subtipoDocumento, r_obj_doc_Padre.a_int_id_estadoTipoDocumento, r_obj_documento_entrada.a_int_id_subtipoDocumento, p_str_eid)

        If r_enu_replicarItem <> enu_replicarItems.sinConfiguracion Then
            ' This check applies only when the new subtype is 14 and the parent is a work order,
            ' loaded as a doc_documento_ot. That parent must have an equipment (id_equipo not 0),
            ' or the insert is skipped.
            If r_obj_documento_entrada.a_int_id_subtipoDocumento = enu_subTipoDocumento.entradaTaller AndAlso r_obj_doc_Padre.a_int_id_tipodocumento = p_k_enu_tipoDocumento_ot Then
                If New doc_documento_ot(r_obj_documento_entrada.a_int_id_documento, -1).a_int_id_equipo = 0 Then
                    r_Str_resultado = "OTsinEquipo"
                End If
            End If
            ' Skips the insert when the work-order check set "OTsinEquipo". Otherwise the insert's
            ' own message, or empty on success, becomes the result.
            If r_Str_resultado = "" Then
                r_Str_resultado = r_obj_documento_entrada.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            End If
        Else
            r_Str_resultado = "errorFlujoDocumento"
        End If

        ' Every failure text, including "OTsinEquipo" and "errorFlujoDocumento", comes back
        ' prefixed. For example, "errorGuardar: OTsinEquipo".
        If r_Str_resultado <> "" Then
            r_Str_resultado = "errorGuardar: " + r_Str_resultado
        End If
        If r_Str_resultado = "" Then
            ' The id and number are read after the insert. For example, id 57, prefix ABC and
            ' number 12 give "OK|57|ABC-12".
            r_Str_resultado = "OK|" + r_obj_documento_entrada.a_int_id.ToString + "|" + r_obj_documento_entrada.a_str_prefijo + "-" + r_obj_documento_entrada.a_int_documento_numero.ToString
        End If
        ' Assigned on both success and insert failure, so callers must check the returned text
        ' before trusting the entity's id.
        p_obj_entrada = r_obj_documento_entrada
        Return r_Str_resultado
    End Function

    ''' <summary>
    ''' Works like the Receiving variant, but most ids arrive as strings and are compared with -1
    ''' and converted to Integer implicitly, so each must hold numeric text. The parent id is an
    ''' Integer, and the amounts are used as passed, without currency conversion. After a successful
    ''' insert it also saves contacts, records traceability and runs the creation actions.
    ''' </summary>
    Public Shared Function f_str_crearDocumentoEntrada(ByVal p_int_iddocPadre As Integer, ByVal documento_entrada As String, _
                                           ByVal telefonoEntrega As String, ByVal direccionEntrega As String, _
                                           ByVal asunto As String, ByVal observaciones As String, _
                                           ByVal solicitante As String, _
                                           ByVal id_usuario_recibe As String, _
                                           ByVal id_tercero_transportador As String, _
                                           ByVal id_sucursal As String, _
                                           ByVal documento_codigo As String, ByVal documento_numero As String, _
                                           ByVal subtotal As String, ByVal descuento As String, _
                                           ByVal iva As String, ByVal total As String, _
                                           ByVal costo As String, ByVal rentabilidad As String, _
                                           ByVal trm As String, ByVal fecha_fh As String, ByVal fechaSugerida_fh As String, _
                                           ByVal fechaCierre_ff As String, ByVal fechaLimite_fh As String, _
                                          ByVal id_subTipoDocumento As String, ByVal id_tercero_cliente As String, ByVal id_documento As String, _
                                           ByVal id_tercero_proveedor As String, ByVal id_prioridadDocumento As String, _
                                           ByVal id_moneda As String, ByVal id_estadoTipoDocumento As String, ByVal id_motivoEstado As String, _
                                           ByVal esPorAjuste As String, ByVal p_idEquipo As Integer, ByVal ids_contactos As String, _
                                           ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim r_Str_resultado As String
        Dim r_obj_documento_entrada As New doc_documento_entrada(p_int_idUsuario)
        Dim r_obj_documentoPadre As doc_documento
        r_Str_resultado = ""

        r_obj_documento_entrada.a_str_documento_entrada = documento_entrada
        r_obj_documento_entrada.a_str_telefonoEntrega = telefonoEntrega
        r_obj_documento_entrada.a_str_direccionEntrega = direccionEntrega
        r_obj_documento_entrada.a_str_asunto = asunto
        r_obj_documento_entrada.a_str_observaciones = observaciones
        r_obj_documento_entrada.a_str_solicitante = solicitante
        If id_usuario_recibe <> -1 Then
            r_obj_documento_entrada.a_int_id_usuario_recibe = id_usuario_recibe
        End If
        If id_tercero_transportador <> -1 Then
            r_obj_documento_entrada.a_int_id_tercero_transportador = id_tercero_transportador
        End If
        If id_sucursal <> -1 Then
            r_obj_documento_entrada.a_int_id_sucursal = id_sucursal
        End If
        r_obj_documentoPadre = New doc_documento(p_int_idUsuario)
        r_obj_documento_entrada.a_str_documento_codigo = documento_codigo
        ' documento_numero is converted to Integer implicitly, so a non-empty value must be a
        ' whole number.
        If documento_numero <> "" Then
            r_obj_documento_entrada.a_int_documento_numero = documento_numero
        End If
        r_obj_documento_entrada.a_str_prefijo = New doc_subtipoDocumento(id_subTipoDocumento, -1).a_str_prefijo
        If subtotal <> "" Then
            r_obj_documento_entrada.a_dbl_subtotal = subtotal
        Else
            r_obj_documento_entrada.a_dbl_subtotal = 0
        End If
        If descuento <> "" Then
            r_obj_documento_entrada.a_dbl_descuento = descuento
        Else
            r_obj_documento_entrada.a_dbl_descuento = 0
        End If
        If iva <> "" Then
            r_obj_documento_entrada.a_dbl_iva = iva
        Else
            r_obj_documento_entrada.a_dbl_iva = 0
        End If
        If total <> "" Then
            r_obj_documento_entrada.a_dbl_total = total
        Else
            r_obj_documento_entrada.a_dbl_total = 0
        End If
        If costo <> "" Then
            r_obj_documento_entrada.a_dbl_costo = costo
        Else
            r_obj_documento_entrada.a_dbl_costo = 0
        End If
        If rentabilidad <> "" Then
            r_obj_documento_entrada.a_dbl_rentabilidad = rentabilidad
        Else
            r_obj_documento_entrada.a_dbl_rentabilidad = 0
        End If
        If trm <> "" Then
            r_obj_documento_entrada.a_dbl_trm = trm
        Else
            r_obj_documento_entrada.a_dbl_trm = 0
        End If
        If fecha_fh <> "" Then
            ' A future document date returns "fechaInvalida" without the "errorGuardar: " prefix
            ' and before anything is saved.
            If CDate(fecha_fh) <= Now Then
                r_obj_documento_entrada.a_dat_fecha_fh = fecha_fh
                r_Str_resultado = ""
            Else
                r_Str_resultado = "fechaInvalida"
                Return r_Str_resultado
            End If
        End If
        If fechaSugerida_fh <> "" Then
            r_obj_documento_entrada.a_dat_fechaSugerida_fh = fechaSugerida_fh
        End If
        If fechaCierre_ff <> "" Then
            r_obj_documento_entrada.a_dat_fechaCierre_ff = fechaCierre_ff
        End If
        If fechaLimite_fh <> "" Then
            r_obj_documento_entrada.a_dat_fechaLimite_fh = fechaLimite_fh
        End If
        If id_subTipoDocumento <> -1 Then
            r_obj_documento_entrada.a_int_id_subtipoDocumento = id_subTipoDocumento
        End If
        If id_tercero_cliente <> -1 Then
            r_obj_documento_entrada.a_int_id_tercero_cliente = id_tercero_cliente
        End If
        If id_documento <> -1 Then
            r_obj_documento_entrada.a_int_id_documento = id_documento
        End If
        If id_tercero_proveedor <> -1 Then
            r_obj_documento_entrada.a_int_id_tercero_proveedor = id_tercero_proveedor
        End If
        If id_prioridadDocumento <> -1 Then
            r_obj_documento_entrada.a_int_id_prioridadDocumento = id_prioridadDocumento
        End If
        If id_moneda <> -1 Then
            r_obj_documento_entrada.a_int_id_moneda = id_moneda
        End If
        If id_estadoTipoDocumento <> -1 Then
            r_obj_documento_entrada.a_int_id_estadoTipoDocumento = id_estadoTipoDocumento
        End If
        If id_motivoEstado <> -1 Then
            r_obj_documento_entrada.a_int_id_motivoestado = id_motivoEstado
        End If
        r_obj_documento_entrada.a_bol_esPorAjuste = esPorAjuste
        ' Only a positive parent id overrides id_documento, so 0 or a negative value keeps the
        ' id_documento argument.
        If p_int_iddocPadre > 0 Then
            r_obj_documento_entrada.a_int_id_documento = p_int_iddocPadre
        End If

        'se asigna el estado inicial del documento
        r_obj_documento_entrada.a_int_id_estadoTipoDocumento = f_int_estadoInicial(r_obj_documento_entrada.a_int_id_subtipoDocumento, p_str_eid)

        ' The parent decides both the flow check and, for entradaTaller, which work order must
        ' carry an equipment.
        Dim r_obj_doc_Padre As doc_documento = New doc_documento(r_obj_documento_entrada.a_int_id_documento, p_int_idUsuario) ' se tiene en cuenta si se debe o no replicar el item de la orden de trabajo (documento origen) 
        Dim r_enu_replicarItem As enu_replicarItems
        r_enu_replicarItem = f_int_validaReplicarItemsEnFlujoDocumento(r_obj_doc_Padre.a_int_id_subtipoDocumento, r_obj_doc_Padre.a_int_id_estadoTipoDocumento, r_obj_documento_entrada.a_int_id_subtipoDocumento, p_str_eid)

        If r_enu_replicarItem <> enu_replicarItems.sinConfiguracion Then
            If r_obj_documento_entrada.a_int_id_subtipoDocumento = enu_subTipoDocumento.entradaTaller AndAlso r_obj_doc_Padre.a_int_id_tipodocumento = p_k_enu_tipoDocumento_ot Then
                If New doc_documento_ot(r_obj_documento_entrada.a_int_id_documento, -1).a_int_id_equipo = 0 Then
                    r_Str_resultado = "OTsinEquipo"
                End If
            End If
            If r_Str_resultado = "" Then
                r_Str_resultado = r_obj_documento_entrada.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            End If
        Else
            r_Str_resultado = "errorFlujoDocumento"
        End If

        'despues de guardar se guarda tambien las relaciones de los contactos
        If r_Str_resultado = "" And ids_contactos <> "" Then
            ' ids_contactos is a list that Miscelanea.f_intV_crearLista turns into ids. The links
            ' are written against the id just assigned by the insert, so this must run after
            ' f_strInsertar.
            r_Str_resultado = New doc_documento_contacto(p_int_idUsuario).f_str_actualizarXdocumento(Miscelanea.f_intV_crearLista(ids_contactos), r_obj_documento_entrada.a_int_id, p_str_eid, p_str_uid)
        End If
        ' Only insert and contact errors get the "errorGuardar: " prefix. Errors from traceability
        ' or the creation actions below are returned as they come.
        If r_Str_resultado <> "" Then
            r_Str_resultado = "errorGuardar: " + r_Str_resultado
        Else
            ' The traceability movement is recorded only for entradaTaller entries. It passes
            ' p_int_iddocPadre as the work order whose equipment is used.
            If r_obj_documento_entrada.a_int_id_subtipoDocumento = enu_subTipoDocumento.entradaTaller Then
                r_Str_resultado = f_str_generarTrazabilidadDocumentoEntrada(p_int_iddocPadre, r_obj_documento_entrada.a_int_id, p_idEquipo, p_int_idUsuario, p_str_eid, p_str_uid)
            End If
            ' The creation actions run only when the traceability step, if any, returned empty.
            If r_Str_resultado = "" Then r_Str_resultado = f_str_accionesAlCrearDocumento(r_obj_documento_entrada.a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
        End If

        If r_Str_resultado = "" Then
            ' Reached only when insert, contacts, traceability and creation actions all returned
            ' empty.
            r_Str_resultado = "OK|" + r_obj_documento_entrada.a_int_id.ToString + "|" + r_obj_documento_entrada.a_str_prefijo + "-" + r_obj_documento_entrada.a_int_documento_numero.ToString
        End If

        Return r_Str_resultado
    End Function

    ''' <summary>
    ''' Runs after an insert. It reloads the document from storage, writes a history entry for its
    ''' current state, sends the state-change e-mail if sending is enabled, and finally changes the
    ''' parent's state and replicates items. Each step runs only while the previous ones returned
    ''' empty, and the first non-empty message is returned.
    ''' </summary>
    Private Shared Function f_str_accionesAlCrearDocumento(ByVal p_int_idDocumento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim r_Str_resultado As String
        Dim l_str_observacion As String = ""
        Dim l_obj_documento As doc_documento

        r_Str_resultado = ""
        l_str_observacion = ""

        ' Reloaded by id so that the state and parent link are the values actually stored by the
        ' insert.
        l_obj_documento = New doc_documento(p_int_idDocumento, p_int_idUsuario)

        If r_Str_resultado = "" Then
            ' envío de correo con el estado actual del documento
            r_Str_resultado = New Documento().f_str_agregarHistorico(l_obj_documento, l_obj_documento.a_int_id_estadoTipoDocumento, p_str_eid, p_str_uid, p_int_idUsuario, "")

            If r_Str_resultado = "" Then
                Dim l_obj_correo As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
                ' When e-mail sending is not enabled for this environment, the e-mail is skipped
                ' and the result stays empty, so the parent step still runs.
                If l_obj_correo.f_bol_validarEnviodeCorreos Then
                    r_Str_resultado = l_obj_correo.f_str_enviarCorreoCambioEstado(l_obj_documento, l_str_observacion, p_str_uid, p_int_idUsuario, Nothing, Nothing, Nothing, "")
                End If

                ' Runs only when the document has a parent (id above 0). p_str_eid is passed for
                ' three parameters of that call.
                If l_obj_documento.a_int_id_documento > 0 And r_Str_resultado = "" Then r_Str_resultado = f_str_cambiarEstadoDocumentoyReplicarItems(l_obj_documento, p_str_eid, p_str_eid, p_str_eid, p_str_uid, p_int_idUsuario)
            End If
        End If

        Return r_Str_resultado
    End Function

    ''' <summary>
    ''' Entry point for creation actions when a document was made by copying another one. When
    ''' p_int_idRegistroDuplicar is positive, intermediate records are first copied from the source
    ''' document to the new one. If both share a subtype, the attributes are replicated as well.
    ''' With 0 or a negative source id it goes straight to the creation actions.
    ''' </summary>
    Public Shared Function f_str_accionesAlCrearDocumento1(ByVal p_int_idDocumento As Integer, ByVal p_int_idRegistroDuplicar As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim r_Str_resultado As String
        Dim l_obj_documento As doc_documento
        Dim l_enu_tipo As enu_tipoDocumento
        Dim l_obj_documentoNuevo As doc_documento
        Dim l_obj_documentoRegDuplicar As doc_documento

        'Se duplican los registros en las interpretaciones de estados
        r_Str_resultado = ""
        ' Loaded with user -1 only to read its document type, which names the intermediate-table
        ' key below.
        l_obj_documento = New doc_documento(p_int_idDocumento, -1)
        If p_int_idRegistroDuplicar > 0 Then
            l_enu_tipo = l_obj_documento.a_int_id_tipodocumento()
            ' The key is "doc_documento." followed by the enum member's name from ToString, not
            ' its number. The source id is copied onto p_int_idDocumento.
            r_Str_resultado = Aplicacion.f_str_duplicarRegistroEnIntermedias("doc_documento." & l_enu_tipo.ToString, p_int_idRegistroDuplicar, p_int_idDocumento, p_int_idUsuario, p_str_eid, p_str_uid)

            If p_int_idRegistroDuplicar > 0 And r_Str_resultado = "" Then
                l_obj_documentoNuevo = New doc_documento(p_int_idDocumento, p_int_idUsuario)
                l_obj_documentoRegDuplicar = New doc_documento(p_int_idRegistroDuplicar, p_int_idUsuario)
                ' Attributes are replicated only between documents of the same subtype. For
                ' different subtypes only the intermediate records are copied.
                If l_obj_documentoRegDuplicar.a_int_id_subtipoDocumento = l_obj_documentoNuevo.a_int_id_subtipoDocumento Then
                    r_Str_resultado = Documento.f_str_replicarAtributos(l_obj_documentoNuevo, l_obj_documentoRegDuplicar, p_str_uid, p_str_eid, p_int_idUsuario)
                End If
            End If
        End If
        ' The creation actions run only when duplication succeeded, and this call's result is the value returned.
        If r_Str_resultado <> "" Then Return r_Str_resultado
        Return f_str_accionesAlCrearDocumento(p_int_idDocumento, p_int_idUsuario, p_str_eid, p_str_uid)
    End Function

    ''' <summary>
    ''' Builds an equ_trazabilidad row for the new entry and passes it, together with the equipment,
    ''' to Equipo.f_str_regMovimiento. Its return text is this function's result. The equipment is
    ''' the work order's, unless p_idEquipo is positive, in which case that equipment replaces it.
    ''' </summary>
    Private Shared Function f_str_generarTrazabilidadDocumentoEntrada(ByVal p_int_idOT As Integer, ByVal p_int_idDocentrada As Integer, ByVal p_idEquipo As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim r_str_resultado As String = ""
        Dim lg_int_idEquipo As Integer = 0
        Dim lg_obj_trazabilidad As New equ_trazabilidad(p_int_idUsuario)
        Dim lg_obj_doc_Ot As doc_documento_ot = New doc_documento_ot(p_int_idOT, -1)
        Dim LG_obj_equipo As equ_equipo = New equ_equipo(lg_obj_doc_Ot.a_int_id_equipo, p_int_idUsuario)
        ' Loaded only for the name of subtype 14, which becomes the trazabilidad text.
        Dim l_obj_subtipoDocumento As New doc_subtipoDocumento(14, p_int_idUsuario)

        If p_idEquipo > 0 Then
            lg_int_idEquipo = p_idEquipo
            LG_obj_equipo = New equ_equipo(lg_int_idEquipo, p_int_idUsuario)
        End If

        With lg_obj_trazabilidad
            .a_bol_esSoporte = False
            ' The movement reuses the equipment's last reading date and current horometer, so no
            ' new reading is taken here.
            .a_dat_fecha_ff = LG_obj_equipo.a_dat_ultimaLectura_fh
            .a_dbl_horometro = LG_obj_equipo.a_dbl_horometroActual
            .a_int_id_equipo = LG_obj_equipo.a_int_id
            .a_int_id_sucursal = LG_obj_equipo.a_int_id_sucursal
            .a_int_id_tercero = LG_obj_equipo.a_int_id_tercero
            .a_str_trazabilidad = l_obj_subtipoDocumento.a_str_subtipoDocumento
            ' Ties the movement to the entry just created, not to the work order.
            .a_int_id_documento = p_int_idDocentrada
        End With

        Return Equipo.f_str_regMovimiento(lg_obj_trazabilidad, LG_obj_equipo, p_str_uid, p_str_eid)

    End Function

    ''' <summary>
    ''' Answers whether a flow exists from the origin subtype in the given origin state to any
    ''' subtype in a comma-separated destination list. Tokens are trimmed and only the ones that
    ''' parse as integers are kept. For example, " 3, x,14" becomes "3,14". A Nothing, empty or
    ''' all-invalid list returns False without querying.
    ''' </summary>
    Public Function f_bol_puedeCreardocumento(ByVal p_int_subtipoOrigen As Integer, ByVal p_str_subtipoDestino As String, ByVal p_int_estadoorigen As Integer) As Boolean
        Dim r_dtt_tabla As DataTable
        Dim l_lst_destinos As New List(Of String)
        Dim l_int_destino As Integer

        For Each l_str_destino As String In If(p_str_subtipoDestino, "").Split(","c)
            If Integer.TryParse(l_str_destino.Trim, l_int_destino) Then l_lst_destinos.Add(CStr(l_int_destino))
        Next
        If l_lst_destinos.Count = 0 Then Return False

        ' The filter is built from integers only: the parsed destinations and the two Integer
        ' parameters. It returns True as soon as at least one flow row matches.
        r_dtt_tabla = doc_flujoDocumento.f_dttdoc_flujoDocumentos("id_subtipodocumento_origen=" & p_int_subtipoOrigen & " and  id_subtipodocumento_destino in(" & String.Join(",", l_lst_destinos) & ") and id_estadotipodocumento_origen= " & p_int_estadoorigen, "", "", "")
        If r_dtt_tabla.Rows.Count > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the doc_subtipoDocumento rows for one document type. The &amp; concatenation writes
    ''' the enum's underlying number into the filter, unlike the ToString name used for the
    ''' duplication key.
    ''' </summary>
    Public Function f_dtt_obtenerSubtipodocumento(ByVal p_enu_tipo As enu_tipoDocumento) As DataTable
        Dim l_dtt_tabla As DataTable
        l_dtt_tabla = doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id_tipodocumento=" & p_enu_tipo, "", "", "")
        Return l_dtt_tabla
    End Function

End Class
