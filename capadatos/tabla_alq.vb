Imports System.Data.Common

Namespace samm_datos

    Partial Public Class alq_detallealquiler_itemdocumento
        Inherits registro

        ''' <summary>
        ''' Pairs one detalleAlquiler id with one itemDocumento id as plain integers. Nothing in
        ''' this class checks that either id exists or that the pair is unique.
        ''' </summary>
        Public Property a_int_id_detallealquiler As Integer
        Public Property a_int_id_itemdocumento As Integer

        ''' <summary>
        ''' This overload takes only the user id. The overload below also takes a record id, placed
        ''' before the user id. Both hand their arguments to registro unchanged.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Forwards the filter, order, fields and eid strings to f_dtt_listar in that order, behind
        ''' the fixed table name. All four are strings, so swapping two at a call site still
        ''' compiles. A call with only "x" sends "alq_detallealquiler_itemdocumento", "x", "", "",
        ''' "".
        ''' </summary>
        Public Shared Function f_dttalq_detallealquiler_itemdocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("alq_detallealquiler_itemdocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class alq_detalleLiquidacion
        Inherits registro

        ''' <summary>
        ''' Declares no properties of its own, so an instance carries only what registro gives it.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttalq_detalleLiquidaciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("alq_detalleLiquidacion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class alq_tarifa
        Inherits registro

        ''' <summary>
        ''' Hours included are a Double, so they can be fractional, such as 1.5. Quantity included
        ''' is an Integer and holds whole units only.
        ''' </summary>
        Public Property a_dbl_horasIncluidas As Double
        Public Property a_int_cantidadIncluida As Integer
        Public Property a_int_id_detalleAlquiler As Integer
        Public Property a_int_id_itemDocumento As Integer
        Public Property a_int_id_tipoTarifa As Integer
        Public Property a_str_tarifa As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The table name is the literal "alq_tarifa", not derived from the class. Renaming the
        ''' class leaves the listed table unchanged.
        ''' </summary>
        Public Shared Function f_dttalq_tarifas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("alq_tarifa", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
