' Edits one programming (an agenda entry for a technician) in bulk, across one or more technicians
' and optionally every day of its group. f_str_editarProgramacionMasiva builds the replacement
' entries in memory, checks each against existing schedules, and only when no conflict is found
' removes or postpones the old entries and inserts the new ones, sending a mail per inserted
' entry. f_dat_calcularFecha and f_arr_programacionesDia chain activity start times so activities
' follow one another, and f_str_eliminarProgramaciones deactivates the old group. The shared
' result convention is a string: empty means success, anything else is conflicting ids or an error
' message.
Imports System.Data.SqlClient
Imports capadatos
Imports capadatos.samm_datos
Imports capadatos.Cliente
Partial Public Class Programacion

    ''' <summary>
    ''' Returns "" on success, a comma-separated list of conflicting programming ids, or the first
    ''' error message from postponing, deleting, updating or inserting. p_str_tecnicos is a comma
    ''' list of user ids and p_str_actividades a "|" list of "activityId@hours" pairs.
    ''' </summary>
    Private Shared Function f_str_editarProgramacionMasiva(ByVal p_int_idPROG As Integer, ByVal p_dat_fecha As Date, ByVal p_int_ot As Integer, ByVal p_dbl_duracion As Double, ByVal p_str_tecnicos As String, ByVal p_str_actividades As String, ByVal p_tipoProgramacion As sellario.enu_tipoProgramacion, ByVal p_str_comentario As String, ByVal p_str_programacion As String, ByVal p_uid As String, ByVal p_id_usuario As Integer, ByVal p_str_eid As String, ByVal p_bol_fechasPROG As Boolean, ByVal p_int_motivoCancelacion As Integer) As String

        Dim l_str_tecnicos As String = ""
        Dim l_dat_fecha As New Date()
        Dim l_arr_nuevasPROG As New ArrayList
        Dim l_dbl_duracionOTS As Double = 0 'se usa para las ordenes de trabajo 
        Dim l_int_validaHor As Integer = 0
        Dim l_arr_notificaciones As New ArrayList
        Dim l_int_idPROG As Integer = 0
        Dim l_str_idsJefesProveedor As String = ""
        ' The programming as it is before the edit is loaded first, because the old rows are
        ' deactivated or postponed later and its id, parent and start date are still needed to
        ' link and date the new rows.
        Dim l_prog_anterior As New samm_datos.ort_programacion(p_int_idPROG, -1)
        Dim l_dt_PROG As DataTable = Nothing
        Dim l_dt_PROG_usuario As DataTable = Nothing
        Dim l_dbl_horasSinDuracion As Double = 0
        Dim l_PROG As samm_datos.ort_programacion
        ' "0@0" is treated the same as no activities at all.
        If p_str_actividades = "0@0" Then p_str_actividades = ""
        'esta condicion valida si se actualiza toda la programacion de actividades de la ot  
        If p_bol_fechasPROG And l_prog_anterior.a_int_id_catalogo_actividad = 0 Then
            ' A row with no parent is itself the group root, so its own id is used; a child row
            ' uses its parent id so the whole group is found.
            If l_prog_anterior.a_int_id_programacion = 0 Then
                l_dt_PROG = samm_datos.ort_programacion.f_dttort_programaciones("(id =" & p_int_idPROG & " or id_programacion=" & p_int_idPROG & ")", " desde_fh asc ", "distinct desde_fh", p_str_eid)

            Else
                l_dt_PROG = samm_datos.ort_programacion.f_dttort_programaciones("(id =" & l_prog_anterior.a_int_id_programacion & " or id_programacion=" & l_prog_anterior.a_int_id_programacion & ")", " desde_fh asc ", "distinct desde_fh", p_str_eid)
            End If

        End If

        If p_str_tecnicos.Contains(",") Then
            l_PROG = New samm_datos.ort_programacion(p_int_idPROG, p_id_usuario)
            If l_PROG.a_int_id_programacion > 0 And l_PROG.a_int_id_catalogo_actividad = 0 Then
                l_dt_PROG_usuario = samm_datos.ort_programacion.f_dttort_programaciones("(id =" & l_PROG.a_int_id_programacion & " or id_programacion=" & l_PROG.a_int_id_programacion & ") and  convert( smalldatetime,cast(desde_fh as varchar(12)),103 )=" & Quavavan.f_str_fechaBD(l_PROG.a_dat_desde_fh), "", "", p_str_eid)
            Else
                l_dt_PROG_usuario = samm_datos.ort_programacion.f_dttort_programaciones("(id =" & l_PROG.a_int_id & " or id_programacion=" & l_PROG.a_int_id & ") and  convert( smalldatetime,cast(desde_fh as varchar(12)),103 )  =" & Quavavan.f_str_fechaBD(l_PROG.a_dat_desde_fh), "", "", p_str_eid)
            End If
        End If

        'realiza el calculo de las actividades 
        If p_str_actividades.Contains("|") Then
            For Each l_id_actividad As String In p_str_actividades.Split("|")
                ' The text after "@" is converted implicitly to a number of hours.
                l_dbl_duracionOTS += l_id_actividad.Split("@")(1)
                If l_id_actividad.Split("@")(1) = 0 Then l_dbl_horasSinDuracion += 1
            Next
            'calcula la duracion de las actividades que tienen valor cero 
            l_dbl_horasSinDuracion *= p_dbl_duracion / p_str_actividades.Split("|").Length
        End If

        ' One set of new entries is built per technician id, appended in technician order, so all
        ' entries of one technician are contiguous in l_arr_nuevasPROG.
        For Each l_id_ot As String In p_str_tecnicos.Split(",")
            ' And binds tighter than Or, so the empty-activity test only restricts ot_asignada;
            ' no_disponible and disponible always take this branch whatever activities are passed.
            If p_tipoProgramacion = enu_tipoProgramacion.no_disponible Or p_tipoProgramacion = enu_tipoProgramacion.disponible Or p_tipoProgramacion = enu_tipoProgramacion.ot_asignada And (p_str_actividades = "" Or p_str_actividades = "0@0") Then
                If Not l_dt_PROG Is Nothing AndAlso l_dt_PROG.Rows.Count > 0 Then
                    ' One new entry per distinct date in the group, so the edit is replicated on
                    ' every day the group covers.
                    For Each row As DataRow In l_dt_PROG.Rows
                        l_PROG = New samm_datos.ort_programacion(0, p_id_usuario)
                        With l_PROG
                            .a_dbl_duracion = p_dbl_duracion
                            .a_int_id_catalogo_actividad = 0
                            .a_int_id_documento_ot = 0
                            ' Only an ot_asignada entry keeps the OT number; availability entries
                            ' are stored with OT 0.
                            If p_tipoProgramacion = enu_tipoProgramacion.ot_asignada Then .a_int_id_documento_ot = p_int_ot


                            .a_int_id_reporteTecnico = 0
                            .a_int_id_tipoProgramacion = p_tipoProgramacion
                            .a_int_id_usuario = l_id_ot
                            .a_str_programacion = p_str_programacion
                            .a_str_comentario = p_str_comentario
                            ' The day that matched the old start date gets p_dat_fecha as is;
                            ' every other day keeps its own date and takes only the hour and
                            ' minute of p_dat_fecha, e.g. a row on another day at 08:00 with
                            ' p_dat_fecha at 14:30 becomes that other day at 14:30.
                            If l_prog_anterior.a_dat_desde_fh = CDate(row("desde_fh")) Then
                                .a_dat_desde_fh = p_dat_fecha
                            Else
                                .a_dat_desde_fh = Date.Parse(CDate(row("desde_fh")).ToString("dd/MM/yyyy") & " " & p_dat_fecha.ToString("HH:mm"))
                            End If
                            l_arr_nuevasPROG.Add(l_PROG)
                        End With
                    Next
                Else
                    l_PROG = New samm_datos.ort_programacion(0, p_id_usuario)
                    With l_PROG
                        .a_dbl_duracion = p_dbl_duracion
                        .a_int_id_catalogo_actividad = 0
                        .a_int_id_documento_ot = 0
                        If p_tipoProgramacion = enu_tipoProgramacion.ot_asignada Then .a_int_id_documento_ot = p_int_ot

                        .a_int_id_reporteTecnico = 0
                        .a_int_id_tipoProgramacion = p_tipoProgramacion
                        .a_int_id_usuario = l_id_ot
                        .a_str_programacion = p_str_programacion
                        .a_str_comentario = p_str_comentario
                        .a_dat_desde_fh = p_dat_fecha
                        l_arr_nuevasPROG.Add(l_PROG)
                    End With
                End If


            Else
                ' Activities produce one entry each, per group date when the group was loaded,
                ' otherwise once for the given date.
                If p_str_actividades <> "" Then 'si tiene actividades las debe recorrer y crearlas 
                    If Not l_dt_PROG Is Nothing AndAlso l_dt_PROG.Rows.Count > 0 Then
                        For Each row As DataRow In l_dt_PROG.Rows
                            For Each l_actividad As String In p_str_actividades.Split("|")
                                l_PROG = New samm_datos.ort_programacion(0, p_id_usuario)
                                With l_PROG
                                    ' With a positive total, hours are redistributed; with zero or
                                    ' negative total each activity keeps the hours written in its
                                    ' pair.
                                    If p_dbl_duracion > 0 Then 'ssi la duracion es mayor cuero 
                                        ' Proportional split: continuing the example with total 6,
                                        ' activities 5 and 9 get 2 * (6 - 2) / 4 = 2 hours each
                                        ' and activity 7 gets 6 / 3 = 2, adding back up to 6.
                                        If l_dbl_duracionOTS > 0 Then 'si se edita una actividad que no sea por medio de la ot 
                                            'si una actividad es igual a cero 
                                            If l_actividad.Split("@")(1) = 0 Then
                                                .a_dbl_duracion = (p_dbl_duracion) / p_str_actividades.Split("|").Length
                                            Else ' si la duracion de la actividad es mayor a cero 
                                                .a_dbl_duracion = l_actividad.Split("@")(1) * (p_dbl_duracion - l_dbl_horasSinDuracion) / l_dbl_duracionOTS
                                            End If

                                        Else 'si se edita por medio de la ot
                                            ' When every activity came with zero hours, the total
                                            ' is split evenly among them.
                                            .a_dbl_duracion = (p_dbl_duracion) / p_str_actividades.Split("|").Length
                                        End If


                                    Else 'la duracion proviene de la misma programacion
                                        .a_dbl_duracion = l_actividad.Split("@")(1)
                                    End If

                                    .a_int_id_catalogo_actividad = l_actividad.Split("@")(0)
                                    .a_int_id_documento_ot = p_int_ot
                                    .a_int_id_reporteTecnico = 0
                                    .a_int_id_tipoProgramacion = p_tipoProgramacion
                                    .a_int_id_usuario = l_id_ot
                                    .a_str_programacion = p_str_programacion
                                    .a_str_comentario = p_str_comentario
                                    If l_prog_anterior.a_dat_desde_fh = CDate(row("desde_fh")) Then
                                        ' Only entries already built for the same day are passed,
                                        ' so activities are chained within that day: a repeated
                                        ' activity reuses its earlier start, a new one starts
                                        ' where the last entry of that day ends.
                                        .a_dat_desde_fh = f_dat_calcularFecha(f_arr_programacionesDia(l_arr_nuevasPROG, p_dat_fecha), p_dat_fecha, .a_int_id_catalogo_actividad)
                                    Else
                                        ' Same chaining for the other days of the group, starting
                                        ' from that day at the time of p_dat_fecha.
                                        .a_dat_desde_fh = f_dat_calcularFecha(f_arr_programacionesDia(l_arr_nuevasPROG, CDate(row("desde_fh"))), Date.Parse(CDate(row("desde_fh")).ToString("dd/MM/yyyy") & " " & p_dat_fecha.ToString("HH:mm")), .a_int_id_catalogo_actividad)
                                    End If

                                    l_arr_nuevasPROG.Add(l_PROG)
                                End With
                            Next
                        Next
                    Else
                        ' Without group dates every branch below splits p_dbl_duracion evenly:
                        ' three activities with a total of 6 get 2 hours each, whatever hours
                        ' their pairs carry.
                        For Each l_actividad As String In p_str_actividades.Split("|")
                            l_PROG = New samm_datos.ort_programacion(0, p_id_usuario)
                            With l_PROG
                                If p_dbl_duracion > 0 Then
                                    If l_dbl_duracionOTS > 0 Then
                                        If l_actividad.Split("@")(1) = 0 Then
                                            .a_dbl_duracion = (p_dbl_duracion) / p_str_actividades.Split("|").Length
                                        Else
                                            .a_dbl_duracion = (p_dbl_duracion) / p_str_actividades.Split("|").Length
                                        End If
                                    Else
                                        .a_dbl_duracion = (p_dbl_duracion) / p_str_actividades.Split("|").Length
                                    End If

                                Else
                                    .a_dbl_duracion = l_actividad.Split("@")(1)
                                End If

                                .a_int_id_catalogo_actividad = l_actividad.Split("@")(0)
                                .a_int_id_documento_ot = p_int_ot
                                .a_int_id_reporteTecnico = 0
                                .a_int_id_tipoProgramacion = p_tipoProgramacion
                                .a_int_id_usuario = l_id_ot
                                .a_str_programacion = p_str_programacion
                                .a_str_comentario = p_str_comentario
                                ' The whole list built so far is passed, so the same activity id
                                ' for a later technician reuses the start already given to it, and
                                ' a new activity starts at the end of the last entry built.
                                .a_dat_desde_fh = f_dat_calcularFecha(l_arr_nuevasPROG, p_dat_fecha, .a_int_id_catalogo_actividad)
                                l_arr_nuevasPROG.Add(l_PROG)
                            End With
                        Next
                    End If

                Else
                    ' Types outside the three handled above and without activities start from the
                    ' stored values of the edited row, then overwrite the fields below.
                    l_PROG = New samm_datos.ort_programacion(p_int_idPROG, p_id_usuario)
                    With l_PROG
                        .a_dbl_duracion = p_dbl_duracion
                        .a_int_id_catalogo_actividad = 0
                        .a_int_id_documento_ot = p_int_ot
                        .a_int_id_reporteTecnico = 0
                        .a_int_id_tipoProgramacion = p_tipoProgramacion
                        .a_int_id_usuario = l_id_ot
                        .a_str_programacion = p_str_programacion
                        .a_str_comentario = p_str_comentario
                        .a_dat_desde_fh = f_dat_calcularFecha(l_arr_nuevasPROG, p_dat_fecha, .a_int_id_catalogo_actividad)
                        l_arr_nuevasPROG.Add(l_PROG)
                    End With

                End If
            End If

        Next '' next de los tecnicos
        'recore las nuevas programaciones a crear y valida que no hayan tecnicos con programaciones en el mismo rango
        ' de fechas 
        For Each itempar As samm_datos.ort_programacion In l_arr_nuevasPROG
            ' The types to check are passed as the list "2,3"; a positive result is taken as the
            ' id of a conflicting programming.
            l_int_validaHor = f_int_validarHorario(itempar, 2 & "," & 3, p_str_eid, False)
            ' For non-availability types any hit is a conflict; for disponible and no_disponible a
            ' hit on the edited row itself is ignored.
            If (l_int_validaHor > 0 And Not p_tipoProgramacion = enu_tipoProgramacion.no_disponible And Not p_tipoProgramacion = enu_tipoProgramacion.disponible) Or _
                ((p_tipoProgramacion = enu_tipoProgramacion.no_disponible Or p_tipoProgramacion = enu_tipoProgramacion.disponible) And l_int_validaHor > 0 And Not l_int_validaHor = p_int_idPROG) Then
                Dim l_PROG_conflicto As New samm_datos.ort_programacion(l_int_validaHor, -1) : With l_PROG_conflicto
                    ' A conflicting root and a conflicting child are compared on different ids so
                    ' that hits belonging to the group being edited are not reported.
                    If .a_int_id_programacion = 0 Then
                        ' No conflict is reported at all when p_bol_fechasPROG is set, because
                        ' that edit replaces the whole group.
                        If ((.a_int_id <> l_prog_anterior.a_int_id) And (Not p_bol_fechasPROG)) AndAlso Not (l_prog_anterior.a_int_id_programacion = .a_int_id) AndAlso (l_prog_anterior.a_int_id_programacion > 0 Or .a_int_id > 0) Then
                            l_str_tecnicos += "," & l_int_validaHor
                        End If
                    Else
                        If ((.a_int_id_programacion <> l_prog_anterior.a_int_id) And (Not p_bol_fechasPROG)) AndAlso Not (l_prog_anterior.a_int_id_programacion = .a_int_id_programacion) AndAlso (l_prog_anterior.a_int_id_programacion > 0 Or .a_int_id_programacion > 0) Then l_str_tecnicos += "," & l_int_validaHor
                    End If
                End With
            End If
        Next 'ssi no hay conflictos en horario 
        If l_str_tecnicos = "" Then

            ' Old entries are removed first for every non-availability type, and for availability
            ' types only when the edited row is a child; a positive cancellation reason postpones
            ' instead of deleting.
            If (Not p_tipoProgramacion = enu_tipoProgramacion.no_disponible And Not p_tipoProgramacion = enu_tipoProgramacion.disponible) Or ((p_tipoProgramacion = enu_tipoProgramacion.no_disponible Or p_tipoProgramacion = enu_tipoProgramacion.disponible) And New samm_datos.ort_programacion(p_int_idPROG, -1).a_int_id_programacion > 0) Then
                If p_int_motivoCancelacion > 0 Then
                    l_str_tecnicos = samm_datos.ort_programacion.f_str_ejecutar_AplazarProgramaciones(p_int_idPROG, 4, p_int_motivoCancelacion, "_AplazarProgramaciones", p_str_eid, p_id_usuario)
                Else
                    l_str_tecnicos = f_str_eliminarProgramaciones(p_int_idPROG, p_str_eid, p_id_usuario, p_bol_fechasPROG)
                End If

            End If
            ' Counts down so the last entry can be recognised when the mail for an in-place update
            ' is sent.
            Dim l_arr_PROG_cont As Integer = l_arr_nuevasPROG.Count
            For Each itempar As samm_datos.ort_programacion In l_arr_nuevasPROG
                l_arr_PROG_cont -= 1
                ' Any non-empty message from a previous step stops the insertion loop, leaving
                ' later entries unwritten.
                If l_str_tecnicos = "" Then
                    ' And binds tighter than Or here as well: no_disponible always takes this
                    ' branch, disponible only when the edited row has a parent, and the new entry
                    ' is then attached to that same parent.
                    If p_tipoProgramacion = enu_tipoProgramacion.no_disponible Or p_tipoProgramacion = enu_tipoProgramacion.disponible And New samm_datos.ort_programacion(p_int_idPROG, -1).a_int_id_programacion > 0 Then
                        itempar.a_int_id_programacion = New samm_datos.ort_programacion(p_int_idPROG, -1).a_int_id_programacion
                    Else
                        ' A technician already seen gets the id of their first inserted entry as
                        ' parent; a technician's first entry is attached to the old programming
                        ' id.
                        If l_arr_notificaciones.Contains(itempar.a_int_id_usuario) Then

                            itempar.a_int_id_programacion = l_int_idPROG

                        Else
                            itempar.a_int_id_programacion = l_prog_anterior.a_int_id
                        End If
                    End If
                    ' A root availability entry edited for a single technician is updated in place
                    ' under its own id instead of inserted, and the mail goes out only after the
                    ' last entry and only if the update succeeded.
                    If ((p_tipoProgramacion = enu_tipoProgramacion.no_disponible Or p_tipoProgramacion = enu_tipoProgramacion.disponible) And New samm_datos.ort_programacion(p_int_idPROG, -1).a_int_id_programacion = 0) AndAlso Not p_str_tecnicos.Contains(",") Then
                        itempar.a_int_id = p_int_idPROG
                        l_str_tecnicos = itempar.f_strActualizar(Nothing)
                        If l_arr_PROG_cont = 0 And l_str_tecnicos = "" Then
                            Dim n_PROG_insert As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
                            ' The mail helper needs the current web request, since the temp folder
                            ' is resolved through HttpContext.Current.Server.MapPath.
                            n_PROG_insert.f_str_envioCorreoProgramacion(itempar, Web.HttpContext.Current.Server.MapPath("../../archivos/temp/"), p_str_eid, p_uid, p_id_usuario)

                        End If
                    Else
                        ' Every other entry is inserted as new; its mail is sent right after a
                        ' successful insert.
                        l_str_tecnicos = itempar.f_strInsertar(p_uid, p_str_eid, Nothing)
                        If l_str_tecnicos = "" Then
                            Dim n_PROG_insert As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
                            n_PROG_insert.f_str_envioCorreoProgramacion(itempar, Web.HttpContext.Current.Server.MapPath("../../archivos/temp/"), p_str_eid, p_uid, p_id_usuario)
                        End If
                    End If

                    ' Only the first entry written for each technician is recorded, and its new id
                    ' becomes the parent for that technician's following entries.
                    If Not l_arr_notificaciones.Contains(itempar.a_int_id_usuario) Then

                        l_arr_notificaciones.Add(itempar.a_int_id_usuario)

                        If Not (p_tipoProgramacion = enu_tipoProgramacion.no_disponible Or p_tipoProgramacion = enu_tipoProgramacion.disponible) Then
                            l_int_idPROG = itempar.a_int_id
                        End If
                        l_str_idsJefesProveedor += "," & itempar.a_int_id
                    End If
                Else
                    Exit For
                End If
            Next
        End If

        ' Conflict ids were collected with a leading comma, so the first character is dropped
        ' before returning.
        If l_str_tecnicos.Contains(",") Then l_str_tecnicos = l_str_tecnicos.Remove(0, 1)
        Return l_str_tecnicos
    End Function
    ''' <summary>
    ''' elimina programaciones actuales
    ''' </summary>
    Public Shared Function f_str_eliminarProgramaciones(ByVal p_int_idPROG As Integer, ByVal p_str_eid As String, ByVal p_int_usuario As Integer, ByVal p_bol_todosPROG As Boolean) As String
        Dim l_str_Msj As String = ""
        Dim l_dt_PROG As DataTable
        Dim l_int_elimina_PROG As Integer = p_int_idPROG
        Dim l_prog As New samm_datos.ort_programacion(p_int_idPROG, -1)

        ' For an OT row without a catalogue activity the group root is used, so either the whole
        ' group or just the rows of the edited day are affected.
        If l_prog.a_int_id_tipoProgramacion = enu_tipoProgramacion.ot_asignada And l_prog.a_int_id_catalogo_actividad = 0 Then
            If l_prog.a_int_id_programacion > 0 Then l_int_elimina_PROG = l_prog.a_int_id_programacion

            ' With p_bol_todosPROG every row of the group goes; otherwise only rows whose start
            ' falls on the same calendar day as the edited row.
            If p_bol_todosPROG Then
                l_dt_PROG = samm_datos.ort_programacion.f_dttort_programaciones(" (id=" & l_int_elimina_PROG & " or id_programacion=" & l_int_elimina_PROG & ") and  id_tipoProgramacion not in(" & enu_tipoProgramacion.ot_relacionada & "," & enu_tipoProgramacion.reporte_tecnico & ") ", "", "id,id_tipoprogramacion,id_programacion", p_str_eid)
            Else
                l_dt_PROG = samm_datos.ort_programacion.f_dttort_programaciones("(convert( smalldatetime,cast(desde_fh as varchar(12)),103 )=" & Quavavan.f_str_fechaBD(l_prog.a_dat_desde_fh) & " )and  (id=" & l_int_elimina_PROG & " or id_programacion=" & l_int_elimina_PROG & ") and  id_tipoProgramacion not in(" & enu_tipoProgramacion.ot_relacionada & "," & enu_tipoProgramacion.reporte_tecnico & ") ", "", "id,id_tipoprogramacion,id_programacion", p_str_eid)
            End If

        Else
            ' Any other row is handled through its own id and its direct children.
            l_dt_PROG = samm_datos.ort_programacion.f_dttort_programaciones("(id=" & p_int_idPROG & " or id_programacion=" & p_int_idPROG & ") and  id_tipoProgramacion not in(" & enu_tipoProgramacion.ot_relacionada & "," & enu_tipoProgramacion.reporte_tecnico & ") ", "", "id,id_tipoprogramacion,id_programacion", p_str_eid)
        End If

        ' Rows are deactivated one at a time by setting a_bol_active to False and saving; the loop
        ' stops at the first failure, leaving the remaining rows active.
        For Each l_row As DataRow In l_dt_PROG.Rows
            If l_str_Msj = "" Then
                l_PROG = New samm_datos.ort_programacion(CInt(l_row("id")), p_int_usuario)
                l_PROG.a_bol_active = False
                l_str_Msj = l_PROG.f_strActivar(Nothing)
                l_PROG = Nothing
            Else
                Exit For
            End If
        Next
        Return l_str_Msj
    End Function
    ''' <summary>
    ''' Picks a start time for a new activity entry from entries already built: the start of the
    ''' first entry with the same activity, otherwise the end of the last entry in the list,
    ''' otherwise p_dat_fechainicial when the list is empty.
    ''' </summary>
    Public Shared Function f_dat_calcularFecha(ByVal p_arr_programacion As ArrayList, ByVal p_dat_fechainicial As Date, ByVal p_int_id_actividad As Integer) As Date
        Dim l_dat_nueva_fecha As Date = p_dat_fechainicial 'la fecha inicial por defecto si espara todos lps tecnicos
        Dim l_int_id_actividad_repetida As Integer = 0
        For Each itempar As samm_datos.ort_programacion In p_arr_programacion 'recorre la lista de priogramaciones creadas en sesion
            If itempar.a_int_id_catalogo_actividad = p_int_id_actividad Then 'valida si la actividad ya se programo
                l_dat_nueva_fecha = itempar.a_dat_desde_fh
                l_int_id_actividad_repetida += 1
                Exit For
            End If
        Next
        'si se programa una actividad dirrente 
        If p_arr_programacion.Count > 0 And l_int_id_actividad_repetida = 0 Then
            l_dat_nueva_fecha = CType(p_arr_programacion(p_arr_programacion.Count - 1), samm_datos.ort_programacion).a_dat_desde_fh.AddHours(CType(p_arr_programacion(p_arr_programacion.Count - 1), samm_datos.ort_programacion).a_dbl_duracion)
        End If
        Return l_dat_nueva_fecha
    End Function
    ''' <summary>
    ''' Returns the id of the first programming, by start date, of the user in the given types that
    ''' starts within [p_dat_fechaDesde, p_dat_fechaDesde + p_dbl_duracion), or 0 when none does.
    ''' </summary>
    Public Shared Function f_int_validarHorarioPROG(ByVal p_str_idPROG As String, ByVal p_int_usuario As Integer, ByVal p_dat_fechaDesde As Date, ByVal p_str_tiposProgramacionAevaluar As String, ByVal p_dbl_duracion As Double, ByVal p_str_eid As String) As Integer

        ' Both comma lists go through f_str_listaEnteros so only integers reach the query text; an
        ' empty id list is skipped because parsing it would fail.
        Dim l_str_tipos As String = f_str_listaEnteros(p_str_tiposProgramacionAevaluar)
        Dim l_str_idsPROG As String = If(p_str_idPROG <> "", f_str_listaEnteros(p_str_idPROG), "")
        Dim l_str_Where As String = "id_usuario=" & p_int_usuario & " and id_tipoProgramacion in (" & l_str_tipos & ") and " _
                                    & "desde_fh>=" & Quavavan.f_str_fechaBD_hora(p_dat_fechaDesde) & " and  " _
                                  & "desde_fh<" & Quavavan.f_str_fechaBD_hora(p_dat_fechaDesde.AddHours(p_dbl_duracion)) & " and " _
                                  & "id_usuario=" & p_int_usuario
        ' The given ids and every child of them are excluded, so a programming is not reported as
        ' conflicting with itself or its own group.
        Dim l_dt_tiposProgramacion As DataTable = samm_datos.ort_programacion.f_dttort_programaciones(l_str_Where & IIf(l_str_idsPROG <> "", " and ( id  not in(" & l_str_idsPROG & ") and id_programacion not in(" & l_str_idsPROG & "))", " "), "desde_fh", "id,desde_fh,duracion,id_usuario,id_tipoprogramacion", p_str_eid)
        If l_dt_tiposProgramacion.Rows.Count > 0 Then
            Return l_dt_tiposProgramacion.Rows(0)("id")
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Keeps only the entries whose start falls on the same calendar day as p_dat_fecha, ignoring
    ''' the time of day.
    ''' </summary>
    Private Shared Function f_arr_programacionesDia(ByVal p_arr_programacion As ArrayList, ByVal p_dat_fecha As Date) As ArrayList
        Dim l_arr_dia As New ArrayList
        For Each itempar As samm_datos.ort_programacion In p_arr_programacion
            If itempar.a_dat_desde_fh.Date = p_dat_fecha.Date Then l_arr_dia.Add(itempar)
        Next
        Return l_arr_dia
    End Function
    ''' <summary>
    ''' Parses each comma-separated item after trimming and writes it back in plain integer form;
    ''' any item that is not an integer, including an empty one, throws a FormatException from
    ''' Integer.Parse.
    ''' </summary>
    Private Shared Function f_str_listaEnteros(ByVal p_str_lista As String) As String
        Dim l_arr_items As String() = p_str_lista.Split(","c)
        For l_int_i As Integer = 0 To l_arr_items.Length - 1
            l_arr_items(l_int_i) = Integer.Parse(l_arr_items(l_int_i).Trim()).ToString()
        Next
        Return String.Join(",", l_arr_items)
    End Function

End Class
