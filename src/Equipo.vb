' Holds shared equipment routines: computing the next equipment id, recording a new hour-meter
' reading, duplicating an equipment under a new serial together with its attribute rows, and
' building the DataTables of variables, characteristics and checklist items that screens show.
' Every read goes through static samm_datos functions; in the calls shown, their arguments are a
' where-fragment, a sort, a column list and the eid. The variable builders start from catalog
' rows, add value columns, and fill those columns from the equipment's captured attribute rows.
' f_dtt_variablesAgrupadas and f_dtt_editarVariables call the builders below them, so the shape of
' those tables is shared.
Imports capadatos
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.OleDb
Partial Public Class Equipo
#Region "Funciones propias del Equipo"


    ''' <summary>
    ''' Queries max(id) over the equipment table and returns it plus one. For example, a max of 41
    ''' gives 42. The result is -1 when the query does not return exactly one numeric row.
    ''' </summary>
    Public Shared Function f_int_siguienteID(ByVal p_streid As String) As Integer
        Dim ldtt_maximo As DataTable = samm_datos.equ_equipo.f_dttequ_equipos("", "1", "max(id)", p_streid)
        ' With no equipment rows, max(id) comes back as DBNull, so IsNumeric fails and the method
        ' returns -1 instead of throwing on CInt.
        If ldtt_maximo.Rows.Count = 1 AndAlso IsNumeric(ldtt_maximo.Rows(0).Item(0)) Then
            Return CInt(ldtt_maximo.Rows(0).Item(0)) + 1
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' actualiza el horometro del motor
    ''' </summary>
    ''' <param name="p_int_id_equipo"></param>
    ''' <param name="p_dbl_horometro"></param>
    ''' <returns></returns>
    Public Shared Function f_str_actualizarHorometro(ByVal p_int_id_equipo As Integer, ByVal p_int_id_Traza As Integer, _
                                                     ByVal p_dbl_horometro As Double, ByVal p_dat_fechaLectura As Date, _
                                                     ByVal p_int_idUsuario As Integer, ByVal p_int_idDocumento As Integer) As String



        ' Loads the trace record p_int_id_Traza so its type can be reused. When the loaded
        ' object's a_int_id is 0, the type defaults to enu_tipoTraza.horometroEquipo.
        Dim lobj_traza As New samm_datos.equ_trazabilidad(p_int_id_Traza, -1)
        ' Delegates to the longer overload, passing the chosen trace type and an empty string in
        ' the position before the document id. IIf evaluates both branches, so
        ' a_int_id_tipoTrazabilidad is read even when it is not used.
        Return f_str_actualizarHorometro(p_int_id_equipo, p_int_id_Traza, p_dbl_horometro, p_dat_fechaLectura, p_int_idUsuario, _
IIf(lobj_traza.a_int_id = 0, enu_tipoTraza.horometroEquipo, lobj_traza.a_int_id_tipoTrazabilidad), "", p_int_idDocumento)
    End Function


#End Region


#Region "Duplicar Equipo"


    ''' <summary>
    ''' Duplica un equipo dependiendo del serial
    ''' </summary>
    ''' <param name="p_int_idEquipoOrigen"></param>
    ''' <param name="p_str_serial"></param>
    ''' <param name="p_int_idUsuarioactual"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_str_uid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_duplicarEquipo(ByVal p_int_idEquipoOrigen As Integer, ByVal p_str_serial As String, _
                                                ByVal p_int_idUsuarioactual As Integer, _
                                                ByVal p_str_eid As String, ByVal p_str_uid As String) As String


        ' Holds the method's outcome. An empty string means success and is replaced by the new id
        ' at the end; any other text is returned as-is.
        Dim lstr_resultado As String = ""
        ' Looks for any equipment that already has the requested serial. Replace doubles single
        ' quotes so the serial stays inside the SQL literal; for example, O'Neil becomes
        ' 'O''Neil'.
        Dim ldtt_equipo As DataTable = samm_datos.equ_equipo.f_dttequ_equipos("equipo_serial='" & Replace(p_str_serial, "'", "''") & "'", "", "", p_str_eid)
        ' The destination is built from the user id only, unlike the origin, which is loaded by
        ' its id. It therefore starts as a new record that is filled in below.
        Dim lobj_equipoDestino As New samm_datos.equ_equipo(p_int_idUsuarioactual)


        ' Any existing row with this serial stops the copy and yields "existeSerial". No equipment
        ' and no trace is written in that case.
        If ldtt_equipo.Rows.Count > 0 Then
            lstr_resultado = "existeSerial"
        Else
            Dim lobj_equipoOrigen As New samm_datos.equ_equipo(p_int_idEquipoOrigen, p_int_idUsuarioactual)
            Dim lobj_traza As New samm_datos.equ_trazabilidad(p_int_idUsuarioactual)
            ' Copies every listed field of the origin except the serial, which takes the new
            ' value. The id is not copied, so the destination gets its own id.
            With lobj_equipoDestino
                .a_int_id_estadoEquipo = lobj_equipoOrigen.a_int_id_estadoEquipo
                .a_dat_fechaImportacion_ff = lobj_equipoOrigen.a_dat_fechaImportacion_ff
                .a_dat_fechaPuestaMarcha_fh = lobj_equipoOrigen.a_dat_fechaPuestaMarcha_fh
                .a_dat_ultimaLectura_fh = lobj_equipoOrigen.a_dat_ultimaLectura_fh
                .a_dat_vencimientoGarantiaDistribuidor_ff = lobj_equipoOrigen.a_dat_vencimientoGarantiaDistribuidor_ff
                .a_dat_vencimientoGarantiaFabrica_ff = lobj_equipoOrigen.a_dat_vencimientoGarantiaFabrica_ff
                .a_dbl_costo = lobj_equipoOrigen.a_dbl_costo
                .a_dbl_horasGarantia = lobj_equipoOrigen.a_dbl_horasGarantia
                .a_dbl_horometroActual = lobj_equipoOrigen.a_dbl_horometroActual
                .a_dbl_promedioHoras = lobj_equipoOrigen.a_dbl_promedioHoras
                .a_int_id_catalogo_equipo = lobj_equipoOrigen.a_int_id_catalogo_equipo
                .a_int_id_sistema = lobj_equipoOrigen.a_int_id_sistema
                .a_int_id_sucursal = lobj_equipoOrigen.a_int_id_sucursal
                .a_int_id_tercero = lobj_equipoOrigen.a_int_id_tercero
                .a_int_id_tercero_comprador = lobj_equipoOrigen.a_int_id_tercero_comprador
                .a_int_id_tercero_servicio = lobj_equipoOrigen.a_int_id_tercero_servicio
                .a_int_id_versionEquipo = lobj_equipoOrigen.a_int_id_versionEquipo
                .a_int_id_zona = lobj_equipoOrigen.a_int_id_zona
                .a_str_equipo = lobj_equipoOrigen.a_str_equipo
                .a_str_equipo_codigo = lobj_equipoOrigen.a_str_equipo_codigo
                .a_str_equipo_serial = p_str_serial
                .a_str_nombreContacto = lobj_equipoOrigen.a_str_nombreContacto
                .a_str_observaciones = lobj_equipoOrigen.a_str_observaciones
                .a_str_telefonoContacto = lobj_equipoOrigen.a_str_telefonoContacto
                .a_str_ubicacion = lobj_equipoOrigen.a_str_ubicacion
            End With
            ' Seeds the trace with the origin's last reading date and current hour meter, branch
            ' and third party, so the duplicate starts from the same reading as the origin. The
            ' trace text is empty.
            With lobj_traza
                .a_dat_fecha_ff = lobj_equipoOrigen.a_dat_ultimaLectura_fh
                .a_dbl_horometro = lobj_equipoOrigen.a_dbl_horometroActual
                .a_int_id_sucursal = lobj_equipoOrigen.a_int_id_sucursal
                .a_int_id_tercero = lobj_equipoOrigen.a_int_id_tercero
                .a_str_trazabilidad = ""
            End With

            ' The trace and the destination are both passed to f_str_regMovimiento, and its
            ' returned string becomes the result. The later check treats an empty return as
            ' success.
            lstr_resultado = f_str_regMovimiento(lobj_traza, lobj_equipoDestino, p_str_uid, p_str_eid)

        End If

        ' a_int_id is read only after f_str_regMovimiento has run, so the id the destination holds
        ' at that point is what gets returned. Callers receive either that id as text or a message
        ' such as "existeSerial".
        If lstr_resultado = "" Then
            Return lobj_equipoDestino.a_int_id.ToString
        Else
            Return lstr_resultado
        End If


    End Function

    ''' <summary>
    ''' Método que duplica las caracteriísticas de un equipo a otro
    ''' </summary>
    ''' <param name="p_int_idEquipoOrigen"></param>
    ''' <param name="p_int_idEquipoDuplicar"></param>
    ''' <param name="p_str_serial"></param>
    ''' <param name="p_int_idUsuarioactual"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_str_uid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_duplicarEquipos(ByVal p_int_idEquipoOrigen As Integer, ByVal p_int_idEquipoDuplicar As Integer, ByVal p_str_serial As String, ByVal p_int_idUsuarioactual As Integer, _
                                           ByVal p_str_eid As String, ByVal p_str_uid As String) As String


        ' Stays empty when the two equipments belong to different catalogs. A mismatch therefore
        ' returns the same empty string as a copy with no errors.
        Dim lstr_resultado As String = ""

        Dim lobj_equipoOrigen As New samm_datos.equ_equipo(p_int_idEquipoOrigen, p_int_idUsuarioactual)
        Dim lobj_equipoDuplicar As New samm_datos.equ_equipo(p_int_idEquipoDuplicar, p_int_idUsuarioactual)
        ' Attributes are copied only between equipments of the same catalog, so both equipments
        ' have the same attribute definitions.
        If lobj_equipoDuplicar.a_int_id_catalogo_equipo = lobj_equipoOrigen.a_int_id_catalogo_equipo Then

            lstr_resultado = f_str_duplicarAtributos(lobj_equipoOrigen, lobj_equipoDuplicar, p_int_idUsuarioactual, p_str_eid, p_str_uid)

        End If
        Return lstr_resultado

    End Function


    ''' <summary>
    ''' For each attribute row of the origin, in id order, loads the row, points it at the
    ''' destination and inserts it. The insert results are concatenated, so the result is empty only
    ''' when every f_strInsertar call returned an empty string. p_obj_equipoDestino must already
    ''' have its a_int_id set; for example, an origin with 3 attribute rows produces 3 inserts under
    ''' that id.
    ''' </summary>
    Public Shared Function f_str_duplicarAtributos(ByVal p_obj_equipoOrigen As samm_datos.equ_equipo, _
                                                   ByVal p_obj_equipoDestino As samm_datos.equ_equipo, _
                                                   ByVal p_int_idUsuarioactual As Integer, _
                                                   ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim lstr_resultado As String = ""

        ' Fetches only the id column of the origin's attribute rows. Each full row is loaded
        ' separately inside the loop.
        Dim ldtt_caracteristicas As DataTable = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & p_obj_equipoOrigen.a_int_id, "", "id", p_str_eid)
        Dim lobj_equipoAtributoOrigen As samm_datos.equ_equipoAtributo

        For Each lrow_foreach_caracteristicas As DataRow In ldtt_caracteristicas.Rows
            lobj_equipoAtributoOrigen = New samm_datos.equ_equipoAtributo(lrow_foreach_caracteristicas.Item("id"), p_int_idUsuarioactual)
            ' Re-targets the loaded attribute to the destination before inserting, so the origin's
            ' own rows are not the ones changed by this call.
            lobj_equipoAtributoOrigen.a_int_id_equipo = p_obj_equipoDestino.a_int_id
            lstr_resultado &= lobj_equipoAtributoOrigen.f_strInsertar(p_str_uid, p_str_eid, Nothing)
        Next

        Return lstr_resultado


    End Function
#End Region

#Region "FUNCIONES PARA EQUIPO"

    ''' <summary>
    ''' Metodo que me retornarna las veriables de un equipo 
    ''' </summary>
    ''' <param name="p_int_idEquipo"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns></returns>
    Public Shared Function f_dtt_variables(ByVal p_int_idEquipo As Integer, _
                                           ByVal p_str_eid As String, _
                                           Optional ByVal p_int_idOT As Integer = 0, _
                                           Optional ByVal p_int_idReporteTecnico As Integer = 0) As DataTable

        ' The equipment is loaded only to learn its catalog, which decides the list of variables.
        ' The user id passed is 0.
        Dim lobj_equipo As New samm_datos.equ_equipo(p_int_idEquipo, 0)


        ' Takes the catalog's active variable attributes whose base attribute is also active and
        ' marked variable. They are sorted by section and then by order; f_dtt_variablesAgrupadas
        ' relies on this section sort to insert its section headers.
        Dim ldtt_equipo As DataTable = samm_datos.cat_catalogo_equipo_atributo.f_dttcat_catalogo_equipo_atributos( _
                                    "[id_catalogo.equipo]=" & lobj_equipo.a_int_id_catalogo_equipo & _
                                    " and cat_atributo_esVariable=1 and active=1" & _
                                    " and id_atributo in(select id from cat_atributo where active=1 and esVariable=1)", _
                                    "cat_atributo_id_seccionAtributo asc ,orden asc  ", _
                                    "id_atributo, cat_atributo_atributo,cat_atributo_id_seccionAtributo,valorminimo,valormaximo,bloquearcierreot,cat_atributo_valorminimo,cat_atributo_valormaximo,unidad", _
                                    p_str_eid)


        ' Chooses where the current values come from. A technical report id takes precedence over
        ' an OT id, and with neither the whole history of the equipment is used. Every source is
        ' sorted by fecha_ff DESC, so the first row for an attribute is its most recent value.
        Dim ldtt_equipoAtributo As DataView
        If p_int_idReporteTecnico > 0 Then
            ldtt_equipoAtributo = New DataView(samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("[id_reporteTecnico]=" & p_int_idReporteTecnico & " and id_equipo=" & p_int_idEquipo, "fecha_ff DESC", "id,id_atributo,equipoAtributo,id_reporteTecnico,unidad", p_str_eid))
        ElseIf p_int_idOT > 0 Then
            ' The OT source keeps only rows with id_reporteTecnico=0, so values captured under a
            ' technical report are not counted as OT values.
            ldtt_equipoAtributo = New DataView(samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_reporteTecnico=0 and [id_documento.ot]=" & p_int_idOT & " and id_equipo=" & p_int_idEquipo, "fecha_ff DESC", "id,id_atributo,equipoAtributo,id_reporteTecnico,unidad", p_str_eid))
        Else
            ' The general history selects "0 as id", so a value found there leaves the row's id at
            ' 0 and gives no record to point at.
            ldtt_equipoAtributo = New DataView(samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & p_int_idEquipo, "fecha_ff DESC", "0 as id,id_atributo,equipoAtributo,id_reporteTecnico,unidad", p_str_eid))
        End If


        Dim ldtt_equipoAtributoTMP As DataTable
        ' fecha_ff is added without a type because it will hold formatted date text. The other
        ' columns are numeric, and id is typed Integer.
        ldtt_equipo.Columns.Add("fecha_ff")
        ldtt_equipo.Columns.Add("ultimovalor", GetType(Double))
        ldtt_equipo.Columns.Add("valor", GetType(Double))
        ldtt_equipo.Columns.Add("idReporte", GetType(Double))
        ldtt_equipo.Columns.Add("id", GetType(Integer))


        For Each lrow_foreach As DataRow In ldtt_equipo.Rows

            ' When the catalog-equipment link sets both limits to 0, the limits of the attribute
            ' itself are used instead. For example, 0/0 with attribute limits 10/90 becomes 10/90.
            If lrow_foreach.Item("valorminimo") = 0 And lrow_foreach.Item("valormaximo") = 0 Then

                lrow_foreach.Item("valorminimo") = lrow_foreach.Item("cat_atributo_valorminimo")
                lrow_foreach.Item("valormaximo") = lrow_foreach.Item("cat_atributo_valormaximo")

            End If
            ' Defaults id and idReporte to 0, so rows without a captured value still carry
            ' numbers. Their valor stays DBNull.
            lrow_foreach.Item("id") = 0
            lrow_foreach.Item("idReporte") = 0
            ' The filter is replaced on every row, and the view keeps the query's descending date
            ' order. Item(0) is therefore the latest value for this attribute in the chosen
            ' source.
            ldtt_equipoAtributo.RowFilter = "id_atributo=" & lrow_foreach.Item("id_atributo")

            ' Values that are not numeric are skipped, so valor, id and idReporte keep their
            ' defaults.
            If ldtt_equipoAtributo.Count > 0 AndAlso IsNumeric(ldtt_equipoAtributo.Item(0).Item("equipoatributo")) Then
                lrow_foreach.Item("id") = ldtt_equipoAtributo.Item(0).Item("id")
                lrow_foreach.Item("valor") = CDbl(ldtt_equipoAtributo.Item(0).Item("equipoatributo"))
                lrow_foreach.Item("idReporte") = ldtt_equipoAtributo.Item(0).Item("id_reporteTecnico")
            End If

            ' Makes a separate query for each variable to get the latest active value of the
            ' equipment, whatever the OT or report. This costs one round trip per row, and the
            ' result fills ultimovalor and the day-level fecha_ff text.
            ldtt_equipoAtributoTMP = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & p_int_idEquipo & " and " & _
                                                                                        "id_atributo=" & lrow_foreach.Item("id_atributo") & _
                                                                                        " and active=1", "fecha_ff desc", "top 1 fecha_ff,equipoAtributo", p_str_eid)

            If ldtt_equipoAtributoTMP.Rows.Count > 0 Then
                If IsNumeric(ldtt_equipoAtributoTMP.Rows(0).Item("equipoAtributo")) Then lrow_foreach.Item("ultimovalor") = CDbl(ldtt_equipoAtributoTMP.Rows(0).Item("equipoAtributo"))

                lrow_foreach.Item("fecha_ff") = Format(ldtt_equipoAtributoTMP.Rows(0).Item("fecha_ff"), "dd/MM/yyyy")

            End If


        Next

        Return ldtt_equipo

    End Function
    ''' <summary>
    ''' Funcion para Cargar las varibales qu se preueden editar
    ''' </summary>
    ''' <param name="p_int_idEquipo"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns></returns>
    Public Shared Function f_dtt_variablesEditables(ByVal p_dat_fechaFiltroDesde As Date, ByVal p_dat_fechaFiltroHasta As Date, _
                                                    ByVal p_int_idVariable As Integer, ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String, _
                                           Optional ByVal p_int_idOT As Integer = 0, _
                                           Optional ByVal p_int_idReporteTecnico As Integer = 0) As DataTable

        Dim lobj_equipo As New samm_datos.equ_equipo(p_int_idEquipo, 0)
        Dim ldtt_variables As DataTable

        ' A year of 1900 in either date drops the date range, and every active reading of the
        ' variable is returned. Otherwise both dates are formatted by f_str_fechaBD_hora into a
        ' between clause. Each resulting row is one captured reading of p_int_idVariable, not a
        ' catalog row.
        If p_dat_fechaFiltroHasta.Year = 1900 Or p_dat_fechaFiltroDesde.Year = 1900 Then
            ldtt_variables = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos( _
             "id_equipo = " & p_int_idEquipo & _
             " and active = 1 and id_atributo = " & p_int_idVariable & " ", _
             "fecha_ff DESC", _
             "id,id_atributo,fecha_ff as fecha,cat_atributo_atributo,cat_atributo_id_seccionAtributo,cat_atributo_valorminimo,cat_atributo_valormaximo,unidad", _
             p_str_eid)
        Else
            ldtt_variables = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos( _
             "id_equipo = " & p_int_idEquipo & _
             " and active = 1 and id_atributo = " & p_int_idVariable & " and fecha_ff between " & _
             samm_datos.idae.f_str_fechaBD_hora(p_dat_fechaFiltroDesde) & " and " & _
             samm_datos.idae.f_str_fechaBD_hora(p_dat_fechaFiltroHasta) & " ", _
             "fecha DESC", _
             "id,id_atributo,fecha_ff as fecha,cat_atributo_atributo,cat_atributo_id_seccionAtributo,cat_atributo_valorminimo,cat_atributo_valormaximo,unidad", _
             p_str_eid)
        End If

        ' Uses the same precedence as f_dtt_variables: technical report, then OT, then history.
        ' Here the history branch is also limited to the variable and to the date window when one
        ' is given.
        Dim ldtt_variablesEquipoTmp As DataView
        If p_int_idReporteTecnico > 0 Then
            ldtt_variablesEquipoTmp = New DataView(samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("[id_reporteTecnico]=" & p_int_idReporteTecnico & " and id_equipo=" & p_int_idEquipo, "fecha_ff DESC", "id,id_atributo,equipoAtributo,id_reporteTecnico,unidad", p_str_eid))
        ElseIf p_int_idOT > 0 Then
            ldtt_variablesEquipoTmp = New DataView(samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_reporteTecnico=0 and [id_documento.ot]=" & p_int_idOT & " and id_equipo=" & p_int_idEquipo, "fecha_ff DESC", "id,id_atributo,equipoAtributo,id_reporteTecnico,unidad", p_str_eid))
        Else
            If p_dat_fechaFiltroHasta.Year = 1900 Or p_dat_fechaFiltroDesde.Year = 1900 Then
                ldtt_variablesEquipoTmp = New DataView(samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & p_int_idEquipo & " and id_atributo = " & p_int_idVariable, "fecha_ff DESC", "0 as id,id_atributo,equipoAtributo,id_reporteTecnico,unidad", p_str_eid))
            Else
                ldtt_variablesEquipoTmp = New DataView(samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos( _
                 "id_equipo=" & p_int_idEquipo & " and fecha_ff between " & _
                 samm_datos.idae.f_str_fechaBD_hora(p_dat_fechaFiltroDesde) & " and " & _
                 samm_datos.idae.f_str_fechaBD_hora(p_dat_fechaFiltroHasta) & " and id_atributo = " & p_int_idVariable, _
                 "fecha_ff DESC", "0 as id,id_atributo,equipoAtributo,id_reporteTecnico,unidad", p_str_eid))
            End If

        End If



        Dim ldtt_equipoAtributoTMP As DataTable
        ' No id column is added here because the reading query already returns id.
        ldtt_variables.Columns.Add("fecha_ff")
        ldtt_variables.Columns.Add("ultimovalor", GetType(Double))
        ldtt_variables.Columns.Add("valor", GetType(Double))
        ldtt_variables.Columns.Add("idReporte", GetType(Double))


        For Each lrow_foreach As DataRow In ldtt_variables.Rows

            If lrow_foreach.Item("cat_atributo_valorminimo") = 0 And lrow_foreach.Item("cat_atributo_valormaximo") = 0 Then

                lrow_foreach.Item("cat_atributo_valorminimo") = lrow_foreach.Item("cat_atributo_valormaximo")
                lrow_foreach.Item("cat_atributo_valorminimo") = lrow_foreach.Item("cat_atributo_valormaximo")
            End If
            ' idReporte defaults to 0, so readings with no match in the chosen source still carry
            ' a number.
            lrow_foreach.Item("idReporte") = 0
            ' Applies the same per-attribute filter as in f_dtt_variables. Every row here shares
            ' p_int_idVariable, so each one matches the same first view row.
            ldtt_variablesEquipoTmp.RowFilter = "id_atributo=" & lrow_foreach.Item("id_atributo")

            If ldtt_variablesEquipoTmp.Count > 0 AndAlso IsNumeric(ldtt_variablesEquipoTmp.Item(0).Item("equipoatributo")) Then
                lrow_foreach.Item("valor") = CDbl(ldtt_variablesEquipoTmp.Item(0).Item("equipoatributo"))
                lrow_foreach.Item("idReporte") = ldtt_variablesEquipoTmp.Item(0).Item("id_reporteTecnico")
            End If

            ' The lookup is narrowed to this row's own id, so ultimovalor and fecha_ff describe
            ' that same reading. The date text keeps hours and minutes because several readings
            ' can fall on one day.
            ldtt_equipoAtributoTMP = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & p_int_idEquipo & " and " & _
                                                                                        "id_atributo=" & lrow_foreach.Item("id_atributo") & _
                                                                                        " and active=1 and id = " & lrow_foreach.Item("id") & " ", "fecha_ff desc", "top 1 fecha_ff,equipoAtributo", p_str_eid)

            If ldtt_equipoAtributoTMP.Rows.Count > 0 Then
                If IsNumeric(ldtt_equipoAtributoTMP.Rows(0).Item("equipoAtributo")) Then lrow_foreach.Item("ultimovalor") = CDbl(ldtt_equipoAtributoTMP.Rows(0).Item("equipoAtributo"))

                lrow_foreach.Item("fecha_ff") = Format(ldtt_equipoAtributoTMP.Rows(0).Item("fecha_ff"), "dd/MM/yyyy HH:mm")

            End If


        Next

        Return ldtt_variables

    End Function

    ''' <summary>
    ''' Funcion para cargar la tabla de variables para editar
    ''' </summary>
    ''' <param name="p_dat_fechaFiltroDesde"></param>
    ''' <param name="p_dat_fechaFiltroHasta"></param>
    ''' <returns></returns>
    Public Shared Function f_dtt_editarVariables(ByVal p_dat_fechaFiltroDesde As Date, ByVal p_dat_fechaFiltroHasta As Date, _
        ByVal p_int_idVariable As Integer, ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer, _
        Optional ByVal p_int_idOT As Integer = 0, Optional ByVal p_int_idReporteTecnico As Integer = 0) As DataTable

        ' Returns the table from f_dtt_variablesEditables unchanged, built with the same date,
        ' variable, equipment, OT and report filters.
        Dim ldtt_return As DataTable = f_dtt_variablesEditables(p_dat_fechaFiltroDesde, p_dat_fechaFiltroHasta, _
                                                                p_int_idVariable, p_int_idEquipo, p_str_eid, _
                                                                p_int_idOT, p_int_idReporteTecnico)

        Return ldtt_return

    End Function
    ''' <summary>
    ''' Metodo para visualizar las variables validadas y agrupadas por sección
    ''' </summary>
    ''' <param name="p_int_idEquipo"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_dtt_variablesAgrupadas(ByVal p_int_idEquipo As Integer, _
                                                    ByVal p_str_eid As String, _
                                                    ByVal p_int_idUsuario As Integer, _
                                           Optional ByVal p_int_idOT As Integer = 0, _
                                           Optional ByVal p_int_idReporteTecnico As Integer = 0) As DataTable
        ' Turns the section-sorted variable list into a grouped list. Before the first row of each
        ' new section it inserts a header row marked with id, ultimovalor and idReporte set to -1
        ' and holding the upper-cased section name. For example, sections [2,2,5] become header 2,
        ' row, row, header 5, row.
        Dim ldtt_variables As DataTable = f_dtt_variables(p_int_idEquipo, p_str_eid, p_int_idOT, p_int_idReporteTecnico)
        Dim i As Integer = 0
        ' Starts at 0, so rows whose section id is 0 at the start of the list get no header.
        Dim lint_SeccionactualOrden As Integer = 0
        Dim lrow_nuevo As DataRow
        ' Rows.Count is re-read on every pass because inserts make the table longer. The loop only
        ' works because the rows arrive sorted by section.
        While (i < ldtt_variables.Rows.Count)

            If lint_SeccionactualOrden <> ldtt_variables.Rows(i).Item("cat_atributo_id_seccionAtributo") Then
                lrow_nuevo = ldtt_variables.NewRow
                lrow_nuevo.Item("id") = -1
                lrow_nuevo.Item("ultimovalor") = -1
                lrow_nuevo.Item("idReporte") = -1
                lrow_nuevo.Item("cat_atributo_atributo") = New samm_datos.cat_seccionAtributo(ldtt_variables.Rows(i).Item("cat_atributo_id_seccionAtributo"), p_int_idUsuario).a_str_seccionAtributo.ToUpper

                lint_SeccionactualOrden = ldtt_variables.Rows(i).Item("cat_atributo_id_seccionAtributo")
                ' Inserting at i pushes the current data row to i+1. The next pass then sees it in
                ' the same section and indents it instead of adding another header.
                ldtt_variables.Rows.InsertAt(lrow_nuevo, i)

            Else
                ' Prefixes each data row's name with Miscelanea.f_str_espacios(3), which sets data
                ' rows apart from the header rows.
                ldtt_variables.Rows(i).Item("cat_atributo_atributo") = Miscelanea.f_str_espacios(3) & ldtt_variables.Rows(i).Item("cat_atributo_atributo")
                ' A data row with a DBNull id gets ultimovalor -1, the same marker that header
                ' rows carry.
                If TypeOf (ldtt_variables.Rows(i).Item("id")) Is DBNull Then
                    ldtt_variables.Rows(i).Item("ultimovalor") = -1
                End If
            End If
            i += 1


        End While


        Return ldtt_variables
    End Function

    ''' <summary>
    ''' Builds the characteristics grid from the catalog's active attributes that are not variables.
    ''' Each row gets an empty valor, a 0 option id, the catalog default as valorDefecto and its
    ''' section's order, which is used to sort sections.
    ''' </summary>
    Public Shared Function f_dtt_caracteristicas(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As DataTable

        Dim lobj_equipo As New samm_datos.equ_equipo(p_int_idEquipo, 0)

        Dim ldtt_return As DataTable = samm_datos.cat_catalogo_equipo_atributo.f_dttcat_catalogo_equipo_atributos( _
                                    "[id_catalogo.equipo]=" & lobj_equipo.a_int_id_catalogo_equipo & _
                                    " and cat_atributo_esVariable=0 and active=1", _
                                    "ordenSeccion asc , orden asc ", "cat_atributo_id_tipoAtributo,cat_atributo_id_seccionAtributo,id_atributo," & _
                                    "cat_atributo_atributo,(select orden from cat_seccionAtributo where id=view_cat_catalogo_equipo_atributo.cat_atributo_id_seccionAtributo) as ordenSeccion,''as valor,0 as id_opcionatributo," & _
                                    "[catalogo.equipo_atributo] as valorDefecto,cat_atributo_esobligatorio as obligatorio,unidad,active,orden",
                                    p_str_eid)

        ' The rows go through s_insertarValores first, with OT and checklist ids of 0, and only
        ' then through s_insertarSecciones.
        s_insertarValores(p_int_idEquipo, ldtt_return, p_str_eid, 0, 0)
        s_insertarSecciones(ldtt_return, p_str_eid)

        Return ldtt_return

    End Function

    ''' <summary>
    ''' Consulta las variables parametrizadas para dicho equipo y para el checklist obteniendo los valores de la OT.
    ''' </summary>
    ''' <param name="p_int_idEquipo"></param>
    ''' <param name="p_int_idOT"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_dtt_variablesChecklist(ByVal p_int_idEquipo As Integer, ByVal p_int_idOT As Integer, ByVal p_str_eid As String, _
                                                    ByVal p_int_idCheckList As Integer) As DataTable
        ' Lists the checklist's active attributes that are not variables, in section and then item
        ' order. ordenSeccion is the constant -1, and the checklist's own value is exposed as
        ' valordefecto.
        Dim ldtt_Return As DataTable = samm_datos.cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos( _
                                       "active=1 and id_pruebachecklist=" & p_int_idCheckList & " and cat_atributo_esVariable=0", _
                                       "cat_atributo_id_seccionatributo asc,orden asc", _
                                       "pruebaCheckList_atributo,cat_atributo_id_tipoAtributo,cat_atributo_id_seccionAtributo," & _
                                       "id_atributo,cat_atributo_atributo,-1 as ordenSeccion,''as valor,0 as id_opcionatributo," & _
                                       "cat_atributo_esObligatorio as obligatorio,active,orden,pruebaCheckList_atributo as valordefecto", _
                                       p_str_eid)
        ' The OT and checklist ids are passed to s_insertarValores before sections are added,
        ' matching the order used in f_dtt_caracteristicas.
        s_insertarValores(p_int_idEquipo, ldtt_Return, p_str_eid, p_int_idOT, p_int_idCheckList)
        s_insertarSecciones(ldtt_Return, p_str_eid)
        ' Clearing Sort before ToTable makes the returned copy keep the table's row order rather
        ' than any sort left on DefaultView.
        ldtt_Return.DefaultView.Sort = ""
        Return ldtt_Return.DefaultView.ToTable
    End Function

    ''' <summary>
    ''' Consulta las variables parametrizadas para dicho equipo y para el checklist obteniendo los valores de la OT. 
    ''' Diferente a la funcion anterior que solo retorna las variables no editables.
    ''' </summary>
    ''' <param name="p_int_idEquipo"></param>
    ''' <param name="p_int_idOT"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_dtt_variablesChecklistEquipo(ByVal p_int_idEquipo As Integer, ByVal p_int_idOT As Integer, ByVal p_str_eid As String, _
                                                    ByVal p_int_idCheckList As Integer) As DataTable
        ' Has no esVariable filter, so variable and non-variable checklist attributes are both
        ' returned. The orden column is replaced by the order of the attribute's section,
        ' orden_seccion holds that same value, and the item's own order is exposed as
        ' orden_secciones.
        Dim ldtt_Return As DataTable = samm_datos.cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos( _
                                       "active=1 and id_pruebachecklist=" & p_int_idCheckList & " ", _
                                       "orden asc", _
                                       "pruebaCheckList_atributo,cat_atributo_id_tipoAtributo,cat_atributo_id_seccionAtributo," & _
                                       "id_atributo,cat_atributo_atributo,-1 as ordenSeccion,''as valor,0 as id_opcionatributo," & _
                                       "cat_atributo_esObligatorio as obligatorio,active,(select orden " & _
                                       " from cat_seccionAtributo where id= view_cat_pruebaCheckList_atributo.cat_atributo_id_seccionAtributo) as orden," & _
                                       "pruebaCheckList_atributo as valordefecto,(select orden " & _
                                       " from cat_seccionAtributo where id= view_cat_pruebaCheckList_atributo.cat_atributo_id_seccionAtributo) as orden_seccion, " & _
                                       "orden as orden_secciones", _
                                       p_str_eid)
        s_insertarValores(p_int_idEquipo, ldtt_Return, p_str_eid, p_int_idOT, p_int_idCheckList)
        ' Uses s_insertarSecciones_ot instead of s_insertarSecciones, unlike
        ' f_dtt_variablesChecklist.
        s_insertarSecciones_ot(ldtt_Return, p_str_eid)
        ldtt_Return.DefaultView.Sort = ""
        Return ldtt_Return.DefaultView.ToTable
    End Function


#End Region


End Class
