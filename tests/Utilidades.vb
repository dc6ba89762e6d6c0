Imports System.IO
Imports sellario

''' <summary>Ayuda en línea (APL-7) y guardado de objetos en archivos (SER-1).</summary>
Public Class Utilidades

    <Fact>
    Public Sub APL_7_buscaLaPalabraFueraDeLasEtiquetasConSuAncla()
        Dim l_str_carpeta As String = Path.Combine(Path.GetTempPath(), "ayuda_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(l_str_carpeta)
        Dim l_strV_nombres() As String = {"manual1.html", "manual2.html"}
        ' Page one has "Orden" twice in paragraph text after the anchor "inicio", and each hit is
        ' expected as its own row.
        File.WriteAllText(Path.Combine(l_str_carpeta, l_strV_nombres(0)), "<html><body><a name=""inicio""></a><p>Crear una orden de trabajo</p><p>La Orden se cierra</p></body></html>")
        ' Page two has "orden" only inside an img alt attribute, so it must give no row.
        File.WriteAllText(Path.Combine(l_str_carpeta, l_strV_nombres(1)), "<html><body><a name=""otro""></a><p>Nada aqu&iacute; que buscar</p><img alt=""orden""/></body></html>")
        ' La página pasa las rutas del servidor (con "\") y el contenido de cada archivo.
        Dim l_strV_rutas() As String = l_strV_nombres.Select(Function(n) "C:\sitio\ayuda\" & n).ToArray()
        Dim l_strV_html() As String = l_strV_nombres.Select(Function(n) File.ReadAllText(Path.Combine(l_str_carpeta, n))).ToArray()

        ' "ORDEN" is uppercase while the text has "Orden", so the two expected rows show the match
        ' ignores case.
        Dim l_dtt As DataTable = Ayuda.f_str_buscar(l_strV_rutas, l_strV_html, "ORDEN", "http://sitio")

        Assert.Equal(2, l_dtt.Rows.Count)
        For Each l_dtr As DataRow In l_dtt.Rows
            ' The expected URL is built from the base address, "ayuda", the current culture name
            ' and the file name.
            Assert.Equal("http://sitio/ayuda/" & Globalization.CultureInfo.CurrentCulture.Name & "/manual1.html", l_dtr("nombrehtml"))
            Assert.Equal("inicio", l_dtr("valorancore"))
        Next
        ' Las entidades se leen como letras.
        Assert.Equal(1, Ayuda.f_str_buscar(l_strV_rutas, l_strV_html, "aquí", "http://sitio").Rows.Count)
        Directory.Delete(l_str_carpeta, True)
    End Sub

    ''' <summary>
    ''' Round trip: a Hashtable is written to the temp folder as name plus ".dat", then read back,
    ''' and both entries are compared.
    ''' </summary>
    <Fact>
    Public Sub SER_1_guardaYCargaUnObjeto()
        ' GetTempPath ends with a directory separator, so the plain string joins below give a full
        ' file path.
        Dim l_str_carpeta As String = Path.GetTempPath()
        Dim l_str_nombre As String = "obj_" & Guid.NewGuid().ToString("N")
        Dim l_htb As New Hashtable From {{"clave", "valor"}, {"numero", 7}}
        Dim l_obj_serializador As New Serializador()

        ' An empty string means the save worked; on failure the error message comes back instead,
        ' as the last assert checks.
        Assert.Equal("", l_obj_serializador.f_str_serializar(l_str_carpeta, l_str_nombre, l_htb))
        ' The loaded object is cast back to Hashtable before its entries are read.
        Dim l_htb_cargada As Hashtable = CType(l_obj_serializador.f_bol_desSerializar(l_str_carpeta & l_str_nombre & ".dat"), Hashtable)
        Assert.Equal("valor", l_htb_cargada("clave"))
        ' The value 7 must come back as an integer, not as text.
        Assert.Equal(7, l_htb_cargada("numero"))
        File.Delete(l_str_carpeta & l_str_nombre & ".dat")

        ' Un objeto que no se puede serializar devuelve el mensaje del error.
        Assert.NotEqual("", l_obj_serializador.f_str_serializar(l_str_carpeta, l_str_nombre, New Aplicacion()))
    End Sub

End Class
