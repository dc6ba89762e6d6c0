' Stand-in del servidor de correo SMTP del envío directo (Correo.f_str_enviarEMail(MailMessage), que
' usa System.Net.Mail.SmtpClient con el servidor de gen_config "otros" o de gen_remitenteCorreo y el
' puerto de system.net/mailSettings). Un receptor SMTP sin TLS en 127.0.0.1:puerto: EHLO/HELO,
' AUTH PLAIN y LOGIN, MAIL FROM, RCPT TO (rechaza una dirección sin "@"), DATA, RSET, NOOP, QUIT.
' Cada mensaje aceptado queda en Carpeta\<n>.eml: el sobre (remitente, destinatarios y usuario
' autenticado) en cabeceras X-Sobre-* y debajo el mensaje tal como llegó.
Imports System.Net.Sockets
Imports System.Threading

Namespace Global.servidores

    Public Class ServidorSmtp
        Implements IDisposable

        Private ReadOnly m_lis_escucha As TcpListener
        Private ReadOnly m_thr_hilo As Thread
        Private Shared ReadOnly s_obj_bloqueo As New Object

        Public ReadOnly Property Puerto As Integer
        Public ReadOnly Property Carpeta As String

        Public Sub New(ByVal p_int_puerto As Integer, ByVal p_str_carpeta As String)
            Puerto = p_int_puerto
            Carpeta = p_str_carpeta
            Directory.CreateDirectory(p_str_carpeta)
            m_lis_escucha = New TcpListener(IPAddress.Loopback, p_int_puerto)
            m_lis_escucha.Start()
            m_thr_hilo = New Thread(AddressOf s_escuchar) With {.IsBackground = True, .Name = "ServidorSmtp"}
            m_thr_hilo.Start()
        End Sub

        Private Sub s_escuchar()
            While True
                Dim l_cli As TcpClient
                Try
                    l_cli = m_lis_escucha.AcceptTcpClient()
                Catch ex As Exception
                    Exit While
                End Try
                Try
                    Using l_cli
                        s_atender(l_cli.GetStream())
                    End Using
                Catch ex As Exception
                End Try
            End While
        End Sub

        Private Sub s_atender(ByVal p_stm As NetworkStream)
            Dim l_rdr As New StreamReader(p_stm, New UTF8Encoding(False))
            Dim l_wrt As New StreamWriter(p_stm, New UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
            Dim l_str_remitente As String = ""
            Dim l_strL_destinatarios As New List(Of String)
            Dim l_str_usuario As String = ""
            l_wrt.WriteLine("220 127.0.0.1 servidor SMTP de prueba")
            While True
                Dim l_str_linea As String = l_rdr.ReadLine()
                If l_str_linea Is Nothing Then Exit While
                Dim l_str_orden As String = l_str_linea.ToUpperInvariant()
                If l_str_orden.StartsWith("EHLO") Then
                    l_wrt.WriteLine("250-127.0.0.1")
                    l_wrt.WriteLine("250-AUTH PLAIN LOGIN")
                    l_wrt.WriteLine("250 8BITMIME")
                ElseIf l_str_orden.StartsWith("HELO") Then
                    l_wrt.WriteLine("250 127.0.0.1")
                ElseIf l_str_orden.StartsWith("AUTH PLAIN") Then
                    ' Malformed Base64 in either AUTH form throws and drops the connection, where
                    ' an SMTP server answers 501 instead.
                    Dim l_str_datos As String = l_str_linea.Substring(10).Trim()
                    If l_str_datos = "" Then
                        l_wrt.WriteLine("334 ")
                        l_str_datos = l_rdr.ReadLine()
                    End If
                    ' base64(autorización \0 usuario \0 clave)
                    l_str_usuario = Encoding.UTF8.GetString(Convert.FromBase64String(l_str_datos)).Split(ChrW(0))(1)
                    l_wrt.WriteLine("235 2.7.0 Autenticado")
                ElseIf l_str_orden.StartsWith("AUTH LOGIN") Then
                    Dim l_str_datos As String = l_str_linea.Substring(10).Trim()
                    If l_str_datos = "" Then
                        l_wrt.WriteLine("334 VXNlcm5hbWU6")
                        l_str_datos = l_rdr.ReadLine()
                    End If
                    l_str_usuario = Encoding.UTF8.GetString(Convert.FromBase64String(l_str_datos))
                    l_wrt.WriteLine("334 UGFzc3dvcmQ6")
                    ' Any password passes, here and in AUTH PLAIN, where an SMTP server checks the
                    ' credentials and answers 535 when they fail.
                    l_rdr.ReadLine()
                    l_wrt.WriteLine("235 2.7.0 Autenticado")
                ElseIf l_str_orden.StartsWith("MAIL FROM:") Then
                    l_str_remitente = f_str_direccion(l_str_linea.Substring(10))
                    l_strL_destinatarios.Clear()
                    l_wrt.WriteLine("250 2.1.0 Remitente aceptado")
                ElseIf l_str_orden.StartsWith("RCPT TO:") Then
                    ' RCPT is accepted without a prior MAIL FROM, where SMTP answers 503 for the
                    ' bad sequence.
                    Dim l_str_destino As String = f_str_direccion(l_str_linea.Substring(8))
                    If l_str_destino.Contains("@") Then
                        l_strL_destinatarios.Add(l_str_destino)
                        l_wrt.WriteLine("250 2.1.5 Destinatario aceptado")
                    Else
                        l_wrt.WriteLine("550 5.1.1 Destinatario no válido: " & l_str_destino)
                    End If
                ElseIf l_str_orden = "DATA" Then
                    If l_strL_destinatarios.Count = 0 Then
                        l_wrt.WriteLine("554 5.5.1 Sin destinatarios")
                        Continue While
                    End If
                    l_wrt.WriteLine("354 Termine con <CRLF>.<CRLF>")
                    Dim l_sb As New StringBuilder()
                    l_sb.Append("X-Sobre-Remitente: ").Append(l_str_remitente).Append(vbCrLf)
                    l_sb.Append("X-Sobre-Destinatarios: ").Append(String.Join(",", l_strL_destinatarios)).Append(vbCrLf)
                    l_sb.Append("X-Sobre-Usuario: ").Append(l_str_usuario).Append(vbCrLf)
                    While True
                        Dim l_str_dato As String = l_rdr.ReadLine()
                        ' A connection closed before the lone dot still saves the partial message,
                        ' where SMTP abandons that unfinished transaction.
                        If l_str_dato Is Nothing OrElse l_str_dato = "." Then Exit While
                        If l_str_dato.StartsWith("..") Then l_str_dato = l_str_dato.Substring(1)
                        l_sb.Append(l_str_dato).Append(vbCrLf)
                    End While
                    SyncLock s_obj_bloqueo
                        Dim l_int_n As Integer = Directory.GetFiles(Carpeta).Length + 1
                        File.WriteAllText(Path.Combine(Carpeta, l_int_n.ToString("00000") & ".eml"), l_sb.ToString(), New UTF8Encoding(False))
                    End SyncLock
                    l_strL_destinatarios.Clear()
                    l_wrt.WriteLine("250 2.0.0 Mensaje aceptado")
                ElseIf l_str_orden = "RSET" Then
                    l_strL_destinatarios.Clear()
                    l_wrt.WriteLine("250 2.0.0 OK")
                ElseIf l_str_orden = "NOOP" Then
                    l_wrt.WriteLine("250 2.0.0 OK")
                ElseIf l_str_orden = "QUIT" Then
                    l_wrt.WriteLine("221 2.0.0 Adiós")
                    Exit While
                Else
                    l_wrt.WriteLine("502 5.5.2 Orden no reconocida")
                End If
            End While
        End Sub

        ''' <summary>La dirección de "&lt;a@b&gt; SIZE=..." o de "a@b".</summary>
        Private Shared Function f_str_direccion(ByVal p_str_texto As String) As String
            Dim l_str As String = p_str_texto.Trim()
            If l_str.StartsWith("<") Then
                l_str = l_str.Substring(1, l_str.IndexOf(">"c) - 1)
            ElseIf l_str.Contains(" ") Then
                l_str = l_str.Substring(0, l_str.IndexOf(" "c))
            End If
            Return l_str
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_lis_escucha.Stop()
        End Sub
    End Class

End Namespace
