Imports System.Globalization

Namespace samm_datos

    ''' <summary>
    ''' Utilidades de la capa de datos: fechas para las sentencias, conteos, sentencias sueltas y
    ''' el almacén de llaves cifradas (tabla seg_clave: hash del nombre de la llave y su valor).
    ''' </summary>
    Partial Public Class Idae

        ''' <summary>
        ''' Una fecha como literal 'aaaa-MM-dd' para unir a una sentencia. Un texto que no es fecha
        ''' es una expresión de columna y se devuelve tal cual.
        ''' </summary>
        Public Shared Function f_str_fechaBD(ByVal p_dat_fecha_ff As Object) As String
            Return f_str_literalFecha(p_dat_fecha_ff, "yyyy-MM-dd")
        End Function

        ''' <summary>Una fecha con hora como literal 'aaaa-MM-dd HH:mm:ss'.</summary>
        Public Shared Function f_str_fechaBD_hora(ByVal p_dat_fecha As Object) As String
            Return f_str_literalFecha(p_dat_fecha, "yyyy-MM-dd HH:mm:ss")
        End Function

        Private Shared Function f_str_literalFecha(ByVal p_obj_fecha As Object, ByVal p_str_formato As String) As String
            Dim l_dat_fecha As Date
            If TypeOf p_obj_fecha Is Date Then
                l_dat_fecha = CDate(p_obj_fecha)
            ElseIf Not Date.TryParse(Convert.ToString(p_obj_fecha, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, l_dat_fecha) Then
                Return Convert.ToString(p_obj_fecha, CultureInfo.InvariantCulture)
            End If
            Return "'" & l_dat_fecha.ToString(p_str_formato, CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>Cuenta las filas de la tabla que cumplen el filtro (y son de la empresa, si se da).</summary>
        Public Shared Function f_int_numRegistrosXtabla(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_eid As String) As Integer
            Dim l_str_sql As String = "SELECT COUNT(*) FROM [" & p_str_tabla & "]"
            Dim l_objV_valores() As Object = {}
            Dim l_strL_condiciones As New List(Of String)
            If Not String.IsNullOrEmpty(p_str_eid) Then
                l_strL_condiciones.Add("eid LIKE @p0")
                l_objV_valores = {p_str_eid & "%"}
            End If
            If Not String.IsNullOrWhiteSpace(p_str_filtro) Then
                l_strL_condiciones.Add("(" & p_str_filtro & ")")
            End If
            If l_strL_condiciones.Count > 0 Then
                l_str_sql &= " WHERE " & String.Join(" AND ", l_strL_condiciones)
            End If
            Return CInt(conexion.f_obj_escalar(traductorSQL.f_str_traducir(l_str_sql), Nothing, l_objV_valores))
        End Function

        ''' <summary>Ejecuta una sentencia sin resultado. Devuelve "" o el mensaje del error.</summary>
        Public Shared Function f_str_ejecutarComandoSQL(ByVal p_str_sql As String) As String
            Return conexion.f_str_ejecutar(traductorSQL.f_str_traducir(p_str_sql), Nothing)
        End Function

        ''' <summary>Las llaves guardadas: (0, i) el hash del nombre y (1, i) el valor cifrado.</summary>
        Public Shared Function f_strV_getKeys() As String(,)
            Dim l_dtt As DataTable = conexion.f_dtt_ejecutar("SELECT hashClave, valor FROM seg_clave WHERE active = 1 ORDER BY id", Nothing)
            Dim l_strV_llaves(1, l_dtt.Rows.Count - 1) As String
            For i As Integer = 0 To l_dtt.Rows.Count - 1
                l_strV_llaves(0, i) = l_dtt.Rows(i)("hashClave").ToString
                l_strV_llaves(1, i) = l_dtt.Rows(i)("valor").ToString
            Next
            Return l_strV_llaves
        End Function

        ''' <summary>
        ''' Guarda el valor cifrado de la llave de ese hash, con el usuario y la fecha del cambio.
        ''' Devuelve "" o el mensaje del error.
        ''' </summary>
        Public Shared Function f_str_guardarValor(ByVal p_str_hashClave As String, ByVal p_str_valor As String, ByVal p_int_idUsuarioAutenticado As Integer) As String
            Return conexion.f_str_ejecutar("UPDATE seg_clave SET valor = @p0, id_usuario_modifico = @p1, fechaModificacion = @p2 WHERE hashClave = @p3",
                                       Nothing, p_str_valor, p_int_idUsuarioAutenticado, Now, p_str_hashClave)
        End Function
    End Class

    ''' <summary>El mismo ayudante de Idae con el nombre que usa otra parte del código.</summary>
    Public Class Quavavan
        Inherits Idae
    End Class

End Namespace
