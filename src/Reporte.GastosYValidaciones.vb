' Reschedules, links and validates the work orders (OTs) scheduled in a technical report. It also
' records failures and settles OTs. All data access goes through capadatos.samm_datos classes, and
' each query takes filter, order and column strings built by concatenation. The string-returning
' update methods treat an empty string as success and any other text as an error message. Their
' loops stop updating at the first non-empty message, so later records are left untouched. The
' validation, failure-recording and settlement methods read OT, state and equipment records and
' return Booleans or a DataSet of per-row results instead.
Imports System, System.Collections
Imports System.Math
Partial Public Class Reporte
#Region "funciones nuevas"


#End Region
#Region "Reporte Estado de cuenta"

#End Region

#Region "Reporte Transito"

    ''' <summary>
    ''' Moves the start times of activities in the report that belong to OTs scheduled after
    ''' p_int_OT. The first moved activity starts when p_int_OT's latest activity ends. Order is
    ''' decided by row position in the report's programming table, sorted by id ascending. Nothing
    ''' is changed when p_int_OT is absent from the report or is its last distinct OT. Returns the
    ''' first update error, or an empty string.
    ''' </summary>
    Public Shared Function f_str_recalcularFechas(ByVal p_int_OT As Integer, ByVal p_int_reporteTecnico As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_retorno As String = ""
        ' Row order (id ascending) defines which OTs come "after" p_int_OT and which row counts as
        ' the previous one when chaining start times below.
        Dim l_dtt_informacion As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones(" [id_reporteTecnico]=" & p_int_reporteTecnico, "id asc ", "id,[id_documento.ot],[id_catalogo.actividad],desde_fh,duracion ", p_str_eid)

        Dim l_obj_programacion_anterior As capadatos.samm_datos.ort_programacion = Nothing

        Dim l_dat_fecha_ultimo As Date = Nothing
        Dim l_str_datos As String = ""
        Dim l_int_indice_fecha As Integer = 0
        Dim l_bol_otEnReporte As Boolean = False
        Dim l_int_cantidad_ots As Integer = 0
        Dim l_int_ot As Integer = 0
        Dim l_int_primeraActividad As Integer = 0
        Dim l_int_indice_fecha_principal As Integer = 0
        Dim l_str_otactidad As String = ""
        Dim l_bol_yaIncluido As Boolean = False

        Dim l_dtv_fechasUltima As New DataView(l_dtt_informacion, "", "", DataViewRowState.CurrentRows)
        Dim l_dtv_fechas As New DataView(l_dtt_informacion)
        ' Sorting the OT's rows by start descending puts its latest activity in row 0.
        l_dtv_fechas.RowFilter = "[id_documento.ot]='" & p_int_OT & "'"
        l_dtv_fechas.RowStateFilter = DataViewRowState.CurrentRows
        l_dtv_fechas.Sort = "desde_fh desc"
        If l_dtv_fechas.ToTable.Rows.Count > 0 Then
            Dim l_dat_fecha As Date = l_dtv_fechas.ToTable.Rows(0).Item("desde_fh")
            ' End of the OT's last activity = start plus duracion in hours; e.g. start 08:00 with
            ' duracion 2.5 gives 10:30. With no rows the variable keeps the Date default
            ' (Nothing).
            l_dat_fecha_ultimo = l_dat_fecha.AddHours(l_dtv_fechas.ToTable.Rows(0).Item("duracion"))
        End If
        l_dtv_fechas = Nothing
        l_bol_yaIncluido = False

        ' Builds a comma list of distinct OT ids in order of first appearance and records the
        ' 1-based position of p_int_OT. E.g. rows with OTs 5,5,7,5,9 give "5,7,9,", a count of 3
        ' and, for p_int_OT = 7, a position of 2.
        For Each l_dtr_programacion As DataRow In l_dtt_informacion.Rows
            If l_int_ot = 0 Then
                l_int_ot = l_dtr_programacion.Item("id_documento.ot")
                l_int_cantidad_ots += 1
                If l_int_ot = p_int_OT Then
                    l_int_indice_fecha_principal = l_int_cantidad_ots
                End If
                l_str_datos &= l_dtr_programacion.Item("id_documento.ot") & ","
            Else
                ' On an OT change, the list is scanned for the new id. A repeated OT resets the
                ' flag and leaves l_int_ot at the last new OT, so in 5,5,7,5,9 the second 5 is not
                ' counted twice.
                If l_int_ot <> CInt(l_dtr_programacion.Item("id_documento.ot")) Then
                    For Each l_str_dato As String In l_str_datos.Split(",")
                        If l_str_dato <> "" Then
                            If CInt(l_str_dato) = CInt(l_dtr_programacion.Item("id_documento.ot")) Then
                                l_bol_yaIncluido = True
                            End If
                        End If
                    Next
                    If Not l_bol_yaIncluido Then
                        l_int_cantidad_ots += 1
                        l_int_ot = l_dtr_programacion.Item("id_documento.ot")
                        If l_int_ot = p_int_OT Then
                            l_int_indice_fecha_principal = l_int_cantidad_ots
                        End If
                        l_str_datos &= l_dtr_programacion.Item("id_documento.ot") & ","
                    Else
                        l_bol_yaIncluido = False
                    End If


                End If
            End If

        Next
        ' Rescheduling runs only when p_int_OT was found (position ≥ 1) and at least one distinct
        ' OT follows it.
        If l_int_indice_fecha_principal >= 1 And l_int_indice_fecha_principal < l_int_cantidad_ots Then
            For Each l_dtr_programacion As DataRow In l_dtt_informacion.Rows
                ' The flag becomes True at p_int_OT's first row and is never reset in this loop,
                ' so every earlier row is skipped.
                If CInt(l_dtr_programacion.Item("id_documento.ot")) = p_int_OT Then
                    l_bol_yaIncluido = True
                End If
                l_bol_otEnReporte = False
                ' Rows of p_int_OT itself keep their dates; only rows of other OTs after that
                ' point are rewritten.
                If l_bol_yaIncluido And CInt(l_dtr_programacion.Item("id_documento.ot")) <> p_int_OT Then
                    Dim l_obj_programacion As New capadatos.samm_datos.ort_programacion(l_dtr_programacion.Item("id"), p_int_usuario)
                    ' The first rewritten row starts exactly at the end time computed above, and
                    ' its activity id marks that the chain has started.
                    If l_int_primeraActividad = 0 Then
                        l_obj_programacion.a_dat_desde_fh = l_dat_fecha_ultimo
                        l_int_primeraActividad = l_dtr_programacion.Item("id_catalogo.actividad")
                        ' Once an update has returned a message, Exit For leaves the row loop and
                        ' no further rows are saved.
                        If l_str_retorno = "" Then
                            l_str_retorno = l_obj_programacion.f_strActualizar()
                        Else
                            Exit For
                        End If

                        ' Each entry is recorded as "ot|activity|start," so later rows with the
                        ' same OT and activity can reuse this start.
                        l_str_otactidad &= l_dtr_programacion.Item("id_documento.ot") & "|" & l_dtr_programacion.Item("id_catalogo.actividad") & "|" & l_obj_programacion.a_dat_desde_fh & ","
                    Else

                        ' Looks for an already rewritten row with the same OT and activity; a
                        ' match means this row shares that recorded start instead of being
                        ' chained.
                        For Each l_str_otactidad_local As String In l_str_otactidad.Split(",")
                            If l_str_otactidad_local <> "" Then
                                If CInt(l_str_otactidad_local.Split("|")(0)) = CInt(l_dtr_programacion.Item("id_documento.ot")) And CInt(l_str_otactidad_local.Split("|")(1)) = CInt(l_dtr_programacion.Item("id_catalogo.actividad")) Then
                                    l_bol_otEnReporte = True
                                End If
                            End If
                        Next
                        If l_bol_otEnReporte Then
                            For Each l_str_otactidad_dato As String In l_str_otactidad.Split(",")
                                If l_str_otactidad_dato <> "" Then
                                    If CInt(l_str_otactidad_dato.Split("|")(0)) = CInt(l_dtr_programacion.Item("id_documento.ot")) And CInt(l_str_otactidad_dato.Split("|")(1)) = CInt(l_dtr_programacion.Item("id_catalogo.actividad")) Then
                                        ' The stored start is text produced by concatenating a
                                        ' Date and is assigned back to the Date property here.
                                        l_obj_programacion.a_dat_desde_fh = l_str_otactidad_dato.Split("|")(2)
                                    End If
                                End If
                            Next
                        Else
                            ' l_int_indice_fecha equals this row's zero-based index, so index − 1
                            ' is the table row just before it. That record is loaded by id, and
                            ' its start plus duration becomes this row's start. E.g. 10:30 plus 3
                            ' hours gives 13:30.
                            l_obj_programacion_anterior = New capadatos.samm_datos.ort_programacion(l_dtt_informacion.Rows(l_int_indice_fecha - 1).Item("id"), p_int_usuario)
                            l_obj_programacion.a_dat_desde_fh = l_obj_programacion_anterior.a_dat_desde_fh.AddHours(l_obj_programacion_anterior.a_dbl_duracion)
                            ' Records the new OT/activity pair with the start just computed.
                            l_str_otactidad &= l_dtr_programacion.Item("id_documento.ot") & "|" & l_dtr_programacion.Item("id_catalogo.actividad") & "|" & l_obj_programacion.a_dat_desde_fh & ","
                        End If
                        If l_str_retorno = "" Then
                            l_str_retorno = l_obj_programacion.f_strActualizar()
                        Else
                            Exit For
                        End If
                    End If
                    l_obj_programacion = Nothing

                End If
                ' Incremented for every row, skipped or not, so the counter stays aligned with row
                ' positions in l_dtt_informacion.
                l_int_indice_fecha += 1

            Next
        End If
        Return l_str_retorno
    End Function
    ''' <summary>
    ''' Returns the distinct OT ids of a report as a comma-separated string, or an empty string when
    ''' it has none.
    ''' </summary>
    Public Shared Function f_str_OTsPorReporte(ByVal p_int_idReporte As Integer, ByVal p_eid As String) As String
        Dim l_str_retorno As String = ""
        ' The filter text closes a parenthesis and adds "group by ([id_documento.ot]", so the
        ' grouping is carried inside the query text passed to the data method.
        Dim l_dtt_ots As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_int_idReporte & ") group by ([id_documento.ot]", "[id_documento.ot]", "[id_documento.ot]", p_eid)

        If l_dtt_ots.Rows.Count > 0 Then
            For Each l_dtr_ot As DataRow In l_dtt_ots.Rows
                l_str_retorno &= "," & l_dtr_ot("id_documento.ot")
            Next
        End If

        ' Ids are appended with a leading comma that is then dropped; e.g. OTs 12 and 15 give
        ' ",12,15", returned as "12,15".
        Return If(l_str_retorno = "", "", l_str_retorno.Substring(1))

    End Function
    ''' <summary>
    ''' Links every expense detail of the report's expense (its id_gasto) to the report's OTs
    ''' through f_str_actualizarXdetalleGasto. Details are processed in the order returned, and the
    ''' first error message stops the loop and is returned.
    ''' </summary>
    Public Shared Function f_str_asignarOtDetallegastoenReporte(ByVal p_int_reporte As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_retorno As String = ""
        Dim l_dtt_detalles As DataTable = capadatos.samm_datos.gas_detalleGasto.f_dttgas_detalleGastos("id_gasto=" & New capadatos.samm_datos.ort_reporteTecnico(p_int_reporte, p_int_usuario).a_int_id_gasto.ToString, "", "id", p_str_eid)
        Dim l_obj_detalleDoc As capadatos.samm_datos.gas_documento_ot_detalleGasto
        For Each l_dtr_detalleGasto As DataRow In l_dtt_detalles.Rows
            l_obj_detalleDoc = New capadatos.samm_datos.gas_documento_ot_detalleGasto(p_int_usuario)
            If l_str_retorno = "" Then
                ' The OT list is queried again for each detail row and turned into an integer list
                ' before being passed on.
                l_str_retorno = l_obj_detalleDoc.f_str_actualizarXdetalleGasto(Miscelanea.f_intV_crearLista(f_str_OTsPorReporte(p_int_reporte, p_str_eid)), _
                                                                      l_dtr_detalleGasto.Item("id"), p_str_eid, p_str_uid)
            Else
                Exit For
            End If
            l_obj_detalleDoc = Nothing
        Next
        l_dtt_detalles = Nothing
        Return l_str_retorno
    End Function
    ''' <summary>
    ''' Deactivates the links between one OT and every expense detail of the report's expense by
    ''' setting active to False and calling f_strActivar. Returns the first error message, or an
    ''' empty string.
    ''' </summary>
    Public Shared Function f_str_eliminarOtDetallegastoenReporte(ByVal p_int_reporte As Integer, ByVal p_int_ot As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_retorno As String = ""
        Dim l_dtt_detalles As DataTable = capadatos.samm_datos.gas_detalleGasto.f_dttgas_detalleGastos("id_gasto=" & New capadatos.samm_datos.ort_reporteTecnico(p_int_reporte, p_int_usuario).a_int_id_gasto.ToString, "", "id", p_str_eid)
        Dim l_dtt_detallesDoc As DataTable
        Dim l_obj_detalleDoc As capadatos.samm_datos.gas_documento_ot_detalleGasto
        For Each l_dtr_detalleGasto As DataRow In l_dtt_detalles.Rows
            ' Selects only the link rows for this OT and this detail, so links to other OTs are
            ' not touched.
            l_dtt_detallesDoc = capadatos.samm_datos.gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("[id_documento.ot]=" & p_int_ot.ToString & " and [id_detalleGasto]=" & l_dtr_detalleGasto.Item("id").ToString, "", "id", p_str_eid)
            For Each l_dtr_detalleGastoDoc As DataRow In l_dtt_detallesDoc.Rows
                l_obj_detalleDoc = New capadatos.samm_datos.gas_documento_ot_detalleGasto(l_dtr_detalleGastoDoc.Item("id"), p_int_usuario)
                If l_str_retorno = "" Then
                    l_obj_detalleDoc.a_bol_active = False
                    l_str_retorno = l_obj_detalleDoc.f_strActivar()
                Else
                    ' This Exit For leaves only the inner loop. After an error the outer loop
                    ' still queries the remaining details, but every inner iteration exits at
                    ' once, so no further links are deactivated.
                    Exit For
                End If
                l_obj_detalleDoc = Nothing
            Next
            l_dtt_detallesDoc = Nothing
        Next
        l_dtt_detalles = Nothing
        Return l_str_retorno
    End Function
    ''' <summary>
    ''' Returns True when the report's expense is in any state other than the "CER" state of the
    ''' gas_gasto document type.
    ''' </summary>
    Public Function f_bol_eliminarReporteGasto(ByVal p_int_reporte As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String)
        Dim l_bol_retorno As Boolean = False
        Dim l_obj_gasto As New capadatos.samm_datos.gas_gasto(New capadatos.samm_datos.ort_reporteTecnico(p_int_reporte, p_int_usuario).a_int_id_gasto, p_int_usuario)
        l_bol_retorno = l_obj_gasto.a_int_id_estadoTipoDocumento <> Documento.f_int_estadoDocumento("CER", enu_tipoDocumento.gas_gasto, p_str_eid)
        Return l_bol_retorno
    End Function
    ''' <summary>
    ''' Sends the technical-report mail for a programming record, using the record's own uid. It
    ''' always returns an empty string because the send call's result is not kept.
    ''' </summary>
    Private Shared Function f_str_enviarCorreoReporteTecnico(ByVal p_obj_programacion As capadatos.samm_datos.ort_programacion, ByVal p_str_eid As String, ByVal p_int_idUsuarioActual As Integer) As String
        Dim l_str_retorno As String = ""
        Dim l_log_correo_reporteTecnico As New sellario.samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
        l_log_correo_reporteTecnico.f_str_envioCorreoReporteTecnico(p_obj_programacion, p_str_eid, p_obj_programacion.f_str_getUid(), p_int_idUsuarioActual)
        Return l_str_retorno
    End Function
#End Region

#Region "funciones validaciones"
    ''' <summary>
    ''' Same check with signature validation enabled.
    ''' </summary>
    Public Shared Function f_bol_puedereportar(ByVal p_int_reporte As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String) As Boolean
        Return f_bol_puedereportar(p_int_reporte, p_int_usuario, p_str_eid, True)
    End Function
    ''' <summary>
    ''' Decides whether a report can still be reported. With p_bol_valfirma, any signature stored
    ''' for the report gives False. A report with no OTs gives True. A single OT gives the
    ''' a_bol_editaDocumento flag of its current state. With several OTs the result is False as soon
    ''' as one with a positive id is in state CER or CAN, otherwise True.
    ''' </summary>
    Public Shared Function f_bol_puedereportar(ByVal p_int_reporte As Integer, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_bol_valfirma As Boolean) As Boolean
        Dim l_bol_retorno As Boolean = True
        Dim l_dtt_actividades_reporte As DataTable
        Dim l_obj_estadoDoc As capadatos.samm_datos.doc_estadoTipoDocumento
        Dim l_obj_docOT As capadatos.samm_datos.doc_documento_ot
        If p_bol_valfirma Then
            ' Signatures are matched by the report id together with the table name
            ' ort_reporteTecnico.
            Dim dtt_firmas As DataTable = capadatos.samm_datos.gen_firma.f_dttgen_firmas("idObjeto=" & p_int_reporte & " and tabla='ort_reporteTecnico'", "", "id", p_str_eid)
            If dtt_firmas.Rows.Count > 0 Then Return False
        End If


        l_dtt_actividades_reporte = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_int_reporte.ToString, "[id_documento.ot]", " distinct [id_documento.ot]", p_str_eid)
        l_obj_docOT = Nothing
        l_obj_estadoDoc = Nothing
        If l_dtt_actividades_reporte.Rows.Count > 0 Then
            If l_dtt_actividades_reporte.Rows.Count = 1 Then
                ' In the single-OT branch the id is not checked for being positive, and the rule
                ' used is the state's edit flag rather than the CER/CAN codes.
                l_obj_docOT = New capadatos.samm_datos.doc_documento_ot(l_dtt_actividades_reporte.Rows(0).Item("id_documento.ot"), p_int_usuario)
                l_obj_estadoDoc = New capadatos.samm_datos.doc_estadoTipoDocumento(l_obj_docOT.a_int_id_estadoTipoDocumento, p_int_usuario)
                l_bol_retorno = l_obj_estadoDoc.a_bol_editaDocumento
            Else
                For Each l_dtr_actividadeReporte As DataRow In l_dtt_actividades_reporte.Rows
                    If CInt(l_dtr_actividadeReporte.Item("id_documento.ot")) > 0 Then
                        l_obj_docOT = New capadatos.samm_datos.doc_documento_ot(l_dtr_actividadeReporte.Item("id_documento.ot"), p_int_usuario)
                        l_obj_estadoDoc = New capadatos.samm_datos.doc_estadoTipoDocumento(l_obj_docOT.a_int_id_estadoTipoDocumento, p_int_usuario)
                        ' E.g. OTs in states ABI and CER: the first gives True, the second gives
                        ' False and the method returns at once.
                        l_bol_retorno = IIf(l_obj_estadoDoc.a_str_estadoTipoDocumento_codigo = "CER" Or l_obj_estadoDoc.a_str_estadoTipoDocumento_codigo = "CAN", False, True)
                        If Not l_bol_retorno Then
                            Return False
                        End If
                    End If
                Next
            End If

        End If
        Return l_bol_retorno
    End Function
    ''' <summary>
    ''' Records each failure row from p_dtt as an event and then as a traceability entry tied to
    ''' that event, its OT and its report. Input rows need id_ot, id_equipo, id_falla, fecha_ff,
    ''' id_reportetecnico and idmob. The returned DataSet holds one table "reportefallas" that maps
    ''' each processed idmob to the new traceability id or to an error message. Processing stops at
    ''' the first error.
    ''' </summary>
    Public Shared Function f_dts_guardarFallas(ByVal p_dtt As DataTable, ByVal p_int_usuario As Integer) As DataSet
        Dim l_str_mensaje As String = ""
        Dim l_int_contador As Integer = 0
        Dim l_dtt_ciclHo As New DataTable
        Dim l_obj_equipo As capadatos.samm_datos.equ_equipo
        Dim l_obj_eventos As capadatos.samm_datos.dis_evento = Nothing
        Dim l_obj_documentoOT As capadatos.samm_datos.doc_documento_ot

        Dim l_trazabilidad As capadatos.samm_datos.equ_trazabilidad = Nothing
        Dim l_dtr_falla As DataRow
        Dim l_dtt_codigos As New DataTable("reportefallas")
        Dim l_dts_mensajes As New DataSet
        l_dtt_codigos.Columns.Add("idmob")
        l_dtt_codigos.Columns.Add("idsamm")
        l_dtt_codigos.Columns.Add("mensaje")
        For Each l_dtr_falla In p_dtt.Rows
            If l_str_mensaje = "" Then
                l_obj_eventos = New capadatos.samm_datos.dis_evento(0, p_int_usuario)
                ' OT and equipment are loaded with user -1. Their uid/eid, rather than any
                ' parameter, are used for both inserts.
                l_obj_documentoOT = New capadatos.samm_datos.doc_documento_ot(l_dtr_falla.Item("id_ot"), -1)
                l_obj_equipo = New capadatos.samm_datos.equ_equipo(l_dtr_falla.Item("id_equipo"), -1)
                With l_obj_eventos
                    .a_int_id_equipo = l_dtr_falla.Item("id_equipo")
                    .a_int_id_falla = l_dtr_falla.Item("id_falla")
                    ' New events get no cause or detection method (0), start at the failure date
                    ' and copy the equipment's current state.
                    .a_int_id_falla_causa = 0
                    .a_int_id_metodoDeteccion = 0
                    .a_dat_fechaHoraInicio_ff = l_dtr_falla.Item("fecha_ff")
                    .a_int_id_usuario = p_int_usuario
                    .a_int_id_estadoEquipo = l_obj_equipo.a_int_id_estadoEquipo
                    l_str_mensaje = .f_strInsertar(l_obj_documentoOT.f_str_getUid, l_obj_documentoOT.f_str_getEid)
                End With
                If l_str_mensaje = "" Then
                    l_trazabilidad = New capadatos.samm_datos.equ_trazabilidad(0, p_int_usuario)
                    With l_trazabilidad
                        ' The traceability entry points at the event through the event's a_int_id
                        ' as read after its insert.
                        .a_int_id_evento = l_obj_eventos.a_int_id
                        .a_int_id_equipo = l_obj_eventos.a_int_id_equipo
                        .a_int_id_reporteTecnico = l_dtr_falla.Item("id_reportetecnico")
                        .a_int_id_documento = l_dtr_falla.Item("id_ot")
                        .a_dat_fecha_ff = l_dtr_falla.Item("fecha_ff")
                        .a_int_id_cicloHorometro = 0
                        .a_int_id_documento_alquiler = 0
                        .a_int_id_prestamo = 0
                        ' The parent equipment is set to the equipment's own id.
                        .a_int_id_equipo_padre = l_obj_equipo.a_int_id_equipo
                        .a_int_id_tercero = l_obj_documentoOT.a_int_id_tercero_cliente
                        .a_int_id_sucursal = l_obj_documentoOT.a_int_id_sucursal
                        If New capadatos.samm_datos.cat_catalogo_equipo(l_obj_equipo.a_int_id_catalogo_equipo, -1).a_bol_manejaHorometro Then
                            ' Takes the highest hourmeter cycle id of the equipment. Rows are
                            ' sorted by id descending, so the first row holds it.
                            l_dtt_ciclHo = capadatos.samm_datos.equ_cicloHorometro.f_dttequ_cicloHorometros("id_equipo=" & l_obj_equipo.a_int_id.ToString, "id desc", "id", l_obj_documentoOT.f_str_getEid())
                            If l_dtt_ciclHo.Rows.Count > 0 Then
                                .a_int_id_cicloHorometro = l_dtt_ciclHo.Rows(0).Item("id")
                            End If
                            .a_dbl_horometro = l_obj_equipo.a_dbl_horometroActual
                        Else
                            .a_int_id_cicloHorometro = 0
                            .a_dbl_horometro = 0
                        End If

                        .a_int_id_tipoTrazabilidad = 0
                        If l_str_mensaje = "" Then
                            ' The result row and its idmob are added before the insert, so a
                            ' failed traceability insert still appears with idsamm 0 and its
                            ' message. When the event insert fails no row is added.
                            l_dtt_codigos.Rows.Add(l_dtt_codigos.NewRow)
                            l_dtt_codigos.Rows(l_dtt_codigos.Rows.Count - 1).Item("idmob") = l_dtr_falla.Item("idmob")
                            l_str_mensaje = .f_strInsertar(l_obj_documentoOT.f_str_getUid, l_obj_documentoOT.f_str_getEid)
                            If l_str_mensaje = "" Then
                                l_dtt_codigos.Rows(l_dtt_codigos.Rows.Count - 1).Item("idsamm") = .a_int_id
                                l_dtt_codigos.Rows(l_dtt_codigos.Rows.Count - 1).Item("mensaje") = String.Empty
                            Else
                                l_dtt_codigos.Rows(l_dtt_codigos.Rows.Count - 1).Item("idsamm") = 0
                                l_dtt_codigos.Rows(l_dtt_codigos.Rows.Count - 1).Item("mensaje") = l_str_mensaje
                            End If
                        End If

                    End With
                Else
                    ' A failed event insert ends processing; the rows already processed stay in
                    ' the result.
                    Exit For
                End If
            Else
                Exit For
            End If
        Next
        l_dts_mensajes.Tables.Add(l_dtt_codigos)
        Return l_dts_mensajes
    End Function
    ''' <summary>
    ''' Moves an OT to the state with code p_str_codigoEstado only when that state's a_int_orden is
    ''' greater than the current one. E.g. an order of 2 to 4 changes it, while 4 to 4 or 4 to 2
    ''' does nothing. The string returned by the state change is not checked.
    ''' </summary>
    Public Shared Sub s_cambiarEstado(ByVal p_idOT As Integer, ByVal p_str_codigoEstado As String, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String)
        Dim l_obj_documentoOt As New capadatos.samm_datos.doc_documento_ot(p_idOT, p_int_usuario)
        Dim l_estadoOrigen As New capadatos.samm_datos.doc_estadoTipoDocumento(l_obj_documentoOt.a_int_id_estadoTipoDocumento, p_int_usuario)
        Dim l_estadoDestino As capadatos.samm_datos.doc_estadoTipoDocumento
        Dim frmDoc As New Documento
        l_estadoDestino = New capadatos.samm_datos.doc_estadoTipoDocumento(Documento.f_int_estadoDocumento(p_str_codigoEstado, enu_tipoDocumento.ot, p_str_eid), p_int_usuario)
        If l_estadoOrigen.a_int_orden < l_estadoDestino.a_int_orden Then
            frmDoc.f_str_cambiarEstadoDocumento(l_obj_documentoOt, l_estadoDestino.a_int_id, p_str_eid, p_str_uid, p_int_usuario, p_str_eid, p_str_eid, "", Date.MinValue, True, Nothing, Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Every OT of the report is settled even after one fails, because the loop never exits early.
    ''' </summary>
    Public Shared Function f_bol_liquidarOTREP(ByVal p_int_reporte As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As Boolean
        Dim l_bol_retorno As Boolean = False
        Dim l_dtt_ots As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reportetecnico =" & p_int_reporte, "[id_documento.ot]", "distinct [id_documento.ot] as ot", p_str_eid)
        l_bol_retorno = l_dtt_ots.Rows.Count > 0
        For Each l_dtr_ot As DataRow In l_dtt_ots.Rows
            ' The returned value is True only when every OT was settled, and False when the report
            ' has no OTs.
            If Not f_bol_liquidarOT(l_dtr_ot.Item("ot"), p_int_idUsuario) Then l_bol_retorno = False
        Next
        Return l_bol_retorno
    End Function
    ''' <summary>
    ''' Settles one OT. The initial "XX" makes the result False when Idae.f_bol_liquidarOt refuses
    ''' it. Otherwise the OT's active items are re-saved and the OT is totalized. True means the
    ''' last step returned an empty string.
    ''' </summary>
    Public Shared Function f_bol_liquidarOT(ByVal p_int_ot As Integer, ByVal p_int_idUsuario As Integer) As Boolean
        Dim l_str_retorno As String = "XX"
        If capadatos.samm_datos.Idae.f_bol_liquidarOt(p_int_ot) Then

            Dim l_dtt_detalles As DataTable
            Dim l_obj_documentoOT As New capadatos.samm_datos.doc_documento_ot(p_int_ot, p_int_idUsuario)
            ' The column aliases (precio, cantidad_E, total_P and so on) are the names
            ' f_str_guardarDetalleDocumento receives. Only items with active=1 are re-saved.
            l_dtt_detalles = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and  id_documento=" & p_int_ot, "", "id,id_itemDocumento_superior as id_sup,id_catalogo,itemDocumento as item,valorUnitarioPlaneado as precio,cantidadPlaneado as cantidad,cantidadEjecutado as cantidad_E,porciva,porcdto as descuento,dtoPlaneado as descuento_P,dtoEjecutado as descuento_E,ivaPlaneado as iva_P,ivaEjecutado as iva_E,esUrgente as urgente,subtotalPlaneado as subtotal_P,subtotalEjecutado as subtotal_E,totalPlaneado as total_P,totalEjecutado as total_E,costoPlaneado as costo_P,costoEjecutado as costo_E,costear,doc_itemDocumento_padre_cantidadPlaneado as cantidadPadre,cantAuxiliar", l_obj_documentoOT.f_str_getEid)
            l_str_retorno = Documento.f_str_guardarDetalleDocumento(l_dtt_detalles, p_int_ot, l_obj_documentoOT.f_str_getUid, l_obj_documentoOT.f_str_getEid, p_int_idUsuario, enu_tipoDocumento.ot)
            ' Totalization runs only when the detail was saved. Each totalization overwrites the
            ' previous result, so the last one decides the return value.
            If l_str_retorno = "" Then
                ' Totalization runs first with True and then with False for the same OT.
                l_str_retorno = Documento.f_str_totalizarDocumento(p_int_ot, True, l_obj_documentoOT.f_str_getEid, p_int_idUsuario)
                l_str_retorno = Documento.f_str_totalizarDocumento(p_int_ot, False, l_obj_documentoOT.f_str_getEid, p_int_idUsuario)
            End If
        End If
        Return l_str_retorno = ""
    End Function

#End Region

    ''' <summary>
    ''' Returns the id of the first report registered with code 'formatos/reporteTecnico', or 0 (the
    ''' Integer default) when none exists.
    ''' </summary>
    Public Shared Function f_int_idFormatoFirmado(ByVal p_int_reporte As Integer, ByVal p_str_eid As String) As Integer
        Dim l_int_retorno As Integer
        Dim l_dtt_report As DataTable = capadatos.samm_datos.rep_reporte.f_dttrep_reportes("reporte_codigo='formatos/reporteTecnico'", "", "id", p_str_eid)
        If l_dtt_report.Rows.Count > 0 Then l_int_retorno = l_dtt_report.Rows(0).Item("id")
        Return l_int_retorno
    End Function


    ''' <summary>
    ''' Builds a space-separated list of labels "prefix-number" for the report's active OTs with a
    ''' positive id. E.g. prefix OT and number 45 give "OT-45 ", and the result keeps its trailing
    ''' space. The eid argument passed to the query is an empty string.
    ''' </summary>
    Private Shared Function fp_str_obtenerDetalleOts(ByVal p_int_reporte As Integer) As String
        Dim l_dtt_datosOts As DataTable = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("[id_documento.ot]>0 and active=1 and id_reportetecnico=" & p_int_reporte, "[id_documento.ot]", "distinct [id_documento.ot],[doc_documento_ot_prefijo]+'-'+ cast([doc_documento_ot_documento_numero]as varchar(100)) as 'ot'", "")
        Dim l_str_ots As String = ""
        For Each l_dtr_dato As DataRow In l_dtt_datosOts.Rows
            l_str_ots &= l_dtr_dato.Item("ot").ToString & " "
        Next
        Return l_str_ots
    End Function
End Class
