' Chooses the print-format report for equipment records: active format reports in the 'Equipos'
' category are queried, filtered by the user's profile functionalities unless the user is a super
' administrator, and the first report id by display order is returned.
Imports capadatos
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class Equipo

#Region "Funciones"


    Public Shared Function f_int_obtener_idReporte(p_str_eid As String, p_int_idUsuario As Integer) As Integer
        Dim dt As DataTable
        Dim id_reportes = 0


        Dim p_obj_seg_usuario As New samm_datos.seg_usuario(p_int_idUsuario, p_int_idUsuario)
        If (p_obj_seg_usuario.a_int_id_perfil = enu_perfil.superAdministrador) Then
            dt = samm_datos.rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria = 'equ_equipo' and active = 1 and id_reporte in (select id from rep_reporte where esformato = 1) and id_categoria in (select id from rep_categoria where categoria = 'Equipos')", "rep_reporte_orden asc", "", p_str_eid)
        Else

            dt = samm_datos.rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria = 'equ_equipo' and active = 1 and id_reporte in (select id from rep_reporte where esformato = 1) and id_categoria in (select id from rep_categoria where categoria = 'Equipos') and rep_reporte_id_funcionalidad in (select id_funcionalidad from seg_perfil_funcionalidad where active = 1 and id_perfil = '" & p_obj_seg_usuario.a_int_id_perfil & "')", "rep_reporte_orden asc", "", p_str_eid)
        End If
        ' Rows are sorted by rep_reporte_orden ascending, so the lowest-ordered report wins; with
        ' no rows the function returns 0.
        If dt.Rows.Count > 0 Then
            ' id_reportes is an Integer inferred from its 0 initializer, so the text is converted
            ' back to a number on assignment.
            id_reportes = dt.Rows(0)("id_reporte").ToString
        End If


        Return id_reportes
    End Function

#End Region


End Class
