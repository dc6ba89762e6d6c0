''' <summary>
''' Writes an object to a ".dat" file with the .NET BinaryFormatter and reads one back from a path.
''' Saving catches errors and returns them as text, while loading lets exceptions reach the caller
''' after closing its stream. The two methods share no state.
''' </summary>
Public Class Serializador

    ''' <summary>
    ''' Path is plain concatenation, so p_str_ruta must end with its separator (e.g. "C:\datos\"
    ''' plus "cfg" gives "C:\datos\cfg.dat"); FileMode.Create replaces any existing file of that
    ''' name. Returns "" on success or the exception message on failure, so callers test for an
    ''' empty string instead of catching.
    ''' </summary>
    Public Function f_str_serializar(ByVal p_str_ruta As String, ByVal p_str_nombreObjeto As String, ByVal p_obj As Object) As String

        Dim l_fstream As System.IO.FileStream = Nothing
        Try

            ' Open a file for writing.
            l_fstream = New System.IO.FileStream(p_str_ruta & p_str_nombreObjeto & ".dat", _
                                         System.IO.FileMode.Create)

            Dim l_bformatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' Serialize the object.

            l_bformatter.Serialize(l_fstream, p_obj)
            ' Close the file.
            l_fstream.Close()
            Return ""

        Catch l_exc As Exception
            Return l_exc.Message
        Finally
            If Not l_fstream Is Nothing Then l_fstream.Close()
        End Try

    End Function

    ''' <summary>
    ''' Takes the full file path, including ".dat", unlike the saver; the stream is opened before
    ''' the Try, so a missing file throws straight to the caller, while a failed deserialization
    ''' still closes the stream.
    ''' </summary>
    Public Function f_bol_desSerializar(ByVal p_str_ruta As String) As Object
        ' Open the file.
        Dim l_obj As Object
        Dim l_fsStream As New System.IO.FileStream(p_str_ruta, _
            System.IO.FileMode.Open)
        Dim formatter As New _
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            l_obj = formatter.Deserialize(l_fsStream)
        Finally
            l_fsStream.Close()
        End Try
        Return l_obj
    End Function
End Class
