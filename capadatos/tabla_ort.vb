Imports System.Data.Common

Namespace samm_datos

    Partial Public Class ort_motivoCancelacion
        Inherits registro

        ''' <summary>
        ''' Only forwards the user id to registro. The class declares no properties of its own here.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Passes the literal "ort_motivoCancelacion" and the four arguments straight to
        ''' f_dtt_listar and returns its result unchanged.
        ''' </summary>
        Public Shared Function f_dttort_motivoCancelaciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ort_motivoCancelacion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class ort_programacion
        Inherits registro

        ''' <summary>
        ''' A Date auto-property defaults to Date.MinValue (1/1/0001 00:00:00) rather than Nothing,
        ''' so code testing whether it was set must compare against that value.
        ''' </summary>
        Public Property a_dat_desde_fh As Date
        ''' <summary>
        ''' Both Double properties start at 0.0. No sign or range check is applied when they are
        ''' set.
        ''' </summary>
        Public Property a_dbl_costo As Double
        Public Property a_dbl_duracion As Double
        Public Property a_int_id_catalogo_actividad As Integer
        Public Property a_int_id_documento_ot As Integer
        Public Property a_int_id_motivoCancelacion As Integer
        ''' <summary>
        ''' This is a plain property, separate from the record id passed to the constructor. Neither
        ''' constructor assigns it, so it stays 0 until a caller sets it.
        ''' </summary>
        Public Property a_int_id_programacion As Integer
        Public Property a_int_id_reporteTecnico As Integer
        Public Property a_int_id_soporteItemDocumento As Integer
        Public Property a_int_id_tipoProgramacion As Integer
        ''' <summary>
        ''' Independent of the p_int_idUsuario given to the constructors, which goes only to
        ''' registro. This property stays 0 unless assigned.
        ''' </summary>
        Public Property a_int_id_usuario As Integer
        Public Property a_str_comentario As String
        Public Property a_str_programacion As String
        Public Property a_str_programacion_codigo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists rows for the literal name "ort_programacion" by handing the unchanged arguments to
        ''' f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttort_programaciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ort_programacion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class ort_reporteTecnico
        Inherits registro

        ''' <summary>
        ''' All three properties keep their defaults (0, Nothing, Nothing) until assigned. There is
        ''' no validation here.
        ''' </summary>
        Public Property a_int_id_gasto As Integer
        Public Property a_str_reporteTecnico As String
        Public Property a_str_trabajos As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Same pass-through lister, using "ort_reporteTecnico" as the literal name.
        ''' </summary>
        Public Shared Function f_dttort_reporteTecnicos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ort_reporteTecnico", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Passes GetType(ort_reporteTecnico) so the shared f_str_activarXID helper knows which
        ''' type to act on. The id and active flag travel as unparsed Strings, and the optional
        ''' transaction (Nothing by default) is forwarded as given, so a caller can include the
        ''' change in its open DbTransaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(ort_reporteTecnico), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

End Namespace
