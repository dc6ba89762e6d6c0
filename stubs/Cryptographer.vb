' Stand-in for Enterprise Library's Cryptography block: the project calls only
' Cryptographer.CompareHash("SHA1Managed", plain, hash). A stored hash is the Base64 text of a
' 16-byte salt followed by SHA1(salt + UTF-8 plain text).
Imports System.Security.Cryptography
Imports System.Text

Namespace Global.Microsoft.Practices.EnterpriseLibrary.Security.Cryptography

    Public NotInheritable Class Cryptographer
        Private Const c_int_largoSal As Integer = 16

        Public Shared Function CompareHash(ByVal hashInstance As String, ByVal plaintext As String, ByVal hashedText As String) As Boolean
            ' Only the literal name SHA1Managed is accepted, with salt length and algorithm fixed
            ' here; Enterprise Library looks the name up among its configured hash providers.
            If hashInstance <> "SHA1Managed" Then
                Throw New ArgumentException("Proveedor de hash desconocido: " & hashInstance)
            End If
            Dim bytV_guardado As Byte()
            Try
                bytV_guardado = Convert.FromBase64String(If(hashedText, ""))
            Catch ex As FormatException
                Return False
            End Try
            If bytV_guardado.Length <= c_int_largoSal Then
                Return False
            End If
            Dim bytV_texto As Byte() = Encoding.UTF8.GetBytes(If(plaintext, ""))
            Dim bytV_entrada(c_int_largoSal + bytV_texto.Length - 1) As Byte
            Array.Copy(bytV_guardado, bytV_entrada, c_int_largoSal)
            Array.Copy(bytV_texto, 0, bytV_entrada, c_int_largoSal, bytV_texto.Length)
            Dim bytV_hash As Byte()
            Using sha As New SHA1Managed()
                bytV_hash = sha.ComputeHash(bytV_entrada)
            End Using
            If bytV_guardado.Length <> c_int_largoSal + bytV_hash.Length Then
                Return False
            End If
            For i As Integer = 0 To bytV_hash.Length - 1
                If bytV_guardado(c_int_largoSal + i) <> bytV_hash(i) Then
                    Return False
                End If
            Next
            Return True
        End Function
    End Class

End Namespace
