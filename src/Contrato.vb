Imports System.Math
Imports capadatos.samm_datos
Imports System.Web
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.Common
Imports Newtonsoft.Json

Partial Public Class Contrato
    ''' <summary>
    ''' Cursor date for periodic generation. f_str_generarVisitas sets its starting value,
    ''' s_generarSemanal moves it to the wanted weekday and then forward by whole weeks, and
    ''' s_proyectarTempario uses it as the start date for equipment without a meter. It must
    ''' therefore be set before either weekly generation or tempario projection runs.
    ''' </summary>
    Private m_dat_fecha As Date
    ''' <summary>
    ''' Dates of the periodic (calendar) visits, filled by the weekly or monthly generator inside
    ''' f_str_generarVisitas. Each contract equipment row gets one visit per entry, and
    ''' s_acercarProyeccion snaps usage-based dates onto these entries. The list is recreated empty
    ''' each time periodic generation runs.
    ''' </summary>
    Private m_datV_listadoFechas As ArrayList
    ''' <summary>
    ''' Working table of projected usage-based visits, with the columns idTempario, fecha, horometro
    ''' and idContratoEquipo. f_str_generarVisitas creates it, s_agregaVisita appends to it and
    ''' never adds a second row for the same tempario, day and contract equipment, and
    ''' f_str_insertarVisitasTemparios turns its rows into stored visits.
    ''' </summary>
    Private m_dtt_visitasHorometro As DataTable
    ''' <summary>
    ''' Contract-equipment rows of the visit detail being generated: id, id_equipo, the current
    ''' meter as horometro, promedio, the catalog and manejahorometro. f_str_generarVisitas loads
    ''' it, and both periodic inserters and f_str_generarTemparios read it.
    ''' </summary>
    Private m_dtt_contratoEquipo As DataTable
    ''' <summary>
    ''' Copy of the p_bol_esActualizarVisitas argument. While it is True, s_proyectarTempario keeps
    ''' the reading-based start date for day-driven temparios instead of moving them to the contract
    ''' equipment's own date.
    ''' </summary>
    Private m_bol_actualizarVisitas As Boolean
    ''' <summary>
    ''' Shared, so one value is visible to every instance and every call. f_str_generarVisitas
    ''' overwrites it from its argument, and s_ajustarCronograma sets it to True for positions 0 and
    ''' 1 before passing it back in. While it is True, no contract-equipment or branch rows are
    ''' inserted and only the equipment of the first tempario row is projected.
    ''' </summary>
    Private Shared m_bol_renovar As Boolean = False

#Region "Cronograma"
    ''' <summary>
    ''' Mueve la visita seleccionada a la fecha seleccionada en el calenadrio, con base a parametros tambien selecionados
    ''' </summary>
    ''' <param name="p_bol_corrimientoEquipos"></param>
    ''' <param name="p_bol_corrimientoVisitas"></param>
    ''' <param name="p_int_idRegistro"></param>
    ''' <param name="p_int_usuarioActual"></param>
    ''' <param name="p_dat_fechaSeleccionada"></param>
    ''' <returns></returns>
    ''' <remarks>Este metodo se usa si la estretegia del contrato es por calendario o semanal</remarks>
    Public Shared Function f_str_ejecutarCorrimiento(ByVal p_bol_corrimientoEquipos As Boolean, ByVal p_bol_corrimientoVisitas As Boolean, ByVal p_int_idRegistro As Integer, ByVal p_int_usuarioActual As Integer, ByVal p_dat_fechaSeleccionada As Date, ByVal p_str_licencia As String, ByVal p_str_empresaActual As String) As String
        ' Days between the selected visit's stored date and the chosen date. A visit on the 10th
        ' dragged to the 15th gives 5, and a usage-based visit adds one more day, giving 6.
        Dim int_dias As Integer
        Dim str_err As String = ""
        Dim int_sucursal As Integer
        ' The selected visit, its contract equipment, equipment, detail and contract are loaded up
        ' front. int_sucursal becomes the branch that every bulk move is limited to, and
        ' dtInicio/dtFin bound the dates a moved visit may have while staying active.
        Dim obj_visita As New cnt_visitaFija(p_int_idRegistro, p_int_usuarioActual)
        Dim obj_contratoEquipo As New cnt_contratoEquipo(obj_visita.a_int_id_contratoEquipo, p_int_usuarioActual)
        Dim obj_equipo As New equ_equipo(obj_contratoEquipo.a_int_id_equipo, p_int_usuarioActual)
        int_sucursal = obj_equipo.a_int_id_sucursal
        Dim int_idDetalle As Integer = obj_visita.a_int_id_contratoDetalleVisita
        Dim obj_detalleVisita As New cnt_contratoDetalleVisita(int_idDetalle, p_int_usuarioActual)
        Dim obj_contrato As New cnt_contrato(obj_contratoEquipo.a_int_id_contrato, p_int_usuarioActual)
        Dim dtFin As Date = obj_contrato.a_dat_fechaFin_ff
        Dim dtInicio As Date = obj_contrato.a_dat_fechaInicio_ff

        ' Holds each visit reloaded inside the loops below; despite its name it is a visit, not a
        ' contract.
        Dim obj_contrato1 As cnt_visitaFija

        'Validar si la estrategia no es por trabajo
        If obj_detalleVisita.a_int_estrategia <> enu_estragecos_de_cronograma.corrimientoAutomatico Then

            'Corrimiento para todos los equipos y visitas dentro del rango
            If p_bol_corrimientoEquipos = True Then
                ' Equipment and visits both selected: every visit of the same detail dated on or
                ' after the selected visit's original date is shifted by the same number of days.
                If p_bol_corrimientoVisitas = True Then
                    Dim dtt_visitas As DataTable
                    Dim dt_fechaAnterior As Date

                    ' Reloaded so the original date comes from storage. The date set on obj_visita
                    ' a few lines down is never saved from this object; the selected visit moves
                    ' because its own row passes the loop's date test and is reloaded and saved
                    ' there.
                    obj_visita = New cnt_visitaFija(p_int_idRegistro, p_int_usuarioActual)
                    dt_fechaAnterior = obj_visita.a_dat_fecha_ff
                    int_dias = DateDiff(DateInterval.Day, obj_visita.a_dat_fecha_ff, p_dat_fechaSeleccionada, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                    If obj_visita.a_bol_esPorTrabajo Then
                        int_dias += 1
                    End If

                    obj_visita.a_dat_fecha_ff = DateAdd(DateInterval.Day, int_dias, obj_visita.a_dat_fecha_ff)
                    ' Every visit of the detail, ordered by id, with its date, OT link and
                    ' contract equipment, so the loop can skip earlier visits and those already
                    ' executed.
                    dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoDetalleVisita=" & obj_visita.a_int_id_contratoDetalleVisita, _
                                                               "id", "id, fecha_ff, [id_documento.ot], id_contratoEquipo", p_str_empresaActual)

                    ' Rows dated before the original date keep their dates. Each remaining row is
                    ' reloaded, and only visits with no OT whose equipment is in the same branch
                    ' as the selected one are shifted and saved; the error text of each save is
                    ' appended to the result.
                    For Each row As DataRow In dtt_visitas.Rows
                        If row("fecha_ff") >= dt_fechaAnterior Then
                            obj_contrato1 = New cnt_visitaFija(CInt(row("id")), p_int_usuarioActual)
                            obj_contratoEquipo = New cnt_contratoEquipo(obj_contrato1.a_int_id_contratoEquipo, p_int_usuarioActual)
                            obj_equipo = New equ_equipo(obj_contratoEquipo.a_int_id_equipo, p_int_usuarioActual)
                            If obj_contrato1.a_int_id_documento_ot = 0 And int_sucursal = obj_equipo.a_int_id_sucursal Then
                                obj_contrato1.a_dat_fecha_ff = DateAdd(DateInterval.Day, int_dias, obj_contrato1.a_dat_fecha_ff)
                                str_err += obj_contrato1.f_strActualizar()

                                ' The shift is saved first, and a visit that then lies outside the
                                ' contract's start–end range is deactivated rather than deleted. A
                                ' visit exactly on either bound stays active.
                                If obj_contrato1.a_dat_fecha_ff <= dtFin And obj_contrato1.a_dat_fecha_ff >= dtInicio Then
                                Else
                                    obj_contrato1.a_bol_active = False
                                    obj_contrato1.f_strActivar()
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Equipment selected but not visits: only the visits of the same detail on the
                    ' same calendar day as the selected one (from its midnight up to the next
                    ' midnight) are moved, and all of them go to the chosen date instead of being
                    ' shifted by a day count.
                    Dim dtt_visitas As DataTable
                    obj_visita = New cnt_visitaFija(p_int_idRegistro, p_int_usuarioActual)
                    dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("fecha_ff>=" & Idae.f_str_fechaBD(obj_visita.a_dat_fecha_ff) & " and fecha_ff <" & Idae.f_str_fechaBD(obj_visita.a_dat_fecha_ff.AddDays(1)) & _
                            "and id_contratoDetalleVisita=" & obj_visita.a_int_id_contratoDetalleVisita, "", _
                        "id", p_str_empresaActual)
                    For Each row As DataRow In dtt_visitas.Rows
                        obj_contrato1 = New cnt_visitaFija(CInt(row("id")), p_int_usuarioActual)
                        obj_contratoEquipo = New cnt_contratoEquipo(obj_contrato1.a_int_id_contratoEquipo, p_int_usuarioActual)
                        obj_equipo = New equ_equipo(obj_contratoEquipo.a_int_id_equipo, p_int_usuarioActual)
                        ' Same guard as the shifting branch: visits already tied to an OT, or
                        ' whose equipment is in another branch, keep their date.
                        If obj_contrato1.a_int_id_documento_ot = 0 And int_sucursal = obj_equipo.a_int_id_sucursal Then
                            obj_contrato1.a_dat_fecha_ff = p_dat_fechaSeleccionada
                            str_err += obj_contrato1.f_strActualizar()
                            ' As above, the new date is saved before the range check, and visits
                            ' that land outside the contract are deactivated.
                            If obj_contrato1.a_dat_fecha_ff <= dtFin And obj_contrato1.a_dat_fecha_ff >= dtInicio Then
                            Else
                                obj_contrato1.a_bol_active = False
                                obj_contrato1.f_strActivar()
                            End If
                        End If
                    Next
                End If
            Else
                Dim dtt_visitas As DataTable
                Dim dt_fechaAnterior As Date

                'corrimiento de equipo sin visitas dentro del rango
                If p_bol_corrimientoVisitas = True Then
                    obj_visita = New cnt_visitaFija(p_int_idRegistro, p_int_usuarioActual)
                    dt_fechaAnterior = obj_visita.a_dat_fecha_ff
                    ' Same day difference as the first branch, including the extra day for a
                    ' usage-based visit.
                    int_dias = DateDiff(DateInterval.Day, obj_visita.a_dat_fecha_ff, p_dat_fechaSeleccionada, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                    If obj_visita.a_bol_esPorTrabajo Then
                        int_dias += 1
                    End If

                    obj_visita.a_dat_fecha_ff = DateAdd(DateInterval.Day, int_dias, obj_visita.a_dat_fecha_ff)
                    int_idDetalle = obj_visita.a_int_id_contratoDetalleVisita
                    obj_detalleVisita = New cnt_contratoDetalleVisita(int_idDetalle, p_int_usuarioActual)

                    ' All visits of this contract equipment, ordered by id; the date test inside
                    ' the loop limits the shift to those from the original date on.
                    dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & obj_visita.a_int_id_contratoEquipo, _
                           "id", "id, fecha_ff, [id_documento.ot], id_contratoEquipo", p_str_empresaActual)

                    For Each row As DataRow In dtt_visitas.Rows
                        If p_int_idRegistro = row("id") Or True Then
                            If row("fecha_ff") >= dt_fechaAnterior Then
                                obj_contrato1 = New cnt_visitaFija(CInt(row("id")), p_int_usuarioActual)
                                obj_contratoEquipo = New cnt_contratoEquipo(obj_visita.a_int_id_contratoEquipo, p_int_usuarioActual)
                                obj_equipo = New equ_equipo(obj_contratoEquipo.a_int_id_equipo, p_int_usuarioActual)
                                If obj_contrato1.a_int_id_documento_ot = 0 And int_sucursal = obj_equipo.a_int_id_sucursal Then
                                    obj_contrato1.a_dat_fecha_ff = DateAdd(DateInterval.Day, int_dias, obj_contrato1.a_dat_fecha_ff)
                                    str_err += obj_contrato1.f_strActualizar()

                                    If obj_contrato1.a_dat_fecha_ff <= dtFin And obj_contrato1.a_dat_fecha_ff >= dtInicio Then
                                    Else
                                        obj_contrato1.a_bol_active = False
                                        obj_contrato1.f_strActivar()
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Neither option: only the selected visit moves to the chosen date, and it is
                    ' saved only when that date lies within the contract range. Otherwise nothing
                    ' is saved and the resource key visitaFueraRangoContrato replaces any earlier
                    ' error text.
                    obj_visita = New cnt_visitaFija(p_int_idRegistro, p_int_usuarioActual)
                    obj_visita.a_dat_fecha_ff = p_dat_fechaSeleccionada
                    If obj_visita.a_dat_fecha_ff <= dtFin And obj_visita.a_dat_fecha_ff >= dtInicio Then
                        str_err += obj_visita.f_strActualizar()
                    Else
                        str_err = "visitaFueraRangoContrato"
                    End If
                End If
            End If
        Else
            str_err = Contrato.f_str_corrimientoAutomatico(p_bol_corrimientoEquipos, p_bol_corrimientoVisitas, p_int_idRegistro, p_int_usuarioActual, p_dat_fechaSeleccionada, p_str_licencia, p_str_empresaActual)
        End If

        ' Empty text means every save succeeded; otherwise it holds the concatenated save errors
        ' or the out-of-range key.
        Return str_err

    End Function


#End Region
#Region "Genera visitas "
    ''' <summary>
    ''' Genera las visitas fijas para cada tempario del contrato, dependiendo la estrategia seleccionada
    ''' </summary>
    ''' <param name="p_obj_detalleContratoVisita">Info de la estrategia del contrato</param>
    ''' <param name="p_int_idTempario">Si esta en 0 indica que no se grabaron temparios al catalogo, sino todos los temparios se guardan en la tabla [cat_catalogo_equipo_catalogo_tempario]</param>
    ''' <param name="p_dtt_datosEquipo">Tabla direntes a Cero si se grabaron los temparios al catalogo</param>
    ''' <param name="p_dtt_idsTemparios">Tabla cuando no se grabo ningun tempario al catalogo,tiene los temparios y es1p2</param>
    ''' <param name="p_bol_ajustarPeriodicas">Si esta en true indica que las visitas diferentes a por trabajo se generaran desde la fecha de la ultima por trabajo</param>
    ''' <param name="p_int_pos">1 Si se esta actualizando la fecha de la visita donde la actividad es crítica y es la ultima por trabajo
    '''                         0 Si se esta actualizando la fecha de la visita donde la actividad es crítica y NO es la ultima por trabajo
    ''' </param>
    ''' <param name="p_dat_fechaVisitas">Si se usa este parametro la tabla [cat_catalogo_equipo_catalogo_tempario] debe traer el tempario seleccioando</param>
    ''' <param name="p_eidTempario">SI-ttcnt_contratoDetalleVisita</param>
    ''' <param name="p_eid">SI-ttcnt_visitaFija</param>
    ''' <param name="p_uid"></param>
    ''' <param name="p_bol_renovar">Si es true indica que genera las visitas para todos los equipos y no para los exitentes en el contrato</param>
    ''' <param name="p_int_contratoEquipo">Usado cuando solo genera las peridoicas de un equipo desde la creacion de un equipo en el contrato</param>
    ''' <returns>Contiene los valores para actualizar el archivo de control de cambios de visita</returns>
    ''' <remarks></remarks>
    Public Function f_str_generarVisitas(ByVal p_obj_detalleContratoVisita As cnt_contratoDetalleVisita, ByVal p_int_idTempario As Integer, ByVal p_dtt_datosEquipo As DataTable, ByVal p_dtt_idsTemparios As DataTable, ByVal p_bol_ajustarPeriodicas As Boolean, _
                                         ByVal p_int_pos As Integer, ByVal p_dat_fechaVisitas As Date, ByVal p_eidTempario As String, ByVal p_eid As String, ByVal p_uid As String, _
                                         ByVal p_bol_renovar As Boolean, ByVal p_int_idUsuario As Integer, _
                                         Optional ByVal p_int_contratoEquipo As Integer = 0, _
                                         Optional ByVal p_bol_esActualizarVisitas As Boolean = False) As String

        ' The contract supplies the end date for periodic generation and the date range used when
        ' usage-based visits are inserted.
        Dim l_obj_contrato As New cnt_contrato(p_obj_detalleContratoVisita.a_int_id_contrato, p_int_idUsuario)

        Dim l_str_err As String = ""
        ' Stored in the shared field so f_str_generarTemparios and s_proyectarTempario see the
        ' value of this call.
        m_bol_renovar = p_bol_renovar
        Dim obj_contratoequipo As cnt_contratoEquipo

        'Insertar los registros que no se encuentren en la tabla cnt_contratoEquipo--------------------------
        If m_bol_renovar = False Then
            ' When not renewing, the contract is completed first: each equipment in
            ' p_dtt_datosEquipo that has no contract-equipment row for this contract gets one,
            ' with the detail's date as its start and the row's promedio as its average.
            Dim dtt_contratoEquipos As DataTable = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & l_obj_contrato.a_int_id, "", "id,id_equipo", p_eid)

            For Each drwDato As DataRow In p_dtt_datosEquipo.Rows
                ' bolExiste stays True only when no existing row has the same id_equipo, and only
                ' then is a row inserted, so repeated calls do not duplicate equipment in the
                ' contract.
                Dim bolExiste As Boolean = True

                For Each drw As DataRow In dtt_contratoEquipos.Rows
                    If drw("id_equipo") = CInt(drwDato("id_equipo")) Then
                        bolExiste = False
                    End If
                Next
                If bolExiste Then
                    obj_contratoequipo = New cnt_contratoEquipo(p_int_idUsuario)
                    obj_contratoequipo.a_dat_fecha_ff = p_obj_detalleContratoVisita.a_dat_fecha_ff
                    obj_contratoequipo.a_dbl_promedio = drwDato("promedio")
                    obj_contratoequipo.a_int_id_contrato = p_obj_detalleContratoVisita.a_int_id_contrato
                    obj_contratoequipo.a_int_id_equipo = drwDato("id_equipo")
                    obj_contratoequipo.a_int_id_contratoDetalleVisita = p_obj_detalleContratoVisita.a_int_id
                    l_str_err &= obj_contratoequipo.f_strInsertar(p_uid, p_eid)
                End If
            Next

            ' For non-automatic strategies, once the equipment inserts succeed, each branch owning
            ' equipment in the contract that is not yet linked gets a contract-branch row. The
            ' filter text carries a group by on the branch column so each branch comes back once.
            If p_obj_detalleContratoVisita.a_int_estrategia <> enu_estragecos_de_cronograma.corrimientoAutomatico Then
                If l_str_err = "" Then
                    Dim dtt_sucursalesEquipos As DataTable = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & p_obj_detalleContratoVisita.a_int_id_contrato & ") group by (equ_equipo_id_sucursal", "equ_equipo_id_sucursal", "equ_equipo_id_sucursal as id_sucursal", p_eid)
                    Dim obj_contratoSucursal As cnt_contrato_sucursal
                    Dim dtt_contratoSucursal As DataTable = cnt_contrato_sucursal.f_dttcnt_contrato_sucursales("id_contrato=" & l_obj_contrato.a_int_id, "", "id_sucursal", p_eid)

                    For Each drwDato As DataRow In dtt_sucursalesEquipos.Rows
                        Dim bolExiste As Boolean = True
                        For Each drw As DataRow In dtt_contratoSucursal.Rows
                            If drw("id_sucursal") = CInt(drwDato("id_sucursal")) Then
                                bolExiste = False
                            End If
                        Next
                        If bolExiste Then
                            obj_contratoSucursal = New cnt_contrato_sucursal(p_int_idUsuario)
                            obj_contratoSucursal.a_int_id_contrato = p_obj_detalleContratoVisita.a_int_id_contrato
                            obj_contratoSucursal.a_int_id_sucursal = drwDato("id_sucursal")
                            l_str_err &= obj_contratoSucursal.f_strInsertar(p_uid, p_eid)
                        End If
                    Next
                End If
            Else
                ' Automatic strategy: visits are placed by f_str_GenerarProgramacionAutomatica.
                ' The generation blocks below all require a non-automatic strategy, so this is the
                ' only generation such a call performs, and only when not renewing.
                l_str_err = f_str_GenerarProgramacionAutomatica(p_obj_detalleContratoVisita, l_obj_contrato, p_dtt_datosEquipo, p_int_idUsuario, p_eid, p_uid)
            End If
        End If
        'Generar las visitas periodicas no por trabajo------------------------------------------
        If p_obj_detalleContratoVisita.a_int_estrategia <> enu_estragecos_de_cronograma.corrimientoAutomatico Then
            If l_str_err = "" Then


                ' Loaded here because the periodic inserters and the tempario projection both read
                ' this table, so it must be filled before either of them runs.
                m_dtt_contratoEquipo = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contratoDetalleVisita=" & p_obj_detalleContratoVisita.a_int_id, "", "id,id_equipo,equ_equipo_horometroActual as horometro,promedio," _
                                                                        & "[equ_equipo_id_catalogo.equipo],manejahorometro", p_eid)

                'Llena la matriz m_datV_listadoFechas
                'M_dat_fecha inica con la ultima lectura de los equipos si es un corrimiento
                m_bol_actualizarVisitas = p_bol_esActualizarVisitas
                ' Start date of generation. A position of 0 or 1 forces p_dat_fechaVisitas;
                ' otherwise the detail's own date is used when the first contract equipment tracks
                ' a meter or visits are not being updated, and p_dat_fechaVisitas only when
                ' updating equipment without a meter. Rows(0) needs at least one contract
                ' equipment under the detail.
                If p_int_pos > -1 Then
                    m_dat_fecha = p_dat_fechaVisitas
                Else
                    If m_dtt_contratoEquipo.Rows(0)("manejahorometro") Or p_bol_esActualizarVisitas = False Then
                        m_dat_fecha = p_obj_detalleContratoVisita.a_dat_fecha_ff
                    Else
                        m_dat_fecha = p_dat_fechaVisitas
                    End If
                End If

                ' Created empty here so the count check in the usage-based block is valid even
                ' when no periodic date is produced.
                m_datV_listadoFechas = New ArrayList
                ' Periodic dates are generated only when the detail has a frequency and adjustment
                ' is requested. The weekly generator steps by cadaN weeks; the monthly one
                ' receives cadaN converted to a whole number.
                If p_obj_detalleContratoVisita.a_int_frecuencia > 0 And p_bol_ajustarPeriodicas Then
                    If p_obj_detalleContratoVisita.a_int_frecuencia = enu_frecuenciaServicio.semanal Then
                        s_generarSemanal(p_obj_detalleContratoVisita.a_int_dia, l_obj_contrato.a_dat_fechaFin_ff, p_obj_detalleContratoVisita.a_dbl_cadaN, p_int_contratoEquipo, p_eid, p_obj_detalleContratoVisita.a_int_diaHabil)
                    ElseIf p_obj_detalleContratoVisita.a_int_frecuencia = enu_frecuenciaServicio.mensual Then

                        s_generarMensual(p_obj_detalleContratoVisita.a_int_estrategia, p_obj_detalleContratoVisita.a_int_dia, l_obj_contrato.a_dat_fechaFin_ff, _
                                         CInt(p_obj_detalleContratoVisita.a_dbl_cadaN), p_int_contratoEquipo, p_eid, p_obj_detalleContratoVisita.a_int_diaHabil)
                    End If
                    ' A positive single tempario id gives each contract equipment (or only
                    ' p_int_contratoEquipo) one visit per date for that tempario. Otherwise each
                    ' equipment gets one visit per date for each of its rows in
                    ' p_dtt_idsTemparios.
                    If p_int_idTempario > 0 Then
                        l_str_err = f_str_insertarVisitasPeriodicas(p_obj_detalleContratoVisita.a_int_id, p_int_idTempario, p_eid, p_uid, p_int_idUsuario, p_int_contratoEquipo)
                    Else
                        l_str_err = f_str_insertarVisitasPeriodicas(p_obj_detalleContratoVisita.a_int_id, p_dtt_idsTemparios, p_eid, p_uid, p_int_idUsuario)
                    End If
                End If
            End If
            'Generar visitas por trabajo---------------------------------------------------------------------
            If l_str_err = "" Then
                ' Usage-based visits are projected only when the detail is flagged porTrabajo. The
                ' working table is rebuilt empty each time so projections from earlier calls do
                ' not leak in.
                If p_obj_detalleContratoVisita.a_bol_porTrabajo Then
                    m_dtt_visitasHorometro = New DataTable
                    m_dtt_visitasHorometro.Columns.Add("idTempario", GetType(Integer))
                    m_dtt_visitasHorometro.Columns.Add("fecha", GetType(Date))
                    m_dtt_visitasHorometro.Columns.Add("horometro", GetType(Double))
                    m_dtt_visitasHorometro.Columns.Add("idContratoEquipo", GetType(Integer))

                    ' f_str_generarTemparios always returns empty text, so insertion always
                    ' follows projection here.
                    l_str_err = f_str_generarTemparios(l_obj_contrato, p_dtt_idsTemparios, p_eidTempario, p_eid, p_uid, p_int_idUsuario)

                    If l_str_err = "" Then
                        'Ajusta las fechas, porque los corrimientos automaticos en ver de caer exactamente en el dia tempario es despues
                        If p_obj_detalleContratoVisita.a_int_aproximarA > 0 And m_datV_listadoFechas.Count > 0 Then
                            ' With a tolerance configured and periodic dates present, each
                            ' projected usage-based date lying within that many days of a periodic
                            ' date is moved onto it, so both kinds of work fall on one day.
                            s_acercarProyeccion(p_obj_detalleContratoVisita.a_int_aproximarA)
                        End If

                        ' Inserts the projected rows that lie inside the contract; its
                        ' concatenated errors become the method's result.
                        l_str_err = f_str_insertarVisitasTemparios(p_obj_detalleContratoVisita.a_int_id, p_eid, p_uid, p_int_idUsuario)
                    End If
                End If
            End If
        End If

        ' Concatenated error text from the inserts; empty when all succeeded or when nothing was
        ' generated.
        Return l_str_err

    End Function
    ''' <summary>
    ''' For each projected row the window is open on both ends: with a tolerance of 3 and a
    ''' projected date on the 10th, only periodic dates after the 7th and before the 13th qualify.
    ''' The list is sorted first, so the earliest qualifying date replaces the projected one; rows
    ''' with no periodic date in the window keep their date.
    ''' </summary>
    Public Sub s_acercarProyeccion(ByVal p_int_diasTolerancia As Integer)

        Dim dtt_visitasHorometro As DataTable = m_dtt_visitasHorometro
        Dim fechaAtras As Date
        Dim fechaAdelante As Date

        For Each row As DataRow In dtt_visitasHorometro.Rows

            fechaAtras = CDate(row("fecha")).AddDays(p_int_diasTolerancia * -1)
            fechaAdelante = CDate(row("fecha")).AddDays(p_int_diasTolerancia)
            m_datV_listadoFechas.Sort()
            For Each dat_fechaMatris As Date In m_datV_listadoFechas
                If dat_fechaMatris > fechaAtras And dat_fechaMatris < fechaAdelante Then
                    row("fecha") = dat_fechaMatris
                    Exit For
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Writes every projected row whose date lies within the contract's start and end, both
    ''' inclusive, as a usage-based visit carrying the projected meter value. Rows outside the
    ''' contract are dropped without any error. The detail and the contract are loaded with user id
    ''' -1.
    ''' </summary>
    Public Function f_str_insertarVisitasTemparios(ByVal p_int_idDetalleVisita As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idusuario As Integer) As String
        Dim obj_detalleContrato As New cnt_contratoDetalleVisita(p_int_idDetalleVisita, -1)
        Dim obj_contrato As New cnt_contrato(obj_detalleContrato.a_int_id_contrato, -1)
        Dim str_err As String = ""
        Dim obj_visita As cnt_visitaFija
        For Each row As DataRow In m_dtt_visitasHorometro.Rows

            If CDate(row("fecha")) >= obj_contrato.a_dat_fechaInicio_ff And CDate(row("fecha")) <= obj_contrato.a_dat_fechaFin_ff Then
                'Insertar los registros en la tabla cnt_visitaFija
                obj_visita = New cnt_visitaFija(p_int_idusuario)
                obj_visita.a_dat_fecha_ff = CDate(row("fecha"))
                obj_visita.a_int_id_contratoDetalleVisita = p_int_idDetalleVisita
                obj_visita.a_bol_esPorTrabajo = True
                obj_visita.a_int_id_contratoEquipo = row("idContratoEquipo")
                obj_visita.a_int_id_catalogo_tempario = row("idTempario")
                obj_visita.a_dbl_horometro = row("horometro")
                str_err &= obj_visita.f_strInsertar(p_uid, p_eid)

            End If
        Next
        Return str_err
    End Function


    ''' <summary>
    ''' Single-tempario overload. When p_int_contratoEquipo is given, the default view is narrowed
    ''' to that id; otherwise the view is unfiltered because the table was freshly loaded. ToTable
    ''' copies the view, so the filter decides which equipment get visits.
    ''' </summary>
    Private Function f_str_insertarVisitasPeriodicas(ByVal p_int_detalleVisita As Integer, ByVal p_int_idTempario As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, _
                                                              Optional ByVal p_int_contratoEquipo As Integer = 0) As String
        Dim str_err As String = ""
        If p_int_contratoEquipo > 0 Then
            m_dtt_contratoEquipo.DefaultView.RowStateFilter = DataViewRowState.CurrentRows
            m_dtt_contratoEquipo.DefaultView.RowFilter = "id='" & p_int_contratoEquipo.ToString & "'"
        End If

        For Each row As DataRow In m_dtt_contratoEquipo.DefaultView.ToTable().Rows

            Dim fechaAnterior As Date

            ' The first listed date is the reference for meter estimates. With an empty list
            ' fechaAnterior keeps the default Date, but the inner loop then runs no times.
            If m_datV_listadoFechas IsNot Nothing AndAlso m_datV_listadoFechas.Count > 0 Then
                fechaAnterior = CDate(m_datV_listadoFechas(0))
            End If
            For Each dat_Fecha As Date In m_datV_listadoFechas
                Dim obj_visita As New cnt_visitaFija(p_int_idUsuario)
                obj_visita.a_dat_fecha_ff = dat_Fecha
                ' The meter is estimated only for equipment that tracks one and has a current
                ' reading. The first date takes the current reading; each later date adds promedio
                ' times the days since the first date. A reading of 1000, an average of 8 and a
                ' date 14 days after the first give 1000 + 8 × 14 = 1112.
                If Not row("horometro").GetType().ToString = "System.DBNull" AndAlso CBool(row("manejahorometro")) Then
                    If dat_Fecha <> fechaAnterior Then 'Se calcula en visita inicial
                        obj_visita.a_dbl_horometro = CDbl(row("horometro")) + CDbl(row("promedio")) * _
                                                DateDiff(DateInterval.Day, fechaAnterior, dat_Fecha, _
                                                        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Else
                        obj_visita.a_dbl_horometro = CDbl(row("horometro"))
                    End If
                End If
                obj_visita.a_int_id_contratoDetalleVisita = p_int_detalleVisita
                obj_visita.a_bol_esPorTrabajo = False
                obj_visita.a_int_id_contratoEquipo = CInt(row("id"))
                obj_visita.a_int_id_catalogo_tempario = p_int_idTempario
                str_err &= obj_visita.f_strInsertar(p_uid, p_eid)
            Next
        Next

        Return str_err
    End Function

    ''' <summary>
    ''' Table overload: it covers every contract equipment of the detail, whatever contract
    ''' equipment the caller is regenerating, and for each tempario row matching the equipment's
    ''' id_equipo it inserts one visit per periodic date. Rows whose tempario id is not positive are
    ''' skipped, and the meter estimate follows the same rule as the single-tempario overload.
    ''' </summary>
    Private Function f_str_insertarVisitasPeriodicas(ByVal p_int_detalleVisita As Integer, ByRef p_dtt_temparios As DataTable, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer) As String
        Dim str_err As String = ""

        For Each row As DataRow In m_dtt_contratoEquipo.Rows
            Dim fechaAnterior As Date
            Dim drwTempario As DataRow


            If m_datV_listadoFechas IsNot Nothing AndAlso m_datV_listadoFechas.Count > 0 Then
                fechaAnterior = CDate(m_datV_listadoFechas(0))
            End If

            ' The id_equipo value is quoted in the Select expression; the DataTable expression
            ' engine converts the text to the column's type when comparing.
            Dim drw() As DataRow = p_dtt_temparios.Select("id_equipo = '" & row("id_equipo") & "'")

            For Each drwTempario In drw
                For Each dat_Fecha As Date In m_datV_listadoFechas
                    Dim obj_visita As New cnt_visitaFija(p_int_idUsuario)

                    obj_visita.a_dat_fecha_ff = dat_Fecha

                    If Not row("horometro").GetType().ToString = "System.DBNull" AndAlso CBool(row("manejahorometro")) Then
                        If dat_Fecha <> fechaAnterior Then
                            obj_visita.a_dbl_horometro = CDbl(row("horometro")) + CDbl(row("promedio")) * _
                                                    DateDiff(DateInterval.Day, fechaAnterior, dat_Fecha, _
                                                            FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        Else
                            obj_visita.a_dbl_horometro = CDbl(row("horometro"))
                        End If
                    End If
                    obj_visita.a_int_id_contratoDetalleVisita = p_int_detalleVisita
                    obj_visita.a_bol_esPorTrabajo = False
                    obj_visita.a_int_id_contratoEquipo = CInt(row("id"))
                    obj_visita.a_int_id_catalogo_tempario = CInt(drwTempario("id"))
                    If obj_visita.a_int_id_catalogo_tempario > 0 Then
                        str_err &= obj_visita.f_strInsertar(p_uid, p_eid)
                    End If
                Next
            Next
        Next

        Return str_err
    End Function

    ''' <summary>
    ''' Returns the id of the first tempario row for the equipment in the table's natural order, or
    ''' 0 when the equipment has none.
    ''' </summary>
    Private Function f_int_idTemparioDefecto(ByVal p_int_idEquipo As Integer, ByRef p_dtt_temparios As DataTable) As Integer
        Dim dtv_temparios As New DataView(p_dtt_temparios, "id_equipo=" & p_int_idEquipo, "", DataViewRowState.CurrentRows)
        If dtv_temparios.Count > 0 Then
            Return CInt(dtv_temparios(0)("id"))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Existing visits and their recorded moves are loaded only when a single contract equipment is
    ''' regenerated, so the dates those visits already hold are not generated again. For a whole
    ''' detail both tables stay Nothing and every weekly date is kept.
    ''' </summary>
    Private Sub s_generarSemanal(ByVal p_int_dia As Integer, ByVal p_dat_fechaFin As Date, ByVal p_int_periodo As Byte, ByVal p_int_contratoEquipo As Integer, ByVal p_str_eid As String, ByVal p_int_diaHabil As Integer)
        Dim dtt_corrimiento As DataTable
        Dim dtt_visitas As DataTable
        ' The available weekdays come from a general parameter and are handed to f_dat_fechaHabil,
        ' which may move each date to the previous or the next working day depending on
        ' p_int_diaHabil.
        Dim str_diasDisponibles As String = Aplicacion.f_str_parametroGeneral(enu_config.diasDisponibles.ToString, "con", p_str_eid)
        dtt_visitas = Nothing
        Dim str_visitas As String

        If p_int_contratoEquipo > 0 Then
            dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & p_int_contratoEquipo.ToString, "", "id,equ_equipo_id as 'id_equipo',[id_documento.ot],fecha_ff", p_str_eid)
        End If
        ' Builds an id_visitafija in(...) condition from the loaded visits; an empty result means
        ' there are no moves to look up.
        str_visitas = f_str_visitas(dtt_visitas)
        dtt_corrimiento = Nothing
        If str_visitas <> "" Then
            dtt_corrimiento = cnt_corrimientoVisitaFija.f_dttcnt_corrimientoVisitaFijas(str_visitas, "", "id,id_visitaFija,fechaOriginal_ff", p_str_eid)
        End If

        'Ubica el primer dia de la semana indicado
        For int_dia As Integer = 1 To 7
            If m_dat_fecha.DayOfWeek = p_int_dia Then
                Exit For
            End If
            m_dat_fecha = m_dat_fecha.AddDays(1)
        Next

        ' Dates step from the uncorrected weekday by 7 × p_int_periodo days up to the contract
        ' end, inclusive. Only the stored entry is moved to a working day, so corrections never
        ' accumulate. A period of 2 gives a visit every other week; the period must be positive
        ' for the cursor to advance.
        Do While m_dat_fecha <= p_dat_fechaFin
            If Not f_bol_fechaOtasignada(m_dat_fecha, dtt_corrimiento, dtt_visitas) Then
                m_datV_listadoFechas.Add(f_dat_fechaHabil(m_dat_fecha, p_int_diaHabil, str_diasDisponibles))
            End If
            m_dat_fecha = m_dat_fecha.AddDays(7 * p_int_periodo)
        Loop
    End Sub

    ''' <summary>
    ''' Two views over the same table with the same sort (longest hour period first, then longest
    ''' day period) are needed because the projection code rewrites the row filter of the second
    ''' view while the first is being walked by index.
    ''' </summary>
    Private Function f_str_generarTemparios(ByVal p_contrato As cnt_contrato, ByVal p_dtt_idsTemparios As DataTable, ByVal p_str_eidTempario As String, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer) As String
        Dim dtv_temparios As DataView
        Dim dtv_tempariosFin As DataView
        Dim dtv_contratoEquipo As DataView

        If p_dtt_idsTemparios.Rows.Count > 0 Then
            dtv_temparios = New DataView(p_dtt_idsTemparios, "", "periodoHoras DESC,periodoDias DESC", DataViewRowState.CurrentRows)
            dtv_tempariosFin = New DataView(p_dtt_idsTemparios, "", "periodoHoras DESC,periodoDias DESC", DataViewRowState.CurrentRows)
            ' Normal generation projects every contract equipment of the detail. Renewal projects
            ' only the equipment of the first tempario row, which fits the one-equipment table
            ' built by f_dtt_tempariosDeVisitas. An empty tempario table projects nothing.
            If Not m_bol_renovar Then
                For Each drw_contratoEquipo As DataRow In m_dtt_contratoEquipo.Rows
                    s_proyectarTemparios(drw_contratoEquipo, dtv_temparios, dtv_tempariosFin, p_contrato)
                Next
            Else
                dtv_contratoEquipo = New DataView(m_dtt_contratoEquipo, "id_equipo = " & dtv_temparios(0)("id_equipo"), "", DataViewRowState.CurrentRows)
                s_proyectarTemparios(dtv_contratoEquipo.ToTable().Rows(0), dtv_temparios, dtv_tempariosFin, p_contrato)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Equipment with a meter is projected only when its average is positive, because hour periods
    ''' are turned into days by dividing by it. Temparios with both a day and an hour period go
    ''' first, then those with one of them; since s_agregaVisita keeps one visit per tempario per
    ''' day, earlier projections take shared days. Equipment without a meter projects all its
    ''' temparios by days.
    ''' </summary>
    Private Sub s_proyectarTemparios(ByVal p_dtr_ce As DataRow, ByVal p_dtv_temparios As DataView, ByVal p_dtv_tempariosFin As DataView, ByVal p_obj_contrato As cnt_contrato)
        If CBool(p_dtr_ce("manejaHorometro")) Then
            If CDbl(p_dtr_ce("promedio")) > 0 Then
                'Primero los temparios por dias y horas, luego los que solo tienen uno de los dos periodos
                p_dtv_temparios.RowFilter = "periodoDias>0 and periodoHoras>0 and id_equipo=" & p_dtr_ce("id_equipo")
                For int_i As Integer = 0 To p_dtv_temparios.Count - 1
                    Me.s_proyectarTempario(p_dtv_temparios(int_i), p_dtr_ce, p_obj_contrato.a_dat_fechaFin_ff, p_dtv_tempariosFin)
                Next
                p_dtv_temparios.RowFilter = "(periodoHoras=0 or periodoDias=0) and id_equipo=" & p_dtr_ce("id_equipo")
                For int_i As Integer = 0 To p_dtv_temparios.Count - 1
                    Me.s_proyectarTempario(p_dtv_temparios(int_i), p_dtr_ce, p_obj_contrato.a_dat_fechaFin_ff, p_dtv_tempariosFin)
                Next
            End If
        Else
            p_dtv_temparios.RowFilter = " id_equipo=" & p_dtr_ce("id_equipo")
            For int_i As Integer = 0 To p_dtv_temparios.Count - 1
                Me.s_proyectarTempario(p_dtv_temparios(int_i), p_dtr_ce, p_obj_contrato.a_dat_fechaFin_ff, p_dtv_tempariosFin)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unpacks the tempario view row and the contract-equipment row into the typed overload.
    ''' incluirMenores becomes the flag that adds visits for divisor temparios and reuses days
    ''' already projected.
    ''' </summary>
    Private Sub s_proyectarTempario(ByRef p_dtv_infoTempario As DataRowView, ByRef p_dtr_infoContratoEquipo As DataRow, ByVal p_dat_fechaFin As Date, ByRef p_dtv_tempariosTodos As DataView)
        s_proyectarTempario(CInt(p_dtv_infoTempario("id_equipo")), CInt(p_dtv_infoTempario("periodoHoras")), CDbl(p_dtv_infoTempario("periodoDias")), CDbl(p_dtr_infoContratoEquipo("promedio")), _
                            p_dat_fechaFin, CDbl(p_dtr_infoContratoEquipo("horometro")), CInt(p_dtv_infoTempario("id")), CType(p_dtv_infoTempario("modoAjuste"), enu_modoAjuste), _
                            CBool(p_dtr_infoContratoEquipo("manejaHorometro")), CBool(p_dtv_infoTempario("esCiclico")), CInt(p_dtr_infoContratoEquipo("id")), _
                            CBool(p_dtv_infoTempario("incluirMenores")), p_dtv_tempariosTodos)
    End Sub

    Private Sub s_proyectarTempario(ByVal p_int_idEquipo As Integer, ByVal p_dbl_periodoHoras As Double, ByVal p_dbl_periodoDias As Double, ByVal p_dbl_promedio As Double, ByVal p_dat_fechaFin As Date, _
                                    ByVal p_dbl_horometro As Double, ByVal p_int_idTempario As Integer, ByVal p_enu_modoAjuste As enu_modoAjuste, ByVal p_bln_manejaHorometro As Boolean, _
                                    ByVal p_bln_esCiclico As Boolean, ByVal p_idcontratoEquipo As Integer, ByVal p_bln_sombreado As Boolean, ByVal p_dtv_temparios As DataView)
        Dim dbl_horometro As Double
        Dim obj_contratoEquipo As cnt_contratoEquipo
        Dim dat_fecha As Date
        Dim dat_fechaInicio As Date
        Dim dat_fechaAnterior As Date
        Dim dbl_periodo As Double
        Dim intV_divisores() As Integer
        Dim str_periodoTomado As String
        Dim bln_continuar As Boolean
        Dim dat_ultimo As Date
        Dim dtv_visita As DataView
        Dim bln_continuarDias As Boolean
        Dim dtt_programacion As DataTable
        Dim dtv_visitas As DataView
        Dim dat_referencia As Date
        Dim dat_limite As Date

        ' Temparios with neither period set are ignored. Both start dates become the equipment's
        ' last meter reading date when it tracks a meter, otherwise the cursor m_dat_fecha; IIf
        ' evaluates both arguments, so the reading lookup runs for every equipment and only its
        ' result is chosen.
        If p_dbl_periodoDias <> 0 Or p_dbl_periodoHoras <> 0 Then
            obj_contratoEquipo = New cnt_contratoEquipo(p_idcontratoEquipo, -1)
            dat_fecha = CDate(IIf(p_bln_manejaHorometro, Equipo.f_dat_fechaUltimaLectura(obj_contratoEquipo.a_int_id_equipo, obj_contratoEquipo.f_str_getEid()), m_dat_fecha))
            dat_fechaInicio = CDate(IIf(p_bln_manejaHorometro, Equipo.f_dat_fechaUltimaLectura(obj_contratoEquipo.a_int_id_equipo, obj_contratoEquipo.f_str_getEid()), m_dat_fecha))
            ' Outside renewal and when not updating visits, a tempario whose day period exceeds
            ' its hour period starts from the contract equipment's own date instead.
            If Not m_bol_renovar AndAlso (p_dbl_periodoDias > p_dbl_periodoHoras And Not m_bol_actualizarVisitas) Then
                dat_fechaInicio = obj_contratoEquipo.a_dat_fecha_ff
            End If

            ' Narrows the shared view to this tempario so its ultimo value can be read.
            ' f_dbl_calculaPeriodo then picks the shorter of the two periods, expressed in days,
            ' and reports which one it took.
            p_dtv_temparios.RowFilter = "id_equipo = " & p_int_idEquipo & " and id=" & p_int_idTempario
            str_periodoTomado = ""
            dbl_periodo = f_dbl_calculaPeriodo(p_bln_manejaHorometro, p_dbl_periodoDias, p_dbl_periodoHoras, p_dbl_promedio, str_periodoTomado)
            dat_fechaAnterior = dat_fecha

            ' Hour-driven branch, reached only for equipment with a meter.
            ' s_fechaYhorometroInicial sets the first visit to the date the next meter threshold
            ' is expected, counted from the start date, and returns that threshold in
            ' dbl_horometro.
            If str_periodoTomado.ToLower().Contains("hora") Then
                If p_dtv_temparios.ToTable().Rows.Count > 0 Then
                    If p_dtv_temparios.ToTable().Rows(0)("ultimo").ToString() <> "" Then
                        If CDate(p_dtv_temparios.ToTable().Rows(0)("ultimo")) > #1/1/1900# Then
                            dat_ultimo = CDate(p_dtv_temparios.ToTable().Rows(0)("ultimo"))
                            dat_fecha = dat_ultimo.AddDays(-dbl_periodo)
                        End If
                    End If
                End If
                dat_fechaAnterior = dat_fecha
                ' Divisor temparios are collected only when incluirMenores is set; otherwise
                ' Nothing is passed and only this tempario receives visits.
                If p_bln_sombreado Then
                    intV_divisores = f_intV_tempariosDivisores(p_dtv_temparios, p_int_idTempario, str_periodoTomado, "")
                Else
                    intV_divisores = Nothing
                End If
                dat_fecha = dat_fechaInicio
                s_fechaYhorometroInicial(dbl_horometro, dat_fecha, p_enu_modoAjuste, CInt(p_dbl_periodoHoras), p_dbl_horometro, p_int_idTempario, obj_contratoEquipo.a_int_id_equipo, p_dbl_promedio, intV_divisores)
                dat_fechaAnterior = dat_fecha
                ' With incluirMenores set, if a visit for this tempario and equipment was already
                ' projected on that day (for example, added earlier as a divisor of a larger
                ' tempario), its stored date is reused.
                If p_bln_sombreado Then
                    dtv_visita = New DataView(m_dtt_visitasHorometro, "fecha>='" & Convert.ToString(Format(dat_fecha.Date, "Short Date")) & "' and fecha<'" & Convert.ToString(Format(dat_fecha.Date.AddDays(1), "Short Date")) & _
                                              "' and idTempario=" & p_int_idTempario & " and idContratoEquipo=" & p_idcontratoEquipo, "", DataViewRowState.CurrentRows)
                    If dtv_visita.Count > 0 Then
                        dat_fecha = CDate(dtv_visita(0)("fecha"))
                    End If
                End If

                ' Each pass adds one visit and steps by the chosen period in days; after the first
                ' pass the meter grows by promedio × period, so an average of 10 with a 25-day
                ' period adds 250 hours per visit. A non-cyclic tempario stops after one pass, and
                ' a visit is added only when it is not before the contract equipment's start date.
                bln_continuar = True
                Do While dat_fecha <= p_dat_fechaFin And bln_continuar
                    If dat_fecha >= dat_fechaAnterior Then
                        If dat_fecha >= dat_fechaInicio Then
                            If dat_fecha <> dat_fechaAnterior Then
                                dbl_horometro += p_dbl_promedio * dbl_periodo
                            End If
                            If obj_contratoEquipo.a_dat_fecha_ff <= dat_fecha Then
                                s_agregaVisita(p_int_idTempario, dat_fecha, dbl_horometro, p_idcontratoEquipo, intV_divisores, p_bln_sombreado)
                            End If
                        End If
                    End If
                    dat_fechaAnterior = dat_fecha
                    dat_fecha = dat_fecha.AddDays(dbl_periodo)
                    bln_continuar = p_bln_esCiclico
                Loop
            Else
                ' Day-driven branch: a valid ultimo value (later than the literal cutoff date)
                ' becomes the base date, and divisors are always collected here, using the
                ' periodoDias column.
                If p_dtv_temparios.ToTable().Rows.Count > 0 Then
                    If p_dtv_temparios.ToTable().Rows(0)("ultimo").ToString() <> "" Then
                        If CDate(p_dtv_temparios.ToTable().Rows(0)("ultimo")) > #1/1/1900# Then
                            dat_fecha = CDate(p_dtv_temparios.ToTable().Rows(0)("ultimo"))
                        End If
                    End If
                End If
                dat_fechaAnterior = dat_fecha
                intV_divisores = f_intV_tempariosDivisores(p_dtv_temparios, p_int_idTempario, str_periodoTomado, "")
                ' The reference for the first visit is the earliest visit already projected for
                ' this tempario and equipment; without one, the most recent programming linked to
                ' them; otherwise the base date. The first visit falls periodoDias after that
                ' reference.
                dat_referencia = dat_fecha
                dtv_visitas = New DataView(m_dtt_visitasHorometro, "idTempario=" & p_int_idTempario & " and idContratoEquipo=" & p_idcontratoEquipo, "fecha", DataViewRowState.CurrentRows)
                ' Matches programming rows whose eid starts with the contract equipment's eid
                ' (single quotes doubled), that have a technical report, and whose OT is among
                ' this equipment and tempario's visits. OT 0 is turned into NULL, so visits
                ' without an OT never match.
                dtt_programacion = tablas.f_dtt_ejecutarcomando("select top 1 id,desde_fh from view_ort_programacion where eid like '" & obj_contratoEquipo.f_str_getEid().Replace("'", "''") & _
                                                               "%' and id_reporteTecnico>0 and id_tipoProgramacion=6" & _
                                                               " and [id_documento.ot] in (select case when [id_documento.ot] = 0 then null else [id_documento.ot] end from view_cnt_visitafija where id_contratoEquipo=" & _
                                                               obj_contratoEquipo.a_int_id & " and [id_catalogo.tempario]=" & p_int_idTempario & ") order by desde_fh desc")
                If dtv_visitas.Count = 0 Then
                    If dtt_programacion.Rows.Count > 0 Then
                        dat_referencia = CDate(dtt_programacion.Rows(0)("desde_fh"))
                    End If
                Else
                    dat_referencia = CDate(dtv_visitas(0)("fecha"))
                End If
                dat_fecha = dat_referencia.AddDays(p_dbl_periodoDias)

                ' Same loop shape as the hour branch, stepping by the chosen period. The meter
                ' value in this branch starts at zero and grows by promedio × period on each pass
                ' after the first.
                bln_continuarDias = True
                Do While dat_fecha <= p_dat_fechaFin And bln_continuarDias
                    If dat_fecha >= dat_fechaAnterior Then
                        If dat_fecha >= dat_fechaInicio Then
                            If dat_fecha <> dat_fechaAnterior Then
                                dbl_horometro += p_dbl_promedio * dbl_periodo
                            End If
                            If obj_contratoEquipo.a_dat_fecha_ff <= dat_fecha Then
                                s_agregaVisita(p_int_idTempario, dat_fecha, dbl_horometro, p_idcontratoEquipo, intV_divisores, p_bln_sombreado)
                            End If
                        End If
                    End If
                    dat_fechaAnterior = dat_fecha
                    dat_fecha = dat_fecha.AddDays(dbl_periodo)
                    bln_continuarDias = p_bln_esCiclico
                Loop

                'Completa las visitas previas a la primera visita proyectada
                dat_referencia = dat_fecha
                dtv_visitas = New DataView(m_dtt_visitasHorometro, "idTempario=" & p_int_idTempario & " and idContratoEquipo=" & p_idcontratoEquipo, "fecha", DataViewRowState.CurrentRows)
                If dtv_visitas.Count > 0 Then
                    dat_limite = CDate(dtv_visitas(0)("fecha"))
                    If dtt_programacion.Rows.Count > 0 Then
                        dat_referencia = CDate(dtt_programacion.Rows(0)("desde_fh"))
                    Else
                        dat_referencia = obj_contratoEquipo.a_dat_fecha_ff
                        p_dtv_temparios.RowFilter = "id_equipo = " & p_int_idEquipo & " and id=" & p_int_idTempario
                        If p_dtv_temparios.ToTable().Rows.Count > 0 Then
                            If p_dtv_temparios.ToTable().Rows(0)("ultimo").ToString() <> "" Then
                                If CDate(p_dtv_temparios.ToTable().Rows(0)("ultimo")) > #1/1/1900# Then
                                    dat_referencia = CDate(p_dtv_temparios.ToTable().Rows(0)("ultimo"))
                                End If
                            End If
                        End If
                    End If
                    dat_fecha = dat_referencia.AddDays(p_dbl_periodoDias)

                    bln_continuarDias = True
                    ' The limit is exclusive, so the earliest projected visit is not added twice.
                    ' As before, non-cyclic temparios add at most one visit, and dates before the
                    ' start or before the contract equipment's date are skipped.
                    Do While dat_fecha < dat_limite And bln_continuarDias
                        If dat_fecha >= dat_fechaInicio Then
                            If dat_fecha <> dat_fechaAnterior Then
                                dbl_horometro += p_dbl_promedio * dbl_periodo
                            End If
                            If obj_contratoEquipo.a_dat_fecha_ff <= dat_fecha Then
                                s_agregaVisita(p_int_idTempario, dat_fecha, dbl_horometro, p_idcontratoEquipo, intV_divisores, p_bln_sombreado)
                            End If
                        End If
                        dat_fechaAnterior = dat_fecha
                        dat_fecha = dat_fecha.AddDays(dbl_periodo)
                        bln_continuarDias = p_bln_esCiclico
                    Loop
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The next date is periodoDias after the earliest projected visit of this tempario (for any
    ''' equipment in the working table), else after the last programming linked to this contract
    ''' equipment and tempario, else after the incoming date. The meter is replaced only when the
    ''' given current value is above -1.
    ''' </summary>
    Private Sub s_fechaYhorometroInicialDias(ByRef p_dat_fecha As Date, ByRef p_dbl_horometro As Double, ByVal p_contratoEquipo As cnt_contratoEquipo, ByVal p_int_idTempario As Integer, ByVal p_dbl_periodoDias As Double, ByVal p_dbl_horometroActual As Double, ByVal p_dbl_promedio As Double)
        Dim dtv_visitas As DataView
        Dim dat_referencia As Date = p_dat_fecha
        dtv_visitas = New DataView(m_dtt_visitasHorometro, "idTempario=" & p_int_idTempario, "fecha", DataViewRowState.CurrentRows)
        Dim dtt_programacion As DataTable

        If dtv_visitas.Count = 0 Then
            dtt_programacion = tablas.f_dtt_ejecutarcomando("select top 1 id,desde_fh from view_ort_programacion where eid like '" & p_contratoEquipo.f_str_getEid().Replace("'", "''") & _
                                                           "%' and id_reporteTecnico>0 and id_tipoProgramacion=6" & _
                                                           " and [id_documento.ot] in (select case when [id_documento.ot] = 0 then null else [id_documento.ot] end from view_cnt_visitafija where id_contratoEquipo=" & _
                                                           p_contratoEquipo.a_int_id & " and [id_catalogo.tempario]=" & p_int_idTempario & ") order by desde_fh desc")
            If dtt_programacion.Rows.Count > 0 Then
                dat_referencia = CDate(dtt_programacion.Rows(0)("desde_fh"))
            End If
        Else
            dat_referencia = CDate(dtv_visitas(0)("fecha"))
        End If

        p_dat_fecha = dat_referencia.AddDays(p_dbl_periodoDias)
        If p_dbl_horometroActual > -1 Then
            p_dbl_horometro = p_dbl_horometroActual
        End If
    End Sub

    ''' <summary>
    ''' The target meter value depends on the adjustment mode: horometroTempario adds the period to
    ''' a reference meter from past maintenance, cicloTempario uses the cycle-based value and falls
    ''' back to this tempario's last application plus the period, and any other mode uses the period
    ''' alone. A reference that is not positive adds nothing.
    ''' </summary>
    Private Sub s_fechaYhorometroInicial(ByRef p_dbl_horometro As Double, ByRef p_dat_fecha As Date, ByVal p_enu_modoAjuste As enu_modoAjuste, ByVal p_int_periodoHoras As Integer, ByVal p_dbl_horometroActual As Double, _
                                         ByVal p_int_idTempario As Integer, ByVal p_int_idEquipo As Integer, ByVal p_dbl_promedio As Double, ByRef p_intV_tempariosDividores() As Integer)
        Dim dbl_referencia As Double
        Dim dbl_ciclo As Double
        Dim dbl_ultimo As Double

        If p_enu_modoAjuste = enu_modoAjuste.horometroTempario Then
            dbl_referencia = f_dbl_horometroReferenciaMantenimiento(p_int_periodoHoras, p_int_idEquipo)
            p_dbl_horometro = p_int_periodoHoras + IIf(dbl_referencia > 0, dbl_referencia, 0)
        ElseIf p_enu_modoAjuste = enu_modoAjuste.cicloTempario Then
            dbl_ciclo = f_dbl_calcularHorometroSegunCiclo(p_int_idTempario, p_int_idEquipo, p_intV_tempariosDividores, p_int_periodoHoras)
            If dbl_ciclo > 0 Then
                p_dbl_horometro = dbl_ciclo
            Else
                dbl_ultimo = f_dbl_horometroUltimoMantenimiento(p_int_idTempario, p_int_idEquipo)
                p_dbl_horometro = p_int_periodoHoras + IIf(dbl_ultimo > 0, dbl_ultimo, 0)
            End If
        Else
            p_dbl_horometro = p_int_periodoHoras
        End If

        ' Raises the target by whole periods until it is not below the current meter: a 250-hour
        ' period, a target of 1250 and a current meter of 1400 give 1500.
        Do While p_dbl_horometroActual > p_dbl_horometro
            p_dbl_horometro = p_dbl_horometro + p_int_periodoHoras
        Loop

        ' The date then moves forward by the missing hours divided by the daily average: (1500 −
        ' 1400) / 10 = 10 days. Within this class this is reached only from the hour-driven
        ' projection, which requires a positive average.
        p_dat_fecha = p_dat_fecha.AddDays((p_dbl_horometro - p_dbl_horometroActual) / p_dbl_promedio)
    End Sub

    ''' <summary>
    ''' Returns -1 unless divisor temparios are given and both the divisors and this tempario appear
    ''' in the equipment's application history; the caller then falls back to the last-maintenance
    ''' rule.
    ''' </summary>
    Private Function f_dbl_calcularHorometroSegunCiclo(ByVal p_int_idTempario As Integer, ByVal p_int_idEquipo As Integer, ByRef p_intV_tempariosDividores() As Integer, ByVal p_int_periodoHoras As Integer) As Double
        Dim str_temparios As String = ""
        Dim dbl_horometro As Double = -1
        Dim dtt_aplicacion As DataTable
        Dim dtv_aplicacion As DataView
        Dim dat_fechaMenor As Date
        Dim dbl_horometroMenor As Double
        Dim int_temparioMenor As Integer
        Dim dbl_periodoMenor As Double
        Dim dat_fechaTempario As Date
        Dim dbl_horometroTempario As Double
        Dim int_horas As Integer
        Dim int_aplicaciones As Integer

        If p_intV_tempariosDividores IsNot Nothing Then
            For Each int_tempario As Integer In p_intV_tempariosDividores
                str_temparios = str_temparios & int_tempario & ","
            Next
        End If

        If str_temparios <> "" Then
            str_temparios = str_temparios.Substring(0, str_temparios.Length - 1)
            dtt_aplicacion = equ_equipo.f_dtt_datosAplicacionTempario(p_int_idEquipo)
            dtv_aplicacion = New DataView(dtt_aplicacion)
            dtv_aplicacion.RowFilter = "[id_catalogo.tempario] in(" & str_temparios & ")"
            If dtv_aplicacion.Count > 0 Then
                ' Starts from the last application row and walks backwards, keeping the row with a
                ' smaller hour period whose date is not older than the current pick; the result is
                ' the shortest-period divisor applied most recently.
                int_temparioMenor = CInt(dtv_aplicacion(dtv_aplicacion.Count - 1)("id_catalogo.tempario"))
                dbl_horometroMenor = CDbl(dtv_aplicacion(dtv_aplicacion.Count - 1)("horometro"))
                dbl_periodoMenor = CDbl(dtv_aplicacion(dtv_aplicacion.Count - 1)("periodoHoras"))
                dat_fechaMenor = CDate(dtv_aplicacion(dtv_aplicacion.Count - 1)("fecha_ff"))
                For int_i As Integer = dtv_aplicacion.Count - 1 To 0 Step -1
                    If dtv_aplicacion(int_i)("fecha_ff") >= dat_fechaMenor And dtv_aplicacion(int_i)("periodohoras") < dbl_periodoMenor Then
                        int_temparioMenor = CInt(dtv_aplicacion(int_i)("id_catalogo.tempario"))
                        dbl_horometroMenor = CDbl(dtv_aplicacion(int_i)("horometro"))
                        dbl_periodoMenor = CDbl(dtv_aplicacion(int_i)("periodoHoras"))
                        dat_fechaMenor = CDate(dtv_aplicacion(int_i)("fecha_ff"))
                    End If
                Next

                ' The result is that divisor's meter plus the part of this tempario's period not
                ' yet covered by divisor applications since this tempario's own last one. For a
                ' 1000-hour tempario, with a 250-hour divisor applied twice since then and last
                ' read at 4500, it returns 4500 + (1000 − 2 × 250) = 5000.
                dtv_aplicacion.RowFilter = "[id_catalogo.tempario] =" & p_int_idTempario
                If dtv_aplicacion.Count > 0 Then
                    dbl_horometroTempario = CDbl(dtv_aplicacion(dtv_aplicacion.Count - 1)("horometro"))
                    dat_fechaTempario = CDate(dtv_aplicacion(dtv_aplicacion.Count - 1)("fecha_ff"))
                    int_aplicaciones = 0
                    dtv_aplicacion.RowFilter = "[id_catalogo.tempario]=" & int_temparioMenor
                    For int_j As Integer = 0 To dtv_aplicacion.Count - 1
                        If CDate(dtv_aplicacion(int_j)("fecha_ff")) > dat_fechaTempario Then
                            int_aplicaciones += 1
                        End If
                    Next
                    int_horas = CInt(p_int_periodoHoras - int_aplicaciones * dbl_periodoMenor)
                    Return dbl_horometroMenor + int_horas
                End If
            End If
        End If
        Return dbl_horometro
    End Function

    ''' <summary>
    ''' Shared entry point that creates a throwaway instance so the private calculation can be used
    ''' without any generation state.
    ''' </summary>
    Public Shared Function f_dbl_calcularPeriodo(ByVal p_bln_manejaHorometro As Boolean, ByVal p_dbl_periodoDias As Double, ByVal p_dbl_periodoHoras As Double, ByVal p_dbl_promedio As Double, ByRef p_str_periodoTomado As String) As Double
        Return (New Contrato()).f_dbl_calculaPeriodo(p_bln_manejaHorometro, p_dbl_periodoDias, p_dbl_periodoHoras, p_dbl_promedio, p_str_periodoTomado)
    End Function

    ''' <summary>
    ''' Returns the period in days. For a meter equipment with both periods the shorter wins: 30
    ''' days against 250 hours at 10 hours a day (25 days) gives 25 and periodohoras. With one
    ''' period that one is used; with none the result is 0 and the name is unchanged. Without a
    ''' meter the day period is always used. Callers lower-case the name, since its casing differs
    ''' between paths.
    ''' </summary>
    Private Function f_dbl_calculaPeriodo(ByVal p_bln_manejaHorometro As Boolean, ByVal p_dbl_periodoDias As Double, ByVal p_dbl_periodoHoras As Double, ByVal p_dbl_promedio As Double, ByRef p_str_periodoTomado As String) As Double
        Dim dbl_periodo As Double
        If p_bln_manejaHorometro Then
            If p_dbl_periodoDias > 0 And p_dbl_periodoHoras > 0 Then
                If p_dbl_periodoDias < p_dbl_periodoHoras / p_dbl_promedio Then
                    dbl_periodo = p_dbl_periodoDias
                    p_str_periodoTomado = "periodoDias"
                Else
                    dbl_periodo = p_dbl_periodoHoras / p_dbl_promedio
                    p_str_periodoTomado = "periodohoras"
                End If
            ElseIf p_dbl_periodoHoras > 0 Then
                dbl_periodo = p_dbl_periodoHoras / p_dbl_promedio
                p_str_periodoTomado = "periodoHoras"
            ElseIf p_dbl_periodoDias > 0 Then
                dbl_periodo = p_dbl_periodoDias
                p_str_periodoTomado = "periodoDias"
            End If
        Else
            dbl_periodo = p_dbl_periodoDias
            p_str_periodoTomado = "periodoDias"
        End If
        Return dbl_periodo
    End Function

    ''' <summary>
    ''' Duplicates are detected per calendar day through a Short Date text filter. When this
    ''' tempario already has a visit that day for the equipment nothing is added, not even for
    ''' divisors; otherwise the visit is added and each divisor tempario gets a copy with the same
    ''' date and meter unless it already has one that day.
    ''' </summary>
    Private Sub s_agregaVisita(ByVal p_int_idTempario As Integer, ByVal p_dat_fecha As Date, ByVal p_dbl_horometro As Double, ByVal p_int_idContratoEquipo As Integer, ByVal p_intV_idTempariosDivisores() As Integer, ByVal p_bln_sombreado As Boolean)
        Dim drw_visita As DataRow
        Dim dtv_visitas As DataView

        dtv_visitas = New DataView(m_dtt_visitasHorometro, "fecha>='" & Convert.ToString(Format(p_dat_fecha.Date, "Short Date")) & "' and fecha<'" & Convert.ToString(Format(p_dat_fecha.Date.AddDays(1), "Short Date")) & _
                                   "' and idTempario=" & p_int_idTempario & " and idContratoEquipo=" & p_int_idContratoEquipo, "", DataViewRowState.CurrentRows)
        If dtv_visitas.Count = 0 Then
            drw_visita = m_dtt_visitasHorometro.NewRow()
            drw_visita("fecha") = p_dat_fecha
            drw_visita("horometro") = p_dbl_horometro
            drw_visita("idTempario") = p_int_idTempario
            drw_visita("idContratoEquipo") = p_int_idContratoEquipo
            m_dtt_visitasHorometro.Rows.Add(drw_visita)

            'Agrega la misma visita para los temparios divisores
            If p_intV_idTempariosDivisores IsNot Nothing Then
                For Each int_idTempario As Integer In p_intV_idTempariosDivisores
                    If int_idTempario <> p_int_idTempario Then
                        dtv_visitas.RowFilter = "fecha>='" & Convert.ToString(Format(p_dat_fecha.Date, "Short Date")) & "' and fecha<'" & Convert.ToString(Format(p_dat_fecha.Date.AddDays(1), "Short Date")) & _
                                                "' and idTempario=" & int_idTempario & " and idContratoEquipo=" & p_int_idContratoEquipo
                        If dtv_visitas.Count = 0 Then
                            drw_visita = m_dtt_visitasHorometro.NewRow()
                            drw_visita("fecha") = p_dat_fecha
                            drw_visita("horometro") = p_dbl_horometro
                            drw_visita("idTempario") = int_idTempario
                            drw_visita("idContratoEquipo") = p_int_idContratoEquipo
                            m_dtt_visitasHorometro.Rows.Add(drw_visita)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds cyclic temparios whose value in the given period column divides the reference
    ''' tempario's period exactly. The filter is replaced, so candidates are all cyclic rows of the
    ''' view's table, the reference included: a 500-hour reference keeps 250 and 100 but not 150. An
    ''' unknown reference gives an empty array, and the view's filter is left changed.
    ''' </summary>
    Private Function f_intV_tempariosDivisores(ByVal p_dtv_temparios As DataView, ByVal p_id_temparioMayor As Integer, ByVal p_str_campoDividir As String, ByVal p_str_tempariosOT As String) As Integer()
        Dim arr_temparios As New ArrayList
        p_dtv_temparios.RowFilter = "id=" & p_id_temparioMayor
        Dim dbl_periodoMayor As Double

        If p_dtv_temparios.Count > 0 Then
            dbl_periodoMayor = CDbl(p_dtv_temparios(0)(p_str_campoDividir))
            p_dtv_temparios.RowFilter = "esciclico='1'" & p_str_tempariosOT
            For int_i As Integer = 0 To p_dtv_temparios.Count - 1
                If dbl_periodoMayor Mod CDbl(p_dtv_temparios(int_i)(p_str_campoDividir)) = 0 Then
                    arr_temparios.Add(p_dtv_temparios(int_i)("id"))
                End If
            Next
        End If
        Return CType(arr_temparios.ToArray(GetType(Integer)), Integer())
    End Function

    ''' <summary>
    ''' Same search on periodoDias, but it keeps cyclic temparios whose period divides or is divided
    ''' by the current one: for 60 days both 30 and 120 qualify while 45 does not.
    ''' </summary>
    Private Function f_intV_tempariosMultiplos(ByVal p_dtv_temparios As DataView, ByVal p_id_temparioActual As Integer) As Integer()
        Dim arr_temparios As New ArrayList
        p_dtv_temparios.RowFilter = "id=" & p_id_temparioActual
        Dim dbl_periodoActual As Double

        If p_dtv_temparios.Count > 0 Then
            dbl_periodoActual = CDbl(p_dtv_temparios(0)("periodoDias"))
            p_dtv_temparios.RowFilter = "esciclico='1'"
            For int_i As Integer = 0 To p_dtv_temparios.Count - 1
                If dbl_periodoActual Mod CDbl(p_dtv_temparios(int_i)("periodoDias")) = 0 Or CDbl(p_dtv_temparios(int_i)("periodoDias")) Mod dbl_periodoActual = 0 Then
                    arr_temparios.Add(p_dtv_temparios(int_i)("id"))
                End If
            Next
        End If
        Return CType(arr_temparios.ToArray(GetType(Integer)), Integer())
    End Function

    ''' <summary>
    ''' Meter value at the most recent application of this tempario on the equipment, or -1 when it
    ''' was never applied.
    ''' </summary>
    Private Function f_dbl_horometroUltimoMantenimiento(ByVal p_int_idTempario As Integer, ByVal p_int_idEquipo As Integer) As Double
        Dim dtt_aplicacion As DataTable = equ_equipo.f_dtt_datosAplicacionTempario(p_int_idEquipo)
        Dim dtv_aplicacion As New DataView(dtt_aplicacion, "[id_catalogo.tempario]=" & p_int_idTempario, "fecha_ff desc", DataViewRowState.CurrentRows)
        If dtv_aplicacion.Count > 0 Then
            Return CDbl(dtv_aplicacion(0)("horometro"))
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' If the latest application (newest date, longest period first on ties) has the requested
    ''' period, its meter is the reference. Returns -1 when the equipment has no applications at
    ''' all.
    ''' </summary>
    Private Function f_dbl_horometroReferenciaMantenimiento(ByVal p_int_Periodo As Integer, ByVal p_int_idEquipo As Integer) As Double
        Dim dtt_aplicacion As DataTable = equ_equipo.f_dtt_datosAplicacionTempario(p_int_idEquipo)
        Dim dtv_aplicacion As New DataView(dtt_aplicacion, "", "fecha_ff desc,periodoHoras desc", DataViewRowState.CurrentRows)

        If dtv_aplicacion.Count > 0 Then
            Dim dat_fecha As Date
            Dim int_horasDescontar As Integer
            Dim int_periodoMenor As Integer
            Dim int_horasDescontarMinimo As Integer
            Dim int_periodoMinimo As Integer

            If p_int_Periodo = CDbl(dtv_aplicacion(0)("periodoHoras")) Then
                Return CDbl(dtv_aplicacion(0)("horometro"))
            Else
                ' Otherwise, if the requested period was applied before, applications after its
                ' latest one are examined and the smallest period among them is taken; the count
                ' then uses a filter on that period alone, and count × period is subtracted from
                ' the latest meter. Three 250-hour applications and a latest reading of 2200 give
                ' 2200 − 750 = 1450.
                dtv_aplicacion.RowFilter = "periodoHoras=" & p_int_Periodo
                If dtv_aplicacion.Count > 0 Then
                    dat_fecha = CDate(dtv_aplicacion(0)("fecha_ff"))
                    dtv_aplicacion.RowFilter = "fecha_ff>#" & Convert.ToString(Format(dat_fecha, "MM/dd/yyyy HH:mm")) & "#"
                    dtv_aplicacion.Sort = "periodoHoras"
                    If dtv_aplicacion.Count > 0 Then
                        int_periodoMenor = CInt(dtv_aplicacion(0)("periodoHoras"))
                        dtv_aplicacion.RowFilter = "periodoHoras=" & int_periodoMenor
                        int_horasDescontar = dtv_aplicacion.Count * int_periodoMenor
                        dtv_aplicacion.Sort = "fecha_ff desc,periodoHoras desc"
                        dtv_aplicacion.RowFilter = ""
                        Return CDbl(dtv_aplicacion(0)("horometro")) - int_horasDescontar
                    Else
                        dtv_aplicacion.RowFilter = "periodoHoras=" & p_int_Periodo
                        dtv_aplicacion.Sort = "fecha_ff desc,periodoHoras desc"
                        Return CDbl(dtv_aplicacion(0)("horometro"))
                    End If
                Else
                    ' The requested period was never applied: the smallest period in the history
                    ' is used the same way, subtracting all of its applications from the latest
                    ' meter.
                    dtv_aplicacion.RowFilter = ""
                    dtv_aplicacion.Sort = "periodoHoras"
                    int_periodoMinimo = CInt(dtv_aplicacion(0)("periodoHoras"))
                    dtv_aplicacion.RowFilter = "periodoHoras=" & int_periodoMinimo
                    int_horasDescontarMinimo = dtv_aplicacion.Count * int_periodoMinimo
                    dtv_aplicacion.Sort = "fecha_ff desc,periodoHoras desc"
                    dtv_aplicacion.RowFilter = ""
                    Return CDbl(dtv_aplicacion(0)("horometro")) - int_horasDescontarMinimo
                End If
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Only visits of the contract equipment without an OT are deactivated; visits tied to an OT
    ''' keep their state. The contract equipment is deactivated afterwards, and only the visit
    ''' errors are returned.
    ''' </summary>
    Public Shared Function f_str_eliminarEquipoContrato(ByVal p_int_idContratoEquipo As Integer, ByVal p_eid As String, ByVal p_int_idUsusario As Integer) As String
        Dim obj_contratoEquipo As cnt_contratoEquipo
        Dim dtt_visitas As DataTable
        Dim str_err As String = ""

        obj_contratoEquipo = New cnt_contratoEquipo(p_int_idContratoEquipo, p_int_idUsusario)
        dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("[id_documento.ot]=0 and id_contratoEquipo=" & p_int_idContratoEquipo, "", "id", p_eid)
        Dim obj_visita As cnt_visitaFija
        For Each drw_visita As DataRow In dtt_visitas.Rows
            obj_visita = New cnt_visitaFija(CInt(drw_visita("id")), p_int_idUsusario)
            obj_visita.a_bol_active = False
            str_err &= obj_visita.f_strActivar()
        Next

        obj_contratoEquipo.a_bol_active = False
        obj_contratoEquipo.f_strActivar()
        Return str_err
    End Function

    Public Shared Function f_int_numEquiposContrato(ByVal p_idContrato As Integer, ByVal p_str_eidContrato As String) As Integer
        ' A count(*) query; 0 is returned when no row comes back.
        Dim dtt_cantidad As DataTable = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & p_idContrato, "1", "count(*) as cantidad", p_str_eidContrato)
        If dtt_cantidad.Rows.Count > 0 Then
            Return CInt(dtt_cantidad.Rows(0)("cantidad"))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Deactivates in dependency order: every visit of the contract's equipment, then, only if none
    ''' failed, the contract-equipment rows, then, only if those succeeded, the contract itself.
    ''' Rows are marked inactive through the activate-by-id helpers with "0".
    ''' </summary>
    Public Shared Function f_str_eliminarContrato(ByVal p_int_idContrato As Integer, ByVal p_int_idUsuario As String) As String
        Dim dtt_registros As DataTable
        Dim obj_contrato As cnt_contrato
        Dim str_err As String = ""

        obj_contrato = New cnt_contrato(p_int_idContrato, CInt(p_int_idUsuario))
        dtt_registros = cnt_visitaFija.f_dttcnt_visitaFijas("cnt_contratoEquipo_id_contrato=" & p_int_idContrato, "", "id", obj_contrato.f_str_getEid())
        For Each drw_visita As DataRow In dtt_registros.Rows
            str_err &= cnt_visitaFija.f_strActivarXID(drw_visita("id").ToString(), "0", CInt(p_int_idUsuario))
        Next

        If str_err = "" Then
            dtt_registros = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & p_int_idContrato, "", "id", obj_contrato.f_str_getEid())
            For Each drw_contratoEquipo As DataRow In dtt_registros.Rows
                str_err &= cnt_contratoEquipo.f_strActivarXID(drw_contratoEquipo("id").ToString(), "0", CInt(p_int_idUsuario))
            Next
            If str_err = "" Then
                obj_contrato.a_bol_active = False
                str_err = obj_contrato.f_strActivar()
            End If
        End If
        Return str_err
    End Function

    ''' <summary>
    ''' The range covers whole days, from midnight of the start date up to but excluding midnight
    ''' after the end date. An empty extra filter becomes 1=1 so the combined condition stays valid.
    ''' </summary>
    Public Shared Function f_dtt_visitasCronograma(ByVal p_dat_fechaDesde As Date, ByVal p_dat_fechaHasta As Date, ByVal p_str_filtro As String, ByVal p_str_eidVisitas As String) As DataTable
        Dim str_filtro As String = "vis.fecha_ff>=" & Idae.f_str_fechaBD(p_dat_fechaDesde)
        str_filtro = str_filtro & " and vis.fecha_ff<" & Idae.f_str_fechaBD(p_dat_fechaHasta.AddDays(1))
        If p_str_filtro = "" Then
            p_str_filtro = "1=1"
        End If
        Return cnt_visitaFija.f_dtt_visitasCronograma(str_filtro & "and (" & p_str_filtro & ")", p_str_eidVisitas)
    End Function

    ''' <summary>
    ''' Rebuilds one contract equipment's schedule: it works out the date from which visits are
    ''' regenerated and the current meter, deletes visits from that date, generates them again
    ''' through f_str_generarVisitas in update mode, and then recalculates the manual visits.
    ''' </summary>
    Public Shared Sub s_ajustarCronograma(ByVal p_contratoEquipo As cnt_contratoEquipo, ByVal p_int_usuarioActual As Integer, ByVal p_bol_ajustarPeriodicas As Boolean, ByVal p_int_pos As Integer, ByVal p_str_licencia As String, _
                                          ByVal p_str_eidTempario As String, ByVal p_str_eidEquipo As String, ByVal p_str_eidContrato As String)
        Dim bol_manejaHorometro As Boolean
        Dim obj_contrato As Contrato
        Dim obj_cntContrato As New cnt_contrato(p_contratoEquipo.a_int_id_contrato, p_int_usuarioActual)
        Dim dat_fechaBorrar As Date
        Dim dat_fechaVisitas As Date
        Dim dbl_horometro As Double
        Dim dtt_visitasManuales As DataTable
        Dim dtt_visitasContrato As DataTable
        Dim dtt_temparios As DataTable
        Dim dtt_trazabilidad As DataTable
        Dim dtt_periodicas As DataTable
        Dim obj_equipo As New equ_equipo(p_contratoEquipo.a_int_id_equipo, p_int_usuarioActual)

        bol_manejaHorometro = (New cat_catalogo_equipo(obj_equipo.a_int_id_catalogo_equipo, -1)).a_bol_manejaHorometro
        ' Starts at the literal cutoff date, later tested to decide whether no real start date was
        ' found.
        dat_fechaBorrar = #1/1/1900#
        Dim int_idTempario As Integer = 0
        obj_contrato = New Contrato

        ' Programmed visits (with a detail) and manual visits (detail 0) from the contract
        ' equipment's start date are loaded separately. The multiempresa flag of cnt_visitaFija
        ' decides whether the contract equipment's eid or the fixed code is passed.
        dtt_visitasContrato = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & p_contratoEquipo.a_int_id & " and id_contratoDetalleVisita>0  and fecha_ff>=" & Idae.f_str_fechaBD(p_contratoEquipo.a_dat_fecha_ff), _
                                                                  "fecha_ff", "id,fecha_ff", CStr(IIf(Aplicacion.f_bol_tablaMultiempresa("cnt_visitaFija"), p_contratoEquipo.f_str_getEid(), "01")))
        dtt_visitasManuales = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoDetalleVisita=0 and id_contratoEquipo=" & p_contratoEquipo.a_int_id & " and fecha_ff>=" & Idae.f_str_fechaBD(p_contratoEquipo.a_dat_fecha_ff), _
                                                                  "fecha_ff", "id,fecha_ff", CStr(IIf(Aplicacion.f_bol_tablaMultiempresa("cnt_visitaFija"), p_contratoEquipo.f_str_getEid(), "01")))
        dtt_temparios = obj_contrato.f_dtt_tempariosDeVisitas(p_contratoEquipo, p_int_pos)
        ' The newest traceability row of the equipment, excluding type 3, supplies the last meter
        ' reading and its date.
        dtt_trazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>3 and id_equipo=" & p_contratoEquipo.a_int_id_equipo, "fecha_ff desc", "top 1 id,horometro,fecha_ff", p_str_eidEquipo)

        Dim dtv_visitas As DataView
        ' Positions 1 and 0 switch the shared renewal flag on. Position 1 starts from the last
        ' reading date when a meter equipment already has programmed visits, otherwise from now;
        ' position 0 always starts from the last reading date, so a traceability row must exist.
        ' Position -1 starts from the contract equipment's date.
        If p_int_pos > -1 Then
            If p_int_pos = 1 Then
                m_bol_renovar = True
                If bol_manejaHorometro Then
                    dtt_visitasContrato.DefaultView.Sort = " fecha_ff desc "
                    If dtt_visitasContrato.DefaultView.ToTable().Rows.Count > 0 Then
                        If dtt_trazabilidad.Rows.Count > 0 Then
                            dat_fechaVisitas = CDate(dtt_trazabilidad.Rows(0)("fecha_ff"))
                        End If
                    Else
                        dat_fechaVisitas = Now
                    End If
                Else
                    dat_fechaVisitas = Now
                End If
            End If
            If p_int_pos = 0 Then
                m_bol_renovar = True
                dat_fechaVisitas = CDate(dtt_trazabilidad.Rows(0)("fecha_ff"))
            End If
        Else
            dat_fechaVisitas = p_contratoEquipo.a_dat_fecha_ff
        End If

        ' Without a position, meter equipment use the latest reading's date and value when one
        ' exists; otherwise the equipment's current meter is kept with the date chosen above.
        dbl_horometro = obj_equipo.a_dbl_horometroActual
        If dtt_trazabilidad.Rows.Count > 0 And p_int_pos = -1 And bol_manejaHorometro Then
            dat_fechaVisitas = CDate(dtt_trazabilidad.Rows(0)("fecha_ff"))
            dbl_horometro = CDbl(dtt_trazabilidad.Rows(0)("horometro"))
        End If

        ' For details that are not usage-based, the start snaps back to the latest programmed
        ' visit on or before it (time ignored), so periodic dates keep their rhythm; with none, an
        ' earlier date moves forward to the contract equipment's date, and the cutoff date becomes
        ' now.
        If Not (New cnt_contratoDetalleVisita(p_contratoEquipo.a_int_id_contratoDetalleVisita, -1)).a_bol_porTrabajo Then
            dtv_visitas = New DataView(dtt_visitasContrato, "fecha_ff<=#" & dat_fechaVisitas.ToString("MM/dd/yyyy 00:00:00") & "#", "fecha_ff desc", DataViewRowState.CurrentRows)
            If dtv_visitas.Count > 0 Then
                dat_fechaVisitas = CDate(dtv_visitas(0)("fecha_ff"))
            ElseIf dat_fechaVisitas < p_contratoEquipo.a_dat_fecha_ff Then
                dat_fechaVisitas = p_contratoEquipo.a_dat_fecha_ff
            ElseIf dat_fechaVisitas = #1/1/1900# Then
                dat_fechaVisitas = Now
            End If
        End If

        ' Visits are deleted from this date using the current meter. The boolean passed depends on
        ' whether the contract equipment already has a periodic (non-usage) programmed visit.
        dat_fechaBorrar = dat_fechaVisitas
        dtt_periodicas = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoEquipo=" & p_contratoEquipo.a_int_id & " and id_contratoDetalleVisita>0 and esporTrabajo=0", "", "top 1 id,[id_catalogo.tempario] as id_tempario", p_str_eidContrato)
        If dtt_periodicas.Rows.Count > 0 Then
            cnt_visitaFija.f_str_eliminarVisitas(p_contratoEquipo.a_int_id, dbl_horometro, dat_fechaBorrar, False, CStr(IIf(Aplicacion.f_bol_tablaMultiempresa("cnt_visitaFija"), p_contratoEquipo.f_str_getEid(), "01")))
        Else
            cnt_visitaFija.f_str_eliminarVisitas(p_contratoEquipo.a_int_id, dbl_horometro, dat_fechaBorrar, True, CStr(IIf(Aplicacion.f_bol_tablaMultiempresa("cnt_visitaFija"), p_contratoEquipo.f_str_getEid(), "01")))
        End If

        ' Tempario id 0 selects the table overload, driven by the f_dtt_tempariosDeVisitas rows.
        ' The one-row equipment table, the chosen date and the shared renewal flag are passed,
        ' update mode is on, and the call is limited to this contract equipment.
        obj_contrato.f_str_generarVisitas(New cnt_contratoDetalleVisita(p_contratoEquipo.a_int_id_contratoDetalleVisita, -1), int_idTempario, f_dtt_datosEquipo(obj_equipo.a_int_id, p_contratoEquipo.a_dbl_promedio), _
                                          dtt_temparios, p_bol_ajustarPeriodicas, p_int_pos, dat_fechaVisitas, p_str_eidTempario, p_str_eidContrato, p_str_licencia, m_bol_renovar, p_int_usuarioActual, _
                                          p_contratoEquipo.a_int_id, True)

        ' Manual visits are not regenerated; they are only recalculated against the new meter
        ' data.
        If dtt_visitasManuales.Rows.Count > 0 Then
            s_ajustarVisitasManuales(dtt_visitasManuales, p_contratoEquipo, p_int_usuarioActual, CStr(IIf(Aplicacion.f_bol_tablaMultiempresa("cnt_visitaFija"), p_contratoEquipo.f_str_getEid(), "01")))
        End If
    End Sub

    ''' <summary>
    ''' Records a new meter reading for the visit's equipment and, only when that succeeds, stores
    ''' the new average on the contract equipment and rebuilds its schedule with no position (-1).
    ''' </summary>
    Public Shared Sub s_ajustarCronograma(ByVal p_int_idVisita As Integer, ByVal p_int_usuarioActual As Integer, ByVal p_dat_fechaLectura As Date, ByVal p_dbl_promedio As Double, ByVal p_dbl_horometro As Double, _
                                          ByVal p_bol_ajustarPeriodicas As Boolean, ByVal p_str_licencia As String, ByVal p_str_eidTempario As String, ByVal p_str_eidEquipo As String, ByVal p_str_eidContrato As String)
        Dim obj_contratoEquipo As cnt_contratoEquipo
        Dim obj_visita As New cnt_visitaFija(p_int_idVisita, p_int_usuarioActual)
        obj_contratoEquipo = New cnt_contratoEquipo(obj_visita.a_int_id_contratoEquipo, p_int_usuarioActual)
        Dim str_err As String = ""

        str_err = Equipo.f_str_actualizarHorometro(obj_contratoEquipo.a_int_id_equipo, p_dbl_horometro, p_dat_fechaLectura, p_int_usuarioActual)
        If str_err = "" Then
            obj_contratoEquipo.a_dbl_promedio = p_dbl_promedio
            str_err = obj_contratoEquipo.f_strActualizar()
            s_ajustarCronograma(obj_contratoEquipo, p_int_usuarioActual, p_bol_ajustarPeriodicas, -1, p_str_licencia, p_str_eidTempario, p_str_eidEquipo, p_str_eidContrato)
        End If
    End Sub

    ''' <summary>
    ''' Builds the tempario table consumed by generation for one contract equipment: one row per
    ''' tempario with its periods, cyclic flag, adjustment mode, incluirMenores and an ultimo date
    ''' that serves as the base for day-driven projection.
    ''' </summary>
    Private Function f_dtt_tempariosDeVisitas(ByVal p_obj_contratoEquipo As cnt_contratoEquipo, ByVal p_int_pos As Integer) As DataTable
        Dim bol_proyectaSoloAfiliados As Boolean
        Dim dtt_temparios As DataTable
        Dim dtt_porTrabajo As DataTable
        Dim dtv_ultimos As DataView
        Dim obj_contrato As New cnt_contrato(p_obj_contratoEquipo.a_int_id_contrato, -1)

        ' Distinct temparios of the equipment's programmed visits, with the earliest visit date
        ' aliased as ultimo; the filter text carries its own group by on the tempario column.
        dtt_temparios = cnt_visitaFija.f_dttcnt_visitaFijas(" id_contratoDetalleVisita>0 and id_contratoEquipo=" & p_obj_contratoEquipo.a_int_id & " ) group by (  [id_catalogo.tempario] ", "1", _
                                                            "distinct [id_catalogo.tempario] as id,min(fecha_ff) as ultimo", p_obj_contratoEquipo.f_str_getEid())
        ' This view stays bound to the visit-based table even if dtt_temparios is replaced below,
        ' so earliest dates always come from visits.
        dtv_ultimos = New DataView(dtt_temparios, "", "", DataViewRowState.CurrentRows)
        ' When the contract equipment has an active usage-based visit under a usage-based detail
        ' and proyectaSoloAfiliados is not true, the list becomes every active tempario of the
        ' equipment's catalog, so temparios without visits are projected too. An empty parameter
        ' counts as False.
        dtt_porTrabajo = cnt_visitaFija.f_dttcnt_visitaFijas("active = 1 and esPorTrabajo = 1 and cnt_contratoDetalleVisita_porTrabajo = 1 and id_contratoEquipo=" & p_obj_contratoEquipo.a_int_id, "", "top 1 id", p_obj_contratoEquipo.f_str_getEid())
        bol_proyectaSoloAfiliados = CBool(IIf(Aplicacion.f_str_parametroGeneral("proyectaSoloAfiliados", "con", obj_contrato.f_str_getEid()) = "", False, Aplicacion.f_str_parametroGeneral("proyectaSoloAfiliados", "con", obj_contrato.f_str_getEid())))

        Dim obj_tempario As cat_catalogo_tempario
        Dim dat_fechaDetalle As Date

        If dtt_porTrabajo.Rows.Count > 0 And Not bol_proyectaSoloAfiliados Then
            dtt_temparios = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("active = 1 and [id_catalogo.equipo]  = (select [id_catalogo.equipo] from equ_equipo where id = " & p_obj_contratoEquipo.a_int_id_equipo & ")", _
                                                                                                           "", "[id_catalogo.tempario] as id", p_obj_contratoEquipo.f_str_getEid())
            dtt_temparios.Columns.Add("ultimo", GetType(Date))
        End If

        dtt_temparios.Columns.Add("id_equipo", GetType(Integer))
        dtt_temparios.Columns.Add("periodoDias", GetType(Double))
        dtt_temparios.Columns.Add("periodoHoras", GetType(Double))
        dtt_temparios.Columns.Add("esCiclico", GetType(Integer))
        dtt_temparios.Columns.Add("modoAjuste", GetType(Integer))
        dtt_temparios.Columns.Add("incluirMenores", GetType(Boolean))

        For Each drw_tempario As DataRow In dtt_temparios.Rows
            drw_tempario("id_equipo") = p_obj_contratoEquipo.a_int_id_equipo
            obj_tempario = New cat_catalogo_tempario(CInt(drw_tempario("id")), -1)
            drw_tempario("periodoDias") = obj_tempario.a_int_periodoDias
            drw_tempario("periodoHoras") = obj_tempario.a_int_periodoHoras
            drw_tempario("esCiclico") = obj_tempario.a_bol_esCiclico
            drw_tempario("modoAjuste") = obj_tempario.a_int_modoAjuste
            drw_tempario("incluirMenores") = obj_tempario.a_bol_incluirMenores
            ' ultimo rule: a tempario with visits gets its earliest visit minus its day period
            ' when a usage-based visit exists (day 100 with 30 days gives day 70), and otherwise
            ' keeps its earliest date; a tempario with no visits gets the detail's date minus its
            ' day period.
            dtv_ultimos.RowFilter = "id = " & obj_tempario.a_int_id
            If dtv_ultimos.Count > 0 Then
                If dtt_porTrabajo.Rows.Count > 0 Then
                    drw_tempario("ultimo") = CDate(dtv_ultimos(0)("ultimo")).AddDays(obj_tempario.a_int_periodoDias * -1)
                End If
            Else
                dat_fechaDetalle = (New cnt_contratoDetalleVisita(p_obj_contratoEquipo.a_int_id_contratoDetalleVisita, -1)).a_dat_fecha_ff
                drw_tempario("ultimo") = dat_fechaDetalle.AddDays(obj_tempario.a_int_periodoDias * -1)
            End If
        Next

        Return dtt_temparios
    End Function

    ''' <summary>
    ''' Only manual visits dated after the last meter reading are touched: periodic ones get a new
    ''' meter estimate from their date, and usage-based ones get a new date from their meter value.
    ''' The save results are not checked.
    ''' </summary>
    Private Shared Sub s_ajustarVisitasManuales(ByVal p_dtt As DataTable, ByVal p_contratoEquipo As cnt_contratoEquipo, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String)
        Dim dat_ultimaLectura As Date
        Dim dbl_horometroActual As Double
        Dim obj_equipo As New equ_equipo(p_contratoEquipo.a_int_id_equipo, -1)
        dbl_horometroActual = obj_equipo.a_dbl_horometroActual
        dat_ultimaLectura = Equipo.f_dat_fechaUltimaLectura(p_contratoEquipo.a_int_id_equipo, p_str_eid)
        Dim obj_visita As cnt_visitaFija

        For Each drw_visita As DataRow In p_dtt.Rows
            obj_visita = New cnt_visitaFija(CInt(drw_visita("id")), p_int_idUsuario)
            If obj_visita.a_dat_fecha_ff > dat_ultimaLectura Then
                If Not obj_visita.a_bol_esPorTrabajo Then
                    obj_visita.a_dbl_horometro = f_dbl_calcularHorometroAPartirFecha(p_contratoEquipo.a_dbl_promedio, dbl_horometroActual, dat_ultimaLectura, obj_visita)
                    obj_visita.f_strActualizar()
                Else
                    obj_visita.a_dat_fecha_ff = f_dat_calcularFechaAPartirHorometro(p_contratoEquipo.a_dbl_promedio, dbl_horometroActual, dat_ultimaLectura, obj_visita)
                    obj_visita.f_strActualizar()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Days are the missing hours divided by the daily average and rounded by CInt: going from 1200
    ''' to 1500 at 8 hours a day is 37.5, which rounds to 38.
    ''' </summary>
    Private Shared Function f_dat_calcularFechaAPartirHorometro(ByVal p_dbl_promedioDeHorasXDia As Double, ByVal p_dbl_ultimoHorometro As Double, ByVal p_dat_ultimaFecha As Date, ByVal p_obj_visita As cnt_visitaFija) As Date
        Dim dbl_dias As Double = (p_obj_visita.a_dbl_horometro - p_dbl_ultimoHorometro) / p_dbl_promedioDeHorasXDia
        Return p_dat_ultimaFecha.AddDays(CInt(dbl_dias))
    End Function

    ''' <summary>
    ''' Adds the average times the whole days since the last reading: 20 days at 8 hours from 1200
    ''' gives 1360. Visits dated before the reading get negative days.
    ''' </summary>
    Private Shared Function f_dbl_calcularHorometroAPartirFecha(ByVal p_dbl_promedioDeHorasXDia As Double, ByVal p_dbl_ultimoHorometro As Double, ByVal p_dat_ultimaFecha As Date, ByVal p_obj_visita As cnt_visitaFija) As Double
        Dim lng_dias As Long = DateDiff(DateInterval.Day, p_dat_ultimaFecha, p_obj_visita.a_dat_fecha_ff, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        Return p_dbl_ultimoHorometro + lng_dias * p_dbl_promedioDeHorasXDia
    End Function

    ''' <summary>
    ''' Deactivates every programmed visit (with a detail) of the visit's contract equipment from
    ''' the contract equipment's start date, including visits tied to an OT; the results are
    ''' ignored.
    ''' </summary>
    Private Shared Sub s_borrarVisitasFuturas(ByVal p_obj_visita As cnt_visitaFija, ByVal p_contratoEquipo As cnt_contratoEquipo, ByVal p_int_usuarioActual As Integer)
        Dim dtt_visitas As DataTable = cnt_visitaFija.f_dttcnt_visitaFijas("id_contratoDetalleVisita>0 and id_contratoEquipo=" & p_obj_visita.a_int_id_contratoEquipo & " and fecha_ff>=" & Idae.f_str_fechaBD(p_contratoEquipo.a_dat_fecha_ff), _
                                                                           "", "id", p_obj_visita.f_str_getEid())
        Dim obj_visita As cnt_visitaFija
        For Each drw_visita As DataRow In dtt_visitas.Rows
            obj_visita = New cnt_visitaFija(CInt(drw_visita("id")), p_int_usuarioActual)
            obj_visita.a_bol_active = False
            obj_visita.f_strActivar()
        Next
    End Sub

    ''' <summary>
    ''' One-row equipment table in the shape f_str_generarVisitas expects. promedio is an Integer
    ''' column, so a fractional average is stored as a whole number.
    ''' </summary>
    Private Shared Function f_dtt_datosEquipo(ByVal p_int_id As Integer, ByVal p_dbl_promedio As Double) As DataTable
        Dim drw_equipo As DataRow
        Dim dtt_equipo As New DataTable
        dtt_equipo.Columns.Add("id_equipo", GetType(Integer))
        dtt_equipo.Columns.Add("promedio", GetType(Integer))
        drw_equipo = dtt_equipo.NewRow()
        drw_equipo("id_equipo") = p_int_id
        drw_equipo("promedio") = p_dbl_promedio
        dtt_equipo.Rows.Add(drw_equipo)
        Return dtt_equipo
    End Function

    ''' <summary>
    ''' Id of the priority coded MEDIA for the document type; the first row is read without a check,
    ''' so such a priority must exist.
    ''' </summary>
    Private Shared Function f_int_prioridadMedia(ByVal p_str_eidPrioridad As String, ByVal p_int_idTipoDocumento As Integer) As Integer
        Dim dtt_prioridad As DataTable = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='MEDIA' and id_tipoDocumento=" & p_int_idTipoDocumento, "", "id", p_str_eidPrioridad)
        Return CInt(dtt_prioridad.Rows(0)("id"))
    End Function

    ''' <summary>
    ''' Builds a request for the contract's client at its first active branch (lowest id), so the
    ''' client needs one. The state is CUR, or NUE when CUR is not configured, and the limit date is
    ''' the visit date plus the medium priority's response hours. Returns the reloaded request, or
    ''' Nothing when the insert fails.
    ''' </summary>
    Public Shared Function f_SOL_nuevaSOL(ByVal p_obj_visita As cnt_visitaFija, ByVal p_int_idUsuario As Integer, ByVal p_int_id_subtipoDocumento As Integer, ByVal p_str_uid As String, _
                                          ByVal p_str_eidEstadoTipoDocumento As String, ByVal p_str_eidPrioridad As String, ByVal p_str_eidSOL As String) As doc_documento_solicitud
        Dim obj_contratoEquipo As cnt_contratoEquipo
        Dim obj_contrato As cnt_contrato
        Dim dat_horaInicio As Date
        Dim obj_detalleVisita As New cnt_contratoDetalleVisita(p_obj_visita.a_int_id_contratoDetalleVisita, p_int_idUsuario)
        obj_contratoEquipo = New cnt_contratoEquipo(p_obj_visita.a_int_id_contratoEquipo, p_int_idUsuario)
        obj_contrato = New cnt_contrato(obj_contratoEquipo.a_int_id_contrato, p_int_idUsuario)
        Dim dtt_sucursales As DataTable
        Dim int_prioridad As Integer = f_int_prioridadMedia(p_str_eidPrioridad, 1)
        Dim obj_solicitud As doc_documento_solicitud
        Dim str_err As String
        Dim obj_sucursal As ter_sucursal
        Dim obj_tercero As New ter_tercero(obj_contrato.a_int_id_tercero, -1)

        dtt_sucursales = ter_sucursal.f_dttter_sucursales("active = 1 and id_tercero = " & obj_tercero.a_int_id, "id", "top 1 id", "")
        obj_sucursal = New ter_sucursal(CInt(dtt_sucursales.Rows(0)(0)), -1)

        obj_solicitud = New doc_documento_solicitud(p_int_idUsuario)
        obj_solicitud.a_int_id_estadoTipoDocumento = Documento.f_int_estadoDocumento("CUR", enu_tipoDocumento.solicitud, p_str_eidEstadoTipoDocumento)
        If obj_solicitud.a_int_id_estadoTipoDocumento = 0 Then
            obj_solicitud.a_int_id_estadoTipoDocumento = Documento.f_int_estadoDocumento("NUE", enu_tipoDocumento.solicitud, p_str_eidEstadoTipoDocumento)
        End If
        dat_horaInicio = CDate(Aplicacion.f_str_parametroGeneral(enu_config.horaInicioProgramacion.ToString, "ots", p_str_eidSOL))
        obj_solicitud.a_dat_fecha_fh = Now
        obj_solicitud.a_dat_fechaSugerida_fh = Now
        obj_solicitud.a_dat_fechaLimite_fh = p_obj_visita.a_dat_fecha_ff.AddHours((New doc_prioridadDocumento(int_prioridad, -1)).a_int_tiempoRespuesta)
        obj_solicitud.a_int_id_documento = 0
        obj_solicitud.a_int_documento_numero = 0
        obj_solicitud.a_int_id_subtipoDocumento = p_int_id_subtipoDocumento
        obj_solicitud.a_int_id_sucursal = obj_sucursal.a_int_id
        obj_solicitud.a_int_id_tercero_cliente = obj_tercero.a_int_id
        obj_solicitud.a_int_id_prioridadDocumento = int_prioridad
        obj_solicitud.a_str_prefijo = (New doc_subtipoDocumento(p_int_id_subtipoDocumento, -1)).a_str_prefijo
        obj_solicitud.a_str_telefono = obj_sucursal.a_str_telefono
        obj_solicitud.a_int_id_tercero_proveedor = obj_contrato.a_int_id_tercero_servicio
        obj_solicitud.a_str_motivoServicio = ""
        obj_solicitud.a_int_id_zona = obj_sucursal.a_int_id_zona
        obj_solicitud.a_str_documento_solicitud = OT.f_str_CMMOT("", "", obj_sucursal.a_str_sucursal, obj_tercero.a_str_tercero)
        obj_solicitud.a_int_id_departamentoSolicitud = obj_contrato.a_int_id_departamentoSolicitud
        str_err = obj_solicitud.f_strInsertar(p_str_uid, p_str_eidSOL)

        If str_err = "" Then
            obj_solicitud = New doc_documento_solicitud(obj_solicitud.a_int_id, p_int_idUsuario)
            Return obj_solicitud
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Creates a work order for a visit only when f_bol_validarCrear_OT returns non-zero, that is
    ''' when the contract has an OT subtype; otherwise returns Nothing.
    ''' </summary>
    Public Shared Function f_OT_nuevaOT(ByVal p_obj_visita As cnt_visitaFija, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eidEstadoTipoDocumento As String, _
                                        ByVal p_str_eidPrioridad As String, ByVal p_str_eidOT As String) As doc_documento_ot
        Dim obj_contratoEquipo As cnt_contratoEquipo
        Dim obj_contrato As cnt_contrato
        Dim dat_horaInicio As Date
        Dim obj_detalleVisita As cnt_contratoDetalleVisita
        Dim obj_equipo As equ_equipo
        Dim int_prioridad As Integer
        Dim obj_ot As doc_documento_ot
        Dim str_err As String
        Dim obj_sucursal As ter_sucursal
        Dim obj_tempario As cat_catalogo_tempario
        Dim obj_tercero As ter_tercero
        Dim obj_configContrato As cnt_configContrato

        If f_bol_validarCrear_OT(p_obj_visita) <> 0 Then
            obj_detalleVisita = New cnt_contratoDetalleVisita(p_obj_visita.a_int_id_contratoDetalleVisita, p_int_idUsuario)
            obj_contratoEquipo = New cnt_contratoEquipo(p_obj_visita.a_int_id_contratoEquipo, p_int_idUsuario)
            obj_contrato = New cnt_contrato(obj_contratoEquipo.a_int_id_contrato, p_int_idUsuario)
            obj_equipo = New equ_equipo(obj_contratoEquipo.a_int_id_equipo, p_int_idUsuario)
            int_prioridad = f_int_prioridadMedia(p_str_eidPrioridad, 2)
            obj_ot = New doc_documento_ot(p_int_idUsuario)
            obj_tempario = New cat_catalogo_tempario(p_obj_visita.a_int_id_catalogo_tempario, -1)
            obj_tercero = New ter_tercero(obj_equipo.a_int_id_tercero, -1)
            obj_sucursal = New ter_sucursal(obj_equipo.a_int_id_sucursal, -1)

            ' Initial state: the contract's configured one when set, otherwise the APR state of
            ' the OT type.
            If obj_contrato.a_int_id_estadoTipoDocumento_inicial > 0 Then
                obj_ot.a_int_id_estadoTipoDocumento = obj_contrato.a_int_id_estadoTipoDocumento_inicial
            Else
                obj_ot.a_int_id_estadoTipoDocumento = Documento.f_int_estadoDocumento("APR", enu_tipoDocumento.ot, p_str_eidEstadoTipoDocumento)
            End If

            dat_horaInicio = CDate(Aplicacion.f_str_parametroGeneral(enu_config.horaInicioProgramacion.ToString, "ots", p_str_eidOT))
            ' The OT starts on the visit date at the configured start hour (hour part only); its
            ' suggested date is the visit date and its limit adds the medium priority's response
            ' hours.
            obj_ot.a_dat_fecha_fh = p_obj_visita.a_dat_fecha_ff.AddHours(dat_horaInicio.Hour)
            obj_ot.a_bol_segunTempario = p_obj_visita.a_int_id_catalogo_tempario <> 0
            obj_ot.a_bol_enTaller = obj_tempario.a_bol_enTaller
            obj_ot.a_dat_fechaSugerida_fh = p_obj_visita.a_dat_fecha_ff
            obj_ot.a_dat_fechaLimite_fh = p_obj_visita.a_dat_fecha_ff.AddHours((New doc_prioridadDocumento(int_prioridad, -1)).a_int_tiempoRespuesta)
            obj_ot.a_int_id_contrato = obj_detalleVisita.a_int_id_contrato
            obj_ot.a_int_id_equipo = obj_contratoEquipo.a_int_id_equipo
            obj_ot.a_int_id_subtipoDocumento = obj_contrato.a_int_id_subtipoDocumento
            obj_ot.a_int_id_sucursal = obj_equipo.a_int_id_sucursal
            obj_ot.a_int_id_tercero_cliente = obj_equipo.a_int_id_tercero
            obj_ot.a_int_id_prioridadDocumento = int_prioridad
            obj_ot.a_str_prefijo = (New doc_subtipoDocumento(obj_contrato.a_int_id_subtipoDocumento, -1)).a_str_prefijo
            obj_ot.a_str_telefono = obj_equipo.a_str_telefonoContacto
            obj_ot.a_str_direccionUbicacion = obj_equipo.a_str_ubicacion
            obj_ot.a_str_contacto = obj_equipo.a_str_nombreContacto

            ' A visit tied to a contract configuration takes the provider and the contract from
            ' that configuration's contract equipment; otherwise the contract's service provider
            ' is used.
            If p_obj_visita.a_int_id_configContrato > 0 Then
                obj_configContrato = New cnt_configContrato(p_obj_visita.a_int_id_configContrato, p_int_idUsuario)
                obj_ot.a_int_id_tercero_proveedor = obj_configContrato.a_int_id_tercero_proveedor
                obj_ot.a_int_id_contrato = (New cnt_contratoEquipo(obj_configContrato.a_int_id_contratoEquipo, -1)).a_int_id_contrato
            Else
                obj_ot.a_int_id_tercero_proveedor = obj_contrato.a_int_id_tercero_servicio
            End If

            ' The motive reads "visit name - tempario name", or just the tempario name when the
            ' visit has no name.
            obj_ot.a_str_motivoServicio = p_obj_visita.a_str_visitaFija & IIf(p_obj_visita.a_str_visitaFija = "", "", " - ") & obj_tempario.a_str_catalogo

            ' The contract's service type overrides the tempario's whenever it is set.
            If obj_contrato.a_int_id_tipoServicio <> 0 Then
                obj_ot.a_int_id_tipoServicio = obj_contrato.a_int_id_tipoServicio
            Else
                obj_ot.a_int_id_tipoServicio = obj_tempario.a_int_id_tipoServicio
            End If

            obj_ot.a_int_id_departamentoSolicitud = obj_contrato.a_int_id_departamentoSolicitud
            obj_ot.a_int_id_usuario_coordinador = obj_contrato.a_int_id_usuario_coordinador
            obj_ot.a_int_id_zona = obj_equipo.a_int_id_zona
            obj_ot.a_str_documento_ot = OT.f_str_CMMOT(obj_equipo.a_str_equipo_serial, obj_equipo.a_str_equipo, obj_sucursal.a_str_sucursal, obj_tercero.a_str_tercero)
            str_err = obj_ot.f_strInsertar(p_str_uid, p_str_eidOT)

            If str_err = "" Then
                ' Reloaded after the insert so the returned object carries the values stored for
                ' the new id.
                obj_ot = New doc_documento_ot(obj_ot.a_int_id, p_int_idUsuario)
                If "" = str_err Then
                    Return obj_ot
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns -1 when the contract has an OT subtype and 0 otherwise, and callers test for
    ''' non-zero. The records are loaded with user id 1.
    ''' </summary>
    Public Shared Function f_bol_validarCrear_OT(ByVal p_obj_visita As cnt_visitaFija) As Integer
        Dim obj_contratoEquipo As New cnt_contratoEquipo(p_obj_visita.a_int_id_contratoEquipo, 1)
        Dim obj_contrato As New cnt_contrato(obj_contratoEquipo.a_int_id_contrato, 1)
        If obj_contrato.a_int_id_subtipoDocumento > 0 Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Rebuilds every contract equipment of the contract with periodic adjustment always on and the
    ''' same position; p_str_uid is passed in the licence parameter.
    ''' </summary>
    Public Shared Sub s_ajustarCronogramaXContrato(ByVal p_obj_contrato As cnt_contrato, ByVal p_bol_ajustarTempario As Boolean, ByVal p_int_pos As Integer, ByVal p_str_eidContratoEquipo As String, _
                                                   ByVal p_str_eidTempario As String, ByVal p_str_eidEquipo As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer)
        Dim obj_contratoEquipo As cnt_contratoEquipo
        Dim dtt_contratoEquipos As DataTable = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & p_obj_contrato.a_int_id, "", "id", p_str_eidContratoEquipo)

        For Each drw_contratoEquipo As DataRow In dtt_contratoEquipos.Rows
            obj_contratoEquipo = New cnt_contratoEquipo(CInt(drw_contratoEquipo("id")), p_int_idUsuario)
            s_ajustarCronograma(obj_contratoEquipo, p_int_idUsuario, True, p_int_pos, p_str_uid, p_str_eidTempario, p_str_eidEquipo, p_obj_contrato.f_str_getEid())
        Next
    End Sub

    ''' <summary>
    ''' When an OT groups more than one visit, its motive becomes the tempario with the longest hour
    ''' period (then the longest day period); with a single visit the motive is left unchanged.
    ''' </summary>
    Public Sub s_setMotivoServicio(ByVal p_obj_OT As doc_documento_ot)
        Dim dtt_temparios As DataTable = cnt_visitaFija.f_dttcnt_visitaFijas("[id_documento.ot]=" & p_obj_OT.a_int_id, "[cat_catalogo.tempario_periodoHoras] desc, [cat_catalogo.tempario_periodoDias] desc", _
                                                                             "[cat_catalogo.tempario_catalogo.tempario] as tempario", p_obj_OT.f_str_getEid())
        If dtt_temparios.Rows.Count > 1 Then
            p_obj_OT.a_str_motivoServicio = CStr(dtt_temparios.Rows(0)("tempario"))
            p_obj_OT.f_strActualizar()
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a generated date is already taken. With move records, a move whose original
    ''' date equals the date and whose visit has an OT counts; without them, a visit on that date
    ''' with an OT counts. The final block then also counts any visit on that exact date. Tables
    ''' that are Nothing are skipped, and filters compare at midnight.
    ''' </summary>
    Public Function f_bol_fechaOtasignada(ByVal p_dat_fecha As Date, ByVal p_dtt_corrimiento As DataTable, ByVal p_dtt_visita As DataTable) As Boolean
        f_bol_fechaOtasignada = False
        Dim dtw_fechas As DataView

        If Not p_dtt_corrimiento Is Nothing AndAlso p_dtt_corrimiento.Rows.Count > 0 Then
            dtw_fechas = p_dtt_corrimiento.DefaultView
            dtw_fechas.RowStateFilter = DataViewRowState.CurrentRows
            dtw_fechas.RowFilter = "fechaOriginal_ff=#" & p_dat_fecha.ToString("MM/dd/yyyy 00:00:00") & "#"

            If dtw_fechas.ToTable().Rows.Count > 0 Then
                p_dtt_visita.DefaultView.RowStateFilter = DataViewRowState.CurrentRows
                p_dtt_visita.DefaultView.RowFilter = "id='" & dtw_fechas.ToTable().Rows(0)("id_visitaFija") & "'"
                If p_dtt_visita.DefaultView.ToTable().Rows.Count > 0 Then
                    If p_dtt_visita.DefaultView.ToTable().Rows(0)("id_documento.ot") > 0 Then
                        f_bol_fechaOtasignada = True
                    End If
                End If
            End If
            dtw_fechas = Nothing
        ElseIf Not p_dtt_visita Is Nothing AndAlso p_dtt_visita.Rows.Count > 0 Then
            dtw_fechas = p_dtt_visita.DefaultView

            dtw_fechas.RowStateFilter = DataViewRowState.CurrentRows
            dtw_fechas.RowFilter = "fecha_ff=#" & p_dat_fecha.ToString("MM/dd/yyyy 00:00:00") & "#"

            If dtw_fechas.ToTable().Rows.Count > 0 Then
                If dtw_fechas.ToTable().Rows(0)("id_documento.ot") > 0 Then
                    f_bol_fechaOtasignada = True
                End If
            End If

            dtw_fechas = Nothing

        End If

        If Not p_dtt_visita Is Nothing AndAlso p_dtt_visita.Rows.Count > 0 Then
            dtw_fechas = p_dtt_visita.DefaultView
            dtw_fechas.RowStateFilter = DataViewRowState.CurrentRows
            dtw_fechas.RowFilter = "fecha_ff=#" & p_dat_fecha.ToString("MM/dd/yyyy 00:00:00") & "#"
            If dtw_fechas.ToTable().Rows.Count > 0 Then
                f_bol_fechaOtasignada = True
            End If
            dtw_fechas = Nothing
        End If

    End Function

    ''' <summary>
    ''' Retorna los ids de las visitas en una cadena separada por comas
    ''' </summary>
    ''' <param name="p_dtt_visitas"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function f_str_visitas(ByVal p_dtt_visitas As DataTable) As String
        ' Produces a condition such as id_visitafija in(4,7,9); it is empty when the table is
        ' Nothing or has no rows.
        Dim str_visitas As String = ""
        If Not p_dtt_visitas Is Nothing Then
            For Each row As DataRow In p_dtt_visitas.Rows
                str_visitas &= row("id") & ","
            Next
        End If
        If str_visitas <> "" Then
            str_visitas = "id_visitafija in(" & str_visitas.Remove(str_visitas.LastIndexOf(","), 1) & ")"
        End If
        Return str_visitas

    End Function

    ''' <summary>
    ''' Clears the OT link on each visit of the OT in id order, stopping at the first failed save
    ''' and returning its error text.
    ''' </summary>
    Public Shared Function f_str_desasociarOTVisitas(ByVal p_int_ot As Integer, ByVal p_str_eid As String, ByVal p_int_usuario As Integer)
        Dim str_err As String = ""
        Dim dtt_visitas As DataTable
        dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("[id_documento.ot]=" & p_int_ot, "id", "id", p_str_eid)
        For Each drw_visita As DataRow In dtt_visitas.Rows
            'Las visitas previamanete ejecutadas tiene su id de actividad asociada
            If str_err = "" Then
                Dim obj_visita As cnt_visitaFija
                obj_visita = New cnt_visitaFija(CInt(drw_visita("id")), p_int_usuario)
                obj_visita.a_int_id_documento_ot = 0
                str_err = obj_visita.f_strActualizar()
                obj_visita = Nothing
            Else
                Exit For
            End If
        Next
        Return str_err
    End Function
#End Region
#Region "Metodo para ver o no el cronograma"
    ''' <summary>
    ''' Loads the profile's permissions and asks whether the form allows the command.
    ''' </summary>
    Public Shared Function f_bol_permisoCronograma(ByVal p_int_idPerfil As Integer, ByVal p_str_formulario As String, ByVal p_str_comando As String) As Boolean
        Dim obj_seguridad As Seguridad
        obj_seguridad = New Seguridad
        obj_seguridad.s_setPermisos(p_int_idPerfil)
        Return obj_seguridad.f_bln_tienePermiso(p_str_formulario, p_str_comando)
    End Function
#End Region
#Region "Configuraciones"
    'Analiza el día previo o posterior mas cercano de una fecha en que no es festivo y es disponible en la empresa
    Public Shared Function f_dat_fechaHabil(ByVal p_dat_fecha As Date, ByVal p_int_dia As Integer, ByVal p_str_diasDisponibles As String) As Date
        ' Posterior searches forward and Previo backward; any other value returns the date
        ' unchanged.
        Select Case p_int_dia
            Case enu_diaHabil.Posterior
                p_dat_fecha = f_dat_ubicarFechaHabil(p_dat_fecha, False, p_str_diasDisponibles)
            Case enu_diaHabil.Previo
                p_dat_fecha = f_dat_ubicarFechaHabil(p_dat_fecha, True, p_str_diasDisponibles)
        End Select
        Return p_dat_fecha
    End Function

    Public Shared Function f_dat_ubicarFechaHabil(ByVal p_dat_fecha As Date, ByVal p_bol_ant As Boolean, ByVal p_str_diasDisponibles As String) As Date
        ' Loads every holiday and steps one day at a time in the chosen direction until the
        ' weekday is in the available list and the date is not a holiday; a date that already
        ' qualifies is returned as is. The list must name at least one weekday for the loop to
        ' end.
        Dim dtt_fechasEsp As DataTable = gen_diaFestivo.f_dttgen_diaFestivos("", "", "", "")
        Dim dtw_fechasEsp As DataView = dtt_fechasEsp.DefaultView
        dtw_fechasEsp.RowStateFilter = DataViewRowState.CurrentRows
        dtw_fechasEsp.RowFilter = "fecha_ff= #" & p_dat_fecha.ToString("MM/dd/yyyy") & "#"

        Do While Not f_bol_esDiaDisponible(p_dat_fecha.DayOfWeek, p_str_diasDisponibles) Or dtw_fechasEsp.ToTable().Rows.Count > 0

            If p_bol_ant Then
                p_dat_fecha = p_dat_fecha.AddDays(-1)
            Else
                p_dat_fecha = p_dat_fecha.AddDays(1)
            End If
            dtw_fechasEsp.RowFilter = "fecha_ff= #" & p_dat_fecha.ToString("MM/dd/yyyy") & "#"
        Loop

        dtw_fechasEsp = Nothing
        Return p_dat_fecha
    End Function
    Private Shared Function f_bol_esDiaDisponible(ByVal p_int_dia As Integer, ByVal p_str_diasDisponibles As String)
        Dim bol_esdisponible As Boolean = False
        Dim int_dia As Integer

        ' Each comma-separated entry is converted to an integer and compared with DayOfWeek
        ' (Sunday = 0), so "1,2,3,4,5" allows Monday to Friday.
        For Each dia As String In p_str_diasDisponibles.Split(",")
            int_dia = dia
            If int_dia = p_int_dia Then
                bol_esdisponible = True
            End If
        Next

        Return bol_esdisponible
    End Function

#End Region
#Region "Metodos para actualizacion automatica"
    ''' <summary>
    ''' Verifica si tiene OT programadas después la fecha indicada
    ''' </summary>
    ''' <param name="p_int_contrato"></param>
    ''' <param name="p_dat_fechaFin"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function f_bol_otsContrato(ByVal p_int_contrato As Integer, ByVal p_dat_fechaFin As Date, ByVal p_str_eid As String) As Boolean
        Dim bol_otsProgramadas As Boolean = False

        ' True when any active visit of an active contract equipment in the contract is dated
        ' after the given date and already has an OT.
        Dim dtt_OT As DataTable = cnt_visitaFija.f_dttcnt_visitaFijas(" fecha_ff>" & Idae.f_str_fechaBD(p_dat_fechaFin) & " and  active= 1 and " _
                                                                      & "[id_documento.ot]>0  and id_contratoEquipo in(select id from cnt_contratoEquipo where active=1 and id_contrato=" & p_int_contrato & ")", "", _
                                       "id,equ_equipo_id as 'id_equipo',[id_documento.ot],fecha_ff", p_str_eid)


        If Not dtt_OT Is Nothing AndAlso dtt_OT.Rows.Count > 0 Then
            bol_otsProgramadas = True
        End If
        Return bol_otsProgramadas
    End Function
    Public Shared Sub s_enviarcorreosVisitas(ByVal p_int_usuario As Integer, ByVal p_str_eid As String)
        Try


            Dim inmail As New samm_notificacion.Correo(Aplicacion.f_str_sitioWeb, p_str_eid)
            Dim str_err As String = ""
            Dim dtt_visitas As New DataTable
            ' Visits with no reminder recorded whose date minus the contract's diascumplimiento
            ' falls today, or within the five days before now, so a run that missed a day still
            ' picks them up.
            dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas(" correoRecordatorio='' and ( ((fecha_ff-(select top 1 diascumplimiento from cnt_contrato where id=cnt_contratoequipo_id_contrato))>=" & _
                                                              Idae.f_str_fechaBD_hora(New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)) & _
                                                              " and (fecha_ff-(select top 1 diascumplimiento from cnt_contrato where id=cnt_contratoequipo_id_contrato))<=" & _
                                                              Idae.f_str_fechaBD_hora(New Date(Now.Year, Now.Month, Now.Day, 23, 59, 59)) & _
                                                              " )or( (fecha_ff-(select top 1 diascumplimiento from cnt_contrato where id=cnt_contratoequipo_id_contrato))>= getdate()-5 and (fecha_ff-(select top 1 diascumplimiento from cnt_contrato where id=cnt_contratoequipo_id_contrato))< getdate() ))" _
                                                              , "", "", "")

            If Not dtt_visitas Is Nothing AndAlso dtt_visitas.Rows.Count > 0 Then
                Dim dtt_visitasbd As DataTable = dtt_visitas

                Dim obj_visita As cnt_visitaFija
                For Each drw_visita As DataRow In dtt_visitas.Rows
                    obj_visita = New cnt_visitaFija(CInt(drw_visita("id")), p_int_usuario)
                    ' Each visit is saved once before sending, then the reminder is mailed.
                    obj_visita.f_strActualizar() 'Para generar el nuevo uid, si no las visitas quedan con uid en blanco
                    str_err = inmail.f_str_envioCorreoVisita(obj_visita, p_str_eid, obj_visita.f_str_getUid, p_int_usuario)
                    ' Only a reply containing ok marks the visit: the stored value is the current
                    ' time, a bar and the second bar-separated part of the reply, which keeps the
                    ' visit out of later runs.
                    If str_err.Contains("ok") Then
                        obj_visita.a_str_correoRecordatorio = Now & "|" & str_err.Split("|")(1)
                        obj_visita.f_strActualizar()
                    End If
                    str_err = ""
                Next

                dtt_visitasbd = Nothing
            End If
        Catch ex As Exception
            ' Rethrows the caught exception to the caller.
            Throw ex
        End Try
    End Sub

#End Region
#Region "Crear Contrato"
    ''' <summary>
    ''' Saves a contract header: p_int_regSeleccionado 0 inserts a new contract, any other value
    ''' updates that contract, and on return it holds the contract's id. An end date not after the
    ''' start stops the save and returns the fechaInvalida message.
    ''' </summary>
    Public Function f_str_crearContrato(ByRef p_int_regSeleccionado As Integer, ByVal p_str_contrato As String, ByVal p_str_contratoCodigo As String, _
                                          ByVal p_str_numero As String, ByVal p_dat_inicio As Date, _
                                          ByVal p_dat_fin As Date, ByVal p_str_condiciones As String, ByVal p_int_periodoContrato As Integer, _
                                          ByVal p_int_tercero As Integer, ByVal p_int_terceroServicio As Integer, ByVal p_int_tipoContrato As Integer, _
                                          ByVal p_int_diasCumplimiento As Integer, ByVal p_int_alquiler As Integer, _
                                          ByVal p_dbl_totalContrato As Double, ByVal p_dbl_presupuesto As Double, _
                                          ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        Dim str_err As String = ""

        Dim obj_contrato As New cnt_contrato(p_int_regSeleccionado, p_int_usuario)

        obj_contrato.a_str_contrato = p_str_contrato
        obj_contrato.a_str_contrato_codigo = p_str_contratoCodigo
        obj_contrato.a_str_numero = p_str_numero
        obj_contrato.a_dbl_totalContrato = p_dbl_totalContrato
        obj_contrato.a_dbl_presupuesto = p_dbl_presupuesto
        obj_contrato.a_dat_fechaInicio_ff = p_dat_inicio
        obj_contrato.a_dat_fechaFin_ff = p_dat_fin

        If obj_contrato.a_dat_fechaFin_ff <= obj_contrato.a_dat_fechaInicio_ff Then
            str_err = Aplicacion.f_str_textoRecurso("res_mensajes", "fechaInvalida")
        End If

        If str_err = "" Then
            obj_contrato.a_int_diasCumplimiento = p_int_diasCumplimiento
            obj_contrato.a_str_condiciones = p_str_condiciones
            obj_contrato.a_int_id_periodoContrato = p_int_periodoContrato
            obj_contrato.a_int_id_tercero = p_int_tercero
            obj_contrato.a_int_id_tipoContrato = p_int_tipoContrato
            obj_contrato.a_int_id_documento_alquiler = p_int_alquiler

            ' A service provider is also validated as a contact, and any problem is added as a
            ' nuevoUsuario message.
            If p_int_terceroServicio > 0 Then
                obj_contrato.a_int_id_tercero_servicio = p_int_terceroServicio
                Dim str_errAuxiliar As String = ""
                str_errAuxiliar = Tercero.f_str_validarContacto(obj_contrato.a_int_id_tercero_servicio, p_str_eid, p_str_uid, p_int_usuario)
                If str_errAuxiliar <> "" Then
                    str_err &= "<br/>" & Aplicacion.f_str_textoRecurso("res_mensajes", "nuevoUsuario") & ": " & str_errAuxiliar
                End If
            End If

            If p_int_regSeleccionado = 0 Then
                str_err = obj_contrato.f_strInsertar(p_str_uid, p_str_eid)
            Else
                str_err = obj_contrato.f_strActualizar()
            End If

            If str_err <> "" Then
                ' The save's error text is appended to the errorGuardar key before the resource
                ' lookup.
                str_err = Aplicacion.f_str_textoRecurso("res_mensajes", "errorGuardar" & str_err)
            End If

            If p_int_regSeleccionado <> obj_contrato.a_int_id Then
                p_int_regSeleccionado = obj_contrato.a_int_id
            End If

        End If

        Return str_err
    End Function

#End Region

#Region "ConsultarVisitas"
    ''' <summary>
    ''' Acts only when the actualizarVisitas parameter lists the horometroEquipo trace type. Each
    ''' active contract equipment of the equipment whose average differs from the equipment's hourly
    ''' average is updated and rebuilt at position 0, once per active detail of its contract, with
    ''' periodic adjustment following the detail's porTrabajo flag. Exceptions come back as message
    ''' text.
    ''' </summary>
    Public Function f_str_actualizarVisitasEquipo(ByVal p_obj_equipo As equ_equipo, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String)
        Dim str_err As String = ""
        Dim dtt_contratos As DataTable = cnt_contratoEquipo.f_dttcnt_contratoEquipos("active=1 and id_equipo=" & p_obj_equipo.a_int_id, "", "id,id_contrato,id_equipo", "")
        Dim obj_contratoEquipo As cnt_contratoEquipo = Nothing
        Dim dtt_contratosDetalleVisita As DataTable = Nothing
        Dim str_opcionHorometroAutomatico As String = Aplicacion.f_str_parametroGeneral(enu_config.actualizarVisitas.ToString, "con", p_str_eid)
        Dim bol_esHorometro As Boolean = False
        For Each str_item As String In str_opcionHorometroAutomatico.Split(",")
            If str_item <> "" Then
                bol_esHorometro = CType(CInt(str_item), enu_tipoTraza).Equals(enu_tipoTraza.horometroEquipo)
                If bol_esHorometro Then
                    Exit For
                End If
            End If
        Next


        If Not dtt_contratos Is Nothing And dtt_contratos.Rows.Count > 0 Then
            dtt_contratosDetalleVisita = cnt_contratoDetalleVisita.f_dttcnt_contratoDetalleVisitas("active=1 and id_contrato in (" & Miscelanea.f_str_campoToComas(dtt_contratos, "id_contrato", ",") & ")", _
                                                                                                            "", "", "")
        End If

        If bol_esHorometro Then
            Try
                For Each drw_contrato As DataRow In dtt_contratos.Rows
                    obj_contratoEquipo = New cnt_contratoEquipo(CInt(drw_contrato("id")), p_int_usuario)

                    If Not (obj_contratoEquipo.a_dbl_promedio.Equals(p_obj_equipo.a_dbl_promedioHoras)) Then
                        obj_contratoEquipo.a_dbl_promedio = p_obj_equipo.a_dbl_promedioHoras
                        str_err = obj_contratoEquipo.f_strActualizar()

                        'Reprogramar las visitas por trabajo
                        If Not dtt_contratosDetalleVisita Is Nothing Then
                            dtt_contratosDetalleVisita.DefaultView.RowFilter = "id_contrato =" & drw_contrato("id_contrato")
                            If dtt_contratosDetalleVisita.DefaultView.ToTable().Rows.Count > 0 Then
                                For Each drw As DataRow In dtt_contratosDetalleVisita.DefaultView.ToTable().Rows
                                    s_ajustarCronograma(obj_contratoEquipo, p_int_usuario, CBool(drw("portrabajo")), 0, p_str_uid, p_str_eid, p_str_eid, p_str_eid)
                                Next
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                str_err = ex.Message
            End Try

        End If
        Return str_err
    End Function
#End Region


    ''' <summary>
    ''' Automatic programme: for each equipment and each tempario of its catalog, it asks
    ''' f_dat_ProgramacionFecha for a slot month by month, inserts a usage-based visit there and
    ''' updates the counters in the configuration dataset, which steer later slot searches. Returns
    ''' ModelosNoConfiguradosContrato when no catalog of the contract has temparios.
    ''' </summary>
    Public Shared Function f_str_GenerarProgramacionAutomatica(ByVal p_obj_detalleVisita As cnt_contratoDetalleVisita, ByVal p_obj_contrato As cnt_contrato, ByVal p_dtt_equipos As DataTable, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim dat_visita As Date
        Dim str_proceso As String = ""

        Dim ds_mentenimientos As DataSet
        Dim dtt_contratoEquipo As DataTable
        Dim dtt_calendario As DataTable
        Dim dtt_temarios As DataTable
        Dim dtt_temariosUnicos As DataTable
        Dim int_mesesTotal As Integer = 0

        ' Temparios of every catalog used by active equipment in the contract, shortest day period
        ' first; the unique rows give each tempario's period and estimated duration, and the
        ' holidays span the contract's years.
        dtt_temarios = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios(" [id_catalogo.equipo] in (select [id_catalogo.equipo] from equ_equipo inner join cnt_contratoequipo on  equ_equipo.id= cnt_contratoequipo.id_equipo and equ_equipo.active=1 and cnt_contratoequipo.active=1 and cnt_contratoequipo.id_contrato=" & p_obj_detalleVisita.a_int_id_contrato & "   )", " [cat_catalogo.tempario_periododias] asc ", "", p_str_eid)
        dtt_temariosUnicos = dtt_temarios.DefaultView.ToTable(True, "id_catalogo.tempario", "cat_catalogo.tempario_periododias", "cat_catalogo.tempario_duracionEstimada")
        dtt_calendario = gen_diaFestivo.f_dttgen_diaFestivos("YEAR(fecha_ff)>= " & p_obj_contrato.a_dat_fechaInicio_ff.Year & " and YEAR(fecha_ff)<= " & p_obj_contrato.a_dat_fechaFin_ff.Year & " and active=1", "", "", p_str_eid)
        dtt_contratoEquipo = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato in(" & p_obj_detalleVisita.a_int_id_contrato & ")", "id_equipo asc", "", p_str_eid)

        If dtt_temarios.Rows.Count > 0 Then

            ' Each equipment takes its tempario count from the configuration step, and equipment
            ' are processed with the most temparios first so they claim days before the others.
            p_dtt_equipos.Columns.Add("CanTemparios", GetType(Integer))
            ds_mentenimientos = f_ds_crearConfiguraciondeVisitas(dtt_contratoEquipo, dtt_temarios)

            For Each drw_Equipo As DataRow In p_dtt_equipos.Rows
                drw_Equipo("CanTemparios") = 0

                If dtt_contratoEquipo.Select("id_equipo in(" & drw_Equipo("id_equipo") & ")").Length > 0 Then
                    drw_Equipo("CanTemparios") = dtt_contratoEquipo.Select("id_equipo in(" & drw_Equipo("id_equipo") & ")")(0)("CanTemparios")
                End If
            Next

            p_dtt_equipos.DefaultView.Sort = "CanTemparios desc"

            For Each drw_equipo As DataRow In p_dtt_equipos.DefaultView.ToTable().Rows
                dtt_contratoEquipo.DefaultView.RowFilter = "id_equipo in(" & drw_equipo("id_equipo") & ")"

                dtt_temarios.DefaultView.RowFilter = "id_catalogo.equipo in(" & Miscelanea.f_str_campoToComas(dtt_contratoEquipo.DefaultView.ToTable(True, "equ_equipo_id_catalogo.equipo"), "equ_equipo_id_catalogo.equipo", ",") & ")"
                dtt_temariosUnicos.DefaultView.RowFilter = "id_catalogo.tempario in (" & Miscelanea.f_str_campoToComas(dtt_temarios.DefaultView.ToTable(True, "id_catalogo.tempario"), "id_catalogo.tempario", ",") & ")"

                For Each drw_tempario As DataRow In dtt_temariosUnicos.DefaultView.ToTable().Rows
                    Dim obj_visita As cnt_visitaFija
                    dat_visita = p_obj_contrato.a_dat_fechaInicio_ff
                    obj_visita = New cnt_visitaFija(p_int_usuario)

                    int_mesesTotal = 0
                    ds_mentenimientos.Tables("Configuracion").DefaultView.RowFilter = "id_tempario=" & drw_tempario("id_catalogo.tempario")
                    Dim ts As TimeSpan = p_obj_contrato.a_dat_fechaFin_ff - p_obj_contrato.a_dat_fechaInicio_ff
                    ' Months are approximated as days / 30, so a 365-day contract allows at most
                    ' 12 searches per equipment and tempario.
                    int_mesesTotal = CInt(ts.Days / 30)
                    Dim dtt_Visita As DataTable = cnt_visitaFija.f_dtt_visitasProgramadas(p_obj_detalleVisita.a_int_id_contrato)

                    For i As Integer = 1 To int_mesesTotal
                        ' Returns Nothing (the default Date) when no slot is found before the
                        ' contract end.
                        dat_visita = f_dat_ProgramacionFecha(p_obj_detalleVisita, dtt_Visita, _
                                                            p_obj_contrato.a_dat_fechaInicio_ff, CInt(drw_tempario("id_catalogo.tempario")), CDbl(drw_tempario("cat_catalogo.tempario_duracionEstimada")), _
                                                            p_obj_contrato.a_dat_fechaFin_ff, dat_visita, _
                                                            CInt(drw_equipo("id_equipo")), dtt_contratoEquipo.DefaultView.ToTable().Rows(0)("id"), _
                                                            ds_mentenimientos, p_str_eid, dtt_calendario, False)

                        ' On success a usage-based visit is inserted and two counters rise: the
                        ' tempario's configured equipment and this equipment's count for the
                        ' tempario.
                        If dat_visita <> Nothing Then

                            obj_visita.a_bol_esPorTrabajo = True
                            obj_visita.a_int_id_contratoDetalleVisita = p_obj_detalleVisita.a_int_id
                            obj_visita.a_int_id_catalogo_tempario = CInt(drw_tempario("id_catalogo.tempario"))
                            obj_visita.a_int_id_contratoEquipo = dtt_contratoEquipo.DefaultView.ToTable().Rows(0)("id")
                            obj_visita.a_dat_fecha_ff = dat_visita
                            obj_visita.f_strInsertar(p_str_uid, p_str_eid)

                            Dim drws_temparios() As DataRow = ds_mentenimientos.Tables("Configuracion").Select("id_tempario=" & drw_tempario("id_catalogo.tempario"))
                            drws_temparios(0).Item("equiposConfigurados") += 1

                            Dim drwen() As DataRow = ds_mentenimientos.Tables("Distribucion").Select("id_equipo='" & drw_equipo("id_equipo").ToString & "'")
                            drwen(0).Item(drw_tempario("id_catalogo.tempario").ToString) += 1

                        End If

                        ' The next search starts 12 / periodoMes months later (periodoMes 4 gives
                        ' 3 months), or one month later when periodoMes is 1 or less. The loop
                        ' ends on a miss, when the contract end is passed, or once the equipment
                        ' has periodoMes visits of the tempario.
                        If dat_visita > p_obj_contrato.a_dat_fechaFin_ff Or dat_visita = Nothing Then
                            i = int_mesesTotal + 1
                        Else

                            If ds_mentenimientos.Tables("Configuracion").Select("id_tempario='" & drw_tempario("id_catalogo.tempario") & "'").Length > 0 Then

                                If CInt(ds_mentenimientos.Tables("Configuracion").Select("id_tempario='" & drw_tempario("id_catalogo.tempario") & "'")(0)("periodoMes")) > 1 Then
                                    dat_visita = dat_visita.AddMonths(CInt(12 / CInt(ds_mentenimientos.Tables("Configuracion").Select("id_tempario='" & drw_tempario("id_catalogo.tempario") & "'")(0)("periodoMes"))))
                                Else
                                    dat_visita = dat_visita.AddMonths(1)
                                End If

                            Else
                                dat_visita = dat_visita.AddMonths(1)
                            End If

                            ' The text is parsed back by CDate with the current culture, so it
                            ' lands on the first of the month when that culture reads the day
                            ' first.
                            dat_visita = CDate(dat_visita.ToString("01/MM/yyyy"))

                            If dat_visita > p_obj_contrato.a_dat_fechaFin_ff Or dat_visita = Nothing Then
                                i = int_mesesTotal + 1
                            End If

                        End If

                        If ds_mentenimientos.Tables("Distribucion").Select("id_equipo='" & drw_equipo("id_equipo").ToString & "'")(0).Item(drw_tempario("id_catalogo.tempario").ToString) = ds_mentenimientos.Tables("Configuracion").Select("id_tempario=" & drw_tempario("id_catalogo.tempario"))(0)("periodoMes") Then
                            Exit For
                        End If
                    Next

                Next
            Next
        Else
            str_proceso = "ModelosNoConfiguradosContrato"
        End If

        Return str_proceso
    End Function

    ''' <summary>
    ''' Finds a day for one visit: it prefers a day already holding visits with room left, then a
    ''' month with fewer visits of this tempario than numEquipoXmes, then the first free non-holiday
    ''' day. It returns Nothing when the result is on or after the contract end.
    ''' </summary>
    Private Shared Function f_dat_ProgramacionFecha(ByVal p_obj_detalleVisita As cnt_contratoDetalleVisita, ByVal p_dtt_visita As DataTable, ByVal p_dat_inicialContrato As Date, _
                                                  ByVal p_int_tempario As Integer, ByVal p_dbl_duracionRutina As Double, _
                                                  ByVal p_dat_finalContrato As Date, ByVal p_dat_fechaVisita As Date, ByVal p_int_equipo As Integer, ByVal p_int_contratoEquipo As Integer, _
                                                  ByRef p_ds_Configuraciones As DataSet, ByVal p_str_eid As String, ByVal p_dtt_festivos As DataTable, ByVal p_bol_corrimiento As Boolean) As Date

        Dim bol_MesValido As Boolean
        Dim dat_Fecha As Date = p_dat_fechaVisita
        Dim dat_iniciomes As Date
        Dim dat_finmes As Date
        Dim dat_horaInicio As Date
        Dim dat_horaFin As Date
        Dim int_duracionActividadDiaria As Double
        Dim dbl_horasDisponibles As Double
        Dim int_dias As Integer
        Dim obj_catalogo_tempario As cat_catalogo_tempario
        Dim str_horaFin As String
        Dim str_horaInicio As String
        Dim drw_visita As DataRow
        Dim dat_fechaMinimaVisita As Date
        Dim ts_jornada As TimeSpan

        ' A date past the contract end restarts at the contract start while the equipment still
        ' has fewer visits of this tempario than periodoMes.
        If p_dat_fechaVisita > p_dat_finalContrato And CDbl(p_ds_Configuraciones.Tables("Configuracion").Select("id_tempario='" & p_int_tempario & "'")(0)("periodoMes")) > CDbl(p_ds_Configuraciones.Tables("Distribucion").Select("id_equipo='" & p_int_equipo & "'")(0).Item(p_int_tempario.ToString)) Then
            dat_Fecha = p_dat_inicialContrato
        End If

        str_horaInicio = Aplicacion.f_str_parametroGeneral(enu_config.horaInicioProgramacion.ToString, "ots", p_str_eid)
        str_horaFin = Aplicacion.f_str_parametroGeneral(enu_config.horaFinProgramacion.ToString, "ots", p_str_eid)
        obj_catalogo_tempario = New cat_catalogo_tempario(p_int_tempario, -1)
        int_duracionActividadDiaria = 0
        dat_horaInicio = CDate(Date.Now.ToString("dd/MM/yyyy " & str_horaInicio))
        dat_horaFin = CDate(Date.Now.ToString("dd/MM/yyyy " & str_horaFin))

        ' Working hours are the whole hours between the configured start and end: 07:00 to 17:30
        ' gives 10. Minus a 2-hour tempario, int_duracionActividadDiaria is 8, the most a day may
        ' already hold.
        ts_jornada = dat_horaFin - dat_horaInicio
        dbl_horasDisponibles = ts_jornada.Hours

        ' The search month starts on the first of the date's month, but never before the contract
        ' start.
        dat_iniciomes = CDate(dat_Fecha.ToString("01/MM/yyyy"))
        If dat_iniciomes < p_dat_inicialContrato Then
            dat_iniciomes = CDate(p_dat_inicialContrato.ToString("dd/MM/yyyy"))
        End If

        int_dias = 180
        dat_finmes = CDate(dat_Fecha.AddMonths(1).ToString("01/MM/yyyy"))
        bol_MesValido = False
        int_duracionActividadDiaria = dbl_horasDisponibles - obj_catalogo_tempario.a_dbl_duracionEstimada

        If p_dtt_visita.Rows.Count > 0 Then
            'Visitas anteriores
            'Sumar al primer dia disponible la duracion de ot en la misma fechas
            If obj_catalogo_tempario.a_int_periodoDias >= 180 Then
                If obj_catalogo_tempario.a_int_periodoDias < 360 Then
                    int_dias = 30
                End If

                p_dtt_visita.DefaultView.Sort = "fecha_ff " & IIf(obj_catalogo_tempario.a_int_periodoDias < 360, "asc", "desc")

                'Busqueda de disponibilidad en el mes
                p_dtt_visita.DefaultView.RowFilter = "id_contratoEquipo='" & p_int_contratoEquipo & "' and  fecha_ff>#" & p_dat_fechaVisita.ToString("MM/dd/yyyy 00:00:00") & "# and cat_catalogo.tempario_periododias='" & int_dias & "' and  totalDia<='" & int_duracionActividadDiaria.ToString().Replace(",", ".") & "'"
                If p_dtt_visita.DefaultView.ToTable().Rows.Count > 0 Then

                    For Each drw_visita In p_dtt_visita.DefaultView.ToTable(True, "fecha_ff", "totalDia").Rows
                        If p_dbl_duracionRutina + CDbl(drw_visita("totaldia")) <= dbl_horasDisponibles And f_bol_fechadisponible(p_obj_detalleVisita.a_int_id_contrato, p_dtt_visita, CDate(drw_visita("fecha_ff")), p_dbl_duracionRutina, p_dtt_festivos, CInt(dbl_horasDisponibles), p_str_eid) = True Then
                            dat_Fecha = CDate(drw_visita("fecha_ff"))
                            Return dat_Fecha 'salir y buscar otro equipo
                        End If
                    Next


                End If
            End If

            ' Otherwise it walks month by month from the visit's month while the next month start
            ' is inside the contract, until a month holds fewer visits of this tempario than
            ' numEquipoXmes.
            bol_MesValido = f_bol_MesDisponibleTempario(p_dtt_visita, p_ds_Configuraciones, dat_iniciomes, dat_finmes, p_int_tempario)

            Do While Not bol_MesValido And dat_iniciomes.AddMonths(1) >= p_dat_inicialContrato And dat_iniciomes.AddMonths(1) <= p_dat_finalContrato
                dat_iniciomes = dat_finmes
                dat_finmes = CDate(dat_iniciomes.AddMonths(1).ToString("01/MM/yyyy"))
                bol_MesValido = f_bol_MesDisponibleTempario(p_dtt_visita, p_ds_Configuraciones, dat_iniciomes, dat_finmes, p_int_tempario)
            Loop

            dat_Fecha = Nothing
            bol_MesValido = f_bol_MesDisponibleTempario(p_dtt_visita, p_ds_Configuraciones, dat_iniciomes, dat_finmes, p_int_tempario)
            ' In that month it tries days already holding visits with room, latest first, and
            ' takes the first that passes f_bol_fechadisponible.
            If bol_MesValido Then
                p_dtt_visita.DefaultView.Sort = "fecha_ff desc"
                'esta valida con visita de ese mes
                p_dtt_visita.DefaultView.RowFilter = " totalDia<='" & int_duracionActividadDiaria.ToString().Replace(",", ".") & "' and  fecha_ff>=#" & dat_iniciomes.ToString("MM/dd/yyyy 00:00:00") & "# and  fecha_ff<#" & dat_finmes.ToString("MM/dd/yyyy 00:00:00") & "#"

                If p_dtt_visita.DefaultView.ToTable().Rows.Count > 0 Then
                    If dat_Fecha = Nothing Then

                        For Each drw_visita In p_dtt_visita.DefaultView.ToTable(True, "fecha_ff", "totalDia").Rows
                            If p_dbl_duracionRutina + CDbl(drw_visita("totaldia")) <= dbl_horasDisponibles And f_bol_fechadisponible(p_obj_detalleVisita.a_int_id_contrato, p_dtt_visita, CDate(drw_visita("fecha_ff")), p_dbl_duracionRutina, p_dtt_festivos, CInt(dbl_horasDisponibles), p_str_eid) = True Then
                                dat_Fecha = CDate(drw_visita("fecha_ff"))
                                Exit For
                            End If
                        Next

                    End If
                End If
            End If

        Else
            dat_Fecha = Nothing
        End If

        ' Fallback: the month walk is repeated, and in the chosen month the earliest day whose
        ' booked hours leave room is taken. With no such day it starts the day after the month's
        ' latest visit (or at the month start) and moves forward to the first day that passes
        ' f_bol_fechadisponible; with no visits at all this is the first non-holiday day.
        If dat_Fecha = Nothing Then

            dat_Fecha = p_dat_fechaVisita

            If dat_iniciomes < p_dat_inicialContrato Then
                dat_iniciomes = CDate(p_dat_inicialContrato.ToString("dd/MM/yyyy"))
            End If

            If p_dat_fechaVisita > p_dat_finalContrato And CDbl(p_ds_Configuraciones.Tables("Configuracion").Select("id_tempario='" & p_int_tempario & "'")(0)("periodoMes")) > CDbl(p_ds_Configuraciones.Tables("Distribucion").Select("id_equipo='" & p_int_equipo & "'")(0).Item(p_int_tempario.ToString)) Then
                dat_Fecha = p_dat_inicialContrato
            End If

            dat_finmes = CDate(dat_iniciomes.AddMonths(1).ToString("01/MM/yyyy"))
            bol_MesValido = f_bol_MesDisponibleTempario(p_dtt_visita, p_ds_Configuraciones, dat_iniciomes, dat_finmes, p_int_tempario)

            Do While Not bol_MesValido And dat_iniciomes >= p_dat_inicialContrato And dat_finmes <= p_dat_finalContrato
                If bol_MesValido = False Then
                    dat_iniciomes = CDate(dat_iniciomes.AddMonths(1).ToString("01/MM/yyyy"))
                    dat_finmes = CDate(dat_iniciomes.AddMonths(1).ToString("01/MM/yyyy"))
                    bol_MesValido = f_bol_MesDisponibleTempario(p_dtt_visita, p_ds_Configuraciones, dat_iniciomes, dat_finmes, p_int_tempario)
                End If

            Loop

            p_dtt_visita.DefaultView.Sort = "fecha_ff asc"
            p_dtt_visita.DefaultView.RowFilter = " totalDia<='" & int_duracionActividadDiaria.ToString().Replace(",", ".") & "' and  fecha_ff>=#" & dat_iniciomes.ToString("MM/dd/yyyy 00:00:00") & "# and  fecha_ff<#" & dat_finmes.ToString("MM/dd/yyyy 00:00:00") & "#"
            If p_dtt_visita.DefaultView.ToTable().Rows.Count > 0 Then
                'Sin visita pasada se posiciona
                'cuando tiene visitas se posiciona en el utimo dia disponible posible
                dat_Fecha = CDate(p_dtt_visita.DefaultView.ToTable().Rows(0)("fecha_ff"))
            Else
                p_dtt_visita.DefaultView.Sort = "fecha_ff desc"
                p_dtt_visita.DefaultView.RowFilter = " fecha_ff>=#" & dat_iniciomes.ToString("MM/dd/yyyy 00:00:00") & "# and  fecha_ff<#" & dat_finmes.ToString("MM/dd/yyyy 00:00:00") & "#"

                'busca disponibilidad desde la visita previa a la fecha que mas se acerca al final del mes
                If p_dtt_visita.DefaultView.ToTable().Rows.Count > 0 Then
                    dat_fechaMinimaVisita = CDate(p_dtt_visita.DefaultView.ToTable().Rows(0)("fecha_ff"))
                    dat_iniciomes = dat_fechaMinimaVisita.AddDays(1)
                End If

                Do While Not f_bol_fechadisponible(p_obj_detalleVisita.a_int_id_contrato, p_dtt_visita, dat_iniciomes, p_dbl_duracionRutina, p_dtt_festivos, CInt(dbl_horasDisponibles), p_str_eid)
                    dat_iniciomes = dat_iniciomes.AddDays(1)
                Loop

                If f_bol_fechadisponible(p_obj_detalleVisita.a_int_id_contrato, p_dtt_visita, dat_iniciomes, p_dbl_duracionRutina, p_dtt_festivos, CInt(dbl_horasDisponibles), p_str_eid) Then
                    dat_Fecha = dat_iniciomes
                End If
            End If

        End If


        ' A date on or after the contract end becomes Nothing, which callers treat as no slot.
        If dat_Fecha >= p_dat_finalContrato Then
            dat_Fecha = Nothing
        End If


        Return dat_Fecha
    End Function
    ''' <summary>
    ''' A date is available when it is not a holiday and, when any visits exist, the rutine's
    ''' duration plus the hours already booked that day stays within the working hours: 3 hours on a
    ''' day with 6 booked fits a 10-hour day. Only the first visit row dated that day supplies the
    ''' booked hours.
    ''' </summary>
    Private Shared Function f_bol_fechadisponible(ByVal p_int_contrato As Integer, ByVal p_dtt_visita As DataTable, ByVal p_dat_FechaAValidar As Date, ByVal p_dbl_duracionRutina As Double, ByVal p_dtt_festivos As DataTable, ByVal p_int_DuracionActividadDiaria As Integer, ByVal p_str_eid As String) As Boolean
        'Debe validar que en la fecha seleccionada despues de adicionarle la duración de la rutian seleccionada la fecha final de esa rutina sea menor o igual a la fecha final de la disponibilidad y a su ves que no se sobrepase la disponibilidad del equipo

        f_bol_fechadisponible = False
        Dim bol_visita As Boolean = True
        Dim bol_esValidoPorTemporada As Boolean = True

        'Garantiza que la fecha no sea un dia festivo
        p_dtt_festivos.DefaultView.RowFilter = "fecha_ff =#" & p_dat_FechaAValidar.ToString("MM/dd/yyyy 00:00:00") & "#"

        bol_esValidoPorTemporada = p_dtt_festivos.DefaultView.ToTable().Rows.Count = 0

        'Se añade un validador que en la fecha seleccionada de disponibilidad +la duracion de rutiana se sobre pase.
        If p_dtt_visita.Rows.Count > 0 Then

            Dim int_duracionRutinas As Double = 0

            'Garantiza que se incluyan sobre las ultimas visitas que se dan en un dia a partir de la visita inmediatamente superior a un mes a la del contrato
            If p_dtt_visita.Select("fecha_ff=#" & p_dat_FechaAValidar.ToString("MM/dd/yyyy 00:00:00") & "#").Length > 0 Then
                int_duracionRutinas = CDbl(p_dtt_visita.Select("fecha_ff=#" & p_dat_FechaAValidar.ToString("MM/dd/yyyy 00:00:00") & "#")(0)("totalDia"))
            End If

            bol_visita = p_dbl_duracionRutina + int_duracionRutinas <= p_int_DuracionActividadDiaria

        End If

        Return bol_esValidoPorTemporada And bol_visita
    End Function

    ''' <summary>
    ''' Automatic-strategy move: the same four flag combinations as f_str_ejecutarCorrimiento, but
    ''' each visit's new date comes from the slot search f_dat_ProgramacionFecha instead of a fixed
    ''' shift.
    ''' </summary>
    Public Shared Function f_str_corrimientoAutomatico(ByVal p_bol_corrimientoEquipos As Boolean, ByVal p_bol_corrimientoVisitas As Boolean, ByVal p_int_idRegistro As Integer, ByVal p_int_usuarioActual As Integer, ByVal p_dat_fechaSeleccionada As Date, ByVal p_str_licencia As String, ByVal p_str_empresaActual As String) As String

        Dim int_dias As Integer
        Dim str_err As String = ""
        Dim obj_visita As New cnt_visitaFija(p_int_idRegistro, p_int_usuarioActual)
        Dim obj_detalleVisita As New cnt_contratoDetalleVisita(obj_visita.a_int_id_contratoDetalleVisita, p_int_usuarioActual)
        Dim obj_temparario As New cat_catalogo_tempario(obj_visita.a_int_id_catalogo_tempario, p_int_usuarioActual)
        Dim obj_contratoEquipo As New cnt_contratoEquipo(obj_visita.a_int_id_contratoEquipo, p_int_usuarioActual)
        Dim obj_contrato As New cnt_contrato(obj_contratoEquipo.a_int_id_contrato, p_int_usuarioActual)
        Dim obj_contrato1 As cnt_visitaFija
        Dim dat_fechaVisita As Date

        int_dias = DateDiff(DateInterval.Day, obj_visita.a_dat_fecha_ff, p_dat_fechaSeleccionada, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        'Visitas
        Dim dtt_calendario As DataTable
        ' Loads the search context once for all moves: holidays in the contract's years, the
        ' catalog temparios, this equipment's contract rows with the configuration dataset, and
        ' every visit of the contract within its dates.
        dtt_calendario = gen_diaFestivo.f_dttgen_diaFestivos("YEAR(fecha_ff)>= " & obj_contrato.a_dat_fechaInicio_ff.Year & " and YEAR(fecha_ff)<= " & obj_contrato.a_dat_fechaFin_ff.Year & " and active=1", "", "", p_str_empresaActual)
        Dim dtt_temarios2 As DataTable = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.equipo] in(select  [equ_equipo_id_catalogo.equipo] from view_cnt_contratoequipo where id_contrato=" & obj_contratoEquipo.a_int_id_contrato & ")", "", "", p_str_empresaActual)
        Dim dtt_contratoEquipo As DataTable = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_equipo=" & obj_contratoEquipo.a_int_id_equipo & " and id_contrato in(" & obj_contratoEquipo.a_int_id_contrato & ")", "id_equipo asc", "", p_str_empresaActual)
        Dim ds_mentenimientos As DataSet = f_ds_crearConfiguraciondeVisitas(dtt_contratoEquipo, dtt_temarios2)
        Dim dtt_visitas2 As DataTable = cnt_visitaFija.f_dttcnt_visitaFijas(" cnt_contratoDetalleVisita_id_contrato in(" & obj_detalleVisita.a_int_id_contrato & ") and cast(fecha_ff as date)>=" & Idae.f_str_fechaBD(obj_contrato.a_dat_fechaInicio_ff) & " and cast(fecha_ff as date)<=" & Idae.f_str_fechaBD(obj_contrato.a_dat_fechaFin_ff), "", "", p_str_empresaActual)

        If p_bol_corrimientoEquipos Then
            If p_bol_corrimientoVisitas Then
                ' The selected date is passed both as the contract start and as the wanted date,
                ' so the search never goes back before it.
                obj_visita.a_dat_fecha_ff = f_dat_ProgramacionFecha(obj_detalleVisita, dtt_visitas2, p_dat_fechaSeleccionada, _
                                                obj_visita.a_int_id_catalogo_tempario, obj_temparario.a_dbl_duracionEstimada, obj_contrato.a_dat_fechaFin_ff, p_dat_fechaSeleccionada, _
                                                obj_contratoEquipo.a_int_id_equipo, obj_visita.a_int_id_contratoEquipo, _
                                                ds_mentenimientos, p_str_empresaActual, dtt_calendario, True)
                str_err = obj_visita.f_strActualizar()

                dat_fechaVisita = obj_visita.a_dat_fecha_ff

                Dim dtt_visitas As DataTable
                ' Later visits of the same detail, shortest period first. Each one is placed again
                ' by the slot search starting from its own stored date, and the selected visit's
                ' tempario duration is used for all of them.
                dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("fecha_ff>" & Idae.f_str_fechaBD(obj_visita.a_dat_fecha_ff) & _
                                                           "and id_contratoDetalleVisita=" & obj_visita.a_int_id_contratoDetalleVisita, " [cat_catalogo.tempario_periodoDias] asc ", "id", p_str_empresaActual)

                For Each row As DataRow In dtt_visitas.Rows

                    obj_contrato1 = New cnt_visitaFija(CInt(row("id")), p_int_usuarioActual)
                    dat_fechaVisita = obj_contrato1.a_dat_fecha_ff
                    dat_fechaVisita = dat_fechaVisita.AddDays(int_dias)

                    dat_fechaVisita = f_dat_ProgramacionFecha(obj_detalleVisita, dtt_visitas2, p_dat_fechaSeleccionada, _
                                                obj_contrato1.a_int_id_catalogo_tempario, obj_temparario.a_dbl_duracionEstimada, obj_contrato.a_dat_fechaFin_ff, obj_contrato1.a_dat_fecha_ff, _
                                                obj_contratoEquipo.a_int_id_equipo, obj_contrato1.a_int_id_contratoEquipo, _
                                                ds_mentenimientos, p_str_empresaActual, dtt_calendario, True)

                    ' Only dates after the contract start (exclusive) and up to the end are saved;
                    ' any other real date deactivates the visit, and Nothing leaves it unchanged.
                    If dat_fechaVisita > obj_contrato.a_dat_fechaInicio_ff And dat_fechaVisita <= obj_contrato.a_dat_fechaFin_ff Then
                        obj_contrato1.a_dat_fecha_ff = dat_fechaVisita
                        obj_contrato1.f_strActualizar()
                    Else
                        If dat_fechaVisita <> Nothing Then
                            obj_contrato1.a_bol_active = False
                            obj_contrato1.f_strActivar()
                        End If
                    End If

                Next

            Else

                ' Equipment without visits: the visits of the same detail on the selected visit's
                ' day are placed again through the slot search.
                Dim dtt_visitas As DataTable
                dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("fecha_ff>=" & Idae.f_str_fechaBD(obj_visita.a_dat_fecha_ff) & _
                                                                  " and fecha_ff <" & Idae.f_str_fechaBD(obj_visita.a_dat_fecha_ff.AddDays(1)) & _
                                                                  "and id_contratoDetalleVisita=" & obj_visita.a_int_id_contratoDetalleVisita, "[cat_catalogo.tempario_periodoDias] asc", _
                    "id", p_str_empresaActual)

                dat_fechaVisita = p_dat_fechaSeleccionada

                For Each row As DataRow In dtt_visitas.Rows
                    obj_contrato1 = New cnt_visitaFija(CInt(row("id")), p_int_usuarioActual)
                    dat_fechaVisita = obj_contrato1.a_dat_fecha_ff
                    dat_fechaVisita = dat_fechaVisita.AddDays(int_dias)

                    dat_fechaVisita = f_dat_ProgramacionFecha(obj_detalleVisita, dtt_visitas2, p_dat_fechaSeleccionada, _
                                                obj_contrato1.a_int_id_catalogo_tempario, obj_temparario.a_dbl_duracionEstimada, obj_contrato.a_dat_fechaFin_ff, obj_contrato1.a_dat_fecha_ff, _
                                                obj_contratoEquipo.a_int_id_equipo, obj_contrato1.a_int_id_contratoEquipo, _
                                                ds_mentenimientos, p_str_empresaActual, dtt_calendario, True)

                    If dat_fechaVisita > obj_contrato.a_dat_fechaInicio_ff And dat_fechaVisita <= obj_contrato.a_dat_fechaFin_ff Then
                        obj_contrato1.a_dat_fecha_ff = dat_fechaVisita
                        obj_contrato1.f_strActualizar()
                    Else
                        If dat_fechaVisita <> Nothing Then
                            obj_contrato1.a_bol_active = False
                            obj_contrato1.f_strActivar()
                        End If
                    End If

                Next
            End If

        Else
            ' Visits without equipment: the selected visit and the later visits of the same
            ' contract equipment are placed again.
            If p_bol_corrimientoVisitas Then

                obj_visita.a_dat_fecha_ff = f_dat_ProgramacionFecha(obj_detalleVisita, dtt_visitas2, p_dat_fechaSeleccionada, _
                                                obj_visita.a_int_id_catalogo_tempario, obj_temparario.a_dbl_duracionEstimada, obj_contrato.a_dat_fechaFin_ff, p_dat_fechaSeleccionada, _
                                                obj_contratoEquipo.a_int_id_equipo, obj_visita.a_int_id_contratoEquipo, _
                                                ds_mentenimientos, p_str_empresaActual, dtt_calendario, True)

                str_err = obj_visita.f_strActualizar()

                dat_fechaVisita = obj_visita.a_dat_fecha_ff

                Dim dtt_visitas As DataTable
                dtt_visitas = cnt_visitaFija.f_dttcnt_visitaFijas("fecha_ff>" & Idae.f_str_fechaBD(obj_visita.a_dat_fecha_ff) & _
                                                           "and id_contratoequipo=" & obj_visita.a_int_id_contratoEquipo, " [cat_catalogo.tempario_periodoDias] asc ", _
                                                           "id", p_str_empresaActual)


                For Each row As DataRow In dtt_visitas.Rows

                    obj_contrato1 = New cnt_visitaFija(CInt(row("id")), p_int_usuarioActual)
                    dat_fechaVisita = obj_contrato1.a_dat_fecha_ff
                    dat_fechaVisita = dat_fechaVisita.AddDays(int_dias)

                    dat_fechaVisita = f_dat_ProgramacionFecha(obj_detalleVisita, dtt_visitas2, p_dat_fechaSeleccionada, _
                                                obj_contrato1.a_int_id_catalogo_tempario, obj_temparario.a_dbl_duracionEstimada, obj_contrato.a_dat_fechaFin_ff, obj_contrato1.a_dat_fecha_ff, _
                                                obj_contratoEquipo.a_int_id_equipo, obj_contrato1.a_int_id_contratoEquipo, _
                                                ds_mentenimientos, p_str_empresaActual, dtt_calendario, True)


                    If dat_fechaVisita > obj_contrato.a_dat_fechaInicio_ff And dat_fechaVisita <= obj_contrato.a_dat_fechaFin_ff Then
                        obj_contrato1.a_dat_fecha_ff = dat_fechaVisita
                        obj_contrato1.f_strActualizar()
                    Else
                        If dat_fechaVisita <> Nothing Then
                            obj_contrato1.a_bol_active = False
                            obj_contrato1.f_strActivar()
                        End If
                    End If

                Next
            Else
                ' Neither option: the selected visit takes the chosen date directly and is saved
                ' only when that date lies within the contract; otherwise visitaFueraRangoContrato
                ' is returned.
                obj_visita = New cnt_visitaFija(p_int_idRegistro, p_int_usuarioActual)
                obj_visita.a_dat_fecha_ff = p_dat_fechaSeleccionada

                If obj_visita.a_dat_fecha_ff <= obj_contrato.a_dat_fechaFin_ff And obj_visita.a_dat_fecha_ff >= obj_contrato.a_dat_fechaInicio_ff Then
                    str_err &= obj_visita.f_strActualizar()
                Else
                    str_err = "visitaFueraRangoContrato"
                End If

            End If
        End If

        Return str_err

    End Function
    ''' <summary>
    ''' Builds two tables from the contract's equipment and catalog temparios. Configuracion has one
    ''' row per tempario with visits per year (periodoMes), the equipment allowed per month
    ''' (numEquipoXmes) and a counter; Distribucion has one row per equipment with a zeroed column
    ''' per tempario. It also adds and fills CanTemparios on the equipment table and leaves the
    ''' DefaultView filters of both input tables changed.
    ''' </summary>
    Private Shared Function f_ds_crearConfiguraciondeVisitas(ByRef p_dtt_equipos As DataTable, ByVal p_dtt_temparios As DataTable) As DataSet

        Dim ds_mentenimientos As New DataSet
        Dim dtt_Configuraciones As New DataTable("Configuracion")

        p_dtt_equipos.Columns.Add("CanTemparios", GetType(Integer))

        dtt_Configuraciones.Columns.Add("id_tempario")
        dtt_Configuraciones.Columns.Add("periodoMes")
        dtt_Configuraciones.Columns.Add("numEquipoXmes")
        dtt_Configuraciones.Columns.Add("equiposConfigurados")
        Dim dtt_temparios As DataTable = p_dtt_temparios.DefaultView.ToTable(True, "id_catalogo.tempario", "cat_catalogo.tempario_periodoDias")
        'Recorre los temparios obtenidos para el contrato

        For Each drw_Tempario As DataRow In dtt_temparios.Rows
            dtt_Configuraciones.Rows.Add(dtt_Configuraciones.NewRow)
            dtt_Configuraciones.Rows(dtt_Configuraciones.Rows.Count - 1)("id_tempario") = drw_Tempario("id_catalogo.tempario")
            ' periodoMes is 365 / periodoDias rounded: 90 days gives 4 visits a year, 30 days
            ' gives 12.
            dtt_Configuraciones.Rows(dtt_Configuraciones.Rows.Count - 1)("periodoMes") = CInt(365 / drw_Tempario("cat_catalogo.tempario_periodoDias"))

            p_dtt_temparios.DefaultView.RowFilter = "id_catalogo.tempario=" & drw_Tempario("id_catalogo.tempario")
            p_dtt_equipos.DefaultView.RowFilter = "equ_equipo_id_catalogo.equipo in(" & Miscelanea.f_str_campoToComas(p_dtt_temparios.DefaultView.ToTable(True, "id_catalogo.equipo"), "id_catalogo.equipo", ",") & ")"
            ' numEquipoXmes is the number of equipment whose catalog includes the tempario divided
            ' by the period in months: 6 equipment with a 90-day tempario give 6 / 3 = 2 per
            ' month.
            dtt_Configuraciones.Rows(dtt_Configuraciones.Rows.Count - 1)("numEquipoXmes") = p_dtt_equipos.DefaultView.ToTable(True, "equ_equipo_id_catalogo.equipo", "id_equipo").Rows.Count / (CInt(drw_Tempario("cat_catalogo.tempario_periodoDias")) / 30)
            dtt_Configuraciones.Rows(dtt_Configuraciones.Rows.Count - 1)("equiposConfigurados") = 0
        Next

        ds_mentenimientos.Tables.Add(dtt_Configuraciones)

        Dim dtt_Distribucion As New DataTable("Distribucion")

        dtt_Distribucion.Columns.Add("id_equipo")

        For Each drw_Tempario As DataRow In dtt_temparios.Rows
            dtt_Distribucion.Columns.Add(drw_Tempario("id_catalogo.tempario"))
        Next

        For Each drw_Equipo As DataRow In p_dtt_equipos.Rows

            ' CanTemparios counts the catalog-tempario rows of the equipment's catalog.
            drw_Equipo("CanTemparios") = p_dtt_temparios.Compute("Count(id)", "id_catalogo.equipo='" & drw_Equipo("equ_equipo_id_catalogo.equipo") & "'")

            dtt_Distribucion.Rows.Add(dtt_Distribucion.NewRow)
            dtt_Distribucion.Rows(dtt_Distribucion.Rows.Count - 1)("id_equipo") = drw_Equipo("id_equipo")

            For Each drwTempario As DataRow In dtt_temparios.Rows
                dtt_Distribucion.Rows(dtt_Distribucion.Rows.Count - 1).Item(drwTempario("id_catalogo.tempario").ToString) = 0
            Next

        Next

        ds_mentenimientos.Tables.Add(dtt_Distribucion)

        Return ds_mentenimientos
    End Function
    Private Shared Function f_bol_MesDisponibleTempario(ByVal p_dtt_visitas As DataTable, ByVal p_dts_configuraciones As DataSet, ByVal p_dat_inicio As Date, ByVal p_dat_fin As Date, ByVal p_int_tempario As Integer) As Boolean
        ' Counts this tempario's visits from the first of the start month up to the end date,
        ' exclusive; the month is available while that count is below numEquipoXmes, so with 2
        ' allowed and 1 booked it is still available.
        Dim int_cont As Integer = p_dtt_visitas.Select("id_catalogo.tempario='" & p_int_tempario & "' and  fecha_ff>=#" & p_dat_inicio.ToString("MM/01/yyyy 00:00:00") & "# and  fecha_ff<#" & p_dat_fin.ToString("MM/dd/yyyy 00:00:00") & "#", "fecha_ff asc").Length
        f_bol_MesDisponibleTempario = int_cont < CDbl(p_dts_configuraciones.Tables("Configuracion").Select("id_tempario='" & p_int_tempario & "'")(0)("numEquipoXmes"))
    End Function
    Public Shared Function f_str_renovarCronogramaAutomatico(ByVal p_obj_contrato As cnt_contrato, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim obj_detalleVisita As cnt_contratoDetalleVisita
        Dim dtt_Detallevisita As DataTable
        Dim dtt_ContratoEquipo As DataTable = Nothing
        Dim str_proceso As String

        dtt_Detallevisita = cnt_contratoDetalleVisita.f_dttcnt_contratoDetalleVisitas("id_contrato=" & p_obj_contrato.a_int_id, "", "", p_str_eid)
        obj_detalleVisita = Nothing

        ' Renewal restarts the contract at today's date in memory only; the object is not saved
        ' here.
        p_obj_contrato.a_dat_fechaInicio_ff = CDate(Now.ToString("dd/MM/yyyy"))

        dtt_ContratoEquipo = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_contrato=" & p_obj_contrato.a_int_id, "", "", p_str_eid)
        ' Uses the contract's detail whose estrategia is 6; the first match is read without a
        ' check, so one must exist.
        obj_detalleVisita = New cnt_contratoDetalleVisita(CInt(dtt_Detallevisita.Select("estrategia='6'")(0)("id")), p_int_usuario)

        For Each drw_contrato As DataRow In dtt_ContratoEquipo.Rows
            ' Visits of every contract equipment are removed from now on before the programme is
            ' generated again from today.
            cnt_visitaFija.f_str_eliminarVisitas(CInt(drw_contrato("id")), 0, Now(), True, p_str_eid)
        Next drw_contrato

        str_proceso = f_str_GenerarProgramacionAutomatica(obj_detalleVisita, p_obj_contrato, dtt_ContratoEquipo, p_int_usuario, p_str_eid, p_str_uid)
        Return str_proceso
    End Function

    ''' <summary>
    ''' Pasar la información de un ot asocoda a ya no asociarse con visita en el cronograma
    ''' </summary>
    ''' <param name="p_int_idOT"></param>
    ''' <remarks></remarks>
    Public Sub s_planearOT(ByVal p_int_idOT As Integer)
        ' Runs the stored procedure aju_planeaOTDesdeVisita for the given OT id; its result is not
        ' read.
        Idae.f_str_ejecutarComandoSQL("exec aju_planeaOTDesdeVisita @p_idOT=" & p_int_idOT)
    End Sub

End Class
