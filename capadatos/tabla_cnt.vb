Imports System.Data.Common

Namespace samm_datos

    Partial Public Class cnt_configContrato
        Inherits registro

        ''' <summary>
        ''' cnt_configContrato declares two integer keys and no other typed columns. Integer
        ''' properties start at 0, so an instance whose keys were never assigned reads 0 in each,
        ''' the same value the tipodocumento getter in doc_documento treats as unset.
        ''' </summary>
        Public Property a_int_id_contratoEquipo As Integer
        Public Property a_int_id_tercero_proveedor As Integer

        ''' <summary>
        ''' Constructor that takes only the user id and hands it to registro. No row id is supplied,
        ''' unlike the two-argument overload below, so whatever registro does with a row id is left
        ''' to that other overload.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Forwards the row id first and the user id second to registro. Both are Integer, so
        ''' swapping the arguments still compiles, and callers must keep the order themselves.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Shared, so it is called on the class and needs no instance or user id. It adds the
        ''' literal table name to its four strings and returns whatever registro's f_dtt_listar
        ''' returns. The optional order, field and eid arguments default to empty strings and are
        ''' passed through unchanged, so the meaning of an omitted argument is decided inside
        ''' f_dtt_listar. The compiler does not tie the literal to the class name, so renaming
        ''' either one means editing both.
        ''' </summary>
        Public Shared Function f_dttcnt_configContratos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_configContrato", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_contrato
        Inherits registro

        ''' <summary>
        ''' Date is a value type, so these start at Date.MinValue (midnight, 1 January of year 1),
        ''' not Nothing. Code that checks for a missing start or end date must compare against that
        ''' value. Nothing here checks that a_dat_fechaInicio_ff comes before a_dat_fechaFin_ff.
        ''' </summary>
        Public Property a_dat_fechaFin_ff As Date
        Public Property a_dat_fechaInicio_ff As Date
        ''' <summary>
        ''' Both amounts are plain stored Doubles that start at 0. No property here derives
        ''' a_dbl_totalContrato from a_dbl_presupuesto or the other way round.
        ''' </summary>
        Public Property a_dbl_presupuesto As Double
        Public Property a_dbl_totalContrato As Double
        ''' <summary>
        ''' a_int_diasCumplimiento and the id columns below are plain Integers. An unassigned id
        ''' reads 0, and no property checks that an id points to an existing row.
        ''' </summary>
        Public Property a_int_diasCumplimiento As Integer
        Public Property a_int_id_departamentoSolicitud As Integer
        Public Property a_int_id_documento_alquiler As Integer
        Public Property a_int_id_estadoTipoDocumento_inicial As Integer
        Public Property a_int_id_periodoContrato As Integer
        Public Property a_int_id_subtipoDocumento As Integer
        Public Property a_int_id_tercero As Integer
        Public Property a_int_id_tercero_servicio As Integer
        Public Property a_int_id_tipoContrato As Integer
        Public Property a_int_id_tipoServicio As Integer
        Public Property a_int_id_usuario_coordinador As Integer
        ''' <summary>
        ''' String properties start as Nothing, not as an empty string. Code that concatenates,
        ''' trims or measures a_str_condiciones, a_str_contrato, a_str_contrato_codigo or
        ''' a_str_numero before they are assigned must allow for Nothing.
        ''' </summary>
        Public Property a_str_condiciones As String
        Public Property a_str_contrato As String
        Public Property a_str_contrato_codigo As String
        Public Property a_str_numero As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Same forwarding as the other listing helpers, with the table literal "cnt_contrato". The
        ''' result is whatever DataTable f_dtt_listar builds; this method adds no filtering of its
        ''' own.
        ''' </summary>
        Public Shared Function f_dttcnt_contratos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_contrato", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_contrato_catalogo
        Inherits registro

        ''' <summary>
        ''' The only typed column is a_dbl_consumida. It starts at 0 and is just stored; nothing in
        ''' this class adds to it.
        ''' </summary>
        Public Property a_dbl_consumida As Double

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_contrato_catalogos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_contrato_catalogo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_contrato_sucursal
        Inherits registro

        ''' <summary>
        ''' Pairs a contract id with a branch id. Nothing here stops two instances from carrying the
        ''' same pair.
        ''' </summary>
        Public Property a_int_id_contrato As Integer
        Public Property a_int_id_sucursal As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_contrato_sucursales(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_contrato_sucursal", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_contrato_tipoServicio
        Inherits registro

        ''' <summary>
        ''' Declares no typed properties, so an instance holds only what registro provides. The
        ''' class adds just the constructors and the listing helper for "cnt_contrato_tipoServicio".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_contrato_tipoServicios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_contrato_tipoServicio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_contratoDetalleVisita
        Inherits registro

        ''' <summary>
        ''' a_dbl_cadaN is a Double, while a_int_frecuencia, a_int_dia, a_int_diaHabil,
        ''' a_int_aproximarA and a_int_estrategia are Integers, so only the first can carry a
        ''' fraction. For example, assigning 1.5 to a_dbl_cadaN keeps 1.5, but an Integer property
        ''' set from 1.5 under Option Strict Off rounds it to 2. No property here checks ranges.
        ''' </summary>
        Public Property a_bol_porTrabajo As Boolean
        Public Property a_dat_fecha_ff As Date
        Public Property a_dbl_cadaN As Double
        Public Property a_int_aproximarA As Integer
        Public Property a_int_dia As Integer
        Public Property a_int_diaHabil As Integer
        Public Property a_int_estrategia As Integer
        Public Property a_int_frecuencia As Integer
        ''' <summary>
        ''' Contract reference for this visit detail. It starts at 0 until assigned and is not
        ''' validated here.
        ''' </summary>
        Public Property a_int_id_contrato As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_contratoDetalleVisitas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_contratoDetalleVisita", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_contratoEquipo
        Inherits registro

        ''' <summary>
        ''' References a contract and a contract visit detail by separate ids. The class does not
        ''' check that the detail belongs to the same contract.
        ''' </summary>
        Public Property a_dat_fecha_ff As Date
        Public Property a_dbl_promedio As Double
        Public Property a_int_id_contrato As Integer
        Public Property a_int_id_contratoDetalleVisita As Integer
        Public Property a_int_id_equipo As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_contratoEquipos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_contratoEquipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Shared activation wrapper. It passes GetType(cnt_contratoEquipo) so that registro's
        ''' f_str_activarXID knows which type to act on, followed by the id and the activo flag
        ''' (both as strings), the acting user and the optional transaction. The transaction is
        ''' forwarded unchanged, so a caller already inside one can pass it along, and leaving it
        ''' Nothing is allowed. The returned string comes straight from f_str_activarXID.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(cnt_contratoEquipo), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class cnt_corrimientoVisitaFija
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only the two constructors and the listing helper for
        ''' "cnt_corrimientoVisitaFija".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_corrimientoVisitaFijas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_corrimientoVisitaFija", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_tiempoRespuesta
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only the two constructors and the listing helper for
        ''' "cnt_tiempoRespuesta".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_tiempoRespuestas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_tiempoRespuesta", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class cnt_visitaFija
        Inherits registro

        ''' <summary>
        ''' A fixed visit holds separate ids for the contract configuration, the visit detail, the
        ''' contract equipment, a tempario catalogue entry and a work-order document. None of these
        ''' ids is checked against the others here.
        ''' </summary>
        Public Property a_bol_esPorTrabajo As Boolean
        Public Property a_dat_fecha_ff As Date
        Public Property a_dbl_horometro As Double
        Public Property a_int_id_catalogo_tempario As Integer
        Public Property a_int_id_configContrato As Integer
        Public Property a_int_id_contratoDetalleVisita As Integer
        Public Property a_int_id_contratoEquipo As Integer
        Public Property a_int_id_documento_ot As Integer
        ''' <summary>
        ''' Stored as a plain string with no format check. It starts as Nothing.
        ''' </summary>
        Public Property a_str_correoRecordatorio As String
        Public Property a_str_visitaFija As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_visitaFijas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_visitaFija", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Same wrapper as in cnt_contratoEquipo, but with GetType(cnt_visitaFija). When copying it
        ''' to another class, the GetType argument must change too, or the call acts on the wrong
        ''' type.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(cnt_visitaFija), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class cnt_visitaFija_catalogo
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only the two constructors and the listing helper for
        ''' "cnt_visitaFija_catalogo".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttcnt_visitaFija_catalogos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("cnt_visitaFija_catalogo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
