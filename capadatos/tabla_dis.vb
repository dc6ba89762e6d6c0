Imports System.Data.Common

Namespace samm_datos

    Partial Public Class dis_evento
        Inherits registro

        ''' <summary>
        ''' The duration is held in a Date, not a TimeSpan or a number, so it always carries a date
        ''' part as well. An unassigned value is Date.MinValue.
        ''' </summary>
        Public Property a_dat_duracion_hh As Date
        Public Property a_dat_fechaHoraInicio_ff As Date
        Public Property a_int_id_equipo As Integer
        Public Property a_int_id_estadoEquipo As Integer
        Public Property a_int_id_falla As Integer
        Public Property a_int_id_falla_causa As Integer
        Public Property a_int_id_metodoDeteccion As Integer
        ''' <summary>
        ''' This stored user column is separate from the user id given to the constructors, which
        ''' goes to registro. Setting one does not set the other.
        ''' </summary>
        Public Property a_int_id_usuario As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdis_eventos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("dis_evento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Activation wrapper for dis_evento. It forwards GetType(dis_evento), the id and activo
        ''' strings, the user and the optional transaction, and returns f_str_activarXID's string as
        ''' is.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(dis_evento), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class dis_evento_catalogo
        Inherits registro

        ''' <summary>
        ''' The quantity is a Double, so fractional amounts are kept. It starts at 0 until assigned.
        ''' </summary>
        Public Property a_dbl_cantidad As Double
        Public Property a_str_evento_catalogo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdis_evento_catalogos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("dis_evento_catalogo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Same forwarding as the dis_evento wrapper, typed with GetType(dis_evento_catalogo) so
        ''' the activation applies to this class's rows.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(dis_evento_catalogo), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class dis_evento_estadoEvento
        Inherits registro

        ''' <summary>
        ''' a_bol_afectaCliente defaults to False, so a new state-change row marks no client effect
        ''' unless set. The event, state and system ids each start at 0.
        ''' </summary>
        Public Property a_bol_afectaCliente As Boolean
        ''' <summary>
        ''' Starts at Date.MinValue. Nothing here fills in the registration time, so the caller must
        ''' assign it.
        ''' </summary>
        Public Property a_dat_fechaHoraRegistro_fh As Date
        Public Property a_int_id_estadoEvento As Integer
        Public Property a_int_id_evento As Integer
        Public Property a_int_id_sistema As Integer
        Public Property a_str_evento_estadoEvento As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdis_evento_estadoEventos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("dis_evento_estadoEvento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class dis_motivoEvento
        Inherits registro

        ''' <summary>
        ''' The single flag defaults to False, so a new reason counts as not a failure until
        ''' a_bol_esFalla is set.
        ''' </summary>
        Public Property a_bol_esFalla As Boolean

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdis_motivoEventos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("dis_motivoEvento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
