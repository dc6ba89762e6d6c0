' Shared Programacion functions that edit, cancel and generate technician programmings
' (samm_datos.ort_programacion records) tied to work orders. Programmings form groups: the first
' one saved in a batch gives its id to the id_programacion of the rest. f_int_perteneceAGrupo
' resolves that head, and cancellation can act on the whole group through it. Rows that the edit
' and generator paths insert or update themselves are first checked with f_int_validarHorario, and
' a nonzero result stops that save; the generator collects those results into a conflict table.
' Mail goes out through samm_notificacion.Correo, and the generator moves the work order's state
' forward after each successful insert.
Imports System.Data.Common
Imports System.Math

Imports capadatos
Imports capadatos.create_script.tablas

Partial Public Class Programacion

#Region "Query"
    ''' <summary>
    ''' Moves the work order's document state forward after a programming is saved. The target state
    ''' is looked up by code, after "APL" is rewritten to "REP", and is applied only when its
    ''' a_int_orden is greater than the current one. For example, a current orden of 4 and a target
    ''' orden of 2 leave the document untouched and return "". Otherwise the result of
    ''' f_str_cambiarEstadoDocumento is returned.
    ''' </summary>
    Private Shared Function f_str_cambiarEstadoDespuesDeProgramar(ByVal p_idOT As Integer, ByVal p_str_codigoEstado As String, _
                                         ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String) As String
        Dim _doc_documento As New samm_datos.doc_documento_ot(p_idOT, p_int_idUsuario)

        Dim _strEstadoAgenda As String = ""
        Dim _doc_estadoTipoDocActual As New samm_datos.doc_estadoTipoDocumento(_doc_documento.a_int_id_estadoTipoDocumento, p_int_idUsuario)

        ' A document currently in "APL" is always sent toward "REP", whatever code the caller
        ' asked for.
        If _doc_estadoTipoDocActual.a_str_estadoTipoDocumento_codigo = "APL" Then
            p_str_codigoEstado = "REP"
        End If

        Dim _obj_documento As New Documento
        Dim _doc_estadoTipoSiguiente As New samm_datos.doc_estadoTipoDocumento(_obj_documento.f_int_estadoDocumento(p_str_codigoEstado, enu_tipoDocumento.ot, p_str_eid), p_int_idUsuario)

        ' An equal orden also skips the change, so asking for the state the document already has
        ' does nothing.
        If _doc_estadoTipoDocActual.a_int_orden < _doc_estadoTipoSiguiente.a_int_orden Then
            _strEstadoAgenda = _obj_documento.f_str_cambiarEstadoDocumento( _
                                                    _doc_documento, _doc_estadoTipoSiguiente.a_int_id, _
                                                    p_str_eid, p_str_uid, p_int_idUsuario, p_str_eid, p_str_eid, "", Date.MinValue, True, _
                                                    Nothing, Nothing, Nothing)

        End If
        Return _strEstadoAgenda
    End Function
#End Region
    ''' <summary>
    ''' Rebuilds an existing programming for a new start, duration, technician list and optional
    ''' activity list. p_str_actividades holds "id@hours" entries joined by "|", and p_str_tecnicos
    ''' holds integer user ids joined by ",". Each technician gets one row per activity, or a single
    ''' row when the list is empty. Returns the last f_int_validarHorario result as text, so "0"
    ''' only says that the final check passed; earlier failures are not reported.
    ''' </summary>
    Public Shared Function f_str_editarProgramacion(ByVal p_int_idProgramacion As Integer, ByVal p_str_tecnicos As String, ByVal p_dat_diaPuntual As Date, _
                                                    ByVal p_dbl_duracion As Double, ByVal p_str_comentario As String, _
                                                    ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, _
                                                    ByVal p_str_carpetaTemp As String, ByVal p_str_actividades As String) As String
        Dim _str_resultado As String = ""
        Dim _bol_actualizadoSoloProgramacion As Boolean

        Dim _ort_programacion As New samm_datos.ort_programacion(p_int_idProgramacion, p_int_idUsuario)
        _bol_actualizadoSoloProgramacion = False

        Dim _int_resultadoHorario As Integer = 0

        Dim _obj_envioCorreo As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)

        ' Splitting an empty string still yields one element, so this is 1 when there are no
        ' activities and is never zero as a divisor.
        Dim _int_tamanioActividad As Integer = p_str_actividades.Split("|").Length

        Dim _dtt_programaciones As New DataTable

        Dim _arrayLi_actividadesAgendadas As New ArrayList

        Dim _int_idDocumentoOt As Integer = _ort_programacion.a_int_id_documento_ot

        Dim _bol_primeraFecha As Boolean

        Dim _dbl_tiempoTotal As Double

        Dim _obj_dtv_programaciones As DataView

        Dim _int_contadorTecnicosEditados As Integer
        Dim _int_nuevoId As Integer

        Dim _dbl_tiempoTotalAgendado As Double

        Dim _str_idActividad As String

        Dim _dr_programacion As DataRow

        Dim _ort_programacionAuxiliar As samm_datos.ort_programacion

        _bol_primeraFecha = False
        _dbl_tiempoTotal = 0
        _int_contadorTecnicosEditados = 0
        _int_nuevoId = 0
        _dbl_tiempoTotalAgendado = 0

        ' The columns are added without a type, so id, duracion and fecha_inicio hold text; ids
        ' are matched as text below and durations go through CDbl.
        _dtt_programaciones.Columns.Add("id")
        _dtt_programaciones.Columns.Add("duracion")
        _dtt_programaciones.Columns.Add("fecha_inicio")

        ' The key passed is the parent programming when the record belongs to a group, otherwise
        ' the record's own id.
        s_eliminarprogramado(IIf(_ort_programacion.a_int_id_programacion = 0, _
                                  _ort_programacion.a_int_id, _ort_programacion.a_int_id_programacion) _
                                  , p_int_idUsuario)

        _ort_programacion = Nothing

        '''
        ''' AQUI USO DOS FOR EACH 
        ''' EL PRIMER FOR EACH JUNTO CON EL IF PERMITE CALCULAR EL TIEMPOS SIN AGENDA
        ''' EL SECUNDO FOR EACH HACE EL INICIO DE LA INSERCION DE LA EDICION DE LAS PROGECCIONES INDIVIDUALES
        ''' O SI NO SE CUMPLE EL PRIMER BLOQUE FOR EACH O IF SE HACE BLOQUE ESTANDAR DE ACTUALIZACION DE AGENDA
        '''

        If p_str_actividades <> "" Then
            ' Each entry must contain "@" or the index 1 lookup throws; fecha_inicio stays empty
            ' until the activity is placed on the timeline.
            For Each _str_idActividad In p_str_actividades.Split("|")
                _dtt_programaciones.Rows.Add(_dtt_programaciones.NewRow)
                _dtt_programaciones.Rows(_dtt_programaciones.Rows.Count - 1)("id") = _str_idActividad.Split("@")(0)
                _dtt_programaciones.Rows(_dtt_programaciones.Rows.Count - 1)("duracion") = _str_idActividad.Split("@")(1)

                ' Zero-hour activities count as one unit toward _dbl_tiempoTotal, and the others
                ' add their hours. For "1@0|2@3" the total is 1 + 3 = 4.
                If _str_idActividad.Split("@")(1) = 0 Then
                    _dbl_tiempoTotal += 1
                    _dbl_tiempoTotalAgendado += 1
                Else
                    _dbl_tiempoTotal += _str_idActividad.Split("@")(1)
                End If

            Next
        End If

        If p_str_actividades <> "" Then
            _dbl_tiempoTotalAgendado *= p_dbl_duracion / p_str_actividades.Split("|").Length
        End If

        _obj_dtv_programaciones = _dtt_programaciones.DefaultView
        _obj_dtv_programaciones.RowStateFilter = DataViewRowState.CurrentRows

        ' Each technician id is converted to Integer as the loop reads it, so a non-numeric entry
        ' throws. _int_contadorTecnicosEditados counts rows across all technicians, not per
        ' technician.
        For Each _idUsuario As Integer In p_str_tecnicos.Split(",")

            If p_str_actividades <> "" Then
                For Each _str_actividad As String In p_str_actividades.Split("|")

                    ' Only the very first row, across all technicians, reloads the original record
                    ' by id. Every later row starts from a new ort_programacion built from
                    ' p_int_idUsuario.
                    If _int_contadorTecnicosEditados = 0 Then
                        _ort_programacion = New samm_datos.ort_programacion(p_int_idProgramacion, p_int_idUsuario)
                    Else
                        _ort_programacion = New samm_datos.ort_programacion(p_int_idUsuario)
                    End If
                    ' Both variables refer to the same object, so the fields set through the
                    ' auxiliary name are the ones f_int_validarHorario and the mail calls see.
                    _ort_programacionAuxiliar = _ort_programacion

                    ' An activity counts as new only while its id is missing from
                    ' _arrayLi_actividadesAgendadas. A duplicate id inside p_str_actividades is
                    ' therefore treated as already placed on its second occurrence.
                    If _arrayLi_actividadesAgendadas.Count = 0 Then
                        _bol_primeraFecha = True
                    Else
                        If Not _arrayLi_actividadesAgendadas.Contains(CInt(_str_actividad.Split("@")(0))) Then
                            _bol_primeraFecha = True
                        Else
                            _bol_primeraFecha = False
                        End If

                    End If


                    ' The first matching row supplies both the hours and any start stored for this
                    ' activity.
                    _obj_dtv_programaciones.RowFilter = "id ='" & CInt(_str_actividad.Split("@")(0)) & "'"

                    If _obj_dtv_programaciones.ToTable.Rows.Count > 0 Then
                        ' A positive p_dbl_duracion is shared out by weight. When the units sum to
                        ' zero or less, it is split evenly over the entries, so 6 h over 3 entries
                        ' gives 2 h each. A zero or negative p_dbl_duracion leaves each activity
                        ' with its own hours. If no row matches, a_dbl_duracion keeps whatever the
                        ' object was built with.
                        If p_dbl_duracion > 0 Then
                            If _dbl_tiempoTotal > 0 Then
                                If CDbl(_obj_dtv_programaciones.ToTable.Rows(0)("duracion")) = 0 Then
                                    ' Zero-hour activities get one unit's share of the whole
                                    ' duration, and the others get their hours' share of it,
                                    ' so the shares add up to the duration. With the example
                                    ' above, activity 1 gets 6 / 4 = 1.5 h and activity 2 gets
                                    ' 3 * 6 / 4 = 4.5 h.
                                    _ort_programacionAuxiliar.a_dbl_duracion = (1 * p_dbl_duracion) / _dbl_tiempoTotal
                                Else
                                    _ort_programacionAuxiliar.a_dbl_duracion = (CDbl(_obj_dtv_programaciones.ToTable.Rows(0)("duracion")) * p_dbl_duracion) / _dbl_tiempoTotal
                                End If

                            Else
                                _ort_programacionAuxiliar.a_dbl_duracion = p_dbl_duracion / _int_tamanioActividad
                            End If
                        Else
                            _ort_programacionAuxiliar.a_dbl_duracion = CDbl(_obj_dtv_programaciones.ToTable.Rows(0)("duracion"))
                        End If
                    End If


                    ' With a start of 08:00, a duration of 6 and "1@0|2@3", the first technician
                    ' gets activity 1 at 08:00 for 1.5 h and activity 2 at 09:30 for 4.5 h. A
                    ' second technician gets the same starts, 08:00 and 09:30.
                    If _bol_primeraFecha Then
                        _arrayLi_actividadesAgendadas.Add(CInt(_str_actividad.Split("@")(0)))
                        For Each _dr_programacion In _dtt_programaciones.Rows
                            If _dr_programacion("id") = CInt(_str_actividad.Split("@")(0)) Then
                                _dr_programacion("fecha_inicio") = p_dat_diaPuntual
                            End If

                        Next
                        _dtt_programaciones.AcceptChanges()

                        _ort_programacionAuxiliar.a_dat_desde_fh = p_dat_diaPuntual
                        ' Activities are laid end to end, so the next one starts where this
                        ' one ends. p_dat_diaPuntual is not reset between technicians; an activity
                        ' already placed for an earlier technician reuses its stored start.
                        p_dat_diaPuntual = p_dat_diaPuntual.AddHours(_ort_programacionAuxiliar.a_dbl_duracion)
                    Else
                        ' An activity with no row in the working table keeps the start the object
                        ' was built with.
                        If _obj_dtv_programaciones.ToTable.Rows.Count > 0 Then
                            _ort_programacionAuxiliar.a_dat_desde_fh = _obj_dtv_programaciones.ToTable.Rows(0)("fecha_inicio")
                        End If
                    End If

                    _ort_programacionAuxiliar.a_int_id_catalogo_actividad = _str_actividad.Split("@")(0)
                    _ort_programacionAuxiliar.a_int_id_documento_ot = _int_idDocumentoOt

                    _ort_programacionAuxiliar.a_int_id_tipoProgramacion = enu_tipoProgramacion.programada
                    _ort_programacionAuxiliar.a_str_comentario = p_str_comentario

                    ' The first row gets 0 here because _int_nuevoId is still 0. Every later row
                    ' points at the id recorded from that first save.
                    _ort_programacionAuxiliar.a_int_id_programacion = _int_nuevoId

                    ' A different technician turns the row into a new record: its id is cleared
                    ' before f_strInsertar, and the check uses the record's own eid rather than
                    ' p_str_eid.
                    If _ort_programacionAuxiliar.a_int_id_usuario <> _idUsuario Then 'VALIDACION DE LA NUEVA PROGRAMACION SI A OCURRIDO UN CAMBIO DE USUARIO TECNICO.

                        _ort_programacionAuxiliar.a_int_id_usuario = _idUsuario
                        _ort_programacionAuxiliar.a_int_id = 0

                        _int_resultadoHorario = f_int_validarHorario(_ort_programacion, enu_tipoProgramacion.reprogramada & "," & enu_tipoProgramacion.programada, _ort_programacion.f_str_getEid, False)

                        ' A nonzero check skips the save for this row only, and the loop goes on
                        ' with the next activity.
                        If _int_resultadoHorario = 0 Then
                            _str_resultado &= _ort_programacionAuxiliar.f_strInsertar(p_str_uid, p_str_eid)
                            If _int_contadorTecnicosEditados = 0 Then
                                _int_nuevoId = _ort_programacionAuxiliar.a_int_id
                            End If
                        End If
                    Else
                        ' This flag is never cleared. Once set, it stops the deactivation of the
                        ' original for this technician and every later one.
                        _bol_actualizadoSoloProgramacion = True

                        _int_resultadoHorario = f_int_validarHorario(_ort_programacion, enu_tipoProgramacion.reprogramada & "," & enu_tipoProgramacion.programada, p_str_eid, False)

                        If _int_resultadoHorario = 0 Then
                            ' A row whose technician is unchanged is updated when it already has
                            ' an id and inserted when it has none.
                            If _ort_programacionAuxiliar.a_int_id = 0 Then
                                _str_resultado &= _ort_programacionAuxiliar.f_strInsertar(p_str_uid, p_str_eid)
                            Else

                                _str_resultado &= _ort_programacionAuxiliar.f_strActualizar()
                            End If
                            If _int_contadorTecnicosEditados = 0 Then
                                _int_nuevoId = _ort_programacionAuxiliar.a_int_id
                            End If
                        End If
                    End If

                    ' The counter moves after every row, saved or not. Only the very first row can
                    ' reuse the original record or set _int_nuevoId, so if that row fails its
                    ' check, no later row gets a parent id.
                    _ort_programacionAuxiliar = Nothing
                    _int_contadorTecnicosEditados += 1
                    _bol_primeraFecha = False

                Next
            Else
                ' Without activities, the original record is reloaded for each technician and
                ' given the new start, the whole duration and no parent.
                _ort_programacion = New samm_datos.ort_programacion(p_int_idProgramacion, p_int_idUsuario)
                With _ort_programacion
                    .a_dat_desde_fh = p_dat_diaPuntual
                    .a_dbl_duracion = p_dbl_duracion
                    .a_str_comentario = p_str_comentario
                    .a_int_id_programacion = 0

                    If .a_int_id_usuario <> _idUsuario Then 'VALIDACION DE LA NUEVA PROGRAMACION SI A OCURRIDO UN CAMBIO DE USUARIO TECNICO.
                        .a_int_id_usuario = _idUsuario
                        .a_int_id = 0

                        _int_resultadoHorario = f_int_validarHorario(_ort_programacion, enu_tipoProgramacion.reprogramada & "," & enu_tipoProgramacion.programada, _ort_programacion.f_str_getEid, False)

                        If _int_resultadoHorario = 0 Then _str_resultado &= .f_strInsertar(p_str_uid, p_str_eid)
                    Else
                        _bol_actualizadoSoloProgramacion = True

                        _int_resultadoHorario = f_int_validarHorario(_ort_programacion, enu_tipoProgramacion.reprogramada & "," & enu_tipoProgramacion.programada, p_str_eid, False)

                        If _int_resultadoHorario = 0 Then
                            _str_resultado &= .f_strActualizar
                        End If

                    End If
                End With
            End If

            ' _str_resultado gathers the strings returned by every save so far. This technician's
            ' mail goes out only while all of them are empty, and it describes the object last
            ' held in _ort_programacion.
            If _str_resultado = "" Then
                _obj_envioCorreo.f_str_envioCorreoProgramacion(_ort_programacion, p_str_carpetaTemp, p_str_eid, p_str_uid, p_int_idUsuario)
            End If

            ' Runs for each technician while no row so far has updated the original in place.
            ' The original programming is reloaded, deactivated and a cancellation mail is sent.
            If Not _bol_actualizadoSoloProgramacion Then

                _ort_programacion = New samm_datos.ort_programacion(p_int_idProgramacion, p_int_idUsuario)

                _ort_programacion.a_bol_active = False
                _ort_programacion.f_strActivar()

                _obj_envioCorreo.f_str_envioCorreoCancelaProgramacion(_ort_programacion, p_str_eid, p_str_uid, p_int_idUsuario)
            End If

        Next

        Return CStr(_int_resultadoHorario)

    End Function

    ''' <summary>
    ''' Cancels a programming, or its whole group when p_bol_eliminarGrupo is set and
    ''' f_int_perteneceAGrupo finds one. Each affected row is reloaded, given the motive and the
    ''' cancelada type, and saved with f_strActualizar, and the returned strings are concatenated.
    ''' Cancellation mail goes to each row's own uid, and only if f_bol_validarEnviodeCorreos
    ''' returned True once at the start.
    ''' </summary>
    Public Shared Function f_str_cancelarProgramacion(ByVal p_int_idProgramacion As Integer, ByVal p_int_idMotivo As Integer, _
                                                      ByVal p_bol_eliminarGrupo As Boolean, _
                                                      ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String

        Dim _obj_envioCorreo As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
        Dim _bol_bandera As Boolean


        Dim _ort_programacion As New samm_datos.ort_programacion(p_int_idProgramacion, p_int_idUsuario)

        Dim _str_resultado As String = ""

        _bol_bandera = _obj_envioCorreo.f_bol_validarEnviodeCorreos()

        Dim temp As Integer = f_int_perteneceAGrupo(_ort_programacion, p_str_eid)

        ' A record outside any group (temp = 0), or a caller that does not ask for the group,
        ' falls to the single-row branch.
        If temp > 0 And p_bol_eliminarGrupo Then

            ' The filter picks the group head itself (id = temp) and every row whose
            ' id_programacion is temp, so the row passed in is cancelled here through its own
            ' reload.
            Dim dt As DataTable = samm_datos.ort_programacion.f_dttort_programaciones("id=" & temp & " or (id_programacion=" & temp & ")", "seg_usuario_nombre", "id,seg_usuario_nombre as tecnico,desde_fh,duracion", p_str_eid)

            For Each row As DataRow In dt.Rows

                _ort_programacion = New samm_datos.ort_programacion(row("id"), p_int_idUsuario)

                _ort_programacion.a_int_id_motivoCancelacion = p_int_idMotivo
                _ort_programacion.a_int_id_tipoProgramacion = enu_tipoProgramacion.cancelada
                _str_resultado += _ort_programacion.f_strActualizar()

                If _bol_bandera Then
                    _obj_envioCorreo.f_str_envioCorreoCancelaProgramacion(_ort_programacion, p_str_eid, _ort_programacion.f_str_getUid, p_int_idUsuario)
                End If

            Next
        Else

            _ort_programacion.a_int_id_motivoCancelacion = p_int_idMotivo
            _ort_programacion.a_int_id_tipoProgramacion = enu_tipoProgramacion.cancelada
            _str_resultado = _ort_programacion.f_strActualizar()

            If _bol_bandera Then
                _obj_envioCorreo.f_str_envioCorreoCancelaProgramacion(_ort_programacion, p_str_eid, _ort_programacion.f_str_getUid, p_int_idUsuario)
            End If
        End If

        Return _str_resultado

    End Function

    ''' <summary>
    ''' Returns the id that heads a programming's group, or 0 when it belongs to none. A row with a
    ''' parent returns the parent. A row without one returns its own id only if some row names it as
    ''' parent. For example, row 10 with id_programacion 7 gives 7, row 7 with children gives 7, and
    ''' a lone row 12 gives 0.
    ''' </summary>
    Public Shared Function f_int_perteneceAGrupo(ByVal p_obj_programacion As samm_datos.ort_programacion, _
                                                 ByVal p_str_eid As String) As Integer

        If p_obj_programacion.a_int_id_programacion > 0 Then
            Return p_obj_programacion.a_int_id_programacion
        Else
            ' Only the presence of child rows matters, so only the id column is fetched.
            Dim dt As DataTable = samm_datos.ort_programacion.f_dttort_programaciones("id_programacion=" & p_obj_programacion.a_int_id, "", "id", p_str_eid)

            If dt.Rows.Count > 0 Then
                Return p_obj_programacion.a_int_id
            Else
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Builds and inserts one active reporte_tecnico programming, labelled "mob|" plus the report
    ''' number, so report 15 gives "mob|15". p_str_licencia and the literal "01" fill the two
    ''' f_strInsertar slots that the other calls fill with p_str_uid and p_str_eid, and the insert's
    ''' string result is returned.
    ''' </summary>
    Public Shared Function f_dtt_generarProgramacion(ByVal p_str_fechaInicio As Date, _
                                                ByVal p_int_duracion As Double, ByVal p_int_ot As Integer, _
                                                ByVal p_int_usuario As Integer, ByVal p_int_actividad As Integer, ByVal p_int_reporte As Integer, _
                                                ByVal p_str_licencia As String) As String

        Dim _obj_programacion As New samm_datos.ort_programacion(p_int_usuario)

        _obj_programacion.a_int_id_catalogo_actividad = p_int_actividad
        _obj_programacion.a_bol_active = True
        ' The duration is rounded to 3 places.
        _obj_programacion.a_dbl_duracion = Math.Round(p_int_duracion, 3)
        _obj_programacion.a_dat_desde_fh = p_str_fechaInicio
        _obj_programacion.a_int_id_documento_ot = p_int_ot
        _obj_programacion.a_str_programacion = "mob|" & p_int_reporte
        _obj_programacion.a_int_id_tipoProgramacion = enu_tipoProgramacion.reporte_tecnico
        _obj_programacion.a_int_id_usuario = p_int_usuario

        Return _obj_programacion.f_strInsertar(p_str_licencia, "01")

    End Function

    ''' <summary>
    ''' Generates recurring programmings for each technician over a date range and returns a table
    ''' of schedule conflicts. Nothing is generated unless p_int_periodoSemanas is above 0;
    ''' otherwise an empty table comes back. Dates are walked day by day for each technician in
    ''' turn, and only weekdays found in p_intV_diasSeleccionados are scheduled. After each Sunday
    ''' the walk jumps ahead, so that one week in every p_int_periodoSemanas is covered.
    ''' </summary>
    Public Shared Function f_dtt_generarGrupoProgramacion(ByVal p_dat_fechaInicial As Date, ByVal p_dat_fechaFinal As Date, _
                                                     ByVal p_dat_horaInicial As Date, ByVal p_dat_horaFin As Date, _
                                                     ByVal p_int_periodoSemanas As Integer, ByVal p_str_tecnicos As String, _
                                                    ByVal p_intV_diasSeleccionados As Array, ByVal p_enu_tipoProgramacion As enu_tipoProgramacion, _
                                                    ByVal p_str_comentario As String, _
                                                    ByVal p_str_motivo As String, ByVal p_int_idOT As Integer, _
                                                    ByVal p_str_carpetaTemp As String, _
                                                    ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, _
                                                    ByVal p_str_eid As String, ByVal p_str_actividades As String, Optional ByVal p_dbl_duracion As Double = 0) _
                                                                                                                             As DataTable

        ' Only the date part is kept, so that the time of p_dat_horaInicial can be added on top.
        Dim _dat_fechaAuxiliar As Date = p_dat_fechaInicial.Date

        Dim _int_idUsuarioCruce As Integer = 0
        Dim _dtt_mensajesCruce As New DataTable

        Dim _dtt_mensajesModificacion As New DataTable

        Dim _dtt_mensajesCanceladas As New DataTable

        Dim _int_resultado As Integer = 0
        ' _int_nuevoID holds the id of the first programada or reprogramada row inserted. It is
        ' shared across dates and technicians, so every later row of those types becomes that
        ' row's child.
        Dim _int_nuevoID As Integer = 0


        _dtt_mensajesCruce.Columns.Add("Nombre")
        _dtt_mensajesCruce.Columns.Add("Hora de Cruce")
        _dtt_mensajesCruce.Columns.Add("Motivo")

        _dtt_mensajesModificacion.Columns.Add("Nombre")
        _dtt_mensajesModificacion.Columns.Add("Fecha Modificada")
        _dtt_mensajesModificacion.Columns.Add("Fecha de Cruce")
        _dtt_mensajesModificacion.Columns.Add("Motivo")

        If p_int_periodoSemanas > 0 Then ' GENERAR PROGRAMACION SI PERIODO SEMANAS ES MAYOR A 0 QUIERE DECIR QUE TODA LA PROGRAMACION SERA TIPO PREVENTIVA
            For _i As Integer = 0 To p_str_tecnicos.Split(",").Length - 1

                While _dat_fechaAuxiliar <= p_dat_fechaFinal

                    If Not Array.IndexOf(p_intV_diasSeleccionados, _dat_fechaAuxiliar.DayOfWeek) = -1 Then

                        If p_str_actividades = "" Then
                            Dim _ort_programacion As New samm_datos.ort_programacion(p_int_idUsuario)

                            With _ort_programacion

                                .a_dat_desde_fh = _dat_fechaAuxiliar.AddHours(p_dat_horaInicial.TimeOfDay.TotalHours)

                                ' An end hour before the start hour means the slot runs past
                                ' midnight. Without an explicit duration, the length computed
                                ' here runs to the end hour on the next day.
                                If p_dat_horaFin < p_dat_horaInicial Then
                                    ' With p_dat_horaInicial at 22:00 and p_dat_horaFin at 06:00
                                    ' on the same date, 06:00 the next day minus 22:00 gives 8
                                    ' hours. A nonzero p_dbl_duracion overrides either computed
                                    ' length.
                                    Dim _dat_fechaAuxiliarUno As Date = p_dat_horaFin.AddDays(1)
                                    If p_dbl_duracion <> 0 Then
                                        .a_dbl_duracion = p_dbl_duracion
                                    Else
                                        .a_dbl_duracion = (_dat_fechaAuxiliarUno - p_dat_horaInicial).TotalHours
                                    End If

                                Else
                                    If p_dbl_duracion <> 0 Then
                                        .a_dbl_duracion = p_dbl_duracion
                                    Else
                                        .a_dbl_duracion = (p_dat_horaFin - p_dat_horaInicial).TotalHours
                                    End If
                                End If

                                ' The label uses the acting user, not the technician, and this
                                ' query must return a row or Rows(0) throws. A work order with
                                ' prefijo "OT" and documento_numero "125" gives the user name
                                ' followed by "_OT-125".
                                Dim _dtt_usuarioTecnico As DataTable = samm_datos.seg_usuario.f_dttseg_usuarios("id =" & p_int_idUsuario, , , p_str_eid)

                                Dim _dtt_ordenTrabajo As DataTable = samm_datos.doc_documento.f_dttdoc_documentos("id=" & p_int_idOT, , , p_str_eid)

                                Dim _str_documento_nombreUsuario As String = _dtt_usuarioTecnico.Rows(0)("usuario")

                                If _dtt_ordenTrabajo.Rows.Count > 0 Then

                                    Dim _str_documento_numero As String = _dtt_ordenTrabajo.Rows(0)("documento_numero")

                                    Dim _str_prefijo As String = _dtt_ordenTrabajo.Rows(0)("prefijo")

                                    .a_str_programacion = _str_documento_nombreUsuario & "_" & _str_prefijo & "-" & _str_documento_numero

                                Else

                                    .a_str_programacion = _str_documento_nombreUsuario

                                End If

                                .a_int_id_tipoProgramacion = p_enu_tipoProgramacion
                                .a_str_comentario = p_str_comentario

                                ' The list entry is converted to Integer on assignment, so a
                                ' non-numeric technician id throws here.
                                .a_int_id_usuario = p_str_tecnicos.Split(",")(_i)
                                _int_idUsuarioCruce = .a_int_id_usuario

                                ' Each type sets its own fields and checks overlaps against its
                                ' own set of types. Programada and reprogramada rows are checked
                                ' against both of those types, and incapacitada rows only against
                                ' incapacitada. Incapacitada and reprogramada rows replace the
                                ' label with p_str_motivo.
                                If .a_int_id_tipoProgramacion = enu_tipoProgramacion.programada Then

                                    .a_int_id_documento_ot = p_int_idOT

                                    If _int_nuevoID > 0 Then
                                        .a_int_id_programacion = _int_nuevoID
                                    End If

                                    _int_resultado = f_int_validarHorario(_ort_programacion, enu_tipoProgramacion.programada & "," & enu_tipoProgramacion.reprogramada, _ort_programacion.f_str_getEid, False)

                                ElseIf .a_int_id_tipoProgramacion = enu_tipoProgramacion.incapacitada Then

                                    .a_str_programacion = p_str_motivo

                                    _int_resultado = f_int_validarHorario(_ort_programacion, enu_tipoProgramacion.incapacitada, _ort_programacion.f_str_getEid, False)

                                ElseIf .a_int_id_tipoProgramacion = enu_tipoProgramacion.reprogramada Then

                                    If _int_nuevoID > 0 Then
                                        .a_int_id_programacion = _int_nuevoID
                                    End If

                                    .a_str_programacion = p_str_motivo

                                    _int_resultado = f_int_validarHorario(_ort_programacion, enu_tipoProgramacion.programada & "," & enu_tipoProgramacion.reprogramada, _ort_programacion.f_str_getEid, False)

                                End If

                                If _int_resultado = 0 Then

                                    .f_strInsertar(p_str_uid, p_str_eid)

                                    ' Only the first successful programada or reprogramada insert
                                    ' sets _int_nuevoID, so an incapacitada row never becomes a
                                    ' group head.
                                    If _int_nuevoID = 0 And (.a_int_id_tipoProgramacion = enu_tipoProgramacion.reprogramada Or .a_int_id_tipoProgramacion = enu_tipoProgramacion.programada) Then
                                        _int_nuevoID = .a_int_id
                                    End If

                                    If .a_int_id_tipoProgramacion = enu_tipoProgramacion.incapacitada Or .a_int_id_tipoProgramacion = enu_tipoProgramacion.programada _
                                        Or .a_int_id_tipoProgramacion = enu_tipoProgramacion.reprogramada Then
                                        Dim _obj_envioCorreo As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)

                                        If _obj_envioCorreo.f_bol_validarEnviodeCorreos() Then
                                            _obj_envioCorreo.f_str_envioCorreoProgramacion(_ort_programacion, _
                                                                                    p_str_carpetaTemp, p_str_eid, p_str_uid, p_int_idUsuario)

                                        End If

                                        ' This runs after every successful insert of these types.
                                        ' Once the order has reached or passed "PRO", repeated
                                        ' calls leave it alone.
                                        f_str_cambiarEstadoDespuesDeProgramar(p_int_idOT, "PRO", p_int_idUsuario, p_str_uid, p_str_eid)

                                    End If
                                Else
                                    _dtt_mensajesCruce.Rows.Add(f_dtr_MensajeCruceProgramacion(_int_resultado, _dtt_mensajesCruce))
                                End If

                            End With

                        Else

                            Dim _dat_fechaAuxiliarDos As Date
                            Dim _dbl_duracionPorMedia As Double
                            Dim _int_programciones As Integer

                            ' Same length rule as the branch above, including the past-midnight
                            ' case.
                            If p_dat_horaFin < p_dat_horaInicial Then
                                Dim _dat_fechaAuxiliarUno As Date = p_dat_horaFin.AddDays(1)
                                If p_dbl_duracion <> 0 Then
                                    _dbl_duracionPorMedia = p_dbl_duracion
                                Else
                                    _dbl_duracionPorMedia = (_dat_fechaAuxiliarUno - p_dat_horaInicial).TotalHours
                                End If

                            Else
                                If p_dbl_duracion <> 0 Then
                                    _dbl_duracionPorMedia = p_dbl_duracion
                                Else
                                    _dbl_duracionPorMedia = (p_dat_horaFin - p_dat_horaInicial).TotalHours
                                End If
                            End If


                            ' The start is rebuilt from text using the date plus the hour and
                            ' minute of p_dat_horaInicial. Seconds are dropped, and CDate parses
                            ' the text with the current culture.
                            _dat_fechaAuxiliarDos = CDate(_dat_fechaAuxiliar.Date & " " & p_dat_horaInicial.Hour & ":" & p_dat_horaInicial.Minute)

                            _int_programciones = f_int_agregarProgramacionIndividual(p_int_idOT, p_str_tecnicos.Split(",")(_i), _dat_fechaAuxiliarDos, _dbl_duracionPorMedia _
                                                                                , p_str_comentario, "PRO", p_int_idUsuario _
                                                                              , p_str_uid, p_str_eid, p_str_carpetaTemp, p_str_actividades)


                            ' A nonzero return from f_int_agregarProgramacionIndividual is
                            ' reported as a conflict, as in the single-row branch.
                            If Not _int_programciones = 0 Then
                                _dtt_mensajesCruce.Rows.Add(f_dtr_MensajeCruceProgramacion(_int_programciones, _dtt_mensajesCruce))
                            End If

                        End If

                    End If


                    ' After each Sunday, the walk skips (p_int_periodoSemanas - 1) whole weeks
                    ' before stepping to the next day. With a period of 2, the Sunday that ends
                    ' the first week jumps 7 days and then 1 more, landing on the Monday of the
                    ' week after next. A period of 1 gives consecutive weeks.
                    If _dat_fechaAuxiliar.DayOfWeek = DayOfWeek.Sunday Then
                        _dat_fechaAuxiliar = _dat_fechaAuxiliar.AddDays(((p_int_periodoSemanas - 1) * 7))
                    End If
                    _dat_fechaAuxiliar = _dat_fechaAuxiliar.AddDays(1)

                End While

                ' Each technician restarts the walk from the first date, so all technicians get
                ' the same dates.
                _dat_fechaAuxiliar = p_dat_fechaInicial.Date

            Next

        End If

        Return _dtt_mensajesCruce

    End Function

    ''' <summary>
    ''' Appends one conflict row, built by f_dtr_MensajeCruceProgramacion from t_int_progC, to p_dtt
    ''' and returns the same table the caller passed in.
    ''' </summary>
    Public Shared Function f_dtt_programacionesCruzadasMsg(ByVal t_int_progC As Integer, ByVal p_dtt As DataTable) As DataTable

        p_dtt.Rows.Add(f_dtr_MensajeCruceProgramacion(t_int_progC, p_dtt))
        Return p_dtt

    End Function

End Class
