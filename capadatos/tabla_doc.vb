Imports System.Data.Common

Namespace samm_datos

    Partial Public Class doc_documento
        Inherits registro

        ''' <summary>
        ''' doc_documento is the base class of seven classes in this file: alquiler, cotizacion,
        ''' entrada, ordenCompra, ot, salida and solicitud. Each of them therefore exposes every
        ''' property declared here, including the derived document type below.
        ''' </summary>
        Public Property a_dat_fecha_fh As Date
        Public Property a_dat_fechaCierre_ff As Date
        Public Property a_dat_fechaLimite_fh As Date
        Public Property a_dat_fechaSugerida_fh As Date
        ''' <summary>
        ''' Money comes in plain and Planeado pairs that are stored independently. No property
        ''' recomputes a total: setting a_dbl_subtotal to 100 and a_dbl_iva to 19 on a new instance
        ''' leaves a_dbl_total at 0 until it is assigned.
        ''' </summary>
        Public Property a_dbl_costo As Double
        Public Property a_dbl_costoPlaneado As Double
        Public Property a_dbl_descuento As Double
        Public Property a_dbl_descuentoPlaneado As Double
        Public Property a_dbl_iva As Double
        Public Property a_dbl_ivaPlaneado As Double
        Public Property a_dbl_rentabilidad As Double
        Public Property a_dbl_subtotal As Double
        Public Property a_dbl_subtotalPlaneado As Double
        Public Property a_dbl_total As Double
        Public Property a_dbl_totalPlaneado As Double
        ''' <summary>
        ''' A stored Double that starts at 0. Nothing in this class multiplies or divides the
        ''' amounts by it.
        ''' </summary>
        Public Property a_dbl_trm As Double
        Public Property a_int_documento_numero As Integer
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_estadoTipoDocumento As Integer
        Public Property a_int_id_moneda As Integer
        Public Property a_int_id_motivoestado As Integer
        Public Property a_int_id_prioridadDocumento As Integer
        ''' <summary>
        ''' The subtype id is what the a_int_id_tipodocumento getter falls back on. Changing it also
        ''' changes the type read from an instance that has no type of its own.
        ''' </summary>
        Public Property a_int_id_subtipoDocumento As Integer
        Public Property a_int_id_tercero_cliente As Integer
        Public Property a_int_id_tercero_proveedor As Integer

        ''' <summary>
        ''' Backing field for a_int_id_tipodocumento. The value 0 means "not assigned", and the
        ''' getter then derives the type from the subtype.
        ''' </summary>
        Private m_int_id_tipodocumento As Integer
        ''' <summary>
        ''' El tipo del documento. El código crea los documentos dándoles solo el subtipo, así que
        ''' mientras no tenga uno propio el tipo es el de su subtipo.
        ''' </summary>
        Public Property a_int_id_tipodocumento As Integer
            Get
                ' The lookup runs only when no type was assigned and the subtype is positive, and
                ' its result is not stored back into the field. For example, with the field at 0
                ' and subtype 5, every read asks ayudaRutinas.f_int_tipoDelSubtipo(5) again, so a
                ' later change of subtype is picked up but each read repeats the call.
                If m_int_id_tipodocumento = 0 AndAlso a_int_id_subtipoDocumento > 0 Then
                    Return ayudaRutinas.f_int_tipoDelSubtipo(a_int_id_subtipoDocumento)
                End If
                ' Reached when a type was assigned, or when the subtype is 0 or negative. With
                ' both at 0 the result is 0.
                Return m_int_id_tipodocumento
            End Get
            Set(ByVal value As Integer)
                ' Assigning 0 removes the object's own type and brings back the derivation from
                ' the subtype. Any non-zero value wins over the subtype, even one that does not
                ' match it.
                m_int_id_tipodocumento = value
            End Set
        End Property
        Public Property a_int_id_usuario_asignado As Integer
        Public Property a_str_documento As String
        Public Property a_str_documento_codigo As String
        Public Property a_str_prefijo As String

        ''' <summary>
        ''' The derived classes call this constructor through MyBase.New, so it is the path every
        ''' typed document takes to registro.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists the base table "doc_documento". Shared members are inherited, so this helper can
        ''' also be reached through the derived document classes, and it still lists the base table
        ''' there.
        ''' </summary>
        Public Shared Function f_dttdoc_documentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_alquiler
        Inherits doc_documento

        ''' <summary>
        ''' a_bol_ejecutaDevolucion also exists on doc_subtipoDocumento. The two are separate stored
        ''' values, and nothing here copies one into the other.
        ''' </summary>
        Public Property a_bol_ejecutaDevolucion As Boolean
        Public Property a_bol_mesVencido As Boolean
        ''' <summary>
        ''' This end date is declared on the rental class and is independent of the base's
        ''' a_dat_fechaCierre_ff and a_dat_fechaLimite_fh.
        ''' </summary>
        Public Property a_dat_fechaFin_ff As Date
        Public Property a_str_documento_alquiler As String
        Public Property a_str_observaciones As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Reads "doc_documento_alquiler", not the base table, while the inherited
        ''' f_dttdoc_documentos still reads "doc_documento".
        ''' </summary>
        Public Shared Function f_dttdoc_documento_alquileres(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_alquiler", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_catalogo_tempario
        Inherits registro

        ''' <summary>
        ''' A link row holding a catalogue tempario id, a document id and an item id. No check here
        ''' ties the item to the same document.
        ''' </summary>
        Public Property a_int_id_catalogo_tempario As Integer
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_itemDocumento As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_catalogo_temparios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_catalogo_tempario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Activation wrapper for the link rows above, typed with
        ''' GetType(doc_documento_catalogo_tempario).
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(doc_documento_catalogo_tempario), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class doc_documento_contacto
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_documento_contacto".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_contactos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_contacto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_cotizacion
        Inherits doc_documento

        ''' <summary>
        ''' When a_bol_esAIU is False, the AIU fields below are still stored as given. Each
        ''' percentage and its value are separate: setting a_dbl_procentajeA to 10 with a subtotal
        ''' of 200 does not make a_dbl_valorA 20 here.
        ''' </summary>
        Public Property a_bol_esAIU As Boolean
        Public Property a_dbl_procentajeA As Double
        Public Property a_dbl_procentajeI As Double
        Public Property a_dbl_procentajeU As Double
        Public Property a_dbl_valorA As Double
        Public Property a_dbl_valorI As Double
        Public Property a_dbl_valorU As Double
        Public Property a_int_id_equipo As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_usuario_asesor As Integer
        ''' <summary>
        ''' Both start at 0. Nothing in this class increments a_int_version.
        ''' </summary>
        Public Property a_int_validez As Integer
        Public Property a_int_version As Integer
        Public Property a_str_cargo As String
        Public Property a_str_condiciones As String
        Public Property a_str_contacto As String
        Public Property a_str_documento_cotizacion As String
        Public Property a_str_email As String
        Public Property a_str_encabezado As String
        Public Property a_str_notas As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists "doc_documento_cotizacion" through the same shared forwarding.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_cotizaciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_cotizacion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_cotizacion_condicion
        Inherits registro

        ''' <summary>
        ''' Each condition row points to its quotation only through this id, which reads 0 until
        ''' assigned.
        ''' </summary>
        Public Property a_int_id_documento_cotizacion As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_cotizacion_condiciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_cotizacion_condicion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_entrada
        Inherits doc_documento

        ''' <summary>
        ''' a_bol_esPorAjuste defaults to False. The sucursal, transporter and receiving-user ids
        ''' start at 0, and the string fields start as Nothing.
        ''' </summary>
        Public Property a_bol_esPorAjuste As Boolean
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_tercero_transportador As Integer
        Public Property a_int_id_usuario_recibe As Integer
        Public Property a_str_asunto As String
        Public Property a_str_direccionEntrega As String
        Public Property a_str_documento_entrada As String
        Public Property a_str_observaciones As String
        Public Property a_str_solicitante As String
        Public Property a_str_telefonoEntrega As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists "doc_documento_entrada".
        ''' </summary>
        Public Shared Function f_dttdoc_documento_entradas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_entrada", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_estadoTipoDocumento
        Inherits registro

        ''' <summary>
        ''' a_int_id_estadoTipoDocumento and a_int_id_motivoestado repeat properties found on
        ''' doc_documento. This class inherits registro, so setting them here does not change any
        ''' doc_documento instance.
        ''' </summary>
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_estadoTipoDocumento As Integer
        Public Property a_int_id_motivoestado As Integer
        ''' <summary>
        ''' Stored as given. doc_estadoTipoDocumento's a_bol_observacionesObligatorio is not checked
        ''' by this class.
        ''' </summary>
        Public Property a_str_notas As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_estadoTipoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_estadoTipoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_evaluacion
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_documento_evaluacion".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_evaluaciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_evaluacion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_ordenCompra
        Inherits doc_documento

        ''' <summary>
        ''' Adds a branch id and delivery strings to the base document. The strings start as Nothing
        ''' until assigned.
        ''' </summary>
        Public Property a_int_id_sucursal As Integer
        Public Property a_str_asunto As String
        Public Property a_str_direccionEntrega As String
        Public Property a_str_documento_ordenCompra As String
        Public Property a_str_observaciones As String
        Public Property a_str_solicitante As String
        Public Property a_str_telefonoEntrega As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_ordenCompras(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_ordenCompra", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_ot
        Inherits doc_documento

        ''' <summary>
        ''' These three flags default to False on a new work order.
        ''' </summary>
        Public Property a_bol_distribuyeCentros As Boolean
        Public Property a_bol_enTaller As Boolean
        Public Property a_bol_segunTempario As Boolean
        Public Property a_dat_fechaCompromiso_fh As Date
        Public Property a_dat_fechaGarantia_ff As Date
        Public Property a_dbl_duracionEstimada As Double
        ''' <summary>
        ''' The three shares are stored independently, and nothing checks their sum. For example,
        ''' 50, 30 and 30 are all accepted.
        ''' </summary>
        Public Property a_dbl_porcentajeCliente As Double
        Public Property a_dbl_porcentajeDistribuidor As Double
        Public Property a_dbl_porcentajeFabricante As Double
        ''' <summary>
        ''' The contract, department, equipment, branch, service type, coordinator and zone ids are
        ''' plain Integers that start at 0 and are not validated here.
        ''' </summary>
        Public Property a_int_id_contrato As Integer
        Public Property a_int_id_departamentoSolicitud As Integer
        Public Property a_int_id_equipo As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_tipoServicio As Integer
        Public Property a_int_id_usuario_coordinador As Integer
        Public Property a_int_id_zona As Integer
        Public Property a_str_cargo As String
        Public Property a_str_compromisos As String
        Public Property a_str_contacto As String
        Public Property a_str_diagnosticoInicial As String
        Public Property a_str_direccionUbicacion As String
        Public Property a_str_documento_ot As String
        Public Property a_str_email As String
        Public Property a_str_fax As String
        Public Property a_str_motivoServicio As String
        Public Property a_str_recomendaciones As String
        Public Property a_str_telefono As String
        Public Property a_str_trabajos As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists "doc_documento_ot"; the table literal and the method name are kept in step by
        ''' hand.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_otes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_ot", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_ot_centroCosto
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_documento_ot_centroCosto".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_ot_centroCostos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_ot_centroCosto", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_requisicion
        Inherits registro

        ''' <summary>
        ''' Inherits registro, not doc_documento, and so declares its own copies of the date, state,
        ''' currency, priority, subtype and party columns. It lacks the derived
        ''' a_int_id_tipodocumento and the money fields, and cannot be passed where a doc_documento
        ''' is expected.
        ''' </summary>
        Public Property a_dat_fecha_fh As Date
        Public Property a_dat_fechaCierre_ff As Date
        Public Property a_dat_fechaLimite_fh As Date
        Public Property a_dat_fechaSugerida_fh As Date
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_estadoTipoDocumento As Integer
        Public Property a_int_id_moneda As Integer
        Public Property a_int_id_prioridadDocumento As Integer
        ''' <summary>
        ''' Unlike in doc_documento, this subtype id drives no derived type property, because this
        ''' class has none.
        ''' </summary>
        Public Property a_int_id_subtipoDocumento As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_tercero_cliente As Integer
        Public Property a_int_id_tercero_proveedor As Integer
        Public Property a_str_asunto As String
        Public Property a_str_direccionEntrega As String
        Public Property a_str_documento_requisicion As String
        Public Property a_str_prefijo As String
        Public Property a_str_solicitante As String
        Public Property a_str_telefonoEntrega As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        ''' <summary>
        ''' Lists "doc_documento_requisicion" through registro's f_dtt_listar.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_requisiciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_requisicion", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_salida
        Inherits doc_documento

        ''' <summary>
        ''' Adds branch and receiving-user ids and delivery strings to the base document. Nothing
        ''' here links it to a matching doc_documento_entrada.
        ''' </summary>
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_usuario_recibe As Integer
        Public Property a_str_asunto As String
        Public Property a_str_direccionEntrega As String
        Public Property a_str_documento_salida As String
        Public Property a_str_observaciones As String
        Public Property a_str_solicitante As String
        Public Property a_str_telefonoEntrega As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_salidas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_salida", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_solicitud
        Inherits doc_documento

        ''' <summary>
        ''' Adds department, equipment, branch and zone ids plus contact strings to the base
        ''' document. The strings start as Nothing.
        ''' </summary>
        Public Property a_int_id_departamentoSolicitud As Integer
        Public Property a_int_id_equipo As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_zona As Integer
        Public Property a_str_cargo As String
        Public Property a_str_direccion As String
        Public Property a_str_documento_solicitud As String
        Public Property a_str_email As String
        Public Property a_str_fax As String
        Public Property a_str_motivoServicio As String
        Public Property a_str_solicitante As String
        Public Property a_str_telefono As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_solicitudes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_solicitud", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documento_traslado
        Inherits registro

        ''' <summary>
        ''' Inherits registro. It holds an origin and a destination warehouse id, and nothing here
        ''' stops both being the same value.
        ''' </summary>
        Public Property a_int_id_bodega_destino As Integer
        Public Property a_int_id_bodega_origen As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documento_traslados(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documento_traslado", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documentoAtributo
        Inherits registro

        ''' <summary>
        ''' Only the document id is typed here. Any further attribute columns are not declared on
        ''' this class.
        ''' </summary>
        Public Property a_int_id_documento As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documentoAtributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documentoAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_documentoComentario
        Inherits registro

        ''' <summary>
        ''' a_int_conRespuesta, a_int_finalizado and a_int_relevante are Integers, not Booleans like
        ''' a_bol_cerrada and a_bol_recordar. They can hold any integer, and callers must agree on
        ''' which values they use.
        ''' </summary>
        Public Property a_bol_cerrada As Boolean
        Public Property a_bol_recordar As Boolean
        ''' <summary>
        ''' The Original date and user are stored apart from a_dat_fechaOrden and a_int_id_usuario.
        ''' Nothing here copies one pair into the other.
        ''' </summary>
        Public Property a_dat_fechaOrden As Date
        Public Property a_dat_fechaOriginal As Date
        Public Property a_dat_fechaRecordar_fh As Date
        Public Property a_int_conRespuesta As Integer
        Public Property a_int_finalizado As Integer
        Public Property a_int_id_contacto As Integer
        Public Property a_int_id_documento As Integer
        ''' <summary>
        ''' a_int_id_documentoComentario lets a comment point to another comment row, and it reads 0
        ''' when none was set.
        ''' </summary>
        Public Property a_int_id_documentoComentario As Integer
        Public Property a_int_id_tarea As Integer
        Public Property a_int_id_usuario As Integer
        Public Property a_int_id_usuarioOriginal As Integer
        Public Property a_int_relevante As Integer
        Public Property a_str_comentario As String
        Public Property a_str_documentoComentario As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_documentoComentarios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_documentoComentario", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_estadoTipoDocumento
        Inherits registro

        ''' <summary>
        ''' All four flags default to False, so a new state neither affects inventory nor allows
        ''' editing nor requires a reason or notes until set.
        ''' </summary>
        Public Property a_bol_afectaInventario As Boolean
        Public Property a_bol_editaDocumento As Boolean
        Public Property a_bol_motivoObligatorio As Boolean
        Public Property a_bol_observacionesObligatorio As Boolean
        Public Property a_int_id_tipoDocumento As Integer
        ''' <summary>
        ''' a_int_orden is stored as given; two states may share the same value, since nothing here
        ''' enforces uniqueness.
        ''' </summary>
        Public Property a_int_orden As Integer
        Public Property a_str_descripcion As String
        Public Property a_str_estadoTipoDocumento As String
        Public Property a_str_estadoTipoDocumento_codigo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_estadoTipoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_estadoTipoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_estadoTipoDocumento_perfil
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_estadoTipoDocumento_perfil".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_estadoTipoDocumento_perfiles(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_estadoTipoDocumento_perfil", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_estadoTipoDocumento_subtipoDocumento
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_estadoTipoDocumento_subtipoDocumento".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_estadoTipoDocumento_subtipoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_estadoTipoDocumento_subtipoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_estrategiaPrioridad
        Inherits registro

        ''' <summary>
        ''' There are eight Ini/Fin pairs, one for each weekday plus one for festivo, which makes
        ''' sixteen Date properties. Each starts at Date.MinValue, and nothing checks that Ini comes
        ''' before Fin.
        ''' </summary>
        Public Property a_dat_domingoFin_hh As Date
        Public Property a_dat_domingoIni_hh As Date
        Public Property a_dat_festivoFin_hh As Date
        Public Property a_dat_festivoIni_hh As Date
        Public Property a_dat_juevesFin_hh As Date
        Public Property a_dat_juevesIni_hh As Date
        Public Property a_dat_lunesFin_hh As Date
        Public Property a_dat_lunesIni_hh As Date
        Public Property a_dat_martesFin_hh As Date
        Public Property a_dat_martesIni_hh As Date
        Public Property a_dat_miercolesFin_hh As Date
        Public Property a_dat_miercolesIni_hh As Date
        Public Property a_dat_sabadoFin_hh As Date
        Public Property a_dat_sabadoIni_hh As Date
        Public Property a_dat_viernesFin_hh As Date
        Public Property a_dat_viernesIni_hh As Date

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_estrategiaPrioridades(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_estrategiaPrioridad", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_flujoDocumento
        Inherits registro

        ''' <summary>
        ''' The state id a rule starts from. It is paired with a_int_id_subtipoDocumento_origen, and
        ''' both read 0 until assigned.
        ''' </summary>
        Public Property a_int_id_estadoTipoDocumento_origen As Integer
        ' Las demás columnas de la regla, para que copiarla (s_copiarReglasDeFlujoDocumento) la copie entera.
        Public Property a_int_id_estadoTipoDocumento_resultado As Integer
        Public Property a_int_id_subtipoDocumento_origen As Integer
        Public Property a_int_id_subTipoDocumento_destino As Integer
        ''' <summary>
        ''' The three replicar columns are Integers, not Booleans, so values other than 0 and 1 are
        ''' accepted here.
        ''' </summary>
        Public Property a_int_replicarAtributos As Integer
        Public Property a_int_replicarItems As Integer
        Public Property a_int_replicarItemsActividades As Integer
        Public Property a_str_flujoDocumento As String
        Public Property a_str_flujoDocumento_codigo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_flujoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_flujoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_itemDocumento
        Inherits registro

        ''' <summary>
        ''' a_bol_afectoInventario and a_bol_esUrgente default to False, unlike a_bol_costear below,
        ''' which starts True.
        ''' </summary>
        Public Property a_bol_afectoInventario As Boolean
        ''' <summary>Si la línea suma en los totales del documento: una línea nueva suma, como las que crea el código sin fijarlo (cabeceras de preliquidación, categorías).</summary>
        Public Property a_bol_costear As Boolean = True
        Public Property a_bol_esUrgente As Boolean
        Public Property a_dat_vencimientoGarantia_ff As Date
        ''' <summary>
        ''' Starts at 1, while every other Double here starts at 0. The initialiser runs as part of
        ''' constructing the instance, so this holds for both constructors.
        ''' </summary>
        Public Property a_dbl_cantAuxiliar As Double = 1
        Public Property a_dbl_cantidadEjecutado As Double
        Public Property a_dbl_cantidadPlaneado As Double
        Public Property a_dbl_costoEjecutado As Double
        Public Property a_dbl_costoPlaneado As Double
        Public Property a_dbl_dtoEjecutado As Double
        Public Property a_dbl_dtoPlaneado As Double
        Public Property a_dbl_horasFestivas As Double
        Public Property a_dbl_horasGarantia As Double
        Public Property a_dbl_horasNocturnas As Double
        Public Property a_dbl_horasOrdinales As Double
        Public Property a_dbl_ivaEjecutado As Double
        Public Property a_dbl_ivaPlaneado As Double
        Public Property a_dbl_porcdescuento As Double
        Public Property a_dbl_porcdto As Double
        ''' <summary>
        ''' Same three-way share as doc_documento_ot, but stored per item. No property here copies
        ''' the work order's shares down or checks their sum.
        ''' </summary>
        Public Property a_dbl_porcentajeCliente As Double
        Public Property a_dbl_porcentajeDistribuidor As Double
        Public Property a_dbl_porcentajeFabricante As Double
        Public Property a_dbl_porciva As Double
        Public Property a_dbl_subtotalEjecutado As Double
        Public Property a_dbl_subtotalPlaneado As Double
        Public Property a_dbl_totalEjecutado As Double
        Public Property a_dbl_totalPlaneado As Double
        ''' <summary>
        ''' Unit values and totals are stored apart from each other. With a_dbl_cantidadPlaneado 3
        ''' and a_dbl_valorUnitarioPlaneado 10 on a new item, a_dbl_totalPlaneado still reads 0
        ''' until assigned.
        ''' </summary>
        Public Property a_dbl_valorUnitarioEjecutado As Double
        Public Property a_dbl_valorUnitarioPlaneado As Double
        Public Property a_dbl_vrbase As Double
        Public Property a_dbl_vrenlista As Double
        Public Property a_int_id_bodega As Integer
        Public Property a_int_id_catalogo As Integer
        Public Property a_int_id_centroCosto As Integer
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_incoterm As Integer
        Public Property a_int_id_itemDocumento As Integer
        ''' <summary>
        ''' Points to a parent item. The value 0 means no parent was set, and nothing here stops an
        ''' item from naming itself.
        ''' </summary>
        Public Property a_int_id_itemDocumento_superior As Integer
        Public Property a_int_id_listaprecio As Integer
        Public Property a_str_detalle As String
        Public Property a_str_itemDocumento As String
        Public Property a_str_itemDocumento_codigo As String

        ''' <summary>
        ''' Column-name constants for this table, holding only "id" here. A Const value is compiled
        ''' into the code that uses it, so changing it requires rebuilding any assembly that reads
        ''' it.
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

        Public Shared Function f_dttdoc_itemDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_itemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Activation wrapper for item rows, typed with GetType(doc_itemDocumento). The optional
        ''' transaction is forwarded unchanged.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(doc_itemDocumento), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class doc_motivoestado
        Inherits registro

        ''' <summary>
        ''' The only typed column is the reason text, which starts as Nothing.
        ''' </summary>
        Public Property a_str_motivoestado As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_motivoestados(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_motivoestado", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_pendienteDocumento
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_pendienteDocumento".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_pendienteDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_pendienteDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_pendienteDocumento_doc_itemDocumento
        Inherits registro

        ''' <summary>
        ''' Link row between an item and a pending document. No uniqueness of the pair is enforced
        ''' here.
        ''' </summary>
        Public Property a_int_id_itemDocumento As Integer
        Public Property a_int_id_pendienteDocumento As Integer

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_pendienteDocumento_doc_itemDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_pendienteDocumento_doc_itemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_prioridadDocumento
        Inherits registro

        ''' <summary>
        ''' Links a priority to its doc_estrategiaPrioridad by id. a_int_tiempoRespuesta is a plain
        ''' Integer that starts at 0.
        ''' </summary>
        Public Property a_int_id_estrategiaPrioridad As Integer
        Public Property a_int_tiempoRespuesta As Integer
        Public Property a_str_prioridadDocumento_codigo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_prioridadDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_prioridadDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_soporteItemDocumento
        Inherits registro

        ''' <summary>
        ''' a_dbl_Costo (capital C) and the hour fields repeat names from doc_itemDocumento, but
        ''' they are stored per support row. Nothing here adds them up into the item.
        ''' </summary>
        Public Property a_dbl_Costo As Double
        Public Property a_dbl_duracionEjecutada As Double
        Public Property a_dbl_horasFestivas As Double
        Public Property a_dbl_horasNocturnas As Double
        Public Property a_dbl_horasOrdinales As Double
        Public Property a_int_id_itemDocumento As Integer
        Public Property a_int_id_usuario As Integer
        ''' <summary>
        ''' The period is kept as a string, so no date parsing or validation happens here.
        ''' </summary>
        Public Property a_str_periodo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_soporteItemDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_soporteItemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' Activation wrapper for support rows, typed with GetType(doc_soporteItemDocumento).
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activarXID(GetType(doc_soporteItemDocumento), p_str_id, p_str_activo, p_int_idUsuario, p_obj_transaccion)
        End Function
    End Class

    Partial Public Class doc_subtipoDocumento
        Inherits registro

        ''' <summary>
        ''' The four flags default to False. a_str_prefijo here and doc_documento's a_str_prefijo
        ''' are separate, and nothing copies one into the other.
        ''' </summary>
        Public Property a_bol_cargarSolicitante As Boolean
        Public Property a_bol_cerrarSol As Boolean
        Public Property a_bol_ejecutaDevolucion As Boolean
        Public Property a_bol_programarPlaneadas As Boolean
        ''' <summary>
        ''' A stored Integer starting at 0. Nothing in this class increments it when a document is
        ''' numbered.
        ''' </summary>
        Public Property a_int_consecutivo As Integer
        Public Property a_int_id_tipoDocumento As Integer
        Public Property a_str_prefijo As String
        Public Property a_str_subtipoDocumento As String
        Public Property a_str_subtipoDocumento_codigo As String

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_subtipoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_subtipoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_subtipoDocumento_atributo
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_subtipoDocumento_atributo".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_subtipoDocumento_atributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_subtipoDocumento_atributo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_tarea
        Inherits registro

        ''' <summary>
        ''' No typed properties. The class has only constructors and the listing helper for
        ''' "doc_tarea".
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_tareas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_tarea", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    Partial Public Class doc_tipoDocumento
        Inherits registro

        ''' <summary>
        ''' All three flags default to False on a new document type.
        ''' </summary>
        Public Property a_bol_esSalida As Boolean
        Public Property a_bol_puedeSerMayor As Boolean
        Public Property a_bol_puedeSerMenor As Boolean

        Public Sub New(ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_idUsuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            MyBase.New(p_int_id, p_int_idUsuario)
        End Sub

        Public Shared Function f_dttdoc_tipoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar("doc_tipoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
