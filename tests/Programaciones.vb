Imports System.IO
Imports sellario

''' <summary>
''' Programación de técnicos (PRG-1 a PRG-11) y técnicos competentes y roles (TEC-1, TEC-2). Sin
''' reglas de correo: el constructor del correo solo necesita su configuración general.
''' </summary>
Public Class Programaciones

    Private Const c_str_eid As String = Datos.c_str_eid
    Private Const c_str_uid As String = Datos.c_str_uid

#Region "Ayudas"
    ''' <summary>
    ''' La configuración que leen estos caminos: la del correo (su constructor) y la del cambio de
    ''' estado de la OT (devolverElementosOT).
    ''' </summary>
    Friend Shared Sub s_configurar()
        Datos.s_config("otros", "correoCertificado", "0")
        Datos.s_config("documentos", "devolverElementosOT", "0")
    End Sub

    ''' <summary>Una OT (tipo 2, subtipo 2) en el estado dado, con su número.</summary>
    Friend Shared Function f_int_ot(Optional ByVal p_int_estado As Integer = 21, Optional ByVal p_int_idEquipo As Integer = 0, Optional ByVal p_dbl_duracionEstimada As Double = 0) As Integer
        Dim l_obj As New doc_documento_ot(1)
        l_obj.a_str_prefijo = "OT"
        l_obj.a_int_documento_numero = New Random().Next(1000, 999999)
        l_obj.a_int_id_tipodocumento = 2
        l_obj.a_int_id_subtipoDocumento = 2
        l_obj.a_int_id_estadoTipoDocumento = p_int_estado
        l_obj.a_int_id_equipo = p_int_idEquipo
        l_obj.a_dbl_duracionEstimada = p_dbl_duracionEstimada
        l_obj.a_str_motivoServicio = "Revisión"
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una actividad del catálogo (cat_catalogo tipo 3 con su subtipo).</summary>
    Friend Shared Function f_int_actividad(ByVal p_str_nombre As String) As Integer
        Dim l_obj As New cat_catalogo_actividad(1)
        l_obj.a_str_catalogo = p_str_nombre
        l_obj.a_str_catalogo_actividad = p_str_nombre
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        tablas.f_dtt_ejecutarcomando("update cat_catalogo set id_tipoCatalogo=3 where id=" & l_obj.a_int_id)
        Return l_obj.a_int_id
    End Function

    ''' <summary>Las programaciones activas de una OT, por inicio.</summary>
    Friend Shared Function f_dtt_programaciones(ByVal p_str_filtro As String) As DataTable
        Return ort_programacion.f_dttort_programaciones("active=1 and " & p_str_filtro, "desde_fh, id", "", c_str_eid)
    End Function
#End Region

    <Fact>
    Public Sub PRG_2_programaDosTecnicosPorActividadEnLaOT()
        s_configurar()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_ot As Integer = f_int_ot()
        Dim l_int_t1 As Integer = Datos.f_int_usuario("a" & l_str_marca)
        Dim l_int_t2 As Integer = Datos.f_int_usuario("b" & l_str_marca)
        Dim l_int_a1 As Integer = f_int_actividad("Cambio de aceite")
        Dim l_int_a2 As Integer = f_int_actividad("Revisión de frenos")
        Dim l_dat_inicio As New Date(2031, 3, 3, 8, 0, 0)

        Assert.Equal(0, Programacion.f_bln_agregarProgramacionUnitaria(l_int_ot, l_int_t1 & "," & l_int_t2, l_dat_inicio, 6, "Visita", "CUR", 1, c_str_uid, c_str_eid, Path.GetTempPath(), l_int_a1 & "@2|" & l_int_a2 & "@1"))

        ' Cada técnico queda con una fila por actividad, repartiendo las 6 h por lo pedido, en cadena.
        Dim l_dtt As DataTable = f_dtt_programaciones("[id_documento.ot]=" & l_int_ot)
        Assert.Equal(4, l_dtt.Rows.Count)
        Dim l_obj_ot As New doc_documento(l_int_ot, 1)
        For i As Integer = 0 To 3
            Assert.Equal(CInt(enu_tipoProgramacion.ot_asignada), CInt(l_dtt.Rows(i)("id_tipoProgramacion")))
            Assert.Equal(If(i < 2, l_int_t1, l_int_t2), CInt(l_dtt.Rows(i)("id_usuario")))
            Assert.Equal(If(i Mod 2 = 0, 4.0, 2.0), CDbl(l_dtt.Rows(i)("duracion")))
            Assert.Equal(l_dat_inicio.AddHours({0, 4, 6, 10}(i)), CDate(l_dtt.Rows(i)("desde_fh")))
            Assert.Equal(If(i < 2, "a", "b") & l_str_marca & "_OT-" & l_obj_ot.a_int_documento_numero, l_dtt.Rows(i)("programacion"))
        Next
        ' La OT pasa al estado pedido.
        Assert.Equal(23, New doc_documento(l_int_ot, 1).a_int_id_estadoTipoDocumento)
        ' La segunda actividad de cada técnico cuelga de la primera.
        Assert.Equal(CInt(l_dtt.Rows(0)("id")), CInt(l_dtt.Rows(1)("id_programacion")))
        Assert.Equal(CInt(l_dtt.Rows(2)("id")), CInt(l_dtt.Rows(3)("id_programacion")))

        ' Otra programación del primer técnico a la misma hora se cruza: devuelve la que estorba.
        Dim l_int_cruce As Integer = Programacion.f_bln_agregarProgramacionUnitaria(f_int_ot(), CStr(l_int_t1), l_dat_inicio.AddHours(1), 2, "", "", 1, c_str_uid, c_str_eid, Path.GetTempPath(), "")
        Assert.Equal(CInt(l_dtt.Rows(0)("id")), l_int_cruce)
    End Sub

End Class
