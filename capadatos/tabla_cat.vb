Imports System.Data.Common

Namespace samm_datos

    Partial Public Class cat_atributo
        Inherits registro

        ''' <summary>
        ''' The flags and bounds are plain auto-properties with no checks. Any rule linking
        ''' a_dbl_valorMinimo to a_dbl_ValorMaximo, such as minimum not above maximum, must be kept
        ''' by the code that fills them.
        ''' </summary>
        Public Property a_bol_esObligatorio As Boolean
        Public Property a_bol_esVariable As Boolean
        ''' <summary>
        ''' The capital V differs from a_dbl_valorMinimo. Visual Basic resolves identifiers without
        ''' regard to case, but a comparison of member names as text does not, so keep the casing as
        ''' written.
        ''' </summary>
        Public Property a_dbl_ValorMaximo As Double
        Public Property a_dbl_valorMinimo As Double
        Public Property a_int_id_seccionAtributo As Integer
        Public Property a_int_id_tipoAtributo As Integer
        Public Property a_str_atributo As String
        Public Property a_str_atributo_codigo As String

        ''' <summary>
        ''' Use this overload when no record id is known. The overload below takes the id first and
        ''' the user id second. Both delegate straight to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' A call with only a filter, f_dttcat_atributos("x"), reaches f_dtt_listar as
        ''' "cat_atributo", "x", "", "", "". Callers never name the table themselves.
        ''' </summary>
        Public Shared Function f_dttcat_atributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_atributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_atributo_opcionAtributo
        Inherits registro

        ''' <summary>
        ''' A link row holding one attribute id and one attribute-option id. Both are bare integers,
        ''' with no check that the referenced rows exist.
        ''' </summary>
        Public Property a_int_id_atributo As Integer
        Public Property a_int_id_opcionAtributo As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The optional order, fields and eid arguments default to empty strings and are passed
        ''' through unchanged. How an empty value is read is decided inside f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttcat_atributo_opcionAtributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_atributo_opcionAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo
        Inherits registro

        ''' <summary>
        ''' cat_catalogo_tempario extends this class and inherits these properties. Renaming or
        ''' retyping one here changes that class as well.
        ''' </summary>
        Public Property a_dbl_precioVenta As Double
        Public Property a_int_id_impuesto As Integer
        Public Property a_int_id_subTipoCatalogo As Integer
        Public Property a_int_id_tipoCatalogo As Integer
        Public Property a_str_catalogo As String
        Public Property a_str_codigoInventario As String

        ''' <summary>
        ''' Holds a column name as a constant, so code reading a listing or building a filter can
        ''' use cat_catalogo.Columnas.catalogo instead of repeating the literal. Changing the
        ''' constant changes every such use at once.
        ''' </summary>
        Public Class Columnas
            Public Const catalogo As String = "catalogo"
        End Class

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists the "cat_catalogo" table. cat_catalogo_tempario inherits this shared function.
        ''' Calling it through that class still passes "cat_catalogo", not the tempario table.
        ''' </summary>
        Public Shared Function f_dttcat_catalogos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Passes GetType(cat_catalogo) explicitly, so f_str_activarXID receives cat_catalogo even
        ''' when the call is written through cat_catalogo_tempario. The id and active flag arrive as
        ''' strings and go on unconverted. The transaction defaults to Nothing and is forwarded
        ''' exactly as given.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(cat_catalogo), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class cat_catalogo_actividad
        Inherits registro

        ''' <summary>
        ''' This class inherits registro, not cat_catalogo. Its a_str_catalogo is therefore a
        ''' separate property that merely shares a name with cat_catalogo's. Guarantee days are a
        ''' whole-number Integer, while the estimated duration is a Double.
        ''' </summary>
        Public Property a_dbl_duracionEstimada As Double
        Public Property a_int_dias_garantia As Integer
        Public Property a_str_catalogo As String
        Public Property a_str_catalogo_actividad As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_catalogo_actividades(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_actividad", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_bodega
        Inherits registro

        ''' <summary>
        ''' The stock figures are independent Doubles, and none is computed from another in this
        ''' class. Keeping existence, reserved and available consistent falls to the code that
        ''' writes them. Double allows fractional stock, such as 2.5 units.
        ''' </summary>
        Public Property a_dbl_costo As Double
        Public Property a_dbl_disponible As Double
        Public Property a_dbl_existencia As Double
        Public Property a_dbl_existenciaMaxima As Double
        Public Property a_dbl_reservado As Double
        Public Property a_int_id_bodega As Integer
        Public Property a_int_id_catalogo As Integer
        Public Property a_str_localizacion As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_catalogo_bodegas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_bodega", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_equipo
        Inherits registro

        ''' <summary>
        ''' Refers to a family and a brand only by integer id. The Boolean flag starts False unless
        ''' set.
        ''' </summary>
        Public Property a_bol_manejaHorometro As Boolean
        Public Property a_int_id_familia As Integer
        Public Property a_int_id_marca As Integer
        Public Property a_str_catalogo_equipo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_catalogo_equipos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_equipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_equipo_atributo
        Inherits registro

        ''' <summary>
        ''' Declares no properties of its own. Instances carry only registro's members, and the
        ''' class adds just the two constructors and the listing function.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists the "cat_catalogo_equipo_atributo" table. The function name adds an s, but only
        ''' the literal matters to f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttcat_catalogo_equipo_atributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_equipo_atributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_equipo_catalogo_tempario
        Inherits registro

        ''' <summary>
        ''' Like the class above, this adds no properties. Its constructors pass the user id, and
        ''' optionally a record id before it, straight to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_catalogo_equipo_catalogo_temparios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            ' Passes "cat_catalogo_equipo_catalogo_tempario". This is a different table from the
            ' "cat_catalogo_tempario" listed by cat_catalogo_tempario.
            Return f_dtt_listar("cat_catalogo_equipo_catalogo_tempario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_listaPrecio
        Inherits registro

        ''' <summary>
        ''' Declares no properties. It only wires its constructors to registro and lists its own
        ''' table.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_catalogo_listaPrecios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_listaPrecio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_otro
        Inherits registro

        ''' <summary>
        ''' Unrelated by inheritance to cat_catalogo, although it repeats some of its property names
        ''' and types. Setting a_dbl_precioVenta here does not affect a cat_catalogo object. The
        ''' rental period is an Integer, so it holds whole units only.
        ''' </summary>
        Public Property a_dbl_costo As Double
        Public Property a_dbl_precioVenta As Double
        Public Property a_int_id_tipoCatalogo As Integer
        Public Property a_int_periodoAlquiler As Integer
        Public Property a_str_catalogo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_catalogo_otros(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_otro", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_repuesto
        Inherits registro

        ''' <summary>
        ''' Warranty is kept as two independent Integers, days and hours. The class does not combine
        ''' them or say which one applies first.
        ''' </summary>
        Public Property a_int_garantiaDias As Integer
        Public Property a_int_garantiaHoras As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_catalogo_repuestos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_repuesto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_catalogo_tempario
        Inherits cat_catalogo

        ''' <summary>
        ''' The one class in this file that extends another entity class instead of registro
        ''' directly. Besides these properties, it inherits cat_catalogo's price, tax, type,
        ''' subtype, name and inventory-code properties, its Columnas constants and its activation
        ''' function.
        ''' </summary>
        Public Property a_bol_enTaller As Boolean
        Public Property a_bol_esCiclico As Boolean
        Public Property a_bol_facturaTodo As Boolean
        Public Property a_bol_incluirMenores As Boolean
        Public Property a_dbl_duracionEstimada As Double
        Public Property a_int_id_tipoServicio As Integer
        Public Property a_int_modoAjuste As Integer
        Public Property a_int_periodoDias As Integer
        Public Property a_int_periodoHoras As Integer

        ''' <summary>
        ''' Both constructors go through cat_catalogo's matching constructors before reaching
        ''' registro. Any step added to those constructors also runs for this class.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists "cat_catalogo_tempario". The inherited f_dttcat_catalogos lists "cat_catalogo", so
        ''' choose the function by the table wanted, not by the class used to call it.
        ''' </summary>
        Public Shared Function f_dttcat_catalogo_temparios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_catalogo_tempario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_detalleTempario
        Inherits registro

        ''' <summary>
        ''' Two quantity figures kept as independent Doubles. This class does not derive either one
        ''' from the other.
        ''' </summary>
        Public Property a_dbl_cantidadEstandar As Double
        Public Property a_dbl_cantidadTropicalizada As Double

        ''' <summary>
        ''' A separate nested Columnas from the one in cat_catalogo. Here the only constant names
        ''' the "id" column.
        ''' </summary>
        Public Class Columnas
            Public Const id As String = "id"
        End Class

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_detalleTemparios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_detalleTempario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_listaPrecio
        Inherits registro

        ''' <summary>
        ''' The discount percentage is a Double, and the class sets no range on it. The currency is
        ''' kept as an integer id.
        ''' </summary>
        Public Property a_bol_paraCompra As Boolean
        Public Property a_dbl_porcentajeDescuento As Double
        Public Property a_int_id_moneda As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_listaPrecios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_listaPrecio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_pruebaCheckList
        Inherits registro

        ''' <summary>
        ''' The only class in this file that declares its own a_bol_activo property. It starts False
        ''' unless assigned.
        ''' </summary>
        Public Property a_bol_activo As Boolean
        Public Property a_str_pruebaCheckList As String
        Public Property a_str_pruebaCheckList_codigo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The function name is spelled with "es", but the table passed is "cat_pruebaCheckList".
        ''' Search for the literal, not the function name, when tracing the table.
        ''' </summary>
        Public Shared Function f_dttcat_pruebaCheckListes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_pruebaCheckList", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_pruebaCheckList_atributo
        Inherits registro

        ''' <summary>
        ''' Links a checklist test to an attribute with an integer position. Storing a_int_orden
        ''' sorts nothing by itself. To list rows in that order, pass a matching order expression in
        ''' p_str_orden.
        ''' </summary>
        Public Property a_int_id_atributo As Integer
        Public Property a_int_id_pruebaCheckList As Integer
        Public Property a_int_orden As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_pruebaCheckList_atributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_pruebaCheckList_atributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_seccionAtributo
        Inherits registro

        ''' <summary>
        ''' Like cat_pruebaCheckList_atributo, this holds an integer a_int_orden that takes effect
        ''' only when a listing is asked to order by it.
        ''' </summary>
        Public Property a_int_orden As Integer
        Public Property a_str_seccionAtributo As String
        Public Property a_str_seccionAtributo_codigo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_seccionAtributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_seccionAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_sistema
        Inherits registro

        ''' <summary>
        ''' Holds a single string property and no ids.
        ''' </summary>
        Public Property a_str_sistema As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_sistemas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_sistema", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_soporteActividad
        Inherits registro

        ''' <summary>
        ''' The duration is a Double, so fractional values such as 0.5 are kept as given.
        ''' </summary>
        Public Property a_dbl_duracion As Double

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_soporteActividades(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_soporteActividad", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_subtipoCatalogo
        Inherits registro

        ''' <summary>
        ''' Names its parent tipoCatalogo by integer id. cat_catalogo stores tipo and subtipo ids
        ''' separately, and nothing in these classes ensures that a catalogue's subtipo belongs to
        ''' its tipo.
        ''' </summary>
        Public Property a_int_id_tipoCatalogo As Integer
        Public Property a_str_subtipoCatalogo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_subtipoCatalogos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_subtipoCatalogo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_tarifa
        Inherits registro

        ''' <summary>
        ''' Declares no properties. The two constructors and the listing function are all it adds to
        ''' registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_tarifas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_tarifa", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_tarifaRango
        Inherits registro

        ''' <summary>
        ''' Same shape as cat_tarifa, with only constructors and a listing of "cat_tarifaRango".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_tarifaRangos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_tarifaRango", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_tipoCatalogo
        Inherits registro

        ''' <summary>
        ''' A single Boolean flag, which starts False unless assigned.
        ''' </summary>
        Public Property a_bol_afectaInventario As Boolean

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_tipoCatalogos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_tipoCatalogo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_tipoCatalogo_listaPrecio
        Inherits registro

        ''' <summary>
        ''' Adds no properties. The listing below passes "cat_tipoCatalogo_listaPrecio".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_tipoCatalogo_listaPrecios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_tipoCatalogo_listaPrecio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_versionEquipo
        Inherits registro

        ''' <summary>
        ''' Points to its equipment catalogue row through a bare integer id.
        ''' </summary>
        Public Property a_int_id_catalogo_equipo As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcat_versionEquipos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_versionEquipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cat_versionEquipo_detalleTempario
        Inherits registro

        ''' <summary>
        ''' Link row pairing a detalleTempario id with a versionEquipo id. Duplicates or missing
        ''' targets are not checked here.
        ''' </summary>
        Public Property a_int_id_detalleTempario As Integer
        Public Property a_int_id_versionEquipo As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' A call with "x" and order "y" reaches f_dtt_listar as
        ''' "cat_versionEquipo_detalleTempario", "x", "y", "", "".
        ''' </summary>
        Public Shared Function f_dttcat_versionEquipo_detalleTemparios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cat_versionEquipo_detalleTempario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
