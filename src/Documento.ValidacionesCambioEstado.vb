Imports System.Data
Imports System.Data.Common
Imports capadatos
Imports capadatos.samm_datos
Imports System

Partial Public Class Documento


    ''' *******************************************************************************************************
    ''' <summary>
    ''' Descripción: determina si existe inventario en una localizacion de un item
    ''' Fecha creación: 30 12 2015
    ''' </summary>
    ''' <param name="p_obj_catalogoBodega">Catalogo Bodega</param>
    ''' <param name="p_int_itemdocumento">Id del item Documento</param>
    ''' <param name="p_bol_esSalida">Identifica si es salida</param>
    ''' <param name="p_str_eid">La entidad del tercero.</param>
    ''' <returns>Un string vacio o mensaje de error</returns>
    '''
    Public Function f_str_ajustarExistenciasLocalizaciones(ByVal p_obj_catalogoBodega As cat_catalogo_bodega, ByVal p_int_itemdocumento As Integer,
                                                             ByVal p_bol_esSalida As Boolean,
                                                             ByVal p_int_usuario As Integer,
                                                             ByVal p_str_eid As String,
                                                             ByVal p_str_uid As String) As String

        Dim dtt_localizaciones As DataTable
        Dim obj_localizacion As gen_localizacion
        Dim str As String

        ' Each row is one location of the item document with its quantity. With no rows the loop
        ' does nothing and the method returns an empty string.
        dtt_localizaciones = gen_localizacion_itemDocumento.f_dttgen_localizacion_itemDocumentos("active=1 " & "and id_itemDocumento=" & p_int_itemdocumento, , , p_str_eid)
        str = ""
        obj_localizacion = Nothing
        For Each _dtr_row As DataRow In dtt_localizaciones.Rows()

            Dim dtt As DataTable
            ' This query does not depend on the current row: it lists every active location of any
            ' warehouse entry of the same catalog.
            dtt = gen_localizacion.f_dttgen_localizaciones("active=1 " & "and id_catalogo_bodega in(select id  from cat_catalogo_bodega where id_catalogo=" & p_obj_catalogoBodega.a_int_id_catalogo & ")", , , p_str_eid)

            Dim dtv_filas As DataView = dtt.DefaultView()
            dtv_filas.RowStateFilter = DataViewRowState.CurrentRows
            ' Checks whether the row's location belongs to that catalog; if not, a new location is
            ' inserted for this warehouse entry instead of updating.
            dtv_filas.RowFilter = "id=" & _dtr_row("id_localizacion")
            If dtv_filas.ToTable().Rows.Count > 0 Then
                obj_localizacion = New gen_localizacion(_dtr_row("id_localizacion"), p_int_usuario)
                ' An exit subtracts the row quantity and an entry adds it. For example, stock 10
                ' and quantity 3 gives 7 on exit and 13 on entry.
                If p_bol_esSalida Then
                    obj_localizacion.a_int_existencia -= _dtr_row("cantidad")
                Else
                    obj_localizacion.a_int_existencia += _dtr_row("cantidad")
                End If
                ' The message of every row is appended, so an error from any row is returned.
                str &= obj_localizacion.f_strActualizar()
            Else
                obj_localizacion = New gen_localizacion(p_int_usuario)
                With obj_localizacion
                    .a_int_id_catalogo_bodega = p_obj_catalogoBodega.a_int_id
                    If p_bol_esSalida Then
                        ' A new location on exit starts from the warehouse stock, not from zero.
                        ' For example, warehouse stock 20 and quantity 5 gives 15; on entry it
                        ' would be just 5.
                        .a_int_existencia = p_obj_catalogoBodega.a_dbl_existencia - _dtr_row("cantidad")
                    Else
                        .a_int_existencia = _dtr_row("cantidad")
                    End If
                    .a_int_existenciaMaxima = p_obj_catalogoBodega.a_dbl_existenciaMaxima
                    ' The new location keeps the name of the location the row points to.
                    .a_str_localizacion = New gen_localizacion(CInt(_dtr_row("id_localizacion")), -1).a_str_localizacion
                    str &= .f_strInsertar(p_str_uid, p_str_eid)
                End With
            End If

        Next


        Return str
    End Function

    ''' *******************************************************************************************************
    ''' <summary>
    ''' Descripción: Crea un alquiler desde una cotizacion
    ''' Fecha creación: 07 03 2014
    ''' </summary>
    ''' <param name="p_cotizacion">Documento cotizacion</param>
    ''' <param name="p_str_eid">La entidad del tercero.</param>
    '''
    Private Shared Sub s_crearAlquilerDesdeCotizacion(ByVal p_cotizacion As doc_documento_cotizacion,
                                                        ByVal p_int_idUsuario As Integer,
                                                        ByVal p_str_eid As String,
                                                        ByVal p_str_uid As String)


        Dim _obj_alquiler = New doc_documento_alquiler(p_int_idUsuario)
        ' The first 'NUE' state by id becomes the initial state of the rental.
        Dim _dttEstado As DataTable = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipodocumento=" & enu_tipoDocumento.Alquiler & " and estadoTipoDocumento_codigo='NUE'", , "id", p_str_eid)
        Dim _dttSubtipo As DataTable = doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id_tipodocumento=" & enu_tipoDocumento.Alquiler & " and active=1", , , p_str_eid)

        _obj_alquiler.a_str_documento_alquiler = p_cotizacion.a_str_documento
        _obj_alquiler.a_int_id_documento = p_cotizacion.a_int_id
        _obj_alquiler.a_int_id_tercero_cliente = p_cotizacion.a_int_id_tercero_cliente
        _obj_alquiler.a_str_observaciones = p_cotizacion.a_str_notas
        _obj_alquiler.a_dat_fecha_fh = p_cotizacion.a_dat_fechaSugerida_fh
        _obj_alquiler.a_dat_fechaSugerida_fh = p_cotizacion.a_dat_fechaSugerida_fh
        _obj_alquiler.a_bol_mesVencido = True
        ' If the rental type has no 'NUE' state or no active subtype, no rental is created and
        ' nothing reports it.
        If _dttEstado.Rows.Count > 0 And _dttSubtipo.Rows.Count > 0 Then
            _obj_alquiler.a_int_id_subtipoDocumento = _dttSubtipo.Rows(0)("id")
            _obj_alquiler.a_str_prefijo = _dttSubtipo.Rows(0)("prefijo")
            _obj_alquiler.a_int_id_estadoTipoDocumento = _dttEstado.Rows(0)("id")

            ' The rental must be inserted first, because item replication needs its generated id.
            Dim strnodo As String = _obj_alquiler.f_strInsertar(p_str_uid, p_str_eid)

            ' Copies the quote's planned items to the rental as planned items, once it exists.
            If strnodo = "" Then strnodo = f_str_replicarItemsNormales(New doc_documento(_obj_alquiler.a_int_id, -1), p_cotizacion, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, p_str_eid, p_str_uid, p_int_idUsuario, False)

        End If


    End Sub

    ''' *******************************************************************************************************
    ''' <summary>
    ''' Descripción: calcula el costo parcial de un item a partir de los costos planeados
    ''' Fecha creación: 24 04 2014
    ''' </summary>
    ''' <param name="p_int_idDocumento">el id del documento</param>
    ''' <param name="p_int_idBodega">el id de la bodega</param>
    ''' <param name="p_eid">la entidad del documento</param>
    ''' <returns>el valor calculado</returns>
    ''' <remarks>selecciona todos los item documento y va sumando los costos planeado</remarks>
    ''' <history>
    ''' 08 06 2014 cambio en la validacion el parametro recibido
    ''' </history>
    Private Function f_dbl_calcularCostoXItems(ByVal p_int_idDocumento As Integer, ByVal p_int_idBodega As Integer, ByVal p_eid As String, p_int_idUsuario As Integer) As Double
        'crea la variable resultado
        Dim _dbl_result As Double = 0
        'trae los datos
        Dim _dtt_datos As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_bodega=" & p_int_idBodega & " and id_documento=" & p_int_idDocumento & " and cat_catalogo_id_subtipoCatalogo in (select cat_subtipoCatalogo.id from cat_subtipoCatalogo inner join cat_tipoCatalogo on cat_tipocatalogo.id=cat_subtipoCatalogo.id_tipocatalogo where cat_subtipoCatalogo.active=1 and cat_tipoCatalogo.afectaInventario=1)", , "id,costoPlaneado", p_eid)
        'recorre las filas que son registros encontrados

        For Each _dtr_item As DataRow In _dtt_datos.Rows
            'suma el valor de cada item
            _dbl_result += _dtr_item("costoPlaneado")
        Next
        'retorna el valor
        Return _dbl_result
    End Function

    ''' *******************************************************************************************************
    ''' <summary>
    ''' Descripción: calcula el costo parcial de un item a partir de todo el inventario de la bodega, este metodo se creó cuando se hizo obsoleta las CXI 22 11 2014
    ''' Fecha creación: 22 11 2014
    ''' </summary>
    ''' <param name="p_int_idBodega">el id de la bodega</param>
    ''' <param name="p_eid">la entidad del documento</param>
    ''' <returns>el valor calculado</returns>
    ''' <remarks>selecciona todos los item documento, que tiene inventario</remarks>
    ''' 
    Private Function f_dbl_calcularCostoBodega(ByVal p_int_idBodega As Integer, ByVal p_eid As String, p_int_idUsuario As Integer) As Double
        'crea la variable resultado
        Dim _dbl_result As Double = 0
        'trae los datos
        Dim _dtt_datos As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_bodega=" & p_int_idBodega & " and cat_catalogo_id_subtipoCatalogo in (select cat_subtipoCatalogo.id from cat_subtipoCatalogo inner join cat_tipoCatalogo on cat_tipocatalogo.id=cat_subtipoCatalogo.id_tipocatalogo where cat_subtipoCatalogo.active=1 and cat_tipoCatalogo.afectaInventario=1)", , "id,costoPlaneado", p_eid)
        'recorre las filas que son registros encontrados
        For Each _dtr_item As DataRow In _dtt_datos.Rows
            'suma el valor de cada item
            _dbl_result += _dtr_item("costoPlaneado")
        Next
        'retorna el valor
        Return _dbl_result
    End Function

    Public Shared Function f_str_camposOcultosSolicitud(ByVal p_str_eid As String) As String
        Dim _dtt_camposInvisibles As DataTable
        Dim _str_campos As String = ""
        ' Only the first config row is read. Its value is a comma-separated list.
        _dtt_camposInvisibles = gen_config.f_dttgen_configes("modulo = 'param' and eid=" & p_str_eid & "and config='camposSolicitud'", "eid", "valor", p_str_eid)
        If _dtt_camposInvisibles.Rows.Count > 0 Then
            Dim _str_ocultos As String = _dtt_camposInvisibles.Rows(0)("valor")
            ' An empty value hides nothing. Once the value has content, every field missing from
            ' it is hidden.
            If _str_ocultos <> "" Then
                'validar si necesita ocultar zona
                If f_bln_ocultarCampo(enu_campos.zona, _str_ocultos) Then
                    ' Each entry ends with ", ", so the result ends with a trailing separator when
                    ' it is not empty.
                    _str_campos &= "gen_zona_zona, "
                    _str_campos &= "gen_zona_zona_codigo, "
                End If
                'validar si necesita ocultar numero de solicitud
                If f_bln_ocultarCampo(enu_campos.numeroSolicitud, _str_ocultos) Then
                    _str_campos &= "doc_documento_solicitud_doc_estadoTipoDocumento_estadoTipoDocumento_codigo, "
                    _str_campos &= "doc_documento_solicitud_documento_codigo, "
                End If
                'validar si necesita ocultar fax
                If f_bln_ocultarCampo(enu_campos.fax, _str_ocultos) Then
                    _str_campos &= "fax, "
                    _str_campos &= "ter_sucursal_Fax, "
                End If
                'validar si necesita ocultar cargo
                If f_bln_ocultarCampo(enu_campos.cargo, _str_ocultos) Then
                    _str_campos &= "cargo, "
                End If
                'validar si necesita ocultar Fecha
                If f_bln_ocultarCampo(enu_campos.fecha, _str_ocultos) Then
                    _str_campos &= "doc_documento_solicitud_fechaSugerida_fh, "
                End If
                'validar si necesita ocultar Direccion
                If f_bln_ocultarCampo(enu_campos.dir, _str_ocultos) Then
                    _str_campos &= "ter_sucursal_Direccion, "
                    _str_campos &= "direccion, "
                End If
                'validar si necesita ocultar fecha de compromiso
                If f_bln_ocultarCampo(enu_campos.fechaCompromiso, _str_ocultos) Then
                    _str_campos &= "fechaCompromiso_fh, "
                End If
                ' validar si necesita ocultar email
                If f_bln_ocultarCampo(enu_campos.email, _str_ocultos) Then
                    _str_campos &= "ter_sucursal_Email, "
                    _str_campos &= "email, "
                End If
                'validar si necesita ocultar contacto
                If f_bln_ocultarCampo(enu_campos.contacto, _str_ocultos) Then
                    _str_campos &= "doc_documento_solicitud_ter_tercero_cliente_contacto, "
                    _str_campos &= "ter_sucursal_contacto, "
                    _str_campos &= "equ_equipo_nombreContacto, "
                End If
                'validar si necesita ocultar Telefono
                If f_bln_ocultarCampo(enu_campos.telefono, _str_ocultos) Then
                    _str_campos &= "ter_sucursal_telefono, "
                    _str_campos &= "equ_equipo_telefonoContacto, "
                    _str_campos &= "telefono, "
                End If
                'validar si necesita ocultar departamentoSolicitud
                If f_bln_ocultarCampo(enu_campos.departamentoSolicitud, _str_ocultos) Then
                    _str_campos &= "ort_departamentoSolicitud_departamentoSolicitud_codigo, "
                    _str_campos &= "ort_departamentoSolicitud_departamentoSolicitud, "
                End If
                'validar si necesita ocultar medio
                If f_bln_ocultarCampo(enu_campos.medio, _str_ocultos) Then
                    _str_campos &= "doc_medioSolicitud_medioSolicitud, "
                End If

            End If
        End If
        ' Returns an empty string when there is no config row or the value is empty.
        f_str_camposOcultosSolicitud = _str_campos
    End Function

    ''' <summary>
    ''' Returns False when the field appears in the list, so the config lists the fields to show,
    ''' not the fields to hide.
    ''' </summary>
    Private Shared Function f_bln_ocultarCampo(ByVal p_str_nombreCampo As String, ByVal p_str_campo As String) As Boolean
        ' Split without trimming: the match is exact and case-sensitive, so an entry with a
        ' leading space never matches.
        For Each _str_si As String In p_str_campo.Split(","c)
            If p_str_nombreCampo = _str_si Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Function f_str_ejecutarValidacion(ByVal p_obj_documento As doc_documento, ByVal p_obj_estado As doc_estadoTipoDocumento, ByVal p_dat_fechaCierre As Date, p_int_idUsuario As Integer, ByVal p_int_alquiler As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim _str_resultado As String
        _str_resultado = ""
        'Primero se ejecuta validacion especial para alquiler
        If p_int_alquiler > 0 Then
            Dim _obj_alquiler As New doc_documento_alquiler(p_int_alquiler, -1)
            ' The closing check applies only to rentals billed on an overdue month. It runs when
            ' the target state affects inventory, or when a quote moves to 'CER'.
            If _obj_alquiler.a_bol_mesVencido AndAlso (p_obj_estado.a_bol_afectaInventario Or (p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.COtizacion And p_obj_estado.a_str_estadoTipoDocumento_codigo = "CER")) Then
                _str_resultado = doc_Alquiler.f_str_puedecerrarDOCALQ(p_obj_documento.a_int_id, p_obj_documento.a_int_id_documento, p_dat_fechaCierre, p_int_idUsuario, p_str_eid, p_str_uid)
            End If
            ' Cancelling a customer request also validates the document, but only if the closing
            ' check passed.
            If _str_resultado = "" AndAlso (p_obj_estado.a_str_estadoTipoDocumento_codigo = "CAN" And p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.SolicitudCliente) Then
                _str_resultado = f_str_validarDocumento(p_obj_documento)
            End If
        End If

        ' si el estado es un cerrado, primero se ejecuta la funcion para validar existencias (validar si existe en existencias)
        If (_str_resultado = "" AndAlso p_obj_estado.a_bol_afectaInventario) And (New doc_tipoDocumento(p_obj_documento.a_int_id_tipodocumento, -1).a_bol_esSalida) Then
            _str_resultado = f_str_validarSalidasRojo(p_obj_documento.a_int_id, p_str_eid)
        End If
        If _str_resultado = "" Then
            Dim _dtt_validar As DataTable 'verifica si tiene que ejecutar alguna validación especial
            ' Looks up the configured transition from the document's current state and subtype to
            ' the target state.
            _dtt_validar = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("id_estadoTipoDocumento=" & p_obj_documento.a_int_id_estadoTipoDocumento & " and id_subtipoDocumento=" & p_obj_documento.a_int_id_subtipoDocumento & " and id_estadoTipoDocumento_destino=" & p_obj_estado.a_int_id & " and active=1", , "id,estadoTipoDocumento_subtipoDocumento, sp_ejecucionfinal ", p_str_eid)

            If _dtt_validar.Rows.Count > 0 Then
                'debe validar que si el estadoTipoDocumento_subtipoDocumento contiene val_, se debe ejecutar la validacion que hay
                Dim _dbl_resultadoValidar = 0.0
                ' Only the first matching transition is used, and only when its name contains
                ' "val_".
                If _dtt_validar.Rows(0)("estadoTipoDocumento_subtipoDocumento").ToString.Contains("val_") Then
                    _str_resultado = doc_estadoTipoDocumento_subtipoDocumento.f_str_ejecutarValidacion(p_obj_documento.a_int_id, _dtt_validar.Rows(0)("estadoTipoDocumento_subtipoDocumento").ToString, p_str_eid, p_int_idUsuario)
                End If
            End If
            ' The "val_" prefix marks messages from configured validations only. Messages from the
            ' earlier checks return without it, because this block runs only when they passed.
            If _str_resultado <> "" Then
                _str_resultado = "val_" & _str_resultado 'cuando se ejecutan validaciones especiales se agrega la "val_" al mensaje
            End If
        End If
        Return _str_resultado
    End Function

    Private Function f_str_ejecutarSPFinal(ByVal p_str_sp_ejecucionfinal As String, p_obj_documento As doc_documento, p_obj_estado As doc_estadoTipoDocumento, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim _str_resultado As String = ""
        Dim _int_tiempoEjecución As Integer = 0
        If p_str_sp_ejecucionfinal <> "" Then
            'se verifica que decea ejecutar un sp de final
            If p_str_sp_ejecucionfinal.Contains("ejf_") Then
                ' Searches every active transition into the target state, for any subtype or
                ' origin state, not just the document's own.
                Dim _dtt_ejecucion As DataTable = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("active=1 and  id_estadotipodocumento_destino in (" & p_obj_estado.a_int_id & ")")
                For Each _dtr_row As DataRow In _dtt_ejecucion.Rows
                    ' The first positive execution time found is passed on. If none is positive, 0
                    ' is passed.
                    If _dtr_row("tiempoDeEjecucion") > 0 Then
                        _int_tiempoEjecución = _dtr_row("tiempoDeEjecucion")
                        Exit For
                    End If
                Next
                _str_resultado = doc_estadoTipoDocumento_subtipoDocumento.f_str_ejecutarSPFinal(p_str_sp_ejecucionfinal, p_obj_documento.a_int_id, p_str_eid, p_int_idUsuario, _int_tiempoEjecución)
            End If
        End If
        If _str_resultado <> "" Then
            ' The "ejf_" prefix lets callers tell final-procedure messages from validation
            ' messages.
            _str_resultado = "ejf_" & _str_resultado
        End If
        Return _str_resultado
    End Function

    ''' *******************************************************************************************************
    ''' <summary>
    ''' Descripción: retorna el alquiler del doc contrato o subalquiler
    ''' Fecha creación: 20 03 2014
    ''' </summary>
    ''' <param name="p_int_doc">el id del documento</param>
    ''' <param name="p_str_eid">la entidad del documento</param>
    ''' <returns>el id del alquiler</returns>
    ''' 
    Public Function f_int_alquilerenDOCS(ByVal p_int_doc As Integer, ByVal p_str_eid As String) As Integer
        Dim _int_id As Integer = 0
        ' A non-positive id returns 0 without querying.
        If p_int_doc > 0 Then
            ' Matches the document itself when it is a rental, or the parent of an active
            ' DOC_CONTRATO document. Any other document returns 0.
            Dim _dtt_doc As DataTable = doc_documento.f_dttdoc_documentos(" doc_subtipodocumento_id_tipodocumento in (" & enu_tipoDocumento.Alquiler & ") and ( id=" & p_int_doc & " or id  in (select id_documento from doc_documento where id in (" & p_int_doc & ") and active=1 and id_subtipodocumento in ( select id from doc_subtipodocumento where active=1 and id_tipodocumento in (" & enu_tipoDocumento.DOC_CONTRATO & ") ) ) )", , , p_str_eid)
            If _dtt_doc.Rows.Count > 0 Then
                _int_id = _dtt_doc.Rows(0)("id")
            End If
        End If
        Return _int_id
    End Function

    Public Shared Function f_bln_estadoValido(ByVal p_int_subtipo As Integer, ByVal p_int_estadoorigen As Integer, ByVal p_int_estadodestino As Integer, ByVal p_str_eid As String) As Boolean
        ' A change is valid when at least one row exists for this subtype, origin and destination.
        ' The filter has no active condition.
        Dim _dtt_resultado As DataTable = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos("id_subtipodocumento=" & p_int_subtipo & " and id_estadotipodocumento=" & p_int_estadoorigen & "  and id_estadotipodocumento_destino=" & p_int_estadodestino, ,, p_str_eid)
        Return _dtt_resultado.Rows.Count > 0
    End Function

    ''' *******************************************************************************************************
    ''' <summary>
    ''' Descripción: Procesa los datos para validar que puedan ser cargados al grid (mano de obra)
    ''' Fecha creación: 29 06 2016
    ''' </summary>
    ''' <param name="p_obj_documento">Datos del documento</param>
    ''' <param name="p_int_idUsuario">Id del usuario</param>
    ''' <param name="p_str_eid">La entidad del tercero.</param>
    ''' <param name="p_str_uid">El usuario del tercero.</param>
    Private Shared Function f_dtt_validarDatos(
                      p_obj_documento As doc_documento,
                      ByVal p_int_idUsuario As Int32,
                      ByVal p_dtt As DataTable,
                      ByVal p_str_eid As String,
                      ByVal p_str_uid As String) As DataTable
        ' The first extra flag is True only when no table is given; the second is always True.
        Return f_dtt_validarDatos(p_obj_documento, p_int_idUsuario, p_dtt, p_str_eid, p_str_uid, p_dtt Is Nothing, True)
    End Function
End Class
