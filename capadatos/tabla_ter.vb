Imports System.Data.Common

Namespace samm_datos

    Partial Public Class ter_contacto
        Inherits registro

        ''' <summary>
        ''' Starts False, so a new contact object has this flag off until it is set.
        ''' </summary>
        Public Property a_bol_accesoActivo As Boolean
        Public Property a_int_id_cargoContacto As Integer
        Public Property a_int_id_tercero As Integer
        ''' <summary>
        ''' A plain property, distinct from the user id passed to the constructors, and left at 0 by
        ''' them.
        ''' </summary>
        Public Property a_int_id_usuario As Integer
        Public Property a_str_contacto As String
        Public Property a_str_contacto_codigo As String
        ''' <summary>
        ''' Visual Basic binds identifiers without regard to case, so code written as
        ''' a_str_direccion resolves to this property too. The mixed casing across the ter classes
        ''' has no effect on compilation.
        ''' </summary>
        Public Property a_str_Direccion As String
        Public Property a_str_Email As String
        Public Property a_str_Fax As String
        Public Property a_str_telefono As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists rows through f_dtt_listar with the literal "ter_contacto" and the unchanged
        ''' arguments.
        ''' </summary>
        Public Shared Function f_dttter_contactos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ter_contacto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class ter_contacto_sucursal
        Inherits registro

        ''' <summary>
        ''' Only forwards the user id to registro; no properties are declared here.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Same pass-through pattern, with "ter_contacto_sucursal" as the literal name.
        ''' </summary>
        Public Shared Function f_dttter_contacto_sucursales(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ter_contacto_sucursal", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class ter_sucursal
        Inherits registro

        ''' <summary>
        ''' Both ids start at 0 and are not checked against ter_tercero or zona rows here.
        ''' </summary>
        Public Property a_int_id_tercero As Integer
        Public Property a_int_id_zona As Integer
        Public Property a_str_contacto As String
        Public Property a_str_Direccion As String
        Public Property a_str_Email As String
        Public Property a_str_Fax As String
        Public Property a_str_sucursal As String
        Public Property a_str_sucursal_codigo As String
        ''' <summary>
        ''' Strings stay Nothing until assigned; no format check is applied to the email, fax or
        ''' phone values.
        ''' </summary>
        Public Property a_str_Telefono As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Forwards "ter_sucursal" and the four arguments to f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttter_sucursales(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ter_sucursal", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class ter_sucursal_listaprecio
        Inherits registro

        ''' <summary>
        ''' Two link ids that both default to 0. The class does not check for duplicate pairs or for
        ''' rows that do not exist.
        ''' </summary>
        Public Property a_int_id_listaprecio As Integer
        Public Property a_int_id_sucursal As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Pass-through lister for the literal "ter_sucursal_listaprecio".
        ''' </summary>
        Public Shared Function f_dttter_sucursal_listaprecios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ter_sucursal_listaprecio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Hands GetType(ter_sucursal_listaprecio) to f_str_activarXID along with the string id and
        ''' active flag. The optional DbTransaction is forwarded unchanged, so the call joins the
        ''' caller's transaction when one is given.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(ter_sucursal_listaprecio), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class ter_tercero
        Inherits registro

        ''' <summary>
        ''' Starts False, and no check here limits how many terceros may have it set.
        ''' </summary>
        Public Property a_bol_esEmpresaPropia As Boolean
        Public Property a_int_id_zona As Integer
        Public Property a_str_contacto As String
        Public Property a_str_direccion As String
        Public Property a_str_email As String
        Public Property a_str_fax As String
        Public Property a_str_telefono As String
        Public Property a_str_tercero As String
        ''' <summary>
        ''' Kept as String, so the value is stored exactly as text with no numeric parsing or
        ''' normalisation.
        ''' </summary>
        Public Property a_str_tercero_nit As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Forwards the literal "ter_tercero" and the filter, order, fields and eid arguments
        ''' unchanged.
        ''' </summary>
        Public Shared Function f_dttter_terceros(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ter_tercero", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class ter_tercero_listaprecio
        Inherits registro

        ''' <summary>
        ''' Both ids start at 0 and are not validated here.
        ''' </summary>
        Public Property a_int_id_listaprecio As Integer
        Public Property a_int_id_tercero As Integer

        ''' <summary>
        ''' Nested holder for column-name text that callers can reference instead of repeating the
        ''' literal.
        ''' </summary>
        Public Class Columnas
            ''' <summary>
            ''' Its value is the a_int_id_listaprecio property name without the a_int_ prefix. As a
            ''' Const, it is copied into callers at compile time, so changing it requires rebuilding
            ''' them.
            ''' </summary>
            Public Const id_listaprecio As String = "id_listaprecio"
        End Class

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Pass-through lister for the literal "ter_tercero_listaprecio".
        ''' </summary>
        Public Shared Function f_dttter_tercero_listaprecios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("ter_tercero_listaprecio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Same activation wrapper as in ter_sucursal_listaprecio, but it passes
        ''' GetType(ter_tercero_listaprecio). Copying it to another class without changing the
        ''' GetType argument would act on the wrong type.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(ter_tercero_listaprecio), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

End Namespace
