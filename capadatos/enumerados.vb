Namespace samm_datos

    ' Enumeraciones de la capa de datos. Los valores son los ids de las filas de referencia del
    ' esquema (tipos de trazabilidad, de programación, estados...) y los de las enumeraciones de
    ' sellario que nombran lo mismo.

    ''' <summary>Estrategia de agrupación de fechas (igual que sellario.enu_estrategiaFecha).</summary>
    Public Enum enu_estrategiaFecha
        Hora = 1
        Dia = 2
        Semana = 3
        Mes = 4
        Año = 5
    End Enum

    ''' <summary>
    ''' Subtipos de catálogo (cat_subtipoCatalogo): Catalogo.f_str_tropicalizarActividades busca los
    ''' subtipos cuyo id_tipoCatalogo es Actividad, es decir el tipo de las actividades (enu_tipoCatalogo).
    ''' </summary>
    Public Enum SubTipoCatalogo
        Actividad = 3
    End Enum

    ''' <summary>Tipos de catálogo (cat_tipoCatalogo), como sellario.enu_tipoCatalogo.</summary>
    Public Enum enu_cat_tipoCatalogo
        actividad = 3
    End Enum

    ''' <summary>Tipos de documento (doc_tipoDocumento), como sellario.enu_tipoDocumento.</summary>
    Public Enum enu_doc_tipoDoc
        cotizacion = 4
        espacio_trabajo = 12
    End Enum

    ''' <summary>Tipo de documento de las facturas de contratos (doc_tipoDocumento).</summary>
    Public Enum enu_documentoTipo
        FACTURA_CONTRATOS = 13
    End Enum

    ''' <summary>Tipos de atributo de catálogo (cat_tipoAtributo).</summary>
    Public Enum enu_catalogoAtributoTipoAtributos
        equipo = 11
    End Enum

    ''' <summary>Tipos de pregunta de las listas de chequeo (cat_tipoAtributo), como sellario.enu_tipoAtributo.</summary>
    Public Enum enu_pcl_listaAtributos
        listaSimple = 4
        listaMultiple = 5
        condicional = 9
        listaFotorreferencia = 12
    End Enum

    ''' <summary>Tipos de trazabilidad (equ_tipoTrazabilidad), en la numeración de sellario.enu_tipoTraza.</summary>
    Public Enum enu_equipo_tipoTrazabilidad
        movimiento = 11
        cambioHorometro = 12
    End Enum

    ''' <summary>Tipos de trazabilidad (equ_tipoTrazabilidad), en la numeración de sellario.enu_tipoTraza.</summary>
    Public Enum enu_equ_tipoTrazabilidad
        reserva = 13
        traslado = 14
        trasladoDevolucion = 15
    End Enum

    ''' <summary>Tipo de trazabilidad del serial que sale en alquiler (equ_tipoTrazabilidad).</summary>
    Public Enum enu_tipoSerial
        equipoSalidaParaAlquiler = 16
    End Enum

    ''' <summary>Estados de una línea de alquiler (equ_detalleAlquiler.estadoAlquiler), como sellario.enu_estadosAlquiler.</summary>
    Public Enum enu_estadoDetalleAlquiler
        Alquilado = 2
        devuelto = 3
    End Enum

    ''' <summary>El estado CER de la orden de trabajo (doc_estadoTipoDocumento 2 * 10 + 4).</summary>
    Public Enum enu_estadoDocumento
        cerrado = 24
    End Enum

    ''' <summary>Tipos de documento cuyo estado CER se busca, como sellario.enu_tipoDocumento.</summary>
    Public Enum enu_estadoTipoDocumento
        ejecutado = 7
        entregado = 6
        recibido = 5
    End Enum

    ''' <summary>
    ''' Estrategias del cronograma de un contrato (cnt_contratoDetalleVisita.estrategia). 0 a 5 son
    ''' las de calendario (sellario.enu_estrategiaVisita); la automática es la 6, la que busca
    ''' Contrato.f_str_renovarCronogramaAutomatico (estrategia='6').
    ''' </summary>
    Public Enum enu_estragecos_de_cronograma
        corrimientoAutomatico = 6
    End Enum

    ''' <summary>Frecuencias de servicio, como sellario.enu_frecuenciaGeneracion.</summary>
    Public Enum enu_frecuenciaServicio
        semanal = 1
        mensual = 2
    End Enum

    ''' <summary>Tipos de programación (ort_tipoProgramacion), en la numeración de sellario.enu_tipoProgramacion.</summary>
    Public Enum enu_ort_tipoProgramacion
        reporte = 6
        mantenimiento = 7
        preventivo = 8
        Reparación = 9
        grp_Adicion = 10
    End Enum

    ''' <summary>Tipo de programación de los traslados (ort_tipoProgramacion).</summary>
    Public Enum enu_documentoTipoProgramacion
        Traslado = 11
    End Enum

    ''' <summary>Campos ocultables de la solicitud (gen_config camposSolicitud).</summary>
    Public Enum enu_campos
        zona = 1
        numeroSolicitud = 2
        fax = 3
        cargo = 4
        fecha = 5
        dir = 6
        fechaCompromiso = 7
        email = 8
        telefono = 9
        departamentoSolicitud = 10
        medio = 11
        contacto = 12
    End Enum

    ''' <summary>Campos ocultables del equipo.</summary>
    Public Enum enu_camposOcultosEquipo
        zona_id = 1
        PropietarioServicio_id = 2
        PropietarioComprador_id = 3
        telefonoContacto = 4
        nombreContacto = 5
        Garantia = 6
        GarantiaHora = 7
        Importacion = 8
        Observacion = 9
        Costo = 10
    End Enum

    ''' <summary>Campos ocultables de la orden de trabajo (gen_config camposOT).</summary>
    Public Enum enu_caracteristicaCamposOT
        ubicacion = 1
        cargo = 2
        estado = 3
        contacto = 4
        telefono = 5
        departamento = 6
        reclamante = 7
        fechaCompromiso = 8
        direccion = 9
        fechaRegistro = 10
        fax = 11
        enTaller = 12
        email = 13
    End Enum

    ''' <summary>Columnas por las que se carga un registro de doc_documento.</summary>
    Public Enum enu_doc_documento
        id = 0
    End Enum

    ''' <summary>Columnas por las que se carga un registro de doc_estadoTipoDocumento.</summary>
    Public Enum enu_doc_estadoTipoDocumento
        id = 0
    End Enum

    ''' <summary>Columnas por las que se carga un registro de doc_documento.solicitud.</summary>
    Public Enum enu_doc_solicitud
        id = 0
    End Enum

    ''' <summary>Columnas por las que se carga un registro de seg_usuario.</summary>
    Public Enum enu_seg_usuario
        id = 0
    End Enum

End Namespace

Public Class Enumerados
    ''' <summary>Tipos de documento (doc_tipoDocumento), con los valores de sellario.enu_tipoDocumento.</summary>
    Public Enum enu_tipoDocumento
        gas_gasto = 0
        solicitud = 1
        ot = 2
        requisicion = 3
        cotizacion = 4
        entrada = 5
        salida = 6
        ordenCompra = 7
        traslado = 8
        alquiler = 9
        gasto = 11
    End Enum
End Class
