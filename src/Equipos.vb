' Handles equipment operations on rentals, hour meters and locations, working through the entity
' classes of capadatos.samm_datos and saving each change with their f_strInsertar and
' f_strActualizar methods. Rental movements are checked in full first and written only if no row
' fails, and each written row either records a trace to a branch or is passed on as a move toward
' another piece of equipment. A bulk import reads one hour-meter line per table row and returns a
' numbered summary. An overhaul saves the equipment, its hour-meter cycles, its traces and an
' optional overhaul record in one database transaction, and only after that may it adjust contract
' schedules. The other methods add up or list cycles and overhauls, find a rental from a dispatch
' event, re-date rental traces and copy a parent's location down its component tree.
Imports System.Data.Common
Imports capadatos.samm_datos
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports Newtonsoft.Json

Partial Public Class Equipo
#Region "Instanciar Entidades"
    ''' <summary>
    ''' Returns a table of (id_equipo, detalle) errors. A first pass only validates the rows. The
    ''' second pass writes, and it runs only when the first pass found nothing wrong, so one invalid
    ''' reading blocks the whole batch. Errors from the second pass are added to the same table, and
    ''' rows written before them stay written because no transaction wraps the loop.
    ''' </summary>
    Public Function f_dtt_registrarMovimientosAlquileres(ByVal p_dtt_equipos As DataTable, ByVal p_obj_alquiler As doc_documento_alquiler, ByVal p_enuAQL As enu_tipoMovimientoALQ, ByVal p_dat_fechamovimiento As Date, ByVal p_str_motivo As String, ByVal p_str_eid As String, ByVal p_sr_uid As String, ByVal p_int_usuario As Integer) As DataTable
        ' The columns are added without a type, so both hold values as strings. This same instance
        ' is what the method returns.
        Dim dtt_base As New DataTable("detalleserror")
        dtt_base.Columns.Add("id_equipo")
        dtt_base.Columns.Add("detalle")
        Dim obj_equipo As equ_equipo, obj_seDes As ter_sucursal, obj_traza As equ_trazabilidad = Nothing
        obj_equipo = Nothing : obj_seDes = Nothing
        Dim fila_horometro As System.Data.DataRow, str_estado As String = "", dtt_registrar As DataTable

        ' Validation pass. f_str_horometroValido signals a problem by returning a non-empty
        ' string, and nothing is saved here.
        For Each fila_horometro In p_dtt_equipos.Rows
            str_estado = f_str_horometroValido(fila_horometro.Item("horometro"), fila_horometro("id_equipo"), fila_horometro("ultimaLectura"))
            If str_estado <> "" Then 'Hubo un problema
                ' dtt_registrar points to the same object as dtt_base, so the row lands in
                ' dtt_base. Setting it to Nothing afterwards only drops that second reference.
                dtt_registrar = dtt_base
                dtt_registrar.Rows.Add(dtt_registrar.NewRow)
                dtt_registrar.Rows(dtt_registrar.Rows.Count - 1).Item("id_equipo") = fila_horometro("id_equipo")
                dtt_registrar.Rows(dtt_registrar.Rows.Count - 1).Item("detalle") = str_estado
                dtt_registrar = Nothing
            End If
            str_estado = ""
        Next
        If dtt_base.Rows.Count = 0 Then
            For Each fila_horometro In p_dtt_equipos.Rows
                obj_seDes = New ter_sucursal(fila_horometro("id_sucursal"), 0)
                obj_equipo = New equ_equipo(fila_horometro("id_equipo"), p_int_usuario)
                ' Picks the path for the row. If the equipment did not load (id 0) or id_equipoDes
                ' is 0, the move is to the branch in id_sucursal and is recorded as a trace.
                ' Otherwise the row goes to f_str_registrarMovimientoHaciaEquipo. "Or" evaluates
                ' both sides, so the id_equipoDes column must be present and numeric in every row.
                If obj_equipo.a_int_id_equipo = 0 Or fila_horometro("id_equipoDes") = 0 Then
                    ' Only these two move types record a trace. Any other type leaves str_estado
                    ' empty, but the equipment is still saved further down.
                    If p_enuAQL = enu_tipoMovimientoALQ.reservaMovimiento Or p_enuAQL = enu_tipoMovimientoALQ.movimiento Then
                        obj_traza = New equ_trazabilidad(p_int_usuario)
                        With obj_traza
                            .a_int_id_documento_alquiler = p_obj_alquiler.a_int_id
                            .a_int_id_documento = fila_horometro("ot")
                            .a_int_id_equipo = fila_horometro("id_equipo")
                            .a_int_id_tipoTrazabilidad = enu_equipo_tipoTrazabilidad.movimiento
                            .a_int_id_sucursal = obj_seDes.a_int_id
                            .a_int_id_tercero = obj_seDes.a_int_id_tercero

                            .a_int_id_estadoEquipo = obj_equipo.a_int_id_estadoEquipo
                            ' The trace is linked to whatever cycle f_int_idCicloActual reports
                            ' for the equipment at this moment.
                            .a_int_id_cicloHorometro = f_int_idCicloActual(obj_equipo.a_int_id)
                            ' DBNull.Value.ToString is an empty string, so this test passes only
                            ' when the row carries a reading and the catalog handles hour meters.
                            ' Otherwise the trace stores 0.
                            If DBNull.Value.ToString <> fila_horometro("horometro").ToString AndAlso f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                                ' A reading of 0 means "keep the current value". For example, row
                                ' 0 with equipment at 1520.5 records 1520.5, while row 1600
                                ' records 1600 and also moves the equipment to 1600.
                                If fila_horometro("horometro") <> 0.0 Then
                                    .a_dbl_horometro = fila_horometro("horometro")
                                    obj_equipo.a_dbl_horometroActual = .a_dbl_horometro
                                Else
                                    .a_dbl_horometro = obj_equipo.a_dbl_horometroActual
                                End If
                                ' The last-reading date changes only when the cell can be read as
                                ' a date. Otherwise the stored date stays as it was.
                                If IsDate(fila_horometro("ultimaLectura")) Then
                                    obj_equipo.a_dat_ultimaLectura_fh = fila_horometro("ultimaLectura")
                                End If
                            Else
                                .a_dbl_horometro = 0.0
                            End If
                            .a_str_trazabilidad = p_str_motivo
                            ' The trace date comes from a column chosen by the table name:
                            ' fechaDespacho for "alquiler", fechaDev for "devolucion", and the
                            ' fecha parameter for any other name.
                            If p_dtt_equipos.TableName = "alquiler" Then
                                .a_dat_fecha_ff = fila_horometro("fechaDespacho")
                            ElseIf p_dtt_equipos.TableName = "devolucion" Then
                                .a_dat_fecha_ff = fila_horometro("fechaDev")
                            Else
                                .a_dat_fecha_ff = p_dat_fechamovimiento
                            End If
                            ' The equipment takes on the branch's third party, address and zone.
                            ' These changes only reach the database through f_strActualizar after
                            ' the branch.
                            obj_equipo.a_int_id_sucursal = .a_int_id_sucursal
                            obj_equipo.a_int_id_tercero = .a_int_id_tercero

                            obj_equipo.a_str_ubicacion = obj_seDes.a_str_Direccion
                            obj_equipo.a_int_id_zona = obj_seDes.a_int_id_zona

                            ' Any non-empty text returned by the insert is treated as an error for
                            ' this row.
                            str_estado = .f_strInsertar(p_sr_uid, p_str_eid)
                        End With
                    End If

                Else
                    str_estado = f_str_registrarMovimientoHaciaEquipo(obj_equipo, fila_horometro("id_equipoDes"), obj_equipo.a_int_id_sistema, fila_horometro("ot"), fila_horometro("ultimaLectura"), "", p_int_usuario, 0, p_obj_alquiler.a_int_id)
                End If
                ' Errors are appended one row per equipment, in the same two-column layout as the
                ' validation pass.
                If str_estado <> "" Then
                    dtt_base.Rows.Add(fila_horometro("id_equipo"), str_estado)
                    str_estado = ""
                End If
                ' Runs for every row, including rows that just reported an error, and its return
                ' value is not checked.
                obj_equipo.f_strActualizar()
            Next
        End If
        Return dtt_base
    End Function
    ''' <summary>
    ''' Metodo para la actualizacion de los horometros segun la información de un archivo
    ''' </summary>
    ''' <param name="p_dtt_datos">Origen de datos donde se encuentran los horometros</param>
    ''' <param name="p_str_eid">Llave para la creacion de las trazabilidades</param>
    ''' <param name="p_int_idUsuario">Usuario encargado de las actualizaciones y creación de trazabilidades</param>
    ''' <returns>Resumen del proceso de actualizacion </returns>
    ''' <remarks>Las trazabilidades se actualizaron por el tema de fecha la fecha de creación encesita pasarse  </remarks>
    Public Shared Function f_str_actualizarHorometrosMasivo(ByVal p_dtt_datos As DataTable, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        ' int_linea counts file rows from 1 so each summary line matches its row position.
        Dim int_linea As Integer = 1, obj_equ As equ_equipo, int_idEquipo As Integer, str_estado As String
        Dim str_base As String = "", str_resumen As String = ""
        str_estado = ""
        obj_equ = Nothing
        str_resumen = ""
        Dim obj_traza As equ_trazabilidad

        ' Each row succeeds or fails on its own, and a failing row does not stop the rows after
        ' it.
        For Each fila_horometro As DataRow In p_dtt_datos.Rows
            str_estado = ""
            ' A result of 0 means the row could not be tied to exactly one usable equipment.
            int_idEquipo = f_int_equipoActualizar(fila_horometro)
            If int_idEquipo > 0 Then
                obj_equ = New equ_equipo(int_idEquipo, p_int_idUsuario)
                obj_traza = New equ_trazabilidad(0, p_int_idUsuario)
                ' The check uses the file's fecha column as the reading date.
                If f_str_horometroValido(fila_horometro("horometro"), obj_equ.a_int_id, fila_horometro("fecha")) = "" Then
                    ' The equipment's current reading and date advance only when
                    ' f_bln_esUltimoHorometro accepts the value. An older imported reading is
                    ' still saved as a trace but does not overwrite the equipment.
                    If f_bln_esUltimoHorometro(obj_equ, fila_horometro("horometro")) Then
                        obj_equ.a_dbl_horometroActual = fila_horometro("horometro")
                        obj_equ.a_dat_ultimaLectura_fh = fila_horometro("fecha")
                    End If
                    obj_traza.a_int_id_tipoTrazabilidad = 7
                    obj_traza.a_str_trazabilidad = "horometroImportado"
                    obj_traza.a_dbl_horometro = fila_horometro("horometro")
                    obj_traza.a_dat_fecha_ff = fila_horometro("fecha")
                    obj_traza.a_int_id_equipo = obj_equ.a_int_id
                    obj_traza.a_int_id_tipoTrazabilidad = 7
                    obj_traza.a_str_trazabilidad = "horometroImportado"
                    ' The uid passed on is the part of the equipment's f_str_getUid before the
                    ' first underscore.
                    str_estado = f_str_regMovimiento(obj_traza, obj_equ, obj_equ.f_str_getUid.Split("_")(0), p_str_eid)
                Else
                    str_estado = "Horometro invalido"
                End If
            Else
                ' One shared message covers every reason f_int_equipoActualizar can return 0.
                str_estado = "Equipo no encontrado, duplicado, sin control de horometro o datos invalidos en Excel"
            End If
            ' One line per file row, numbered from 1 in row order, for example "Linea 2:
            ' Procesado". IIf evaluates both branches, so the serial column is read for every row
            ' when the file has one.
            str_resumen &= "Linea " & int_linea & ": " & IIf(str_estado = "", "Procesado", "SERIAL [" & If(p_dtt_datos.Columns.Contains("serial"), fila_horometro("serial").ToString, "") & "] ") & str_estado & vbCrLf
            int_linea += 1
        Next
        str_base = str_resumen & str_base
        Return str_base
    End Function
    ''' <summary>
    ''' Metodo para la lectura del id de un activo por el serial
    ''' </summary>
    ''' <param name="filaArchivo">Linea con la información por leer de la base de datos</param>
    ''' <returns>Número entero que representa el activo identificadoe n la base de datos, [retorna 0 en caso de que no se identifique al activo]</returns>
    Private Shared Function f_int_equipoActualizar(ByVal filaArchivo As DataRow) As Integer
        ' Returns 0 unless every check passes: a serial column exists, horometro and serial are
        ' not DBNull, horometro is numeric, and fecha holds a real date value. Exactly one
        ' equipment must also carry that serial.
        Dim int_idEquipo As Integer = 0
        If filaArchivo.Table.Columns.Contains("serial") Then
            If Not (filaArchivo.Item("horometro") Is DBNull.Value Or filaArchivo.Item("serial") Is DBNull.Value Or filaArchivo.Item("horometro") Is DBNull.Value) Then
                ' The fecha test looks at the cell's runtime type name. System.DateTime passes,
                ' but a date held as text or a DBNull fails and gives 0.
                If IsNumeric(filaArchivo.Item("horometro")) And filaArchivo("fecha").GetType.ToString.ToLower.Contains("date") Then
                    ' Single quotes in the serial are doubled for the SQL literal, so O'NEIL is
                    ' searched as 'O''NEIL'.
                    Dim dtt_resultado As DataTable = equ_equipo.f_dttequ_equipos("equipo_serial='" & filaArchivo("serial").ToString.Replace("'", "''") & "'", , "id")
                    ' No match and several matches both leave the result at 0.
                    If dtt_resultado.Rows.Count = 1 Then
                        int_idEquipo = dtt_resultado.Rows(0).Item("id")
                    End If
                End If
            End If
        End If
        Return int_idEquipo
    End Function
    ''' <summary>
    ''' Reads the rental state of one equipment inside one rental. Exactly one detail row returns
    ''' its estadoalquiler. No rows, or several, both return enu_estadoEquipo.duplicado.
    ''' </summary>
    Public Shared Function f_enu_estadoAlquilerEquipo(ByVal p_int_idEquipo As Integer, ByVal p_int_idAlquiler As Integer) As doc_Alquiler.enu_estadoEquipo
        Dim dtt_equipo As DataTable = equ_detalleAlquiler.f_dttequ_detalleAlquileres("[id_documento.alquiler]=" & p_int_idAlquiler & " and id_equipo=" & p_int_idEquipo, , "id,estadoalquiler")
        If dtt_equipo.Rows.Count = 1 Then
            Return dtt_equipo.Rows(0).Item("estadoalquiler")
        Else
            Return doc_Alquiler.enu_estadoEquipo.duplicado
        End If
    End Function
    ''' <summary>
    ''' Builds a one-row table in the shape of a return input (id, id_equipo, id_sucursal,
    ''' horometro, fechaDev, ultimaLectura). It does so only when the equipment has exactly one
    ''' detail line in the rental. Otherwise it returns a table with no columns and no rows.
    ''' </summary>
    Private Shared Function f_dtt_equipoAdevolver(ByVal p_int_idEquipo As Integer, ByVal p_int_idSucursal As Integer, ByVal p_int_idAlquiler As Integer, ByVal p_dbl_horometro As Double, ByVal p_dat_fecha As Date) As DataTable
        Dim dtt_resultado As New DataTable()
        Dim dtt_alquiler As DataTable = equ_detalleAlquiler.f_dttequ_detalleAlquileres("id_equipo=" & p_int_idEquipo & " and [id_documento.alquiler]=" & p_int_idAlquiler, , "id")
        If dtt_alquiler.Rows.Count = 1 Then
            dtt_resultado.Columns.Add(New DataColumn("id", GetType(Integer)))
            dtt_resultado.Columns.Add(New DataColumn("id_equipo", GetType(Integer)))
            dtt_resultado.Columns.Add(New DataColumn("id_sucursal", GetType(Integer)))
            dtt_resultado.Columns.Add(New DataColumn("horometro", GetType(Double)))
            dtt_resultado.Columns.Add(New DataColumn("fechaDev", GetType(Date)))
            dtt_resultado.Columns.Add(New DataColumn("ultimaLectura", GetType(Date)))
            Dim fila_equipo As DataRow = dtt_resultado.NewRow
            fila_equipo("id") = dtt_alquiler.Rows(0).Item("id")
            fila_equipo("id_equipo") = p_int_idEquipo
            fila_equipo("id_sucursal") = p_int_idSucursal
            fila_equipo("horometro") = p_dbl_horometro
            fila_equipo("fechaDev") = p_dat_fecha
            ' The reading date is set to the return date, so both columns hold p_dat_fecha.
            fila_equipo("ultimaLectura") = p_dat_fecha
            dtt_resultado.Rows.Add(fila_equipo)
        End If
        Return dtt_resultado
    End Function


    ''' <summary>
    ''' Metodo para la creación del Overhaul para un activo especifico
    ''' </summary>
    ''' <param name="p_id_equipo">Número entero que representa el activo para el cual se registra el Overhaul</param>
    ''' <param name="p_dbl_horometroActual">Número real que representa el valor en el horometro horometro actual del equipo</param>
    ''' <param name="p_dbl_horometroNuevo">Número real que representa el valor en el horometro Posterior al Overhaul del equipo</param>
    ''' <param name="p_dat_fecha">Fecha en que sucede el cambio en el horometro</param>
    ''' <param name="p_str_observaciones">Cadena de texto que justifca el cambio</param>
    ''' <param name="p_int_idUsuario">Usuario encargado del cambio</param>
    ''' <param name="p_str_eid">Cadena de texto que representa la empresa con las cuales se hacen las actualizaciones</param>
    ''' <returns>Resumen del proceso de actualización del Overhaul</returns>
    Public Shared Function f_str_registrarOverhall(ByVal p_id_equipo As Integer, p_int_idOT As Integer, ByVal p_bol_afectaProyeccion As Boolean, p_bol_reparacion As Boolean, ByVal p_bol_reiniciarHorometro As Boolean, ByVal p_dbl_horometroActual As Double, ByVal p_dbl_horometroNuevo As Double, ByVal p_dat_fecha As Date, ByVal p_str_observaciones As String, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String)
        ' All entities are prepared in memory first and then saved together in one transaction.
        ' The return value is "" when the commit succeeds, or an error message otherwise.
        Dim db As Database = conexion.CrearBaseDatos(New capadatos.samm_datos.conexion().f_str_cadenaConexion())
        Dim dba_ejecutor As DbConnection, str_resultado As String = ""
        Dim trn_transaccion As DbTransaction, obj_equipo As equ_equipo
        obj_equipo = New equ_equipo(p_id_equipo, p_int_idUsuario)
        ' These entities take their audit user from obj_equipo.f_int_getIdUsuarioModifico rather
        ' than from p_int_idUsuario.
        Dim obj_traza As New equ_trazabilidad(obj_equipo.f_int_getIdUsuarioModifico), obj_overHall As New capadatos.samm_datos.equ_overhall(obj_equipo.f_int_getIdUsuarioModifico())
        Dim obj_trazaOriginal As New capadatos.samm_datos.equ_trazabilidad(obj_equipo.f_int_getIdUsuarioModifico())
        ' The cycle that is open now is loaded by the id from f_int_idCicloActual, and it is
        ' closed further down with the reading taken before the change.
        Dim obj_cicloActual As New equ_cicloHorometro(f_int_idCicloActual(p_id_equipo), obj_equipo.f_int_getIdUsuarioModifico())
        Dim obj_cicloNuevo As New equ_cicloHorometro(obj_equipo.f_int_getIdUsuarioModifico())
        ' This trace records the reading before the change, against the cycle that is open now.
        With obj_trazaOriginal
            .a_int_id_documento = p_int_idOT
            .a_dbl_horometro = p_dbl_horometroActual
            .a_dat_fecha_ff = p_dat_fecha

            .a_int_id_equipo = p_id_equipo
            .a_int_id_tipoTrazabilidad = enu_equipo_tipoTrazabilidad.cambioHorometro
            .a_int_id_cicloHorometro = f_int_idCicloActual(p_id_equipo)
        End With
        With obj_equipo
            ' Example: actual 12000 and new 0. With a restart the equipment moves to 0. Without
            ' one it stays at 12000 and the new value is used only for the overhaul and the second
            ' trace.
            If p_bol_reiniciarHorometro Then
                .a_dbl_horometroActual = p_dbl_horometroNuevo
            Else
                .a_dbl_horometroActual = p_dbl_horometroActual
            End If
            .a_dat_ultimaLectura_fh = p_dat_fecha
        End With
        If p_bol_reparacion Then
            With obj_overHall
                .a_dbl_horometro = p_dbl_horometroNuevo
                .a_dat_fecha_ff = p_dat_fecha
                .a_int_id_equipo = obj_equipo.a_int_id
                .a_int_id_documento_ot = p_int_idOT
                ' The overhaul text stores the old reading, for example "Lectura: 12000 Hrs.".
                .a_str_overhall = "Lectura: " & p_dbl_horometroActual & " Hrs."
            End With
        End If

        With obj_cicloActual
            ' The current cycle is closed at the old reading whether or not the meter restarts.
            .a_dbl_horometroFinal = p_dbl_horometroActual
        End With
        With obj_cicloNuevo
            .a_int_id_equipo = p_id_equipo
            ' The new cycle is numbered one past the current one and starts and ends at the new
            ' reading, for example cycle 3 at 0 after cycle 2 ends at 12000.
            .a_int_Nciclo = obj_cicloActual.a_int_Nciclo + 1
            .a_str_cicloHorometro = p_str_observaciones

            .a_bol_reiniciarHorometro = p_bol_reiniciarHorometro
            .a_bol_reparacionMayor = p_bol_reparacion
            .a_dbl_horometroInicial = p_dbl_horometroNuevo
            .a_dbl_horometroFinal = p_dbl_horometroNuevo
            .a_bol_afectarProyeccion = p_bol_afectaProyeccion
        End With
        With obj_traza
            .a_dat_fecha_ff = p_dat_fecha
            .a_int_id_documento = p_int_idOT
            .a_int_id_tipoTrazabilidad = enu_equipo_tipoTrazabilidad.cambioHorometro
            .a_dbl_horometro = p_dbl_horometroNuevo
            .a_int_id_equipo = obj_equipo.a_int_id
            .a_str_trazabilidad = p_str_observaciones
        End With
        dba_ejecutor = db.CreateConnection()
        Using (dba_ejecutor)
            dba_ejecutor.Open()
            ' Every save below uses this transaction, so the equipment, cycles, traces and
            ' overhaul are committed together or rolled back together.
            trn_transaccion = dba_ejecutor.BeginTransaction()
            Try
                obj_equipo.f_strActualizar(trn_transaccion)
                obj_cicloActual.f_strActualizar(trn_transaccion)
                obj_trazaOriginal.f_strInsertar(p_str_uid, p_str_eid, trn_transaccion)
                If p_bol_reiniciarHorometro Then
                    ' The new cycle must be inserted before the second trace, because the trace
                    ' reads obj_cicloNuevo.a_int_id right after that insert.
                    obj_cicloNuevo.f_strInsertar(p_str_uid, p_str_eid, trn_transaccion)
                    obj_traza.a_int_id_cicloHorometro = obj_cicloNuevo.a_int_id
                    obj_traza.f_strInsertar(p_str_uid, p_str_eid, trn_transaccion)
                End If
                If p_bol_reparacion Then
                    obj_overHall.f_strInsertar(p_str_uid, p_str_eid, trn_transaccion)
                End If
                trn_transaccion.Commit()
            Catch ex As Exception
                ' On failure the original exception message is returned. If the rollback itself
                ' throws, the returned text describes the rollback exception instead.
                Try
                    trn_transaccion.Rollback()
                    str_resultado = ex.Message
                Catch ex1 As Exception
                    str_resultado = "Rollback Exception Type: " & ex1.GetType.ToString()
                    str_resultado &= " - Message: " & ex1.Message
                End Try
            Finally
                dba_ejecutor.Close()
            End Try
        End Using
        ' Schedules are adjusted only after a successful commit and only when the change affects
        ' projection. The adjustment runs for each active contract line of this equipment, outside
        ' the transaction.
        If str_resultado = "" AndAlso p_bol_afectaProyeccion Then
            Dim blWasError As Boolean = False
            Dim dttContrato As DataTable = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_equipo = " & p_id_equipo & " and active = 1", , , p_str_eid)
            For Each fila As DataRow In dttContrato.Rows
                Contrato.s_ajustarCronograma(New cnt_contratoEquipo(fila.Item("id"), 0), p_int_idUsuario, True, -1, p_str_uid, p_str_eid, p_str_eid, p_str_eid)
            Next
        End If

        Return str_resultado
    End Function
    ''' <summary>
    ''' Adds up (horometroFinal - horometroInicial) over every cycle of the equipment. For example,
    ''' cycles 0→12000 and 0→350 give 12350. With no cycles it returns the equipment's current
    ''' reading.
    ''' </summary>
    Public Shared Function f_dbl_horometroAcumulado(ByVal p_equipo As equ_equipo) As Double
        Dim dtt_ciclosAnteriores As DataTable = equ_cicloHorometro.f_dttequ_cicloHorometros("id_equipo=" & p_equipo.a_int_id, "nciclo", "nciclo,horometroinicial,horometrofinal", p_equipo.f_str_getEid())
        Dim fila_ciclo As DataRow, dbl_horometroActual As Double = 0.0

        If dtt_ciclosAnteriores.Rows.Count > 0 Then
            For Each fila_ciclo In dtt_ciclosAnteriores.Rows
                ' DataRow lookup by name ignores case here, so "horometroFinal" finds the column
                ' selected as "horometrofinal".
                dbl_horometroActual += fila_ciclo.Item("horometroFinal") - fila_ciclo.Item("horometroInicial")
            Next
        Else
            dbl_horometroActual = p_equipo.a_dbl_horometroActual
        End If
        Return dbl_horometroActual
    End Function

    ''' <summary>
    ''' The equipment is loaded only to get its eid for the query. Results are ordered by fecha_ff.
    ''' </summary>
    Public Shared Function f_dtt_overHaults(ByVal p_int_idEquipo As Integer) As DataTable
        Dim obj_equipo As New equ_equipo(p_int_idEquipo, 0), dtt_resultado As DataTable
        dtt_resultado = capadatos.samm_datos.equ_overhall.f_dttequ_overhalles("id_equipo=" & p_int_idEquipo, "fecha_ff ",, obj_equipo.f_str_getEid())
        Return dtt_resultado
    End Function

    Public Shared Function f_dtt_ciclosHorometro(ByVal p_int_idEquipo As Integer) As DataTable
        Dim obj_equipo As New equ_equipo(p_int_idEquipo, 0), fila_ciclo As DataRow, dtt_resultado As DataTable
        dtt_resultado = capadatos.samm_datos.equ_cicloHorometro.f_dttequ_cicloHorometros("id_equipo=" & p_int_idEquipo, "nciclo", "horometroInicial,horometroFinal,nciclo,id", obj_equipo.f_str_getEid())
        ' Adds a computed column per cycle, for example initial 0 and final 350 give horas = 350.
        dtt_resultado.Columns.Add(New DataColumn("horas", GetType(Double)))
        For Each fila_ciclo In dtt_resultado.Rows
            fila_ciclo.Item("horas") = fila_ciclo.Item("horometroFinal") - fila_ciclo.Item("horometroInicial")
        Next
        Return dtt_resultado
    End Function
    ''' <summary>
    ''' Metodo para la búsqueda del alquiler de un equipo en ocasión de su estadia (Despacho y devolucion) de un activo
    ''' dado el identificador del evento
    ''' </summary>
    ''' <param name="p_int_equipo">Número entero que representa el identificador del activo sobre el cual se hará la busqueda de la traza</param>
    ''' <param name="p_int_evento">Número entero que representa el identificador del elemento del DIS_evento</param>
    ''' <returns>Número entero que identifica el alquiler que contiene al equipo dentro del intervalo en que se encuentra en area del inicio (Despacho) hasta la fecha de regreso(Devolucion)</returns>
    Public Shared Function f_int_idAlquilerEquipoEvento(ByVal p_int_equipo As Integer, ByVal p_int_evento As Integer) As Integer
        ' Loads the event, then finds active traces of this equipment whose fecha_ff lies between
        ' the event's start and a_dat_duracion_hh and that point to a rental. It returns the
        ' rental of the first row fetched, or 0 when there is none.
        Dim int_idResultado As Integer = 0
        Dim obj_evento As New dis_evento(p_int_evento, 0)
        Dim dtt_resultado As DataTable = equ_trazabilidad.f_dttequ_trazabilidades(" id in ( select  equ_trazabilidad.id as traza from dis_evento inner join equ_trazabilidad on " &
                                                                                  Quavavan.f_str_fechaBD_hora(obj_evento.a_dat_fechaHoraInicio_ff) & "<= equ_trazabilidad .fecha_ff  and   equ_trazabilidad .fecha_ff <= " & Quavavan.f_str_fechaBD_hora(obj_evento.a_dat_duracion_hh) &
                                                                                  " and  equ_trazabilidad.id_equipo =dis_evento.id_equipo and equ_trazabilidad.active=1 and equ_trazabilidad.id_equipo>0 and equ_trazabilidad .[id_documento.alquiler]>0 and equ_trazabilidad.id_equipo= " & p_int_equipo &
                                                                                  ") and active=1 and [id_documento.alquiler]>0", , "top 1 id,[id_documento.alquiler] as alquiler ")
        If dtt_resultado.Rows.Count > 0 Then
            int_idResultado = dtt_resultado.Rows(0).Item("alquiler")
        End If

        Return int_idResultado
    End Function
    ''' <summary>
    ''' Moves the date of every active trace for this document and its rental to the closing date.
    ''' Only the result of the last update is returned, and an empty set returns "".
    ''' </summary>
    Public Shared Function f_str_actualizarTrazasEquipoAlquiler(ByVal p_obj_doc As doc_documento, ByVal p_dat_fechacierre As Date, ByVal p_int_usuario As Integer) As String
        Dim str_resultado As String = ""
        Dim dtt_trazas As DataTable = equ_trazabilidad.f_dttequ_trazabilidades(" active=1 and id_documento=" & p_obj_doc.a_int_id & " and [id_documento.alquiler]=" & p_obj_doc.a_int_id_documento)
        Dim obj_traza As equ_trazabilidad = Nothing
        For Each fila_traza As DataRow In dtt_trazas.Rows
            obj_traza = New equ_trazabilidad(fila_traza.Item("id"), p_int_usuario)
            obj_traza.a_dat_fecha_ff = p_dat_fechacierre
            str_resultado = obj_traza.f_strActualizar()
        Next
        Return str_resultado
    End Function
    ''' <summary>
    ''' Counts equipment whose catalog handles hour meters and that either is this equipment or,
    ''' when components are included, has it as parent. For id 5 with components the filter is
    ''' "[cat_catalogo.equipo_manejahorometro]=1 and (id=5 or id_equipo=5)". The brackets keep the
    ''' catalog condition applied to both ids.
    ''' </summary>
    Public Shared Function f_bol_manejaHorometro(ByVal p_int_idEquipo As Integer, ByVal p_bln_evaluaComponentes As Boolean) As Boolean
        Dim bol_resultado As Boolean = False
        Dim str_query As String = "[cat_catalogo.equipo_manejahorometro]=1 and (id=" & p_int_idEquipo
        If p_bln_evaluaComponentes Then
            str_query &= " or id_equipo=" & p_int_idEquipo
        End If
        str_query &= ")"
        bol_resultado = equ_equipo.f_dttequ_equipos(str_query, "1", "count(id)").Rows(0).Item(0) > 0
        Return bol_resultado
    End Function
    ''' <summary>
    ''' Metodo para la actualización de la sucursal de un equipo y sus componentes recursivamente
    ''' </summary>
    ''' <param name="p_int_equipo">Número entero que representa el equipo por actualizar</param>
    ''' <param name="p_int_equipopadre">Número entero que representa el equipo padre desde el cual se modifica la ubicación del activo y sus componentes</param>
    ''' <param name="p_int_usuario">Usuario encargado de registrar las modificaciones</param>
    ''' <returns>Cadena de texto que descrcibe el resultado de la actualización</returns>
    Public Shared Function f_str_actualizarDetalleEquipos(ByVal p_int_equipo As Integer, ByVal p_int_equipopadre As Integer, p_int_usuario As Integer) As String
        ' Copies the third party, branch, zone and address of the top parent onto this equipment
        ' and saves it. It then calls itself for each active child with the same top parent, so
        ' the whole subtree ends up with the root's location.
        Dim str_resultado As String = "", obj_equipoact As equ_equipo, obj_equipoPadre As equ_equipo
        Dim dtt_componentes As DataTable, obj_tercero As ter_tercero
        ' The child list is read before this equipment is updated. Children are the active
        ' equipment whose id_equipo is this one.
        dtt_componentes = equ_equipo.f_dttequ_equipos("active= 1 and id_equipo in(" & p_int_equipo & ")", , "id")
        obj_equipoact = New equ_equipo(p_int_equipo, p_int_usuario)
        ' With no parent given, the equipment is its own root. Its own values are written back to
        ' it, and its id is passed down as the parent for its children.
        If p_int_equipopadre > 0 Then
            obj_equipoPadre = New equ_equipo(p_int_equipopadre, p_int_usuario)
        Else
            obj_equipoPadre = New equ_equipo(p_int_equipo, p_int_usuario)
            p_int_equipopadre = p_int_equipo
        End If
        obj_tercero = New ter_tercero(obj_equipoPadre.a_int_id_tercero, 0)
        obj_equipoact.a_int_id_tercero = obj_equipoPadre.a_int_id_tercero
        obj_equipoact.a_int_id_sucursal = obj_equipoPadre.a_int_id_sucursal
        obj_equipoact.a_int_id_zona = obj_equipoPadre.a_int_id_zona
        obj_equipoact.a_int_id_sucursal = obj_equipoPadre.a_int_id_sucursal
        obj_equipoact.a_str_ubicacion = obj_equipoPadre.a_str_ubicacion
        obj_equipoact.f_strActualizar()
        For Each fila_componente As DataRow In dtt_componentes.Rows
            str_resultado &= f_str_actualizarDetalleEquipos(fila_componente.Item("id"), p_int_equipopadre, p_int_usuario)
        Next
        Return str_resultado
    End Function
#End Region
End Class
