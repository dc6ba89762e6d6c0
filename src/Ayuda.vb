Public Class Ayuda


    ''' <summary>
    ''' Método que busca una palabra dentro de las carpetas que contiene los manuale en archivos html en el lado del serivdo
    ''' </summary>
    ''' <param name="p_str_html">Ruta de los archivos .html</param>
    ''' <param name="p_strV_html">Arreglo que contiene cada documento html</param>
    ''' <param name="p_str">Palabra que se va a buscar</param>
    ''' <param name="p_str_sitioweb">Servidor web donde se ejecuta</param>
    ''' <returns>Un datatable con los resultados; 
    ''' p_str_html>nombre del archivo html,p_strV_html[]>Registro con la etiqueta<a name, indice en donde se hayó la palabra,descripción del resultado. </returns>
    Public Shared Function f_str_buscar(ByVal p_str_html As String(), ByVal p_strV_html As String(), ByVal p_str As String, ByVal p_str_sitioweb As String) As DataTable
        Dim dtt_ayuda As New DataTable
        Dim r As DataRow
        Dim i, ind, ind2 As Integer
        Dim bool_siguiente As Boolean = True
        Dim int_arreglo As Integer = 0
        i = 0 : ind = 0 : ind2 = 0
        dtt_ayuda.Columns.Add("nombrehtml", GetType(String))
        dtt_ayuda.Columns.Add("posicion", GetType(String))
        dtt_ayuda.Columns.Add("posicionancore", GetType(String))
        dtt_ayuda.Columns.Add("valorancore", GetType(String))
        dtt_ayuda.Columns.Add("textobuscar", GetType(String))
        p_str = p_str.ToLower()
        While int_arreglo < p_str_html.Length
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).ToLower()
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).Replace("&aacute;", "á")
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).Replace("&eacute;", "é")
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).Replace("&iacute;", "í")
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).Replace("&oacute;", "ó")
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).Replace("&uacute;", "ú")
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).Replace("&ntilde;", "ñ")
            p_strV_html(int_arreglo) = p_strV_html(int_arreglo).Replace("&nbsp;", " ")
            Dim int, ind_anterior As Integer
            While bool_siguiente
                int = p_strV_html(int_arreglo).IndexOf(p_str, i)
                ind_anterior = int - i
                If int <> -1 Then
                    If Not (f_bool_AveriguaEtiqueta(int, p_strV_html(int_arreglo))) Then
                        r = dtt_ayuda.NewRow
                        Dim nombrehtml As String = p_str_html(int_arreglo)
                        Dim long_nombre As Integer = nombrehtml.Length - nombrehtml.LastIndexOf("\")
                        r("nombrehtml") = p_str_sitioweb & "/ayuda/" & System.Globalization.CultureInfo.CurrentCulture.Name & "/" & nombrehtml.Substring(nombrehtml.LastIndexOf("\") + 1, long_nombre - 1)
                        r("posicion") = int.ToString
                        ind = If(int >= 10, p_strV_html(int_arreglo).LastIndexOf(" ", int - 10, Math.Min(10, int - 9)), -1)
                        ind2 = p_strV_html(int_arreglo).IndexOf(" ", int)
                        If f_bool_buscaretiqueta(int, p_strV_html(int_arreglo)) Then
                            If ind <> -1 And (ind2 - ind > 0) Then
                                r("textobuscar") = p_strV_html(int_arreglo).Substring(ind, ind2 - ind)
                            ElseIf ind2 <> -1 Then
                                r("textobuscar") = p_str
                            Else
                                r("textobuscar") = p_str
                            End If
                        Else
                            r("textobuscar") = p_str
                        End If

                        Dim index As Integer = p_strV_html(int_arreglo).LastIndexOf("<a name", int, int)
                        ind = index.ToString
                        If ind <> -1 Then
                            r("posicionancore") = ind.ToString
                            Dim ind3 As Integer = p_strV_html(int_arreglo).IndexOf("""", ind)
                            Dim ind4 As Integer = p_strV_html(int_arreglo).IndexOf("""", ind3 + 1)
                            r("valorancore") = p_strV_html(int_arreglo).Substring(ind3 + 1, ind4 - ind3 - 1) & ""
                        Else
                            r("posicionancore") = "0"
                        End If
                        dtt_ayuda.Rows.Add(r)
                    End If
                    i = int + p_str.Length
                Else
                    bool_siguiente = False
                End If
            End While
            int_arreglo += 1
            bool_siguiente = True
            i = 0 : ind = 0 : ind2 = 0
        End While
        Return dtt_ayuda
    End Function
    ''' <summary>
    ''' Función que averigua si lo que seencontró esta dentro de etiquetas
    ''' </summary>
    ''' <param name="t_int_indiceFinal">La posición inicial en la que se buscó la prepocisión</param>
    ''' <param name="t_str_archivoshtml">La cadena html que se va a analizar</param>
    ''' <returns>Verdadero si no es etiqueta INCLUYANDO todo los elementos defindos en "<" hasta ">" que no son etiquetas</returns>
    ''' <remarks>Las etiquetas HTML empiezan con < y terminan con ></remarks>

    Public Shared Function f_bool_AveriguaEtiqueta(ByVal t_int_indiceFinal As Integer, ByRef t_str_archivoshtml As String) As Boolean
        Dim int_cerrarJQuery, int_abrirJquery As Integer
        int_cerrarJQuery = t_str_archivoshtml.IndexOf(">", t_int_indiceFinal)
        int_abrirJquery = t_str_archivoshtml.IndexOf("<", t_int_indiceFinal)

        If int_cerrarJQuery < int_abrirJquery Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Función que busca cuál es la etiqueta donde se encuntra el texto que se va a buscar
    ''' </summary>
    ''' <param name="t_int_indiceFinal">La posición inicial de la palabra a buscar</param>
    ''' <param name="t_str_archivoshtml">La cadena de texto para hacer el análisi</param>
    ''' <returns> Falso si se encontró una etiqueta que no tiene texto; </returns>
    ''' <remarks>A la fucnio se le envia todo el html para buscar la palabra y por cada coincidencia que se encuentra es devuelta para sr analizada</remarks>
    Public Shared Function f_bool_buscaretiqueta(ByVal t_int_indiceFinal As Integer, ByRef t_str_archivoshtml As String) As Boolean
        Dim int_cerrarJQuery As Integer
        int_cerrarJQuery = t_str_archivoshtml.LastIndexOf(">", t_int_indiceFinal)
        If ((t_int_indiceFinal) - 4 <= int_cerrarJQuery And t_int_indiceFinal > int_cerrarJQuery) Then
            Return False
        End If
        Return True
    End Function

End Class
