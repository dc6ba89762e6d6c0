' Reverses and reshapes technical reports. Deletion walks each OT of a report, takes each activity
' programming's hours and cost back off the matching OT item and support item, and deactivates the
' programming. It then deactivates the traceability rows, expense details, expense, the report
' itself and the equipment attributes. Adding or removing a technician clones or deactivates the
' report's programmings and hands the list to f_str_agregaItemDocumentoActividad and
' f_str_actualizarProgramacionesBD before re-liquidating with f_bol_liquidarOTREP. Moving a report
' to another OT repoints programmings, traceability and expense links. Most methods build a string
' result and only go on to later steps while it stays empty.
Imports capadatos
Imports capadatos.samm_datos
Partial Public Class Reporte
    ''' <summary>
    ''' Deletes a report in dependency order: it reverses the OT item and support figures per
    ''' programming first, then deactivates children such as traceability and expense details before
    ''' their parents, and the report itself near the end. The returned string collects the messages
    ''' of the individual activation calls.
    ''' </summary>
    Public Shared Function f_str_eliminarReporteTecnico(ByVal p_int_idReporteTecnico As Integer, _
                                                        ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
        Dim l_dt_gastosGasto As DataTable
        Dim l_dt_gastosDocumento As DataTable
        Dim l_dt_trazabilidad As DataTable
        Dim l_str_result As String = ""
        ' Comma-separated OT ids; the same string feeds the SQL IN clause below and the per-OT
        ' Split loop.
        Dim l_str_ot As String = Reporte.f_str_OTsPorReporte(p_int_idReporteTecnico, p_str_eid)
        Dim l_obj_reporte As ort_reporteTecnico
        Dim l_dv_programaciones As DataView
        Dim l_dv_itemDocumento As DataView
        Dim l_dt_equipAtributo As DataTable

        ' An empty list becomes "0", so "in (0)" is still valid SQL and the loop runs once for id
        ' 0 instead of building "in ()".
        If l_str_ot = "" Then
            l_str_ot = 0
        End If

        ' Loaded up front because its expense id is needed after the report has been deactivated
        ' further down.
        l_obj_reporte = New ort_reporteTecnico(p_int_idReporteTecnico, p_int_idUsuario)

        l_dt_gastosGasto = New DataTable
        l_dt_gastosDocumento = New DataTable
        l_dt_equipAtributo = New DataTable

        ' Type-6 programmings of this report on its OTs, only id and OT columns; the view is
        ' re-filtered per OT below and each row is reloaded as a full object.
        l_dv_programaciones = New DataView(ort_programacion.f_dttort_programaciones("id_tipoProgramacion=" & 6 & " and id_reporteTecnico=" & p_int_idReporteTecnico & " and [id_documento.ot] in (" & l_str_ot & ")", _
                                                                                    "", "id,[id_documento.ot]", p_str_eid))


        ' Fetched before the loop; these rows are deactivated only after all OTs have been
        ' processed.
        l_dt_trazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("id_reporteTecnico=" & p_int_idReporteTecnico & "", "", "", p_str_eid)

        l_dv_programaciones.RowStateFilter = DataViewRowState.CurrentRows

        For Each l_str_idOT In l_str_ot.Split(",")
            ' One view per OT of its item documents whose catalogue is the activity of an active
            ' type-6 programming of this report; it is narrowed per programming below.
            l_dv_itemDocumento = New DataView(doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_str_idOT & " and id_catalogo in (select [id_catalogo.actividad] from ort_programacion where active = 1 and id_tipoProgramacion=" & _
                                                                                        6 & " and id_reporteTecnico=" & p_int_idReporteTecnico & " )", "", "id,id_catalogo,id_documento", p_str_eid))
            ' ToTable copies just the rows of this OT, so the inner loop does not depend on later
            ' RowFilter changes to the view.
            l_dv_programaciones.RowFilter = "id_documento.ot='" & l_str_idOT & "'"
            With l_dv_programaciones.ToTable
                For Each l_dr_prog As DataRow In .Rows
                    Dim l_dbl_costoExtra As Double
                    ' Reloads the full programming to get its duration, start time, cost, activity
                    ' catalogue and support item.
                    Dim l_obj_prog As New ort_programacion(l_dr_prog("id"), p_int_idUsuario)
                    Dim l_int_idTipoDocumento As Integer
                    ' Matches the item on OT and activity catalogue; if several items match, only
                    ' the first one is adjusted.
                    l_dv_itemDocumento.RowFilter = "id_documento='" & l_obj_prog.a_int_id_documento_ot & "' and id_catalogo=" & l_obj_prog.a_int_id_catalogo_actividad

                    If l_dv_itemDocumento.Count > 0 Then
                        Dim l_obj_itemDocumento As New doc_itemDocumento(l_dv_itemDocumento(0)("id"), p_int_idUsuario)
                        ' Undoes the executed quantity and the hour split. Example: duration 8
                        ' with 2 night and 0 holiday hours lowers executed by 8, night by 2,
                        ' holiday by 0 and ordinary by 8-0-2=6.
                        l_obj_itemDocumento.a_dbl_cantidadEjecutado -= l_obj_prog.a_dbl_duracion
                        l_obj_itemDocumento.a_dbl_horasNocturnas -= Aplicacion.f_dbl_horasNocturnas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid)
                        l_obj_itemDocumento.a_dbl_horasFestivas -= Aplicacion.f_dbl_horasFestivas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid)
                        l_obj_itemDocumento.a_dbl_horasOrdinales -= (l_obj_prog.a_dbl_duracion - Aplicacion.f_dbl_horasFestivas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid) - Aplicacion.f_dbl_horasNocturnas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid))
                        ' The item's cost field is not changed on the object; the reduced cost,
                        ' for example 500-120=380, is passed to the save call as an argument.
                        l_dbl_costoExtra = l_obj_itemDocumento.a_dbl_costoEjecutado - l_obj_prog.a_dbl_costo
                        ' Looks up the item's document type, which the save call below needs.
                        l_int_idTipoDocumento = New doc_documento(l_obj_itemDocumento.a_int_id_documento, -1).a_int_id_tipodocumento

                        ' Clamps each total to zero, so removing more hours than were recorded
                        ' never leaves negative figures.
                        If l_obj_itemDocumento.a_dbl_cantidadEjecutado < 0 Then
                            l_obj_itemDocumento.a_dbl_cantidadEjecutado = 0
                        End If
                        If l_obj_itemDocumento.a_dbl_horasNocturnas < 0 Then
                            l_obj_itemDocumento.a_dbl_horasNocturnas = 0
                        End If
                        If l_obj_itemDocumento.a_dbl_horasFestivas < 0 Then
                            l_obj_itemDocumento.a_dbl_horasFestivas = 0
                        End If
                        If l_obj_itemDocumento.a_dbl_horasOrdinales < 0 Then
                            l_obj_itemDocumento.a_dbl_horasOrdinales = 0
                        End If

                        ' Persists the adjusted item together with the document type and the
                        ' reduced cost computed above.
                        Documento.f_str_guardarItemDocumento(l_obj_itemDocumento, l_int_idTipoDocumento, False, Nothing, l_obj_itemDocumento.f_str_getUid, _
                                                             p_str_eid, p_int_idUsuario, True, l_dbl_costoExtra, 0, "")
                    End If

                    ' A linked support item gets the same reversal; here the cost is subtracted
                    ' directly on the object.
                    If l_obj_prog.a_int_id_soporteItemDocumento > 0 Then
                        Dim l_obj_soporte As New doc_soporteItemDocumento(l_obj_prog.a_int_id_soporteItemDocumento, p_int_idUsuario)
                        l_obj_soporte.a_dbl_duracionEjecutada -= l_obj_prog.a_dbl_duracion
                        l_obj_soporte.a_dbl_horasFestivas -= Aplicacion.f_dbl_horasFestivas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid)
                        l_obj_soporte.a_dbl_horasNocturnas -= Aplicacion.f_dbl_horasNocturnas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid)
                        l_obj_soporte.a_dbl_horasOrdinales -= (l_obj_prog.a_dbl_duracion - Aplicacion.f_dbl_horasFestivas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid) - Aplicacion.f_dbl_horasNocturnas(l_obj_prog.a_dbl_duracion, l_obj_prog.a_dat_desde_fh, p_str_eid))
                        l_obj_soporte.a_dbl_Costo -= l_obj_prog.a_dbl_costo

                        ' Same clamping to zero as for the item document.
                        If l_obj_soporte.a_dbl_duracionEjecutada < 0 Then
                            l_obj_soporte.a_dbl_duracionEjecutada = 0
                        End If
                        If l_obj_soporte.a_dbl_horasNocturnas < 0 Then
                            l_obj_soporte.a_dbl_horasNocturnas = 0
                        End If
                        If l_obj_soporte.a_dbl_horasFestivas < 0 Then
                            l_obj_soporte.a_dbl_horasFestivas = 0
                        End If
                        If l_obj_soporte.a_dbl_horasOrdinales < 0 Then
                            l_obj_soporte.a_dbl_horasOrdinales = 0
                        End If

                        l_obj_soporte.f_strActualizar(Nothing)
                    End If

                    ' Deactivates the programming only after its figures are reversed, then
                    ' retotals the OT so its document totals reflect the removal.
                    l_obj_prog.a_bol_active = False
                    l_str_result &= l_obj_prog.f_strActivar(Nothing)
                    l_str_result &= Documento.f_str_totalizarDocumento(l_str_idOT, False, p_str_eid, p_int_idUsuario)
                Next
            End With
            ' Re-liquidates each OT once, after all of its programmings are handled; the boolean
            ' result is not checked.
            Reporte.f_bol_liquidarOT(l_str_idOT, p_int_idUsuario)
        Next

        ' Deactivates every traceability row recorded against the report.
        For Each l_dr As DataRow In l_dt_trazabilidad.Rows
            Dim l_obj_trazabilidad As New equ_trazabilidad(l_dr("id"), p_int_idUsuario)
            l_obj_trazabilidad.a_bol_active = False
            l_str_result = l_obj_trazabilidad.f_strActivar(Nothing)
        Next
        ' The expense linked to the report; its OT links are deactivated first, then its details,
        ' then the expense itself.
        Dim l_obj_gasto As New gas_gasto(l_obj_reporte.a_int_id_gasto, p_int_idUsuario)
        l_dt_gastosGasto = gas_detalleGasto.f_dttgas_detalleGastos("id_gasto=" & l_obj_gasto.a_int_id, "", "", p_str_eid)
        For Each l_dr As DataRow In l_dt_gastosGasto.Rows
            Dim l_obj_detallegasto As New gas_detalleGasto(l_dr("id"), p_int_idUsuario)
            ' Links between this expense detail and OT documents.
            l_dt_gastosDocumento = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_detalleGasto=" & l_obj_detallegasto.a_int_id, "", "", p_str_eid)
            For Each l_dr_gastosDocumento As DataRow In l_dt_gastosDocumento.Rows
                Dim l_obj_gasdoc As New gas_documento_ot_detalleGasto(l_dr_gastosDocumento("id"), p_int_idUsuario)
                l_obj_gasdoc.a_bol_active = False
                l_str_result = l_obj_gasdoc.f_strActivar(Nothing)
            Next
            l_obj_detallegasto.a_bol_active = False
            l_str_result = l_obj_detallegasto.f_strActivar(Nothing)
        Next

        l_obj_gasto.a_bol_active = False
        l_str_result = l_obj_gasto.f_strActivar(Nothing)
        ' The report itself is deactivated through f_strActivarXID with "0", after its dependent
        ' records.
        l_str_result &= ort_reporteTecnico.f_strActivarXID(p_int_idReporteTecnico, "0", p_int_idUsuario, Nothing)

        ' Equipment attributes recorded by this report are deactivated last; an empty table skips
        ' the loop.
        l_dt_equipAtributo = equ_equipoAtributo.f_dttequ_equipoAtributos("id_reporteTecnico=" & p_int_idReporteTecnico, "", "id", p_str_eid)
        If l_dt_equipAtributo.Rows.Count > 0 Then
            For Each l_dr In l_dt_equipAtributo.Rows
                Dim l_obj_AtributoEquipo As New equ_equipoAtributo(l_dr("id"), p_int_idUsuario)
                l_obj_AtributoEquipo.a_bol_active = False
                l_str_result = l_obj_AtributoEquipo.f_strActivar(Nothing)
            Next
        End If

        Return l_str_result
    End Function
  
    ''' <summary>
    ''' Cost as the programmed user's hourly cost times duration, for example 25 per hour times 3
    ''' hours gives 75.
    ''' </summary>
    Private Shared Function f_dbl_costoProgramacion(ByVal p_obj_prog As ort_programacion) As Double
        Dim l_obj_usuario As New seg_usuario(p_obj_prog.a_int_id_usuario, -1)
        Return l_obj_usuario.a_dbl_costoHora * p_obj_prog.a_dbl_duracion
    End Function

    ''' <summary>
    ''' Latest start among type-3 programmings of the OT that began before the database server's
    ''' current time; with none, the application server's Now is returned.
    ''' </summary>
    Public Shared Function f_dat_fechaReporte(ByVal p_int_idOt As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As Date
        Dim l_dt_programaciones As DataTable

        l_dt_programaciones = ort_programacion.f_dttort_programaciones("desde_fh<getdate() and id_tipoProgramacion=" & 3 & " and [id_documento.ot]=" & p_int_idOt, "desde_fh desc", "top 1 id,desde_fh,duracion", p_str_eid)

        If l_dt_programaciones.Rows.Count > 0 Then
            Return l_dt_programaciones.Rows(0)("desde_fh")
        Else
            Return Now
        End If
    End Function

    ''' <summary>
    ''' Same lookup as f_dat_fechaReporte but on the end time hasta_fh, giving the latest finished
    ''' type-3 programming.
    ''' </summary>
    Public Shared Function f_dat_fechaReporteFin(ByVal p_int_idOt As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As Date
        Dim l_dt_programaciones As DataTable

        l_dt_programaciones = ort_programacion.f_dttort_programaciones("hasta_fh<getdate() and id_tipoProgramacion=" & 3 & " and [id_documento.ot]=" & p_int_idOt, "hasta_fh desc", "top 1 id,hasta_fh,duracion", p_str_eid)

        If l_dt_programaciones.Rows.Count > 0 Then
            Return l_dt_programaciones.Rows(0)("hasta_fh")
        Else
            Return Now
        End If
    End Function

    ''' <summary>
    ''' Returns a message key, or an empty string when the date is acceptable.
    ''' </summary>
    Public Shared Function f_str_validarFecha(ByVal p_fecFecha As Date, _
                                              ByVal p_duracion As Double) As String
        Dim l_str_result As String = ""
        ' A Date compared to Nothing matches its default value, so an unset date is reported as
        ' not selected.
        If p_fecFecha = Nothing Then
            Return "seleccioneFecha"
        End If
        ' The work must end before now. Example: a start at 10:00 with 3 hours, checked at 11:00,
        ' ends at 13:00 and is rejected.
        If p_fecFecha.AddHours(p_duracion) > Now Then
            Return "seleccioneFechaMenor"
        End If
        Return l_str_result
    End Function

    ''' <summary>
    ''' Uses one existing technician's programmings on the report as a template and clones them for
    ''' every technician id in the comma list, then saves the clones and re-liquidates.
    ''' </summary>
    Public Shared Function f_str_agregarTecnico(ByVal p_str_tecnicos As String, _
                                                ByVal p_obj_reporte As ort_reporteTecnico, _
                                                ByVal p_int_idUsuario As Integer, _
                                                ByVal p_str_eid As String, _
                                                ByVal p_str_uid As String) As String
        Dim l_obj_programacion As ort_programacion
        Dim l_dv_tecnicos As DataView
        Dim l_int_usuariosHorarioValido As Integer = 0
        Dim l_str_result As String = ""
        Dim l_arr_programaciones As ArrayList
        Dim l_int_idUsuario As Integer
        'Sacamos la programacion correspondiente al tecnico que se desea agregar 
        l_dv_tecnicos = New DataView(ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_reporte.a_int_id, "id_usuario", "id,id_usuario", p_str_eid))
        l_arr_programaciones = New ArrayList
        If l_dv_tecnicos.Count > 0 Then
            ' The view is sorted by id_usuario, so the template is the programmings of the lowest
            ' user id on the report.
            l_dv_tecnicos.RowFilter = "id_usuario=" & l_dv_tecnicos(0)("id_usuario")
            ' Each Split piece is implicitly converted to Integer, so the list must contain only
            ' numeric ids.
            For Each l_int_idUsuario In p_str_tecnicos.Split(",")
                For i As Integer = 0 To l_dv_tecnicos.Count - 1
                    l_obj_programacion = New ort_programacion(l_dv_tecnicos(i)("id"), p_int_idUsuario)
                    ' Id 0 and no support item make each clone a new record that is not attached
                    ' to the template's support item.
                    l_obj_programacion.a_int_id = 0
                    l_obj_programacion.a_int_id_usuario = l_int_idUsuario
                    l_obj_programacion.a_int_id_soporteItemDocumento = 0
                    ' A positive return means a schedule conflict; the number becomes the result
                    ' string. Exit For leaves only the inner loop, and the outer loop carries on
                    ' with the next technician id.
                    l_int_usuariosHorarioValido = Programacion.f_int_validarHorario(l_obj_programacion, 6, p_str_eid, False)
                    If l_int_usuariosHorarioValido > 0 Then
                        l_str_result = l_int_usuariosHorarioValido
                        Exit For
                    End If
                    l_arr_programaciones.Add(l_obj_programacion)
                Next
            Next

            ' Activities and programmings are saved only when no clone reported a conflict.
            If l_str_result = "" Then 'Si todos los técnicos tienen horario valido y no cuentan ni una OT en la fecha seleccionada
                'Rutina para agregar actividades al que tenga en la misma OT
                l_str_result = Reporte.f_str_agregaItemDocumentoActividad(l_arr_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, Nothing)
                'Rutina para guardar el nuevo programa y modificar sin el soporte
                l_str_result = Reporte.f_str_actualizarProgramacionesBD(l_arr_programaciones, p_obj_reporte, p_int_idUsuario, p_str_eid, p_str_uid, False)

                ' Liquidation runs only when saving the programmings returned no message.
                If l_str_result = "" Then
                    Reporte.f_bol_liquidarOTREP(p_obj_reporte.a_int_id, p_str_eid, p_int_idUsuario)
                End If
            End If
        Else
            'No hay programaciones para este reporte 
            l_str_result = "reporteSinProgramacion"
            Return l_str_result
        End If
        Return l_str_result
    End Function

    ''' <summary>
    ''' Deactivates all programmings of one technician on the report and passes them, together with
    ''' a map from programming id to negated duration, to the same routines used when adding.
    ''' </summary>
    Public Shared Function f_str_quitarTecnico(ByVal p_int_idTecnico As Integer, _
                                               ByVal p_obj_reporte As ort_reporteTecnico, _
                                               ByVal p_int_idUsuario As Integer, _
                                               ByVal p_str_eid As String, _
                                                ByVal p_str_uid As String) As String
        Dim l_obj_programacion As ort_programacion
        Dim l_dv_tecnicos As DataView
        Dim l_str_result As String = ""
        Dim l_arr_programaciones As ArrayList
        Dim l_dic_costoExtraRepetido As Dictionary(Of Integer, Double)

        l_dv_tecnicos = New DataView(ort_programacion.f_dttort_programaciones("id_usuario=" & p_int_idTecnico & " and id_reporteTecnico=" & p_obj_reporte.a_int_id, "id_usuario", "id", p_str_eid))
        l_arr_programaciones = New ArrayList
        l_dic_costoExtraRepetido = New Dictionary(Of Integer, Double)
        If l_dv_tecnicos.Count > 0 Then
            For i As Integer = 0 To l_dv_tecnicos.Count - 1
                l_obj_programacion = New ort_programacion(l_dv_tecnicos(i)("id"), p_int_idUsuario)
                l_obj_programacion.a_bol_active = False
                l_arr_programaciones.Add(l_obj_programacion)
                ' The negative duration keyed by programming id is handed to
                ' f_str_agregaItemDocumentoActividad, whereas adding passes Nothing.
                l_dic_costoExtraRepetido.Add(l_obj_programacion.a_int_id, -l_obj_programacion.a_dbl_duracion)
            Next

            If l_str_result = "" Then
                l_str_result = f_str_agregaItemDocumentoActividad(l_arr_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, l_dic_costoExtraRepetido)
                ' Uses the form of f_str_actualizarProgramacionesBD with one more boolean argument
                ' than the call in f_str_agregarTecnico.
                l_str_result = f_str_actualizarProgramacionesBD(l_arr_programaciones, p_obj_reporte, p_int_idUsuario, p_str_eid, p_str_uid, False, False)
                If l_str_result = "" Then
                    Reporte.f_bol_liquidarOTREP(p_obj_reporte.a_int_id, p_str_eid, p_int_idUsuario)
                End If
            End If
        Else
            'No hay programaciones para este reporte 
            l_str_result = "reporteSinProgramacion"
            Return l_str_result
        End If
        Return l_str_result
    End Function

    ''' <summary>
    ''' Moves a report's programmings from their current OT to another OT. When the old OT exists,
    ''' both must be on the same equipment. It then repoints traceability and expense links,
    ''' recomputes the text fields of both documents, rebuilds activity and support figures, sets
    ''' the new OT to state "CUR" and refreshes the report's title.
    ''' </summary>
    Public Shared Function f_str_editarOTenReporte(ByRef p_int_idProgramacion As Integer, _
                                                    ByVal p_int_idDocumentoOT As Integer, _
                                                    ByVal p_int_idUsuario As Integer, _
                                                    ByVal p_str_eid As String, _
                                                    ByVal p_str_uid As String) As String
        Dim l_str_result As String = ""
        Dim l_obj_programacion As ort_programacion
        Dim l_obj_documentoOt As doc_documento_ot
        Dim l_obj_documentoOtAntiguo As doc_documento_ot
        Dim l_dt_gastosGasto As DataTable
        Dim l_dt_gastosDocumento As DataTable
        Dim l_dt_programaciones As DataTable
        Dim l_dt_usuariosProgramaciones As DataTable
        Dim l_dt_trazabilidad As DataTable
        Dim l_int_idDocumento As Integer = 0
        Dim l_obj_reporteTecnico As ort_reporteTecnico
        Dim l_arr_gastos As ArrayList
        Dim l_arr_programaciones As ArrayList
        Dim l_arr_soportes As ArrayList
        Dim l_obj_gasto As gas_gasto
        Dim l_obj_gastoDocumento As gas_documento_ot_detalleGasto
        Dim l_obj_programacion_antigua As ort_programacion
        Dim l_obj_documentoEstado As doc_estadoTipoDocumento
        Dim l_dbl_costoSoporteAntiguo As Double
        Dim l_int_costoSoporteInicial As Integer

        l_obj_programacion_antigua = New ort_programacion(p_int_idProgramacion, p_int_idUsuario)
        l_obj_reporteTecnico = New ort_reporteTecnico(l_obj_programacion_antigua.a_int_id_reporteTecnico, p_int_idUsuario)
        l_obj_documentoOt = New doc_documento_ot(p_int_idDocumentoOT, p_int_idUsuario)

        ' All programmings of the report, ordered by id, read before any of them is changed.
        l_dt_programaciones = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & l_obj_programacion_antigua.a_int_id_reporteTecnico, _
                                                                           "id asc ", _
                                                                           "", _
                                                                           p_str_eid)

        ' At most one traceability row of the old OT that is not of type 3.
        l_dt_trazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("id_reporteTecnico=" & l_obj_programacion_antigua.a_int_id_reporteTecnico & " and id_documento=" & l_obj_programacion_antigua.a_int_id_documento_ot & " and id_tipoTrazabilidad<>" & 3, _
                                                                         "", _
                                                                         "top 1 id", _
                                                                         p_str_eid)

        l_arr_gastos = New ArrayList
        l_arr_programaciones = New ArrayList
        l_arr_soportes = New ArrayList

        If l_obj_programacion_antigua.a_int_id_documento_ot > 0 Then
            l_obj_documentoOtAntiguo = New doc_documento_ot(l_obj_programacion_antigua.a_int_id_documento_ot, p_int_idUsuario)
            'El cambio es hecho a un mismo equipo
            If l_obj_documentoOt.a_int_id_equipo = l_obj_documentoOtAntiguo.a_int_id_equipo Then
                ' From here on, a_int_id_documento_ot of the old programming holds the new OT id,
                ' and the traceability, expense links and other programmings below are pointed at
                ' it through this field.
                l_obj_programacion_antigua.a_int_id_documento_ot = l_obj_documentoOt.a_int_id
                l_str_result &= l_obj_programacion_antigua.f_strActualizar(Nothing)
                ' The text fields are recomputed from the report id and saved onto the old
                ' document.
                l_obj_documentoOtAntiguo.a_str_recomendaciones = Documento.f_str_recalcularRecomendaciones(l_obj_reporteTecnico.a_int_id, p_int_idUsuario, p_str_eid)
                l_obj_documentoOtAntiguo.a_str_compromisos = Documento.f_str_recalcularCompromisos(l_obj_reporteTecnico.a_int_id, p_int_idUsuario, p_str_eid)
                l_obj_documentoOtAntiguo.a_str_trabajos = Documento.f_str_recalcularTrabajos(l_obj_reporteTecnico.a_int_id, p_int_idUsuario, p_str_eid)
                ' Keeps the old OT id for the expense-link query; it stays 0 when the programming
                ' had no OT.
                l_int_idDocumento = l_obj_documentoOtAntiguo.a_int_id
                l_str_result &= l_obj_documentoOtAntiguo.f_strActualizar(Nothing)
                If l_dt_trazabilidad.Rows.Count > 0 Then
                    Dim l_obj_trazabilidad As New equ_trazabilidad(l_dt_trazabilidad.Rows(0)("id"), p_int_idUsuario)
                    l_obj_trazabilidad.a_int_id_documento = l_obj_programacion_antigua.a_int_id_documento_ot
                    l_str_result &= l_obj_trazabilidad.f_strActualizar(Nothing)
                End If 'l_dt_trazabilidad.Rows.Count > 0
            Else
                ' Returns before anything has been saved, and also skips the title rebuild at the
                ' end.
                Return "equipoDistinto"
            End If 'l_obj_documentoOt.a_int_id_equipo = l_obj_documentoOtAntiguo.a_int_id_equipo
        Else
            l_obj_programacion_antigua.a_int_id_documento_ot = l_obj_documentoOt.a_int_id
            l_str_result &= l_obj_programacion_antigua.f_strActualizar(Nothing)
        End If 'l_obj_programacion_antigua.a_int_id_documento_ot > 0

        ' The new OT and everything after it are updated only if the earlier saves returned no
        ' message.
        If l_str_result = "" Then
            l_obj_documentoOt.a_str_recomendaciones = Documento.f_str_recalcularRecomendaciones(l_obj_reporteTecnico.a_int_id, p_int_idUsuario, p_str_eid)
            l_obj_documentoOt.a_str_compromisos = Documento.f_str_recalcularCompromisos(l_obj_reporteTecnico.a_int_id, p_int_idUsuario, p_str_eid)
            l_obj_documentoOt.a_str_trabajos = Documento.f_str_recalcularTrabajos(l_obj_reporteTecnico.a_int_id, p_int_idUsuario, p_str_eid)
            l_str_result &= l_obj_documentoOt.f_strActualizar(Nothing)
            'Si tiene gasto asociado y los gastos son diferentes quitarselo
            If l_obj_reporteTecnico.a_int_id_gasto > 0 Then
                Dim l_str_codigosDetalleGasto As String 'Codigos de detalle de gasto asociados a un reporteTecnico 
                l_obj_gasto = New gas_gasto(l_obj_reporteTecnico.a_int_id_gasto, p_int_idUsuario)
                l_obj_documentoEstado = New doc_estadoTipoDocumento(l_obj_gasto.a_int_id_estadoTipoDocumento, p_int_idUsuario)
                l_dt_gastosGasto = gas_detalleGasto.f_dttgas_detalleGastos("id_gasto=" & l_obj_reporteTecnico.a_int_id_gasto, "", "id,id_catalogo", p_str_eid)
                ' Comma list of the expense's detail ids; with no details it is empty and the
                ' expense step is skipped.
                l_str_codigosDetalleGasto = Miscelanea.f_str_campoToComas(l_dt_gastosGasto, "id", ",")
                If l_str_codigosDetalleGasto <> "" Then
                    l_dt_gastosDocumento = gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("id_detalleGasto in (" & l_str_codigosDetalleGasto & ") and [id_documento.ot]=" & l_int_idDocumento, _
                                                                                                              "", _
                                                                                                              "id,id_itemDocumento,id_detalleGasto,[gas_detalleGasto_id_catalogo]", _
                                                                                                                p_str_eid)
                    For Each l_dr_gastosDocumento As DataRow In l_dt_gastosDocumento.Rows
                        l_obj_gastoDocumento = New gas_documento_ot_detalleGasto(l_dr_gastosDocumento("id"), p_int_idUsuario)
                        ' Repoints each expense link of the old OT to the new OT and collects it
                        ' for the value reduction below.
                        l_obj_gastoDocumento.a_int_id_documento_ot = l_obj_programacion_antigua.a_int_id_documento_ot
                        l_obj_gastoDocumento.f_strActualizar(Nothing)
                        l_arr_gastos.Add(l_obj_gastoDocumento)
                    Next
                    ' Values are reduced and the expense re-legalized only when its state belongs
                    ' to the expense document type with code "CER".
                    If l_obj_documentoEstado.a_int_id_tipoDocumento = enu_tipoDocumento.gas_gasto And l_obj_documentoEstado.a_str_estadoTipoDocumento_codigo = "CER" Then
                        l_str_result &= f_str_disminuirValoresItemDocumentoGastos(l_arr_gastos, l_int_idDocumento, l_str_codigosDetalleGasto, p_str_eid, p_int_idUsuario, p_str_uid)
                        l_str_result &= Gasto.f_str_legalizar(l_obj_gasto, p_str_uid, p_str_eid, p_int_idUsuario)
                    End If
                End If
            End If

            'Rutina para asociar el documento antiguo a las programaciones que no tienen soporte
            l_dt_usuariosProgramaciones = ort_programacion.f_dttort_programaciones("id_usuario = (select max(id_usuario) from ort_programacion where id_reportetecnico=" & _
                                                                                     l_obj_programacion_antigua.a_int_id_reporteTecnico & " and active=1) and id_reporteTecnico=" & _
                                                                                     l_obj_programacion_antigua.a_int_id_reporteTecnico, _
                                                                                     "1", "sum(duracion) as duracion", p_str_eid)

            If l_dt_usuariosProgramaciones.Rows.Count > 0 Then
                l_dbl_costoSoporteAntiguo = l_dt_usuariosProgramaciones.Rows(0)("duracion")
            Else
                l_dbl_costoSoporteAntiguo = 0
            End If

            ' Every programming of the report is moved to the new OT with its support item
            ' cleared, then the whole list drives the support and activity recalculation.
            For Each l_dr As DataRow In l_dt_programaciones.Rows
                l_obj_programacion = New ort_programacion(l_dr("id"), p_int_idUsuario)
                l_obj_programacion.a_int_id_documento_ot = l_obj_programacion_antigua.a_int_id_documento_ot
                l_obj_programacion.a_int_id_soporteItemDocumento = 0
                l_str_result &= l_obj_programacion.f_strActualizar(Nothing)
                l_arr_programaciones.Add(l_obj_programacion)
            Next

            l_str_result &= f_str_disminuirCostoSoporteItems(l_arr_programaciones, l_int_costoSoporteInicial, p_str_eid, p_int_idUsuario, p_str_uid) '0 porque el soporte de la primera programacion 
            ' Adds the moved programmings' activities to the new OT, after the support costs have
            ' been decreased.
            l_str_result &= f_str_agregaItemDocumentoActividad(l_arr_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, Nothing)
            ' The liquidation result is not added to the returned string.
            f_bol_liquidarOTREP(l_obj_reporteTecnico.a_int_id, p_str_eid, p_int_idUsuario)
            ' Sets the new OT's state to the code "CUR".
            l_str_result &= f_str_cambiarEstado(l_obj_documentoOt.a_int_id, "CUR", p_int_idUsuario, p_str_eid, p_str_uid)
        End If 'l_str_result=""

        ' Runs whether or not the steps above reported messages, as long as the equipment check
        ' passed.
        s_editarCampoPrincipal(l_obj_reporteTecnico)

        Return l_str_result
    End Function

    ''' <summary>
    ''' Rebuilds the report's title from its OTs as "prefix-number " for each OT. For example, two
    ''' OTs numbered 101 and 102 with prefix P give "P-101 P-102 ", including the trailing space.
    ''' </summary>
    Private Shared Sub s_editarCampoPrincipal(ByVal p_obj_reporte As ort_reporteTecnico)
        Dim l_arr_documentoOT As String()

        l_arr_documentoOT = Reporte.f_str_OTsPorReporte(p_obj_reporte.a_int_id, p_obj_reporte.f_str_getEid).Split(",")
        Dim l_obj_documentoOT As doc_documento

        p_obj_reporte.a_str_reporteTecnico = ""

        For Each l_str_idOT As String In l_arr_documentoOT
            ' Each OT is loaded with user -1 only to read its prefix and number.
            l_obj_documentoOT = New doc_documento_ot(l_str_idOT, -1)
            p_obj_reporte.a_str_reporteTecnico &= l_obj_documentoOT.a_str_prefijo & "-" & l_obj_documentoOT.a_int_documento_numero & " "
        Next

        p_obj_reporte.f_strActualizar(Nothing)
    End Sub

End Class
