Namespace samm_notificacion
    ''' <summary>
    ''' Datos de un correo que se envía por la API de notificaciones de SAMM.
    ''' </summary>
    Public Class CorreoModel
        Public Property m_bol_esGSuite As Boolean
        Public Property m_dtr_envioCorreo As DataRow
        Public Property m_dtt_datos As DataTable
        Public Property m_msg_mail As System.Net.Mail.MailMessage
        Public Property m_str_cuerpo As String
        Public Property m_str_responderA As String
        Public Property m_strV_destinatarios As New List(Of String)
        Public Property m_strV_bcc As New List(Of String)
        Public Property m_strV_archivos As New List(Of ArchivosCorreoModel)
    End Class

    ''' <summary>
    ''' Archivo adjunto de un correo: nombre y contenido en base64.
    ''' </summary>
    Public Class ArchivosCorreoModel
        Public Property nombre As String
        Public Property base64 As String
    End Class

    ''' <summary>
    ''' Respuesta de la API de SAMM (JSON: respuesta, descripcion).
    ''' </summary>
    Public Class SammapiResponse
        Public Property respuesta As Integer
        Public Property descripcion As String
    End Class
End Namespace
