Imports System.Data.Common

Namespace samm_datos

    Partial Public Class tax_nivelTax
        Inherits registro

        ''' <summary>
        ''' All three String properties start as Nothing. a_str_filtro is an instance property,
        ''' unrelated to the p_str_filtro argument of the shared lister below.
        ''' </summary>
        Public Property a_str_columnaPrincipal As String
        Public Property a_str_filtro As String
        Public Property a_str_tabla As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Pass-through to f_dtt_listar using the literal "tax_nivelTax".
        ''' </summary>
        Public Shared Function f_dtttax_nivelTaxes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("tax_nivelTax", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class tax_objetoTax
        Inherits registro

        ''' <summary>
        ''' The Integer properties start at 0. a_int_orden has no range check, and a_int_id_nivelTax
        ''' is not verified against tax_nivelTax rows.
        ''' </summary>
        Public Property a_int_id_nivelTax As Integer
        Public Property a_int_idObjTax As Integer
        Public Property a_int_idTablaTax As Integer
        Public Property a_int_orden As Integer
        ''' <summary>
        ''' Shares its name with a property of tax_nivelTax, but the two classes are independent and
        ''' the values are not linked.
        ''' </summary>
        Public Property a_str_tabla As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Forwards "tax_objetoTax" and the four arguments unchanged.
        ''' </summary>
        Public Shared Function f_dtttax_objetoTaxes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("tax_objetoTax", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
