' Creates three kinds of document: a quote from form values, a goods entry from a purchase order,
' and a service request on the support site. The quote builder turns form strings into fields. An
' empty string becomes 0 or keeps the default, and -1 keeps the constructor default. It then
' rejects future dates, takes the version from the parent, checks the document flow, inserts the
' quote, and follows up with traceability, contacts and creation actions. Each builder passes its
' outcome back as a string. Most steps return an empty string on success, and later steps run only
' while that string stays empty.
Imports System.Data
Imports System.Data.Common
Imports capadatos.samm_datos
Imports sellario.Miscelanea.enu_conMensajeSAMM
Imports capadatos.cap_datos.cap_DatosUtiles.enu_conversionStr
Imports sellario.Documento.enu_accionSobreDocumento

Partial Public Class Documento

    ''' <summary>
    ''' Parameters arrive as strings and are turned into numbers, dates and booleans by VB's
    ''' implicit conversion when assigned to typed properties. The result is "OK|id|number" on
    ''' success, "fechaInvalida" for a future date, or an error prefixed with "errorGuardar: ". The
    ''' result is returned early, before anything is saved, only for the date check.
    ''' </summary>
    Public Shared Function f_str_crearDocumentoCotizacion(ByVal p_int_iddocPadre As Integer, ByVal documento_cotizacion As String, ByVal version As String, ByVal validez As String, ByVal contacto As String, ByVal cargo As String, ByVal email As String, ByVal encabezado As String, ByVal condiciones As String, ByVal notas As String, ByVal esAIU As String, ByVal porcentajeA As String, ByVal porcentajeI As String, ByVal porcentajeU As String, ByVal valorA As String, ByVal valorI As String, ByVal valorU As String, ByVal id_sucursal As String, ByVal id_equipo As String, ByVal id_usuario_asesor As String, ByVal documento_codigo As String, ByVal documento_numero As String, ByVal prefijo As String, ByVal subtotal As String, ByVal descuento As String, ByVal iva As String, ByVal total As String, ByVal trm As String, ByVal fecha_fh As String, ByVal fechaSugerida_fh As String, ByVal fechaCierre_ff As String, ByVal fechaLimite_fh As String, ByVal id_subTipoDocumento As String, ByVal id_tercero_cliente As String, ByVal id_documento As String, ByVal id_tercero_proveedor As String, ByVal id_prioridadDocumento As String, ByVal id_moneda As String, ByVal id_estadoTipoDocumento As String, ByVal id_motivoEstado As String, ByVal ids_contactos As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String)
        Dim v_obj_doc_documento_cotizacion As New doc_documento_cotizacion(p_int_idUsuario)
        ' Read before any field is assigned, so this is the equipment a fresh object starts with; the
        ' check after saving uses it to see whether equipment was set from the form.
        Dim v_int_id_equipoAnterior As Integer = v_obj_doc_documento_cotizacion.a_int_id_equipo
        Dim v_str_resultado As String = ""
        Dim v_enu_replicarItems As enu_replicarItems
        v_obj_doc_documento_cotizacion.a_str_documento_cotizacion = documento_cotizacion
        ' This version can be replaced further down, once the parent's subtype is known.
        If version <> "" Then v_obj_doc_documento_cotizacion.a_int_version = version
        If validez <> "" Then
            v_obj_doc_documento_cotizacion.a_int_validez = validez
        Else
            v_obj_doc_documento_cotizacion.a_int_validez = 0
        End If
        v_obj_doc_documento_cotizacion.a_str_contacto = contacto
        v_obj_doc_documento_cotizacion.a_str_cargo = cargo
        v_obj_doc_documento_cotizacion.a_str_email = email
        v_obj_doc_documento_cotizacion.a_str_encabezado = encabezado
        v_obj_doc_documento_cotizacion.a_str_condiciones = condiciones
        v_obj_doc_documento_cotizacion.a_str_notas = notas
        ' In VB, comparing a string with Nothing treats Nothing as "", so both an empty and a
        ' missing value keep the object's default.
        If esAIU <> Nothing Then
            v_obj_doc_documento_cotizacion.a_bol_esAIU = esAIU
        End If
        If porcentajeA <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_procentajeA = porcentajeA
        Else
            v_obj_doc_documento_cotizacion.a_dbl_procentajeA = 0
        End If
        If porcentajeI <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_procentajeI = porcentajeI
        Else
            v_obj_doc_documento_cotizacion.a_dbl_procentajeI = 0
        End If
        If porcentajeU <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_procentajeU = porcentajeU
        Else
            v_obj_doc_documento_cotizacion.a_dbl_procentajeU = 0
        End If

        If valorA <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_valorA = valorA
        Else
            v_obj_doc_documento_cotizacion.a_dbl_valorA = 0
        End If
        If valorI <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_valorI = valorI
        Else
            v_obj_doc_documento_cotizacion.a_dbl_valorI = 0
        End If
        If valorU <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_valorU = valorU
        Else
            v_obj_doc_documento_cotizacion.a_dbl_valorU = 0
        End If

        ' -1 marks an id the form did not pick, leaving whatever the new object already holds.
        If id_sucursal <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_sucursal = id_sucursal
        End If
        If id_equipo <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_equipo = id_equipo
        End If
        If id_usuario_asesor <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_usuario_asesor = id_usuario_asesor
        End If

        Dim v_obj_doc_documento As New doc_documento(p_int_idUsuario)
        v_obj_doc_documento_cotizacion.a_str_documento_codigo = documento_codigo
        If documento_numero <> "" Then v_obj_doc_documento_cotizacion.a_int_documento_numero = documento_numero

        ' The prefix is read from the subtype record loaded by id_subTipoDocumento, not from the
        ' form's prefix value.
        v_obj_doc_documento_cotizacion.a_str_prefijo = New doc_subtipoDocumento(CInt(id_subTipoDocumento), -1).a_str_prefijo


        If subtotal <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_subtotal = subtotal
        Else
            v_obj_doc_documento_cotizacion.a_dbl_subtotal = 0
        End If
        If descuento <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_descuento = descuento
        Else
            v_obj_doc_documento_cotizacion.a_dbl_descuento = 0
        End If
        If iva <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_iva = iva
        Else
            v_obj_doc_documento_cotizacion.a_dbl_iva = 0
        End If
        If total <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_total = total
        Else
            v_obj_doc_documento_cotizacion.a_dbl_total = 0
        End If
        If trm <> "" Then
            v_obj_doc_documento_cotizacion.a_dbl_trm = trm
        Else
            v_obj_doc_documento_cotizacion.a_dbl_trm = 0
        End If
        ' A date later than the current moment is refused. For example, tomorrow's date returns
        ' "fechaInvalida" and nothing is inserted.
        If fecha_fh <> "" Then
            If CDate(fecha_fh) <= Now Then
                v_obj_doc_documento_cotizacion.a_dat_fecha_fh = fecha_fh
                v_str_resultado = ""
            Else
                v_str_resultado = "fechaInvalida"
                Return v_str_resultado
            End If
        End If
        If fechaSugerida_fh <> "" Then v_obj_doc_documento_cotizacion.a_dat_fechaSugerida_fh = fechaSugerida_fh
        If fechaCierre_ff <> "" Then v_obj_doc_documento_cotizacion.a_dat_fechaCierre_ff = fechaCierre_ff
        If fechaLimite_fh <> "" Then v_obj_doc_documento_cotizacion.a_dat_fechaLimite_fh = fechaLimite_fh

        If id_subTipoDocumento <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_subtipoDocumento = id_subTipoDocumento
        End If
        If id_tercero_cliente <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_tercero_cliente = id_tercero_cliente
        End If
        If id_documento <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_documento = id_documento
        End If
        If id_tercero_proveedor <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_tercero_proveedor = id_tercero_proveedor
        End If
        If id_prioridadDocumento <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_prioridadDocumento = id_prioridadDocumento
        End If
        If id_moneda <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_moneda = id_moneda
        End If
        If id_estadoTipoDocumento <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_estadoTipoDocumento = id_estadoTipoDocumento
        End If
        If id_motivoEstado <> -1 Then
            v_obj_doc_documento_cotizacion.a_int_id_motivoestado = id_motivoEstado
        End If

        ' A positive parent id overrides any id_documento that came from the form, so the new
        ' quote hangs from the given parent.
        If p_int_iddocPadre > 0 Then v_obj_doc_documento_cotizacion.a_int_id_documento = p_int_iddocPadre

        ' The state is always replaced by the subtype's initial state, so the
        ' id_estadoTipoDocumento set above never reaches the insert.
        v_obj_doc_documento_cotizacion.a_int_id_estadoTipoDocumento = f_int_estadoInicial(v_obj_doc_documento_cotizacion.a_int_id_subtipoDocumento, p_str_eid)

        ' The parent is loaded from the final id_documento so that its subtype and state can drive
        ' the version and flow checks below.
        Dim v_obj_doc_documento_doc_padre As New doc_documento(v_obj_doc_documento_cotizacion.a_int_id_documento, p_int_idUsuario)

        ' A parent with the same subtype makes this a new version of that quote, so the caller's
        ' version is kept. A different subtype starts the numbering again. Example: parent subtype
        ' 5, new subtype 5, version "3" gives 3; new subtype 7 gives 1.
        If v_obj_doc_documento_doc_padre.a_int_id_subtipoDocumento = v_obj_doc_documento_cotizacion.a_int_id_subtipoDocumento Then
            If version <> "" Then v_obj_doc_documento_cotizacion.a_int_version = version
        Else
            v_obj_doc_documento_cotizacion.a_int_version = 1
        End If

        ' Asks the flow configuration how items move from the parent's subtype in its current
        ' state into this subtype. Only the "no configuration" answer matters here.
        v_enu_replicarItems = f_int_validaReplicarItemsEnFlujoDocumento(v_obj_doc_documento_doc_padre.a_int_id_subtipoDocumento, v_obj_doc_documento_doc_padre.a_int_id_estadoTipoDocumento, v_obj_doc_documento_cotizacion.a_int_id_subtipoDocumento, p_str_eid)

        ' Without a configured flow between the two subtypes nothing is inserted.
        ' "errorFlujoDocumento" later becomes "errorGuardar: errorFlujoDocumento".
        If v_enu_replicarItems <> enu_replicarItems.sinConfiguracion Then

            ' An empty result means the insert succeeded. The steps after it read a_int_id, so
            ' they need this call to have run first.
            v_str_resultado = v_obj_doc_documento_cotizacion.f_strInsertar(p_str_uid, p_str_eid, Nothing)
        Else
            v_str_resultado = "errorFlujoDocumento"
        End If


        'aca se actualiza la trazabilidad si el docuemnto cambio de equipo
        If v_int_id_equipoAnterior <> v_obj_doc_documento_cotizacion.a_int_id_equipo And v_str_resultado = "" Then
            ' Replacing the result means a traceability failure stops the contact step and gets
            ' the error prefix below.
            v_str_resultado = Equipo.f_str_actualizarTrazabilidadDocumento(v_obj_doc_documento_cotizacion.a_int_id, v_obj_doc_documento_cotizacion.a_int_id_equipo, v_obj_doc_documento_cotizacion.a_int_id_sucursal, p_str_eid, p_str_uid, p_int_idUsuario)
        End If
        If v_str_resultado = "" And ids_contactos <> "" Then
            ' The comma-style id string is turned into an integer list and passed with the new
            ' document id, so the contacts are linked only after the quote exists.
            v_str_resultado = (New doc_documento_contacto(p_int_idUsuario)).f_str_actualizarXdocumento(Miscelanea.f_intV_crearLista(ids_contactos), v_obj_doc_documento_cotizacion.a_int_id, p_str_eid, p_str_uid)
        End If
        If v_str_resultado <> "" Then
            ' The prefix lets the caller tell save failures apart from the "fechaInvalida" answer
            ' returned earlier.
            v_str_resultado = "errorGuardar: " & v_str_resultado
        Else
            ' Creation actions run only when the insert, traceability and contacts all returned
            ' empty.
            v_str_resultado = f_str_accionesAlCrearDocumento(v_obj_doc_documento_cotizacion.a_int_id, p_int_idUsuario, p_str_eid, p_str_uid)
            If v_str_resultado = "" And p_int_iddocPadre > 0 Then
                Dim documentoPadre As New doc_documento(p_int_iddocPadre, -1)
                'verifica q el documento padre solo genere una cotizacion del mismo subtipo
                If documentoPadre.a_int_id_tipodocumento() = enu_tipoDocumento.cotizacion Then
                    If documentoPadre.a_int_id_subtipoDocumento = v_obj_doc_documento_cotizacion.a_int_id_subtipoDocumento Then
                        ' The quote is reloaded by its new id so the update works on the stored
                        ' row. The form's number is then applied again. Relinking to the parent's
                        ' own parent makes a revision sit beside the previous quote instead of
                        ' under it. Example: quote A under P is revised into B; B starts linked to
                        ' A and ends linked to P.
                        v_obj_doc_documento_cotizacion = New doc_documento_cotizacion(v_obj_doc_documento_cotizacion.a_int_id, p_int_idUsuario)
                        If documento_numero <> "" Then v_obj_doc_documento_cotizacion.a_int_documento_numero = documento_numero
                        v_obj_doc_documento_cotizacion.a_int_id_documento = documentoPadre.a_int_id_documento
                        v_str_resultado = v_obj_doc_documento_cotizacion.f_strActualizar(Nothing)
                    End If
                End If
            End If
        End If

        If v_str_resultado = "" Then
            ' The success string joins id and number, for example "OK|152|37".
            v_str_resultado = "OK|" & v_obj_doc_documento_cotizacion.a_int_id & "|" & v_obj_doc_documento_cotizacion.a_int_documento_numero
        End If

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Builds an entry document of subtype p_int_tipoEntrada from a purchase order, copying its
    ''' delivery data, parties, dates and currency. The entry object is passed by reference to the
    ''' builder. The result is empty on success, otherwise the builder's response.
    ''' </summary>
    Public Shared Function f_str_crearEntrada(ByVal p_int_idOC As Integer, ByVal p_int_tipoEntrada As Integer, ByVal p_str_observaciones As String, ByRef p_obj_entrada As doc_documento_entrada, ByVal p_str_codigo As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_resultado As String = ""
        Dim v_obj_doc_OC As New doc_documento_ordenCompra(p_int_idOC, -1)
        Dim v_str_respuesta As String
        Dim v_obj_doc_subtipoDocumento As New doc_subtipoDocumento(p_int_tipoEntrada, -1)
        Dim v_obj_doc_prioridadDocumento As New doc_prioridadDocumento(v_obj_doc_OC.a_int_id_prioridadDocumento, p_int_idUsuario)
        Dim v_int_estadoTipoDocumento As Integer

        ' The order's priority is matched by code among priorities of document type 6, so an entry
        ' gets the same-named priority of its own type. Single quotes in the code are doubled for
        ' the filter.
        Dim dttprioridadDocumento As DataTable = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & Replace(v_obj_doc_prioridadDocumento.a_str_prioridadDocumento_codigo, "'", "''") & "' and id_tipoDocumento=" & 6, "", "id", p_str_eid)
        Dim v_str_fechaLimite As String = ""
        Dim v_int_idprioridadD As Integer = 0
        ' With no matching priority, id 0 and an empty deadline are passed on.
        If dttprioridadDocumento.Rows.Count > 0 Then
            v_int_idprioridadD = dttprioridadDocumento.Rows(0)("id")
            ' Concatenating "" turns the computed deadline into the string the builder expects.
            v_str_fechaLimite = f_dat_fechaLimite(v_int_idprioridadD, Now(), p_int_idUsuario) & ""
        End If

        ' The entry starts in the initial state configured for its subtype, not the order's state.
        v_int_estadoTipoDocumento = f_int_estadoInicial(p_int_tipoEntrada, p_str_eid)

        ' The subtype's consecutive is passed as the document number and the current moment as the
        ' document date. The purchase order id is used both as parent and as the order reference.
        v_str_respuesta = f_str_crearDocumentoEntradaRecibir(p_int_idOC, v_obj_doc_OC.a_str_documento_ordenCompra, v_obj_doc_OC.a_str_telefonoEntrega, v_obj_doc_OC.a_str_direccionEntrega, v_obj_doc_OC.a_str_asunto, p_str_observaciones, v_obj_doc_OC.a_str_solicitante, p_int_idUsuario, 0, v_obj_doc_OC.a_int_id_sucursal, p_str_codigo, v_obj_doc_subtipoDocumento.a_int_consecutivo, "", "", "", "", "", "", "", Now(), v_obj_doc_OC.a_dat_fechaSugerida_fh, v_obj_doc_OC.a_dat_fechaCierre_ff, v_str_fechaLimite, p_int_tipoEntrada, v_obj_doc_OC.a_int_id_tercero_cliente, p_int_idOC, v_obj_doc_OC.a_int_id_tercero_proveedor, v_int_idprioridadD, v_obj_doc_OC.a_int_id_moneda, v_int_estadoTipoDocumento, 0, 0, 0, "", p_int_idUsuario, p_str_eid, p_str_uid, p_obj_entrada)

        ' Only a response starting with "OK|" counts as success, and in that case the id and
        ' number it carries are not returned.
        If Not v_str_respuesta.Substring(0, 3).Equals("OK|") Then
            'no transfirio
            v_str_resultado = v_str_respuesta
        End If

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Crea una solicitud de servicio en el sitio de soporte.
    ''' </summary>
    Public Shared Function f_str_CrearSolicitudAyuda(p_str_descripcion As String, p_int_idUsuario As Integer, p_str_eid As String, p_str_uid As String) As String
        'variables
        Dim v_str_resultado As String = ""
        Dim v_str_separadores() As String
        ' The "urlSoporte" app setting holds semicolon-separated parts. The first is the site
        ' address. The second and third are passed to both the site token request and the API
        ' authentication.
        Dim lv_str_ambientesoportesSAMM As String = New System.Configuration.AppSettingsReader().GetValue("urlSoporte", GetType(String)).ToString
        Dim v_str_token As String = ""

        Dim v_obj_Jason_Ouput As Newtonsoft.Json.Linq.JObject
        Dim v_obj_Jason_OuputUrl As Newtonsoft.Json.Linq.JObject
        Dim v_str_urlAPI As String
        Dim v_jWebServices As sellario.samm_notificacion.WebServices

        Dim v_str_urlSitio As String
        Dim v_str_userApi As String

        Dim v_dtt_item As DataTable
        Dim v_dtt_prioridadDocumento As DataTable
        Dim v_dtr_item As DataRow
        v_str_separadores = lv_str_ambientesoportesSAMM.Split(";")
        v_str_urlSitio = v_str_separadores(0)
        v_str_urlAPI = ""

        v_jWebServices = New sellario.samm_notificacion.WebServices("", "")
        ' The three calls depend on each other in order: the token from the site is needed to ask
        ' for the API address, and that address is then used to authenticate.
        v_obj_Jason_Ouput = Newtonsoft.Json.Linq.JObject.Parse(v_jWebServices.f_str_obtenerTokenSitio(v_str_urlSitio, v_str_separadores(1), v_str_separadores(2)))
        v_str_token = CStr(v_obj_Jason_Ouput.Item("token"))

        v_obj_Jason_OuputUrl = Newtonsoft.Json.Linq.JObject.Parse(v_jWebServices.f_str_obtenerUrl(v_str_urlSitio, v_str_token))
        v_str_urlAPI = CStr(v_obj_Jason_OuputUrl.Item("urlAPI"))

        v_str_userApi = v_jWebServices.f_str_authenticateApi(v_str_urlAPI, v_str_separadores(1), v_str_separadores(2))

        ' A one-row table is the payload the support API call receives.
        v_dtt_item = New DataTable()
        v_dtt_item.Columns.Add("id_equipo")
        v_dtt_item.Columns.Add("id_subtipoDocumento")
        v_dtt_item.Columns.Add("id_prioridadDocumento")
        v_dtt_item.Columns.Add("motivoServicio")

        v_dtr_item = v_dtt_item.NewRow()
        ' The caller's uid string is sent in the id_equipo column.
        v_dtr_item("id_equipo") = p_str_uid
        v_dtr_item("id_subtipoDocumento") = enu_subTipoDocumento.solicitudServicio
        ' The "ALTA" priority of document type 1 is looked up with the fixed "01" instead of the
        ' caller's p_str_eid. If none exists, the column stays empty.
        v_dtt_prioridadDocumento = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos(" id_tipoDocumento = " & 1 & " and prioridadDocumento_codigo = 'ALTA'", "", "", "01")
        If v_dtt_prioridadDocumento.Rows.Count > 0 Then
            v_dtr_item("id_prioridadDocumento") = v_dtt_prioridadDocumento.Rows(0)("id")
        End If
        v_dtr_item("motivoServicio") = p_str_descripcion
        v_dtt_item.Rows.Add(v_dtr_item)
        ' The API response is returned unchanged, so its format decides what the caller sees.
        v_str_resultado = v_jWebServices.f_str_comsumirAPISAMM(v_dtt_item, v_str_urlAPI, v_str_userApi)
        Return v_str_resultado
    End Function

End Class
