Imports System.Data.Common

Namespace samm_datos

    Partial Public Class gen_accesosSamm
        Inherits registro

        ''' <summary>
        ''' This class adds no properties, only constructors and a listing function.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Both ids are forwarded to registro in declaration order.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The function name has an extra plural ending, but the literal sent is "gen_accesosSamm".
        ''' </summary>
        Public Shared Function f_dttgen_accesosSammes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_accesosSamm", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_archivo
        Inherits registro

        ''' <summary>
        ''' An object id paired with a_str_tabla below. It is an Integer starting at 0, and nothing
        ''' here checks that it exists in that table.
        ''' </summary>
        Public Property a_int_idObjeto As Integer
        ''' <summary>
        ''' The file, description and table values are strings that start as Nothing.
        ''' </summary>
        Public Property a_str_archivo As String
        Public Property a_str_descripcion As String
        Public Property a_str_tabla As String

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
        ''' This lists "gen_archivo" rows.
        ''' </summary>
        Public Shared Function f_dttgen_archivos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_archivo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_bodega
        Inherits registro

        ''' <summary>
        ''' The localisation flag is False and the sucursal link is 0 until set.
        ''' </summary>
        Public Property a_bol_usaLocalizacion As Boolean
        Public Property a_int_id_sucursal As Integer
        Public Property a_str_bodega As String

        ''' <summary>
        ''' The user id goes to registro.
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
        ''' This queries "gen_bodega".
        ''' </summary>
        Public Shared Function f_dttgen_bodegas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_bodega", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_bodega_usuario
        Inherits registro

        ''' <summary>
        ''' A class with no properties of its own.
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
        ''' This lists "gen_bodega_usuario" through f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttgen_bodega_usuarios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_bodega_usuario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_config
        Inherits registro

        ''' <summary>
        ''' All four values are strings. Any numeric or Boolean setting kept in a_str_valor has to
        ''' be parsed by the reader.
        ''' </summary>
        Public Property a_str_config As String
        Public Property a_str_descripcion As String
        Public Property a_str_modulo As String
        Public Property a_str_valor As String

        ''' <summary>
        ''' User id only.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Record id and user id, in that order.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The table literal is "gen_config", whatever the function name's plural ending.
        ''' </summary>
        Public Shared Function f_dttgen_configes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_config", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_detalleRegistroEnvio
        Inherits registro

        ''' <summary>
        ''' The two flags are independent and both start False, so a new detail reads as neither
        ''' marked to send nor sent.
        ''' </summary>
        Public Property a_bol_enviado As Boolean
        Public Property a_bol_enviar As Boolean
        ''' <summary>
        ''' These Integer links default to 0.
        ''' </summary>
        Public Property a_int_id_registroEnvio As Integer
        Public Property a_int_idObjeto As Integer
        Public Property a_str_detalleRegistroEnvio As String
        ''' <summary>
        ''' The email is a free string with no format check in this class.
        ''' </summary>
        Public Property a_str_email As String

        ''' <summary>
        ''' The user id goes to registro.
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
        ''' This lists "gen_detalleRegistroEnvio" rows.
        ''' </summary>
        Public Shared Function f_dttgen_detalleRegistroEnvios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_detalleRegistroEnvio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_diaFestivo
        Inherits registro

        ''' <summary>
        ''' No properties are declared here.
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
        ''' This queries "gen_diaFestivo".
        ''' </summary>
        Public Shared Function f_dttgen_diaFestivos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_diaFestivo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_empresa
        Inherits registro

        ''' <summary>
        ''' This is the only property declared in this class, and it starts as Nothing.
        ''' </summary>
        Public Property a_str_empresa As String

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
        ''' This lists "gen_empresa" through f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttgen_empresas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_empresa", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_envioCorreo
        Inherits registro

        ''' <summary>
        ''' No properties of its own.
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
        ''' The table literal is "gen_envioCorreo".
        ''' </summary>
        Public Shared Function f_dttgen_envioCorreos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_envioCorreo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_familia
        Inherits registro

        ''' <summary>
        ''' Only the code string is declared here, and it is Nothing until set.
        ''' </summary>
        Public Property a_str_familia_codigo As String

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
        ''' This lists "gen_familia" rows.
        ''' </summary>
        Public Shared Function f_dttgen_familias(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_familia", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_firma
        Inherits registro

        ''' <summary>
        ''' A class without declared properties.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Both ids are forwarded in order.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This queries "gen_firma".
        ''' </summary>
        Public Shared Function f_dttgen_firmas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_firma", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_impuesto
        Inherits registro

        ''' <summary>
        ''' A Double that starts at 0.0. Whether it holds a rate or an amount is not decided here.
        ''' </summary>
        Public Property a_dbl_valor As Double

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
        ''' This lists "gen_impuesto" rows.
        ''' </summary>
        Public Shared Function f_dttgen_impuestos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_impuesto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_localizacion
        Inherits registro

        ''' <summary>
        ''' Current and maximum existencia are independent Integers at 0. The class does not keep
        ''' one below the other.
        ''' </summary>
        Public Property a_int_existencia As Integer
        Public Property a_int_existenciaMaxima As Integer
        ''' <summary>
        ''' The catalogo-bodega link is 0 until set.
        ''' </summary>
        Public Property a_int_id_catalogo_bodega As Integer
        Public Property a_str_localizacion As String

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
        ''' The literal is "gen_localizacion", not the function's plural form.
        ''' </summary>
        Public Shared Function f_dttgen_localizaciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_localizacion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_localizacion_itemDocumento
        Inherits registro

        ''' <summary>
        ''' The only property declared here, 0 until set.
        ''' </summary>
        Public Property a_int_id_itemDocumento As Integer

        ''' <summary>
        ''' The user id goes to registro.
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
        ''' This lists "gen_localizacion_itemDocumento" rows.
        ''' </summary>
        Public Shared Function f_dttgen_localizacion_itemDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_localizacion_itemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' This follows the same pattern as in equ_trazabilidad.
        ''' GetType(gen_localizacion_itemDocumento) tells the shared routine which type to act on.
        ''' The string id, the active value, the user id and the optional transaction are passed
        ''' through as received.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(gen_localizacion_itemDocumento), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class gen_moneda
        Inherits registro

        ''' <summary>
        ''' The exchange value is a Double, 0.0 until set, so conversions with it carry binary
        ''' rounding.
        ''' </summary>
        Public Property a_dbl_cambio As Double
        ''' <summary>
        ''' The abbreviation string starts as Nothing.
        ''' </summary>
        Public Property a_str_abreviatura As String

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
        ''' This queries "gen_moneda".
        ''' </summary>
        Public Shared Function f_dttgen_monedas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_moneda", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_registroEnvio
        Inherits registro

        ''' <summary>
        ''' The retry flag starts False.
        ''' </summary>
        Public Property a_bol_reintentar As Boolean
        Public Property a_int_id_envioCorreo As Integer
        ''' <summary>
        ''' An a_int_id_registroEnvio property inside gen_registroEnvio itself. It is independent of
        ''' the record id given to the constructors.
        ''' </summary>
        Public Property a_int_id_registroEnvio As Integer
        Public Property a_str_registroEnvio As String
        ''' <summary>
        ''' The table name is held as text, and it starts as Nothing.
        ''' </summary>
        Public Property a_str_tabla As String

        ''' <summary>
        ''' The user id goes to registro.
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
        ''' This lists "gen_registroEnvio" rows.
        ''' </summary>
        Public Shared Function f_dttgen_registroEnvios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_registroEnvio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_remitenteCorreo
        Inherits registro

        ''' <summary>
        ''' The certificate flag starts False.
        ''' </summary>
        Public Property a_bol_certificado As Boolean
        Public Property a_str_credenciales As String
        ''' <summary>
        ''' The port is a String, not an Integer, so a consumer needing a number must convert it and
        ''' handle text that does not parse.
        ''' </summary>
        Public Property a_str_puerto As String
        Public Property a_str_remitenteCorreo As String
        ''' <summary>
        ''' The server and remitente strings start as Nothing.
        ''' </summary>
        Public Property a_str_servidor As String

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
        ''' This lists "gen_remitenteCorreo" through f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttgen_remitenteCorreos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_remitenteCorreo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_tipoServicio
        Inherits registro

        ''' <summary>
        ''' Days are a whole Integer, 0 until set. The class accepts any value, including negatives.
        ''' </summary>
        Public Property a_int_diasGarantia As Integer

        ''' <summary>
        ''' The user id goes to registro.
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
        ''' This queries "gen_tipoServicio".
        ''' </summary>
        Public Shared Function f_dttgen_tipoServicios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_tipoServicio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class gen_zona
        Inherits registro

        ''' <summary>
        ''' Only the code string is declared, starting as Nothing.
        ''' </summary>
        Public Property a_str_zona_codigo As String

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
        ''' This lists "gen_zona" rows, forwarding the filter and the three optional strings, which
        ''' default to "".
        ''' </summary>
        Public Shared Function f_dttgen_zonas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("gen_zona", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
