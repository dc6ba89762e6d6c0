' Shared functions over equipment events: meter readings, traceability records ("trazas"), shift
' readings, catalog items attached to an event, and the event's status history. Each function
' builds a SQL-style filter string and passes it to a data-layer listing function (filter, order,
' column list, eid), then loads records by id and calls their insert, update or activate methods.
' Results are strings made by joining the messages those calls return; an empty string means
' success, and several methods go on only while the result is still "". Removing an event, a shift
' or their links calls f_strActivarXID with 0 on each record.
Imports capadatos.samm_datos
Public Class Produccion

#Region "eventos"
    ''' <summary>
    ''' Returns the meter reading of a trace linked to the event, skipping type 3 traces, or 0 when
    ''' there is none. The query has no order, so if several traces match, this code does not fix
    ''' which one comes first.
    ''' </summary>
    Public Shared Function f_dbl_horometroEvento(p_int_idEvento As Integer, p_str_eidTraza As String) As Double
        Dim l_dtt_trazabilidad As DataTable
        ' For event 12 the filter is "id_tipoTrazabilidad<>3 and id_evento=12"; only the horometro
        ' column is fetched.
        l_dtt_trazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & 3 & " and id_evento=" & p_int_idEvento, _
                                                                     "", "horometro", p_str_eidTraza)
        If l_dtt_trazabilidad.Rows.Count > 0 Then
            Return l_dtt_trazabilidad.Rows(0)("horometro")
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Same lookup as the one above, but returns the trace's id_documento (aliased "ot") as a
    ''' Double, or 0 when no non-type-3 trace exists for the event.
    ''' </summary>
    Public Shared Function f_int_otEvento(p_int_idEvento As Integer, p_str_eidTraza As String) As Double
        Dim l_dtt_trazabilidad As DataTable
        l_dtt_trazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & 3 & " and id_evento=" & p_int_idEvento, _
                                                                     "", "[id_documento] as ot", p_str_eidTraza)
        If l_dtt_trazabilidad.Rows.Count > 0 Then
            Return l_dtt_trazabilidad.Rows(0)("ot")
        End If
        Return 0
    End Function
#End Region

#Region "TRAZABILIDADES"
    '<Comentarios>
    'si el horometro del evento es mayor al horometro del equipo se actualiza
    'se evalua si existe una traza del evento, en caso de que no se inserta la nueva traza. 
    'arma las trazas para cerrar el evento 
    '</Comentarios>
    Public Shared Function f_str_crearTrazaEvento(ByRef p_obj_evento As dis_evento, _
                                                ByVal p_dbl_horometroFinEvento As Double, _
                                                 p_int_usuarioActual As Integer, _
                                                 p_int_idOt As Integer, _
                                                 p_str_uid As String, _
                                                 p_str_eid As String, _
                                                 Optional p_int_detalle As Integer = 0, _
                                                 Optional p_dbl_horometrofin As Double = 0) As String
        ' Holds the message of the last movement registration, and then of the visit adjustment;
        ' "" means every step that ran succeeded.
        Dim l_str_resultado As String = ""

        ' The equipment is loaded once and changed in memory. Its reading and date changes reach
        ' Equipo.f_str_regMovimiento together with the trace.
        Dim l_obj_equipo As New equ_equipo(p_obj_evento.a_int_id_equipo, p_int_usuarioActual)
        Dim l_fh_fecha_ff As Date
        l_fh_fecha_ff = p_obj_evento.a_dat_fechaHoraInicio_ff
        ' Ordering by horometro desc puts the trace with the highest reading in Rows(0); that
        ' row's id is reused below.
        Dim l_dtt_traza As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & 3 & " and id_evento=" & p_obj_evento.a_int_id, _
                                                                            "horometro desc", "id,horometro", p_str_eid)

        Dim l_obj_traza As equ_trazabilidad
        Dim l_obj_detalleAlquiler As equ_detalleAlquiler

        'Si el horommetro final es mayor al horometro del equipo, el horomtro del equipo se actualizará con el horometro final
        If l_obj_equipo.a_dbl_horometroActual < p_dbl_horometroFinEvento Then
            l_obj_equipo.a_dbl_horometroActual = p_dbl_horometroFinEvento
            l_obj_equipo.a_dat_ultimaLectura_fh = l_fh_fecha_ff
        End If

        'Si ya existe se actualiza   
        If l_dtt_traza.Rows.Count > 0 And p_obj_evento.a_int_id <> 0 Then
            l_obj_traza = New equ_trazabilidad(l_dtt_traza.Rows(0)("id"), p_int_usuarioActual)
        Else
            l_obj_traza = New equ_trazabilidad(p_int_usuarioActual)
        End If

        ' Default values for the plain close path: type 7, dated at event start, owned by the
        ' equipment's branch and third party, with the work order as document.
        l_obj_traza.a_int_id_tipoTrazabilidad = 7
        l_obj_traza.a_dat_fecha_ff = l_fh_fecha_ff
        l_obj_traza.a_dbl_horometro = p_dbl_horometroFinEvento
        l_obj_traza.a_int_id_equipo = l_obj_equipo.a_int_id
        l_obj_traza.a_int_id_sucursal = l_obj_equipo.a_int_id_sucursal
        l_obj_traza.a_int_id_tercero = l_obj_equipo.a_int_id_tercero
        l_obj_traza.a_int_id_documento = p_int_idOt
        ' When a rental detail id is given, two movements are registered instead of one. The first
        ' is type 1, dated at event start, and takes its branch and third party from the rental
        ' detail. The second is type 2 (retiro), dated at the event's duracion_hh with
        ' p_dbl_horometrofin.
        If p_int_detalle > 0 Then
            l_obj_detalleAlquiler = New equ_detalleAlquiler(p_int_detalle, -1)
            l_obj_traza.a_int_id_estadoEquipo = l_obj_equipo.a_int_id_estadoEquipo
            l_obj_traza.a_int_id_sucursal = l_obj_detalleAlquiler.a_int_id_sucursal
            l_obj_traza.a_dat_fecha_ff = p_obj_evento.a_dat_fechaHoraInicio_ff
            l_obj_traza.a_int_id_tercero = l_obj_detalleAlquiler.a_int_id_tercero
            l_obj_traza.a_int_id_tipoTrazabilidad = 1
            l_obj_traza.a_int_id_evento = p_obj_evento.a_int_id
            l_str_resultado = Equipo.f_str_regMovimiento(l_obj_traza, l_obj_equipo, p_obj_evento, p_str_uid, p_str_eid)
            'traza de retiro
            l_obj_traza.a_int_id = 0
            l_obj_traza.a_dat_fecha_ff = p_obj_evento.a_dat_duracion_hh
            l_obj_traza.a_dbl_horometro = p_dbl_horometrofin
            l_obj_traza.a_int_id_tipoTrazabilidad = 2
            ' Same raise-only rule for the withdrawal reading, using duracion_hh as the
            ' last-reading date.
            If l_obj_equipo.a_dbl_horometroActual < p_dbl_horometrofin Then
                l_obj_equipo.a_dbl_horometroActual = p_dbl_horometrofin
                l_obj_equipo.a_dat_ultimaLectura_fh = p_obj_evento.a_dat_duracion_hh
            End If
            l_str_resultado = Equipo.f_str_regMovimiento(l_obj_traza, l_obj_equipo, p_obj_evento, p_str_uid, p_str_eid)
        Else
            l_str_resultado = Equipo.f_str_regMovimiento(l_obj_traza, l_obj_equipo, p_obj_evento, p_str_uid, p_str_eid)
        End If
        'registro visita 
        If l_str_resultado = "" Then
            l_str_resultado = Equipo.f_str_ajustarVisitasSegunParametro(l_obj_traza, l_obj_equipo, p_int_usuarioActual)
        End If

        Return l_str_resultado
    End Function
    Public Shared Function f_str_guardarTurno(p_int_idEquipo As Integer, p_dat_fecha As Date, p_dat_fechaF As Date, p_dbl_horometro As Double, _
                                              p_dbl_horometroF As Double, p_str_notas As String, p_int_idTurnoIni As Integer, p_int_idTurnoFin As Integer, p_int_idUsuario As Integer, p_str_eid As String)
        ' Has no declared return type, so it returns Object holding the result string.
        Dim l_str_resultado As String = ""
        Dim l_int_idTraza As Integer
        Dim l_int_idTrazaF As Integer

        ' Both ids must be positive to update existing shift traces. If only one is set, the
        ' overloads that take no trace id are called instead.
        If p_int_idTurnoIni > 0 And p_int_idTurnoFin > 0 Then
            l_int_idTraza = p_int_idTurnoIni
            l_int_idTrazaF = p_int_idTurnoFin

            ' The start reading is handled first. The end reading is only attempted when the start
            ' returns "".
            l_str_resultado = Equipo.f_str_actualizarHorometro(p_int_idEquipo, l_int_idTraza, p_dbl_horometro, p_dat_fecha, p_int_idUsuario, enu_tipoTraza.iniciaTurno, "")

            If l_str_resultado = "" Then
                ' l_str_resultado is "" here, so += acts as an assignment.
                l_str_resultado += Equipo.f_str_actualizarHorometro(p_int_idEquipo, l_int_idTrazaF, p_dbl_horometroF, p_dat_fechaF, p_int_idUsuario, enu_tipoTraza.finTurno, p_str_notas)
            Else
                ' Any start failure is reported as the fixed code "horometroInvalido", and the
                ' original message is replaced.
                l_str_resultado = "horometroInvalido"
            End If
        Else
            l_str_resultado = Equipo.f_str_actualizarHorometro(p_int_idEquipo, p_dbl_horometro, p_dat_fecha, p_int_idUsuario, enu_tipoTraza.iniciaTurno)

            If l_str_resultado = "" Then
                l_str_resultado = Equipo.f_str_actualizarHorometro(p_int_idEquipo, p_dbl_horometroF, p_dat_fechaF, p_int_idUsuario, enu_tipoTraza.finTurno, p_str_notas)
            Else
                l_str_resultado = "horometroInvalido"
            End If
        End If
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Deactivates the start and end shift traces by passing 0 to f_strActivarXID. If either id is
    ''' 0 or negative, nothing is called and "" is returned.
    ''' </summary>
    Public Shared Function f_str_eliminarTurno(p_int_idIni As Integer, p_int_idFin As Integer, p_str_eid As String, p_int_idUsuario As Integer) As String
        Dim l_str_rta As String = ""
        If p_int_idIni > 0 And p_int_idFin > 0 Then
            l_str_rta = equ_trazabilidad.f_strActivarXID(p_int_idIni, 0, p_int_idUsuario)
            l_str_rta += equ_trazabilidad.f_strActivarXID(p_int_idFin, 0, p_int_idUsuario)
        End If
        Return l_str_rta
    End Function
#End Region

#Region "crear y eliminar eventos"
    ''' <summary>
    ''' Runs in order: traces, catalog links, then the event itself. Each step runs whatever the
    ''' earlier ones returned, and their messages are joined.
    ''' </summary>
    Public Shared Function f_str_eliminarEvento(p_int_idEvento As Integer, p_str_eid As String, p_int_idUsuario As Integer) As String
        Dim l_str_rta As String = ""
        l_str_rta += f_str_eliminarTrazaXEvento(p_int_idEvento, p_str_eid, p_int_idUsuario)
        l_str_rta += f_str_eliminarCatalogoXEvento(p_int_idEvento, p_str_eid, p_int_idUsuario)
        l_str_rta += dis_evento.f_strActivarXID(p_int_idEvento, 0, p_int_idUsuario)
        Return l_str_rta
    End Function
    ''' <summary>
    ''' Unlike the lookups above, this filter does not exclude type 3, so every trace of the event
    ''' is deactivated.
    ''' </summary>
    Private Shared Function f_str_eliminarTrazaXEvento(p_int_idEvento As Integer, p_str_eid As String, p_int_idUsuario As Integer) As String
        Dim l_str_rta As String = ""
        Dim l_dtt_traza As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_evento=" & p_int_idEvento, _
                                                                              "", "id", p_str_eid)
        For Each l_dtr_traza As DataRow In l_dtt_traza.Rows
            l_str_rta += equ_trazabilidad.f_strActivarXID(l_dtr_traza("id"), 0, p_int_idUsuario)
        Next
        Return l_str_rta
    End Function
    ''' <summary>
    ''' Fetches only the ids of the event's catalog links and deactivates each one.
    ''' </summary>
    Private Shared Function f_str_eliminarCatalogoXEvento(p_int_idEvento As Integer, p_str_eid As String, p_int_idUsuario As Integer) As String
        Dim l_str_rta As String = ""
        Dim l_dtt_traza As DataTable = dis_evento_catalogo.f_dttdis_evento_catalogos("id_evento=" & p_int_idEvento, _
                                                                              "", "id", p_str_eid)
        For Each l_dtr_traza As DataRow In l_dtt_traza.Rows
            l_str_rta += dis_evento_catalogo.f_strActivarXID(l_dtr_traza("id"), 0, p_int_idUsuario)
        Next
        Return l_str_rta
    End Function
    
    ''' <summary>
    ''' Despite the note below, this only detects overlap and changes nothing. It finds another
    ''' event of the same equipment where other.end &gt; this.start and other.start &lt; this.end,
    ''' and returns the name of the earliest one, or "". For an event from 08:00 to 10:00, one from
    ''' 09:00 to 11:00 overlaps. One from 10:00 to 12:00 does not, because 10:00 &lt; 10:00 is
    ''' false, so events that only touch end to start are allowed.
    ''' </summary>
    Public Shared Function f_str_CruceEvento(ByRef p_evento As dis_evento, p_str_eid As String) As String
        'los eventos que se crucen con el evento ingresado se trunca la fecha fin para evitar cruces. el truncamiento se hace para que la 
        'fecha de fin sea el inicio de este evento fechaHoraInicio_ff

        '<Comentarios>
        ' Evento panel    ♣♣♣☻☻☻☻
        'Evento fincion   •••••••••••••••••••••••
        '</Comentarios>

        Dim l_dat_fechaFin As Date = p_evento.a_dat_duracion_hh
        Dim l_str_sql As String = "id_equipo=" & p_evento.a_int_id_equipo & " and duracion_hh>" & Quavavan.f_str_fechaBD_hora(p_evento.a_dat_fechaHoraInicio_ff) _
        & " and fechaHoraInicio_ff<" & Quavavan.f_str_fechaBD_hora(l_dat_fechaFin) & " and id<>" & p_evento.a_int_id
        Dim l_dtt_evento As DataTable = dis_evento.f_dttdis_eventos(l_str_sql, "fechaHoraInicio_ff", _
                                                                    "id,fechaHoraInicio_ff,evento", p_str_eid)
        If l_dtt_evento.Rows.Count > 0 Then
            Return l_dtt_evento.Rows(0)("evento")
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Loads the event reason with user -1 and returns its failure flag.
    ''' </summary>
    Public Shared Function f_bln_motivoEsFalla(p_int_idMotivoEvento As Integer) As Boolean
        Return (New dis_motivoEvento(p_int_idMotivoEvento, -1)).a_bol_esFalla
    End Function

    'Consultar eventos abiertos registrados de un equipo
    Public Shared Function f_dtt_eventosAbiertosEquipo(p_int_idEquipo As String, _
                                                        p_dat_fecha1 As Date, p_dat_fecha2 As Date, _
                                                       p_str_eid As String) As DataTable
        Dim l_dtt_tabla As DataTable
        ' Open events are those whose duracion_hh still equals 1900-01-01. The date bounds are
        ' inclusive. The equipment id comes in as a String, and CInt throws on non-numeric text.
        l_dtt_tabla = dis_evento.f_dttdis_eventos("duracion_hh = " & Quavavan.f_str_fechaBD("01/01/1900") & _
                                                  "and id_equipo=" & CInt(p_int_idEquipo) & _
                                                  " and fechaHoraInicio_ff<=" & Quavavan.f_str_fechaBD(p_dat_fecha2) & _
                                                  " and fechaHoraInicio_ff>=" & Quavavan.f_str_fechaBD(p_dat_fecha1), _
                                                  "", "[id], [evento],[fechaHoraInicio_ff] as [fecha]", p_str_eid)
        Return l_dtt_tabla
    End Function
    'Consultar eventos abiertos registrados de un equipo
    Public Shared Function f_dtt_eventosAbiertosEquipo(p_int_idEquipo As String, _
                                                       p_str_eid As String) As DataTable
        ' Overload that covers every start date from 1900-01-01 through 2050-12-31.
        Return f_dtt_eventosAbiertosEquipo(p_int_idEquipo, #1/1/1900#, #12/31/2050#, p_str_eid)
    End Function
    Public Shared Function f_bol_validarAgregadoFallaPadre(p_int_fallaPadre As Integer, p_int_falla As Integer, p_eid As String) As Boolean
        ' Returns True for every input.
        Return True
    End Function
    'guarda un listado de ids catalogo para un evento
    Public Shared Function f_str_guardarEventoCatalogo(p_str_idsCatalogo As String, p_int_id_evento As Integer, p_dbl_cantidad As Double, p_str_uid As String, p_str_eid As String, p_int_idUsuario As Integer)

        ' Parses a comma-separated id list, syncs the event's catalog links to it, then reloads
        ' those links and gives each one the same quantity and the catalog activity's name. For
        ' "4,9" the reload filter is "id_evento=E and id_catalogo in (4,9)". An empty list does
        ' nothing and returns "". An empty or non-numeric token, such as from a trailing comma,
        ' makes CInt throw.
        Dim l_str_mensaje As String = ""
        Dim l_arl_idsCatalogo As ArrayList
        Dim l_obj_catalogo As cat_catalogo_actividad
        Dim l_obj_eventoCatalogo As dis_evento_catalogo
        Dim l_dtt_eventoCatalogo As DataTable
        l_arl_idsCatalogo = New ArrayList

        'se adiciona la pertenencia
        l_obj_eventoCatalogo = New dis_evento_catalogo(p_int_idUsuario)

        If p_str_idsCatalogo <> "" Then
            Dim l_str_ids() As String = p_str_idsCatalogo.Split(",")
            For Each l_id As String In l_str_ids
                l_arl_idsCatalogo.Add(CInt(l_id))
            Next
            ' ToArray(GetType(Integer)) turns the ArrayList's boxed values into the Integer() the
            ' data layer takes.
            l_str_mensaje += l_obj_eventoCatalogo.f_str_actualizarXevento(CType(l_arl_idsCatalogo.ToArray(GetType(Integer)), Integer()), p_int_id_evento, p_str_eid, p_str_uid)
            l_dtt_eventoCatalogo = dis_evento_catalogo.f_dttdis_evento_catalogos("id_evento=" & p_int_id_evento & " and id_catalogo in (" & String.Join(",", CType(l_arl_idsCatalogo.ToArray(GetType(Integer)), Integer())) & ")", "", "id,id_catalogo,id_evento", p_str_eid)

            'actualizar la cantidad 
            If l_str_mensaje = "" Then
                For Each l_dtr_eventoCatalogo As DataRow In l_dtt_eventoCatalogo.Rows
                    l_obj_catalogo = New cat_catalogo_actividad(l_dtr_eventoCatalogo("id_catalogo"), p_int_idUsuario)
                    l_obj_eventoCatalogo = New dis_evento_catalogo(l_dtr_eventoCatalogo("id"), p_int_idUsuario)
                    l_obj_eventoCatalogo.a_dbl_cantidad = p_dbl_cantidad
                    l_obj_eventoCatalogo.a_str_evento_catalogo = l_obj_catalogo.a_str_catalogo_actividad
                    l_str_mensaje += l_obj_eventoCatalogo.f_strActualizar()
                Next

            End If
        End If
        Return l_str_mensaje
    End Function

    'inserta un registro estado evento  
    Public Shared Function f_str_guardarEstatusEvento(p_int_idEvento As Integer, p_int_idEstadoEventoAnterior As Integer, p_int_idEstadoEventoAInsertar As Integer, p_dat_fechaRegistro As Date, p_str_observaciones As String, p_bol_afectaCliente As Boolean, p_int_sistema As Integer, p_int_idUsuario As Integer, p_str_eid As String, p_str_uid As String)
        ' Returns only the insert or update message. The later date sync's result is not included,
        ' and the whole method does nothing when the state id to insert is 0 or less.
        Dim l_str_resultado As String = ""
        Dim l_dat_fecha_fh As Date
        If p_int_idEstadoEventoAInsertar > 0 Then
            Dim f_dtt_estados As DataTable
            Dim l_int_anio As Integer
            Dim l_obj_estadoEvento As dis_evento_estadoEvento
            Dim l_obj_estadoEventoPrevio As dis_evento_estadoEvento = Nothing
            ' Rows are ordered by id desc, so Rows(0) is the newest status record and the last row
            ' is the oldest.
            f_dtt_estados = dis_evento_estadoEvento.f_dttdis_evento_estadoEventos("id_evento=" & p_int_idEvento, "id desc", "id", p_str_eid)
            If f_dtt_estados.Rows.Count > 0 Then
                ' The oldest status record, taken before any insert, is treated as the event's
                ' initial status and synced below.
                l_obj_estadoEventoPrevio = New dis_evento_estadoEvento(f_dtt_estados.Rows(f_dtt_estados.Rows.Count - 1)("id"), p_int_idUsuario)
            End If

            'año
            l_int_anio = 1900
            If p_dat_fechaRegistro.Year > 1900 Then
                l_int_anio = p_dat_fechaRegistro.Year
            End If

            'si el estado es diferente al anterior se crea un nuevo registro
            If p_int_idEstadoEventoAnterior <> p_int_idEstadoEventoAInsertar Then
                l_obj_estadoEvento = New dis_evento_estadoEvento(p_int_idUsuario)
                l_obj_estadoEvento.a_int_id_estadoEvento = p_int_idEstadoEventoAInsertar
                l_dat_fecha_fh = New Date(l_int_anio, p_dat_fechaRegistro.Month, p_dat_fechaRegistro.Day)
                l_dat_fecha_fh = l_dat_fecha_fh.AddHours(p_dat_fechaRegistro.Hour)
                l_dat_fecha_fh = l_dat_fecha_fh.AddMinutes(p_dat_fechaRegistro.Minute)
                l_obj_estadoEvento.a_dat_fechaHoraRegistro_fh = l_dat_fecha_fh
                l_obj_estadoEvento.a_int_id_evento = p_int_idEvento
                l_obj_estadoEvento.a_str_evento_estadoEvento = p_str_observaciones
                l_obj_estadoEvento.a_bol_afectaCliente = p_bol_afectaCliente
                l_obj_estadoEvento.a_int_id_sistema = p_int_sistema
                l_str_resultado = l_obj_estadoEvento.f_strInsertar(p_str_uid, p_str_eid)
            Else
                ' With the same state and no history rows, nothing is written and "" is returned.
                If f_dtt_estados.Rows.Count > 0 Then

                    l_obj_estadoEvento = New dis_evento_estadoEvento(f_dtt_estados.Rows(0)("id"), p_int_idUsuario)
                    l_dat_fecha_fh = New Date(l_int_anio, p_dat_fechaRegistro.Month, p_dat_fechaRegistro.Day)
                    l_dat_fecha_fh = l_dat_fecha_fh.AddHours(p_dat_fechaRegistro.Hour)
                    l_dat_fecha_fh = l_dat_fecha_fh.AddMinutes(p_dat_fechaRegistro.Minute)
                    l_obj_estadoEvento.a_dat_fechaHoraRegistro_fh = l_dat_fecha_fh
                    l_obj_estadoEvento.a_str_evento_estadoEvento = p_str_observaciones
                    l_obj_estadoEvento.a_bol_afectaCliente = p_bol_afectaCliente
                    l_obj_estadoEvento.a_int_id_sistema = p_int_sistema
                    l_str_resultado = l_obj_estadoEvento.f_strActualizar()
                End If
            End If

            'un estado previo de evento se va actualizar con la fecha inicial del evento
            If l_obj_estadoEventoPrevio IsNot Nothing Then
                Dim l_obj_eventoEstadoEventoPreviop As dis_evento_estadoEvento = l_obj_estadoEventoPrevio
                Dim l_obj_eventoMantenimiento As New dis_evento(p_int_idEvento, p_int_idUsuario)
                Produccion.f_str_sincronizarFechasIniciales(l_obj_eventoEstadoEventoPreviop, l_obj_eventoMantenimiento, False)
                l_obj_estadoEventoPrevio = l_obj_eventoEstadoEventoPreviop
            End If

        End If
        Return l_str_resultado
    End Function
    'Consulta si ya tiene un evento creado con es tiempo, fecha-tipo equipo 
    Public Shared Function f_dtt_eventosAbiertosEquipoDistintoAActual(p_int_idEquipo As String, p_str_eid As String, p_int_idEvento As Integer) As DataTable
        ' Same open-event query as above, but it leaves out the given event id. Here the 1900
        ' placeholder is written as a literal string instead of going through
        ' Quavavan.f_str_fechaBD.
        Dim l_dtt_tabla As DataTable
        l_dtt_tabla = dis_evento.f_dttdis_eventos("duracion_hh='1/1/1900'" & _
                                                     " and id_equipo=" & CInt(p_int_idEquipo) & _
                                                     " and fechaHoraInicio_ff>=" & Quavavan.f_str_fechaBD(#1/1/1900#) & _
                                                     " and fechaHoraInicio_ff<=" & Quavavan.f_str_fechaBD(#12/31/2050#) & _
                                                     " and id<>" & p_int_idEvento, _
                                                     "", "[id], [evento],[fechaHoraInicio_ff] as [fecha]", p_str_eid)
        Return l_dtt_tabla
    End Function

    'setea el campo fecha inicio a la fecha inicio del evento, al registro de estado evento inicial 
    Public Shared Function f_str_sincronizarFechasIniciales(ByRef p_obj_historico As dis_evento_estadoEvento, _
                                                                ByRef p_obj_evento As dis_evento, _
                                                                p_bol_actualizaEstado As Boolean) As String
        ' When the two dates differ, the flag picks the direction. True copies the status date
        ' onto the event start and saves the event; False copies the event start onto the status
        ' record and saves it. Equal dates write nothing and return "".
        Dim l_str_resultado As String = ""
        If p_obj_evento.a_dat_fechaHoraInicio_ff <> p_obj_historico.a_dat_fechaHoraRegistro_fh Then
            If p_bol_actualizaEstado Then
                p_obj_evento.a_dat_fechaHoraInicio_ff = p_obj_historico.a_dat_fechaHoraRegistro_fh
                l_str_resultado += p_obj_evento.f_strActualizar()
            Else
                p_obj_historico.a_dat_fechaHoraRegistro_fh = p_obj_evento.a_dat_fechaHoraInicio_ff
                l_str_resultado += p_obj_historico.f_strActualizar()
            End If
        End If
        Return l_str_resultado
    End Function

    'Consulta si el codigo ya esta registrado, retorna un binario validando cuantos resgistros existan
    Public Shared Function f_bol_tieneEventoResgitradoCodigo(p_str_codigo As String, p_int_id_registro As Integer) As Boolean
        ' An empty code is never checked against the table and counts as unregistered.
        If p_str_codigo = "" Then
            Return False
        Else
            Dim l_dtt_eventos As DataTable
            ' Single quotes in the code are doubled for the SQL literal. For code A'1 and record 7
            ' the filter is "id>0 and id not in('7') and codigo='A''1'". The query passes empty
            ' order, columns and eid, and returns True if any other event has that code.
            l_dtt_eventos = dis_evento.f_dttdis_eventos("id>0 and id not in('" & p_int_id_registro & "') and codigo='" & p_str_codigo.Replace("'", "''") & "'", _
                                                    "", "", "")
            Return l_dtt_eventos.Rows.Count > 0
        End If
    End Function
#End Region


End Class
