' Rewrites a technical report's scheduled time entries (programaciones) when work is paused or
' when one activity is taken off the report. It then passes the changes on to the document items
' and the report's settlement. Both shared functions read the report's programaciones ordered by
' start time and change duration, start or active flag on ort_programacion objects. They also
' collect each programación's change in hours in a dictionary keyed by programación id. The
' changed list and that dictionary go to f_str_agregaItemDocumentoActividad and then to
' f_str_actualizarProgramacionesBD, in that order. Errors travel as concatenated text, and
' settlement (f_bol_liquidarOTREP) and any step after it run only while that text is still empty.
Imports System.Data.Common
Imports capadatos
Imports capadatos.samm_datos
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Security
Imports Microsoft.Practices.EnterpriseLibrary.Security.Cryptography
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Security.AntiXss


Partial Public Class Reporte

    ''' <summary>
    ''' Actualiza los tiempos d una programación ('Pausar')
    ''' </summary>
    ''' <param name="p_obj_programacion">programación que se está haciendo pausa</param>
    ''' <param name="p_dtt_tiempos">Tiempos registrados en la actividad pausada</param>
    ''' <param name="p_dat_fecha">Indica la fecha a la que se pausó la actividad</param>
    ''' <param name="p_int_idUsuario">identificador del usuario que está pausando</param>
    ''' <param name="p_str_eid">Identificador de la empresa</param>
    ''' <param name="p_str_uid">Identificador de la licencia del usuario</param>
    ''' <returns>String de errores</returns>
    ''' <remarks></remarks>
    Shared Function f_str_guardarTiempos(p_obj_programacion As ort_programacion,
                                         p_dtt_tiempos As DataTable,
                                         p_dat_fecha As Date,
                                         p_int_idUsuario As Integer,
                                         p_str_eid As String,
                                         p_str_uid As String,
                                         p_bol_mobile As Boolean) As String
        ' Collects error text from every step; an empty string means success and is what the
        ' caller gets when nothing failed.
        Dim l_str_errores As String = ""
        Dim l_obj_programacion As ort_programacion = Nothing
        ' Loaded so that its a_str_trabajos text can be copied as the comment of each updated
        ' programación.
        Dim l_obj_reporteTecnico As New ort_reporteTecnico(p_obj_programacion.a_int_id_reporteTecnico, p_int_idUsuario) 'Datos del reportes
        Dim l_str_mensajeRT As String 'Descripción del reporte
        '-------------------

        Dim l_arr_programaciones_actualizar As New ArrayList
        ' Holds one ort_programacion per existing programación of the report, handed to the
        ' support-item cost reduction before any time is changed.
        Dim l_arr_itemDoc As New ArrayList

        '1.  Actualizar items documento actividad
        '-------------------
        Dim l_int_idTiempoEjecucion As Integer = 0
        ' The incoming rows are rearranged around the pause date before any comparison, so every
        ' desde_fh written below comes from the reorganized table.
        p_dtt_tiempos = f_dtt_reorganizarFechas(p_dtt_tiempos, p_dat_fecha)
        ' Maps programación id to its change in hours (new minus stored), later consumed by
        ' f_str_agregaItemDocumentoActividad; each id gets at most one entry.
        Dim l_dic_duracionByid_actividad As New Dictionary(Of Integer, Double)

        Dim l_dti_itemsDoc_ot As DataView = New DataView(doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_programacion.a_int_id_documento_ot, "", "id, id_catalogo", p_str_eid))
        ' Existing programaciones of the same technical report, oldest first; the aliased
        ' id_actividad column is what both inner comparisons match on.
        Dim l_dtt_programacionesOt As DataTable = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico, "desde_fh", "id,[id_catalogo.actividad] as id_actividad,id_usuario,duracion,desde_fh", p_str_eid)

        'Obtener programaciones actuales

        For Each l_drw_tiempoEjecucionActual As DataRow In l_dtt_programacionesOt.Rows
            ' Loaded with user -1 only to build the list for the cost reduction below.
            l_obj_programacion = New ort_programacion(CInt(l_drw_tiempoEjecucionActual("id")), -1)
            l_arr_itemDoc.Add(l_obj_programacion)
        Next
        ' Support-item costs are reduced only when the company's usarSoporteItem parameter is "1";
        ' any error it returns skips every time update that follows.
        If Aplicacion.f_str_parametroGeneral("usarSoporteItem", "documentos", p_str_eid) = "1" Then
            l_str_errores = f_str_disminuirCostoSoporteItems(l_arr_itemDoc, p_obj_programacion.a_int_id_documento_ot, p_str_eid, p_int_idUsuario, p_str_uid)
        End If
        If l_str_errores = "" Then

            ' Each incoming row must provide id, cantidad, desde_fh and id_catalogoActividad
            ' columns.
            For Each l_drw_nuevoTiempo As DataRow In p_dtt_tiempos.Rows
                ' The stored programación of the incoming row supplies the activity used for the
                ' hour-change comparison.
                l_obj_programacion = New ort_programacion(CInt(l_drw_nuevoTiempo("id")), -1)
                ' Se recorren los items de doc buscando la actividad y la programación

                For Each l_drw_tiempoEjecucionActual As DataRow In l_dtt_programacionesOt.Rows
                    ' The ContainsKey guard keeps only the first incoming row's change for a
                    ' programación, so a later row with the same activity cannot overwrite it or
                    ' raise a duplicate-key error.
                    If l_drw_tiempoEjecucionActual("id_actividad") = l_obj_programacion.a_int_id_catalogo_actividad And Not l_dic_duracionByid_actividad.ContainsKey(l_drw_tiempoEjecucionActual("id")) Then
                        ' The change is (row start + new hours) minus (stored start + stored
                        ' hours). When both starts are equal it reduces to new minus stored hours.
                        ' For example, cantidad 3.5 against duracion 2 gives 1.5, and cantidad 1
                        ' against 2 gives -1.
                        Dim p_obj_programacionTemp As New ort_programacion(l_drw_tiempoEjecucionActual("id"), p_int_idUsuario)
                        'Se guarda la duracion por actividad para disminuir el costo de la licencia
                        l_dic_duracionByid_actividad.Add(l_drw_tiempoEjecucionActual("id"), (CDate(l_drw_tiempoEjecucionActual("desde_fh")).AddHours(l_drw_nuevoTiempo("cantidad")) - p_obj_programacionTemp.a_dat_desde_fh.AddHours(p_obj_programacionTemp.a_dbl_duracion)).TotalHours)
                        p_obj_programacionTemp = Nothing
                    End If

                    ' Every existing programación of the incoming row's activity gets the new
                    ' duration and start, so an activity spread over several programaciones ends
                    ' up with the same values in each.
                    If l_drw_tiempoEjecucionActual("id_actividad") = l_drw_nuevoTiempo("id_catalogoActividad") Then

                        Dim l_obj_programacionTemp As New ort_programacion(l_drw_tiempoEjecucionActual("id"), p_int_idUsuario)
                        l_obj_programacionTemp.a_dbl_duracion = l_drw_nuevoTiempo("cantidad")
                        l_obj_programacionTemp.a_dat_desde_fh = l_drw_nuevoTiempo("desde_fh")
                        ' The support-item link is cleared before these objects reach
                        ' f_str_agregaItemDocumentoActividad.
                        l_obj_programacionTemp.a_int_id_soporteItemDocumento = 0
                        l_obj_programacionTemp.a_int_id_reporteTecnico = p_obj_programacion.a_int_id_reporteTecnico

                        l_obj_programacionTemp.a_str_comentario = l_obj_reporteTecnico.a_str_trabajos
                        ' Each programación is saved at once; a failure is appended rather than
                        ' stopping the loop, but it does block the batch steps below.
                        l_str_errores += l_obj_programacionTemp.f_strActualizar(Nothing)
                        l_arr_programaciones_actualizar.Add(l_obj_programacionTemp)
                    End If
                Next
            Next

            ' Item documents and the batch database update run only if every individual save
            ' succeeded; the dictionary feeds the item-document step only.
            If l_str_errores = "" Then
                l_str_errores = f_str_agregaItemDocumentoActividad(l_arr_programaciones_actualizar, p_int_idUsuario, p_str_eid, p_str_uid, l_dic_duracionByid_actividad)
                l_str_errores += f_str_actualizarProgramacionesBD(l_arr_programaciones_actualizar, p_int_idUsuario, p_str_eid, p_str_uid, p_bol_mobile)
            End If
        End If
        ' Settlement is tried only on full success, and its Boolean result is not checked, so it
        ' never adds to the returned errors.
        If l_str_errores = "" Then
            'Verificar si las actividades que se estan guardando, ya estan todas liquidadas para liquidar el REP 
            f_bol_liquidarOTREP(p_obj_programacion.a_int_id_reporteTecnico, p_str_eid, p_int_idUsuario)
        End If

        Return l_str_errores
    End Function


    ''' <summary>
    ''' Takes the selected row's activity off the report. Its programaciones are deactivated with
    ''' duration zero, and the remaining programaciones of the same OT are packed forward so that
    ''' each newly met activity starts where the previous one ended. Returns concatenated error
    ''' text, empty on success. p_int_indiceSeleccionado must be a valid row index of p_dtt_tiempos,
    ''' because that row is read first.
    ''' </summary>
    Shared Function f_str_quitarActividad(p_obj_programacion As ort_programacion,
                                          p_dtt_tiempos As DataTable,
                                          p_int_indiceSeleccionado As Integer,
                                          p_dat_fechaInicia As Date,
                                          p_int_idUsuario As Integer,
                                          p_str_eid As String,
                                          p_str_uid As String) As String

        Dim l_str_errores As String = ""
        ' Holds "activity|start," entries giving the start assigned to each activity the first
        ' time it is placed; later programaciones of that activity reuse that start instead of
        ' taking a new slot.
        Dim l_str_materia As String = ""
        ' Set when the current activity already has an entry in l_str_materia; reset for each
        ' programación.
        Dim l_bln_valida As Boolean = False
        Dim l_intindiceActual As Integer = p_int_indiceSeleccionado
        ' Activity being removed; it stays 0 until the first removed programación is met, which
        ' sends later rows to the second branch.
        Dim l_int_actividad As Integer = 0
        ' Activity most recently given a slot; 0 means none has been placed yet, so the first
        ' placed programación is anchored at p_dat_fechaInicia.
        Dim l_int_actividadRecorrida As Integer = 0
        ' Running end time, which is where the next newly met activity will start.
        Dim l_dat_fecha_disminuir As Date
        Dim l_obj_programacion As New ort_programacion(p_dtt_tiempos.Rows(p_int_indiceSeleccionado)("id"), p_int_idUsuario)
        Dim l_arr_programaciones_actualizar As New ArrayList
        ' Maps programación id to hour change: minus the old duration for removed ones and 0 for
        ' the rest.
        Dim l_dic_duracionByid_actividad As New Dictionary(Of Integer, Double)

        ' Only programaciones of this report and OT, in ascending start order, which is what lets
        ' the running end time pack them in sequence.
        Dim l_dtt_programacionesOt As DataTable = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and  [id_documento.ot]=" & p_obj_programacion.a_int_id_documento_ot, "desde_fh asc", "id,[id_catalogo.actividad],[id_documento.ot],desde_fh", p_str_eid)
        l_intindiceActual = 0
        ' Walks every row but acts only at the selected index, so the inner work runs once.
        While l_intindiceActual < p_dtt_tiempos.Rows.Count

            Dim l_drw_nuevoTiempo As DataRow = p_dtt_tiempos.Rows(l_intindiceActual)
            If l_intindiceActual = p_int_indiceSeleccionado Then
                ' Se repiten los tiempos arrojados en la ot y se quitan sólo los que es igual a la actividad elimnada
                For Each l_drw_tiempoEjecucionActual As DataRow In l_dtt_programacionesOt.Rows
                    l_bln_valida = False
                    ' Each existing programación is reloaded with the acting user and goes into
                    ' the update list whether it changes or not.
                    l_obj_programacion = New ort_programacion(l_drw_tiempoEjecucionActual("id"), p_int_idUsuario)
                    If p_obj_programacion.a_int_id_documento_ot = CInt(l_drw_tiempoEjecucionActual("id_documento.ot")) And p_dtt_tiempos.Rows(l_intindiceActual)("id_catalogoActividad") = CInt(l_drw_tiempoEjecucionActual("id_catalogo.actividad")) Then

                        ' A removed programación is deactivated and zeroed; the negative old
                        ' duration lets the item-document step subtract those hours.
                        l_obj_programacion.a_bol_active = False
                        l_dic_duracionByid_actividad.Add(l_obj_programacion.a_int_id, -l_obj_programacion.a_dbl_duracion)
                        l_int_actividad = l_obj_programacion.a_int_id_catalogo_actividad
                        l_obj_programacion.a_dbl_duracion = 0
                        ' If a removed programación starts exactly at p_dat_fechaInicia, the
                        ' running end is pinned there, so the next activity moves into its place.
                        If l_obj_programacion.a_dat_desde_fh = p_dat_fechaInicia Then
                            l_dat_fecha_disminuir = p_dat_fechaInicia
                        End If
                    Else
                        l_dic_duracionByid_actividad.Add(l_obj_programacion.a_int_id, 0)
                        If l_int_actividad = 0 Then
                            ' First surviving programación met before any removed one: its start
                            ' is pulled back to p_dat_fechaInicia when later, and its end becomes
                            ' the running end.
                            If l_int_actividadRecorrida = 0 Then

                                If l_obj_programacion.a_dat_desde_fh > p_dat_fechaInicia Then
                                    l_obj_programacion.a_dat_desde_fh = p_dat_fechaInicia
                                End If
                                l_dat_fecha_disminuir = l_obj_programacion.a_dat_desde_fh.AddHours(l_obj_programacion.a_dbl_duracion)

                                l_int_actividadRecorrida = l_obj_programacion.a_int_id_catalogo_actividad
                                If l_str_materia = "" Then
                                    l_str_materia = l_str_materia & l_obj_programacion.a_int_id_catalogo_actividad & "|" & l_obj_programacion.a_dat_desde_fh & ","
                                End If

                            Else
                                ' On a change of activity, the start already recorded for that
                                ' activity is reused; if none is recorded, the programación starts
                                ' at the running end and pushes the running end forward by its
                                ' duration.
                                If l_int_actividadRecorrida <> l_obj_programacion.a_int_id_catalogo_actividad Then
                                    If l_str_materia <> "" Then
                                        For Each l_str_arr In l_str_materia.Split(",")
                                            If l_str_arr <> "" Then
                                                If CInt(l_str_arr.Split("|")(0)) = l_obj_programacion.a_int_id_catalogo_actividad Then
                                                    l_bln_valida = True
                                                End If
                                            End If
                                        Next
                                    End If

                                    If Not l_bln_valida Then

                                        l_obj_programacion.a_dat_desde_fh = l_dat_fecha_disminuir
                                        l_str_materia = l_str_materia & l_obj_programacion.a_int_id_catalogo_actividad & "|" & l_obj_programacion.a_dat_desde_fh & ","
                                        l_dat_fecha_disminuir = l_obj_programacion.a_dat_desde_fh.AddHours(l_obj_programacion.a_dbl_duracion)

                                        l_int_actividadRecorrida = l_obj_programacion.a_int_id_catalogo_actividad
                                    Else
                                        For Each l_str_arr In l_str_materia.Split(",")
                                            If l_str_arr <> "" Then
                                                If CInt(l_str_arr.Split("|")(0)) = l_obj_programacion.a_int_id_catalogo_actividad Then
                                                    ' The recorded start is stored as text and converted
                                                    ' back to a Date implicitly, so it relies on the
                                                    ' same culture that formatted it.
                                                    l_obj_programacion.a_dat_desde_fh = l_str_arr.Split("|")(1)
                                                End If
                                            End If
                                        Next
                                    End If
                                Else

                                    ' Same activity as the one just placed: it shares the recorded
                                    ' start and leaves the running end where it is.
                                    If l_str_materia <> "" Then
                                        For Each l_str_arr In l_str_materia.Split(",")
                                            If l_str_arr <> "" Then
                                                If CInt(l_str_arr.Split("|")(0)) = l_obj_programacion.a_int_id_catalogo_actividad Then
                                                    l_obj_programacion.a_dat_desde_fh = l_str_arr.Split("|")(1)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            ' Example: A at 08:00 for 2h, B at 10:00 for 1h, C at 11:00 for 3h,
                            ' removing B with p_dat_fechaInicia 08:00. A is first and stays at
                            ' 08:00, giving a running end of 10:00. B is zeroed, and since it
                            ' starts at 10:00 and not 08:00, the running end stays at 10:00. C is
                            ' new, so it starts at 10:00 and the running end becomes 13:00, which
                            ' closes B's gap.
                            If l_obj_programacion.a_int_id_catalogo_actividad <> l_int_actividad Then

                                If l_int_actividadRecorrida = 0 Then

                                    If l_obj_programacion.a_dat_desde_fh > p_dat_fechaInicia Then
                                        l_obj_programacion.a_dat_desde_fh = p_dat_fechaInicia
                                    End If
                                    l_dat_fecha_disminuir = l_obj_programacion.a_dat_desde_fh.AddHours(l_obj_programacion.a_dbl_duracion)

                                    ' Whether or not the list is empty, the entry ends up
                                    ' appended, since an empty list yields no match.
                                    If l_str_materia <> "" Then
                                        l_str_materia = l_str_materia & l_obj_programacion.a_int_id_catalogo_actividad & "|" & l_obj_programacion.a_dat_desde_fh & ","
                                    Else

                                        For Each l_str_arr In l_str_materia.Split(",")
                                            If l_str_arr <> "" Then
                                                If CInt(l_str_arr.Split("|")(0)) = l_obj_programacion.a_int_id_catalogo_actividad Then
                                                    l_bln_valida = True
                                                End If
                                            End If
                                        Next
                                        If Not l_bln_valida Then

                                            l_str_materia = l_str_materia & l_obj_programacion.a_int_id_catalogo_actividad & "|" & l_obj_programacion.a_dat_desde_fh & ","
                                        End If
                                    End If

                                    l_int_actividadRecorrida = l_obj_programacion.a_int_id_catalogo_actividad

                                Else

                                    If l_str_materia <> "" Then
                                        For Each l_str_arr In l_str_materia.Split(",")
                                            If l_str_arr <> "" Then
                                                If CInt(l_str_arr.Split("|")(0)) = l_obj_programacion.a_int_id_catalogo_actividad Then
                                                    l_bln_valida = True
                                                End If
                                            End If
                                        Next
                                    End If
                                    ' Same placement rule as before the removed activity was met:
                                    ' take the running end if the activity is new, else reuse its
                                    ' recorded start.
                                    If Not l_bln_valida Then
                                        l_obj_programacion.a_dat_desde_fh = l_dat_fecha_disminuir

                                        l_str_materia = l_str_materia & l_obj_programacion.a_int_id_catalogo_actividad & "|" & l_obj_programacion.a_dat_desde_fh & ","
                                        l_dat_fecha_disminuir = l_obj_programacion.a_dat_desde_fh.AddHours(l_obj_programacion.a_dbl_duracion)
                                        l_int_actividadRecorrida = l_obj_programacion.a_int_id_catalogo_actividad
                                    Else
                                        For Each l_str_arr In l_str_materia.Split(",")
                                            If l_str_arr <> "" Then
                                                If CInt(l_str_arr.Split("|")(0)) = l_obj_programacion.a_int_id_catalogo_actividad Then
                                                    l_obj_programacion.a_dat_desde_fh = l_str_arr.Split("|")(1)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Every programación of the report, changed or not, enters the list, so it
                    ' lines up one to one with the dictionary entries.
                    l_arr_programaciones_actualizar.Add(l_obj_programacion)
                Next

            End If
            l_intindiceActual += 1
        End While

        ' Both batch steps run even when the first fails; their errors are concatenated.
        l_str_errores = f_str_agregaItemDocumentoActividad(l_arr_programaciones_actualizar, p_int_idUsuario, p_str_eid, p_str_uid, l_dic_duracionByid_actividad)
        l_str_errores += f_str_actualizarProgramacionesBD(l_arr_programaciones_actualizar, p_int_idUsuario, p_str_eid, p_str_uid, False)

        If l_str_errores = "" Then

            ' Settlement runs only after both batch steps succeeded, and its result is not
            ' checked.
            f_bol_liquidarOTREP(p_obj_programacion.a_int_id_reporteTecnico, p_str_eid, p_int_idUsuario)

        End If

        If l_str_errores = "" Then
            ' The OT and report dates are recalculated last, only when everything before
            ' succeeded; its error text becomes the return value.
            l_str_errores = f_str_recalcularFechas(p_obj_programacion.a_int_id_documento_ot, p_obj_programacion.a_int_id_reporteTecnico, p_int_idUsuario, p_str_eid, p_str_uid)
        End If


        Return l_str_errores
    End Function


End Class
