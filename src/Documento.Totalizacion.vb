' Recomputes money and time totals for documents and their items, and prices scheduled activity
' work. s_subtotales works out an item's subtotal, discount, IVA and total.
' f_str_totalizarDocumento then adds up the costed, active top-level items into either the planned
' or the executed fields of the document header and saves it. Deleting an item deactivates its
' supporting records and its child items recursively, then re-totalizes the planned figures.
' Activity costing multiplies the user's hourly rate by the duration and adds festive, night and
' Saturday surcharges read from general parameters. Most methods return concatenated result texts,
' and the next step runs only while that text is still empty.
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports System.Transactions
Imports capadatos
Imports ClosedXML.Excel
Imports System.Security.AccessControl
Imports System.Web.Script.Serialization

Partial Public Class Documento


    ''' <summary>
    ''' Adjusts the consumed quantity of the contract-catalog line that links the item's document
    ''' contract to the item's catalog. More than one matching line returns an error text, and no
    ''' match returns empty without any update. With exactly one match, a new item (id 0) adds its
    ''' whole executed quantity. An existing item adds only the change against its stored record:
    ''' stored executed 3, now 5, gives consumida += 2.
    ''' </summary>
    Private Shared Function str_entregarEnContrato(ByVal p_obj_item As samm_datos.doc_itemDocumento, ByVal p_int_idUsuario As Integer) As String

        ' The query brings every catalog line of the contract(s) tied to the document through
        ' [doc_documento.ot]; narrowing to the item's catalog happens afterwards on the DataView.
        Dim l_dtv_contratos As New DataView(samm_datos.cnt_contrato_catalogo.f_dttcnt_contrato_catalogos("id_contrato in(select id_contrato from [doc_documento.ot] where id=" & p_obj_item.a_int_id_documento & ")", , "id,id_catalogo", "01"))
        l_dtv_contratos.RowFilter = "id_catalogo=" & p_obj_item.a_int_id_catalogo
        If l_dtv_contratos.Count > 1 Then
            Return "errorDE Logica (datos duplicados en contrato_catalogo)"
        ElseIf l_dtv_contratos.Count = 1 Then
            Dim objContratosCatalogo As New samm_datos.cnt_contrato_catalogo(l_dtv_contratos(0)("id"), p_int_idUsuario)
            'Si es nuevo, le sumo la cantidad y si no, le sumo la diferencia contra el item original
            If p_obj_item.a_int_id = 0 Then
                objContratosCatalogo.a_dbl_consumida += p_obj_item.a_dbl_cantidadEjecutado
            Else
                ' Reloading by id reads the values still in the database, so editing an item twice
                ' never counts its quantity twice.
                Dim objItemOriginal As New samm_datos.doc_itemDocumento(p_obj_item.a_int_id, 0)
                objContratosCatalogo.a_dbl_consumida += p_obj_item.a_dbl_cantidadEjecutado - objItemOriginal.a_dbl_cantidadEjecutado
            End If
            ' The update's result text is the function's result.
            Return objContratosCatalogo.f_strActualizar()

        End If
        Return ""
    End Function

    ''' <summary>
    ''' Rejects saving an item whose catalog type does not affect inventory, returning
    ''' "elementoNoAfectaInventario" for traslado and requisicion documents; otherwise it returns
    ''' empty.
    ''' </summary>
    Private Shared Function f_str_excepcionGuardarItemDocumento(ByVal t_catalogo As samm_datos.cat_catalogo, ByVal p_obj_item As samm_datos.doc_itemDocumento, ByVal p_int_idTipoDocumento As enu_tipoDocumento, ByVal p_int_idUsuario As Integer) As String
        'exepciones para documentos de traslado
        Dim objTipoCatalogo As New samm_datos.cat_tipoCatalogo(t_catalogo.a_int_id_tipoCatalogo, 0)
        If p_int_idTipoDocumento = enu_tipoDocumento.traslado Then
            If p_obj_item.a_int_id_bodega = 0 Then
                ' The item is a reference passed in, so the caller's item gets the traslado's
                ' origin bodega. This is assigned before the inventory check, so it stays set even
                ' when the item is then rejected.
                p_obj_item.a_int_id_bodega = New samm_datos.doc_documento_traslado(p_obj_item.a_int_id_documento, 0).a_int_id_bodega_origen
            End If
            If Not objTipoCatalogo.a_bol_afectaInventario Then Return "elementoNoAfectaInventario"
        End If
        'exepciones para documentos de requisicion
        If p_int_idTipoDocumento = enu_tipoDocumento.requisicion And Not objTipoCatalogo.a_bol_afectaInventario Then Return "elementoNoAfectaInventario"
        Return ""
    End Function

    'La cantidad eejcutada / cantidad planificada del item actual - su diferencia  con el item original que hay en bdd
    Public Shared Function f_dbl_nuevacantidad(ByVal p_obj_itemdocumento As samm_datos.doc_itemDocumento, ByVal p_bol_planeado As Boolean) As Double
        Dim objitemAnterior As New samm_datos.doc_itemDocumento(p_obj_itemdocumento.a_int_id, 0)
        ' Example: planned 10 now, 4 stored, returns 6; executed works the same way with the
        ' executed quantities.
        If p_bol_planeado Then
            Return p_obj_itemdocumento.a_dbl_cantidadPlaneado - objitemAnterior.a_dbl_cantidadPlaneado
        Else
            Return p_obj_itemdocumento.a_dbl_cantidadEjecutado - objitemAnterior.a_dbl_cantidadEjecutado
        End If
    End Function

    ''' <summary>
    ''' Sums only active items whose id_itemdocumento_superior is 0, so child items never enter the
    ''' header totals. Rows whose costear flag is false are skipped. The sums overwrite either the
    ''' planned or the executed header fields, and the result of f_strActualizar is returned.
    ''' </summary>
    Public Shared Function f_str_totalizarDocumento(ByVal p_idDocumento As Integer, ByVal p_bln_planeado As Boolean, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        f_str_totalizarDocumento = ""

        'variables de documentos
        Dim l_obj_documento As New samm_datos.doc_documento(p_idDocumento, p_int_idUsuario)
        Dim l_dbl_total As Double = 0
        Dim l_dbl_subtotal As Double = 0
        Dim l_dbl_descuento As Double = 0
        Dim l_dbl_costo As Double = 0
        Dim l_dbl_iva As Double = 0

        Dim l_str_campos As String
        ' Aliasing the planned or executed columns to common names lets the loop below read the
        ' same column names in both modes.
        If p_bln_planeado Then
            l_str_campos = "totalplaneado as total,"
            l_str_campos &= "subtotalplaneado as subtotal,"
            l_str_campos &= "dtoplaneado as descuento,"
            l_str_campos &= "costoplaneado as costo,"
            l_str_campos &= "ivaplaneado as iva,"
            l_str_campos &= "costear"
        Else
            l_str_campos = "totalejecutado as total,"
            l_str_campos &= "subtotalejecutado as subtotal,"
            l_str_campos &= "dtoejecutado as descuento,"
            l_str_campos &= "costoejecutado as costo,"
            l_str_campos &= "ivaejecutado as iva,"
            l_str_campos &= "costear"
        End If

        Dim l_dtt_itemsdocumentos As DataTable = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos(" active=1 " _
                                                   & "and  id_itemdocumento_superior=0 " _
                                                   & "and id_documento=" & p_idDocumento _
                                                   , , l_str_campos, p_str_eid)

        For Each l_dtr_fila As DataRow In l_dtt_itemsdocumentos.Rows
            ' Example: costed items with totals 100 and 50 plus a non-costed item of 30 give a
            ' header total of 150; the other four amounts add up the same way.
            If l_dtr_fila("costear") Then
                l_dbl_total += l_dtr_fila("total")
                l_dbl_subtotal += l_dtr_fila("subtotal")
                l_dbl_descuento += l_dtr_fila("descuento")
                l_dbl_costo += l_dtr_fila("costo")
                l_dbl_iva += l_dtr_fila("iva")
            End If
        Next

        ' Only the chosen set of header fields is replaced; the other set keeps the values loaded
        ' with the document.
        If p_bln_planeado Then
            l_obj_documento.a_dbl_totalPlaneado = l_dbl_total
            l_obj_documento.a_dbl_subtotalPlaneado = l_dbl_subtotal
            l_obj_documento.a_dbl_descuentoPlaneado = l_dbl_descuento
            l_obj_documento.a_dbl_costoPlaneado = l_dbl_costo
            l_obj_documento.a_dbl_ivaPlaneado = l_dbl_iva
        Else
            l_obj_documento.a_dbl_total = l_dbl_total
            l_obj_documento.a_dbl_subtotal = l_dbl_subtotal
            l_obj_documento.a_dbl_descuento = l_dbl_descuento
            l_obj_documento.a_dbl_costo = l_dbl_costo
            l_obj_documento.a_dbl_iva = l_dbl_iva
        End If
        f_str_totalizarDocumento &= l_obj_documento.f_strActualizar

        Return f_str_totalizarDocumento
    End Function

    ''' <summary>
    ''' Only ot documents are processed; any other type returns empty without writing anything. The
    ''' estimate is each linked tempario's duration times its item's planned quantity, plus, for
    ''' activity items not belonging to a tempario, planned quantity times the activity's duration.
    ''' The sum is saved on a separately loaded doc_documento_ot record.
    ''' </summary>
    Private Shared Function f_str_calcularDuracionEstimadaXDocumento(ByRef p_obj_documento As samm_datos.doc_documento, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
        Dim l_str_detalleErrores As String = ""

        Dim l_obj_itemDocumento As samm_datos.doc_itemDocumento = Nothing
        Dim l_obj_actividad As samm_datos.cat_catalogo_actividad = Nothing
        Dim l_obj_tempario As samm_datos.cat_catalogo_tempario = Nothing

        'Si es ordén de trabajo
        If p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.ot Then
            Dim l_dbl_duracionEstimada As Double = 0

            Dim l_bol_cobroActividadHora As Boolean = (Aplicacion.f_str_parametroGeneral(enu_config.cobroActividadHora.ToString, "ots", p_str_eid) = CStr(1))

            ' Activity items are picked through their catalog subtype, whose tipocatalogo must be
            ' Actividad; planned quantity is read as cantidad.
            Dim l_dtt_itemDocumento As DataTable = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("cat_catalogo_id_subtipoCatalogo in (select id from cat_subtipoCatalogo where id_tipocatalogo=" & enu_tipoCatalogo.Actividad & ") and id_documento=" & p_obj_documento.a_int_id & " and active=1", , "id,id_itemDocumento_superior as id_sup,id_catalogo,cantidadPlaneado as cantidad", p_str_eid)
            Dim l_dtt_itemDocumento_tempario As DataTable = samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & p_obj_documento.a_int_id & " and active=1", "[id_catalogo.tempario]", "id,id_itemdocumento,[id_catalogo.tempario] as id_tempario", p_str_eid)

            For Each l_dtr_fila As DataRow In l_dtt_itemDocumento_tempario.Rows
                l_obj_tempario = New samm_datos.cat_catalogo_tempario(l_dtr_fila("id_tempario"), p_int_idUsuario)
                l_obj_itemDocumento = New samm_datos.doc_itemDocumento(l_dtr_fila("id_itemdocumento"), p_int_idUsuario)
                ' Example: a tempario lasting 1.5 on an item planned at 2 adds 3.
                l_dbl_duracionEstimada += l_obj_tempario.a_dbl_duracionEstimada * l_obj_itemDocumento.a_dbl_cantidadPlaneado
            Next

            For Each l_dtr_fila As DataRow In l_dtt_itemDocumento.Rows
                l_obj_itemDocumento = New samm_datos.doc_itemDocumento(l_dtr_fila("id"), p_int_idUsuario) 'Como no guardo el itemDocumento, hay que buscarlo cada ves
                ' Activities for which f_bol_perteneceATempario is true are left out; their time
                ' is taken from the tempario loop above instead.
                If Not f_bol_perteneceATempario(l_obj_itemDocumento, p_str_eid) Then
                    l_obj_actividad = New samm_datos.cat_catalogo_actividad(l_dtr_fila("id_catalogo"), p_int_idUsuario)
                    l_dbl_duracionEstimada += l_obj_itemDocumento.a_dbl_cantidadPlaneado * l_obj_actividad.a_dbl_duracionEstimada
                End If
            Next

            ' Only duracionEstimada changes on this record; the passed document object itself is
            ' not modified.
            Dim l_obj_ot As New samm_datos.doc_documento_ot(p_obj_documento.a_int_id(), p_int_idUsuario)
            l_obj_ot.a_dbl_duracionEstimada = l_dbl_duracionEstimada

            l_str_detalleErrores = l_obj_ot.f_strActualizar
        End If

        Return l_str_detalleErrores
    End Function

    ''' <summary>
    ''' '''''al actualizar un subtotal en un itemc de documento se actualiza el total el nuevo total
    ''' </summary>
    ''' <param name="p_obj_itemdocumento"></param>
    ''' <remarks></remarks>
    Private Shared Sub s_subtotales(ByRef p_obj_itemdocumento As samm_datos.doc_itemDocumento, ByVal p_int_idTipoDocumento As Integer, ByVal p_int_idUsuario As Integer)
        ' The config eid is "01" when gen_config is a multiempresa table, and the item's own eid
        ' otherwise.
        Dim l_str_eid As String = IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), "01", p_obj_itemdocumento.f_str_getEid)

        'clacular AIU en las cotizaciones
        Dim l_bol_esAIU As Boolean = False
        Dim l_obj_documento_cotizacion As samm_datos.doc_documento_cotizacion = Nothing
        If p_int_idTipoDocumento = enu_tipoDocumento.cotizacion Then
            l_obj_documento_cotizacion = New samm_datos.doc_documento_cotizacion(p_obj_itemdocumento.a_int_id_documento, 0)
            l_bol_esAIU = l_obj_documento_cotizacion.a_bol_esAIU
        End If

        With p_obj_itemdocumento
            ' Items without a catalog keep all their amounts untouched.
            If .a_int_id_catalogo > 0 Then
                .a_dbl_subtotalEjecutado = .a_dbl_cantidadEjecutado * .a_dbl_valorUnitarioEjecutado
                ' Only the planned subtotal is also scaled by cantAuxiliar. Example: quantity 2,
                ' unit value 50, auxiliary 3 gives planned 300, while executed with quantity 2 and
                ' unit 50 gives 100.
                .a_dbl_subtotalPlaneado = .a_dbl_cantidadPlaneado * .a_dbl_valorUnitarioPlaneado * .a_dbl_cantAuxiliar

                Dim l_obj_catalogo As New samm_datos.cat_catalogo(.a_int_id_catalogo, p_int_idUsuario)
                If l_obj_catalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.Actividad Then
                    Dim l_obj_tipoDocumento As New samm_datos.doc_tipoDocumento(p_int_idTipoDocumento, p_int_idUsuario)

                    ' For Actividad catalogs on document types marked esSalida, parameter
                    ' cobroActividadHora set to "0" makes the subtotal equal the unit value
                    ' whatever the quantity. Any other value keeps quantity times unit value.
                    If l_obj_tipoDocumento.a_bol_esSalida Then
                        'En las validaciones de OT si f se configura el parametro generas deve cobrar el valor unitario como  un valor fijo en este caso se toma el valor en el panel de cantidades
                        If Aplicacion.f_str_parametroGeneral(enu_config.cobroActividadHora.ToString, "ots", l_str_eid) = "0" Then
                            .a_dbl_subtotalEjecutado = .a_dbl_valorUnitarioEjecutado
                            .a_dbl_subtotalPlaneado = .a_dbl_valorUnitarioPlaneado
                        End If
                    End If
                End If

                ' Order matters: discount comes from the gross subtotal, the subtotal is reduced,
                ' and IVA is taken on the reduced amount. Example: subtotal 100, porcdto 10,
                ' porciva 19 gives discount 10, net 90, IVA 17.1 and total 107.1.
                .a_dbl_dtoEjecutado = .a_dbl_subtotalEjecutado * .a_dbl_porcdto / 100
                .a_dbl_dtoPlaneado = .a_dbl_subtotalPlaneado * .a_dbl_porcdto / 100
                .a_dbl_subtotalEjecutado -= .a_dbl_dtoEjecutado
                .a_dbl_subtotalPlaneado -= .a_dbl_dtoPlaneado
                .a_dbl_ivaEjecutado = .a_dbl_subtotalEjecutado * .a_dbl_porciva / 100
                .a_dbl_ivaPlaneado = .a_dbl_subtotalPlaneado * .a_dbl_porciva / 100

                If Not l_bol_esAIU Then
                    .a_dbl_totalEjecutado = .a_dbl_subtotalEjecutado + .a_dbl_ivaEjecutado
                    .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado + .a_dbl_ivaPlaneado
                Else
                    ' For AIU quotations the item's own IVA is not added. Instead the net subtotal
                    ' is increased by the four values of the first row from f_dtt_valoresAIU,
                    ' added directly as amounts. If that table has no rows, both totals keep
                    ' whatever values the item already had.
                    Dim l_dtt_valores_aiu As DataTable = samm_datos.doc_documento_cotizacion.f_dtt_valoresAIU(l_obj_documento_cotizacion.a_int_id)
                    If l_dtt_valores_aiu.Rows.Count > 0 Then
                        .a_dbl_totalEjecutado = .a_dbl_subtotalEjecutado + l_dtt_valores_aiu.Rows(0)("porcentajeAdministracionEjecutado") + l_dtt_valores_aiu.Rows(0)("porcentajeImprevistosEjecutado") + l_dtt_valores_aiu.Rows(0)("porcentajeUtilidadEjecutado") + l_dtt_valores_aiu.Rows(0)("ivaEjecutado")
                        .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado + l_dtt_valores_aiu.Rows(0)("porcentajeAdministracionPlaneado") + l_dtt_valores_aiu.Rows(0)("porcentajeImprevistosPlaneado") + l_dtt_valores_aiu.Rows(0)("porcentajeUtilidadPlaneado") + l_dtt_valores_aiu.Rows(0)("ivaPlaneado")
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Cost equals hourly rate times duration, plus festive hours times rate times the festive
    ''' percentage, plus the same for night and Saturday hours. Percentages come from general
    ''' parameters under the config eid, divided by 100, and are read only when the matching hours
    ''' are positive. A result of 0 means the activity is not costed.
    ''' </summary>
    Public Shared Function f_dbl_costearActividad(ByVal p_obj_programacion As samm_datos.ort_programacion, ByVal p_bol_todosTecnicos As Boolean) As Double

        Dim l_str_eid As String = p_obj_programacion.f_str_getEid
        Dim l_str_eidCab As String = IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), "01", l_str_eid)

        Dim l_obj_usuarioActividad As New samm_datos.seg_usuario(p_obj_programacion.a_int_id_usuario, 0)

        Dim l_dbl_horasFestivas As Double = Aplicacion.f_dbl_horasFestivas(p_obj_programacion.a_dbl_duracion, p_obj_programacion.a_dat_desde_fh, l_str_eid)
        Dim l_dbl_horasNocturnas As Double = Aplicacion.f_dbl_horasNocturnas(p_obj_programacion.a_dbl_duracion, p_obj_programacion.a_dat_desde_fh, l_str_eid)
        Dim sabado As Double = Aplicacion.f_dbl_horasSabado(p_obj_programacion.a_dbl_duracion, p_obj_programacion.a_dat_desde_fh)


        Dim l_dbl_valorFestivo As Double = 0
        Dim l_dbl_valorNocturno As Double = 0
        Dim l_dbl_valorSabado As Double = 0

        Dim l_dbl_costoHora As Double = 0
        Dim l_dbl_porcentajeFestivo As Double = 0
        Dim l_dbl_porcentajeNocturno As Double = 0

        Dim l_dbl_valorSabadoBruto As Double = 0
        Dim l_dbl_porcentajeSabado As Double = 0
        ''obtener porcentaje festivo
        If l_dbl_horasFestivas > 0 Then l_dbl_porcentajeFestivo = CDbl(Aplicacion.f_str_parametroGeneral(enu_config.RecargoFestivo.ToString, "ots", l_str_eidCab)) / 100
        If l_dbl_horasNocturnas > 0 Then
            ''obtener el porcentaje nocturno
            l_dbl_porcentajeNocturno = CDbl(Aplicacion.f_str_parametroGeneral(enu_config.recargoNocturno.ToString, "ots", l_str_eidCab)) / 100
            ''quitar las horas que ya se pagaron festivas
            l_dbl_horasNocturnas -= Aplicacion.f_dbl_horasFestivas(l_dbl_horasNocturnas, CDate(Format(p_obj_programacion.a_dat_desde_fh, "dd/MM/yyyy") & " " & Aplicacion.f_str_parametroGeneral(enu_config.HoraInicioNocturno.ToString, "ots", l_str_eidCab)), l_str_eid)
        End If
        If sabado > 0 Then
            ''obtener el porcentaje sabado 
            l_dbl_porcentajeSabado = CDbl(Aplicacion.f_str_parametroGeneral(enu_config.RecargoSabado.ToString, "ots", l_str_eidCab)) / 100
            ' Saturday hours are counted from f_dat_inicioSabado. Festive hours within that span
            ' are removed first; if any remain, the night hours over the same span are added to
            ' them.
            sabado -= Aplicacion.f_dbl_horasFestivas(sabado, f_dat_inicioSabado(p_obj_programacion.a_dat_desde_fh), l_str_eid)

            If sabado > 0 Then sabado += Aplicacion.f_dbl_horasNocturnas(sabado, f_dat_inicioSabado(p_obj_programacion.a_dat_desde_fh), l_str_eid)
        End If

        Dim l_dbl_valorHoraTemporal As Double = 0
        ' With p_bol_todosTecnicos set, any programming row on the same reporteTecnico and
        ' activity switches the rate to f_dbl_valorActividadTodosLosTecnicos. Otherwise, and
        ' always when the flag is false, the user's own costoHora is used.
        If p_bol_todosTecnicos Then
            'Verificar si existen varios tecnicos con el mismo catalogo actividad
            Dim l_dtt_programacionesTecnicos As DataTable = samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & p_obj_programacion.a_int_id_reporteTecnico & " and [id_catalogo.actividad]=" & p_obj_programacion.a_int_id_catalogo_actividad, , "id,id_usuario,seg_usuario_costoHora", l_str_eid)
            If l_dtt_programacionesTecnicos.Rows.Count > 0 Then
                l_dbl_valorHoraTemporal = f_dbl_valorActividadTodosLosTecnicos(p_obj_programacion, l_str_eid)
            Else 'Si no existe otro tecnico con esta actividad
                Dim l_obj_usuarioOt As New samm_datos.seg_usuario(p_obj_programacion.a_int_id_usuario, 0)
                l_dbl_valorHoraTemporal = l_obj_usuarioOt.a_dbl_costoHora
            End If
        Else
            Dim l_obj_usuarioOt As New samm_datos.seg_usuario(p_obj_programacion.a_int_id_usuario, 0)
            l_dbl_valorHoraTemporal = l_obj_usuarioOt.a_dbl_costoHora
        End If

        ' Example: rate 20, duration 8, and 2 festive hours at 75% give 160 + 30 = 190.
        l_dbl_costoHora = l_dbl_valorHoraTemporal * p_obj_programacion.a_dbl_duracion
        If l_dbl_horasFestivas > 0 Then l_dbl_valorFestivo = l_dbl_horasFestivas * l_dbl_valorHoraTemporal * l_dbl_porcentajeFestivo
        If l_dbl_horasNocturnas > 0 Then l_dbl_valorNocturno = l_dbl_horasNocturnas * l_dbl_valorHoraTemporal * l_dbl_porcentajeNocturno
        If sabado > 0 Then l_dbl_valorSabado = sabado * l_dbl_valorHoraTemporal * l_dbl_porcentajeSabado

        'El resultado 0 quiere decir q no ha sido costeado
        f_dbl_costearActividad = l_dbl_costoHora + l_dbl_valorFestivo + l_dbl_valorNocturno + l_dbl_valorSabado
    End Function

    ''' <summary>
    ''' The single-argument overload always prices with all technicians considered.
    ''' </summary>
    Public Shared Function f_dbl_costearActividad(ByVal p_obj_programacion As samm_datos.ort_programacion) As Double
        Return f_dbl_costearActividad(p_obj_programacion, True)
    End Function

    ''' <summary>
    ''' A Saturday start is returned with its time of day. Any other day returns the following
    ''' midnight, which is Saturday only when the start is a Friday: Friday 14:00 gives Saturday
    ''' 00:00.
    ''' </summary>
    Private Shared Function f_dat_inicioSabado(ByVal p_dat_fechaInicial As Date) As Date
        If p_dat_fechaInicial.DayOfWeek = DayOfWeek.Saturday Then Return p_dat_fechaInicial Else Return Miscelanea.f_dat_fechaSinHora(p_dat_fechaInicial).AddDays(1)
    End Function

    ''' <summary>
    ''' Links a tempario catalog to a document item. An existing row matching catalog, document and
    ''' item is reactivated; otherwise a new row is inserted with the given uid and eid. The
    ''' returned text comes from whichever call ran.
    ''' </summary>
    Public Shared Function f_str_actualizarCatalogoTempario_Documento(ByVal p_int_id_documento As Integer, ByVal p_int_idCatalogo As Integer, ByVal p_int_idItem As Integer, ByVal p_uid As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As String
        f_str_actualizarCatalogoTempario_Documento = ""
        Dim l_dtt_catalogoTempario As DataTable = samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("[id_catalogo.tempario]=" & p_int_idCatalogo & " and id_documento=" & p_int_id_documento & " and id_itemDocumento=" & p_int_idItem, , "id", p_eid)

        Dim l_obj_documento_catalogo_tempario As samm_datos.doc_documento_catalogo_tempario = Nothing
        If l_dtt_catalogoTempario.Rows.Count > 0 Then
            l_obj_documento_catalogo_tempario = New samm_datos.doc_documento_catalogo_tempario(l_dtt_catalogoTempario.Rows(0)("id"), p_int_idUsuario)
            l_obj_documento_catalogo_tempario.a_bol_active = True

            f_str_actualizarCatalogoTempario_Documento = l_obj_documento_catalogo_tempario.f_strActivar
        Else
            l_obj_documento_catalogo_tempario = New samm_datos.doc_documento_catalogo_tempario(p_int_idUsuario)

            l_obj_documento_catalogo_tempario.a_int_id_catalogo_tempario = p_int_idCatalogo
            l_obj_documento_catalogo_tempario.a_int_id_documento = p_int_id_documento
            l_obj_documento_catalogo_tempario.a_int_id_itemDocumento = p_int_idItem

            f_str_actualizarCatalogoTempario_Documento = l_obj_documento_catalogo_tempario.f_strInsertar(p_uid, p_eid)
        End If
    End Function

    'Eliminar un item de una OC
    Public Shared Function f_str_eliminarItemDocumento(ByVal p_obj_item As samm_datos.doc_itemDocumento, ByVal p_int_idUsuario As Integer) As String


        ' Only items with no executed quantity can be removed, and id 0 is refused. For an
        ' Actividad catalog its supports are deactivated first. Children are then removed, and the
        ' item is deactivated only while no error text has built up. A successful removal then
        ' re-totalizes the document's planned amounts.
        Dim l_str_detalleErrores As String = ""
        Dim l_eid As String
        Dim l_int_id_documento As Integer

        l_int_id_documento = p_obj_item.a_int_id_documento
        l_eid = p_obj_item.f_str_getEid

        If p_obj_item.a_int_id = 0 Then
            l_str_detalleErrores = "no se puede eliminar el item 0"
        ElseIf p_obj_item.a_dbl_cantidadEjecutado = 0 Then
            Dim objcatalogo As New samm_datos.cat_catalogo(p_obj_item.a_int_id_catalogo, p_int_idUsuario)

            If objcatalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.Tempario Then
                ''Verificar en itemDocumentoTempario
                Dim l_dtt_catalogoTempario As DataTable = samm_datos.doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("[id_catalogo.tempario]=" & p_obj_item.a_int_id_catalogo & " and id_documento=" & p_obj_item.a_int_id_documento & " and id_itemDocumento=" & p_obj_item.a_int_id, , "id", l_eid)
                If l_dtt_catalogoTempario.Rows.Count > 0 Then
                    ' For a tempario item, the matching tempario link row is deactivated rather
                    ' than deleted, so f_str_actualizarCatalogoTempario_Documento can reactivate
                    ' it later.
                    samm_datos.doc_documento_catalogo_tempario.f_strActivarXID(l_dtt_catalogoTempario.Rows(0)("id"), False, p_int_idUsuario)
                End If

            ElseIf objcatalogo.a_int_id_tipoCatalogo = enu_tipoCatalogo.Actividad Then
                l_str_detalleErrores = str_eliminarSoportes(p_obj_item, p_int_idUsuario, l_eid)
            End If


            ' f_str_eliminarHijos calls back into this function, so each descendant goes through
            ' the same checks. A descendant with executed quantity returns
            ' "noEliminaXelementoEjecutado", which keeps this item active, and every successful
            ' child call also re-totalizes the document.
            l_str_detalleErrores &= f_str_eliminarHijos(p_obj_item, p_int_idUsuario)

            If l_str_detalleErrores = "" Then
                p_obj_item.a_bol_active = False
                l_str_detalleErrores = p_obj_item.f_strActivar()
            End If
        Else
            l_str_detalleErrores = "noEliminaXelementoEjecutado"
        End If

        If l_str_detalleErrores = "" Then
            ' Only planned totals are recomputed here; the executed header fields are not touched.
            l_str_detalleErrores &= f_str_totalizarDocumento(l_int_id_documento, True, l_eid, p_int_idUsuario)
        End If

        Return l_str_detalleErrores
    End Function

    ''' <summary>
    ''' Elimina los registros de soporteDocumentos de referencia
    ''' </summary>
    ''' <param name="p_obj_item"></param>
    ''' <param name="t_eid">Entidad</param>
    ''' <returns>vacio si no hubo errores, o el detalle de los errores</returns>
    ''' <remarks></remarks>
    Private Shared Function str_eliminarSoportes(ByVal p_obj_item As samm_datos.doc_itemDocumento, ByVal p_int_idUsuario As Integer, ByVal t_eid As String) As String
        ' Every support row of the item is deactivated, whatever its state, and the result texts
        ' are concatenated.
        Dim l_dttSoporteXitemCompra As DataTable = samm_datos.doc_soporteItemDocumento.f_dttdoc_soporteItemDocumentos("id_itemDocumento=" & p_obj_item.a_int_id, , "id", t_eid)
        str_eliminarSoportes = ""
        For Each l_dtrSoporteItemCompra As DataRow In l_dttSoporteXitemCompra.Rows
            str_eliminarSoportes &= samm_datos.doc_soporteItemDocumento.f_strActivarXID(l_dtrSoporteItemCompra("id"), False, p_int_idUsuario)
        Next
    End Function

    Private Shared Function f_str_eliminarHijos(ByVal p_obj_item As samm_datos.doc_itemDocumento, ByVal p_int_idUsuario As Integer) As String
        Dim l_dtt_hijos As DataTable
        f_str_eliminarHijos = ""

        If p_obj_item.a_int_id = 0 Then
            f_str_eliminarHijos = "no se deben poder eliminar los hijos del item 0"
        Else

            ' Children are items in the same document whose superior is this item. There is no
            ' active filter, so already inactive children are sent through removal too.
            l_dtt_hijos = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_itemDocumento_superior=" & p_obj_item.a_int_id & " and id_documento=" & p_obj_item.a_int_id_documento, , "id", p_obj_item.f_str_getEid)

            For Each l_dtr_hijo As DataRow In l_dtt_hijos.Rows
                f_str_eliminarHijos &= f_str_eliminarItemDocumento(New samm_datos.doc_itemDocumento(l_dtr_hijo("id"), p_int_idUsuario), p_int_idUsuario)
            Next
        End If

    End Function

    ''' <summary>
    ''' Returns 0 when p_int_idGasto is not positive. Otherwise it adds up the quantities of the
    ''' active detail rows of that gasto that match the item's document and catalog. Each quantity
    ''' is divided by the number of distinct OTs sharing the same id_detalleGasto. The stored
    ''' executed quantity of the item is then added.
    ''' </summary>
    Private Shared Function f_dbl_contarGasto(ByVal p_int_idGasto As Integer, ByVal p_obj_item As samm_datos.doc_itemDocumento, ByVal p_int_idUsuario As Integer)
        f_dbl_contarGasto = 0.0
        Dim l_dtt_detallegastoXot As DataTable
        Dim l_dbv_detallegastoXot As DataView
        Dim l_int_contGastoValor As Integer = 0

        If p_int_idGasto > 0 Then
            l_dtt_detallegastoXot = samm_datos.gas_documento_ot_detalleGasto.f_dttgas_documento_ot_detalleGastos("active=1 and gas_detallegasto_id_gasto=" & p_int_idGasto, "id_detalleGasto", "[id_documento.ot] as idOT,gas_detallegasto_id_gasto as idGasto, gas_detallegasto_id_catalogo as idCatalogo,gas_detallegasto_valor as valor,gas_detallegasto_cantidad as cantidad,id_detalleGasto", p_obj_item.f_str_getEid)
            For Each l_dtr_fila As DataRow In l_dtt_detallegastoXot.Rows
                If l_dtr_fila("idOT") = p_obj_item.a_int_id_documento Then
                    If l_dtr_fila("idCatalogo") = p_obj_item.a_int_id_catalogo Then
                        l_dbv_detallegastoXot = New DataView(l_dtt_detallegastoXot, "id_detalleGasto=" & l_dtr_fila("id_detalleGasto"), "", DataViewRowState.CurrentRows)
                        ' Example: a detail quantity of 6 shared by rows for 3 distinct OTs
                        ' contributes 2 to this item.
                        f_dbl_contarGasto += l_dtr_fila("cantidad") / l_dbv_detallegastoXot.ToTable(True, {"idOt"}).Rows.Count
                    End If
                End If
            Next
            Dim l_obj_item As New samm_datos.doc_itemDocumento(p_obj_item.a_int_id, 0)
            f_dbl_contarGasto += l_obj_item.a_dbl_cantidadEjecutado
        End If
        Return f_dbl_contarGasto
    End Function
End Class
