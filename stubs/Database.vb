' Stand-in for Enterprise Library's Data block: the project calls only Database.CreateConnection,
' on a Database built by capadatos.samm_datos.conexion.CrearBaseDatos. It hands out a MySqlConnector
' connection on the given connection string.
Imports System.Data.Common
Imports MySqlConnector

Namespace Global.Microsoft.Practices.EnterpriseLibrary.Data

    Public Class Database
        Private ReadOnly m_str_cadenaConexion As String

        Public Sub New(ByVal p_str_cadenaConexion As String)
            m_str_cadenaConexion = p_str_cadenaConexion
        End Sub

        Public Function CreateConnection() As DbConnection
            Return New MySqlConnection(m_str_cadenaConexion)
        End Function
    End Class

End Namespace

