Imports System.Data
Imports System.Web
Imports capadatos
Imports capadatos.samm_datos
Imports sellario.samm_notificacion
Partial Public Class Programacion
    ''' <summary>
    ''' Books one technician on an order. With an activity list of the form id@hours|id@hours it
    ''' builds one booking per activity, chained back to back from p_dat_diaPuntual. It checks them
    ''' all for clashes and inserts them only if none clash, and the first insert becomes the
    ''' principal that the rest point to. Without activities a single booking is checked and
    ''' inserted. Returns 0 or the first clash code, and throws any insert or status-change text.
    ''' </summary>
    Public Shared Function f_int_agregarProgramacionIndividual( _
      ByVal p_int_idOT As Integer _
    , ByVal p_int_tecnicoID As Integer _
    , ByVal p_dat_diaPuntual As DateTime _
    , ByVal p_dbl_duracion As Double _
    , ByVal p_str_comentario As String _
    , ByVal p_str_codigoEstado As String _
    , ByVal p_int_idUsuario As Integer _
    , ByVal p_str_uid As String _
    , ByVal p_str_eid As String _
    , ByVal p_str_carpetaTemp As String _
    , ByVal p_str_actividades As String) As Integer

        'primera validacion
        Dim int_cruce As Integer
        Dim prog As samm_datos.ort_programacion = Nothing
        Dim str_mensaje As String
        Dim bln_todo, bln_parcial As Boolean
        Dim actividadesArray As ArrayList
        str_mensaje = ""
        bln_todo = False
        bln_parcial = False

        'objeto correo
        Dim objCorreo As New Correo(Aplicacion.f_str_sitioWeb, p_str_eid)

        'Para controlar si se debe usar o no la duracion total
        Dim actividadesDatatable As New DataTable

        'SE AGREGARON ESTAS VARIABLES
        Dim int_contaActividades As Integer = 0
        Dim int_idPRogPrincipal As Integer = 0

        'Encuentre la cantidad por actividad
        Dim int_cantidadActividades As Integer = p_str_actividades.Split("|").Length

        actividadesArray = New ArrayList
        Dim progArray As New ArrayList
        'Primero valida que todos tengan la disponibilidad de tiempo
        Dim bln_existeCruce As Boolean = False
        Dim dbl_duracionXactividades As Double = 0.0
        Dim dbl_duracionTotalxActividad As Double = 0
        ' One row per listed activity, holding its id, its listed hours and, once chained, its
        ' assigned start.
        actividadesDatatable.Columns.Add("id")
        actividadesDatatable.Columns.Add("duracion")
        actividadesDatatable.Columns.Add("fecha_inicio")
        Dim dv As DataView = actividadesDatatable.DefaultView
        dv.RowStateFilter = DataViewRowState.CurrentRows

        'llenar el array list i calcular las duraciones
        If p_str_actividades <> "" Then
            ' Each item must contain "@": part 0 is the activity id and part 1 its hours.
            For Each actividad As String In p_str_actividades.Split("|")
                actividadesDatatable.Rows.Add(actividadesDatatable.NewRow())
                actividadesDatatable.Rows(actividadesDatatable.Rows.Count - 1)("id") = actividad.Split("@")(0)
                actividadesDatatable.Rows(actividadesDatatable.Rows.Count - 1)("duracion") = actividad.Split("@")(1)
                ' A listed duration of zero counts as one hour in dbl_duracionXactividades. For
                ' example "5@0|7@2" sums to 3.
                If actividad.Split("@")(1) = 0 Then

                    dbl_duracionXactividades += 1
                    dbl_duracionTotalxActividad += 1
                Else
                    dbl_duracionXactividades += actividad.Split("@")(1)
                End If
            Next
            dbl_duracionTotalxActividad = dbl_duracionTotalxActividad * (p_dbl_duracion / p_str_actividades.Split("|").Length)
        End If

        'llena la programacion con actividades y calcula la duracion
        If p_str_actividades <> "" Then
            For Each str_actividad As String In p_str_actividades.Split("|")

                prog = New samm_datos.ort_programacion(0, p_int_idUsuario)
                With prog
                    .a_int_id_documento_ot = p_int_idOT
                End With

                'determina si la actividad ya esta programada
                If actividadesArray.Count = 0 Then
                    bln_todo = True
                ElseIf Not actividadesArray.Contains(CInt(str_actividad.Split("@")(0))) Then
                    bln_todo = True
                Else
                    bln_todo = True
                End If

                ' The id column holds text, so the filter compares as text. With duplicate ids,
                ' Rows(0) takes the first listed item's values.
                dv.RowFilter = "id ='" & CInt(str_actividad.Split("@")(0)) & "'"
                If dv.ToTable.Rows.Count > 0 Then
                    ' A positive total is split evenly whatever the listed hours, so 6 hours over
                    ' 3 activities gives 2 each. A total of zero or less uses each activity's own
                    ' listed hours.
                    If p_dbl_duracion > 0 Then
                        If dbl_duracionXactividades > 0 Then
                            If dv.ToTable.Rows(0)("duracion") = 0 Then
                                prog.a_dbl_duracion = p_dbl_duracion / int_cantidadActividades
                            Else
                                prog.a_dbl_duracion = p_dbl_duracion / int_cantidadActividades
                            End If
                        Else
                            prog.a_dbl_duracion = p_dbl_duracion / int_cantidadActividades
                        End If
                    Else
                        prog.a_dbl_duracion = dv.ToTable.Rows(0)("duracion")
                    End If
                End If

                If bln_todo Then
                    actividadesArray.Add(CInt(str_actividad.Split("@")(0)))
                    For Each row As DataRow In actividadesDatatable.Rows
                        If row("id") = CInt(str_actividad.Split("@")(0)) Then
                            ' Stores the start in the table so that the row's fecha_inicio matches
                            ' the booking's start.
                            row("fecha_inicio") = p_dat_diaPuntual
                        End If
                    Next
                    actividadesDatatable.AcceptChanges()

                    ' Chaining: a booking starts where the previous one ended, so 08:00 with 2
                    ' hours each gives 08:00, 10:00 and 12:00. p_dat_diaPuntual is ByVal, so the
                    ' caller's value does not move.
                    prog.a_dat_desde_fh = p_dat_diaPuntual
                    p_dat_diaPuntual = p_dat_diaPuntual.AddHours(prog.a_dbl_duracion)

                    'Mueva la fecha de inicio por la duracion.
                Else
                    If dv.ToTable.Rows.Count > 0 Then
                        prog.a_dat_desde_fh = dv.ToTable.Rows(0)("fecha_inicio")
                    End If
                End If

                ' Rows(0) is read without a count check, so the technician id must exist as a
                ' user.
                Dim dtt_tecnico As DataTable = samm_datos.seg_usuario.f_dttseg_usuarios("id =" & p_int_tecnicoID, "", "", p_str_eid)
                Dim dtt_ot As DataTable = samm_datos.doc_documento.f_dttdoc_documentos("id=" & p_int_idOT, "", "", p_str_eid)
                Dim str_tecnico_usuario As String = dtt_tecnico.Rows(0)("usuario")

                If dtt_ot.Rows.Count > 0 Then
                    Dim str_ot_numero As String = dtt_ot.Rows(0)("documento_numero")
                    Dim str_ot_prefijo As String = dtt_ot.Rows(0)("prefijo")
                    ' The label is the technician's user name, an underscore, then prefix-number
                    ' of the order, e.g. tech1_OT-42. If the order is not found, only the user
                    ' name is used.
                    prog.a_str_programacion = str_tecnico_usuario & "_" & str_ot_prefijo & "-" & str_ot_numero
                Else
                    prog.a_str_programacion = str_tecnico_usuario
                End If

                prog.a_int_id_catalogo_actividad = str_actividad.Split("@")(0)
                prog.a_int_id_usuario = p_int_tecnicoID
                ' Activity bookings use ot_asignada, while the single booking without activities
                ' uses ProgramacionOT.
                prog.a_int_id_tipoProgramacion = enu_tipoProgramacion.ot_asignada 'tipo ot
                prog.a_str_comentario = p_str_comentario
                progArray.Add(prog)
            Next
            ' The check runs only while int_cruce is still 0, so it keeps the first clash code.
            ' Any clash blocks every insert of this call.
            For Each pro As samm_datos.ort_programacion In progArray
                If int_cruce = 0 Then int_cruce = f_int_validarHorario(pro, "2,3", p_str_eid, False)
                If int_cruce > 0 Then
                    bln_existeCruce = True
                End If
            Next

            If bln_existeCruce = False Then
                For Each pro As samm_datos.ort_programacion In progArray
                    'SE AGREGO FUNCION PARA QUE GUARDE TODO EN LA PRIMARIA Y DEMAS ACTIVIDADES
                    Dim prog2 As samm_datos.ort_programacion = pro
                    ' The first booking is inserted with principal 0. Every later one gets the id
                    ' read back from the first booking after its insert, which links it to that
                    ' principal.
                    prog2.a_int_id_programacion = int_idPRogPrincipal
                    ' Once an insert returns text, the remaining bookings are skipped, but those
                    ' already inserted stay.
                    If str_mensaje = "" Then
                        str_mensaje = prog2.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                        If int_contaActividades = 0 Then
                            int_idPRogPrincipal = prog2.a_int_id
                        End If
                    End If
                    prog2 = Nothing
                    int_contaActividades += 1
                Next


            End If
            progArray.Clear()
            int_idPRogPrincipal = 0
        Else
            ' No activities: a single booking for the full duration is validated against types 2
            ' and 3, then inserted if it does not clash.
            prog = New samm_datos.ort_programacion(0, p_int_idUsuario)
            With prog
                .a_int_id_documento_ot = p_int_idOT
                .a_dat_desde_fh = p_dat_diaPuntual
                .a_dbl_duracion = p_dbl_duracion
                .a_int_id_usuario = p_int_tecnicoID
                .a_int_id_tipoProgramacion = enu_tipoProgramacion.ProgramacionOT 'tipo ot
                .a_str_comentario = p_str_comentario
            End With
            int_cruce = f_int_validarHorario(prog, "2,3", p_str_eid, False)

            If int_cruce = 0 Then
                If str_mensaje = "" Then
                    str_mensaje = prog.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                End If
            End If
        End If

        If str_mensaje = "" Then bln_parcial = True

        ' The order's status changes only when nothing clashed and a status code was given, and
        ' its message is appended to any insert text.
        If int_cruce = 0 Then
            If p_str_codigoEstado <> "" Then
                str_mensaje = str_mensaje & f_str_cambiarEstadoDespuesDeProgramar(p_int_idOT, p_str_codigoEstado, p_int_idUsuario, p_str_uid, p_str_eid)
            End If
        End If

        ' A caller therefore gets either a clash code (0 meaning booked) or an exception carrying
        ' the collected messages.
        If str_mensaje <> "" Then
            Throw New Exception(str_mensaje)
        End If

        Return int_cruce
    End Function

    ''' <summary>
    ''' Builds, but does not add, a clash report row for the booking whose id is p_int_idProg. The
    ''' callers pass the clash code from f_int_validarHorario as that id.
    ''' </summary>
    Private Shared Function f_dtr_MensajeCruceProgramacion(ByVal p_int_idProg As Integer, ByVal p_dtt As DataTable) As DataRow
        Dim miRow As DataRow = p_dtt.NewRow
        Dim documento As samm_datos.doc_documento
        Dim prog As New samm_datos.ort_programacion(p_int_idProg, 0)
        Dim usuario As New samm_datos.seg_usuario(prog.a_int_id_usuario, 0)
        documento = New samm_datos.doc_documento(prog.a_int_id_documento_ot, 0)

        miRow("Nombre") = "" & usuario.a_str_nombre
        ' Start and end are shown as start plus duration, so 08:00 with 1.5 hours reads 08:00 -
        ' 09:30. Prefixing "" turns Nothing into text.
        miRow("Hora de Cruce") = "" & prog.a_dat_desde_fh & " - " & prog.a_dat_desde_fh.AddHours(prog.a_dbl_duracion) & "  "

        ' Motivo is filled only for a child booking: its principal's label plus the order's prefix
        ' and number. Otherwise it stays empty.
        If prog.a_int_id_programacion > 0 Then
            Dim progPrincipal As New samm_datos.ort_programacion(prog.a_int_id_programacion, 0)
            miRow("Motivo") = "" & progPrincipal.a_str_programacion & "  " & documento.a_str_prefijo & " - " & documento.a_int_documento_numero & "  "
        End If

        Return miRow
    End Function

    ''' <summary>
    ''' Returns the id of the first cancellation reason with code CAN, ordered by id, or 0 when
    ''' there is none. The lookup uses the document's own eid.
    ''' </summary>
    Public Shared Function f_dtt_idMotivoCancelacion(ByVal p_obj_documento As doc_documento) As Integer

        Dim dtt As DataTable = ort_motivoCancelacion.f_dttort_motivoCancelaciones("[motivoCancelacion_codigo]='CAN'", "", "id", p_obj_documento.f_str_getEid)

        If dtt.Rows.Count > 0 Then
            Return dtt.Rows(0)("id")
        Else
            Return 0
        End If

    End Function

    'Retorna las programaciones de una semana dada una fecha cualquiera dentro de esa semana
    Public Function f_dtt_infoProgramaciones(ByVal p_dat_fecha As Date, ByVal p_str_eid As String, ByVal p_bol_soloUnDia As Boolean, ByVal p_str_tiposProg As String, ByVal p_str_filtroOT As String, ByVal p_str_filtroUsuario As String) As DataTable
        'fecha+-dia de la semana  | dia de la semana
        Dim diaInicio As Integer = IIf(p_bol_soloUnDia, 0, 0 - ((CInt(p_dat_fecha.DayOfWeek) + 6) Mod 7))
        ' dia de la semana | fecha+-dia de la semana  
        Dim diaFin As Integer = IIf(p_bol_soloUnDia, 1, 7 - ((CInt(p_dat_fecha.DayOfWeek) + 6) Mod 7))
        ' (DayOfWeek + 6) Mod 7 counts days since Monday. For a Wednesday it gives 2, so the
        ' window runs from Monday (-2) up to, but not including, the next Monday (+5). With
        ' p_bol_soloUnDia it covers only the given day. Dates are formatted without time, so the
        ' limits fall at midnight.
        Dim dtt_programaciones As DataTable

        ' A booking is returned when it overlaps the window (ends at or after the start and starts
        ' before the end). p_str_filtroUsuario is appended as is, so it must be empty or begin
        ' with " and". p_str_filtroOT is a comma list of order ids. The extra OR clauses add child
        ' bookings of type 2 and activity-less ot_asignada children inside the same window.
        dtt_programaciones = samm_datos.ort_programacion.f_dtt_infoProgramaciones( _
        "hasta_fh>=convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(diaInicio), "dd/MM/yyyy") & "',103) and " _
      & "desde_fh<convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(diaFin), "dd/MM/yyyy") & "',103) " _
      & p_str_filtroUsuario & IIf(p_str_filtroOT = "", "", " and [id_documento.ot] in (" & p_str_filtroOT & ")") _
      & " and (id_tipoProgramacion in(" & p_str_tiposProg & ")" _
        & IIf(p_str_tiposProg.Contains(2), " or(id_tipoProgramacion=" & 2 & " and id_programacion>0 and " _
      & " hasta_fh>=convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(diaInicio), "dd/MM/yyyy") & "',103) and desde_fh<convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(diaFin), "dd/MM/yyyy") & "',103))", "") _
         & IIf(p_str_tiposProg.Contains(enu_tipoProgramacion.ot_asignada), " or(id_tipoProgramacion=" & enu_tipoProgramacion.ot_asignada & " and id_programacion>0 and [id_catalogo.actividad]=0 and " _
            & " hasta_fh>=convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(diaInicio), "dd/MM/yyyy") & "',103) and desde_fh<convert(smalldatetime,'" & Format(p_dat_fecha.AddDays(diaFin), "dd/MM/yyyy") & "',103))", "") & ")" _
       , p_str_eid)

        Return dtt_programaciones
    End Function

    ''' <summary>
    ''' True when any document subtype of document type 2 has programarplaneadas set. The lookup
    ''' passes an empty eid.
    ''' </summary>
    Private Function f_bln_programarPlaneadas() As Boolean

        Dim dtt As DataTable = samm_datos.doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("id_tipodocumento=" & 2 _
                                & " and programarplaneadas=1", "", "id", "")

        Return dtt.Rows.Count > 0
    End Function


    ''' <summary>
    ''' Merges each principal booking with its planned activity children into one row whose duration
    ''' is their sum. The input is returned unchanged when no subtype enables planned programming.
    ''' </summary>
    Public Function f_dtt_agrupadaProgramaciones(ByVal p_dtt_programaciones As DataTable) As DataTable

        If f_bln_programarPlaneadas() = False Then Return p_dtt_programaciones

        Dim dtt As New DataTable
        Dim miRow, miRow2 As DataRow
        Dim dgv As DataView
        Dim dbl_duracion As Double = 0
        Dim int_idProg As Integer
        Dim list_idprogramacion As New List(Of Integer)
        'Las siguientes lineas hacen que la tabla dtt tenga la misma estructura de la tabla original

        dtt = p_dtt_programaciones.Copy
        dbl_duracion = 0
        ' Copy keeps the columns and Rows.Clear drops the data, giving an empty table with the
        ' same structure.
        dtt.Rows.Clear()

        dgv = New DataView(p_dtt_programaciones)
        dgv.RowStateFilter = DataViewRowState.CurrentRows
        ' Sorting by start makes ToTable list the earliest matching row first, and that row is the
        ' one kept.
        dgv.Sort = "desde_fh"

        For Each miRow In p_dtt_programaciones.Rows

            ' The grouping key is the parent id for a child row, unless it is an unavailable
            ' booking or an activity-less ot_asignada child with a non-negative parent. Those, and
            ' rows without a parent, group under their own id.
            If Not miRow("id_programacion") = 0 AndAlso (Not miRow("id_programacion") >= 0 OrElse Not (miRow("id_tipoprogramacion") = enu_tipoProgramacion.no_disponible OrElse (miRow("id_tipoprogramacion") = enu_tipoProgramacion.ot_asignada AndAlso miRow("id_catalogo.actividad") = 0))) Then

                int_idProg = miRow("id_programacion")
            Else
                int_idProg = miRow("id")
            End If
            ' Each key is handled once. Later rows with the same key are dropped because their
            ' group was already emitted.
            If Not list_idprogramacion.Contains(int_idProg) Then
                list_idprogramacion.Add(int_idProg)
                'Busca las actividades planeadas que existen para el día
                dgv.RowFilter = "id_tipoprogramacion='" & enu_tipoProgramacion.ot_asignada & "' and [id_catalogo.actividad] > 0 and (id='" & int_idProg & "' or id_programacion='" & int_idProg & "')"

                ' For example, a principal at 08:00 for 2 hours and a child at 10:00 for 1.5 hours
                ' become one row at 08:00 lasting 3.5 hours. A key with no planned activity rows
                ' keeps the current row as it is.
                If dgv.ToTable.Rows.Count > 0 Then
                    For Each miRow2 In dgv.ToTable.Rows
                        dbl_duracion = miRow2("duracion") + dbl_duracion
                    Next

                    dtt.ImportRow(dgv.ToTable.Rows(0))
                    dtt.Rows(dtt.Rows.Count - 1)("duracion") = dbl_duracion
                Else
                    dtt.ImportRow(miRow)
                End If

            End If
            ' Reset so that each group's sum starts from zero.
            dbl_duracion = 0
        Next

        Return dtt
    End Function

    ''' <summary>
    ''' Deactivates the child bookings of p_int_prog but not p_int_prog itself. Every child is
    ''' attempted, then any collected messages are thrown together.
    ''' </summary>
    Public Shared Sub s_eliminarprogramado(ByVal p_int_prog As Integer, Optional ByVal p_int_usuario As Integer = 0)
        Dim prog As samm_datos.ort_programacion = Nothing
        Dim dtt_progs As DataTable = samm_datos.ort_programacion.f_dttort_programaciones(" id_programacion=" & p_int_prog, "", "id", "")
        Dim str_msjActivar As String = ""
        For Each dtr_progs As DataRow In dtt_progs.Rows
            prog = New samm_datos.ort_programacion(dtr_progs("id"), p_int_usuario)
            prog.a_bol_active = False
            str_msjActivar &= prog.f_strActivar(Nothing)
        Next
        If str_msjActivar <> "" Then Throw New Exception(str_msjActivar)
    End Sub

    Public Shared Function f_str_editarProgramacion( _
      ByVal p_int_idPROG As Integer _
    , ByVal p_dat_fecha As Date _
    , ByVal p_int_ot As Integer _
    , ByVal p_dbl_duracion As Double _
    , ByVal p_str_tecnicos As String _
    , ByVal p_str_actividades As String _
    , ByVal p_tipoProgramacion As enu_tipoProgramacion _
    , ByVal p_str_comentario As String _
    , ByVal p_str_programacion As String _
    , ByVal p_uid As String _
    , ByVal p_id_usuario As Integer _
    , ByVal p_str_eid As String _
    , ByVal p_bol_fechasPROG As Boolean _
    , ByVal p_int_motivoCancelacion As Integer _
    ) As String
        ' Reads the planned-programming flag from the subtype of the order's document.
        Dim bol_programarPlaneadas As Boolean = New samm_datos.doc_subtipoDocumento(New samm_datos.doc_documento(p_int_ot, -1).a_int_id_subtipoDocumento, -1).a_bol_programarPlaneadas

        Dim prog_vieja As New samm_datos.ort_programacion(p_int_idPROG, p_id_usuario)

        ' Either the flag or more than one comma-separated technician sends the edit to the bulk
        ' path.
        Dim bln_mas_de_una_prog As Boolean = bol_programarPlaneadas Or p_str_tecnicos.Split(",").Length > 1
        Dim prog_nuevo As New samm_datos.ort_programacion(p_id_usuario)
        Dim str_msj As String
        Dim bln_estado_cancel As Boolean = False

        Dim objCorreo As Correo
        If bln_mas_de_una_prog = True Then
            str_msj = f_str_editarProgramacionMasiva(p_int_idPROG, p_dat_fecha, p_int_ot, p_dbl_duracion, p_str_tecnicos, p_str_actividades, p_tipoProgramacion, p_str_comentario, p_str_programacion, p_uid, p_id_usuario, p_str_eid, p_bol_fechasPROG, p_int_motivoCancelacion)
        Else
            ' A cancellation reason means postponing: the old booking becomes an Aplazamiento
            ' record with that reason, and a new booking copies its code, report, activity, cost
            ' and support item with the new date, duration and technician.
            If p_int_motivoCancelacion > 0 Then
                prog_vieja.a_int_id_tipoProgramacion = enu_tipoProgramacion.Aplazamiento
                prog_vieja.a_int_id_motivoCancelacion = p_int_motivoCancelacion


                With prog_nuevo
                    .a_str_programacion = p_str_programacion
                    .a_str_programacion_codigo = prog_vieja.a_str_programacion_codigo
                    .a_dat_desde_fh = p_dat_fecha
                    .a_dbl_duracion = p_dbl_duracion
                    .a_str_comentario = p_str_comentario
                    .a_int_id_usuario = p_str_tecnicos
                    .a_int_id_tipoProgramacion = p_tipoProgramacion
                    .a_int_id_motivoCancelacion = 0
                    .a_int_id_documento_ot = p_int_ot
                    .a_int_id_reporteTecnico = prog_vieja.a_int_id_reporteTecnico
                    .a_int_id_catalogo_actividad = prog_vieja.a_int_id_catalogo_actividad
                    .a_dbl_costo = prog_vieja.a_dbl_costo
                    .a_int_id_soporteItemDocumento = prog_vieja.a_int_id_soporteItemDocumento
                    bln_estado_cancel = True
                End With

            Else
                ' A plain edit rewrites the old booking in place and clears its activity and
                ' report links.
                With prog_vieja
                    .a_dbl_duracion = p_dbl_duracion
                    .a_int_id_catalogo_actividad = 0
                    .a_int_id_documento_ot = p_int_ot
                    .a_int_id_reporteTecnico = 0
                    .a_int_id_tipoProgramacion = p_tipoProgramacion
                    ' p_str_tecnicos holds a single technician id here, converted to an integer.
                    .a_int_id_usuario = p_str_tecnicos

                    .a_str_programacion = p_str_programacion
                    .a_str_comentario = p_str_comentario
                    .a_dat_desde_fh = p_dat_fecha

                End With
            End If

            ' The clash code is stored as text, so "0" means no clash. Either the new booking or
            ' the edited one is validated, matching the branch taken above.
            str_msj = f_int_validarHorario(IIf(bln_estado_cancel = True, prog_nuevo, prog_vieja), "2,3", p_str_eid, False)

            ' An empty insert result is turned into "0" so that the old booking is still updated
            ' below. Any other text stops the update and is returned.
            If bln_mas_de_una_prog = False AndAlso p_int_motivoCancelacion > 0 AndAlso str_msj = "0" Then
                str_msj = prog_nuevo.f_strInsertar(p_uid, p_str_eid, Nothing)
                If str_msj = "" Then str_msj = "0"
            End If

            ' A non-zero clash code skips saving, and that code is returned as text.
            If str_msj = "0" Then
                str_msj = prog_vieja.f_strActualizar(Nothing)
            End If

            ' The email is sent only after the update returns no text. It carries the old booking,
            ' even when postponing.
            If str_msj = "" Then
                objCorreo = New Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
                objCorreo.f_str_envioCorreoProgramacion(prog_vieja, HttpContext.Current.Server.MapPath("../../archivos/temp/"), p_str_eid, p_uid, p_id_usuario)
            End If

        End If
        ' Returns "" on success, a clash code, or error text from the insert or update.
        Return str_msj
    End Function
End Class
