' Records the lending of equipment and its return, writing one traceability movement per equipment
' row and updating each item's hour meter and location. The lend and return functions walk a
' DataTable of rows with columns "id" and "horometro" (and "fecha" for returns), fill a
' traceability record and an equipment object, and pass both to Equipo.f_str_regMovimiento,
' concatenating the strings it returns. The location moves to the branch only when no traceability
' is dated after the loan date. After a return that reported nothing, the loan gets state 3 once
' every active item has a return date. An instance built with a loan id lists that loan's
' equipment with its current branch.
Imports System.Data.Common
Public Class prestamo

    ''' <summary>
    ''' Loan id read by f_dttHerramientas; a value of zero or less makes it return an empty table.
    ''' </summary>
    Dim m_idPrestamo As Integer
    Public Sub New(p_int_idPrestamo As Integer)
        m_idPrestamo = p_int_idPrestamo

    End Sub


    ''' <summary>
    ''' Returns "errorGuardar" when no table is given, otherwise the concatenated results of each
    ''' movement, so an empty string means no call reported anything.
    ''' </summary>
    Public Shared Function f_str_prestar(ByVal p_obj_prestamo As capadatos.samm_datos.equ_prestamo, ByVal p_int_idTercero As Integer, ByVal p_int_idSucursal As Integer, ByVal p_dtt_horometros As DataTable, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        If p_dtt_horometros Is Nothing Then : Return "errorGuardar" : End If
        Dim res As String = ""
        Dim objEquipo As capadatos.samm_datos.equ_equipo = Nothing
        Dim sucursal As New capadatos.samm_datos.ter_sucursal(p_int_idSucursal, -1)
        ' The contact name and phone written onto the equipment come from the user who delivered
        ' the loan, not from the branch.
        Dim objUsuario As New capadatos.samm_datos.seg_usuario(p_obj_prestamo.a_int_id_usuario_entrego, -1)


        For Each filah As DataRow In p_dtt_horometros.Rows
            Dim trazabilidad As New capadatos.samm_datos.equ_trazabilidad(p_idUsuario)
            trazabilidad.a_dat_fecha_ff = p_obj_prestamo.a_dat_fechaPrestamo_ff
            trazabilidad.a_dbl_horometro = filah.Item("horometro")
            trazabilidad.a_int_id_equipo = filah.Item("id")
            trazabilidad.a_int_id_prestamo = p_obj_prestamo.a_int_id
            trazabilidad.a_int_id_tercero = p_int_idTercero
            trazabilidad.a_int_id_sucursal = p_int_idSucursal
            trazabilidad.a_int_id_tipoTrazabilidad = 4 'Préstamo
            objEquipo = New capadatos.samm_datos.equ_equipo(trazabilidad.a_int_id_equipo, p_idUsuario)
            ' The hour meter only rises here: with a current reading of 120, a row of 100 keeps
            ' 120 and a row of 150 stores 150, while the last-reading date is set in both cases.
            If Equipo.f_bol_manejaHorometro(objEquipo.a_int_id_catalogo_equipo) Then
                If filah.Item("horometro") >= objEquipo.a_dbl_horometroActual Then
                    objEquipo.a_dbl_horometroActual = filah.Item("horometro")
                End If
                objEquipo.a_dat_ultimaLectura_fh = p_obj_prestamo.a_dat_fechaPrestamo_ff
            End If
            ' Without a branch (zero or less) the movement is still registered but the equipment
            ' keeps its recorded location.
            If p_int_idSucursal > 0 Then
                ' A traceability dated after the loan date means a later movement already sets
                ' where the equipment is, so the location is left untouched; only the count of
                ' rows is used.
                Dim ultimaTrazabilidad = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades(" id_equipo=" & trazabilidad.a_int_id_equipo & " and fecha_ff>" & capadatos.samm_datos.Idae.f_str_fechaBD_hora(p_obj_prestamo.a_dat_fechaPrestamo_ff), "fecha_ff desc", "top 1 id_tercero,id_sucursal,id_equipo_padre", p_eid)
                If ultimaTrazabilidad.Rows.Count = 0 Then
                    With objEquipo
                        .a_int_id_sucursal = p_int_idSucursal
                        .a_int_id_tercero = p_int_idTercero
                        .a_int_id_zona = sucursal.a_int_id_zona
                        .a_str_ubicacion = sucursal.a_str_Direccion
                        .a_str_telefonoContacto = objUsuario.a_str_telefono
                        .a_str_nombreContacto = objUsuario.a_str_nombre
                    End With
                End If
            End If
            res = res & Equipo.f_str_regMovimiento(trazabilidad, objEquipo, p_uid, p_eid)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Returns "noEquipos" without a table and "sucursalVacia" for branch 0; the third party is
    ''' taken from the branch rather than passed in.
    ''' </summary>
    Public Shared Function f_str_devolver(ByVal p_obj_prestamo As capadatos.samm_datos.equ_prestamo, ByVal p_idSucursal As Integer, ByVal p_dtt_horometros As DataTable, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer) As String
        If p_dtt_horometros Is Nothing Then : Return "noEquipos" : End If
        If p_idSucursal = 0 Then : Return "sucursalVacia" : End If
        Dim res As String = ""
        ' Loads the loan's equipment links once; the view is refiltered per row to find each link
        ' id.
        Dim dttPrestamos = capadatos.samm_datos.equ_prestamo_equipo.f_dttequ_prestamo_equipos("id_prestamo=" & p_obj_prestamo.a_int_id, "", "id,id_equipo", p_eid)
        Dim dv = New DataView(dttPrestamos, "", "", DataViewRowState.CurrentRows)
        Dim sucursal As New capadatos.samm_datos.ter_sucursal(p_idSucursal, -1)
        Dim idTercero As Integer = sucursal.a_int_id_tercero
        For Each filah As DataRow In p_dtt_horometros.Rows
            Dim objEquipo As capadatos.samm_datos.equ_equipo = Nothing

            Dim trazabilidad As New capadatos.samm_datos.equ_trazabilidad(p_idUsuario)
            trazabilidad.a_dat_fecha_ff = filah.Item("fecha")
            trazabilidad.a_dbl_horometro = filah.Item("horometro")
            trazabilidad.a_int_id_equipo = filah.Item("id")
            trazabilidad.a_int_id_prestamo = 0
            trazabilidad.a_int_id_sucursal = p_idSucursal
            trazabilidad.a_int_id_tercero = idTercero
            trazabilidad.a_int_id_tipoTrazabilidad = 5 'Devolución de herramienta
            trazabilidad.a_str_trazabilidad = "Devuelto por préstamo"
            objEquipo = New capadatos.samm_datos.equ_equipo(filah.Item("id"), p_idUsuario)
            ' Unlike lending, the returned reading overwrites the hour meter even when it is
            ' lower.
            objEquipo.a_dbl_horometroActual = filah.Item("horometro")
            objEquipo.a_dat_ultimaLectura_fh = filah.Item("fecha")

            ' The comparison still uses the loan date, not the return date in the row.
            Dim ultimaTrazabilidad = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades("id_equipo=" & trazabilidad.a_int_id_equipo & " and fecha_ff>" & capadatos.samm_datos.Idae.f_str_fechaBD_hora(p_obj_prestamo.a_dat_fechaPrestamo_ff), "fecha_ff desc", "top 1 id_tercero,id_sucursal,id_equipo_padre", p_eid)
            If ultimaTrazabilidad.Rows.Count = 0 Then
                With objEquipo
                    .a_int_id_sucursal = p_idSucursal
                    .a_int_id_tercero = idTercero
                    .a_int_id_zona = sucursal.a_int_id_zona
                    .a_str_ubicacion = sucursal.a_str_Direccion
                    ' Contact data here comes from the branch instead of a user.
                    .a_str_telefonoContacto = sucursal.a_str_telefono
                    .a_str_nombreContacto = sucursal.a_str_contacto
                End With
            End If

            res = res & Equipo.f_str_regMovimiento(trazabilidad, objEquipo, p_uid, p_eid)
            dv.RowFilter = "id_equipo=" & filah.Item("id")
            ' Each row's id must be among the loan's equipment, otherwise Rows(0) has no row and
            ' throws.
            Dim prestamoEquipo As New capadatos.samm_datos.equ_prestamo_equipo(dv.ToTable().Rows(0).Item("id"), p_idUsuario)
            prestamoEquipo.a_dat_fechaDevolucion_ff = filah.Item("fecha")
            res = res & prestamoEquipo.f_strActualizar(Nothing)
        Next
        ' The loan is only marked returned when every movement and link update returned an empty
        ' string.
        If res = "" Then
            res = f_establecerComoDevuelto(p_obj_prestamo, p_eid)
        End If
        Return res
    End Function

    Private Shared Function f_establecerComoDevuelto(ByVal p_obj_prestamo As capadatos.samm_datos.equ_prestamo, ByVal p_eid As String)
        Dim res As String = ""

        ' Items still carrying the 01/01/1900 return date count as not yet returned; any such
        ' active item leaves the loan state unchanged and "" is returned.
        Dim dttHerramientas As DataTable = capadatos.samm_datos.equ_prestamo_equipo.f_dttequ_prestamo_equipos("active = 1 and fechaDevolucion_ff=01/01/1900 and id_prestamo=" & p_obj_prestamo.a_int_id, "", "id", p_eid)
        If dttHerramientas.Rows.Count = 0 Then
            p_obj_prestamo.a_int_id_estadoPrestamo = 3 'Devuelto
            Return p_obj_prestamo.f_strActualizar(Nothing)
        End If

        Return ""
    End Function


    ''' <summary>
    ''' Overwrites the hour meter and last reading date and saves the equipment directly, with no
    ''' traceability record.
    ''' </summary>
    Private Shared Function f_str_actualizarEquipo(ByVal p_idEquipo As Integer, ByVal p_dbl_horometro As Double, ByVal p_dat_fecha As Date, ByVal p_eid As String, ByVal p_uid As String, ByVal p_idUsuario As Integer)
        Dim objEquipo As capadatos.samm_datos.equ_equipo = Nothing
        Dim res As String = ""

        objEquipo = New capadatos.samm_datos.equ_equipo(p_idEquipo, p_idUsuario)
        objEquipo.a_dbl_horometroActual = p_dbl_horometro
        objEquipo.a_dat_ultimaLectura_fh = p_dat_fecha
        res = objEquipo.f_strActualizar(Nothing)
        Return res
    End Function

    Public Function f_dttHerramientas(ByVal p_str_eid As String) As DataTable
        If m_idPrestamo > 0 Then
            ' The branch column is selected as an empty text placeholder so each row can be filled
            ' below; observations come from a database function per equipment and loan.
            Dim dttPrestamos = capadatos.samm_datos.equ_prestamo_equipo.f_dttequ_prestamo_equipos("id_prestamo=" & m_idPrestamo & " and active=1", "", "id,id_equipo,equ_equipo_equipo,equ_equipo_equipo_serial,equ_equipo_horometroActual,fechaDevolucion_ff as equ_prestamo_equipo_fechadevolucion_fh, '' as ter_sucursal_sucursal, dbo.f_caracterisiticasEquipoPrestado (id_equipo, id_prestamo) as equ_equipo_observaciones", p_str_eid)
            If dttPrestamos.Rows.Count > 0 Then
                ' Branch names are fetched in a single query using a comma-joined list of the
                ' loan's equipment ids.
                Dim dttSucursales = capadatos.samm_datos.equ_equipo.f_dttequ_equipos("id in(" & Miscelanea.f_str_campoToComas(dttPrestamos, "id_equipo", ",") & ")", "", "id,ter_sucursal_sucursal", p_str_eid)
                For Each filah In dttPrestamos.Rows
                    If IsNumeric(filah.Item("id_equipo")) Then
                        ' Expects every numeric equipment id to be found in the branch query; a
                        ' missing id leaves Select empty and indexing it throws.
                        filah.Item("ter_sucursal_sucursal") = dttSucursales.Select("id=" & filah.Item("id_equipo"))(0).Item("ter_sucursal_sucursal")
                    End If
                Next
            End If
            Return dttPrestamos
        End If
        Return New DataTable
    End Function
End Class
