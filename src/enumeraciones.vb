''' <summary>
''' Numbering starts at 0, unlike the month enumerations.
''' </summary>
Public Enum enu_camposCMM
    Serial = 0
    EquipoCodigo = 1
    Modelo = 2
    ReferenciaModelo = 3
    Marca = 4
    Familia = 5
    Version = 6
    Zona = 7
End Enum


''' <summary>
''' Values match Date.Month, e.g. a date in March has Month 3, which is Mar; enu_Fechames2 follows
''' the same numbering.
''' </summary>
Public Enum enu_Fechames
    Ene = 1
    Feb = 2
    Mar = 3
    Abr = 4
    May = 5
    Jun = 6
    Jul = 7
    Ago = 8
    Sep = 9
    Oct = 10
    Nov = 11
    Dic = 12
End Enum

Public Enum enu_Fechames2
    Enero = 1
    Febrero = 2
    Marzo = 3
    Abril = 4
    Mayo = 5
    Junio = 6
    Julio = 7
    Agosto = 8
    Septiembre = 9
    Octubre = 10
    Noviembre = 11
    Diciembre = 12
End Enum

Public Enum enu_busquedaAuditoria
    adicion = 0
    edicion = 1
    eliminacion = 2
    todos = 3

End Enum

''' <summary>
''' es un indicador para saber que campo buscar su configuracion respecto a los campos basicos por cada equipo
''' </summary>
''' <remarks></remarks>
Public Enum enu_campoTecnico
    tercero = 1
    sucursal = 2
    equipo = 3
    fecha = 4
    ot = 5
End Enum

''' <summary>
''' Enumera los campos que se pueden manipular los atributos del documento ALQ
''' </summary>
''' <remarks></remarks>
Public Enum enu_camposALQ
    Prioridad = 0
    Fecha_limite = 1
    Alquiler_codigo = 2
    fecha_compromiso = 3
    fecha_fin = 4
    tipo_facturacion = 5
    observaciones = 6
    usuarioAsignado = 7
End Enum


''' <summary>
''' Para saber la actualización del documento padre cuando se actualiza el estado del documento hijo.
''' </summary>
Public Enum enu_actualizaDocumentosPadre
    ''' <summary>
    ''' "no" is 0, so an Integer left at its default reads as no, not as noestablecido.
    ''' </summary>
    si = 1
    no = 0
    noestablecido = 2 '-- No se especificó.
End Enum
