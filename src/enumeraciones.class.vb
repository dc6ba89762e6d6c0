Imports Microsoft.VisualBasic
#Region "enumeraciones"


Public Enum enu_monedas
    sistema = 1
End Enum

''' <summary>
''' Tipos de catálogo para inventario y consumibles
''' </summary>
''' <remarks></remarks>
Public Enum enu_tipoCatalogo
    ''' <summary>
    ''' The same names carry different numbers in enu_subTipoCatalogo (Repuestos is 2 here and 3
    ''' there; Actividades is 3 against 5), so the two enums cannot be converted by casting.
    ''' </summary>
    Equipos = 1
    Repuestos = 2
    Actividades = 3
    Temparios = 4
    Productos = 5
    Otros = 6
    ''' <summary>Alias de Actividades.</summary>
    Actividad = Actividades
    ''' <summary>Alias de Repuestos (Documento.Recosteo.vb recostea los repuestos desde inventario).</summary>
    repuesto = Repuestos
    ''' <summary>Alias de Temparios (Documento.GuardadoItem.vb compara el tipo 4 con el tempario).</summary>
    Tempario = Temparios
    ''' <summary>Alias de Productos.</summary>
    PRODUCTO = Productos
    ''' <summary>Alias de Actividades: al cobrar un SERVICIO se le asocian soportes (cat_soporteActividad), y al costear devuelve 0 como la actividad, que se costea por programación.</summary>
    SERVICIO = Actividades
    ACTIVO_FIJO = 7
    KIT = 8
    GASTO = 9
End Enum

Public Enum enu_catalogoPredeterminado
    SAMMTF = 0
    SAMMVC = 1
End Enum

''' <summary>
''' Códigos de los subtipos de catálogo
''' </summary>
''' <remarks></remarks>
Public Enum enu_subTipoCatalogo
    Equipos = 1
    Herramientas = 2
    Repuestos = 3
    Consumibles = 4
    Actividades = 5
    Temparios = 6
    Produccion = 7
    Servicios = 8
    OtrosGastos = 9
    Campanas = 10
    Componentes = 11
    'CODIGO DE LOS SUBTIPOS DE ALQUILER EN TABLA ALQ_TARIFA
    tarifaAlquiler = 12
    ''' <summary>Alias de Actividades: la cantidad del soporte se suma de cat_soporteActividad, que cuelga de las actividades del tempario.</summary>
    soporte = Actividades
   
End Enum

''' <summary>
''' -1: Sin configuración
''' 0:No replica
''' 1:Planeado a planeado
''' 2:Planeado a ejecutado
''' 3:Ejecutado a planeado
''' 4:Ejecutado a ejecutado
''' </summary>
''' <remarks></remarks>
Public Enum enu_replicarItems
    'DESC: No está configurado en ningún subtipo de documento para replicar items
    sinConfiguracion = -1
    ''' <summary>
    ''' Zero, the default of an unset variable, means noReplica, not the unconfigured state. The
    ''' unconfigured state needs the explicit -1 above.
    ''' </summary>
    noReplica = 0
    planeadoAPlaneado = 1
    planeadoAEjecutado = 2
    ejecutadoAPlaneado = 3
    ejecutadoAEjecutado = 4
End Enum

''' <summary>
''' 0: No replicar comentarios
''' 1: (ccn) Replicar a los demás documentos del mismo e-files sólo comentarios normales de un nuevo docuemnto
''' 2: (cmn) Replicar a los demás documentos del mismo e-files sólo comentarios normales
''' 3: (ccr) Replicar a los demás documentos del mismo e-files sólo comentarios relevantes de un nuevo docuemnto
''' 4: (cmr) Replicar a los demás documentos del mismo e-files sólo comentarios relevantes
''' </summary>
''' <remarks></remarks>
Public Enum enu_replicarComentario
    cnada = 0
    ccnuevodocumento = 1
    cmnuevodocumento = 2
    ccrelevante = 3
    cmrelevante = 4
    aprobadoOrigenConRecodatoriosAprobado = 5
    origenConTodosRecordatoriosResueltosAprobado = 6
    origenSinRecordatoriosAprobado = 7
    origenSinRecordatoriosResueltosAprobado = 8

End Enum

Public Enum enu_tipoFalla
    falla = 1
    causa = 2
    efecto = 3
End Enum


''' <summary>
''' 0: No usa reportes numerados
''' 1: Si usa reportes numerados obligatorio
''' 2: Si usa reportes numerados opcional
''' </summary>
''' <remarks></remarks>
Public Enum enu_reportesNumerados
    no = 0
    siObligatorio = 1
    siNoObligatorio = 2
End Enum

Public Enum enu_estrategias
    hora = 1
    capacidad = 2
End Enum

Public Enum enu_tipoMovimientoALQ
    ''' <summary>
    ''' Zero is also the default of an unset variable of this type, so an unassigned movement reads
    ''' as reservado.
    ''' </summary>
    reservado = 0
    ''' <summary>
    ''' Defined from enu_tipoTraza.alquiler rather than a literal, so renumbering that member
    ''' silently changes this one too. Both are 6.
    ''' </summary>
    movimiento = enu_tipoTraza.alquiler ' 6
    ''' <summary>
    ''' This is a literal 7, not linked to enu_tipoTraza. It equals enu_tipoTraza.horometroEquipo,
    ''' so comparing raw numbers across the two enums can match unrelated members.
    ''' </summary>
    reservaMovimiento = 7
    ''' <summary>Alias de enu_tipoSerial.equipoSalidaParaAlquiler, que Alquiler.vb escribe en el mismo sitio.</summary>
    movimiento_ot = enu_tipoSerial.equipoSalidaParaAlquiler
End Enum

''' <summary>
''' 1: SOLICITUD DE SERVICIO
''' 2: ORDEN DE TRABAJO
''' 3: REQUISICION
''' 4: COTIZACION
''' 5: PRELIQUIDACION
''' 6: ENTRADA (INVENTARIO)
''' 7: REMISION
''' 8: ORDEN DE COMPRA
''' 9: SOLICITUD DE COTIZACION A PROVEEDOR
''' 10: COTIZACION DE PROVEEDOR
''' 11: TRASLADO ENTRE BODEGAS
''' </summary>
''' <remarks></remarks>
Public Enum enu_subTipoDocumento
    solicitudServicio = 1
    ordenTrabajo = 2
    requisicion = 3
    cotizacion = 4
    preliquidacion = 5
    entrada = 6
    remision = 7
    ordenCompra = 8
    solicitudCotizacion = 9
    cotizacionProveedor = 10
    traslado = 11
    devolucion = 12
    engineDown = 13
    entradaTaller = 14
    salidaTaller = 15
    generico = 0
    ''' <summary>Alias de salidaTaller: f_str_generarSoporte crea la salida con el estado inicial de salidaTaller.</summary>
    salidaSoporte = salidaTaller
    ''' <summary>Alias de entradaTaller: f_str_devolverSoporte crea la entrada con el estado inicial de entradaTaller.</summary>
    entradaSoporte = entradaTaller
    ''' <summary>Alias de salidaSoporte: OT.f_dtt_soportes lista las salidas de soporte de la OT.</summary>
    salidaParaReparacion = salidaSoporte
    ''' <summary>Alias de entradaSoporte: la entrada que devuelve lo que salió en salidaParaReparacion.</summary>
    entradaReparado = entradaSoporte
    ''' <summary>Alias de salidaTaller: Alquiler.f_str_crearRS, gemelo de doc_Alquiler.f_str_crearRS, usa el subtipo 15.</summary>
    salidaAlquiler = salidaTaller
End Enum

''' <summary>
''' Several members share a value: numDiasLicencia, numMaxUsuarios and modulosLicencias are all 4.
''' ToString or Enum.GetName on 4 can return any one of them, and a number gives no unique name
''' back.
''' </summary>
Public Enum enu_tamanoParametros
    nit = 12
    numDiasLicencia = 4
    numSucursales = 2
    numMaxUsuarios = 4
    numMaxEquipos = 3
    modoLicencia = 1
    numMaxMinutos = 5
    modulosLicencias = 4
    numDocumentos = 3
End Enum

Public Enum enu_modoLicencia
    usuarios = 1
    minutos = 2
End Enum

''' <summary>
''' Explicit numbers run 0 to 30 with no gaps, so a new preference takes 31 and existing numbers
''' stay as they are.
''' </summary>
Public Enum enu_preferencias
    subtipo_ot = 0
    subtipo_cotizacion = 1
    subtipo_solicitud = 2
    subtipo_requisicion = 3
    subtipo_entrada = 4
    subtipo_salida = 5
    subtipo_traslado = 6
    subtipo_ordenCompra = 7
    subtipo_alquiler = 8
    samm_focusForm = 9
    samm_registrosPorGrillaV = 10
    samm_registrosPorGrillaH = 11
    samm_vistaCalendario = 12
    samm_vistaCronograma = 13
    samm_controles_edicion = 14
    samm_reporteTecnico = 15
    samm_nuevoReporte = 16
    samm_codigoItemdocumento = 17
    numeroOts = 18
    campoTecnico = 19
    grafica = 20
    contratoOt = 21
    tipoProgramacion = 22
    vercerrados = 23
    descargarpdf = 24
    samm_urlReporteTipo = 25
    inicio = 26
    mostrar_columnasDetalle = 27
    seguimiento = 28
    mostrarBodega = 29
    consultaVisita = 30

End Enum

''' <summary>
''' 1:Volver a la OT
''' 2:Al tab tiempos
''' 3:Al tab variables
''' 4:Al tab fallas
''' 5:Al tab gastos
''' 6:A ingresar un nuevo reporte tecnico
''' </summary>
''' <remarks></remarks>
Public Enum enu_tabsReporte
    Volver_a_la_OT = 1
    Al_tab_tiempos = 2
    Al_tab_variables = 3
    Al_tab_fallas = 4
    Al_tab_gastos = 5
    Ingresar_un_nuevo_reporte_tecnico = 6
End Enum

Public Enum enu_palabrasClaveCorreo
    sitio = 0
    
End Enum

Public Enum enu_estrategiaVisita
    DiaCalendario = 0
    Primero = 1
    Segundo = 2
    Tercero = 3
    Cuarto = 4
    Ultimo = 5
End Enum

Public Enum enu_estrategiaFecha
    todo = 0
    hora = 1
    dia = 2
    semana = 3
    mes = 4
    anio = 5
End Enum



Public Enum enu_predeterminadoFecha
    hoy = 0
    semanaAnterior = 1
    inicioMes = 2
    inicioAnio = 3
End Enum

Public Enum enu_estadoEquipo
    equipoEnSoporte = 0
    equipoEnAlquiler = 1
    equipoEnPrestamo = 2
    equipoEnMontaje = 3
    sinTrazabilidad = 4
    reservado = 5
End Enum

Public Enum enu_eventoTipo
    ''' <summary>
    ''' nulo is 0, the default of an unset variable, so an event type that was never assigned reads
    ''' as nulo.
    ''' </summary>
    nulo = 0
    programado = 1
    noProgramado = 2
End Enum
Public Enum enu_incoterm
    DDP = 13
End Enum

Public Enum enu_frecuenciaGeneracion
    semanal = 1
    mensual = 2
End Enum

Public Enum enu_recordatorio
    estaHora = 1
    esteDia = 2
    estaSemana = 3
    esteMes = 4
    esteAno = 5
    otrosAnos = 6
End Enum

Public Enum enu_diaHabil
    diaCalendario = 0
    sigDia = 1
    antDia = 2
    ''' <summary>Alias de sigDia.</summary>
    Posterior = sigDia
    ''' <summary>Alias de antDia.</summary>
    Previo = antDia
End Enum

''' <summary>
''' 0: Contado
''' </summary>
''' <remarks></remarks>
Public Enum enu_formaPago
    ''' <summary>
    ''' Values are not sequential: contado is 0 and credito30Dias is 30, matching the day count in
    ''' its name rather than the next ordinal.
    ''' </summary>
    contado = 0
    credito30Dias = 30
End Enum

Public Enum enu_vistaContrato
    tipocontrato = 1
    condiciones = 2
    tiemporespuesta = 3
End Enum

''' <summary>
'0:Sin estado:nulo
'1:Activo
'2:Inactivo
'3:Bloqueado
''' </summary>
''' <remarks></remarks>
Public Enum enu_estadoTercero
    ''' <summary>
    ''' No member has 0, although the summary lists 0 as the empty state. An unset variable or a 0
    ''' cast to this type holds an unnamed value, and its ToString returns "0".
    ''' </summary>
    Activo = 1
    Inactivo = 2
    Bloqueado = 3
End Enum

''' <summary>
''' 1: Disponible
''' 2: No Disponible
''' 3: OT Asignada
''' 4: Aplazada
''' 5: Cancelada
''' 6: Reportada
''' </summary>
''' <remarks></remarks>
Public Enum enu_tipoProgramacion
    disponible = 1
    no_disponible = 2
    ot_asignada = 3
    aplazada = 4
    cancelada = 5
    reportada = 6
    ''' <summary>Alias de ot_asignada: Programacion.ProgramacionMasiva.vb crea las programaciones de técnico con tipo 3.</summary>
    ProgramacionTecnico = ot_asignada
    ''' <summary>Alias de ot_asignada: las programaciones de una OT se guardan con tipo 3.</summary>
    ProgramacionOT = ot_asignada
    ''' <summary>Alias de ot_asignada: al editar, Programacion.EdicionYGrupos.vb guarda tipo 3 y valida cruces contra programada.</summary>
    programada = ot_asignada
    ''' <summary>Alias de aplazada: la programación vieja que se mueve queda aplazada (Programacion.ProgramacionIndividual.vb, tipo 4).</summary>
    Aplazamiento = aplazada
    ''' <summary>Alias de reportada: los reportes técnicos se programan con tipo 6.</summary>
    reporte_tecnico = reportada
    ''' <summary>Alias de no_disponible: al editar se validan cruces contra reprogramada y programada, como "2,3" en Programacion.ProgramacionIndividual.vb y Programacion.EdicionMasiva.vb; f_dtt_generarGrupoProgramacion lo agrupa como los no disponibles de f_dtt_infoProgramaciones.</summary>
    reprogramada = no_disponible
    ''' <summary>Alias de disponible: el tercer tipo del tablero que f_dtt_generarGrupoProgramacion crea (bloque que solo se cruza con otros iguales).</summary>
    incapacitada = disponible
    ''' <summary>Alias de no_disponible: Programacion.ProgramacionMasiva.vb valida cruces contra ProgramacionTecnico y Planificacion, como "2,3" en Programacion.EdicionMasiva.vb.</summary>
    Planificacion = no_disponible
    ''' <summary>Alias de ot_asignada: la programación automática promedia las programaciones del técnico en las OT.</summary>
    Programado = ot_asignada
    ''' <summary>Alias de ot_asignada: f_bln_agregarProgramacionUnitaria guarda este tipo donde su gemela f_int_agregarProgramacionIndividual guarda 3.</summary>
    programadoSinTecnico = ot_asignada
    ''' <summary>Alias de no_disponible: f_bln_agregarProgramacionUnitaria valida contra noProgramado y programadoSinTecnico donde su gemela valida "2,3".</summary>
    noProgramado = no_disponible
    ot_relacionada = 18
End Enum

Public Enum enu_seccionesReporte
    infobasica = 1
    tecnicos = 2
    chequeo = 3
    tiempos = 4
    variables = 5
    gastos = 6
    fallas = 7
    recomendaciones = 8
    compromisos = 9
    sugeridos = 10
    canalServicio = 11
    firma = 12
    fotografias = 13
    nuevaProgramacion = 14
    repuestosPendientes = 15
    repuestosInstalados = 16
    horometro = 17
    codigo = 18
    comentario = 19
    previsualizacion = 20
    estadoEquipo = 21
    evaluacion = 22
    tareas = 23
    diagnostico = 24
End Enum

''' <summary>
''' Values jump above 7 (99, 999, 9999, 99999). A new kind of trace needs a number not already used
''' here.
''' </summary>
Public Enum enu_tipoTraza
    'tipo para horometro agregado en 10/2009
    noTurno = 0
    iniciaTurno = 1
    finTurno = 2
    componenteDocumento = 3
    montajeComponente = 4
    desmontajeComponente = 5
    ''' <summary>
    ''' enu_tipoMovimientoALQ.movimiento takes its value from this member, so changing 6 here
    ''' changes that member as well.
    ''' </summary>
    alquiler = 6
    horometroEquipo = 7
    evento = 99
    reporteTecnico = 999
    documento = 9999
    estadoEquipo = 99999
    soporte = 8
    salidaTaller = 9
    EventoRegistroTrabajo = 10
End Enum

''' <summary>
''' 1: ELEMENTO ALQUILADO
''' 2: OPERADOR
''' 3: SERVICIO ADICIONAL
''' 4: HORA ADICIONAL
'''  5: SERVICIOS POR PERIODO
''' 6: ELEMENTO FALTANTE
''' 7: Hora Stand By
''' 8: Hora de uso
''' 9: ELEMENTOS PRODUCIDOS
''' </summary>
''' <remarks></remarks>
Public Enum enu_tipoTarifa
    ElementoAlquilado = 1
    Operador = 2
    ServicioAdicional = 3
    HoraAdicional = 4
    ServiciosPeriodo = 5
    ElementoFaltante = 6
    HoraStanbBy = 7
    HorasUso = 8
    ElementoProducido = 9
    ''' <summary>Alias de HoraAdicional: tarifa de las horas por encima de las incluidas.</summary>
    PeriodoExtra = HoraAdicional
End Enum

''' <summary>
'''RES= RESERVADOincluir reservados
'''ALQ= ALQUILADOS(incluir este valor cuando se van a visualizar alquilados sin incluir reservados
'''DEV= DEVUELTOS
''' </summary>
''' <remarks></remarks>
Public Enum enu_estadosAlquiler
    ''' <summary>
    ''' Values start at 1, so the default 0 of an unset variable has no name here.
    ''' </summary>
    RES = 1
    ALQ = 2
    DEV = 3
    PER = 4
End Enum
'0: Ninguno
'1: Customer(Cliente)
'2: Distributor (Distribuidor)
'3: Manufacturer (Fabricante)
Public Enum enu_tipoPreliquidacion
    ninguno = 0
    cliente = 1
    distribuidor = 2
    fabricante = 3
    subITotalCliente = 4
    subITotalDistribuidor = 5
    subITotalFabricante = 6
End Enum

''' <summary>
''' 2: Servicio Preventivo
''' 3: Servicio Correctivo
''' 4: Reparación Mayor
''' 5: Retrabajo
''' 6: Garantía Interna
''' 7: Garantía de Fábrica
''' </summary>
Public Enum enu_tipoServicio
    ''' <summary>
    ''' Numbering starts at 2 and there is no member for 1. Casting 1 gives an unnamed value that
    ''' Enum.IsDefined rejects.
    ''' </summary>
    preventivo = 2
    correctivo = 3
    reparacinMayor = 4
    retrabajo = 5
    garantaInterna = 6
    garantaFbrica = 7
    ''' <summary>Alias de enu_tipoProgramacion.ProgramacionOT: Alquiler.vb lo compara con id_tipoProgramacion donde doc_Alquiler.vb usa ProgramacionOT.</summary>
    MDP = enu_tipoProgramacion.ProgramacionOT
End Enum

Public Enum enu_relacion
    principal = 0
    asociado = 1
    padre = 2
    hijo = 3

End Enum

Public Enum enu_estadoFormulario
    editar = 0
    buscar = 1
    bloqueado = 2
    duplicar = 3
End Enum

Public Enum enu_estadoArbolEditable
    agregar = 0
    editar = 1
    eliminar = 2
End Enum

''' <summary>
''' 1 Horas
''' 2 Días
''' 3 Meses
''' 4 Semanas
''' 5 Mes calendario
''' 6 Unidad
''' </summary>
''' <remarks></remarks>
Public Enum enu_periodoAlquiler
    ''' <summary>
    ''' Members are declared out of order; the numbers follow the summary (hora 1, dia 2, mes 3,
    ''' semana 4). mes is the third value, not the first.
    ''' </summary>
    mes = 3
    dia = 2
    hora = 1
    semana = 4
    mesCalendario = 5
    unidad = 6
    ''' <summary>Alias de hora.</summary>
    Horas = hora
End Enum

Public Enum enu_estadoPrestamo
    solicitado = 1
    prestado = 2
    devuelto = 3
End Enum
Public Enum enu_multiempresa
    multiempresa = 0
End Enum

Public Enum enu_sesionOK
    ok = 1
End Enum




''' <summary>
''' 1: Costo promedio
''' 2: Costo ultimo
''' 3: Costo maximo
''' </summary>
''' <remarks></remarks>
Public Enum enu_estrategiaCosto
    promedio = 1
    ultimo = 2
    maximo = 3
End Enum


''' <summary>
''' 1: Caso envío de correo de nuevo reporte técnico
''' 2: Caso envío de correo de cambio nueva programacion
''' 3: Caso envío de correo de cambio cancelación de programación
''' 4: Caso envío de correo de cambio de estado
''' 5: Caso envío de correo para firmar
''' 6: Caso envío de correo de recordar visita
''' 7: Caso envío de correo masivo
''' </summary>
''' <remarks></remarks>
Public Enum enu_casoEnvioCorreo
    reporteTecnico = 1
    nuevaProgramacion = 2
    cancelarProgramacion = 3
    cambioEstado = 4
    firmar = 5
    recordarVisita = 6
    envioMasivo = 7
    comentarioRespuesta = 8
    appSamm = 9
End Enum

Public Enum enu_claveConfiguracion
    ip = 0
    nit = 1
    nomPc = 2
    maximoUsuarios = 3
    maximoEquipos = 4
    maximoSucursales = 5
    maximoDocumentos = 6
    fechaExpiracion = 7
    fechaGeneracion = 8
    copiaValidada = 9
    modoLicencia = 10
    maximoMinutos = 11
    minutosConsumidos = 12
    consultor = 13
    modulos = 14
    licencia = 15
    superadministradores = 16
End Enum

Public Enum enu_cargo
    tecnicoTercero = 1
End Enum

Public Enum enu_medioSolicitud
    Telefono = 1
    Fax = 2
    Interna = 3
    E_mail = 4
    Web = 5
End Enum

Public Enum enu_cronogramaMantenimiento
    contrato = 0
    equipo = 1
    horometro = 2
    tercero = 3
    sucursal = 4
    zona = 5
    tempario = 6
    direccionEqu = 7
    telefonoEqu = 8
    horometroEsperado = 9
    catalogo_equipo = 10
    equipo_serial = 11
End Enum

#Region "Codigos perfiles, cargos y permisos (2008)"
Public Enum enu_perfil
    superAdministrador = 1
    administrador = 2
End Enum

Public Enum enu_tipoReemplazo
    reemplazo = 1
    supercedido = 2
End Enum

Public Enum enu_firma
    firma = 1
End Enum

''' <summary>
''' Carries the same numbers as enu_perfil (superAdministrador 1, administrador 2), so a value of
''' one compares equal by number to the matching member of the other.
''' </summary>
Public Enum enu_usuario
    superAdministrador = 1
    Administrador = 2
End Enum
Public Enum enu_tipoConsulta
    insert = 1
    selected = 2
    update = 3
    delete = 4
End Enum

Public Enum enu_tipoCobro
    fechaDevolucion = 0
    diaAnterior = 1
End Enum

Public Enum enu_tipoFactura
    mesAnticipado = 0
    mesVencido = 1
End Enum

''' <summary>
''' 1: Adelanto de fondos
''' 2: Registro de gastos
''' </summary>
''' <remarks></remarks>
Public Enum enu_tipoGasto
    adelantoFondos = 1
    registroGastos = 2
End Enum

''' <summary>
''' Shares names but not numbers with enu_tipoCampoReporte and enu_tipoAtributo. fecha is 5 here and
''' 3 in both others, and bit is 4 here and 5 in enu_tipoCampoReporte, so values do not carry over
''' between them.
''' </summary>
Public Enum enu_tipoCampo
    texto = 1
    numero = 2
    foranea = 3
    bit = 4
    fecha = 5
    atributo = 6
    ''' <summary>Alias de fecha.</summary>
    datetime = fecha
    ''' <summary>Alias de numero.</summary>
    numerico = numero
    Estado = 7
    UsuarioActivo = 8
    ListBase = 9
    textoFormato = 10
End Enum

Public Enum enu_usoSeccionAtributo
    Equipo = 1
    Documento = 2
End Enum

Public Enum enu_tipoCampoReporte
    texto = 1
    numero = 2
    fecha = 3
    lista = 4
    bit = 5
    lista_mul = 6
    fecha_fh = 7
End Enum

Public Enum enu_ordenDetalle
    alfabetoAsc = 0
    alfabetoDesc = 1
    cantidadAsc = 2
    cantidadDesc = 3
    ordenAsignado = 4
End Enum

''' <summary>
''' 0: Horometro exacto
''' 1: Horometro tempario
''' 2: Ciclo tempario
''' </summary>
''' <remarks></remarks>
Public Enum enu_modoAjuste
    horometroExacto = 0
    horometroTempario = 1
    cicloTempario = 2
End Enum

''' <summary>
''' Every key has an explicit number, running 0 to 101 without gaps. Inserting a name mid-list
''' leaves the other numbers untouched, and a new key takes the next free number, 102.
''' </summary>
Public Enum enu_config
    nivelXDefecto = 0
    decimalesPrecios = 1
    decimalesFloat = 2
    claveExigeMayusculas = 3
    claveExigeNumeros = 4
    claveExigeSimbolos = 5
    claveLongitudMinima = 6
    claveDiasExpiracion = 7
    recargoNocturno = 8
    RecargoFestivo = 9
    RecargoSabado = 10
    HoraInicioNocturno = 11
    HoraFinNocturno = 12
    ReportesNumerados = 13
    cierreEvaluacion = 14
    horaInicioProgramacion = 15
    horaFinProgramacion = 16
    diasAlarmaCotizaciones = 17
    porcentajeAdministracion = 18
    porcentajeImprevistos = 19
    porcentajeUtilidad = 20
    estrategiaCosto = 21
    manejaAlmacen = 22
    diasAlarmaContratos = 23
    cobroActividadHora = 24
    subtipoPreliquidacionCliente = 25
    subtipoPreliquidacionDistribuidor = 26
    subtipoPreliquidacionFabricante = 27
    costearValorIngreso = 28
    versionbd = 29
    sincronizacion = 30
    salariominimo = 31
    CotClientesAsociados = 32
    administrarContactosXJerarquia = 33
    validacionNit = 34
    rendirViewState = 35
    registrosDrop = 36
    correoServidor = 37
    correoRemitente = 38
    correoCertificado = 39
    correoPuerto = 40
    correoCredenciales = 41
    minutosSesion = 42
    aprobarAlCrearOT = 43
    facturaTodo = 44
    consolidaPreliquidacion = 45
    archivosEnBD = 46
    horaParteDiaEventos = 47
    verRecordarComentario = 48
    verRecordarRecomendacion = 49
    crearDocAtributoObligatorio = 50
    encabezadoPreliquidacion = 51
    formatoSOL = 52
    formatoOT = 53
    actualizarVisitas = 54
    proxy = 55
    duracionSugeridaProgramacion = 56
    devolverElementosOT = 57
    cierreOT = 58
    usarTaxonomia = 59
    usarControlTiempo = 60
    usarRecordatorio = 61
    perfilTecnicoExterno = 62
    cargoTecnicoExterno = 63
    linkDetalleVersiones = 64
    diasDisponibles = 65
    CamposEquipos = 66
    CamposSolicitud = 67
    CamposOT = 68
    CamposOC = 69
    contratoVista = 70
    usarSoporteItem = 71
    validezcotizacion = 72
    efectuaralquiler = 73
    detalleliquidacion = 74
    elementolistaprecio = 75
    bodegaPerdidos = 76
    crearusuariocon = 77
    crearcontactosuc = 78
    archivositemscotizados = 79
    tiempoejecucion = 80
    costeoGastos = 81
    equipomascontrato = 82
    reservarequalq = 83
    PermitirServicioProspecto = 84
    seccionesReporte = 85
    expresionURL = 86
    textoAvisoCookies = 87
    registrosEnCheckList = 88
    bloquearCamposOT = 89
    UsarHilosConversacion = 90
    EquiposPorTercerocomprador = 91
    MapeoMimesRegistro = 92
    sugeridoReporteDinamico = 93
    EnlazarSugeridosOTOrigen = 94
    seccionVariable = 95
    evaluacion = 96
    urlMvc = 97
    caracterBusquedaMultiple = 98
    FechaHoraServidor = 99
    claveObligatoria = 100
    calidaArchivos = 101
End Enum

Public Enum enu_restriccionCerrarOT
    flujoDocumento = 1
    sumaQuienPaga = 2
    variables = 3
    equiposDevueltos = 4
    documentosHijos = 5
    reporteTecnico = 6
    ejecucionItemsPlaneados = 7
    horometroRegistrado = 8
    equipoAfiliado = 9
    programacionesPendientes = 10
    evaluacion = 11
End Enum

Public Enum enu_estadoContrato
    estrategia = 0
    buscar = 1
    informacion = 2
End Enum

Public Enum enu_vistaCalendario
    tipoServicio = 0
    cliente = 1
    sucursal = 2
    serialEquipo = 3
    equipo = 4
    zona = 5
    estado = 6
    contacto = 7
    direccion = 8
    codigo = 9
End Enum

Public Enum enu_ordenamiento
    nombre = 1
    fecha = 2
    cargo = 3
End Enum

Public Enum enu_controlTiempo
    no = 0
    si = 1
End Enum

Public Enum enu_tipoBloque
    busqueda = 1
    tab = 2
End Enum

Public Enum enu_camposEquipos
    zona = 0
    comprador = 1
    servicio = 2
    vencimientoGarantiaFabrica = 3
    HorasGarantia = 4
    costo = 5
    fechaImportacion = 6
    contacto = 7
    telefono = 8
    observaciones = 9
    centroCosto = 10
End Enum
Public Enum enu_camposSolicitud
    Codigo = 0
    fechaSugerida = 1
    contactos = 2
    cargo = 3
    direccion = 4
    telefono = 5
    fax = 6
    email = 7
    departamento = 8
    medio = 9
    proveedor = 10
    zona = 11
    horometro = 12
    usuarioAsignado = 13
End Enum

Public Enum enu_camposOT
    Codigo = 0
    fechaSugerida = 1
    fechaCompromiso = 2
    contactos = 3
    cargo = 4
    direccion = 5
    telefono = 6
    fax = 7
    email = 8
    departamento = 9
    proveedor = 10
    zona = 11
    nReclamacion = 12
    enTaller = 13
    coordinador = 14
    diagnostico = 15
    contacto = 16
    duracion = 17
    sistema = 18
    usuarioAsignado = 19
End Enum

Public Enum enu_camposSOLN
    Codigo = 0
    Fecha = 1
    Prioridad = 2
    FLimite = 3
    FSugerida = 4
    Cliente = 5
    Sucursal = 6
    Zona = 7
    Contactos = 8
    Solicitante = 9
    Cargo = 10
    Direccion = 11
    Telefono = 12
    Fax = 13
    Email = 14
    Departamento = 15
    Medio = 16
    Proveedor = 17
End Enum

Public Enum enu_camposOC
    fechaSugerida = 0
    comprador = 1
    sucursal = 2
    observaciones = 3
    fechapago = 4
    formapago = 5
    subtotal = 6
    iva = 7
    descuento = 8
    total = 9
    codigo = 10
End Enum

Public Enum enu_opcionafiliacionALQ
    afiliar = 1
    afiliarentregar = 2
    entregar = 3
End Enum

''' <summary>
''' Reads as two yes/no flags where the first adds 1 and the second adds 2. For example, si_si = 1 +
''' 2 = 3 and no_no = 0.
''' </summary>
Public Enum enu_claveDuplicar
    no_no = 0
    si_no = 1
    no_si = 2
    si_si = 3
End Enum

#End Region

Public Enum enu_claveOrigenDato
    principal = 1
End Enum

Public Enum enu_seccionVariable
    equipo = 1
    componente = 2
End Enum


#Region "Catalogo"

Public Enum enu_tipoFuncionalidad
    tab = 1
    botonBarra = 2
    formulario = 3
    separadorMenu = 4
    boton = 5
    menu = 6
    reporte = 7
End Enum
#End Region


''' <summary>
''' Numbering differs from enu_subTipoDocumento for the same kinds of document: entrada is 5 here
''' and 6 there, and traslado is 8 against 11. A value of one cannot be cast into the other.
''' </summary>
Public Enum enu_tipoDocumento

    ''' <summary>
    ''' Declared first but worth 11. Member order has no effect; only the assigned numbers matter.
    ''' </summary>
    gasto = 11

    solicitud = 1
    ot = 2
    requisicion = 3
    cotizacion = 4
    entrada = 5
    salida = 6
    ordenCompra = 7
    traslado = 8
    alquiler = 9
    ''' <summary>
    ''' Zero is the default of an unassigned variable, so an unset document type reads as gas_gasto.
    ''' </summary>
    gas_gasto = 0
    ' Este orden de declaración hace que ToString (Mono) siga dando ot, solicitud, entrada, salida, ordenCompra y alquiler, que Documento.ItemsEntregaRecepcion.vb, Documento.CreacionEntrada.vb, Seguridad.vb y Aplicacion.vb concatenan como nombres de tabla.
    ''' <summary>Alias de ot.</summary>
    ordenTrabajo = ot
    ''' <summary>Alias de ordenCompra: lo recostea f_str_recostear con p_bol_ordenCompra.</summary>
    compra = ordenCompra
    ''' <summary>Alias de solicitud.</summary>
    SOLICITUDSERVICIO = solicitud
    ''' <summary>Alias de solicitud: se cierra con el estado CER del tipo 1.</summary>
    solicitudInventario = solicitud
    ''' <summary>Alias de entrada: Alquiler.f_str_crearRE, gemelo de doc_Alquiler.f_str_crearRE.</summary>
    OPERACION_MANTENIMIENTO = entrada
    ''' <summary>Alias de salida: Alquiler.f_str_crearRS, gemelo de doc_Alquiler.f_str_crearRS.</summary>
    OPERACION_ENTREGA = salida
    ''' <summary>Alias de alquiler: f_int_subtipoAlquiler busca los subtipos de tipo hes.</summary>
    hes = alquiler
    salidaAlquiler = 14
    entradaAlquiler = 15
    reserva = 16
    acta = 17
    contrato = 18
    DOC_CONTRATO = 19
    SolicitudCliente = 20
    devolucionCompra = 21
    ''' <summary>Alias de ot: estado CER de las OT cerradas.</summary>
    CierreOts = ot
End Enum

Public Enum enu_tipoAtributo
    texto = 1
    numero = 2
    fecha = 3
    lista = 4
    multipleSeleccion = 5
    textoLargo = 6
    archivo = 7
    soloLectura = 8
    listaCondicional = 9
    listaSinComentarios = 10
    firma = 11
End Enum

Public Enum enu_tipoContrato
    postventa = 1
    venta = 2
    garantiaExtendida = 3
    alquiler = 4

End Enum


Public Enum enu_tipoReporte
    FORMATO = 0
    REPORTE = 1
    INDICADOR = 2
    CONSULTAS = 3
End Enum

Public Enum enu_tipoRolPuntoIntegracion
    disparador = 0
    resultadoOk = 1
    resultadoFallo = 2
End Enum

Public Enum enu_permisosItemDocumento
    MostrarValoresLista = 0
    editarTempario = 1
    editarPlaneado = 2
    editarValorUnitario = 3
    editarDescuento = 4
    editarIva = 5
    borrarLinea = 6
    insertarCategoria = 7
    insertarEquipo = 8
    insertarActividad = 9
    insertarRepuesto = 10
    insertarTempario = 11
    insertarProducto = 12
    insertarOtro = 13
    editarLinea = 14
End Enum

#Region "Script Migrador"
''' <summary>
''' No explicit values, so members count from 0 in declaration order. Inserting or reordering one
''' renumbers every member after it.
''' </summary>
Public Enum enu_cmm_procedimiento
    sel_equ_CMM_general
    sel_equ_CMM_Actualizar
    sel_doc_CMM_general
End Enum
#End Region

#End Region
