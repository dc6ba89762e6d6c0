Imports System.Data.Common

Namespace samm_datos

    Partial Public Class gas_detalleGasto
        Inherits registro

        ''' <summary>
        ''' The date is Date.MinValue until set, and the quantity and value are Doubles starting at
        ''' 0.0.
        ''' </summary>
        Public Property a_dat_fecha_ff As Date
        Public Property a_dbl_cantidad As Double
        Public Property a_dbl_valor As Double
        ''' <summary>
        ''' The catalogo and gasto links are Integers, 0 when unset. The class does not check them.
        ''' </summary>
        Public Property a_int_id_catalogo As Integer
        Public Property a_int_id_gasto As Integer
        ''' <summary>
        ''' The description string starts as Nothing.
        ''' </summary>
        Public Property a_str_detalleGasto As String

        ''' <summary>
        ''' Only the user id is handed to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The record id comes first and the user id second; both are Integer, so their order
        ''' matters.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This lists "gas_detalleGasto" rows by forwarding the filter, order, fields and eid to
        ''' f_dtt_listar. The last three default to "".
        ''' </summary>
        Public Shared Function f_dttgas_detalleGastos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gas_detalleGasto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gas_documento_ot_detalleGasto
        Inherits registro

        ''' <summary>
        ''' The three Integer links are all this class declares; each stays 0 until assigned.
        ''' </summary>
        Public Property a_int_id_detalleGasto As Integer
        Public Property a_int_id_documento_ot As Integer
        Public Property a_int_id_itemDocumento As Integer

        ''' <summary>
        ''' User id only.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Record id, then user id.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The table literal is "gas_documento_ot_detalleGasto". It must match the table, not the
        ''' function name.
        ''' </summary>
        Public Shared Function f_dttgas_documento_ot_detalleGastos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gas_documento_ot_detalleGasto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gas_gasto
        Inherits registro

        ''' <summary>
        ''' The flag is False and the date is Date.MinValue until set.
        ''' </summary>
        Public Property a_bol_consignado As Boolean
        Public Property a_dat_fecha_ff As Date
        Public Property a_int_id_estadoTipoDocumento As Integer
        Public Property a_int_id_tipogasto As Integer
        ''' <summary>
        ''' Approving and requesting user ids are separate Integers. Nothing here requires them to
        ''' differ.
        ''' </summary>
        Public Property a_int_id_usuario_aprobo As Integer
        Public Property a_int_id_usuario_solicitante As Integer
        ''' <summary>
        ''' The number is a plain Integer starting at 0, and the class does not assign it.
        ''' </summary>
        Public Property a_int_numero As Integer
        Public Property a_str_gasto As String

        ''' <summary>
        ''' User id only.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Record id first, user id second.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This queries "gas_gasto" through f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttgas_gastos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gas_gasto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gas_tipoGasto
        Inherits registro

        ''' <summary>
        ''' The display text and the code are independent strings, both Nothing at first.
        ''' </summary>
        Public Property a_str_tipoGasto As String
        Public Property a_str_tipoGasto_codigo As String

        ''' <summary>
        ''' The user id goes to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Record id, then user id.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This lists "gas_tipoGasto" rows.
        ''' </summary>
        Public Shared Function f_dttgas_tipoGastos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gas_tipoGasto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
