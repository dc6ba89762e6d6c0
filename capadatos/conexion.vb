Imports System.Configuration
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports MySqlConnector

Namespace samm_datos

    ''' <summary>
    ''' Conexión a la base de datos. La cadena viene de la configuración del programa que usa la
    ''' librería (connectionStrings "samm"). Toda sentencia de la capa pasa por aquí.
    ''' </summary>
    Public Class conexion

        Public Const c_str_nombreCadena As String = "samm"

        Public Function f_str_cadenaConexion() As String
            Dim l_obj_cadena As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(c_str_nombreCadena)
            If l_obj_cadena Is Nothing Then
                Throw New ConfigurationErrorsException("Falta la cadena de conexión '" & c_str_nombreCadena & "' en la configuración")
            End If
            Return l_obj_cadena.ConnectionString
        End Function

        Public Shared Function CrearBaseDatos(ByVal p_str_cadenaConexion As String) As Database
            Return New Database(p_str_cadenaConexion)
        End Function

        ''' <summary>Ejecuta una sentencia y devuelve su resultado como tabla.</summary>
        Friend Shared Function f_dtt_ejecutar(ByVal p_str_sql As String, ByVal p_obj_transaccion As DbTransaction, ByVal ParamArray p_objV_valores() As Object) As DataTable
            Return f_obj_ejecutar(p_str_sql, p_obj_transaccion, "", True, p_objV_valores)
        End Function

        ''' <summary>Ejecuta una sentencia y devuelve el primer valor de su resultado.</summary>
        Friend Shared Function f_obj_escalar(ByVal p_str_sql As String, ByVal p_obj_transaccion As DbTransaction, ByVal ParamArray p_objV_valores() As Object) As Object
            Return f_obj_ejecutar(p_str_sql, p_obj_transaccion, "", False, p_objV_valores)
        End Function

        ''' <summary>Ejecuta una sentencia sin resultado. Devuelve "" o el mensaje del error.</summary>
        Friend Shared Function f_str_ejecutar(ByVal p_str_sql As String, ByVal p_obj_transaccion As DbTransaction, ByVal ParamArray p_objV_valores() As Object) As String
            Try
                f_obj_ejecutar(p_str_sql, p_obj_transaccion, "", False, p_objV_valores)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Ejecuta la sentencia en la conexión de la transacción, o en una conexión propia que se
        ''' cierra al terminar. Los valores van como parámetros @p0, @p1...
        ''' </summary>
        Friend Shared Function f_obj_ejecutar(ByVal p_str_sql As String, ByVal p_obj_transaccion As DbTransaction, ByVal p_str_cadena As String, ByVal p_bol_tabla As Boolean, ByVal p_objV_valores() As Object) As Object
            Dim l_cnx As DbConnection = Nothing
            Try
                Dim l_cmd As DbCommand
                If p_obj_transaccion Is Nothing Then
                    l_cnx = New MySqlConnection(IIf(p_str_cadena = "", New conexion().f_str_cadenaConexion(), p_str_cadena).ToString)
                    l_cnx.Open()
                    l_cmd = l_cnx.CreateCommand()
                Else
                    l_cmd = p_obj_transaccion.Connection.CreateCommand()
                    l_cmd.Transaction = p_obj_transaccion
                End If
                l_cmd.CommandText = p_str_sql
                For i As Integer = 0 To p_objV_valores.Length - 1
                    Dim l_par As DbParameter = l_cmd.CreateParameter()
                    l_par.ParameterName = "@p" & i
                    l_par.Value = IIf(p_objV_valores(i) Is Nothing, DBNull.Value, p_objV_valores(i))
                    l_cmd.Parameters.Add(l_par)
                Next
                If Not p_bol_tabla Then
                    Return l_cmd.ExecuteScalar()
                End If
                Dim l_dtt As New DataTable
                Using l_lector As DbDataReader = l_cmd.ExecuteReader()
                    l_dtt.Load(l_lector)
                End Using
                ' Quien recibe la tabla puede cambiar sus filas y añadirle columnas.
                l_dtt.PrimaryKey = Nothing
                For Each l_col As DataColumn In l_dtt.Columns
                    l_col.ReadOnly = False
                    l_col.AllowDBNull = True
                    l_col.Unique = False
                    l_col.AutoIncrement = False
                    l_col.MaxLength = -1
                Next
                Return l_dtt
            Finally
                If l_cnx IsNot Nothing Then l_cnx.Dispose()
            End Try
        End Function
    End Class

End Namespace
