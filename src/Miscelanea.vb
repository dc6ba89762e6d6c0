''' <summary>
''' Funciones de uso general de la capa de negocio.
''' </summary>
Public Class Miscelanea

    ''' <summary>
    ''' Indica si el texto es un número; vacío o Nothing no lo es.
    ''' </summary>
    Public Shared Function EsNumero(ByVal p_str_valor As String) As Boolean
        Return IsNumeric(p_str_valor)
    End Function

    ''' <summary>
    ''' Indica si el id está en un listado de ids separados por comas (el valor de un gen_config).
    ''' Un listado DBNull o Nothing no contiene ninguno.
    ''' </summary>
    Public Shared Function f_bol_campoEnListado(ByVal p_obj_listado As Object, ByVal p_int_id As Integer) As Boolean
        If p_obj_listado Is Nothing OrElse IsDBNull(p_obj_listado) Then Return False
        For Each l_str_item As String In p_obj_listado.ToString.Split(","c)
            If l_str_item.Trim = p_int_id.ToString Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Indica si el tipo del valor de una celda es DBNull.
    ''' </summary>
    Public Shared Function f_bol_esDBNULL(ByVal p_typ_tipo As System.Type) As Boolean
        Return p_typ_tipo Is GetType(DBNull)
    End Function

    ''' <summary>
    ''' La fecha a las 00:00.
    ''' </summary>
    Public Shared Function f_dat_fechaSinHora(ByVal p_dat_fecha As Date) As Date
        Return p_dat_fecha.Date
    End Function

    ''' <summary>
    ''' Convierte un texto con punto decimal en Double; un texto que no es número da 0.
    ''' </summary>
    Public Shared Function f_dbl_stringADouble(ByVal p_str_valor As String) As Double
        Dim l_dbl_valor As Double = 0
        Double.TryParse(p_str_valor, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, l_dbl_valor)
        Return l_dbl_valor
    End Function

    ''' <summary>
    ''' Convierte un listado de ids separados por comas en un vector de enteros; las entradas que
    ''' no son números se omiten, y un listado vacío da un vector vacío.
    ''' </summary>
    Public Shared Function f_intV_crearLista(ByVal p_str_lista As String) As Integer()
        Dim l_lst_ids As New List(Of Integer)
        If p_str_lista IsNot Nothing Then
            For Each l_str_id As String In p_str_lista.Split(","c)
                If EsNumero(l_str_id) Then l_lst_ids.Add(CInt(l_str_id))
            Next
        End If
        Return l_lst_ids.ToArray
    End Function

    ''' <summary>
    ''' Une los valores de una columna separados por comas (o por p_str_separador), sin separador al
    ''' final: "3,7,12". Una tabla sin filas da "".
    ''' </summary>
    Public Shared Function f_str_campoToComas(ByVal p_dtt_datos As DataTable, ByVal p_str_columna As String, Optional ByVal p_str_separador As String = ",") As String
        If p_dtt_datos Is Nothing Then Return ""
        Dim l_lst_valores As New List(Of String)
        For Each l_dtr_fila As DataRow In p_dtt_datos.Rows
            l_lst_valores.Add(l_dtr_fila(p_str_columna).ToString)
        Next
        Return String.Join(p_str_separador, l_lst_valores)
    End Function

    ''' <summary>
    ''' Contenido de un archivo en base64 (adjuntos de correo).
    ''' </summary>
    Public Shared Function f_str_convertirArchivoToBase64(ByVal p_str_ruta As String) As String
        Return Convert.ToBase64String(System.IO.File.ReadAllBytes(p_str_ruta))
    End Function

    ''' <summary>
    ''' Una cadena de p_int_cantidad espacios.
    ''' </summary>
    Public Shared Function f_str_espacios(ByVal p_int_cantidad As Integer) As String
        Return Space(p_int_cantidad)
    End Function

    ''' <summary>
    ''' Ruta del archivo XML con la llave RSA del login encriptado, dentro de la carpeta p_str_path.
    ''' </summary>
    Public Shared Function f_str_pathArchivoEncripcion(ByVal p_str_path As String) As String
        Return System.IO.Path.Combine(p_str_path, "llaveEncripcion.xml")
    End Function

    ''' <summary>
    ''' Plural de una palabra: +"s" si termina en vocal, +"es" si termina en consonante
    ''' (cat_catalogo → cat_catalogos, gen_config → gen_configes).
    ''' </summary>
    Public Shared Function f_str_plural(ByVal p_str_palabra As String) As String
        If p_str_palabra <> "" AndAlso "aeiouáéíóú".Contains(Char.ToLower(p_str_palabra(p_str_palabra.Length - 1))) Then
            Return p_str_palabra & "s"
        End If
        Return p_str_palabra & "es"
    End Function

    ''' <summary>
    ''' Texto en base64 con la codificación dada.
    ''' </summary>
    Public Shared Function f_str_stringToBase64(ByVal p_str_texto As String, ByVal p_enc_codificacion As System.Text.Encoding) As String
        Return Convert.ToBase64String(p_enc_codificacion.GetBytes(p_str_texto))
    End Function

End Class
