' Partial class members that work with equipment hour-meter readings (horometro), warranty status,
' support shipments and service providers, all through the capadatos data-layer classes. Average
' daily usage comes from the equipment's trace records (equ_trazabilidad), with the equipment's
' own stored reading as a fallback. Sending a unit to support and getting it back both follow one
' order: validate or check the date, insert a document, build a trace that points at that
' document, then save trace and equipment together through f_str_regMovimiento. All the
' f_str_actualizarHorometro overloads fill in defaults and end in the ten-argument version, which
' validates, records the reading and may then adjust the visit schedule.
Imports capadatos.samm_datos
Imports capadatos
Imports Microsoft.VisualBasic

Partial Public Class Equipo

#Region "Equipo"

    ''' <summary>
    ''' Optiene el proveedor de un terceroServicio
    ''' </summary>
    ''' <param name="p_obj_equipo"></param>
    ''' <returns>Id proveedor </returns>
    Public Shared Function f_int_terceroServicio(ByVal p_obj_equipo As capadatos.samm_datos.equ_equipo) As Integer

        ' A provider stored directly on the equipment wins; the contract lookup below runs only
        ' when that id is zero or negative.
        If p_obj_equipo.a_int_id_tercero_servicio > 0 Then
            Return p_obj_equipo.a_int_id_tercero_servicio
        Else
            Dim dttContratos As DataTable

            ' Looks only at contracts with a service provider whose start and end dates strictly
            ' bracket the current moment. They are sorted by end date descending, so when several
            ' overlap, the one that ends latest is returned.
            dttContratos = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_equipo=" & p_obj_equipo.a_int_id & " and cnt_contrato_id_tercero_servicio>0 and cnt_contrato_fechaInicio_ff<" & Idae.f_str_fechaBD(Now) & " and cnt_contrato_fechafin_ff>" & Idae.f_str_fechaBD(Now),
                                                                            "cnt_contrato_fechafin_ff desc",
                                                                            "cnt_contrato_id_tercero_servicio",
                                                                            p_obj_equipo.f_str_getEid)
            ' No current contract gives 0, the same value the caller gets when nothing is known.
            If dttContratos.Rows.Count > 0 Then
                Return CInt(dttContratos.Rows(0).Item(0))
            End If
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Calcula los tempario disponibles para un equipo
    ''' </summary>
    ''' <param name="id_equipo"></param>
    ''' <param name="p_eid"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <remarks>probado</remarks>
    Public Shared Function f_str_tempariosXEquipo(ByVal id_equipo As Integer, ByVal p_eid As String,
        ByVal p_int_idUsuario As Integer,
        Optional ByVal p_bol_idVersion As Boolean = False) As String
        ' The equipment is loaded only to find its equipment catalog id; the tempario links are
        ' stored per catalog, not per unit.
        Dim obj_equipo As New equ_equipo(id_equipo, p_int_idUsuario)
        Dim dttTemparios As DataTable
        ' Keeps only active links for that catalog and uses distinct, so a tempario linked twice
        ' appears once in the result.
        dttTemparios = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("active=1 and [id_catalogo.equipo]=" & obj_equipo.a_int_id_catalogo_equipo, "[id_catalogo.tempario]", "distinct [id_catalogo.tempario] as id", p_eid)

        ' Joins the "id" column of every row into one comma-separated string, for example ids 3
        ' and 9 give "3,9".
        Return Miscelanea.f_str_campoToComas(dttTemparios, "id", ",")

    End Function

    ''' <summary>
    ''' Daily usage from the two most recent non-rental trace records: the hour-meter difference
    ''' divided by the days between them. With fewer than two records the result is 0.
    ''' </summary>
    Public Shared Function f_dbl_promedioUltimaTraza(ByVal p_int_idEquipo As Integer, ByVal p_eid As String) As Double
        Dim dttTrazabilidad As DataTable
        dttTrazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & enu_tipoTraza.alquiler & " and  id_equipo >0 and  id_equipo=" & p_int_idEquipo, "fecha_ff desc", "top 2 horometro,fecha_ff", p_eid)
        Dim int_dias As Long
        Dim long_diferenciaHorometros As Long
        Dim int_promedio As Long

        If dttTrazabilidad.Rows.Count > 1 Then
            ' Row 0 is the newest reading and row 1 the one before it, because of the descending
            ' date sort, so the day count is positive when dates differ.
            int_dias = DateDiff(DateInterval.Day, CDate(dttTrazabilidad.Rows(1)("fecha_ff")), CDate(dttTrazabilidad.Rows(0)("fecha_ff")))
            ' Two readings on the same day would divide by zero, so one day is used instead.
            If int_dias = 0 Then
                int_dias = 1
            End If
            ' Example: 1200 hours now and 1000 hours ten days earlier give 200, which becomes 20
            ' below; a lower newer reading gives a negative average.
            long_diferenciaHorometros = CLng(dttTrazabilidad.Rows(0)("horometro") - dttTrazabilidad.Rows(1)("horometro"))
            ' CLng rounds the quotient to a whole number, so 205 hours over 10 days returns 20,
            ' not 20.5, even though the function returns Double.
            int_promedio = CLng(long_diferenciaHorometros / int_dias)
            Return int_promedio
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Lifetime daily usage: the hour-meter change between the first and last non-rental trace
    ''' records, divided by the days between them. If the traces can't give a rising reading, it
    ''' falls back to the equipment's current reading divided by days since it was put into service.
    ''' </summary>
    Public Shared Function f_dbl_promedioVida(ByVal p_int_idEquipo As Integer, ByVal p_eid As String) As Double
        Dim dttTrazabilidad As DataTable
        Dim dttTrazabilidadPrimera As DataTable
        Dim int_dias As Long
        Dim long_diferenciaHorometros As Double
        Dim obj_equipoPedido As equ_equipo
        Dim int_promedio As Long

        ' The newest trace record. The filter on dates after 1900 leaves out records whose date is
        ' an empty default.
        dttTrazabilidad = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & enu_tipoTraza.alquiler & " and fecha_ff>" & Idae.f_str_fechaBD(#1/1/1900#) & " and id_equipo >0 and  id_equipo=" & p_int_idEquipo, _
                                                                            "fecha_ff desc", "top 1 horometro,fecha_ff", p_eid)

        ' The oldest trace record, with the same filter but ascending order.
        dttTrazabilidadPrimera = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & enu_tipoTraza.alquiler & " and fecha_ff>" & Idae.f_str_fechaBD(#1/1/1900#) & " and id_equipo >0 and  id_equipo=" & p_int_idEquipo, _
                                                                        "fecha_ff asc", "top 1 horometro,fecha_ff", p_eid)
        long_diferenciaHorometros = 0
        ' The trace path is used only when both records exist and the newest reading is strictly
        ' higher. Equal readings, or only one record, fall through to the stored-equipment
        ' estimate.
        If dttTrazabilidad.Rows.Count > 0 And dttTrazabilidadPrimera.Rows.Count > 0 AndAlso dttTrazabilidad.Rows(0)("horometro") > dttTrazabilidadPrimera.Rows(0)("horometro") Then
            ' Example: first reading 500 on day 0 and last reading 800 on day 30 give 30 days and
            ' an average of 10 per day.
            int_dias = DateDiff(DateInterval.Day, CDate(dttTrazabilidadPrimera.Rows(0)("fecha_ff")), CDate(dttTrazabilidad.Rows(0)("fecha_ff")))
            If int_dias = 0 Then
                int_dias = 1
            End If

            ' Kept as a Double, unlike f_dbl_promedioUltimaTraza, so fractions survive: 100 hours
            ' over 3 days returns about 33.33.
            long_diferenciaHorometros = (dttTrazabilidad.Rows(0)("horometro") - dttTrazabilidadPrimera.Rows(0)("horometro")) / int_dias
        Else
            ' Loaded with user -1 because it is only read here.
            obj_equipoPedido = New equ_equipo(p_int_idEquipo, -1)
            ' The fallback needs a positive current reading and a last-reading date after the
            ' start-up date. Otherwise the result stays 0.
            If obj_equipoPedido.a_dbl_horometroActual > 0 And obj_equipoPedido.a_dat_ultimaLectura_fh > obj_equipoPedido.a_dat_fechaPuestaMarcha_fh Then
                int_dias = DateDiff(DateInterval.Day, obj_equipoPedido.a_dat_fechaPuestaMarcha_fh, obj_equipoPedido.a_dat_ultimaLectura_fh)
                If int_dias = 0 Then
                    int_dias = 1
                End If

                ' Assumes the meter started at zero when the unit was put into service: 900 hours
                ' read 90 days after start-up gives 10 per day.
                long_diferenciaHorometros = obj_equipoPedido.a_dbl_horometroActual / int_dias
            End If
        End If

        Return long_diferenciaHorometros
    End Function

    ''' <summary>
    ''' Distributor warranty check, used per row by f_bol_tablaEquipoColumnasOk.
    ''' </summary>
    Public Shared Function f_bln_enGarantiaDistribuidor(ByVal p_dat_fechaVencimiento As Date, ByVal p_bln_manejaHorometro As Boolean, ByVal p_dbl_horometroActual As Double, ByVal p_dbl_horometroVencimiento As Double, ByVal p_str_garantiaCancelada As String) As Boolean
        ' The hour limit counts only when the catalog tracks hours and a positive limit is set.
        ' Exceeding it ends the warranty whatever the date: tracking on, limit 2000 and reading
        ' 2100 give False even with a future expiry.
        If p_bln_manejaHorometro And p_dbl_horometroVencimiento > 0 And p_dbl_horometroActual > p_dbl_horometroVencimiento Then
            Return False
        End If
        ' Valid through the expiry day itself (>=), and only while the cancellation text is empty.
        ' In Visual Basic a Nothing string compares equal to "", so a missing cancellation value
        ' also counts as not cancelled.
        Return p_dat_fechaVencimiento >= Today And p_str_garantiaCancelada = ""
    End Function

    ''' <summary>
    ''' Indica si el equipo esta en garantia de fabrica
    ''' </summary>
    ''' <param name="p_dat_fechaVencimiento"></param>
    ''' <param name="p_str_garantiaCancelada"></param>
    ''' <remarks>probado</remarks>
    Public Shared Function f_bln_enGarantiaFabrica(ByVal p_dat_fechaVencimiento As Date, ByVal p_str_garantiaCancelada As String) As Boolean
        ' Unlike the distributor check, the factory warranty has no hour limit and ends on the
        ' expiry day itself, because the comparison is strictly greater than today.
        Return p_dat_fechaVencimiento > Today And p_str_garantiaCancelada = ""
    End Function

    ''' <summary>
    ''' Adds the five column expressions that the warranty calculation reads to a caller's column
    ''' list, skipping any already present. Example: "id,horometroActual" becomes
    ''' "id,horometroActual" plus the expiry, handles-hours, warranty-hours and cancellation
    ''' expressions.
    ''' </summary>
    Public Shared Function f_str_columnasCalculargarantia(ByVal p_str_columnas As String) As String
        Dim strResult As String = p_str_columnas
        Dim strColumnas() As String = New String() {"vencimientoGarantiaDistribuidor_ff", "[cat_catalogo.equipo_manejaHorometro]", "horometroActual", "[cat_catalogo.equipo_garantiaHoras] as 'horasGarantia'", "garantiaCancelada"}
        For Each strColumna As String In strColumnas
            ' A plain, case-sensitive substring test: a column listed with different casing or
            ' aliasing is appended again.
            If p_str_columnas.IndexOf(strColumna) = -1 Then
                strResult = strResult & "," & strColumna
            End If
        Next

        Return strResult
    End Function

    ''' <summary>
    ''' Genera un documento salida taller y una traza tipo 4 por un equipo que se enviará a soporte
    ''' </summary>
    ''' <param name="p_dat_fecha"></param>
    ''' <param name="p_dbl_horometro"></param>
    ''' <param name="p_int_idEquipo"></param>
    ''' <param name="p_int_idSucursal"></param>
    ''' <param name="p_int_idTercero"></param>
    ''' <param name="p_int_idot"></param>
    ''' <param name="p_str_uid"></param>
    ''' <param name="p_str_eidEquipo"></param>
    ''' <param name="p_str_eidDocumentosalida"></param>
    ''' <param name="p_str_eidEstadoDocumento"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <returns>Mensaje de error o "" si se realizó correctamente</returns>
    ''' <remarks>probado</remarks>
    Public Shared Function f_str_generarSoporte(ByVal p_dat_fecha As Date, ByVal p_dbl_horometro As Double, ByVal p_int_idEquipo As Integer, ByVal p_int_idSucursal As Integer, ByVal p_int_idTercero As Integer, ByVal p_int_idot As Integer, ByVal p_str_uid As String, ByVal p_str_eidEquipo As String, ByVal p_str_eidDocumentosalida As String, ByVal p_str_eidEstadoDocumento As String, ByVal p_int_idUsuario As Integer) As String
        ' The trace is created empty and filled only after the output document exists, because it
        ' must carry that document's id.
        Dim obj_traz As New equ_trazabilidad(p_int_idUsuario)
        Dim obj_equipo As New equ_equipo(p_int_idEquipo, p_int_idUsuario)
        Dim obj_doc As New doc_documento_salida(p_int_idUsuario)
        Dim str_result As String

        ' The reading is validated before anything is written. A non-empty message is returned
        ' unchanged and no document is created.
        str_result = f_str_horometroValido(p_dbl_horometro, p_int_idEquipo, p_dat_fecha)
        If str_result = "" Then
            ' The document takes the branch and client the equipment has before the move; the new
            ' branch and client from the parameters go only to the trace and the equipment.
            With obj_doc
                .a_dat_fecha_fh = Now()
                ' The starting state is looked up for the workshop-output subtype, while the
                ' document itself is stored with the support-output subtype and its prefix.
                .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(enu_subTipoDocumento.salidaTaller, p_str_eidEstadoDocumento)
                .a_int_id_subtipoDocumento = enu_subTipoDocumento.salidaSoporte
                .a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                .a_int_id_tercero_cliente = obj_equipo.a_int_id_tercero
                .a_str_asunto = "Equipo para soporte"
                .a_str_prefijo = (New doc_subtipoDocumento(enu_subTipoDocumento.salidaSoporte, -1)).a_str_prefijo
                .a_int_id_documento = p_int_idot
                str_result = .f_strInsertar(p_str_uid, p_str_eidDocumentosalida, Nothing)
            End With

            ' A positive id together with an empty message both mark a successful insert; either
            ' failing stops the trace.
            If obj_doc.a_int_id > 0 And str_result = "" Then
                With obj_traz
                    .a_bol_esSoporte = True
                    .a_dat_fecha_ff = p_dat_fecha
                    .a_int_id_tipoTrazabilidad = enu_tipoTraza.soporte
                    .a_dbl_horometro = p_dbl_horometro
                    .a_int_id_equipo = p_int_idEquipo
                    .a_int_id_sucursal = p_int_idSucursal
                    .a_int_id_tercero = p_int_idTercero
                    .a_str_trazabilidad = "Soporte"
                    .a_int_id_documento = obj_doc.a_int_id

                    ' The stored reading is raised only when the catalog tracks hours and the new
                    ' value is not lower, so a smaller support reading stays in the trace but
                    ' never moves the equipment's counter backwards.
                    If f_bol_manejaHorometro((New equ_equipo(p_int_idEquipo, -1)).a_int_id_catalogo_equipo) Then
                        If p_dbl_horometro >= obj_equipo.a_dbl_horometroActual Then
                            obj_equipo.a_dbl_horometroActual = p_dbl_horometro
                        End If
                    End If
                End With
                ' The equipment is moved to the given branch and client, and both trace and
                ' equipment are saved in one call whose message becomes the result.
                obj_equipo.a_int_id_sucursal = p_int_idSucursal
                obj_equipo.a_int_id_tercero = p_int_idTercero
                Return f_str_regMovimiento(obj_traz, obj_equipo, p_str_uid, p_str_eidEquipo)
            Else
                ' The insert error is wrapped so callers can tell document failures apart from
                ' validation messages, which are returned bare.
                Return "falloInsertarDocumento(" & str_result & ")"
            End If
        End If
        Return str_result
    End Function

    ''' <summary>
    ''' Reverses f_str_generarSoporte: finds the output document of the unit's current support
    ''' shipment, records an entry document and a trace, and puts the equipment back with that
    ''' shipment's branch and client. On success the new entry document id is written to
    ''' p_int_idDocumentoEntrada.
    ''' </summary>
    Public Shared Function f_str_devolverSoporte(ByVal p_dat_fecha As Date, ByVal p_dbl_horometro As Double, ByVal p_int_idEquipo As Integer, ByRef p_int_idDocumentoEntrada As Integer, ByVal p_str_uid As String, ByVal p_str_eidEquipo As String, ByVal p_str_eidDocumentoEntrada As String, ByVal p_str_eidEstadoDocumento As String, ByVal p_int_idUsuario As Integer) As String
        Dim obj_trazActual As New equ_trazabilidad(p_int_idUsuario)
        Dim obj_equipo As New equ_equipo(p_int_idEquipo, p_int_idUsuario)
        Dim obj_doc As doc_documento_entrada
        Dim obj_docSalidaAfectado As doc_documento_salida
        Dim str_result As String

        obj_doc = New doc_documento_entrada(p_int_idUsuario)
        ' The output document is loaded through the id returned by f_int_equipoEnSoporte for this
        ' equipment.
        obj_docSalidaAfectado = New doc_documento_salida(f_int_equipoEnSoporte(p_int_idEquipo, p_str_eidEquipo), -1)

        ' The return date must be strictly later than the shipment date; the same instant or
        ' earlier returns "fechaInvalida" and writes nothing.
        If p_dat_fecha > obj_docSalidaAfectado.a_dat_fecha_fh Then
            With obj_doc
                .a_dat_fecha_fh = p_dat_fecha
                .a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(enu_subTipoDocumento.entradaTaller, p_str_eidEstadoDocumento)
                .a_int_id_subtipoDocumento = enu_subTipoDocumento.entradaSoporte
                .a_int_id_sucursal = obj_equipo.a_int_id_sucursal
                .a_int_id_tercero_cliente = obj_equipo.a_int_id_tercero
                ' Links the entry document to the output document it closes.
                .a_int_id_documento = obj_docSalidaAfectado.a_int_id
                .a_str_asunto = "Equipo devuelto de soporte"
                .a_str_prefijo = (New doc_subtipoDocumento(enu_subTipoDocumento.entradaSoporte, -1)).a_str_prefijo
                str_result = .f_strInsertar(p_str_uid, p_str_eidDocumentoEntrada, Nothing)
            End With
            If obj_doc.a_int_id > 0 And str_result = "" Then
                With obj_trazActual
                    .a_bol_esSoporte = False
                    .a_dat_fecha_ff = p_dat_fecha
                    .a_dbl_horometro = p_dbl_horometro
                    .a_int_id_equipo = p_int_idEquipo
                    ' Branch and client come from the original output document, not from the
                    ' equipment's present values, so the unit returns to where it was shipped
                    ' from.
                    .a_int_id_sucursal = obj_docSalidaAfectado.a_int_id_sucursal
                    .a_int_id_tercero = obj_docSalidaAfectado.a_int_id_tercero_cliente
                    .a_str_trazabilidad = "devolucin soporte"
                    .a_int_id_documento = obj_doc.a_int_id

                    If f_bol_manejaHorometro(obj_equipo.a_int_id_catalogo_equipo) Then
                        If p_dbl_horometro >= obj_equipo.a_dbl_horometroActual Then
                            obj_equipo.a_dbl_horometroActual = p_dbl_horometro
                        End If
                    End If
                End With
                ' Equipment location is restored the same way before saving.
                obj_equipo.a_int_id_sucursal = obj_docSalidaAfectado.a_int_id_sucursal
                obj_equipo.a_int_id_tercero = obj_docSalidaAfectado.a_int_id_tercero_cliente
                ' The out parameter is set only on this success path; on any failure it keeps the
                ' caller's value.
                p_int_idDocumentoEntrada = obj_doc.a_int_id
                Return f_str_regMovimiento(obj_trazActual, obj_equipo, p_str_uid, p_str_eidEquipo)
            Else
                Return "falloInsertarDocumento(" & str_result & ")"
            End If
        End If
        ' Reached only when the date check fails; insert failures return earlier with their own
        ' message.
        Return "fechaInvalida"
    End Function

    ''' <summary>
    ''' Fills the "ico_garantia" column of every row with the distributor warranty result. It
    ''' returns False and touches nothing when any of the five input columns is absent. The table
    ''' must already have an "ico_garantia" column, because the loop assigns to it.
    ''' </summary>
    Public Shared Function f_bol_tablaEquipoColumnasOk(ByRef p_dtt As DataTable) As Boolean
        Dim dat_fechaVencimientoDistribuidor As Date
        Dim bln_maneframeHorometro As Boolean
        Dim dbl_horometroActual As Double
        Dim dbl_horometroVencimiento As Double
        Dim str_garantiaCancelada As String
        bln_maneframeHorometro = False
        dbl_horometroActual = 0
        dbl_horometroVencimiento = 0
        str_garantiaCancelada = Nothing

        ' DataTable column-name lookups ignore case when the name is unique, so "horometroactual"
        ' and "garantiacancelada" match the columns that f_str_columnasCalculargarantia adds. The
        ' bracketed catalog expression arrives as the column
        ' "cat_catalogo.equipo_manejaHorometro".
        If p_dtt.Columns.Contains("vencimientoGarantiaDistribuidor_ff") And p_dtt.Columns.Contains("cat_catalogo.equipo_manejaHorometro") And p_dtt.Columns.Contains("horometroactual") And p_dtt.Columns.Contains("horasGarantia") And p_dtt.Columns.Contains("garantiacancelada") Then
            For Each obj As DataRow In p_dtt.Rows
                ' Every value is reset for each row so a null in one row never inherits the
                ' previous row's value.
                dat_fechaVencimientoDistribuidor = Nothing
                bln_maneframeHorometro = False
                dbl_horometroActual = 0
                dbl_horometroVencimiento = 0
                str_garantiaCancelada = Nothing
                ' A null expiry leaves the date at its default minimum, which is before today, so
                ' that row is reported out of warranty.
                If Not TypeOf obj.Item("vencimientoGarantiaDistribuidor_ff") Is DBNull Then
                    dat_fechaVencimientoDistribuidor = CType(obj.Item("vencimientoGarantiaDistribuidor_ff"), Date)
                End If

                If Not TypeOf obj.Item("cat_catalogo.equipo_manejaHorometro") Is DBNull Then
                    bln_maneframeHorometro = CType(obj.Item("cat_catalogo.equipo_manejaHorometro"), Boolean)
                End If

                If Not TypeOf obj.Item("horometroactual") Is DBNull Then
                    dbl_horometroActual = CType(obj.Item("horometroactual"), Double)
                End If

                If Not TypeOf obj.Item("horasGarantia") Is DBNull Then
                    dbl_horometroVencimiento = CType(obj.Item("horasGarantia"), Double)
                End If

                ' A null cancellation stays Nothing, which the warranty check treats like an empty
                ' string, that is, not cancelled.
                If Not TypeOf obj.Item("garantiacancelada") Is DBNull Then
                    str_garantiaCancelada = CType(obj.Item("garantiacancelada"), String)
                End If

                ' Passes the warranty hours as the hour limit, so a null or zero value there
                ' disables the hour rule for that row.
                obj.Item("ico_garantia") = f_bln_enGarantiaDistribuidor(dat_fechaVencimientoDistribuidor, bln_maneframeHorometro, dbl_horometroActual, dbl_horometroVencimiento, str_garantiaCancelada)
            Next

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes the equipment id as a string and converts it with CInt, so non-numeric text throws.
    ''' The result is the first column of the first row returned, or "" when there are no rows.
    ''' </summary>
    Public Shared Function f_str_CMM(ByVal p_int_idEquipo As String, ByVal p_str_procedimiento As String) As String
        Dim dttCMMs As DataTable
        Dim str_result As String = ""

        dttCMMs = equ_equipo.f_dtt_CMM(CInt(p_int_idEquipo), p_str_procedimiento)
        If dttCMMs.Rows.Count > 0 Then
            str_result = CStr(dttCMMs.Rows(0).Item(0))
        End If

        Return str_result

    End Function

    ''' <summary>
    ''' Builds the CMM text from the general parameter "cmm" in group "equipos". The first character
    ''' of the parameter decides whether the serial is prefixed, and the rest names what is passed
    ''' to cat_catalogo_equipo.f_str_CMM.
    ''' </summary>
    Public Shared Function f_str_CMM(ByVal p_str_serial As String, ByVal p_int_idCatalogoEquipo As Integer, ByVal p_str_eidConfig As String) As String

        Dim str_result As String = ""
        Dim str_param As String = Aplicacion.f_str_parametroGeneral("cmm", "equipos", p_str_eidConfig)

        ' With no parameter, the result is always the serial, a space, and the catalog value for
        ' "CMM".
        If str_param = "" Then 'Parametro de configuracion inhabilitado
            str_result = p_str_serial & " " & cat_catalogo_equipo.f_str_CMM(p_int_idCatalogoEquipo, "CMM")
        Else
            ' A leading "1" prefixes the serial and a space; any other first character leaves the
            ' serial out.
            If str_param.Substring(0, 1) = "1" Then
                'Uso serial 
                str_result = p_str_serial & " "
            End If
            ' Example: the parameter "1ABC" gives the serial, a space, and the catalog value for
            ' "ABC"; a one-character parameter passes an empty remainder.
            Try
                str_result = str_result & cat_catalogo_equipo.f_str_CMM(p_int_idCatalogoEquipo, str_param.Substring(1))
            Catch ex As Exception
                ' If that lookup throws, it falls back to "CMM" and keeps any serial prefix
                ' already added.
                str_result = str_result & cat_catalogo_equipo.f_str_CMM(p_int_idCatalogoEquipo, "CMM")
            End Try

        End If


        Return str_result

    End Function

    ''' <summary>
    ''' Reads the stored last-reading date from the equipment, loaded with user -1.
    ''' </summary>
    Public Shared Function f_dat_fechaUltimaLectura(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As DateTime
        Dim obj_equipo As New equ_equipo(p_int_idEquipo, -1)
        Return obj_equipo.a_dat_ultimaLectura_fh
    End Function

    ''' <summary>
    ''' Overload that adds no document (0) and forwards to the eight-argument version.
    ''' </summary>
    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
        ByVal p_int_id_Traza As Integer,
        ByVal p_dbl_horometro As Double,
        ByVal p_dat_fechaLectura As DateTime,
        ByVal p_int_idUsuario As Integer,
        ByVal p_enu_turno As enu_tipoTraza,
        ByVal p_str_notas As String) As String
        Return f_str_actualizarHorometro(p_int_id_equipo, p_int_id_Traza, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, p_enu_turno, p_str_notas, 0)
    End Function

    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
        ByVal p_dbl_horometro As Double,
        ByVal p_dat_fechaLectura As DateTime,
        ByVal p_int_idUsuario As Integer,
        ByVal p_int_idDocumento As Integer) As String
        ' A reading tied to a document gets no shift type (noTurno), and its note is "Hrs: "
        ' followed by the reading, for example "Hrs: 1500".
        Return f_str_actualizarHorometro(p_int_id_equipo, 0, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, enu_tipoTraza.noTurno, "Hrs: " & CStr(p_dbl_horometro), p_int_idDocumento)
    End Function

    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
                                                     ByVal p_int_id_Traza As Integer,
                                                     ByVal p_dbl_horometro As Double,
                                                     ByVal p_dat_fechaLectura As DateTime,
                                                     ByVal p_int_idUsuario As Integer,
                                                     ByVal p_enu_turno As enu_tipoTraza,
                                                     ByVal p_str_notas As String,
                                                     ByVal p_int_idDocumento As Integer) As String
        ' Forwards with no rental (0).
        Return f_str_actualizarHorometro(p_int_id_equipo, p_int_id_Traza, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, p_enu_turno, p_str_notas, p_int_idDocumento, 0)
    End Function

    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
                                                     ByVal p_int_id_Traza As Integer,
                                                     ByVal p_dbl_horometro As Double,
                                                     ByVal p_dat_fechaLectura As DateTime,
                                                     ByVal p_int_idUsuario As Integer,
                                                     ByVal p_enu_turno As enu_tipoTraza,
                                                     ByVal p_str_notas As String,
                                                     ByVal p_int_idDocumento As Integer,
                                                     ByVal p_int_idAlquiler As Integer) As String
        ' Forwards with no equipment state (0) to the full implementation.
        Return f_str_actualizarHorometro(p_int_id_equipo, p_int_id_Traza, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, p_enu_turno, p_str_notas, p_int_idDocumento, p_int_idAlquiler, 0)
    End Function

    ''' <summary>
    ''' Metodo para Actualizar horometro de un equipo. Si la traza no existe la crea
    ''' </summary>
    ''' <param name="p_int_id_equipo"></param>
    ''' <param name="p_int_id_Traza"></param>
    ''' <param name="p_dbl_horometro"></param>
    ''' <param name="p_dat_fechaLectura"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <param name="p_enu_turno"></param>
    ''' <param name="p_str_notas"></param>
    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
                                                     ByVal p_int_id_Traza As Integer,
                                                     ByVal p_dbl_horometro As Double,
                                                     ByVal p_dat_fechaLectura As DateTime,
                                                     ByVal p_int_idUsuario As Integer,
                                                     ByVal p_enu_turno As enu_tipoTraza,
                                                     ByVal p_str_notas As String,
                                                     ByVal p_int_idDocumento As Integer,
                                                     ByVal p_int_idAlquiler As Integer,
                                                     ByVal p_int_idEstadoEquipo As Integer) As String

        ' An id of 0 loads an empty trace, so the same method creates new trace records and edits
        ' existing ones.
        Dim obj_traz As New equ_trazabilidad(p_int_id_Traza, p_int_idUsuario)
        Dim obj_equipo As equ_equipo
        Dim str_error As String = ""

        ' The current hour-meter cycle is assigned before validation because an existing trace is
        ' validated against it.
        obj_traz.a_int_id_cicloHorometro = f_int_idCicloActual(p_int_id_equipo)
        ' A new trace is validated without a cycle, an existing one with its cycle; any non-empty
        ' message aborts before anything is changed.
        If obj_traz.a_int_id = 0 Then
            str_error = f_str_horometroValido(p_dbl_horometro, p_int_id_equipo, p_dat_fechaLectura)
        Else
            str_error = f_str_horometroValido(p_dbl_horometro, p_int_id_equipo, p_dat_fechaLectura, obj_traz.a_int_id_cicloHorometro)
        End If


        If str_error = "" Then 'si el horometro esta ok
            obj_equipo = New equ_equipo(p_int_id_equipo, p_int_idUsuario)
            With obj_traz
                .a_bol_esSoporte = False
                .a_dat_fecha_ff = p_dat_fechaLectura
                .a_dbl_horometro = p_dbl_horometro
                .a_int_id_equipo = p_int_id_equipo
                ' An explicit state above zero is set on both trace and equipment. Otherwise only
                ' a new trace copies the equipment's current state, and an existing trace keeps
                ' its own.
                If p_int_idEstadoEquipo > 0 Then
                    .a_int_id_estadoEquipo = p_int_idEstadoEquipo
                    obj_equipo.a_int_id_estadoEquipo = p_int_idEstadoEquipo
                ElseIf .a_int_id = 0 Then
                    .a_int_id_estadoEquipo = obj_equipo.a_int_id_estadoEquipo
                End If
                ' Same rule for the rental: an explicit id wins, a new trace looks up the
                ' equipment's rental, and an existing trace is left unchanged.
                If p_int_idAlquiler > 0 Then
                    .a_int_id_documento_alquiler = p_int_idAlquiler
                ElseIf .a_int_id = 0 Then
                    .a_int_id_documento_alquiler = f_int_alquilerDelEquipo(p_int_id_equipo, obj_equipo.f_str_getEid)
                End If
                .a_str_trazabilidad = p_str_notas
                .a_int_id_documento = p_int_idDocumento
                ' noTurno means "keep the trace type as it is", so an edited trace keeps its type
                ' unless a real type is passed.
                If p_enu_turno <> enu_tipoTraza.noTurno Then
                    .a_int_id_tipoTrazabilidad = p_enu_turno
                End If
            End With

            ' The equipment's current reading and last-reading date move only when
            ' f_bln_esUltimoHorometro accepts this value. The trace is saved either way.
            If f_bln_esUltimoHorometro(obj_equipo, p_dbl_horometro) Then
                obj_equipo.a_dbl_horometroActual = p_dbl_horometro
                obj_equipo.a_dat_ultimaLectura_fh = p_dat_fechaLectura
            End If

            ' Trace and equipment are saved together; the uid passed is the part of the
            ' equipment's uid before the first underscore.
            str_error = f_str_regMovimiento(obj_traz, obj_equipo, obj_equipo.f_str_getUid.Split("_"c)(0), obj_equipo.f_str_getEid())
            ' The visit schedule is adjusted only after the save succeeds, and its message becomes
            ' the method's result.
            If str_error = "" Then
                'llegado a este punto hubo exito total
                str_error = f_str_ajustarVisitasSegunParametro(obj_traz, obj_equipo, p_int_idUsuario)
            End If
        End If

        Return str_error
    End Function

    ''' <summary>
    ''' Decides from the trace whether the equipment's visit schedule must be recalculated. It calls
    ''' str_ajustarCronograma at most once and returns that message, or "" when nothing applies.
    ''' </summary>
    Public Shared Function f_str_ajustarVisitasSegunParametro(ByVal t_obj_traz As equ_trazabilidad,
                                                          ByVal t_obj_equipo As equ_equipo,
                                                          ByVal p_int_idUsuario As Integer) As String
        Dim str_resultadoAjuste As String = ""
        Dim str_param As String
        Dim bol_esUltimaVistaSalida As Boolean
        ' The parameter is a comma-separated list of trace type codes read for the equipment's
        ' eid; an empty value disables adjustment entirely.
        str_param = Aplicacion.f_str_parametroGeneral(enu_config.actualizarVisitas.ToString, "con", t_obj_equipo.f_str_getEid)
        bol_esUltimaVistaSalida = False

        If str_param <> "" Then
            If Not t_obj_traz Is Nothing Then
                ' Each entry is converted with CDbl, so a non-numeric entry throws. The first
                ' entry that matches any rule below triggers the adjustment and ends the loop.
                For Each str_valor As String In str_param.Split(","c)
                    ' A trace from a technical report qualifies when the list contains the
                    ' workshop-output code.
                    If t_obj_traz.a_int_id_reporteTecnico > 0 AndAlso (CDbl(str_valor) = enu_tipoTraza.salidaTaller) Then
                        bol_esUltimaVistaSalida = True
                    End If

                    If t_obj_traz.a_int_id_evento > 0 AndAlso (CDbl(str_valor) = enu_tipoTraza.EventoRegistroTrabajo And Not bol_esUltimaVistaSalida) Then
                        'si viene de una visita agrego el horometro de lestado final de la visita
                        bol_esUltimaVistaSalida = True
                    End If

                    If t_obj_traz.a_int_id_documento > 0 AndAlso (CDbl(str_valor) = enu_tipoTraza.documento And Not bol_esUltimaVistaSalida) Then
                        Dim obj_estadoSalidaTaller As doc_estadoTipoDocumento
                        ' A trace linked to a document qualifies, when the list contains the
                        ' document code, only if that document's state code is "CER".
                        obj_estadoSalidaTaller = New doc_estadoTipoDocumento((New doc_documento(t_obj_traz.a_int_id_documento, -1)).a_int_id_estadoTipoDocumento, -1)
                        bol_esUltimaVistaSalida = obj_estadoSalidaTaller.a_str_estadoTipoDocumento_codigo = "CER"
                    End If


                    ' Finally any trace qualifies whose own type code appears in the list.
                    If (t_obj_traz.a_int_id_tipoTrazabilidad = CDbl(str_valor) And Not bol_esUltimaVistaSalida) Then
                        bol_esUltimaVistaSalida = True
                    End If
                    ' Example: with two codes, if the first matches no rule and the second equals
                    ' the trace type, the schedule is adjusted once, on the second pass.
                    If bol_esUltimaVistaSalida Then
                        str_resultadoAjuste = str_ajustarCronograma(t_obj_equipo, p_int_idUsuario, 0)
                        Exit For
                    End If
                Next
            End If
        End If
        Return str_resultadoAjuste
    End Function


    ''' <summary>
    ''' Overload with no shift type, empty notes and, further down the chain, no document, rental or
    ''' state.
    ''' </summary>
    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
                                                     ByVal p_int_id_Traza As Integer,
                                                     ByVal p_dbl_horometro As Double,
                                                     ByVal p_dat_fechaLectura As DateTime,
                                                     ByVal p_int_idUsuario As Integer) As String
        Return f_str_actualizarHorometro(p_int_id_equipo, p_int_id_Traza, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, enu_tipoTraza.noTurno, "")
    End Function

    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
                                                     ByVal p_dbl_horometro As Double,
                                                     ByVal p_dat_fechaLectura As DateTime,
                                                     ByVal p_int_idUsuario As Integer) As String
        ' Always creates a new trace (id 0) with no shift type and empty notes.
        Return f_str_actualizarHorometro(p_int_id_equipo, 0, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, enu_tipoTraza.noTurno, "")
    End Function

    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
                                                     ByVal p_dbl_horometro As Double,
                                                     ByVal p_dat_fechaLectura As DateTime,
                                                     ByVal p_int_idUsuario As Integer,
                                                     ByVal p_enu_tipoTraza As enu_tipoTraza) As String
        ' Creates a new trace with the given trace type and empty notes.
        Return f_str_actualizarHorometro(p_int_id_equipo, 0, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, p_enu_tipoTraza, "")
    End Function

    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer,
                                                     ByVal p_dbl_horometro As Double,
                                                     ByVal p_dat_fechaLectura As DateTime,
                                                     ByVal p_int_idUsuario As Integer,
                                                     ByVal p_enu_tipoTraza As enu_tipoTraza,
                                                     ByVal p_str_notas As String) As String
        ' Creates a new trace with the given type and notes; it reaches the full implementation
        ' through the seven-argument overload.
        Return f_str_actualizarHorometro(p_int_id_equipo, 0, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, p_enu_tipoTraza, p_str_notas)
    End Function
#End Region
End Class
