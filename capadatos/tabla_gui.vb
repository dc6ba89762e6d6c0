Imports System.Data.Common

Namespace samm_datos

    Partial Public Class gui_bloqueHome
        Inherits registro

        ''' <summary>
        ''' Auto-property with no backing logic; it holds Nothing until a caller assigns it, so
        ''' readers should not assume it has a value.
        ''' </summary>
        Public Property a_str_nombreControl As String

        ''' <summary>
        ''' Builds an instance from the user id alone by forwarding it to the matching registro
        ''' constructor. It does nothing else, so every property keeps its type default.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Passes the record id first and the user id second to registro. Both are Integer, so
        ''' swapping the arguments at a call site still compiles and silently misroutes them.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Shared, so it needs no instance. The literal table name and the filter, order, fields
        ''' and eid arguments are passed unchanged to f_dtt_listar, and its DataTable is returned as
        ''' is. The literal does not follow the class name, so renaming the class leaves the queried
        ''' name unchanged.
        ''' </summary>
        Public Shared Function f_dttgui_bloqueHomes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gui_bloqueHome", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gui_detalleBloqueHome
        Inherits registro

        ''' <summary>
        ''' These Integer properties start at 0 and the String starts at Nothing. Nothing here
        ''' checks that a_int_id_bloqueHome refers to an existing gui_bloqueHome row.
        ''' </summary>
        Public Property a_int_id_bloqueHome As Integer
        Public Property a_int_ordenResultados As Integer
        Public Property a_int_tipoCampo As Integer
        Public Property a_str_detalleBloqueHome As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Same pass-through as the other listers, with "gui_detalleBloqueHome" as the literal
        ''' name.
        ''' </summary>
        Public Shared Function f_dttgui_detalleBloqueHomes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gui_detalleBloqueHome", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gui_funcionalidad
        Inherits registro

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The method name and the table literal differ in their plural form; only the literal
        ''' reaches f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttgui_funcionalidades(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gui_funcionalidad", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
