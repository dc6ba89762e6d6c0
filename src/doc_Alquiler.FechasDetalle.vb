Partial Public Class doc_Alquiler
    ''' <summary>
    ''' Al cerrar un documento del alquiler que no mueve inventario (una OT de entrega o de
    ''' recogida), lleva la fecha de cierre a las líneas del alquiler enlazadas a sus items: la fecha
    ''' de despacho a las alquiladas y la de devolución a las devueltas. Es lo inverso de
    ''' Documento.f_str_cambiarEstadoEquipo, que al cancelar devuelve esas fechas a 1900. Sin fecha
    ''' de cierre se usa Now. Devuelve "" o los mensajes de las actualizaciones.
    ''' </summary>
    Public Shared Function f_str_actualizarFechasDetalleAlquiler(ByVal p_obj_documento As doc_documento, ByVal p_int_idAlquiler As Integer, ByVal p_str_uid As String, ByVal p_dat_fechaCierre As Date, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_mensaje As String = ""
        Dim l_obj_detalleALQ As equ_detalleAlquiler
        Dim l_dtt_itemsALQ As DataTable = alq_detallealquiler_itemdocumento.f_dttalq_detallealquiler_itemdocumentos("active = 1 and doc_itemDocumento_id_documento =" & p_obj_documento.a_int_id, "", "id", "")

        If p_dat_fechaCierre = Nothing Then p_dat_fechaCierre = Now
        For Each l_dtr_itemALQ As DataRow In l_dtt_itemsALQ.Rows
            l_obj_detalleALQ = New equ_detalleAlquiler(New alq_detallealquiler_itemdocumento(CInt(l_dtr_itemALQ("id")), p_int_idUsuario).a_int_id_detallealquiler, p_int_idUsuario)
            If l_obj_detalleALQ.a_int_id_documento_alquiler = p_int_idAlquiler Then
                Select Case l_obj_detalleALQ.a_int_estadoalquiler
                    Case enu_estadoEquipo.alquilado
                        l_obj_detalleALQ.a_dat_fechaDespacho_ff = p_dat_fechaCierre
                        l_str_mensaje &= l_obj_detalleALQ.f_strActualizar()
                    Case enu_estadoEquipo.devuelto
                        l_obj_detalleALQ.a_dat_fechaDevolucion_ff = p_dat_fechaCierre
                        l_str_mensaje &= l_obj_detalleALQ.f_strActualizar()
                End Select
            End If
        Next
        Return l_str_mensaje
    End Function
End Class
