' Records equipment movements as traceability rows: mounting a component on a parent, dismounting
' it, and moving it to a branch and third party. Installation or transfer can first insert a
' service output or input document, then records the movement, updates the hour meter and repeats
' the process for every child component. Every step returns an error string, and the next step
' runs only while the result is still empty, so the first failure stops the chain. The rental
' helpers build one comma-separated entry per equipment and write them back into a DataTable,
' matching entries to rows by position.
Imports capadatos
Imports capadatos.fenvovel_datos


Partial Public Class Equipo

    ''' <summary>
    ''' Passes the component's current parent as the destination parent and system 0. Because that
    ''' parent is nonzero, f_str_registrarMontaje first records a dismount and then a mount on the
    ''' same parent at the new branch. No rental id is forwarded, so it stays 0.
    ''' </summary>
    Public Shared Function f_str_registrarMovimientoHaciaSucursalComponente(ByVal p_obj_componente As equ_equipo, ByVal p_int_idTerceroDestino As Integer,
                                                                            ByVal p_int_idSucursalDestino As Integer, ByVal p_int_idDocumento As Integer, ByVal p_dat_fechaMovimiento As Date,
                                                                            ByVal p_str_observaciones As String, ByVal p_int_idUsuario As Integer,
                                                                            Optional ByVal p_dbl_horometro As Double = 0, Optional ByVal p_int_idPosicion As Integer = 0) As String

        Return f_str_registrarMontaje(p_obj_componente, p_obj_componente.a_int_id_equipo, 0, p_int_idDocumento, p_int_idTerceroDestino,
                                    p_int_idSucursalDestino, p_dat_fechaMovimiento,
                                    p_str_observaciones, p_int_idUsuario, p_dbl_horometro, p_int_idPosicion)

    End Function
    ''' <summary>
    ''' Destination parent and system are both 0, so the equipment ends up standing alone at the
    ''' branch. The rental id is forwarded and later keeps that rental's rows out of the
    ''' later-movement check.
    ''' </summary>
    Public Shared Function f_str_registrarMovimientoHaciaSucursal(ByVal p_obj_componente As equ_equipo, ByVal p_int_idTerceroDestino As Integer,
                                                                  ByVal p_int_idSucursalDestino As Integer, ByVal p_int_idDocumento As Integer, ByVal p_dat_fechaMovimiento As Date,
                                                                  ByVal p_str_observaciones As String, ByVal p_int_idUsuario As Integer,
                                                                  Optional ByVal p_dbl_horometro As Double = 0, Optional ByVal p_int_idPosicion As Integer = 0,
                                                                  Optional ByVal p_int_idAlquiler As Integer = 0) As String

        Return f_str_registrarMontaje(p_obj_componente, 0, 0, p_int_idDocumento, p_int_idTerceroDestino,
                                    p_int_idSucursalDestino, p_dat_fechaMovimiento,
                                    p_str_observaciones, p_int_idUsuario, p_dbl_horometro, p_int_idPosicion, p_int_idAlquiler)
    End Function

    ''' <summary>
    ''' If the component has a parent, a dismount is recorded first. If that fails, its message is
    ''' returned unchanged. Otherwise a type 4 traceability row is built for the new parent, branch
    ''' and third party and saved through f_str_regMovimiento. The component's own location fields
    ''' change only when no row for it is dated after the movement. A back-dated move therefore
    ''' enters the history without overwriting the current location.
    ''' </summary>
    Public Shared Function f_str_registrarMontaje(ByVal p_obj_componente As equ_equipo, ByVal p_int_idEquipoPadreDestino As Integer, ByVal p_int_idSistema As Integer, ByVal p_int_idDocumento As Integer,
                                           ByVal p_int_idTercero As Integer, ByVal p_int_idSucursal As Integer, ByVal p_dat_fechaMovimiento As Date,
                                           ByVal p_str_observaciones As String, ByVal p_int_idUsuario As Integer,
                                           Optional ByVal p_dbl_horometro As Double = 0, Optional ByVal p_int_idPosicion As Integer = 0,
                                           Optional ByVal p_int_idAlquiler As Integer = 0) As String
        Dim l_str_retorno As String = ""


        ' For example, component 10 mounted on equipment 7 first gets a dismount row taken from
        ' equipment 7.
        If p_obj_componente.a_int_id_equipo > 0 Then
            l_str_retorno = f_str_registrarDesmontaje(p_obj_componente, p_int_idDocumento, p_dat_fechaMovimiento, p_str_observaciones, p_int_idUsuario, p_dbl_horometro, p_int_idAlquiler)
        End If

        If l_str_retorno = "" Then

            Dim l_dtt_RT As DataTable
            Dim l_str_alquiler As String = ""
            If p_int_idAlquiler > 0 Then
                ' The trailing "and" joins this rental exclusion to the conditions that follow.
                ' When no rental is given, the filter is left empty.
                l_str_alquiler = " [id_documento.alquiler] not in(" & p_int_idAlquiler & ") and "
            End If
            ' Only whether any row exists matters here, so the query returns at most one id of a
            ' row dated after the movement.
            l_dtt_RT = equ_trazabilidad.f_dttequ_trazabilidades(l_str_alquiler &
                " id_equipo >0 and id_equipo=" & p_obj_componente.a_int_id & " and fecha_ff>" & Idae.f_str_fechaBD_hora(p_dat_fechaMovimiento),
                                                                 "fecha_ff desc", "top 1 id", p_obj_componente.f_str_getEid)
            ' Example: the movement is dated the 5th and a row dated the 8th exists, so the
            ' parent, system, branch and third party on the component stay as they are.
            If l_dtt_RT.Rows.Count = 0 Then
                With p_obj_componente
                    .a_int_id_equipo = p_int_idEquipoPadreDestino
                    ' A negative system id is stored as 0.
                    .a_int_id_sistema = IIf(p_int_idSistema < 0, 0, p_int_idSistema)
                    .a_int_id_sucursal = p_int_idSucursal
                    .a_int_id_tercero = p_int_idTercero
                End With
            End If

            Dim l_obj_RT As New equ_trazabilidad(p_int_idUsuario)

            With l_obj_RT
                .a_bol_esSoporte = False
                .a_int_id_equipo_padre = p_int_idEquipoPadreDestino
                .a_int_id_equipo = p_obj_componente.a_int_id
                .a_int_id_sucursal = p_int_idSucursal
                .a_int_id_tercero = p_int_idTercero
                .a_int_id_documento_alquiler = p_int_idAlquiler
                .a_dat_fecha_ff = p_dat_fechaMovimiento
                .a_int_id_documento = p_int_idDocumento 'No puede actualizar trazabilidad para el documento de movimento.
                .a_str_trazabilidad = p_str_observaciones
                .a_dbl_horometro = p_dbl_horometro

                ' Type 4 marks the mount or movement row. The dismount helper below uses type 5.
                .a_int_id_tipoTrazabilidad = 4
                .a_int_id_posicion = p_int_idPosicion


                ' The catalog is read from a freshly loaded copy of the equipment, not from the
                ' passed object. The reading is kept when it is equal to or above the current one.
                If f_bol_manejaHorometro(New equ_equipo(p_obj_componente.a_int_id, 0).a_int_id_catalogo_equipo) Then
                    If p_dbl_horometro >= p_obj_componente.a_dbl_horometroActual Then
                        p_obj_componente.a_dbl_horometroActual = p_dbl_horometro
                    End If
                End If

            End With

            ' Only the text before the first underscore of the component's uid is passed to
            ' f_str_regMovimiento.
            Return f_str_regMovimiento(l_obj_RT, p_obj_componente, p_obj_componente.f_str_getUid.Split("_")(0), p_obj_componente.f_str_getEid)
        Else
            Return l_str_retorno
        End If


    End Function

    ''' <summary>
    ''' Builds a type 5 row for the component. Parent, branch and third party come from the newest
    ''' row dated after the movement when one exists, and from the component's current fields
    ''' otherwise. The component's own parent is not cleared here; f_str_registrarMontaje does that
    ''' when it assigns the destination.
    ''' </summary>
    Public Shared Function f_str_registrarDesmontaje(ByVal p_obj_componente As equ_equipo, ByVal p_int_idDocumento As Integer,
                                                     ByVal p_dat_fechaMovimiento As Date,
                                                     ByVal p_str_observaciones As String, ByVal p_int_idUsuario As Integer,
                                                     Optional ByVal p_dbl_horometro As Double = 0, Optional ByVal p_int_idAlquiler As Integer = 0) As String


        Dim l_obj_RT As New equ_trazabilidad(p_int_idUsuario)
        Dim l_dtt_RT As DataTable

        'id de sucursal y id de tercero obtenidos de la utlimta trazabilidad del equipo. Si no se retorna ningun resultado se utilzan los datos que se envian como parametros y el id del equipo padre corresponde al id del componente (desarme)

        l_dtt_RT = equ_trazabilidad.f_dttequ_trazabilidades(
            " id_equipo >0 and id_equipo=" & p_obj_componente.a_int_id & " and fecha_ff>" & Idae.f_str_fechaBD_hora(p_dat_fechaMovimiento),
                                                             "fecha_ff desc", "top 1 id_tercero,id_sucursal,id_equipo_padre",
                                                             p_obj_componente.f_str_getEid)


        With l_obj_RT
            .a_bol_esSoporte = False
            .a_int_id_equipo = p_obj_componente.a_int_id
            .a_int_id_documento = p_int_idDocumento 'No puede actualizar trazabilidad para el documento de movimento.
            .a_dat_fecha_ff = p_dat_fechaMovimiento
            .a_str_trazabilidad = p_str_observaciones
            .a_int_id_documento_alquiler = p_int_idAlquiler


            .a_int_id_tipoTrazabilidad = 5
            .a_dbl_horometro = p_dbl_horometro

            ' With no later history, the row records the location the component holds right now.
            If l_dtt_RT.Rows.Count = 0 Then
                .a_int_id_equipo_padre = p_obj_componente.a_int_id_equipo
                .a_int_id_sucursal = p_obj_componente.a_int_id_sucursal
                .a_int_id_tercero = p_obj_componente.a_int_id_tercero
            Else
                ' With a later row present, the dismount copies that row's parent, branch and
                ' third party.
                .a_int_id_equipo_padre = l_dtt_RT.Rows(0)("id_equipo_padre")
                .a_int_id_sucursal = l_dtt_RT.Rows(0)("id_sucursal")
                .a_int_id_tercero = l_dtt_RT.Rows(0)("id_tercero")
            End If

            If f_bol_manejaHorometro(p_obj_componente.a_int_id_catalogo_equipo) Then
                ' Here the stored reading rises only when the new value is strictly greater,
                ' unlike the mount path, which also accepts an equal value.
                If p_dbl_horometro > p_obj_componente.a_dbl_horometroActual Then
                    p_obj_componente.a_dbl_horometroActual = p_dbl_horometro
                End If
            End If

        End With

        Return f_str_regMovimiento(l_obj_RT, p_obj_componente, p_obj_componente.f_str_getUid.Split("_")(0), p_obj_componente.f_str_getEid)


    End Function

    ''' <summary>
    ''' Fills the passed output document as subtype 15 and inserts it, returning the insert's
    ''' message. The local variable refers to the same object, so the caller can read the new id
    ''' from it afterwards. The creation date is now, and the movement date becomes the suggested
    ''' date.
    ''' </summary>
    Private Shared Function f_str_crearRS(ByRef p_obj_RS As doc_documento_salida, ByVal p_int_idDocumento As Integer,
                                          ByRef p_fecha As Date, ByVal p_int_idTerceroDestino As Integer,
                                          ByVal p_int_idSucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_asunto As String) As String

        Dim ls_str_retorno As String = ""
        Dim l_obj_RS As doc_documento_salida = p_obj_RS
        Dim l_dtt_registros As DataTable

        With l_obj_RS

            .a_dat_fecha_fh = Now
            .a_dat_fechaSugerida_fh = p_fecha
            .a_int_id_subtipoDocumento = 15 'Reporte de servicio
            .a_int_id_documento = p_int_idDocumento

            ' The initial state depends on the subtype, so the subtype must be set before this
            ' call.
            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_moneda = 1

            ' Looks up the "ALTA" priority of document type 6. If no row matches, priority and
            ' deadline are left unset. When one matches, the deadline is computed from that
            ' priority and the creation time.
            l_dtt_registros = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & 6 & " and prioridadDocumento_codigo='ALTA'", "", "id", p_str_eid)

            If l_dtt_registros.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = l_dtt_registros.Rows(0)("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New equ_equipo(-1))
            End If

            ' The branch id stored on the document is taken from the loaded branch, which also
            ' supplies the delivery address.
            Dim objSucursalDestino As New ter_sucursal(p_int_idSucursal, p_int_idSucursal)
            .a_int_id_sucursal = objSucursalDestino.a_int_id

            .a_int_id_tercero_cliente = p_int_idTerceroDestino
            .a_str_asunto = p_asunto
            .a_str_direccionEntrega = objSucursalDestino.a_str_Direccion

            ' The subject text is also used as the document text.
            .a_str_documento = p_asunto
            .a_str_prefijo = New doc_subtipoDocumento(.a_int_id_subtipoDocumento, 0).a_str_prefijo

        End With

        Return p_obj_RS.f_strInsertar(p_str_uid, p_str_eid)

    End Function

    ''' <summary>
    ''' Same steps as f_str_crearRS, but for an input document of subtype 6 with the "ALTA" priority
    ''' of document type 5. Here the branch id is copied straight from the parameter; only the
    ''' address comes from the loaded branch.
    ''' </summary>
    Private Shared Function f_str_crearRE(ByRef p_obj_RE As doc_documento_entrada, ByVal p_int_idOT As Integer,
                                          ByRef p_fecha As Date, ByVal p_int_idTerceroDestino As Integer,
                                          ByVal p_int_idSucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_asunto As String) As String

        Dim ls_str_retorno As String = ""
        Dim l_obj_RE As doc_documento_entrada = p_obj_RE
        Dim l_dtt_registros As DataTable

        With l_obj_RE

            .a_dat_fecha_fh = Now
            .a_dat_fechaSugerida_fh = p_fecha
            .a_int_id_subtipoDocumento = 6 'Entradas por Servicio
            .a_int_id_documento = p_int_idOT

            .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
            .a_int_id_moneda = 1

            l_dtt_registros = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento=" & 5 & " and prioridadDocumento_codigo='ALTA'", "", "id", p_str_eid)

            If l_dtt_registros.Rows.Count > 0 Then
                .a_int_id_prioridadDocumento = l_dtt_registros.Rows(0)("id")
                .a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, .a_dat_fecha_fh, New equ_equipo(-1))
            End If

            Dim objSucursalDestino As New ter_sucursal(p_int_idSucursal, p_int_idSucursal)
            .a_int_id_sucursal = p_int_idSucursal

            .a_int_id_tercero_cliente = p_int_idTerceroDestino
            .a_str_asunto = p_asunto
            .a_str_direccionEntrega = objSucursalDestino.a_str_Direccion

            .a_str_documento = p_asunto
            .a_str_prefijo = New doc_subtipoDocumento(.a_int_id_subtipoDocumento, 0).a_str_prefijo

        End With

        Return p_obj_RE.f_strInsertar(p_str_uid, p_str_eid)

    End Function

    ''' <summary>
    ''' Decides whether a document is created: an installation always gets an output document.
    ''' Otherwise a destination owned by the company gets an input document and any other
    ''' destination gets an output document, but only when p_bool_regREST is set. The movement is
    ''' then recorded against that document, the hour meter is updated, and each child component is
    ''' processed recursively.
    ''' </summary>
    Public Shared Function f_str_registrarInstalacionOTraslado(ByVal p_obj_componente As equ_equipo, ByVal p_int_idTerceroDestino As Integer,
                                                               ByVal p_int_idSucursalDestino As Integer, p_int_idDocumento As Integer, p_dat_fechaMovimiento As Date,
                                                               p_str_observaciones As String, p_int_idUsuario As Integer, ByVal p_dbl_horometro As Double,
                                                               ByVal p_str_uid As String, ByVal p_str_eid As String,
                                                               Optional ByVal p_bool_esInstalacion As Boolean = False,
                                                               Optional ByVal p_bool_regREST As Boolean = False) As String

        Dim l_str_retorno As String = ""
        Dim l_int_idDocumentoInstalacionOTraslado As Integer = 0

        Dim l_obj_RS As New doc_documento_salida(p_int_idUsuario)
        Dim l_obj_RE As New doc_documento_entrada(p_int_idUsuario)

        Dim l_dtt_q As New DataTable

        'Si la instalación o traslado se hace a las instalaciones de un Cliente se creará un Reporte de Servicio para la instalación o traslado del Equipo.
        If p_bool_esInstalacion Then
            ' If the insert fails, its message stops the movement and the children.
            l_str_retorno = f_str_crearRS(l_obj_RS, p_int_idDocumento, p_dat_fechaMovimiento, p_int_idTerceroDestino,
                                p_int_idSucursalDestino, p_str_eid, p_str_uid, p_str_observaciones)
            l_int_idDocumentoInstalacionOTraslado = l_obj_RS.a_int_id
        Else
            'Si la instalación o traslado se hace a las oficinas o bodegas propias (puede ser en la misma ciudad o en otra ciudad) 
            'se creará una entrada de tipo Reporte de silla para la instalación o traslado del Equipo.
            If Sucursal.f_bol_sucursalEsEmpresaPropia(p_int_idSucursalDestino, p_str_eid) Then
                'Creacíon del una Instalación de tipo Entrada por Restalación
                If p_bool_regREST Then
                    l_str_retorno = f_str_crearRE(l_obj_RE, p_int_idDocumento, p_dat_fechaMovimiento, p_int_idTerceroDestino,
                                            p_int_idSucursalDestino, p_str_eid, p_str_uid, p_str_observaciones)
                    l_int_idDocumentoInstalacionOTraslado = l_obj_RE.a_int_id
                End If

            Else
                If p_bool_regREST Then
                    l_str_retorno = f_str_crearRS(l_obj_RS, p_int_idDocumento, p_dat_fechaMovimiento, p_int_idTerceroDestino,
                                        p_int_idSucursalDestino, p_str_eid, p_str_uid, p_str_observaciones)
                    l_int_idDocumentoInstalacionOTraslado = l_obj_RS.a_int_id
                End If
            End If

        End If

        If l_str_retorno = "" Then
            ' Example: a transfer with p_bool_regREST False creates no document, the id stays 0,
            ' and the movement is filed under p_int_idDocumento.
            If l_int_idDocumentoInstalacionOTraslado = 0 Then
                l_int_idDocumentoInstalacionOTraslado = p_int_idDocumento
            End If

            ' Equipment with no parent is moved standalone. A mounted component keeps its parent
            ' and goes through the dismount-then-mount path.
            If p_obj_componente.a_int_id_equipo = 0 Then
                l_str_retorno &= f_str_registrarMovimientoHaciaSucursal(p_obj_componente, p_int_idTerceroDestino,
                                   p_int_idSucursalDestino, l_int_idDocumentoInstalacionOTraslado, p_dat_fechaMovimiento, p_str_observaciones, p_int_idUsuario, p_dbl_horometro, 0, 0)
            Else
                l_str_retorno &= f_str_registrarMovimientoHaciaSucursalComponente(p_obj_componente, p_int_idTerceroDestino,
                      p_int_idSucursalDestino, l_int_idDocumentoInstalacionOTraslado, p_dat_fechaMovimiento, p_str_observaciones, p_int_idUsuario, p_dbl_horometro)
            End If

            ' The hour meter is updated only when the reading is not zero.
            If l_str_retorno = "" And p_dbl_horometro <> "0.0" And p_dbl_horometro <> "0" Then
                l_str_retorno &= f_str_actualizarHorometro(p_obj_componente.a_int_id, p_dbl_horometro, p_dat_fechaMovimiento, p_int_idUsuario)
            End If
        End If

        'Instalación y traslado de los componentes del equipo, sustituye instalación de componentes utilizando la checklist de instalación 
        If l_str_retorno = "" Then
            ' Children are the equipment whose parent id is this equipment, handled in ascending
            ' id order.
            l_dtt_q = equ_equipo.f_dttequ_equipos("id_equipo=" & p_obj_componente.a_int_id, "id asc", "id", p_str_eid)
            If Not IsNothing(l_dtt_q) Then
                Dim fila As DataRow
                For Each fila In l_dtt_q.Rows
                    ' Each child is reloaded by id, saved, and then moved. Reassigning the
                    ' parameter does not affect the caller's object.
                    p_obj_componente = New equ_equipo(fila("id"), p_int_idUsuario)
                    With p_obj_componente
                        .a_str_ubicacion = .a_str_ubicacion
                        .a_str_nombreContacto = .a_str_nombreContacto
                        .a_int_id_zona = .a_int_id_zona
                        .a_str_telefonoContacto = .a_str_telefonoContacto
                    End With
                    p_obj_componente.f_strActualizar()
                    ' After the first child error, later children are still saved but no longer
                    ' moved.
                    If l_str_retorno = String.Empty Then
                        ' The flags fall back to False, so children never get their own document
                        ' and use p_int_idDocumento. Children of the child are handled inside this
                        ' nested call.
                        l_str_retorno &= f_str_registrarInstalacionOTraslado(p_obj_componente, p_int_idTerceroDestino, p_int_idSucursalDestino, p_int_idDocumento,
                                                                    p_dat_fechaMovimiento, p_str_observaciones,
                                                                    p_int_idUsuario, p_dbl_horometro, p_str_uid, p_str_eid)
                    End If
                Next fila
            End If
        End If

        Return l_str_retorno

    End Function

    'Obtiene la información del documento de alquiler en el que se encuentra el Equipo Componente solicitado en la búsqueda.
    Public Shared Function f_dtt_alquilerDeEquipos(ByVal p_dtt_Equipos As DataTable, ByVal p_str_eid As String) As DataTable
        ' Adds the rental id and rental detail columns. It sends the ids of rows with a serial to
        ' f_str_alquilerDeEquiposDetalle, then walks the rows with a serial in table order. Each
        ' such row takes the next comma-separated entry by position, so the order and count of the
        ' entries must match those rows.
        Dim p_str_equipos_result As String = ""
        Dim p_str_listadoDocs As String = ""
        If p_dtt_Equipos.Columns.Contains("id_equipo") And p_dtt_Equipos.Rows.Count > 0 Then

            Dim index As Integer = 0

            p_dtt_Equipos.Columns.Add(New DataColumn("id_alquilerEquipo", GetType(String)))
            p_dtt_Equipos.Columns.Add(New DataColumn("detalleAlquilerEquipo", GetType(String)))
            Dim p_dtv_EquiposAlquilados As New DataView(p_dtt_Equipos, "equipo_serial <> ''", "", DataViewRowState.CurrentRows)
            p_str_equipos_result = Miscelanea.f_str_campoToComas(p_dtv_EquiposAlquilados.ToTable, "id_equipo", ",")
            p_str_listadoDocs = f_str_alquilerDeEquiposDetalle(p_str_equipos_result, p_str_eid)

            For Each miRegistro As DataRow In p_dtt_Equipos.Rows
                If Not miRegistro("equipo_serial").GetType Is GetType(DBNull) Then
                    Dim arrayDoc() As String = p_str_listadoDocs.Split(",")
                    Dim docsPorEquipo As String = arrayDoc(index)
                    ' An entry holds rental rows separated by dots, each as "id$detail", or just
                    ' "0" when the equipment has no rental.
                    For Each doc As String In docsPorEquipo.Split(".")
                        If doc.Contains("$") Then
                            ' Each pass overwrites the id, so the row keeps the id of the last
                            ' rental in the entry. Because rows come newest first, that is the
                            ' lowest id.
                            miRegistro("id_alquilerEquipo") = doc.Split("$")(0) ' id del documento de alquiler del equipo componente
                            miRegistro("detalleAlquilerEquipo") &= "," & doc.Split("$")(1) 'detalle del documento
                        Else
                            ' A "0" entry clears both columns.
                            miRegistro("id_alquilerEquipo") = 0
                            miRegistro("detalleAlquilerEquipo") = ""
                        End If
                    Next doc
                    If miRegistro("detalleAlquilerEquipo") <> "" Then
                        ' Drops the leading comma, so ",al X 01/02" becomes "al X 01/02".
                        miRegistro("detalleAlquilerEquipo") = miRegistro("detalleAlquilerEquipo").ToString.Substring(1)
                    End If
                    index += 1
                End If
            Next
        End If
        Return p_dtt_Equipos
    End Function

    'Obtiene el listado de documento de alquiler  y el detalle del alquiler de un listado de Equipos que se encuentra en Alquiler ó fueron alquilados
    Public Shared Function f_str_alquilerDeEquiposDetalle(ByVal p_str_Equipos As String, ByVal p_str_eid As String) As String
        ' Queries rental detail rows whose return date equals 1 Jan 1900 for the listed equipment,
        ' newest first. It returns one entry per listed equipment, in the input order and
        ' separated by commas. An empty input returns an empty string.
        Dim miregistroDetalleDoc As String = 0
        Dim registrosDetalleDoc As String = ""
        Dim listadoDocAlquiler As Data.DataTable = Nothing

        If p_str_Equipos <> "" Then

            listadoDocAlquiler = equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechaDevolucion_ff=" & Idae.f_str_fechaBD(#1/1/1900#) & " and id_equipo in (" & p_str_Equipos & ")", "id desc",
                                                                                "id,id_equipo,[id_documento.alquiler],fechaDespacho_ff,fechaDevolucion_ff,ter_tercero_tercero_nombreCorto as tercero", p_str_eid)


            If listadoDocAlquiler.Rows.Count > 0 Then
                For Each miEquipo As String In p_str_Equipos.Split(",")
                    ' Collects this equipment's rental rows, newest first.
                    Dim alquilerDeEquipo() As DataRow = listadoDocAlquiler.Select("id_equipo= '" & miEquipo & "'", "id desc")
                    If alquilerDeEquipo.Length > 0 Then
                        If alquilerDeEquipo.Length > 0 Then
                            miregistroDetalleDoc = ""
                            For Each miAlquilerDeEquipo As DataRow In alquilerDeEquipo
                                miregistroDetalleDoc &= ("." & miAlquilerDeEquipo("id"))
                                ' The detail starts with "al" when dispatch is already past, and
                                ' with "re" otherwise, followed by the third party's short name
                                ' and the dispatch date.
                                If miAlquilerDeEquipo("fechaDespacho_ff") < Now Then
                                    miregistroDetalleDoc &= "$al " & miAlquilerDeEquipo("tercero") & " " & FormatDateTime(miAlquilerDeEquipo("fechaDespacho_ff"), DateFormat.ShortDate)
                                Else
                                    miregistroDetalleDoc &= "$re " & miAlquilerDeEquipo("tercero") & " " & FormatDateTime(miAlquilerDeEquipo("fechaDespacho_ff"), DateFormat.ShortDate)
                                End If

                                Dim l_dat_fechaDevolucion As Date = miAlquilerDeEquipo("fechaDevolucion_ff")
                                If (l_dat_fechaDevolucion.Year > 1900) Then
                                    miregistroDetalleDoc &= " - " & l_dat_fechaDevolucion.Date
                                End If

                            Next
                            ' Removes the leading dot. For example, rows 30 and 21 become "30$al
                            ' ... .21$re ...".
                            miregistroDetalleDoc = miregistroDetalleDoc.Substring(1)
                        Else
                            miregistroDetalleDoc = -1
                        End If
                    Else
                        ' Equipment with no rental row gets "0", which the caller treats as no
                        ' rental.
                        miregistroDetalleDoc = 0
                    End If
                    If registrosDetalleDoc = "" Then
                        registrosDetalleDoc = miregistroDetalleDoc
                    Else
                        registrosDetalleDoc &= "," & miregistroDetalleDoc
                    End If
                Next
            Else
                ' With no rows at all, each equipment still gets a "0", so the input "5,8" returns
                ' "0,0" and the entries stay aligned with the caller's rows.
                For Each miEquipo As String In p_str_Equipos.Split(",")
                    If registrosDetalleDoc = "" Then
                        registrosDetalleDoc = 0
                    Else
                        registrosDetalleDoc &= "," & 0
                    End If
                Next
            End If

        End If
        Return registrosDetalleDoc
    End Function
End Class
