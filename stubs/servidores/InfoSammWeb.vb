' Stand-in del servicio SOAP info_sammWeb.asmx del sitio (el proxy src/info_sammweb/info_sammWeb.vb;
' WebServices.f_str_pathReporte lo llama en <sitio de la petición>/servicios/cli/info_sammWeb.asmx
' para adjuntar el reporte de una regla de correo). Atiende la operación f_str_pathReporte(p_int_id,
' p_int_idReporte, p_str_eid) en SOAP 1.1 (espacio http://tempuri.org/): escribe el archivo del
' reporte de ese registro en Carpeta\reporte_<idReporte>_<id>.txt y responde su ruta. Un id o un
' reporte que no es mayor que 0 da un SOAP Fault.
Imports System.Xml.Linq

Namespace Global.servidores

    Public Class InfoSammWeb
        Inherits ServidorHttp

        Private Shared ReadOnly s_ns_soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Private Shared ReadOnly s_ns_tempuri As XNamespace = "http://tempuri.org/"

        Public Sub New(ByVal p_int_puerto As Integer, ByVal p_str_carpeta As String)
            MyBase.New(p_int_puerto, p_str_carpeta)
        End Sub

        Protected Overrides Sub s_atender(ByVal p_str_ruta As String, ByVal p_req As HttpListenerRequest, ByVal p_res As HttpListenerResponse)
            If p_str_ruta.ToLowerInvariant() <> "servicios/cli/info_sammweb.asmx" OrElse p_req.HttpMethod <> "POST" Then
                s_responder(p_res, 404, "text/plain", "No existe " & p_str_ruta)
                Return
            End If
            Dim l_xdoc As XDocument = XDocument.Parse(f_str_cuerpo(p_req))
            Dim l_xel_operacion As XElement = l_xdoc.Root.Element(s_ns_soap + "Body").Elements().First()
            ' This stub picks the operation from the first element of the SOAP Body and ignores
            ' the SOAPAction header, whereas ASP.NET ASMX services route SOAP 1.1 requests by
            ' their SOAPAction header by default.
            If l_xel_operacion.Name <> s_ns_tempuri + "f_str_pathReporte" Then
                s_responderFalla(p_res, "Operación desconocida: " & l_xel_operacion.Name.LocalName)
                Return
            End If
            Dim l_int_id As Integer = CInt(l_xel_operacion.Element(s_ns_tempuri + "p_int_id").Value)
            Dim l_int_idReporte As Integer = CInt(l_xel_operacion.Element(s_ns_tempuri + "p_int_idReporte").Value)
            Dim l_str_eid As String = If(l_xel_operacion.Element(s_ns_tempuri + "p_str_eid")?.Value, "")
            If l_int_id <= 0 OrElse l_int_idReporte <= 0 Then
                s_responderFalla(p_res, "El registro y el reporte deben ser mayores que 0")
                Return
            End If
            Dim l_str_ruta As String = Path.Combine(Carpeta, "reporte_" & l_int_idReporte & "_" & l_int_id & ".txt")
            File.WriteAllText(l_str_ruta, "Reporte " & l_int_idReporte & vbCrLf & "Registro " & l_int_id & vbCrLf & "Empresa " & l_str_eid & vbCrLf & "Generado " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf, Encoding.UTF8)
            Dim l_xdoc_respuesta As New XDocument(
                New XElement(s_ns_soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", s_ns_soap),
                    New XElement(s_ns_soap + "Body",
                        New XElement(s_ns_tempuri + "f_str_pathReporteResponse",
                            New XElement(s_ns_tempuri + "f_str_pathReporteResult", l_str_ruta)))))
            s_responder(p_res, 200, "text/xml", l_xdoc_respuesta.ToString(SaveOptions.DisableFormatting))
        End Sub

        Private Shared Sub s_responderFalla(ByVal p_res As HttpListenerResponse, ByVal p_str_mensaje As String)
            Dim l_xdoc As New XDocument(
                New XElement(s_ns_soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", s_ns_soap),
                    New XElement(s_ns_soap + "Body",
                        New XElement(s_ns_soap + "Fault",
                            New XElement("faultcode", "soap:Server"),
                            New XElement("faultstring", p_str_mensaje)))))
            s_responder(p_res, 500, "text/xml", l_xdoc.ToString(SaveOptions.DisableFormatting))
        End Sub
    End Class

End Namespace
