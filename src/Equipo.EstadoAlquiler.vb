' Answers rental and reservation questions for equipment, registers movements, meter readings and
' attribute values, validates fault hierarchies and meter readings, and lists the equipment fields
' to hide. The batch functions take a comma-separated list of equipment ids and return a list of
' the same length: the open rental document id, 0 for none, or -1 when more than one is open. The
' single-id wrappers and f_str_regMovimiento use that code, and -1 stops a movement before it is
' recorded. Traceability rows are the shared source for cycles, loans, mounting and meter-at-date
' lookups.
Imports System.Data.Common
Imports capadatos
Imports capadatos.samm_datos
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web


Partial Public Class Equipo

#Region "Funciones"
    ''' <summary>
    ''' Returns one entry per comma item of p_str_Equipos, in input order. Each entry is the rental
    ''' document of the single unreturned, rented detail, -1 if there are several, or 0 if there are
    ''' none. Rentals of equipment sitting in branches flagged paraAlquiler=1 are left out. For
    ''' example, input "5,7,9" where 5 has one open rental on document 120 and 7 has two gives
    ''' "120,-1,0". An empty input returns "".
    ''' </summary>
    Public Shared Function f_str_alquilerDeEquipos(ByVal p_str_Equipos As String, ByVal p_str_eid As String) As String
        Dim str_idAlquilerEquipo As String = 0
        Dim dt_alquiler As New DataTable
        Dim datarow_listado() As DataRow
        Dim str_listadoAlquiler As String = ""
        Dim str_idCamposAlquiler As String = String.Empty
        ' The rental-branch ids are needed for the exclusion below. When no branch is flagged, no
        ' query runs and every entry comes out 0.
        Dim dt_sucursales As DataTable = samm_datos.ter_sucursal.f_dttter_sucursales("paraAlquiler=1", "", "id", p_str_eid)
        If dt_sucursales.Rows.Count > 0 Then str_idCamposAlquiler = Miscelanea.f_str_campoToComas(dt_sucursales, "id", ",")
        If p_str_Equipos <> "" Then
            ' Traer detalle alquiler con stado alquiler y fechaDevolucion = vacia (null) (no se ha devuelto) y traer el id_equipo no en sucursales de alquiler por que están separados de las sucursales de SAM y allí no se registra movimiento entonces al momento de comprobar el alquiler en SAM no se debe tener en cuenta los alquileres causados de las sucursales de SAM que otros
            If dt_alquiler.Rows.Count = 0 And str_idCamposAlquiler <> String.Empty Then dt_alquiler = samm_datos.equ_detalleAlquiler.f_dttequ_detalleAlquileres("estadoalquiler=" & enu_estadoDetalleAlquiler.Alquilado & " and  fechaDevolucion_ff =" & samm_datos.Idae.f_str_fechaBD(#1/1/1900#) & " and id_equipo >0 and  id_equipo in (" & f_str_listaEnteros(p_str_Equipos) & ") and equ_equipo_id_sucursal not in (" & str_idCamposAlquiler & ")", "id desc", "id,id_equipo,[id_documento.alquiler]as id_documento_alquiler", p_str_eid)
            If dt_alquiler.Rows.Count > 0 Then
                For Each str_idEquipo As String In p_str_Equipos.Split(",")
                    ' Rows come newest first, but only the count matters unless there is exactly
                    ' one row.
                    datarow_listado = dt_alquiler.Select("id_equipo= '" & str_idEquipo & "'", "id desc")
                    If datarow_listado.Length > 0 Then
                        If datarow_listado.Length = 1 Then
                            str_idAlquilerEquipo = datarow_listado(0).Item("id_documento_alquiler")
                        Else
                            str_idAlquilerEquipo = -1
                        End If
                    Else
                        str_idAlquilerEquipo = 0
                    End If
                    If str_listadoAlquiler = "" Then str_listadoAlquiler = str_idAlquilerEquipo Else str_listadoAlquiler &= "," & str_idAlquilerEquipo
                Next
            Else
                For Each str_idEquipo As String In p_str_Equipos.Split(",")
                    ' No matching rentals at all, so each input item still gets a 0 to keep the
                    ' output aligned with the input.
                    If str_listadoAlquiler = "" Then str_listadoAlquiler = 0 Else str_listadoAlquiler &= "," & 0
                Next
            End If
        End If
        Return str_listadoAlquiler
    End Function

    ''' <summary>
    ''' Same output shape as f_str_alquilerDeEquipos but with the opposite branch rule. It only
    ''' counts unreturned details whose equipment sits in a paraAlquiler=1 branch, and it applies no
    ''' rental-state filter. For example, "5,7" with one such detail for 5 on document 88 gives
    ''' "88,0".
    ''' </summary>
    Public Shared Function f_str_EquiposReservados(ByVal p_str_Equipos As String, ByVal p_str_eid As String) As String
        Dim str_idAlquilerEquipo As String = 0
        Dim dt_alquiler As New DataTable
        Dim datarow_listado() As DataRow
        Dim str_listadoAlquiler As String = ""
        Dim str_idCamposAlquiler As String = String.Empty
        If p_str_Equipos <> "" Then
            Dim dt_sucursales As DataTable = samm_datos.ter_sucursal.f_dttter_sucursales("paraAlquiler=1", "", "id", p_str_eid)
            If dt_sucursales.Rows.Count > 0 Then str_idCamposAlquiler = Miscelanea.f_str_campoToComas(dt_sucursales, "id", ",")
            If str_idCamposAlquiler <> String.Empty Then
                ' The 1/1/1900 return date is the value that marks a detail as not yet returned,
                ' matching the rental query above.
                dt_alquiler = samm_datos.equ_detalleAlquiler.f_dttequ_detalleAlquileres("fechaDevolucion_ff=" & samm_datos.Idae.f_str_fechaBD(#1/1/1900#) & " and id_equipo >0 and  id_equipo in (" & f_str_listaEnteros(p_str_Equipos) & ") and equ_equipo_id_sucursal in (" & str_idCamposAlquiler & ")", "id desc", "id,id_equipo,[id_documento.alquiler] as id_documento_alquiler", p_str_eid)
            End If
            If dt_alquiler.Rows.Count > 0 Then
                For Each str_idEquipo As String In p_str_Equipos.Split(",")
                    datarow_listado = dt_alquiler.Select("id_equipo= '" & str_idEquipo & "'", "id desc")
                    If datarow_listado.Length > 0 Then
                        If datarow_listado.Length = 1 Then
                            str_idAlquilerEquipo = datarow_listado(0).Item("id_documento_alquiler")
                        Else
                            str_idAlquilerEquipo = -1
                        End If
                    Else
                        str_idAlquilerEquipo = 0
                    End If
                    If str_listadoAlquiler = "" Then str_listadoAlquiler = str_idAlquilerEquipo Else str_listadoAlquiler &= "," & str_idAlquilerEquipo
                Next
            Else
                For Each str_idEquipo As String In p_str_Equipos.Split(",")
                    If str_listadoAlquiler = "" Then str_listadoAlquiler = 0 Else str_listadoAlquiler &= "," & 0
                Next
            End If
        End If
        Return str_listadoAlquiler
    End Function

    ''' <summary>
    ''' Rebuilds the id list for the SQL IN clause from items that parse as Long.
    ''' NumberStyles.Integer accepts surrounding spaces and a sign. For example, "3, x,-2" becomes
    ''' "3,-2". If nothing parses, "0" is returned so the clause stays valid, and together with
    ''' id_equipo &gt;0 it matches no rows.
    ''' </summary>
    Private Shared Function f_str_listaEnteros(ByVal p_str_lista As String) As String
        Dim lst_ids As New System.Collections.Generic.List(Of String)
        Dim lng_id As Long
        For Each str_id As String In p_str_lista.Split(","c)
            If Long.TryParse(str_id, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, lng_id) Then lst_ids.Add(lng_id.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        If lst_ids.Count = 0 Then Return "0"
        Return String.Join(",", lst_ids)
    End Function

    ''' <summary>
    ''' Passes the single id as a one-item list, so the result is that item's entry: a document id,
    ''' 0 or -1.
    ''' </summary>
    Public Shared Function f_int_alquilerDelEquipo(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As String
        Return f_str_alquilerDeEquipos(p_int_idEquipo, p_str_eid)
    End Function

    ''' <summary>
    ''' The one-entry string from the reservation lookup is converted to Integer on return. For
    ''' example, "-1" becomes -1.
    ''' </summary>
    Public Shared Function f_int_equipoReservado(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As Integer
        Return f_str_EquiposReservados(p_int_idEquipo, p_str_eid)
    End Function

    ''' <summary>
    ''' Overload without an event. It passes Nothing so the event-based rental lookup and the event
    ''' variant of the registration are skipped.
    ''' </summary>
    Public Shared Function f_str_regMovimiento(ByVal p_obj_trazabilidad As equ_trazabilidad, ByVal p_obj_equipo As equ_equipo, _
                                               ByVal p_str_uid As String, ByVal p_str_eid As String) As String
        Return f_str_regMovimiento(p_obj_trazabilidad, p_obj_equipo, Nothing, p_str_uid, p_str_eid)
    End Function

    ''' <summary>
    ''' Inserts the attribute value for the equipment. The meter update is tried only when that
    ''' insert returns an empty result, and the result of whichever step ran last is returned.
    ''' </summary>
    Public Shared Function f_str_regVariables(ByVal p_int_idEquipo As Integer, _
                                   ByVal p_dat_fecha As Date, ByVal p_str_codigoAtributo As String, _
                                   ByVal p_dbl_horometro As Double, ByVal p_dbl_valor As Double, _
                                   ByVal p_int_idAtributo As Integer, _
                                   ByVal p_int_Usuario As Integer, ByVal p_int_estado As Integer, _
                                   ByVal p_str_uid As String, ByVal p_str_eid As String)
        Dim str_resultado As String = ""
        Dim obj_equipoAtributo As New equ_equipoAtributo(0, p_int_Usuario)
        obj_equipoAtributo.a_dat_fecha_ff = p_dat_fecha
        obj_equipoAtributo.a_int_id_atributo = p_int_idAtributo
        obj_equipoAtributo.a_int_id_equipo = p_int_idEquipo
        ' The double is turned into text with any comma swapped for a dot before
        ' f_dbl_stringADouble parses it, so the stored value does not depend on the culture's
        ' decimal separator.
        obj_equipoAtributo.a_str_equipoAtributo = Miscelanea.f_dbl_stringADouble(p_dbl_valor.ToString().Replace(",", "."))
        obj_equipoAtributo.a_int_id_documento_ot = 0
        str_resultado = obj_equipoAtributo.f_strInsertar(p_str_uid, p_str_eid, Nothing)
        If str_resultado = "" AndAlso IsNumeric(p_dbl_horometro) Then str_resultado = f_str_actualizarHorometro(p_int_idEquipo, 0, p_dbl_horometro, p_dat_fecha, p_int_Usuario, enu_tipoTraza.horometroEquipo, "", 0, 0, p_int_estado)
        Return str_resultado
    End Function

    Public Shared Function f_int_idPrestamo(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As Integer
        ' Takes the equipment's latest traceability row, ordered by date and then by id for
        ' movements sharing a date. Returns its loan id, or 0 when the equipment has no movements.
        Dim dt_info As DataTable = equ_trazabilidad.f_dttequ_trazabilidades(" id_equipo >0 and id_equipo=" & p_int_idEquipo, "fecha_ff desc, id desc", "top 1 esSoporte,id_equipo_padre,id_prestamo,[id_documento.alquiler],equ_equipo_id_equipo,id_tipoTrazabilidad", p_str_eid)
        If dt_info.Rows.Count > 0 Then Return dt_info.Rows(0).Item("id_prestamo") Else Return 0
    End Function

    Public Shared Function f_int_idEquipoEnMontaje(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As Integer
        ' Same latest-row query as f_int_idPrestamo, but reads equ_equipo_id_equipo from that row.
        Dim dt_info As DataTable = equ_trazabilidad.f_dttequ_trazabilidades(" id_equipo >0 and id_equipo=" & p_int_idEquipo, "fecha_ff desc, id desc", "top 1 esSoporte,id_equipo_padre,id_prestamo,[id_documento.alquiler],equ_equipo_id_equipo,id_tipoTrazabilidad", p_str_eid)
        If dt_info.Rows.Count > 0 Then Return dt_info.Rows(0).Item("equ_equipo_id_equipo") Else Return 0
    End Function

    ''' <summary>
    ''' Fills in what the movement needs before delegating to
    ''' equ_trazabilidad.f_str_registrarMovimiento. Because the trace object is shared with the
    ''' caller, the rental document and cycle set here stay visible after the call.
    ''' </summary>
    Public Shared Function f_str_regMovimiento(ByVal p_obj_trazabilidad As equ_trazabilidad, ByVal p_obj_equipo As equ_equipo, _
                                               ByVal p_obj_evento As dis_evento, ByVal p_str_uid As String, ByVal p_str_eid As String) As String
        Dim str_resultado As String = ""
        If p_obj_trazabilidad.a_int_id_documento_alquiler = 0 Then
            ' The string from the rental lookup is converted to Integer. It may be -1 when the
            ' equipment has several open rentals.
            p_obj_trazabilidad.a_int_id_documento_alquiler = f_int_alquilerDelEquipo(p_obj_trazabilidad.a_int_id_equipo, p_str_eid)
            ' Only when no open rental was found and a saved event is supplied, the rental tied to
            ' that event is tried instead.
            If p_obj_trazabilidad.a_int_id_documento_alquiler = 0 And Not p_obj_evento Is Nothing AndAlso p_obj_evento.a_int_id > 0 Then p_obj_trazabilidad.a_int_id_documento_alquiler = f_int_idAlquilerEquipoEvento(p_obj_equipo.a_int_id, p_obj_evento.a_int_id)
        End If
        ' The current meter cycle is always stamped, even when the movement is then refused as a
        ' duplicate.
        p_obj_trazabilidad.a_int_id_cicloHorometro = f_int_idCicloActual(p_obj_trazabilidad.a_int_id_equipo)
        If p_obj_trazabilidad.a_int_id_documento_alquiler = -1 Then
            ' Several open rentals make the rental document ambiguous, so nothing is registered
            ' and this code is returned instead.
            str_resultado = "equipoAlquileresDuplicados"
        Else
            If p_obj_evento Is Nothing Then
                str_resultado = equ_trazabilidad.f_str_registrarMovimiento(p_obj_trazabilidad, p_obj_equipo, p_str_uid, p_str_eid)
            Else
                str_resultado = equ_trazabilidad.f_str_registrarMovimiento(p_obj_trazabilidad, p_obj_equipo, p_obj_evento, p_str_uid, p_str_eid)
            End If
        End If
        Return str_resultado
    End Function

    ''' <summary>
    ''' Decides whether p_int_fallaPadre may become the parent of p_int_falla. It returns False when
    ''' the two are the same or when the proposed parent is any descendant of p_int_falla, which
    ''' would close a loop. Children are the rows whose id_falla equals the fault being checked, and
    ''' the check recurses into each one. For example, with 2 under 1 and 3 under 2, making 3 the
    ''' parent of 1 fails when the check reaches 2's child 3.
    ''' </summary>
    Public Shared Function f_bol_validarAgregadoFallaPadre(ByVal p_int_fallaPadre As Integer, ByVal p_int_falla As Integer, ByVal p_eid As String)
        Dim dt_info As DataTable = equ_falla.f_dttequ_fallas("[id_falla]=" & p_int_falla, "", "[id],[id_falla]", p_eid)
        If p_int_fallaPadre = p_int_falla Then
            Return False
        End If
        For Each drfila As DataRow In dt_info.Rows
            If drfila("id_falla") = p_int_fallaPadre Then
                Return False
            End If

            If p_int_fallaPadre = drfila("id") Then
                Return False
            End If

            If Not f_bol_validarAgregadoFallaPadre(p_int_fallaPadre, drfila("id"), p_eid) Then
                Return False
            End If
        Next
        Return True
    End Function
    '''Resumen
    '''Obtener informacion de overhall para equipos relacionados a ots
    '''Parámetros
    '''p_int_idDocumentoOt ID del documento OT
    '''p_eid Identificador de la empresa (eid)
    '''Devuelve un objeto ciclo horometro si se encuentra un overhall para el equipo de la OT, de lo contrario devuelve nulo
    Public Shared Function f_obj_overhallExistenteOT(ByVal p_int_idDocumentoOt As Integer, ByVal p_eid As String) As equ_cicloHorometro
        ' Returns Nothing when the OT has no overhaul record or when no movement matches its exact
        ' time. Otherwise it returns the meter cycle recorded on that movement.
        Dim obj_ciclo As equ_cicloHorometro = Nothing
        Dim dt_trazabilidad As DataTable = Nothing
        ' The overhaul found is the highest-id record for the OT, as chosen by
        ' f_int_overhallExistente.
        Dim int_idOverhall As Integer = f_int_overhallExistente(p_int_idDocumentoOt, p_eid)
        If int_idOverhall > 0 Then 'encontramos un overhall para el equipo de la ot, inscrito en sam
            Dim obj_overhall As New equ_overhall(int_idOverhall, -1)
            dt_trazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("fecha_ff=" & Idae.f_str_fechaBD_hora(obj_overhall.a_dat_fecha_ff) & " and  id_equipo >0 and id_equipo=" & obj_overhall.a_int_id_equipo, "", "", p_eid)
            ' Expects at least one movement of the equipment at exactly the overhaul's date and
            ' time. With none, no cycle is read and Nothing is returned. No sort is given, so the
            ' row taken is the last one the query returns.
            If dt_trazabilidad.Rows.Count > 0 Then obj_ciclo = New equ_cicloHorometro(dt_trazabilidad.Rows(dt_trazabilidad.Rows.Count - 1).Item("id_cicloHorometro"), -1)
        End If
        Return obj_ciclo
    End Function
    '''Resumen
    '''Obtener id de overhall para equipos relacionados a ots
    '''Parámetros
    '''p_int_idDocumentoOt ID del documento OT
    '''p_eid Identificador de la empresa (eid)
    '''Devuelve un numero entero que representa el id del registro overhall que existe para la ot, en caso de que no se encuentre ninguno se devuelve 0
    Public Shared Function f_int_overhallExistente(ByVal p_int_idDocumentoOt As Integer, ByVal p_eid As String) As Integer
        ' The max(id) subquery picks the newest overhaul for the OT. When none exist it yields
        ' NULL, the filter matches no row, and 0 is returned.
        Dim dt_overhall As DataTable = equ_overhall.f_dttequ_overhalles("id=(select max(id) from equ_overhall where [id_documento.ot]=" & p_int_idDocumentoOt & ")", "", "", p_eid)
        Dim int_idOverhall As Integer = 0
        If dt_overhall.Rows.Count > 0 Then int_idOverhall = dt_overhall.Rows(0).Item("id")
        Return int_idOverhall
    End Function

    '''Resumen
    '''Verifica si el horometro ingresado es valido
    '''Parámetros
    '''Devuelve una cadena vacia en caso de ser valido el horometro
    Public Shared Function f_str_horometroValido(ByVal p_dbl_horometro As Double, ByVal p_int_idEquipo As Integer, ByVal p_dat_fechaLectura As Date, ByVal p_int_ciclohorometro As Integer) As String
        ' An empty string means the reading is accepted. A zero or negative equipment id, or a
        ' catalog without a meter, skips every check.
        Dim str_resultado As String = ""
        If p_int_idEquipo > 0 Then
            If p_dat_fechaLectura < Now Then
                Dim obj_equipo As equ_equipo = New equ_equipo(p_int_idEquipo, -1)
                If f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                    ' Only active movements of the same meter cycle are compared, excluding trace
                    ' types 0 and 3, and they are sorted by reading and then by date.
                    Dim dttResultado As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("active=1 and id_tipoTrazabilidad not in (0,3) and id_equipo=" & p_int_idEquipo & " and id_cicloHorometro=" & p_int_ciclohorometro, "horometro,fecha_ff", "horometro,fecha_ff,id_cicloHorometro", obj_equipo.f_str_getEid)
                    Dim datMinimo As Date = #1/1/1900#
                    Dim datMaximo As Date = #12/31/9999#
                    Dim dtvEquipos As New DataView(dttResultado)
                    ' The comma-to-dot swap keeps the RowFilter numeric literal readable whatever
                    ' the current culture.
                    dtvEquipos.RowFilter = "horometro<" & CStr(p_dbl_horometro).Replace(",", ".")
                    ' The lower bound is the date of the highest reading below the new one, which
                    ' is the last row in this ascending view.
                    If dtvEquipos.ToTable().Rows.Count > 0 Then datMinimo = dtvEquipos.Item(dtvEquipos.Count - 1).Item("fecha_ff")
                    dtvEquipos.RowFilter = "horometro>" & CStr(p_dbl_horometro).Replace(",", ".")
                    ' The upper bound is the date of the lowest reading above the new one. Equal
                    ' readings fall in neither filter.
                    If dtvEquipos.ToTable().Rows.Count > 0 Then datMaximo = dtvEquipos.ToTable().Rows(0).Item("fecha_ff")
                    ' The reading date must lie between the two bounds, inclusive. For example,
                    ' with readings 100 on Jan 10 and 200 on Feb 10, a reading of 150 dated Jan 20
                    ' passes, but dated Mar 1 it gives horometroInvalido.
                    If p_dat_fechaLectura < datMinimo Or p_dat_fechaLectura > datMaximo Then str_resultado = "horometroInvalido"
                End If
            Else
                str_resultado = "fechaInvalidaParaHorometro"
            End If

        End If
        Return str_resultado
    End Function

    ''' <summary>
    ''' Moves a rental unit to a destination third party and branch, then carries each of its direct
    ''' child equipment along. A top-level unit (a_int_id_equipo = 0) uses the branch move with the
    ''' rental id. A component uses the component move instead.
    ''' </summary>
    Public Shared Function f_str_registrarMovimientoAlquiler(ByVal p_obj_componente As equ_equipo, ByVal p_int_idTerceroDestino As Integer, ByVal p_int_idSucursalDestino As Integer, _
                        ByVal p_int_idDocumento As Integer, ByVal p_dat_fechaMovimiento As DateTime, ByVal p_str_observaciones As String, _
                        ByVal p_int_idUsuario As Integer, ByVal p_dbl_horometro As Double, _
                        ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_int_idAlquiler As Integer = 0) As String
        Dim int_idAlquiler As Integer = 0
        Dim str_resultado As String = ""
        Dim dt_componentes As New DataTable
        If str_resultado = "" Then
            If p_obj_componente.a_int_id_equipo = 0 Then
                str_resultado &= f_str_registrarMovimientoHaciaSucursal(p_obj_componente, p_int_idTerceroDestino, p_int_idSucursalDestino, p_int_idDocumento, _
                                                                        p_dat_fechaMovimiento, p_str_observaciones, p_int_idUsuario, p_dbl_horometro, 0, p_int_idAlquiler)
            Else
                str_resultado &= f_str_registrarMovimientoHaciaSucursalComponente(p_obj_componente, p_int_idTerceroDestino, p_int_idSucursalDestino, int_idAlquiler, _
                                                                        p_dat_fechaMovimiento, p_str_observaciones, p_int_idUsuario, p_dbl_horometro, 0)
            End If
            ' The meter is updated only after a successful move and only for a nonzero reading.
            If str_resultado = "" And p_dbl_horometro <> "0.0" And p_dbl_horometro <> 0 Then str_resultado &= f_str_actualizarHorometro(p_obj_componente.a_int_id, p_dbl_horometro, p_dat_fechaMovimiento, p_int_idUsuario)
        End If
        If str_resultado = "" Then
            ' Loads the equipment whose parent is the moved unit, in ascending id order.
            dt_componentes = equ_equipo.f_dttequ_equipos("id_equipo=" & p_obj_componente.a_int_id, "id asc", "id", p_str_eid)
            If Not dt_componentes Is Nothing Then
                For Each dr As DataRow In dt_componentes.Rows
                    ' Each child is reloaded and saved on every iteration. Once an error has been
                    ' recorded, the remaining children still go through this reload and save but
                    ' get no installation or transfer.
                    p_obj_componente = New equ_equipo(dr.Item("id"), p_int_idUsuario)
                    p_obj_componente.a_str_ubicacion = p_obj_componente.a_str_ubicacion
                    p_obj_componente.a_str_nombreContacto = p_obj_componente.a_str_nombreContacto
                    p_obj_componente.a_int_id_zona = p_obj_componente.a_int_id_zona
                    p_obj_componente.a_str_telefonoContacto = p_obj_componente.a_str_telefonoContacto
                    p_obj_componente.f_strActualizar(Nothing)
                    If str_resultado = String.Empty Then _
                        str_resultado &= f_str_registrarInstalacionOTraslado(p_obj_componente, p_int_idTerceroDestino, p_int_idSucursalDestino, p_int_idDocumento, p_dat_fechaMovimiento, p_str_observaciones, p_int_idUsuario, _
                                                                                                        p_dbl_horometro, p_str_uid, p_str_eid, False, False)

                Next
            End If
        End If
        Return str_resultado
    End Function

    '''Resumen
    '''Obtener campos para ocultar en las pantallas de equipos según la configuracion de la empresa
    '''Parámetros
    '''p_str_eid Identificador de la empresa (eid)
    '''Devuelve una cadena con el listado de los campos que deben ser ocultados en pantallas
    Public Shared Function f_str_camposOcultos(ByVal p_str_eid As String) As String
        ' Long.Parse makes a non-numeric eid throw before any query runs. The reformatted number
        ' is what gets embedded in the filter.
        Dim str_ocultos As String = ""
        Dim ln_campos As DataTable = samm_datos.gen_config.f_dttgen_configes("modulo = 'param' and eid=" & Long.Parse(p_str_eid, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) & " and config='CamposEquipos'", "eid", "valor", p_str_eid)
        If ln_campos.Rows.Count > 0 Then
            Dim str_campos As String = ln_campos.Rows(0).Item("valor")
            ' No config row, or an empty value, hides nothing and returns "".
            If str_campos <> "" Then
                ' The config value lists the fields to keep. Each of the ten fields whose id is
                ' missing from it has its column name appended with a trailing ", ". For example,
                ' a list holding only the zone and cost ids returns the other eight names.
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.zona_id, str_campos) Then str_ocultos &= "gen_zona_zona, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.PropietarioServicio_id, str_campos) Then str_ocultos &= "ter_tercero_servicio_tercero, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.PropietarioComprador_id, str_campos) Then str_ocultos &= "ter_tercero_comprador_tercero, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.telefonoContacto, str_campos) Then str_ocultos &= "telefonoContacto, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.nombreContacto, str_campos) Then str_ocultos &= "nombreContacto, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.Garantia, str_campos) Then str_ocultos &= "vencimientoGarantiaFabrica_ff, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.GarantiaHora, str_campos) Then str_ocultos &= "horasGarantia, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.Importacion, str_campos) Then str_ocultos &= "fechaImportacion_ff, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.Observacion, str_campos) Then str_ocultos &= "observaciones, "
                If f_bln_ocultarCampo(enu_camposOcultosEquipo.Costo, str_campos) Then str_ocultos &= "costo, "
            End If
        End If
        Return str_ocultos
    End Function

    ''' <summary>
    ''' Returns True, meaning hide, when p_str_nombreCampo matches none of the comma items exactly.
    ''' There is no trimming, so an item written " 3" does not match "3".
    ''' </summary>
    Private Shared Function f_bln_ocultarCampo(ByVal p_str_nombreCampo As String, ByVal p_str_campo As String) As Nullable(Of Boolean)
        For Each str_idCampo As String In p_str_campo.Split(",")
            If p_str_nombreCampo = str_idCampo Then Return False
        Next
        Return True
    End Function

    '''Resumen
    '''Obtener horometro de un equipo en una fecha especifica
    '''Parámetros
    '''p_int_idEquipo id del equipo
    ''' p_dat_fecha Fecha de la que se desea obtener la información del horometro
    '''Devuelve un numero que representa el valor del horometro dele quipo en la fecha seleccionada
    Public Shared Function f_dbl_horometroEnFecha(ByVal p_int_idEquipo As Integer, ByVal p_dat_fecha As Date, ByVal p_bol_antes As Boolean) As Double
        ' The equipment is loaded only to get its eid for the two queries. One query finds the
        ' latest movement at or before the date, the other the earliest at or after it, so a
        ' movement exactly at the date appears in both.
        Dim obj_equipo As New equ_equipo(p_int_idEquipo, -1)
        Dim dbl_horometroFecha As Double = 0
        Dim dt_horometro As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_equipo=" & p_int_idEquipo & " and fecha_ff<=" & Idae.f_str_fechaBD_hora(p_dat_fecha), "fecha_ff desc,horometro desc", "top 1 horometro,fecha_ff", obj_equipo.f_str_getEid)
        Dim dt_despues As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_equipo=" & p_int_idEquipo & " and fecha_ff>=" & Idae.f_str_fechaBD_hora(p_dat_fecha), "fecha_ff,horometro asc", "top 1 horometro,fecha_ff", obj_equipo.f_str_getEid)
        ' With p_bol_antes the earlier reading is preferred and the later one is the fallback.
        ' Otherwise the order is reversed. With no movements at all, 0 is returned.
        If p_bol_antes Then
            If dt_horometro.Rows.Count > 0 Then
                dbl_horometroFecha = dt_horometro.Rows(0).Item("horometro")
            Else
                If dt_despues.Rows.Count > 0 Then
                    dbl_horometroFecha = dt_despues.Rows(0).Item("horometro")
                End If
            End If
        Else
            If dt_despues.Rows.Count > 0 Then
                dbl_horometroFecha = dt_despues.Rows(0).Item("horometro")
            Else
                If dt_horometro.Rows.Count > 0 Then
                    dbl_horometroFecha = dt_horometro.Rows(0).Item("horometro")
                End If
            End If
        End If

        Return dbl_horometroFecha
    End Function

    ''' <summary>
    ''' Defaults to preferring the reading at or before the date.
    ''' </summary>
    Public Shared Function f_dbl_horometroEnFecha(ByVal p_int_idEquipo As Integer, ByVal p_dat_fecha As Date) As Double
        Return f_dbl_horometroEnFecha(p_int_idEquipo, p_dat_fecha, True)
    End Function
#End Region

End Class
