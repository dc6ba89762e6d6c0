Imports capadatos.samm_datos

Partial Public Class Reporte


    ''' <summary>
    ''' For each expense detail, finds the document item whose catalog matches the detail's catalog
    ''' and takes the detail's quantity and value back out of that item's executed totals and out of
    ''' its parent item's executed cost. Details with no matching item are skipped. The save results
    ''' of all updates are joined into one string, so an empty result means no save reported
    ''' anything.
    ''' </summary>
    Public Shared Function f_str_disminuirValoresItemDocumentoGastos(ByVal p_objV_detalleGastoDocumentoOT As ArrayList, ByVal p_int_idDocumento As Integer, ByVal p_str_idDetalleGasto As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String) As String
        Dim v_str_resultado As String = ""
        ' Loads the document's items once, before the loop; every expense detail is then matched
        ' against this same snapshot of ids and catalogs.
        Dim v_objC_itemsDocumentoDatatable As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento, "", "id,id_catalogo", p_str_eid)
        Dim v_objC_itemDocumento As doc_itemDocumento
        Dim v_objC_detalleGasto As gas_detalleGasto
        Dim v_objC_catalogoGastoServicios As cat_catalogo
        Dim v_objC_itemsDocumento As DataView
        Dim v_objC_itemDocumentoSuperior As doc_itemDocumento
        For Each v_objC_documento_ot_detalleGasto As gas_documento_ot_detalleGasto In p_objV_detalleGastoDocumentoOT
            v_objC_detalleGasto = New gas_detalleGasto(v_objC_documento_ot_detalleGasto.a_int_id_detalleGasto, p_int_idUsuario)
            ' Filters the snapshot by the detail's catalog; when the document holds several items
            ' with that catalog, only the first row in the view is used.
            v_objC_itemsDocumento = New DataView(v_objC_itemsDocumentoDatatable, "id_catalogo=" & v_objC_detalleGasto.a_int_id_catalogo, "", DataViewRowState.CurrentRows)
            If v_objC_itemsDocumento.Count > 0 Then
                ' Builds the item from its id rather than from the row, so its amounts come from
                ' the object constructor and not from the snapshot, which only holds id and
                ' id_catalogo.
                v_objC_itemDocumento = New doc_itemDocumento(CInt(v_objC_itemsDocumento(0)("id")), p_int_idUsuario)
                v_objC_catalogoGastoServicios = New cat_catalogo(v_objC_itemDocumento.a_int_id_catalogo, p_int_idUsuario)
                v_objC_itemDocumento.a_dbl_cantidadEjecutado -= v_objC_detalleGasto.a_dbl_cantidad
                v_objC_itemDocumento.a_dbl_costoEjecutado -= v_objC_detalleGasto.a_dbl_valor
                ' Compares the planned unit value with the result of Documento.f_dbl_cobrar for
                ' this catalog and item; when they are equal, that same charge is subtracted from
                ' the executed unit value, otherwise the planned unit value is subtracted.
                If v_objC_itemDocumento.a_dbl_valorUnitarioPlaneado - Documento.f_dbl_cobrar(New cat_catalogo(v_objC_detalleGasto.a_int_id_catalogo, -1), v_objC_itemDocumento, 2, v_objC_detalleGasto.f_str_getUid(), v_objC_detalleGasto.f_str_getEid(), p_int_idUsuario) = 0 Then
                    v_objC_itemDocumento.a_dbl_valorUnitarioEjecutado -= Documento.f_dbl_cobrar(New cat_catalogo(v_objC_detalleGasto.a_int_id_catalogo, -1), v_objC_itemDocumento, 2, v_objC_detalleGasto.f_str_getUid(), v_objC_detalleGasto.f_str_getEid(), p_int_idUsuario)
                Else
                    v_objC_itemDocumento.a_dbl_valorUnitarioEjecutado -= v_objC_itemDocumento.a_dbl_valorUnitarioPlaneado
                End If
                ' Saves the item before the parent item is loaded and changed.
                v_str_resultado &= v_objC_itemDocumento.f_strActualizar(Nothing)
                ' The parent item is taken from the item's a_int_id_itemDocumento_superior and is
                ' reduced by the detail's value only; quantity and unit value of the parent are
                ' left as they are.
                v_objC_itemDocumentoSuperior = New doc_itemDocumento(v_objC_itemDocumento.a_int_id_itemDocumento_superior, p_int_idUsuario)
                v_objC_itemDocumentoSuperior.a_dbl_costoEjecutado -= v_objC_detalleGasto.a_dbl_valor
                v_str_resultado &= Documento.f_str_guardarItemDocumento(v_objC_itemDocumentoSuperior, False, p_str_uid, p_str_eid, p_int_idUsuario, True, 0, "")
                ' Only items of catalog 4 also go through the tempario catalog update for their
                ' document.
                If v_objC_itemDocumento.a_int_id_catalogo = 4 Then
                    v_str_resultado &= Documento.f_str_actualizarCatalogoTempario_Documento(v_objC_itemDocumento.a_int_id_documento, v_objC_itemDocumento.a_int_id_catalogo, v_objC_itemDocumento.a_int_id, p_str_uid, p_str_eid, p_int_idUsuario)
                End If
            End If
        Next
        Return v_str_resultado
    End Function


    ''' <summary>
    ''' Reverses the time and cost that each programacion had added to the matching activity item of
    ''' the given document and to that item's support rows, then totals the document again.
    ''' Programaciones whose activity catalog has no item in the document are skipped.
    ''' </summary>
    Public Shared Function f_str_disminuirCostoSoporteItems(ByVal p_objV_programaciones As ArrayList, ByVal p_int_idDocumentoAntiguo As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String) As String
        Dim v_str_resultado As String = ""
        ' Item snapshot taken once; each programacion's activity catalog is looked up in it.
        Dim v_objC_itemDocumentoDatatable As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumentoAntiguo, "", "id, id_catalogo", p_str_eid)
        Dim v_dbl_actividad_duracion As Double = 0
        Dim v_dbl_actividad_costo As Double = 0
        Dim v_dbl_actividad_horasOrdinales As Double = 0
        Dim v_objC_itemDocumento As doc_itemDocumento
        Dim v_objC_itemDocumentosView As DataView
        Dim v_objC_soporteItemDocumentos As DataTable
        Dim v_objC_SoporteItemDocumento As doc_soporteItemDocumento
        For Each v_objC_Programacion As ort_programacion In p_objV_programaciones
            ' The three accumulators are reset for every programacion, so the later additions only
            ' ever hold that one programacion's cost, duration and ordinary hours.
            v_dbl_actividad_duracion = 0
            v_dbl_actividad_costo = 0
            v_dbl_actividad_horasOrdinales = 0
            v_objC_itemDocumentosView = New DataView(v_objC_itemDocumentoDatatable, "id_catalogo=" & v_objC_Programacion.a_int_id_catalogo_actividad, "", DataViewRowState.CurrentRows)
            If v_objC_itemDocumentosView.Count > 0 Then
                v_objC_itemDocumento = New doc_itemDocumento(CInt(v_objC_itemDocumentosView(0)("id")), p_int_idUsuario)
                ' Support rows are selected by item, by the programacion's user, by the period of
                ' its start date in yyyyMM form and by the activity catalog, so only the month in
                ' which the programacion starts is reduced.
                v_objC_soporteItemDocumentos = doc_soporteItemDocumento.f_dttdoc_soporteItemDocumentos("id_itemdocumento=" & v_objC_itemDocumento.a_int_id & "and id_usuario=" & v_objC_Programacion.a_int_id_usuario & " and periodo='" & Format(v_objC_Programacion.a_dat_desde_fh, "yyyyMM") & "' and doc_itemdocumento_id_catalogo=" & v_objC_Programacion.a_int_id_catalogo_actividad, "", "id,id_usuario,periodo,doc_itemdocumento_id_catalogo,id_itemDocumento, duracionEjecutada, Costo, horasOrdinales", p_str_eid)
                ' Each matching support row receives the whole reduction; when several rows match,
                ' each one is reduced by the full amounts.
                For Each v_objC_soportedItemDocumento As DataRow In v_objC_soporteItemDocumentos.Rows
                    v_objC_SoporteItemDocumento = New doc_soporteItemDocumento(CInt(v_objC_soportedItemDocumento.Item("id")), p_int_idUsuario)
                    v_objC_SoporteItemDocumento.a_dbl_Costo -= Documento.f_dbl_costearActividad(v_objC_Programacion, False)
                    v_objC_SoporteItemDocumento.a_dbl_duracionEjecutada -= v_objC_Programacion.a_dbl_duracion
                    v_objC_SoporteItemDocumento.a_dbl_horasFestivas -= Aplicacion.f_dbl_horasFestivas(v_objC_Programacion.a_dbl_duracion, v_objC_Programacion.a_dat_desde_fh, p_str_eid)
                    v_objC_SoporteItemDocumento.a_dbl_horasNocturnas -= Aplicacion.f_dbl_horasNocturnas(v_objC_Programacion.a_dbl_duracion, v_objC_Programacion.a_dat_desde_fh, p_str_eid)
                    ' Ordinary hours are the duration minus the nocturnal and festive hours. For
                    ' example, a duration of 8 with 2 nocturnal and 1 festive hour removes 5
                    ' ordinary hours.
                    v_objC_SoporteItemDocumento.a_dbl_horasOrdinales -= (v_objC_Programacion.a_dbl_duracion - Aplicacion.f_dbl_horasNocturnas(v_objC_Programacion.a_dbl_duracion, v_objC_Programacion.a_dat_desde_fh, p_str_eid) - Aplicacion.f_dbl_horasFestivas(v_objC_Programacion.a_dbl_duracion, v_objC_Programacion.a_dat_desde_fh, p_str_eid))
                    ' Clamps at zero after subtracting, so a row that held less than the reduction
                    ' ends at 0 instead of a negative value. For example, an executed duration of
                    ' 3 minus 5 gives -2, which is stored as 0.
                    If v_objC_SoporteItemDocumento.a_dbl_duracionEjecutada < 0 Then v_objC_SoporteItemDocumento.a_dbl_duracionEjecutada = 0
                    If v_objC_SoporteItemDocumento.a_dbl_horasNocturnas < 0 Then v_objC_SoporteItemDocumento.a_dbl_horasNocturnas = 0
                    If v_objC_SoporteItemDocumento.a_dbl_horasFestivas < 0 Then v_objC_SoporteItemDocumento.a_dbl_horasFestivas = 0
                    If v_objC_SoporteItemDocumento.a_dbl_horasOrdinales < 0 Then v_objC_SoporteItemDocumento.a_dbl_horasOrdinales = 0
                    v_str_resultado &= v_objC_SoporteItemDocumento.f_strActualizar(Nothing)
                Next
                v_dbl_actividad_costo += Documento.f_dbl_costearActividad(v_objC_Programacion, False)
                v_dbl_actividad_duracion += v_objC_Programacion.a_dbl_duracion
                v_dbl_actividad_horasOrdinales += (v_objC_Programacion.a_dbl_duracion - Aplicacion.f_dbl_horasNocturnas(v_objC_Programacion.a_dbl_duracion, v_objC_Programacion.a_dat_desde_fh, p_str_eid) - Aplicacion.f_dbl_horasFestivas(v_objC_Programacion.a_dbl_duracion, v_objC_Programacion.a_dat_desde_fh, p_str_eid))
                ' The item loses the programacion's duration from its executed quantity, along
                ' with the ordinary hours and the cost, computed the same way as for the support
                ' rows.
                v_objC_itemDocumento.a_dbl_cantidadEjecutado -= v_dbl_actividad_duracion
                v_objC_itemDocumento.a_dbl_horasOrdinales -= v_dbl_actividad_horasOrdinales
                v_objC_itemDocumento.a_dbl_costoEjecutado -= v_dbl_actividad_costo
                ' Keeps the item's executed quantity and all three hour fields non-negative before
                ' saving.
                If v_objC_itemDocumento.a_dbl_cantidadEjecutado < 0 Then v_objC_itemDocumento.a_dbl_cantidadEjecutado = 0
                If v_objC_itemDocumento.a_dbl_horasNocturnas < 0 Then v_objC_itemDocumento.a_dbl_horasNocturnas = 0
                If v_objC_itemDocumento.a_dbl_horasFestivas < 0 Then v_objC_itemDocumento.a_dbl_horasFestivas = 0
                If v_objC_itemDocumento.a_dbl_horasOrdinales < 0 Then v_objC_itemDocumento.a_dbl_horasOrdinales = 0
                v_str_resultado &= v_objC_itemDocumento.f_strActualizar(Nothing)
                ' The extra tempario update runs only for activity catalog 4.
                If v_objC_Programacion.a_int_id_catalogo_actividad = 4 Then
                    v_str_resultado &= Documento.f_str_actualizarCatalogoTempario_Documento(v_objC_itemDocumento.a_int_id_documento, v_objC_Programacion.a_int_id_catalogo_actividad, v_objC_itemDocumento.a_int_id, p_str_uid, p_str_eid, p_int_idUsuario)
                End If
            End If
        Next

        ' Totals run once, after every programacion has been reversed, so the document totals
        ' reflect all the item changes together.
        v_str_resultado &= Documento.f_str_totalizarDocumento(p_int_idDocumentoAntiguo, False, p_str_eid, p_int_idUsuario)
        Return v_str_resultado
    End Function


    ''' <summary>
    ''' Redistributes the reported activity durations over the report's programaciones, checks each
    ''' programacion's schedule, then adds document items, saves the programaciones and liquidates
    ''' the report. Each stage runs only while the result string is still empty, so the first
    ''' non-empty result stops the later stages and is returned.
    ''' </summary>
    Public Shared Function f_str_actualizaReporte(ByVal p_int_reporte As Integer, ByVal p_dbl_duracionOT As Double, ByVal p_str_actividades As String, ByVal p_int_idUsuario As Integer, ByVal p_dat_fecha As Date, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_mobile As Boolean) As String
        Dim v_str_resultado As String = ""
        Dim v_dic_catalogos_duracion As New Dictionary(Of Integer, Double)
        ' Programaciones are loaded in ascending id order. The start-time chaining in
        ' f_str_EditarActividades depends on this order.
        Dim v_dttProgramaciones As DataTable = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" + p_int_reporte.ToString, " id asc", " id ", p_str_eid)
        Dim v_objC_programacion As ort_programacion = Nothing
        Dim v_objC_programaciones As New ArrayList
        Dim v_objC_seguridad As New Seguridad
        ' Loads the permissions of the calling user's profile into the security object before the
        ' permission check.
        v_objC_seguridad.s_setPermisos(New seg_usuario(p_int_idUsuario, -1).a_int_id_perfil)
        Dim v_bol_implicaReportar As Boolean = v_objC_seguridad.f_bln_tienePermiso("ort_reporteTecnico", "puedeReportar")
        'envio el objeto que se va a editar a la programacion
        For Each v_datRow As DataRow In v_dttProgramaciones.Rows

            v_objC_programacion = New ort_programacion(CInt(v_datRow("id")), p_int_idUsuario)
            v_objC_programaciones.Add(v_objC_programacion)
        Next
        ' Receives the list by reference and changes the same programacion objects, so the
        ' durations and start times it sets are the ones validated and saved below.
        v_str_resultado = f_str_EditarActividades(p_dbl_duracionOT, p_int_idUsuario, p_str_actividades, p_str_eid, p_str_uid, v_objC_programaciones, p_dat_fecha)
        If v_str_resultado = "" Then
            Dim v_int_res As Integer = 0
            For Each v_objC_programacionAEditar As ort_programacion In v_objC_programaciones
                ' A positive result from the schedule check is returned as "cruceEnActividad|"
                ' followed by that value, and the remaining programaciones are not checked.
                v_int_res = Programacion.f_int_validarHorario(v_objC_programacionAEditar, 6, p_str_eid, True)
                If v_int_res > 0 Then
                    v_str_resultado = "cruceEnActividad|" & v_int_res
                    Exit For
                End If
            Next
        End If
        For Each v_objC_programacionAEditar As ort_programacion In v_objC_programaciones
            ' The dictionary is keyed by each programacion's id with its new duration. It is
            ' filled even when an earlier stage failed, but it is only read when the result is
            ' still empty.
            v_dic_catalogos_duracion.Add(v_objC_programacionAEditar.a_int_id, v_objC_programacionAEditar.a_dbl_duracion)
        Next
        If v_str_resultado = "" Then
            ' Adds the document items for the edited activities, using the durations collected in
            ' the dictionary.
            If v_str_resultado = "" Then v_str_resultado = f_str_agregaItemDocumentoActividad(v_objC_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, v_dic_catalogos_duracion)
            If v_str_resultado = "" Then
                ' The liquidation call that follows is made after this save, whatever text the
                ' save returns.
                v_str_resultado = f_str_actualizarProgramacionesBD(v_objC_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile)
                'se asume que los cambios realizados son perfectos(exactamente al 100%), por lo cual se ha tomado la desición de liquidar automáticamente
                f_bol_liquidarOTREP(p_int_reporte, p_str_eid, p_int_idUsuario)
            End If
        End If
        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Parses p_str_actividades as entries separated by "|", each written as catalogId@duration. It
    ''' sets the duration of every programacion whose activity catalog appears in the string and
    ''' chains start times so each programacion starts when the previous one ends. Every entry must
    ''' contain "@" followed by a number that CDbl accepts, and the list must hold at least one
    ''' programacion.
    ''' </summary>
    Private Shared Function f_str_EditarActividades(ByVal p_dbl_duracion As Double, ByVal p_int_idUsuario As Integer, ByVal p_str_actividades As String, ByVal p_str_eid As String, ByVal p_str_uid As String, ByRef p_objV_programaciones As ArrayList, ByVal p_dat_fechaInicial As Date) As String
        Dim v_str_resultado As String = ""
        Dim v_objV_programaciones As ArrayList = p_objV_programaciones
        Dim v_objC_programacion As ort_programacion = Nothing 'programacion de la base de datos con la que se debe trabajar
        Dim v_int_conteoA As Integer 'conteo de actividades
        Dim v_dbl_sumatoriaDuracionActividadesReporte As Double
        Dim v_int_actividadesRealizadasCantidad As Integer
        Dim v_str_cadenaActividad As String
        Dim v_objV_actividadesReporte As New ArrayList
        ' The duration sum counts each catalog id only once, taking the first entry seen for it;
        ' repeated catalog ids do not add to the total.
        For Each v_str_actividad As String In p_str_actividades.Split("|"c)
            If Not v_objV_actividadesReporte.Contains(v_str_actividad.Split("@"c)(0)) Then
                v_dbl_sumatoriaDuracionActividadesReporte += CDbl(v_str_actividad.Split("@"c)(1))
                v_objV_actividadesReporte.Add(v_str_actividad.Split("@"c)(0))
            End If
        Next
        v_int_conteoA = 1
        ' Unlike the sum, this count includes repeated entries, because it is the raw number of
        ' "|"-separated parts.
        v_int_actividadesRealizadasCantidad = p_str_actividades.Split("|"c).Length
        For v_int_contadorRegistro As Integer = 0 To v_objV_programaciones.Count - 1
            For Each v_str_report As String In p_str_actividades.Split("|"c)
                ' The same list element is fetched for every entry, so all entries act on one
                ' programacion, and a later entry with the same catalog overwrites an earlier
                ' one's duration.
                v_objC_programacion = CType(v_objV_programaciones(v_int_contadorRegistro), ort_programacion)
                v_str_cadenaActividad = v_str_report
                With v_objC_programacion
                    If .a_int_id_catalogo_actividad = CInt(v_str_cadenaActividad.Split("@"c)(0)) Then
                        'si se ha seleccionado un periodo a ser editado
                        If p_dbl_duracion > 0 Then
                            If v_dbl_sumatoriaDuracionActividadesReporte > 0 Then
                                ' Scales the requested total duration in proportion to the
                                ' reported durations. For example, "10@2|11@6" with a total of 4
                                ' gives a sum of 8, so catalog 10 gets 2*4/8 = 1 hour and catalog
                                ' 11 gets 6*4/8 = 3 hours.
                                .a_dbl_duracion = ((CDbl(v_str_cadenaActividad.Split("@"c)(1)) * p_dbl_duracion) / v_dbl_sumatoriaDuracionActividadesReporte)
                            Else
                                ' When every reported duration is zero, the total is split evenly
                                ' by entry count: a total of 4 over two entries gives 2 hours
                                ' each.
                                .a_dbl_duracion = p_dbl_duracion / v_int_actividadesRealizadasCantidad
                            End If
                        Else
                            ' Without a requested total, the reported duration is used directly.
                            .a_dbl_duracion = CDbl(v_str_cadenaActividad.Split("@"c)(1))
                        End If
                        'Si no es la primera programacion, es decir, tiene hermano anterior
                        If v_int_contadorRegistro > 0 Then
                            ' The start is the previous programacion's start plus its duration in
                            ' hours, and that previous element was already updated in the earlier
                            ' outer iteration. For example, 08:00 plus 1.5 hours gives 09:30.
                            ' Programaciones whose catalog is not in the string keep their start
                            ' time.
                            .a_dat_desde_fh = DirectCast(v_objV_programaciones(v_int_contadorRegistro - 1), ort_programacion).a_dat_desde_fh.AddHours(DirectCast(v_objV_programaciones(v_int_contadorRegistro - 1), ort_programacion).a_dbl_duracion)
                        End If
                    End If
                End With
                v_int_conteoA += 1
            Next
            ' Writes the reference back into the same slot it came from.
            v_objV_programaciones(v_int_contadorRegistro) = v_objC_programacion
        Next

        'Actualizar la fecha inicial de acuerdo a la fecha final de la última actividad
        Dim v_objC_reporteTecnico As ort_programacion = CType(v_objV_programaciones.Item(v_objV_programaciones.Count - 1), ort_programacion)
        ' Computes the end of the last programacion; Item(Count - 1) throws when the list is
        ' empty.
        p_dat_fechaInicial = v_objC_reporteTecnico.a_dat_desde_fh.AddHours(v_objC_reporteTecnico.a_dbl_duracion)
        v_objC_reporteTecnico = Nothing
        p_objV_programaciones = v_objV_programaciones
        Return v_str_resultado
    End Function

    Private Shared Function f_str_actualizarProgramacionesBD(ByVal p_objV_programaciones As ArrayList, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_mobile As Boolean) As String
        ' Overload that always asks for the report email.
        Return f_str_actualizarProgramacionesBD(p_objV_programaciones, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile, True)
    End Function

    ''' <summary>
    ''' Recomputes each programacion's cost and then saves it. Programaciones with a positive id are
    ''' activated when inactive or otherwise updated, and the rest are inserted and counted as new.
    ''' Save results are concatenated into the returned string.
    ''' </summary>
    Private Shared Function f_str_actualizarProgramacionesBD(ByVal p_objV_programaciones As ArrayList, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_bol_mobile As Boolean, ByVal p_bol_enviarCorreo As Boolean) As String
        Dim v_str_res As String = ""
        Dim v_int_nuevoAsignados As Integer = 0
        If v_str_res = "" Then
            For Each v_objC_programacion_guardar As ort_programacion In p_objV_programaciones
                ' Cost is recalculated before the save so that the stored cost matches the
                ' duration set earlier.
                v_objC_programacion_guardar.a_dbl_costo = f_dbl_costoProgramacion(v_objC_programacion_guardar)
                If v_objC_programacion_guardar.a_int_id > 0 Then  'Actualizar
                    If Not v_objC_programacion_guardar.a_bol_active Then  'activar
                        v_str_res &= v_objC_programacion_guardar.f_strActivar(Nothing)
                    Else
                        v_str_res &= v_objC_programacion_guardar.f_strActualizar(Nothing)
                    End If
                Else 'insertar
                    v_str_res &= v_objC_programacion_guardar.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                    v_int_nuevoAsignados += 1
                End If
            Next
        End If
        If p_bol_enviarCorreo Then
            If Not p_bol_mobile Then
                ' The email is built from the first programacion, so the list must not be empty
                ' when an email is sent.
                v_str_res &= f_str_enviarCorreoReporteTecnico(CType(p_objV_programaciones(0), ort_programacion), p_str_eid, p_int_idUsuario)
            Else
                ' On mobile, the email is sent only when every programacion in the list was newly
                ' inserted in this call.
                If p_objV_programaciones.Count = v_int_nuevoAsignados Then
                    v_str_res &= f_str_enviarCorreoReporteTecnico(CType(p_objV_programaciones(0), ort_programacion), p_str_eid, p_int_idUsuario)
                End If
            End If
        End If
        Return v_str_res
    End Function
End Class
