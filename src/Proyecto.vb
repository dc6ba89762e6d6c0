''' <summary>
''' Wraps one document, loaded by id in the constructor, and returns its tasks as a DataTable with a
''' fixed set of columns, filtered by that document's id.
''' </summary>
Public Class Proyecto
    Private m_obj_documento As capadatos.samm_datos.doc_documento


    Public Sub New(ByVal p_int_idDocumento As Int32)
        m_obj_documento = New capadatos.samm_datos.doc_documento(p_int_idDocumento, -1)
    End Sub


    Public Function f_dtt_tareas() As DataTable
        Dim l_dtt_tareasProyecto As DataTable

        ' The filter is concatenated, so document 42 gives id_documento=42.
        l_dtt_tareasProyecto = capadatos.samm_datos.doc_tarea.f_dttdoc_tareas("id_documento=" & m_obj_documento.a_int_id,
                                                                             "",
                                                                             "tarea,tarea_codigo,catalogo,cargo,fechaPlaneada_fh,porcentajeAvance",
                                                                             m_obj_documento.f_str_getEid)

        Return l_dtt_tareasProyecto
    End Function


End Class
