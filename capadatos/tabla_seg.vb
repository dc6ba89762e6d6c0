Imports System.Data.Common

Namespace samm_datos

    Partial Public Class seg_cargo
        Inherits registro

        ''' <summary>
        ''' The four Boolean flags are independent properties. Nothing here makes them mutually
        ''' exclusive, so a cargo may have several flags set or none, and all start False.
        ''' </summary>
        Public Property a_bol_esAdministrativo As Boolean
        Public Property a_bol_esComercial As Boolean
        Public Property a_bol_esCoordinador As Boolean
        Public Property a_bol_esTecnico As Boolean
        ''' <summary>
        ''' Starts at 0.0 and is not range-checked here.
        ''' </summary>
        Public Property a_dbl_valorHora As Double

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Pass-through to f_dtt_listar with the literal "seg_cargo"; the DataTable comes back
        ''' unaltered.
        ''' </summary>
        Public Shared Function f_dttseg_cargos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("seg_cargo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class seg_perfil
        Inherits registro

        ''' <summary>
        ''' Two independent flags that both default to False. Setting one does not clear the other.
        ''' </summary>
        Public Property a_bol_paraCliente As Boolean
        Public Property a_bol_paraProveedor As Boolean

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists "seg_perfil" rows by forwarding the four arguments unchanged.
        ''' </summary>
        Public Shared Function f_dttseg_perfiles(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("seg_perfil", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class seg_perfil_funcionalidad
        Inherits registro

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Same pattern, with the literal "seg_perfil_funcionalidad" as the name.
        ''' </summary>
        Public Shared Function f_dttseg_perfil_funcionalidades(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("seg_perfil_funcionalidad", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class seg_sesion
        Inherits registro

        ''' <summary>
        ''' The only property of the class; it holds Nothing until assigned.
        ''' </summary>
        Public Property a_str_sesion As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Forwards to f_dtt_listar with "seg_sesion" as the literal name.
        ''' </summary>
        Public Shared Function f_dttseg_sesiones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("seg_sesion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class seg_usuario
        Inherits registro

        ''' <summary>
        ''' Both flags start False, so a newly built object reads as having access off until a
        ''' caller sets the flag.
        ''' </summary>
        Public Property a_bol_accesoActivo As Boolean
        Public Property a_bol_cambiarClave As Boolean
        ''' <summary>
        ''' These three Date properties default to Date.MinValue, so an unset value reads as
        ''' 1/1/0001 rather than as empty.
        ''' </summary>
        Public Property a_dat_fechaIntentoFallido_fh As Date
        Public Property a_dat_fechaUltimoCambioClave_fh As Date
        Public Property a_dat_fechaUltimoIngreso_fh As Date
        Public Property a_dbl_costoHora As Double
        ''' <summary>
        ''' The foreign-key-style Integers all start at 0. The class does not check that they point
        ''' to existing cargo, perfil or zona rows.
        ''' </summary>
        Public Property a_int_id_cargo As Integer
        Public Property a_int_id_perfil As Integer
        ''' <summary>
        ''' Separate from the user id given to the constructors, which goes only to registro. The
        ''' constructors leave this property at 0.
        ''' </summary>
        Public Property a_int_id_usuario As Integer
        Public Property a_int_id_zona As Integer
        ''' <summary>
        ''' Both counters start at 0. Nothing in this class increments, resets or bounds them.
        ''' </summary>
        Public Property a_int_intentosFallidos As Integer
        Public Property a_int_numeroIngresos As Integer
        Public Property a_str_direccion As String
        Public Property a_str_email As String
        Public Property a_str_nombre As String
        Public Property a_str_telefono As String
        Public Property a_str_usuario As String
        Public Property a_str_usuario_codigo As String

        ''' <summary>
        ''' Forwards the user id to registro; none of the properties above are filled here.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Pass-through lister for the literal "seg_usuario".
        ''' </summary>
        Public Shared Function f_dttseg_usuarios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("seg_usuario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class seg_usuario_catalogo_equipo
        Inherits registro

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists "seg_usuario_catalogo_equipo" rows; the class itself declares no properties here.
        ''' </summary>
        Public Shared Function f_dttseg_usuario_catalogo_equipos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("seg_usuario_catalogo_equipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
