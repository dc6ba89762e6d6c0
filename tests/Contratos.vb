Imports sellario

''' <summary>
''' Contratos de servicio y su cronograma de visitas (CNT-1 … CNT-6): crear el contrato, generar
''' las visitas con cada estrategia, moverlas, replanearlas, volverlas órdenes de trabajo o
''' solicitudes y quitar equipos o el contrato.
''' </summary>
Public Class Contratos

#Region "Datos"
    Private Shared Function f_int_contrato(ByVal p_int_idUsuario As Integer, ByVal p_int_idTercero As Integer, ByVal p_dat_inicio As Date, ByVal p_dat_fin As Date) As Integer
        Dim l_int_id As Integer = 0
        Assert.Equal("", New Contrato().f_str_crearContrato(l_int_id, "Contrato " & f_str_marca(), "C-1", "1", p_dat_inicio, p_dat_fin, "", 0, p_int_idTercero, 0, 0, 2, 0, 0, 0,
                                                         p_int_idUsuario, c_str_eid, c_str_uid))
        Return l_int_id
    End Function

    Private Shared Function f_int_contratoEquipo(ByVal p_int_idContrato As Integer, ByVal p_int_idDetalle As Integer, ByVal p_int_idEquipo As Integer, ByVal p_int_idUsuario As Integer,
                                                 Optional ByVal p_dbl_promedio As Double = 0) As Integer
        Dim l_obj As New cnt_contratoEquipo(p_int_idUsuario)
        l_obj.a_int_id_contrato = p_int_idContrato
        l_obj.a_int_id_contratoDetalleVisita = p_int_idDetalle
        l_obj.a_int_id_equipo = p_int_idEquipo
        l_obj.a_dat_fecha_ff = New cnt_contrato(p_int_idContrato, p_int_idUsuario).a_dat_fechaInicio_ff
        l_obj.a_dbl_promedio = p_dbl_promedio
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    Private Shared Function f_int_visita(ByVal p_int_idContratoEquipo As Integer, ByVal p_int_idDetalle As Integer, ByVal p_dat_fecha As Date, ByVal p_int_idUsuario As Integer,
                                         Optional ByVal p_int_idOT As Integer = 0, Optional ByVal p_int_idTempario As Integer = 0) As Integer
        Dim l_obj As New cnt_visitaFija(p_int_idUsuario)
        l_obj.a_int_id_contratoEquipo = p_int_idContratoEquipo
        l_obj.a_int_id_contratoDetalleVisita = p_int_idDetalle
        l_obj.a_dat_fecha_ff = p_dat_fecha
        l_obj.a_int_id_documento_ot = p_int_idOT
        l_obj.a_int_id_catalogo_tempario = p_int_idTempario
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function
#End Region

#Region "CNT-1"
    <Fact>
    Public Sub CNT_1_creaEditaYCreaDesdeUnAlquiler()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_servicio As Integer = f_int_tercero("Servicio " & l_str_marca)
        Dim l_obj_contrato As New Contrato()
        Dim l_int_id As Integer = 0

        Assert.Equal("", l_obj_contrato.f_str_crearContrato(l_int_id, "Contrato " & l_str_marca, "K-" & l_str_marca, "7", #1/1/2030#, #12/31/2030#, "Condiciones", 1,
                                                          l_int_cliente, l_int_servicio, 0, 3, 0, 1000, 800, l_int_usuario, c_str_eid, c_str_uid))
        Assert.True(l_int_id > 0)
        Dim l_cnt As New cnt_contrato(l_int_id, l_int_usuario)
        Assert.Equal("Contrato " & l_str_marca, l_cnt.a_str_contrato)
        Assert.Equal(#12/31/2030#, l_cnt.a_dat_fechaFin_ff)
        Assert.Equal(l_int_servicio, l_cnt.a_int_id_tercero_servicio)
        Assert.Equal(3, l_cnt.a_int_diasCumplimiento)
        Assert.Equal(c_str_eid, l_cnt.f_str_getEid())

        ' Editar el mismo contrato: el id no cambia.
        Dim l_int_editado As Integer = l_int_id
        Assert.Equal("", l_obj_contrato.f_str_crearContrato(l_int_editado, "Editado " & l_str_marca, "K-" & l_str_marca, "7", #1/1/2030#, #6/30/2031#, "", 1,
                                                          l_int_cliente, 0, 0, 5, 0, 2000, 800, l_int_usuario, c_str_eid, c_str_uid))
        Assert.Equal(l_int_id, l_int_editado)
        l_cnt = New cnt_contrato(l_int_id, l_int_usuario)
        Assert.Equal("Editado " & l_str_marca, l_cnt.a_str_contrato)
        Assert.Equal(#6/30/2031#, l_cnt.a_dat_fechaFin_ff)
        Assert.Equal(2000, l_cnt.a_dbl_totalContrato)

        ' Un fin que no es posterior al inicio no se guarda.
        Dim l_int_otro As Integer = 0
        Assert.Equal("La fecha final debe ser posterior a la fecha inicial", l_obj_contrato.f_str_crearContrato(l_int_otro, "Malo", "", "", #1/1/2030#, #1/1/2030#, "", 0, l_int_cliente, 0, 0, 0, 0, 0, 0,
                                                                               l_int_usuario, c_str_eid, c_str_uid).Trim())
        Assert.Equal(0, l_int_otro)

        ' Desde un alquiler: nombre, código, fechas y terceros del alquiler.
        Dim l_obj_alquiler As New doc_documento_alquiler(l_int_usuario)
        l_obj_alquiler.a_str_documento_alquiler = "Alquiler " & l_str_marca
        l_obj_alquiler.a_str_documento_codigo = "ALQ-" & l_str_marca
        l_obj_alquiler.a_int_documento_numero = 41
        l_obj_alquiler.a_dat_fecha_fh = #2/1/2030#
        l_obj_alquiler.a_dat_fechaSugerida_fh = #8/1/2030#
        l_obj_alquiler.a_int_id_tercero_cliente = l_int_cliente
        l_obj_alquiler.a_int_id_subtipoDocumento = 16
        Assert.Equal("", l_obj_alquiler.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_desdeAlquiler As Integer = 0
        Assert.Equal("", New doc_Alquiler().f_str_crearContrato(l_int_desdeAlquiler, l_obj_alquiler.a_int_id, l_int_usuario, c_str_eid, c_str_uid))
        l_cnt = New cnt_contrato(l_int_desdeAlquiler, l_int_usuario)
        Assert.Equal("Alquiler " & l_str_marca, l_cnt.a_str_contrato)
        Assert.Equal("41", l_cnt.a_str_numero)
        Assert.Equal(l_obj_alquiler.a_int_id, l_cnt.a_int_id_documento_alquiler)
        Assert.Equal(l_int_cliente, l_cnt.a_int_id_tercero)
        Assert.Equal(#8/1/2030#, l_cnt.a_dat_fechaFin_ff)

        ' Antes de acortar el contrato: ¿hay visitas con OT después de la nueva fecha fin?
        Dim l_int_ce As Integer = f_int_contratoEquipo(l_int_id, 0, f_int_equipo(f_int_sucursal(l_int_cliente, "S" & l_str_marca), "E" & l_str_marca), l_int_usuario)
        Dim l_obj_ot As New doc_documento_ot(l_int_usuario)
        Assert.Equal("", l_obj_ot.f_strInsertar(c_str_uid, c_str_eid))
        f_int_visita(l_int_ce, 0, #3/10/2031#, l_int_usuario, l_obj_ot.a_int_id)
        f_int_visita(l_int_ce, 0, #5/10/2031#, l_int_usuario)
        Assert.True(l_obj_contrato.f_bol_otsContrato(l_int_id, #2/28/2031#, c_str_eid))
        Assert.False(l_obj_contrato.f_bol_otsContrato(l_int_id, #3/31/2031#, c_str_eid))
    End Sub
#End Region

End Class
