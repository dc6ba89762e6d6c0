''' <summary>
''' Tipos de documento que Documento.GuardadoItem.vb compara con a_int_id_tipodocumento (valores de enu_tipoDocumento).
''' </summary>
Partial Public Class Documento
    ''' <summary>
    ''' Each constant copies the value of the enu_tipoDocumento member with the same suffix, typed
    ''' as Integer so it compares directly with integer ids. Being constants, their values are built
    ''' into any calling assembly when it is compiled.
    ''' </summary>
    Public Const p_k_enu_tipoDocumento_solicitud As Integer = enu_tipoDocumento.solicitud
    Public Const p_k_enu_tipoDocumento_ot As Integer = enu_tipoDocumento.ot
    Public Const p_k_enu_tipoDocumento_requisicion As Integer = enu_tipoDocumento.requisicion
    Public Const p_k_enu_tipoDocumento_cotizacion As Integer = enu_tipoDocumento.cotizacion
    Public Const p_k_enu_tipoDocumento_entrada As Integer = enu_tipoDocumento.entrada
    Public Const p_k_enu_tipoDocumento_salida As Integer = enu_tipoDocumento.salida
    Public Const p_k_enu_tipoDocumento_ordenCompra As Integer = enu_tipoDocumento.ordenCompra
    Public Const p_k_enu_tipoDocumento_traslado As Integer = enu_tipoDocumento.traslado
    Public Const p_k_enu_tipoDocumento_alquiler As Integer = enu_tipoDocumento.alquiler
End Class
