Imports Microsoft.VisualBasic
Imports capadatos
Imports capadatos.samm_datos
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Newtonsoft.Json
Imports System.Data.Common

Partial Public Class Programacion

    ''' <summary>
    ''' Se realiza la logica del proceso de priorizacion de los tecnicos
    ''' </summary>
    ''' <param name="p_dtt">Datatable a modificar</param>
    ''' <param name="p_obj_ot">Objeto de la OT en curso</param>
    ''' <param name="p_str_eid">Esquem</param>
    Public Shared Sub s_priorizarTecnicos(ByRef p_dtt As DataTable, p_obj_ot As doc_documento_ot, p_str_eid As String)
        ' A Byte is enough because the largest possible weight is 4 + 3 + 2 + 1 = 10. Rows with no
        ' match keep the default of 0.
        Dim col_peso As DataColumn = New DataColumn("peso", GetType(System.Byte))
        col_peso.DefaultValue = 0
        p_dtt.Columns.Add(col_peso)
        Dim int_id_zona As Integer = p_obj_ot.a_int_id_zona
        Dim int_id_sucursal As Integer = p_obj_ot.a_int_id_sucursal
        Dim int_id_tercero_cliente As Integer = p_obj_ot.a_int_id_tercero_cliente
        Dim int_id_catalogo_equipo As Integer = (New equ_equipo(p_obj_ot.a_int_id_equipo, -1)).a_int_id_catalogo_equipo
        Dim int_id_tipoServicio As Integer = p_obj_ot.a_int_id_tipoServicio
        ' The four lookups are loaded once and then narrowed per technician with RowFilter,
        ' avoiding one query per row.
        Dim dtv_prioridad_sucursal As Data.DataView = New DataView(ter_contacto_sucursal.f_dttter_contacto_sucursales("active=1 and id_sucursal=" & int_id_sucursal, "", "ter_contacto_id_usuario as id_usuario", p_str_eid))
        Dim dtv_prioridad_cliente As Data.DataView = New DataView(ter_contacto.f_dttter_contactos("id_tercero=" & int_id_tercero_cliente, "", "id_usuario", p_str_eid))
        Dim dtv_prioridad_servicio As Data.DataView = New DataView(seg_usuario_catalogo_equipo.f_dttseg_usuario_catalogo_equipos("[id_catalogo.equipo]=" & int_id_catalogo_equipo & " and active=1 and id_tipoServicio=" & int_id_tipoServicio, "", "id_usuario", p_str_eid))
        Dim dtv_prioridad_zona As Data.DataView = New DataView(seg_usuario.f_dttseg_usuarios("id_zona=" & int_id_zona, "", "id", p_str_eid))

        For Each dtr As DataRow In p_dtt.Rows
            Dim dtr_ As DataRow
            ' The id is concatenated into the filter, so it must be numeric.
            dtv_prioridad_sucursal.RowFilter = "id_usuario=" & dtr("id")
            If dtv_prioridad_sucursal.Count > 0 Then
                dtr_ = dtr
                ' Weights are branch 4, client 3, equipment type with service type 2, and zone 1.
                ' A branch-only match (4) outranks equipment plus zone (3).
                dtr_("peso") += 4
            End If
            dtv_prioridad_cliente.RowFilter = "id_usuario=" & dtr("id")
            If dtv_prioridad_cliente.Count > 0 Then
                dtr_ = dtr
                dtr_("peso") += 3
            End If
            dtv_prioridad_servicio.RowFilter = "id_usuario=" & dtr("id")
            If dtv_prioridad_servicio.Count > 0 Then
                dtr_ = dtr
                dtr_("peso") += 2
            End If
            dtv_prioridad_zona.RowFilter = "id=" & dtr("id")
            If dtv_prioridad_zona.Count > 0 Then
                dtr_ = dtr
                dtr_("peso") += 1
            End If
        Next
        ' p_dtt is ByRef and is replaced by a new table sorted by weight. The caller sees the new
        ' order only through the variable it passed.
        p_dtt = New DataView(p_dtt, "", "peso DESC", DataViewRowState.CurrentRows).ToTable
    End Sub

    ''' <summary>
    ''' Programa un tecnico para una OT
    ''' </summary>
    ''' <param name="p_id_tecnico">Indentificador del tecnico</param>
    ''' <param name="p_id_ot">Indentificador de la OT</param>
    ''' <param name="p_dbl_duracion">Duracion que tendra la programacion</param>
    ''' <param name="p_dat_fechaDesde">Fecha a partir de la cual se buscara espacio</param>
    ''' <param name="p_dat_fechaHasta">Fecha maxima donde buscar espacio para la programacion</param>
    ''' <param name="p_str_eid">Esquem</param>
    ''' <param name="p_str_uid">Identificador del usuario logueado</param>
    ''' <param name="p_int_idUsuario">Identificador del usuario logueado</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_programarTecnico(ByVal p_id_tecnico As Integer, ByVal p_id_ot As Integer, ByVal p_dbl_duracion As Double, ByVal p_dat_fechaDesde As DateTime, ByVal p_dat_fechaHasta As DateTime, p_str_eid As String, p_str_uid As String, p_int_idUsuario As Integer) As String
        Dim bln_espacioEncontrado As Boolean
        Dim db_duracionPromedio, db_tiempoRestante As Double
        Dim dtt_programaciones As DataTable
        Dim dat_Fecha_ As DateTime
        Dim dat_fechaAnterior As DateTime
        Dim arrl_espacios As ArrayList
        Dim doc_estrategiaPrioridad_ As doc_estrategiaPrioridad
        Dim doc_documento_ot_ As doc_documento_ot
        Dim str_error As String

        ' Using "< fechaHasta + 1 day" includes the whole last day. Only Programado entries count,
        ' ordered by start and then duration.
        dtt_programaciones = ort_programacion.f_dttort_programaciones("id_usuario=" & p_id_tecnico & " and id_tipoprogramacion=" & enu_tipoProgramacion.Programado & " and desde_fh>=" & Idae.f_str_fechaBD(p_dat_fechaDesde) & " and desde_fh<" & Idae.f_str_fechaBD(p_dat_fechaHasta.AddDays(1)), "desde_fh,duracion", "id,desde_fh,duracion", p_str_eid)
        bln_espacioEncontrado = False
        arrl_espacios = New ArrayList
        db_tiempoRestante = p_dbl_duracion
        doc_documento_ot_ = New doc_documento_ot(p_id_ot, -1)
        doc_estrategiaPrioridad_ = New doc_estrategiaPrioridad(New doc_prioridadDocumento(doc_documento_ot_.a_int_id_prioridadDocumento, -1).a_int_id_estrategiaPrioridad, -1)

        '--------------------------------------------------------------------------------------------------------------------------------------------------
        '--hallo el promedio de duracion de las actividades propuestas en este dia para este tecnico
        If dtt_programaciones.Rows.Count = 0 Then
            Dim tsp_jornada As TimeSpan
            ' With no existing entries, the average is the configured working day. Example: 08:00
            ' to 17:00 gives 9 h.
            tsp_jornada = CDate(Aplicacion.f_str_parametroGeneral(enu_config.horaFinProgramacion.ToString(), "ots", p_str_eid)) - CDate(Aplicacion.f_str_parametroGeneral(enu_config.horaInicioProgramacion.ToString(), "ots", p_str_eid))
            db_duracionPromedio = tsp_jornada.TotalHours
        Else
            Dim cont As Integer
            Dim total As Double
            cont = 0
            total = 0

            ' Rows are ordered by desde_fh, so entries on the same day are adjacent and counting
            ' date changes counts distinct days. dat_fechaAnterior starts as Nothing, so the first
            ' row always counts. Example: 2 h and 3 h on one day plus 4 h on another gives 9 / 2 =
            ' 4.5 h.
            For Each dtr_ As DataRow In dtt_programaciones.Rows
                dat_Fecha_ = dtr_("desde_fh")
                dat_Fecha_ = New DateTime(dat_Fecha_.Year, dat_Fecha_.Month, dat_Fecha_.Day)
                If dat_Fecha_ <> dat_fechaAnterior Then
                    dat_fechaAnterior = dat_Fecha_
                    cont += 1
                End If
                total += dtr_("duracion")
            Next
            db_duracionPromedio = total / cont
        End If
        '--------------------------------------------------------------------------------------------------------------------------------------------------

        '--Valido si las actividades que se van a insertar son solamente para un dia o para varios
        If p_dbl_duracion <= db_duracionPromedio Then
            '--si todas las actividades son para el mismo dia
            '--Busca espacio sin dividir las actividades y alterando la duracion, siempre respetando la duracion real de los reportes
            '--Comprueba si existe espacio en los dias en los que esta programado con actividades de >= duracion que se esta tratando de insertar
            For Each dtr_ As DataRow In dtt_programaciones.Rows
                ' The first existing entry long enough to hold the whole duration lends its start
                ' time.
                If dtr_("duracion") >= p_dbl_duracion Then
                    arrl_espacios.Add(dtr_("desde_fh"))
                    bln_espacioEncontrado = True
                    Exit For
                End If
            Next

            '--Si no existe espacio en los dias en los que esta programado aumenta el rango y busca espacio en los dias que no ha sido programado
            If Not bln_espacioEncontrado Then
                dat_Fecha_ = p_dat_fechaDesde
                If dat_Fecha_ <= p_dat_fechaHasta Then
                    Dim ort_programacion_ As ort_programacion
                    ort_programacion_ = New ort_programacion(0, -1)
                    ort_programacion_.a_dat_desde_fh = p_dat_fechaDesde
                    ort_programacion_.a_dbl_duracion = p_dbl_duracion
                    ort_programacion_.a_int_id_usuario = p_id_tecnico
                    Dim dat_fechaEncontrada As DateTime
                    dat_fechaEncontrada = f_dat_fechaValida(ort_programacion_, doc_estrategiaPrioridad_, p_dat_fechaHasta, CStr(enu_tipoProgramacion.programadoSinTecnico) & "," & enu_tipoProgramacion.noProgramado, p_str_eid, False)
                    ' A result of Nothing (DateTime.MinValue) means no date was found.
                    If dat_fechaEncontrada <> Nothing Then
                        arrl_espacios.Add(dat_fechaEncontrada)
                        ort_programacion_.a_dat_desde_fh = dat_fechaEncontrada
                        bln_espacioEncontrado = True
                    End If
                End If
            End If
        Else
            '--en caso de que tenga que dividir actividades y mas de un dia para programar esta actividad
            '--Calculo el numero de dias que potencialmente necesito para programarme, y su duracion
            Dim int_diasRestantes As Integer = Int(p_dbl_duracion / db_duracionPromedio)
            If CDbl(p_dbl_duracion / db_duracionPromedio) > int_diasRestantes Then
                int_diasRestantes += 1
            End If
            Dim db_duracionPromedio_ As Double = (p_dbl_duracion / int_diasRestantes)
            Dim int_cont_ As Integer
            int_cont_ = 0
            db_tiempoRestante = db_duracionPromedio_
            'verifciacion de primer ciclo
            For Each dtr_ As DataRow In dtt_programaciones.Rows()
                '--Comprueba si existe espacio en los dias en los que esta programado con actividades de >= duracion que se esta tratando de insertar
                If dtr_("duracion") >= p_dbl_duracion Then
                    arrl_espacios.Add(dtr_("desde_fh"))
                    int_cont_ += 1
                End If
                If int_cont_ >= int_diasRestantes Then
                    bln_espacioEncontrado = True
                    Exit For
                End If
            Next

            If Not bln_espacioEncontrado Then
                ' int_cont_ carries over the matches from the previous loop, so only the remaining
                ' days are searched. It advances whether or not a date is found.
                While int_cont_ < int_diasRestantes

                    If p_dat_fechaDesde <= p_dat_fechaHasta Then
                        Dim ort_programacion_ As ort_programacion
                        ort_programacion_ = New ort_programacion(0, -1)
                        ort_programacion_.a_dat_desde_fh = p_dat_fechaDesde
                        ort_programacion_.a_dbl_duracion = db_duracionPromedio_
                        ort_programacion_.a_int_id_usuario = p_id_tecnico
                        Dim dat_fechaEncontrada As DateTime
                        dat_fechaEncontrada = f_dat_fechaValida(ort_programacion_, doc_estrategiaPrioridad_, p_dat_fechaHasta, CStr(enu_tipoProgramacion.programadoSinTecnico) & "," & enu_tipoProgramacion.noProgramado, p_str_eid, False)

                        If dat_fechaEncontrada <> Nothing Then
                            arrl_espacios.Add(dat_fechaEncontrada)
                            ort_programacion_.a_dat_desde_fh = dat_fechaEncontrada
                            bln_espacioEncontrado = True
                            p_dat_fechaDesde = dat_fechaEncontrada.Date.AddDays(1)
                        End If
                    Else
                        bln_espacioEncontrado = False
                    End If
                    int_cont_ += 1
                End While
            End If
        End If

        '--------------------------------------------------------------------------------------------------------------------------------------------------
        '--Creando las programaciones en la base de datos
        str_error = ""
        If bln_espacioEncontrado Then
            If arrl_espacios.Count > 0 Then
                ' One entry of db_tiempoRestante hours is inserted per collected start. Error
                ' texts are concatenated, so an empty result means every insert succeeded.
                For Each var_espacio As Date In arrl_espacios
                    Dim p_ort_programacion_ As ort_programacion
                    p_ort_programacion_ = New ort_programacion(0, p_int_idUsuario)
                    With p_ort_programacion_
                        .a_dat_desde_fh = var_espacio
                        .a_dbl_duracion = db_tiempoRestante
                        .a_int_id_documento_ot = p_id_ot
                        .a_int_id_tipoProgramacion = enu_tipoProgramacion.programadoSinTecnico
                        .a_int_id_usuario = p_id_tecnico
                        ' The OT is reloaded for each entry to build the "## - " comment from its
                        ' service reason.
                        .a_str_comentario = "## - " & (New doc_documento_ot(p_id_ot, -1)).a_str_motivoServicio()
                        str_error &= .f_strInsertar(p_str_uid, p_str_eid, Nothing)
                    End With
                Next
            Else
                ' Error codes are returned as text, not thrown.
                str_error = "programacionNoCreada"
            End If
        Else
            str_error = "espacioNoEncontrado"
        End If
        '--------------------------------------------------------------------------------------------------------------------------------------------------
        Return str_error
    End Function

    Public Shared Function f_dat_fechaReporte(ByVal p_int_idReporteTecnico As Integer, Optional ByVal p_str_eid As String = "01") As DateTime
        ' Returns the earliest start among entries linked to the report, or Nothing unless exactly
        ' one row comes back. The schema is "01" unless the caller gives its own.
        Dim dtt_ As DataTable = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_int_idReporteTecnico, "desde_fh", "min(desde_fh) as desde_fh", p_str_eid)
        If dtt_.Rows.Count = 1 AndAlso Not IsDBNull(dtt_.Rows(0)(0)) Then
            Return CDate(dtt_.Rows(0)(0))
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Funcio para verificar la duracion real de un reporte causado
    ''' </summary>
    ''' <param name="p_int_idProgramacion">identificador de una programacion causda</param>
    ''' <param name="p_str_eid">esquem</param>
    ''' <returns>La duracion del reporte, sumando las duraciones de las programaciones realizadas que se encuentre dentro del margen</returns>
    ''' <remarks>Funcion creada para no generar desconciertos al momento de generar ot de seguimiento</remarks>
    Public Shared Function f_dbl_duracionRealDelReporte(ByVal p_int_idProgramacion As Integer, p_str_eid As String, p_int_idUsuario As Integer) _
    As Double
        '--Creo el objeto de la programacion
        Dim ort_programacion_ As New ort_programacion(p_int_idProgramacion, p_int_idUsuario)
        '--consulto los reportes asociadas a esta orden de trabajo en la misma fecha
        Dim dtt_reportes As DataTable = ort_programacion.f_dttort_programaciones("[id_documento.ot]=" & ort_programacion_.a_int_id_documento_ot & " and id_reporteTecnico=" & ort_programacion_.a_int_id_reporteTecnico & " and id_usuario=" & ort_programacion_.a_int_id_usuario & " and id_tipoProgramacion=" & ort_programacion_.a_int_id_tipoProgramacion, "desde_fh", "id,desde_fh,duracion", p_str_eid)
        '--Creo las varibales para guardar la duracion y la fecha_fh de la primer actividad del reporte
        Dim dat_fagruparh As DateTime
        Dim db_duracion_primeraActividad As Double
        Dim db_duracion As Double
        '--en caso de que solo haya una actividad se asignan los valores anteriores
        If dtt_reportes.Rows.Count > 0 Then
            ' The chain starts from the earliest matching entry rather than the one passed in, so
            ' earlier activities of the same report are included.
            If p_int_idProgramacion <> dtt_reportes.Rows(0)("id") Then ort_programacion_ = New ort_programacion(dtt_reportes.Rows(0)("id"), p_int_idUsuario)
        End If
        dat_fagruparh = ort_programacion_.a_dat_desde_fh
        db_duracion_primeraActividad = ort_programacion_.a_dbl_duracion
        db_duracion = db_duracion_primeraActividad
        '--para calcular la duracion real del reporte
        For Each dtr_ As DataRow In dtt_reportes.Rows
            If dtr_("id") <> ort_programacion_.a_int_id Then
                ' An entry joins the chain only if it starts no earlier than the previous counted
                ' entry and no later than that entry's end plus 15 minutes; it then becomes the
                ' new reference. Example: 08:00 for 2 h, then 10:10 for 1 h (within 10:15,
                ' counted), then 11:30 (past 11:25, skipped) gives 3 h.
                If dtr_("desde_fh") <= dat_fagruparh.AddHours(db_duracion_primeraActividad).AddMinutes(15) And dtr_("desde_fh") >= dat_fagruparh Then
                    db_duracion += dtr_("duracion")
                    dat_fagruparh = dtr_("desde_fh")
                    db_duracion_primeraActividad = dtr_("duracion")
                End If
            End If
        Next
        ' With no matching rows the result is the given entry's own duration.
        f_dbl_duracionRealDelReporte = db_duracion
    End Function

    ''' <summary>
    ''' Crea programaciones a un  tecnico en una ot
    ''' </summary>
    ''' <param name="p_int_idOT"></param>
    ''' <param name="p_str_tecnicos"></param>
    ''' <param name="p_dat_diaPuntual"></param>
    ''' <param name="p_dbl_duracion"></param>
    ''' <param name="p_str_comentario"></param>
    ''' <param name="p_str_codigoEstado"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <param name="p_str_uid"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_str_carpetaTemp"></param>
    ''' <param name="p_str_actividades">identificadores de actividades del catalago</param>
    ''' <returns>Retorna el estado de "encontrado", para un nuevo tecnico, o para un bloque</returns>
    ''' <remarks>El codigo para retornar el estado es 0 = encontrado, 1 = no encontrada, 2= encontrado para bloque</remarks>
    Public Shared Function f_bln_agregarProgramacionUnitaria(p_int_idOT As Integer, p_str_tecnicos As String, _
        p_dat_diaPuntual As DateTime, p_dbl_duracion As Double, p_str_comentario As String, p_str_codigoEstado As String, _
        p_int_idUsuario As Integer, p_str_uid As String, p_str_eid As String, p_str_carpetaTemp As String, _
        p_str_actividades As String) As Integer

        Dim int_validacionHorarios As Integer
        Dim int_validacionFallida As Integer = 0
        Dim arrl_actividades As ArrayList
        Dim bln_envioCorreo, val_boo_bandTecRepetido, bln_horarioOcupado As Boolean
        Dim po_not As samm_notificacion.Correo
        Dim val_dbl_horasSinDuracion, val_dbl_Suma_ActividadProgamada As Double
        Dim val_dtt_Actividades As DataTable
        Dim val_dtv_actividades As DataView
        Dim val_intCont_Duracion, val_int_cont, int_idProgramacion As Integer
        Dim ort_programacion_ As ort_programacion = Nothing
        Dim arrl_programaciones As ArrayList
        Dim str_sentencia As String = ""

        bln_envioCorreo = False
        val_boo_bandTecRepetido = False
        po_not = New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)

        '#Pasos para crear tabla temporal
        val_dtt_Actividades = New DataTable
        val_int_cont = 0
        int_idProgramacion = 0
        val_intCont_Duracion = p_str_actividades.Split("|").Length
        arrl_actividades = New ArrayList
        arrl_programaciones = New ArrayList
        bln_horarioOcupado = False
        val_dbl_Suma_ActividadProgamada = 0
        val_dbl_horasSinDuracion = 0

        val_dtt_Actividades.Columns.Add("id")
        val_dtt_Actividades.Columns.Add("duracion")
        val_dtt_Actividades.Columns.Add("fecha_inicio")

        val_dtv_actividades = val_dtt_Actividades.DefaultView
        val_dtv_actividades.RowStateFilter = DataViewRowState.CurrentRows

        'Se crea la tabla con las actividades cargadas por primera vez
        If p_str_actividades <> "" Then

            For Each str_actividad As String In (p_str_actividades).Split("|")

                val_dtt_Actividades.Rows.Add(val_dtt_Actividades.NewRow)
                val_dtt_Actividades.Rows(val_dtt_Actividades.Rows.Count - 1)("id") = str_actividad.Split("@")(0)
                val_dtt_Actividades.Rows(val_dtt_Actividades.Rows.Count - 1)("duracion") = str_actividad.Split("@")(1)

                If CDbl(str_actividad.Split("@")(1)) = 0 Then
                    val_dbl_Suma_ActividadProgamada += 1
                    val_dbl_horasSinDuracion += 1
                Else
                    val_dbl_Suma_ActividadProgamada += CDbl(str_actividad.Split("@")(1))
                End If

            Next

            ' Turns the count of zero-duration activities into hours by giving each one an even
            ' share of p_dbl_duracion. Example: 6 h over three activities with one at zero gives 1
            ' * (6 / 3) = 2 h.
            val_dbl_horasSinDuracion = val_dbl_horasSinDuracion * (p_dbl_duracion / p_str_actividades.Split("|").Length)
        End If

        ' p_str_tecnicos lista de IDS
        For Each int_tecnico As Integer In (p_str_tecnicos).Split(",")
            bln_horarioOcupado = False

            If p_str_actividades <> "" Then
                For Each str_actividad As String In (p_str_actividades).Split("|")

                    ort_programacion_ = New ort_programacion(0, p_int_idUsuario)

                    With ort_programacion_
                        .a_int_id_documento_ot = p_int_idOT

                        If arrl_actividades.Count = 0 Then
                            val_boo_bandTecRepetido = True
                        Else
                            If Not arrl_actividades.Contains(CInt(str_actividad.Split("@")(0))) Then
                                val_boo_bandTecRepetido = True
                            Else
                                val_boo_bandTecRepetido = False
                            End If
                        End If

                        ' Columns added without a type hold strings, so the id is quoted in the
                        ' filter.
                        val_dtv_actividades.RowFilter = "id ='" & CInt(str_actividad.Split("@")(0)) & "'"

                        If val_dtv_actividades.ToTable.Rows.Count > 0 Then

                            ' When no total duration is given, each activity keeps its own listed
                            ' duration.
                            If p_dbl_duracion > 0 Then

                                If val_dbl_Suma_ActividadProgamada > 0 Then ' si hay actividades sin programar

                                    If CDbl(val_dtv_actividades.ToTable.Rows(0)("duracion")) = 0 Then
                                        .a_dbl_duracion = (1 * p_dbl_duracion) / (val_dbl_Suma_ActividadProgamada)

                                    Else
                                        ' Activities with a listed duration split the remaining
                                        ' hours in proportion to that duration. Example: "2@2|3@1"
                                        ' with 6 h gives a sum of 3, so activity 2 gets 2 * 6 / 3
                                        ' = 4 h and activity 3 gets 1 * 6 / 3 = 2 h.
                                        .a_dbl_duracion = (CDbl(val_dtv_actividades.ToTable.Rows(0)("duracion")) * p_dbl_duracion) / val_dbl_Suma_ActividadProgamada

                                    End If

                                Else
                                    .a_dbl_duracion = (p_dbl_duracion / val_intCont_Duracion)
                                End If
                            Else

                                .a_dbl_duracion = val_dtv_actividades.ToTable.Rows(0)("duracion")

                            End If

                        End If

                        If val_boo_bandTecRepetido = True Then
                            arrl_actividades.Add(CInt(str_actividad.Split("@")(0)))

                            '##Actualiza con la fecha puntual de inicio
                            For Each val_dtr_DataRow As DataRow In val_dtt_Actividades.Rows
                                If val_dtr_DataRow("id") = (CInt(str_actividad.Split("@")(0))) Then
                                    val_dtr_DataRow("fecha_inicio") = p_dat_diaPuntual
                                End If

                            Next

                            val_dtt_Actividades.AcceptChanges()

                            .a_dat_desde_fh = p_dat_diaPuntual
                            ' Activities are placed back to back, each starting where the previous
                            ' one ends. p_dat_diaPuntual is not reset per technician; an activity
                            ' already placed for an earlier technician reuses its stored start.
                            ' Example: 08:00 with 4 h and 2 h gives 08:00 and 12:00, and the next
                            ' technician gets the same starts.
                            p_dat_diaPuntual = p_dat_diaPuntual.AddHours(.a_dbl_duracion) 'Nueva actividad de fecha por la duracion

                        Else

                            If val_dtv_actividades.ToTable.Rows.Count > 0 Then
                                .a_dat_desde_fh = val_dtv_actividades.ToTable.Rows(0)("fecha_inicio")
                            End If

                        End If

                        Dim dttUsuarios As DataTable
                        Dim dttDocumento As DataTable
                        Dim strUsuario As String
                        Dim strNumOT As String
                        Dim strPrefijo As String

                        dttUsuarios = seg_usuario.f_dttseg_usuarios("id =" & int_tecnico, "", "", p_str_eid)
                        dttDocumento = doc_documento.f_dttdoc_documentos("id=" & p_int_idOT, "", "", p_str_eid)
                        ' Rows(0) requires the technician to exist, otherwise an exception is
                        ' thrown.
                        strUsuario = dttUsuarios.Rows(0)("usuario")

                        If dttDocumento.Rows.Count > 0 Then
                            strNumOT = dttDocumento.Rows(0)("documento_numero")
                            strPrefijo = dttDocumento.Rows(0)("prefijo")

                            ' The label has the form user_prefix-number, or just the user when the
                            ' OT document is not found.
                            .a_str_programacion = (strUsuario & "_" & strPrefijo & "-" & strNumOT)
                        Else
                            .a_str_programacion = strUsuario
                        End If

                        .a_int_id_catalogo_actividad = CInt(str_actividad.Split("@")(0))
                        .a_int_id_usuario = int_tecnico
                        .a_int_id_tipoProgramacion = enu_tipoProgramacion.programadoSinTecnico
                        .a_str_comentario = p_str_comentario
                    End With
                    arrl_programaciones.Add(ort_programacion_)
                Next

                '--se valida el horario de cada programacion
                For Each ort_programacionValidar As ort_programacion In arrl_programaciones
                    ' Every entry for this technician is validated before any is inserted, so one
                    ' clash blocks the whole set. bln_horarioOcupado is cleared for each
                    ' technician.
                    int_validacionHorarios = f_int_validarHorario(ort_programacionValidar, CStr(enu_tipoProgramacion.noProgramado) & "," & CStr(enu_tipoProgramacion.programadoSinTecnico), p_str_eid, False)
                    If int_validacionHorarios > 0 Then
                        bln_horarioOcupado = True
                        int_validacionFallida = int_validacionHorarios
                    End If
                Next

                If Not bln_horarioOcupado Then
                    For Each ort_programacionInsertar As ort_programacion In arrl_programaciones
                        With ort_programacionInsertar
                            ' The id of the first inserted entry is stored in int_idProgramacion
                            ' and written into a_int_id_programacion of the entries that follow,
                            ' linking them to it. Once str_sentencia holds an error, no further
                            ' entries are inserted.
                            .a_int_id_programacion = int_idProgramacion
                            If str_sentencia = "" Then
                                str_sentencia = .f_strInsertar(p_str_uid, p_str_eid, Nothing)
                                If val_int_cont = 0 Then int_idProgramacion = .a_int_id
                            End If
                        End With
                        val_int_cont += 1
                    Next
                End If
                ' Reset so the linking id and counter do not carry over to the next technician.
                arrl_programaciones.Clear()
                int_idProgramacion = 0
                val_int_cont = 0
            Else
                '--en caso de que no haya actividades se crea un nuevo ort programacion para el tecnico
                ort_programacion_ = New ort_programacion(0, p_int_idUsuario)
                With ort_programacion_
                    Dim dttUsuarios As DataTable
                    Dim dttDocumento As DataTable
                    Dim strUsuario As String
                    Dim strNumOT As String
                    Dim strPrefijo As String

                    dttUsuarios = seg_usuario.f_dttseg_usuarios("id =" & int_tecnico, "", "", p_str_eid)
                    dttDocumento = doc_documento.f_dttdoc_documentos("id=" & p_int_idOT, "", "", p_str_eid)
                    strUsuario = dttUsuarios.Rows(0)("usuario")

                    If dttDocumento.Rows.Count > 0 Then
                        strNumOT = dttDocumento.Rows(0)("documento_numero")
                        strPrefijo = dttDocumento.Rows(0)("prefijo")

                        .a_str_programacion = (strUsuario & "_" & strPrefijo & "-" & strNumOT)
                    Else
                        .a_str_programacion = strUsuario
                    End If

                    .a_int_id_documento_ot = p_int_idOT
                    .a_dat_desde_fh = p_dat_diaPuntual
                    .a_dbl_duracion = p_dbl_duracion
                    .a_int_id_usuario = int_tecnico
                    .a_int_id_tipoProgramacion = enu_tipoProgramacion.programadoSinTecnico
                    If int_idProgramacion > 0 Then
                        .a_int_id_programacion = int_idProgramacion
                    End If
                    .a_str_comentario = p_str_comentario

                    ' Without activities, one entry of the full duration is created at
                    ' p_dat_diaPuntual and inserted only when validation returns 0.
                    int_validacionHorarios = f_int_validarHorario(ort_programacion_, CStr(enu_tipoProgramacion.noProgramado) & "," & CStr(enu_tipoProgramacion.programadoSinTecnico), p_str_eid, False)
                    If int_validacionHorarios = 0 Then
                        If str_sentencia = "" Then str_sentencia = .f_strInsertar(p_str_uid, p_str_eid, Nothing)
                        If val_int_cont = 0 Then
                            int_idProgramacion = .a_int_id
                            val_int_cont = 1
                        End If
                    Else
                        bln_horarioOcupado = True
                        int_validacionFallida = int_validacionHorarios
                    End If
                End With
            End If

            '--debe mostrarme el error generado cuando intente crear al programacion
            If str_sentencia = "" AndAlso Not bln_horarioOcupado Then
                bln_envioCorreo = True
                str_sentencia &= po_not.f_str_envioCorreoProgramacion(ort_programacion_, p_str_carpetaTemp, p_str_eid, p_str_uid, p_int_idUsuario)
            End If

        Next

        ' int_validacionHorarios holds the last failing validation result if any, otherwise the
        ' last one, and the status change depends on it.
        If int_validacionFallida <> 0 Then int_validacionHorarios = int_validacionFallida
        If int_validacionHorarios = 0 Then
            If p_str_codigoEstado <> "" Then
                str_sentencia &= f_str_cambiarEstadoDespuesDeProgramar(p_int_idOT, p_str_codigoEstado, p_int_idUsuario, p_str_uid, p_str_eid)
            End If
        End If

        ' Any collected error text is raised, so the return is reached only when all inserts,
        ' e-mails and the status change succeeded.
        If str_sentencia <> "" Then Throw New Exception(str_sentencia)
        ' The value comes from a failing f_int_validarHorario call if any, otherwise the last
        ' one, where 0 means no clash.
        Return int_validacionHorarios
    End Function


End Class
