Imports System.Data
Imports capadatos

Public Class Auditoria
    ''' <summary>
    ''' Método que devuelve los resultados de auditoia guardados en la base de datos
    ''' </summary>
    ''' <param name="p_str_filtro">Cadena que urve apara filtrar los resultados, numero, fechac, idusuario</param>
    ''' <param name="p_str_tabla">Nombre de la tabla a consultar</param>
    ''' <param name="p_int_operacion">Tipo de operación a buscar 1.editar, 2.eliminar</param>
    ''' <returns>Un datatable con los resultados de la auditoria</returns>
    ''' <remarks>La variable p_str_filtro lo que vaya a venirdel proceso_secundario debe ser numero, fechac o idusuario con pedazos de texto para que lo pueda manipular despues de acuerdo a lo necesitado
    ''' si p_int_operacion =0, buscar edición y eliminación. 1= busque con fecha modificacion diferente al de creación pero sin eliminar 2= busque los eliminados</remarks>
    Public Shared Function f_dtt_obtenerResultados(ByVal p_str_filtro As String, ByVal p_str_tabla As String, ByVal p_int_operacion As Integer, ByVal p_str_descripcion As String)
        Dim dtt As DataTable
        Dim consulta As String = ""
        Dim tabla As String = "[" & p_str_tabla & "]"
        Dim tablaConsulta As String = p_str_tabla.Replace(".", "_") ' cambiar los . por _ par poderconsultar las tabla de auditoria
        'Cambiar las palabras claves por nombres 
        If p_int_operacion = 2 Then
            p_str_filtro = p_str_filtro.Replace("fechac", tabla & ".fechaModificacion")
            p_str_filtro = p_str_filtro.Replace("idusuario", tabla & ".id_usuario_modifico")
            p_str_filtro = p_str_filtro & " and active = 0"
        ElseIf p_int_operacion = 1 Then
            p_str_filtro = p_str_filtro.Replace("fechac", tabla & ".fechaModificacion")
            p_str_filtro = p_str_filtro.Replace("idusuario", tabla & ".id_usuario_modifico")
            p_str_filtro = p_str_filtro & " and " & tabla & ".fechaCreacion<> " & capadatos.samm_datos.Idae.f_str_fechaBD(tabla & ".Fechamodificacion")
            p_str_filtro = p_str_filtro & " and active = 1"
        Else
            p_str_filtro = p_str_filtro.Replace("fechac", tabla & ".fechaCreacion")
            p_str_filtro = p_str_filtro.Replace("idusuario", tabla & ".id_usuario_creo")
        End If

        p_str_filtro = p_str_filtro.Replace("active", tabla & ".active")
        p_str_descripcion = Replace(p_str_descripcion, "'", "''")
        'filtro por descripcion'
        If p_str_descripcion <> "" Then
            consulta = tabla & ".[" & p_str_tabla.Substring(p_str_tabla.IndexOf("_") + 1) & "] like'%" & p_str_descripcion & "%'"
        End If
        If p_str_tabla = "cat_catalogo" Then
            If consulta <> "" Then
                consulta = consulta & " or catalogo_codigo like'%" & p_str_descripcion & "%' or codigoInventario like'%" & p_str_descripcion & "%'"
            Else
                consulta = "  catalogo_codigo like'%" & p_str_descripcion & "%' or codigoInventario like'%" & p_str_descripcion & "%'"
            End If
        End If

        If p_str_tabla = "ter_tercero" Then
            If consulta <> "" Then
                consulta = consulta & " or tercero_nit like'%" & p_str_descripcion & "%'"
            Else
                consulta = " tercero_nit like'%" & p_str_descripcion & "%'"
            End If
        End If

        If p_str_tabla = "equ_equipo" Then
            If consulta <> "" Then
                consulta = consulta & " or equipo_serial like'%" & p_str_descripcion & "%'"
            Else
                consulta = " equipo_serial like'%" & p_str_descripcion & "%'"
            End If
        End If

        If consulta <> "" Then
            If p_str_filtro <> "" Then
                p_str_filtro = p_str_filtro & " and(" & consulta & ")"
            Else
                p_str_filtro = consulta
            End If
        End If
        dtt = capadatos.samm_datos.auditoria.f_dtt_datos_auditoria(tablaConsulta, p_str_filtro)
        dtt.Columns.Add("tabla")
        dtt.Columns.Add("tablaconsulta")
        dtt.Columns.Add("tipoOperacion")
        Return dtt
    End Function

    ''' <summary>
    ''' Función que devuelve las sesiones activas
    ''' </summary>
    ''' <returns>Un DataTable con las sesiones activas</returns>
    Public Shared Function f_dttsesionesActivas()
        Return capadatos.samm_datos.auditoria.f_dtt_sesiones_activas()
    End Function
End Class
