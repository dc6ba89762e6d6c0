Imports System.Data.Common

Namespace samm_datos

    Partial Public Class rep_reporte
        Inherits registro

        ''' <summary>
        ''' Forwards the user id to registro; the class adds no properties here.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Forwards the record id and the user id to registro in that order, with no extra work.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Shared lister for the literal "rep_reporte". The filter, order, fields and eid arguments
        ''' reach f_dtt_listar exactly as received.
        ''' </summary>
        Public Shared Function f_dttrep_reportes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("rep_reporte", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class rep_reporte_categoria
        Inherits registro

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The literal "rep_reporte_categoria" is written out by hand, so it must be kept in step
        ''' with the table name if either changes.
        ''' </summary>
        Public Shared Function f_dttrep_reporte_categorias(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("rep_reporte_categoria", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
