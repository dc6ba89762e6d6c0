Imports System.Data.Common

Namespace samm_datos

    Partial Public Class equ_alquiler
        Inherits registro

        ''' <summary>
        ''' This is an auto-implemented property. Like every Date property in these classes, it
        ''' holds Date.MinValue (January 1 of year 1) until assigned, so an unset date cannot be
        ''' told apart from that value.
        ''' </summary>
        Public Property a_dat_fechaCompromiso_ff As Date
        Public Property a_dat_fechaFin_ff As Date
        ''' <summary>
        ''' Integer id properties such as this start at 0 when never assigned, and nothing in the
        ''' class checks them against another table.
        ''' </summary>
        Public Property a_int_id_subtipoDocumento As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_tercero As Integer
        ''' <summary>
        ''' String properties start as Nothing rather than "", so code reading them before
        ''' assignment must handle Nothing.
        ''' </summary>
        Public Property a_str_alquiler As String

        ''' <summary>
        ''' Single-argument overload. It forwards only the user id to the matching registro
        ''' constructor and is used when no record id is supplied.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Two-argument overload. It passes the record id first and the user id second. Both are
        ''' Integer, so swapping them at a call site still compiles and silently mixes up the two
        ''' values.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This is Shared, so no instance is needed. It forwards every argument unchanged to the
        ''' inherited f_dtt_listar and adds the literal table name. The three optional strings
        ''' default to "", so a call such as f_dttequ_alquileres(x) sends x as the filter and "" for
        ''' order, fields and eid.
        ''' </summary>
        Public Shared Function f_dttequ_alquileres(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            ' The literal "equ_alquiler" is not tied to the class name by the compiler. If the
            ' class or table is renamed, this string has to be changed by hand.
            Return f_dtt_listar("equ_alquiler", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_campana
        Inherits registro

        ''' <summary>
        ''' This overload has the same shape as in every class here: it only hands the user id to
        ''' registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Record id first, user id second, both passed straight to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Same delegation as the other listing functions, with the table name "equ_campana". Its
        ''' three optional strings likewise default to "".
        ''' </summary>
        Public Shared Function f_dttequ_campanas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_campana", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_cicloHorometro
        Inherits registro

        ''' <summary>
        ''' Boolean flags start as False until set, so an untouched record reads as having none of
        ''' the three conditions.
        ''' </summary>
        Public Property a_bol_afectarProyeccion As Boolean
        Public Property a_bol_reiniciarHorometro As Boolean
        Public Property a_bol_reparacionMayor As Boolean
        ''' <summary>
        ''' The final and initial readings are independent Double auto properties that both start at
        ''' 0.0. The class itself sets no ordering between them.
        ''' </summary>
        Public Property a_dbl_horometroFinal As Double
        Public Property a_dbl_horometroInicial As Double
        Public Property a_int_id_equipo As Integer
        ''' <summary>
        ''' Keep the capital N as written. The name is used as is and is not normalised here.
        ''' </summary>
        Public Property a_int_Nciclo As Integer
        Public Property a_str_cicloHorometro As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This lists rows of "equ_cicloHorometro" through f_dtt_listar. The filter is required,
        ''' while order, fields and eid are optional and default to "".
        ''' </summary>
        Public Shared Function f_dttequ_cicloHorometros(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_cicloHorometro", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_detalleAlquiler
        Inherits registro

        ''' <summary>
        ''' This date and the three after it are separate values, each defaulting to Date.MinValue.
        ''' Nothing here requires, for example, devolución to come after despacho.
        ''' </summary>
        Public Property a_dat_fechaDespacho_ff As Date
        Public Property a_dat_fechaDevolucion_ff As Date
        Public Property a_dat_fechaInicioFactura_fh As Date
        Public Property a_dat_fechaUltimaFactura_fh As Date
        ''' <summary>
        ''' Money-like values here are Double, so sums of them can carry binary rounding error.
        ''' </summary>
        Public Property a_dbl_ValorHoraStandBy As Double
        Public Property a_dbl_valorPeriodo As Double
        ''' <summary>
        ''' The quantity is an Integer, starting at 0; the class does not reject zero or negative
        ''' counts.
        ''' </summary>
        Public Property a_int_cantidadAlquilada As Integer
        ''' <summary>
        ''' This is a plain Integer, not an id reference, and it is 0 until assigned.
        ''' </summary>
        Public Property a_int_estadoalquiler As Integer
        Public Property a_int_id_catalogo As Integer
        ''' <summary>
        ''' This id and the ones below are independent foreign-key-style Integers, each 0 when
        ''' unset.
        ''' </summary>
        Public Property a_int_id_documento_alquiler As Integer
        Public Property a_int_id_equipo As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_tercero As Integer
        Public Property a_str_detalleAlquiler As String
        ''' <summary>
        ''' The code string is separate from a_str_detalleAlquiler, and both start as Nothing.
        ''' </summary>
        Public Property a_str_detalleAlquiler_codigo As String

        ''' <summary>
        ''' Only the user id goes to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The argument order is record id, then user id.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This queries "equ_detalleAlquiler" through f_dtt_listar, forwarding the four strings as
        ''' received.
        ''' </summary>
        Public Shared Function f_dttequ_detalleAlquileres(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_detalleAlquiler", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_detallePagoAlquiler
        Inherits registro

        ''' <summary>
        ''' The end date is declared before the start date, but both are independent and start at
        ''' Date.MinValue; no range check is made here.
        ''' </summary>
        Public Property a_dat_fechaFin_ff As Date
        Public Property a_dat_fechaInicial_ff As Date
        ''' <summary>
        ''' The horómetro reading and the valor are both Double, starting at 0.0.
        ''' </summary>
        Public Property a_dbl_horometro As Double
        Public Property a_dbl_valor As Double
        Public Property a_int_id_equipo As Integer
        ''' <summary>
        ''' These three Integer links default to 0 until set.
        ''' </summary>
        Public Property a_int_id_itemDocumento As Integer
        Public Property a_int_id_pagoAlquiler As Integer

        ''' <summary>
        ''' This constructor passes the user id to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This constructor passes the record id and the user id, in that order.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' The listing goes to f_dtt_listar with the table name "equ_detallePagoAlquiler".
        ''' </summary>
        Public Shared Function f_dttequ_detallePagoAlquileres(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_detallePagoAlquiler", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_equipo
        Inherits registro

        ''' <summary>
        ''' The five dates of this class are independent auto properties at Date.MinValue until
        ''' assigned.
        ''' </summary>
        Public Property a_dat_fechaImportacion_ff As Date
        Public Property a_dat_fechaPuestaMarcha_fh As Date
        Public Property a_dat_ultimaLectura_fh As Date
        Public Property a_dat_vencimientoGarantiaDistribuidor_ff As Date
        Public Property a_dat_vencimientoGarantiaFabrica_ff As Date
        ''' <summary>
        ''' The cost, warranty hours, current horómetro and average hours are Doubles starting at
        ''' 0.0. The class does not compute one from another.
        ''' </summary>
        Public Property a_dbl_costo As Double
        Public Property a_dbl_horasGarantia As Double
        Public Property a_dbl_horometroActual As Double
        Public Property a_dbl_promedioHoras As Double
        Public Property a_int_id_catalogo_equipo As Integer
        ''' <summary>
        ''' This is an Integer property of its own and is not filled by the constructors, which hand
        ''' the record id only to registro.
        ''' </summary>
        Public Property a_int_id_equipo As Integer
        Public Property a_int_id_estadoEquipo As Integer
        Public Property a_int_id_sistema As Integer
        Public Property a_int_id_sucursal As Integer
        ''' <summary>
        ''' a_int_id_tercero, a_int_id_tercero_comprador and a_int_id_tercero_servicio are three
        ''' separate links. Setting one does not set the others.
        ''' </summary>
        Public Property a_int_id_tercero As Integer
        Public Property a_int_id_tercero_comprador As Integer
        Public Property a_int_id_tercero_servicio As Integer
        Public Property a_int_id_versionEquipo As Integer
        Public Property a_int_id_zona As Integer
        ''' <summary>
        ''' The text, code and serial strings are all Nothing until assigned.
        ''' </summary>
        Public Property a_str_equipo As String
        Public Property a_str_equipo_codigo As String
        Public Property a_str_equipo_serial As String
        ''' <summary>
        ''' Contact name and phone are free strings with no format check in this class.
        ''' </summary>
        Public Property a_str_nombreContacto As String
        Public Property a_str_observaciones As String
        Public Property a_str_telefonoContacto As String
        Public Property a_str_ubicacion As String

        ''' <summary>
        ''' The parameterless constructor behaves exactly like New(0): it passes 0 as the user id to
        ''' registro.
        ''' </summary>
        Public Sub New()
            MyBase.New(0)
        End Sub

        ''' <summary>
        ''' User id only, forwarded to registro.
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
        ''' This lists "equ_equipo" rows, returning whatever f_dtt_listar builds from the filter,
        ''' order, fields and eid.
        ''' </summary>
        Public Shared Function f_dttequ_equipos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_equipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_equipo_itemDocumento
        Inherits registro

        ''' <summary>
        ''' This class declares no properties of its own, only the two constructors and the listing
        ''' function.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Record id and user id are forwarded to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This queries "equ_equipo_itemDocumento" with the same four-string contract as the other
        ''' listing functions.
        ''' </summary>
        Public Shared Function f_dttequ_equipo_itemDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_equipo_itemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_equipoAtributo
        Inherits registro

        ''' <summary>
        ''' The date defaults to Date.MinValue and the id links below default to 0.
        ''' </summary>
        Public Property a_dat_fecha_ff As Date
        Public Property a_int_id_atributo As Integer
        Public Property a_int_id_documento_ot As Integer
        Public Property a_int_id_equipo As Integer
        ''' <summary>
        ''' The chosen option and a_int_id_atributo are independent Integers. The class does not
        ''' check that the option belongs to that atributo.
        ''' </summary>
        Public Property a_int_id_opcionAtributo As Integer
        Public Property a_int_id_pruebaCheckList As Integer
        Public Property a_int_id_reporteTecnico As Integer
        ''' <summary>
        ''' A free text value kept next to the option id. It starts as Nothing.
        ''' </summary>
        Public Property a_str_equipoAtributo As String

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
        ''' The table literal is "equ_equipoAtributo".
        ''' </summary>
        Public Shared Function f_dttequ_equipoAtributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_equipoAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_estadoEquipo
        Inherits registro

        ''' <summary>
        ''' The user id is passed straight to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Both ids are forwarded in declaration order.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' This lists "equ_estadoEquipo" through f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttequ_estadoEquipos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_estadoEquipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_falla
        Inherits registro

        ''' <summary>
        ''' The user id is passed to registro.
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
        ''' The table literal is "equ_falla", and the optional arguments default to "".
        ''' </summary>
        Public Shared Function f_dttequ_fallas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_falla", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_opcionAtributo
        Inherits registro

        ''' <summary>
        ''' The atributo link is 0 until set.
        ''' </summary>
        Public Property a_int_id_atributo As Integer
        ''' <summary>
        ''' An Integer order value that starts at 0, so options never given an order all share 0.
        ''' </summary>
        Public Property a_int_orden As Integer
        Public Property a_str_opcionAtributo As String
        ''' <summary>
        ''' The code and the display string are separate properties, both Nothing until assigned.
        ''' </summary>
        Public Property a_str_opcionAtributo_codigo As String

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
        ''' This lists "equ_opcionAtributo" rows; any sorting comes only from the p_str_orden
        ''' argument passed through.
        ''' </summary>
        Public Shared Function f_dttequ_opcionAtributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_opcionAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_overhall
        Inherits registro

        ''' <summary>
        ''' The date is Date.MinValue and the horómetro is 0.0 until assigned.
        ''' </summary>
        Public Property a_dat_fecha_ff As Date
        Public Property a_dbl_horometro As Double
        ''' <summary>
        ''' The work-order link and the equipo link are independent Integers.
        ''' </summary>
        Public Property a_int_id_documento_ot As Integer
        Public Property a_int_id_equipo As Integer
        Public Property a_str_overhall As String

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
        ''' The function name is pluralised differently, but the table literal passed is
        ''' "equ_overhall".
        ''' </summary>
        Public Shared Function f_dttequ_overhalles(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_overhall", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_pagoAlquiler
        Inherits registro

        ''' <summary>
        ''' The expected payment date defaults to Date.MinValue and the amount due to 0.0.
        ''' </summary>
        Public Property a_dat_fechaEsperadaPago_ff As Date
        Public Property a_dbl_valorPorCobrar As Double
        ''' <summary>
        ''' The rental document link is 0 until set.
        ''' </summary>
        Public Property a_int_id_documento_alquiler As Integer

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
        ''' This queries "equ_pagoAlquiler".
        ''' </summary>
        Public Shared Function f_dttequ_pagoAlquileres(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_pagoAlquiler", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_prestamo
        Inherits registro

        ''' <summary>
        ''' The loan date and the two Integer links start at their type defaults.
        ''' </summary>
        Public Property a_dat_fechaPrestamo_ff As Date
        Public Property a_int_id_estadoPrestamo As Integer
        Public Property a_int_id_usuario_entrego As Integer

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
        ''' This lists "equ_prestamo" through f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttequ_prestamos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_prestamo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_prestamo_equipo
        Inherits registro

        ''' <summary>
        ''' This is the only property declared here, a return date that starts at Date.MinValue.
        ''' </summary>
        Public Property a_dat_fechaDevolucion_ff As Date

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
        ''' The table literal is "equ_prestamo_equipo".
        ''' </summary>
        Public Shared Function f_dttequ_prestamo_equipos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_prestamo_equipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class equ_trazabilidad
        Inherits registro

        ''' <summary>
        ''' False until set, like every Boolean here.
        ''' </summary>
        Public Property a_bol_esSoporte As Boolean
        Public Property a_dat_fecha_ff As Date
        ''' <summary>
        ''' Reading value at the traced event. It is a Double starting at 0.0.
        ''' </summary>
        Public Property a_dbl_horometro As Double
        ''' <summary>
        ''' This id and the ones through a_int_id_tipoTrazabilidad are independent Integer links.
        ''' Any that the caller does not set stay 0.
        ''' </summary>
        Public Property a_int_id_cicloHorometro As Integer
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_documento_alquiler As Integer
        Public Property a_int_id_equipo As Integer
        ''' <summary>
        ''' A second equipo link, distinct from a_int_id_equipo. Setting one leaves the other
        ''' unchanged.
        ''' </summary>
        Public Property a_int_id_equipo_padre As Integer
        Public Property a_int_id_estadoEquipo As Integer
        Public Property a_int_id_evento As Integer
        Public Property a_int_id_posicion As Integer
        Public Property a_int_id_prestamo As Integer
        Public Property a_int_id_reporteTecnico As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_tercero As Integer
        Public Property a_int_id_tipoTrazabilidad As Integer
        ''' <summary>
        ''' The text and code strings both start as Nothing.
        ''' </summary>
        Public Property a_str_trazabilidad As String
        Public Property a_str_trazabilidad_codigo As String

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
        ''' This lists "equ_trazabilidad" rows through f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttequ_trazabilidades(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("equ_trazabilidad", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' It passes GetType(equ_trazabilidad) so the shared f_str_activarXID receives this
        ''' concrete type. The id and the active value arrive as strings and are forwarded
        ''' unchanged. The transaction defaults to Nothing when the caller has none, and is
        ''' forwarded either way.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(equ_trazabilidad), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

End Namespace
