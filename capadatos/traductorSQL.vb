Imports System.Text.RegularExpressions

Namespace samm_datos

    ''' <summary>
    ''' Traduce el T-SQL que escriben las capas superiores (filtros, columnas, órdenes y sentencias
    ''' completas) a lo que entiende MariaDB en modo MSSQL. Trabaja sobre la sentencia ya armada y no
    ''' toca lo que está dentro de los literales '...', salvo las fechas m/d/aaaa.
    ''' </summary>
    Friend NotInheritable Class traductorSQL

        Private Shared ReadOnly r_literal As New Regex("'(?:[^']|'')*'")
        Private Shared ReadOnly r_marca As New Regex(ChrW(0) & "(\d+)" & ChrW(0))
        Private Shared ReadOnly r_numeroPegado As New Regex("(?<![\w.])(\d+(?:\.\d+)?)(?=[A-Za-z_])(?![eE][+-]?\d)")
        Private Shared ReadOnly r_top As New Regex("\bselect(\s+distinct)?\s+top\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_isnull As New Regex("\bisnull\s*\(", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_parteFecha As New Regex("\b(dateadd|datediff|datepart)\s*\(\s*([a-z]+)\s*,", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_convertCast As New Regex("\bconvert\s*\(\s*(?:small)?datetime\s*,\s*cast\s*\(\s*([\w.\[\]]+)\s+as\s+n?varchar\s*\(\s*\d+\s*\)\s*\)\s*,\s*\d+\s*\)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_convert As New Regex("\bconvert\s*\(\s*(?:smalldatetime|datetime|date)\s*,", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_masAntes As New Regex("\s*\+\s*(?=" & ChrW(0) & "\d+" & ChrW(0) & ")")
        Private Shared ReadOnly r_masDespues As New Regex("(" & ChrW(0) & "\d+" & ChrW(0) & ")\s*\+\s*")
        Private Shared ReadOnly r_masCast As New Regex("\s*\+\s*(?=cast\s*\([^()]*\bas\s+n?varchar)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_with As New Regex("^\s*with\s+(?!recursive\b)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_exec As New Regex("^\s*exec(?:ute)?\s+([\w.]+)\s*(.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly r_fechaSinComillas As New Regex("(=|<|>)\s*\d{1,2}/\d{1,2}/\d{4}\b")
        Private Shared ReadOnly r_fechaCero As New Regex("\b(\w+_f[fh])\s*(=|<>|<=|>=|<|>)\s*0(?![\d.])", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_sumaDias As New Regex("\b(getdate\s*\(\s*\)|\w+_f[fh])\s*([-+])\s*(\d+|\((?:[^()]|\([^()]*\))*\))", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_dbo As New Regex("\bdbo\.", RegexOptions.IgnoreCase)
        Private Shared ReadOnly r_comentario As New Regex("--(?=\S)")
        Private Shared ReadOnly r_nombreLargo As New Regex("(?<![\w" & ChrW(0) & "])[A-Za-z_]\w{64,}")
        Private Shared ReadOnly r_comparaLiteral As New Regex("(=|<|>)\s*" & ChrW(0) & "(\d+)" & ChrW(0))
        Private Shared ReadOnly r_fechaMDA As New Regex("^(\d{1,2})/(\d{1,2})/(\d{4})(.*)$", RegexOptions.Singleline)

        Private Sub New()
        End Sub

        Public Shared Function f_str_traducir(ByVal p_str_sql As String) As String
            Dim l_strL_literales As New List(Of String)
            Dim s As String = r_literal.Replace(p_str_sql, Function(m As Match)
                                                              l_strL_literales.Add(m.Value)
                                                              Return ChrW(0) & (l_strL_literales.Count - 1) & ChrW(0)
                                                          End Function)
            ' 1. Un número pegado a una palabra: "id=5and" es "id=5 and" en T-SQL.
            s = r_numeroPegado.Replace(s, "$1 ")
            ' 2. select top N -> LIMIT N al final de ese select.
            s = f_str_top(s)
            ' 3. isnull(a,b)
            s = r_isnull.Replace(s, "ifnull(")
            ' 4. La parte de fecha de dateadd va entre comillas para la función del esquema.
            s = r_parteFecha.Replace(s, "$1('$2',")
            ' 5. convert(smalldatetime, cast(x as varchar(n)), estilo) es la fecha sin hora de x.
            s = r_convertCast.Replace(s, "cast($1 as date)")
            s = r_convert.Replace(s, "convert_fecha(")
            ' 6. El + junto a un texto concatena.
            s = r_masAntes.Replace(s, " || ")
            s = r_masDespues.Replace(s, "$1 || ")
            s = r_masCast.Replace(s, " || ")
            ' 7. WITH recursivo.
            s = r_with.Replace(s, "WITH RECURSIVE ")
            ' 8. exec proc @a=1, @b=2 -> CALL proc(1, 2)
            Dim l_mtc_exec As Match = r_exec.Match(s)
            If l_mtc_exec.Success Then
                Dim l_strL_args As New List(Of String)
                For Each l_str_arg As String In l_mtc_exec.Groups(2).Value.Split(","c)
                    If l_str_arg.Trim() <> "" Then
                        Dim l_int_igual As Integer = l_str_arg.IndexOf("="c)
                        l_strL_args.Add(l_str_arg.Substring(l_int_igual + 1).Trim())
                    End If
                Next
                s = "CALL " & l_mtc_exec.Groups(1).Value & "(" & String.Join(", ", l_strL_args) & ")"
            End If
            ' 9. Una fecha sin comillas (1/1/1900) vale 0 en T-SQL, es decir 1900-01-01.
            s = r_fechaSinComillas.Replace(s, "$1'1900-01-01'")
            ' 9b. Una fecha comparada con el número 0 se compara con 1900-01-01 (la fecha 0 de T-SQL).
            s = r_fechaCero.Replace(s, "$1 $2 '1900-01-01'")
            ' 10. fecha +/- número de días.
            s = r_sumaDias.Replace(s, "($1 $2 INTERVAL $3 DAY)")
            ' 11. dbo.f(...) -> f(...)
            s = r_dbo.Replace(s, "")
            ' 12. "--" pegado al texto es comentario en T-SQL.
            s = r_comentario.Replace(s, "-- ")
            ' 13. Los nombres de más de 64 caracteres se acortan como los define el esquema.
            s = r_nombreLargo.Replace(s, Function(m As Match) f_str_nombreCorto(m.Value))
            ' 14. Los literales 'm/d/aaaa' comparados con una fecha pasan a 'aaaa-mm-dd'.
            For Each l_mtc As Match In r_comparaLiteral.Matches(s)
                Dim l_int_i As Integer = CInt(l_mtc.Groups(2).Value)
                Dim l_str_texto As String = l_strL_literales(l_int_i)
                Dim l_mtc_fecha As Match = r_fechaMDA.Match(l_str_texto.Substring(1, l_str_texto.Length - 2))
                If l_mtc_fecha.Success Then
                    l_strL_literales(l_int_i) = "'" & CInt(l_mtc_fecha.Groups(3).Value).ToString("0000") & "-" & CInt(l_mtc_fecha.Groups(1).Value).ToString("00") & "-" & CInt(l_mtc_fecha.Groups(2).Value).ToString("00") & l_mtc_fecha.Groups(4).Value & "'"
                End If
            Next
            Return r_marca.Replace(s, Function(m As Match) l_strL_literales(CInt(m.Groups(1).Value)))
        End Function

        ''' <summary>
        ''' Un nombre de más de 64 caracteres como lo acorta el esquema (nombre_vista): sus 55
        ''' primeros, "_" y 8 cifras del MD5 del nombre en minúsculas.
        ''' </summary>
        Private Shared Function f_str_nombreCorto(ByVal p_str_nombre As String) As String
            Using l_md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                Dim l_bytV() As Byte = l_md5.ComputeHash(Text.Encoding.UTF8.GetBytes(p_str_nombre.ToLowerInvariant()))
                Return p_str_nombre.Substring(0, 55) & "_" & BitConverter.ToString(l_bytV, 0, 4).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

        ''' <summary>
        ''' Quita "top N" de cada select (el más interno primero) y pone "LIMIT N" al final de ese
        ''' select: en el primer ")" sin pareja o al final del texto, antes de un ";" final.
        ''' </summary>
        Private Shared Function f_str_top(ByVal s As String) As String
            Do
                Dim l_mtcV As MatchCollection = r_top.Matches(s)
                If l_mtcV.Count = 0 Then
                    Return s
                End If
                Dim m As Match = l_mtcV(l_mtcV.Count - 1)
                Dim l_int_inicio As Integer = m.Index + m.Length
                Dim l_int_fin As Integer = -1
                Dim l_int_nivel As Integer = 0
                For j As Integer = l_int_inicio To s.Length - 1
                    If s(j) = "("c Then
                        l_int_nivel += 1
                    ElseIf s(j) = ")"c Then
                        If l_int_nivel = 0 Then
                            l_int_fin = j
                            Exit For
                        End If
                        l_int_nivel -= 1
                    End If
                Next
                If l_int_fin = -1 Then
                    l_int_fin = s.TrimEnd().Length
                    While l_int_fin > 0 AndAlso s(l_int_fin - 1) = ";"c
                        l_int_fin -= 1
                    End While
                End If
                s = s.Substring(0, m.Index) & "select" & m.Groups(1).Value & " " & s.Substring(l_int_inicio, l_int_fin - l_int_inicio).TrimEnd() &
                    " LIMIT " & m.Groups(2).Value & IIf(l_int_fin < s.Length AndAlso s(l_int_fin) = ")"c, " ", "").ToString & s.Substring(l_int_fin)
            Loop
        End Function
    End Class

End Namespace
