Namespace samm_datos

    ''' <summary>
    ''' Sentencias sobre cualquier tabla y los metadatos de las tablas (gen_tabla, con el nombre
    ''' de cada tabla como lo escribe el código, y la vista gen_columna con sus columnas).
    ''' </summary>
    Public Class tablas

        ''' <summary>Ejecuta una sentencia completa en T-SQL y devuelve su resultado (vacío si no es una consulta).</summary>
        Public Shared Function f_dtt_ejecutarcomando(ByVal p_str_sql As String, Optional ByVal p_str_conexion As String = "") As DataTable
            Return conexion.f_obj_ejecutar(traductorSQL.f_str_traducir(p_str_sql), Nothing, p_str_conexion, True, {})
        End Function

        ''' <summary>
        ''' Las tablas de la aplicación con sus columnas tabla, esMultiempresa y duplicar. True da
        ''' solo las multiempresa, False solo las que no lo son, UseDefault todas.
        ''' </summary>
        Public Shared Function f_dtt_tablas(ByVal p_tri_multiempresa As TriState) As DataTable
            Dim l_str_sql As String = "SELECT tabla, esMultiempresa, duplicar FROM gen_tabla"
            Select Case p_tri_multiempresa
                Case TriState.True
                    l_str_sql &= " WHERE esMultiempresa = 1"
                Case TriState.False
                    l_str_sql &= " WHERE esMultiempresa = 0"
            End Select
            Return conexion.f_dtt_ejecutar(l_str_sql & " ORDER BY tabla", Nothing)
        End Function

        ''' <summary>
        ''' Las columnas (tabla, columna) que apuntan a la tabla de ese nombre sin prefijo: id_equipo
        ''' e id_equipo_&lt;calidad&gt; para "equipo".
        ''' </summary>
        Public Shared Function f_dtt_tablasXForanea(ByVal p_str_tabla As String) As DataTable
            Return conexion.f_dtt_ejecutar("SELECT tabla, columna FROM gen_columna WHERE columna = @p0 OR columna LIKE @p1 ORDER BY tabla, columna", Nothing,
                                          "id_" & p_str_tabla, "id\_" & p_str_tabla.Replace("_", "\_") & "\_%")
        End Function

        ''' <summary>SELECT columnas FROM tabla WHERE (filtro), sobre una tabla o vista dada por nombre.</summary>
        Public Shared Function f_dtt_tablasIDAE(ByVal p_str_tabla As Object, ByVal p_str_campos As String, ByVal p_str_filtro As String) As DataTable
            Return f_dtt_tablasQUAVAVAN("[" & p_str_tabla.ToString & "]", p_str_campos, p_str_filtro)
        End Function

        ''' <summary>SELECT columnas FROM origen WHERE (filtro), con el origen (tablas y uniones) como texto.</summary>
        Public Shared Function f_dtt_tablasQUAVAVAN(ByVal p_str_from As String, ByVal p_str_campos As String, ByVal p_str_filtro As String) As DataTable
            Dim l_str_sql As String = "SELECT " & IIf(String.IsNullOrWhiteSpace(p_str_campos), "*", p_str_campos).ToString & " FROM " & p_str_from
            If Not String.IsNullOrWhiteSpace(p_str_filtro) Then
                l_str_sql &= " WHERE (" & p_str_filtro & ")"
            End If
            Return conexion.f_dtt_ejecutar(traductorSQL.f_str_traducir(l_str_sql), Nothing)
        End Function

        ''' <summary>UPDATE tabla SET campos WHERE id: los campos son texto SQL ("a=1, b='x'").</summary>
        Public Shared Function f_str_actualizar(ByVal p_str_tabla As String, ByVal p_str_campos As String, ByVal p_int_id As Integer) As String
            Return conexion.f_str_ejecutar(traductorSQL.f_str_traducir("UPDATE [" & p_str_tabla & "] SET " & p_str_campos & " WHERE id = " & p_int_id), Nothing)
        End Function

        ''' <summary>Pasa las filas de la tabla de una empresa a otra: la columna pasa del eid viejo al nuevo.</summary>
        Public Shared Function f_str_actualizarXEID(ByVal p_str_tabla As String, ByVal p_str_columna As String, ByVal p_str_viejoEID As String, ByVal p_str_nuevoEID As String) As String
            Return f_str_cambiarValor(p_str_tabla, p_str_columna, p_str_viejoEID, p_str_nuevoEID)
        End Function

        ''' <summary>Pasa las filas que apuntan al registro origen para que apunten al destino.</summary>
        Public Shared Function f_str_actualizarXForanea(ByVal p_str_tabla As String, ByVal p_str_columna As String, ByVal p_int_idOrigen As Integer, ByVal p_int_idDestino As Integer) As String
            Return f_str_cambiarValor(p_str_tabla, p_str_columna, p_int_idOrigen, p_int_idDestino)
        End Function

        ''' <summary>UPDATE tabla SET columna = nuevo WHERE columna = viejo.</summary>
        Private Shared Function f_str_cambiarValor(ByVal p_str_tabla As String, ByVal p_str_columna As String, ByVal p_obj_viejo As Object, ByVal p_obj_nuevo As Object) As String
            Return conexion.f_str_ejecutar("UPDATE `" & p_str_tabla & "` SET `" & p_str_columna & "` = @p0 WHERE `" & p_str_columna & "` = @p1", Nothing, p_obj_nuevo, p_obj_viejo)
        End Function
    End Class

    ''' <summary>Metadatos de las columnas de las tablas de la aplicación (vista gen_columna).</summary>
    Public Class columnas

        ''' <summary>Las filas (tabla, columna, tipo, ordengrilla) que cumplen el filtro; todas si está vacío.</summary>
        Public Shared Function f_dtt_columnas(ByVal p_str_filtro As String) As DataTable
            Dim l_str_sql As String = "SELECT tabla, columna, tipo, ordengrilla FROM gen_columna"
            If Not String.IsNullOrWhiteSpace(p_str_filtro) Then
                l_str_sql &= " WHERE (" & p_str_filtro & ")"
            End If
            Return conexion.f_dtt_ejecutar(traductorSQL.f_str_traducir(l_str_sql & " ORDER BY tabla, posicion"), Nothing)
        End Function
    End Class

End Namespace
