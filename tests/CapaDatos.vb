''' <summary>
''' La capa de datos sobre MariaDB: una fila de ida y vuelta, la consulta de listas (condición de
''' empresa, filtro que cierra su propio paréntesis, top N) y la traducción del T-SQL que escriben
''' las capas superiores.
''' </summary>
Public Class CapaDatos

    Private Shared Function f_int_tercero(ByVal p_str_nombre As String, ByVal p_str_eid As String, Optional ByVal p_str_nit As String = "") As Integer
        Dim l_obj As New ter_tercero(1)
        l_obj.a_str_tercero = p_str_nombre
        l_obj.a_str_tercero_nit = p_str_nit
        Assert.Equal("", l_obj.f_strInsertar("lic_prueba", p_str_eid))
        Return l_obj.a_int_id
    End Function

    <Fact>
    Public Sub Registro_insertaCargaActualizaYDesactiva()
        Dim l_str_nombre As String = "Tercero " & Guid.NewGuid().ToString("N")
        Dim l_int_id As Integer = f_int_tercero(l_str_nombre, "01", "900-1")
        Assert.True(l_int_id > 0)

        Dim l_obj As New ter_tercero(l_int_id, 1)
        Assert.Equal(l_str_nombre, l_obj.a_str_tercero)
        Assert.Equal("900-1", l_obj.a_str_tercero_nit)
        Assert.Equal("01", l_obj.f_str_getEid())
        Assert.StartsWith("lic_", l_obj.f_str_getUid())
        Assert.True(l_obj.a_bol_active)

        Dim l_str_uid As String = l_obj.f_str_getUid()
        l_obj.a_str_email = "a@b.co"
        Assert.Equal("", l_obj.f_strActualizar())
        Assert.NotEqual(l_str_uid, l_obj.f_str_getUid())
        Assert.Equal("a@b.co", New ter_tercero(l_int_id, 1).a_str_email)

        l_obj.a_bol_active = False
        Assert.Equal("", l_obj.f_strActivar())
        Assert.False(New ter_tercero(l_int_id, 1).a_bol_active)

        ' f_strInsertar sobre un objeto cargado agrega otra fila.
        Assert.Equal("", l_obj.f_strInsertar("lic_prueba", "01"))
        Assert.NotEqual(l_int_id, l_obj.a_int_id)
    End Sub

    <Fact>
    Public Sub Lista_filtraPorEmpresaYSusHijas()
        Dim l_str_marca As String = Guid.NewGuid().ToString("N")
        f_int_tercero("A" & l_str_marca, "01")
        f_int_tercero("B" & l_str_marca, "0101")
        f_int_tercero("C" & l_str_marca, "02")
        Dim l_str_filtro As String = "tercero like '%" & l_str_marca & "'"
        Assert.Equal(3, ter_tercero.f_dttter_terceros(l_str_filtro, "", "id", "").Rows.Count)
        Assert.Equal(2, ter_tercero.f_dttter_terceros(l_str_filtro, "", "id", "01").Rows.Count)
        Assert.Equal(1, ter_tercero.f_dttter_terceros(l_str_filtro, "", "id", "0101").Rows.Count)
    End Sub

    <Fact>
    Public Sub Lista_filtroQueCierraSuParentesisTopYOrden()
        Dim l_str_marca As String = Guid.NewGuid().ToString("N")
        f_int_tercero("X" & l_str_marca, "01", "1")
        f_int_tercero("Y" & l_str_marca, "01", "1")
        f_int_tercero("Z" & l_str_marca, "01", "2")
        ' El filtro cierra el paréntesis del WHERE y agrega un GROUP BY.
        Dim l_dtt As DataTable = ter_tercero.f_dttter_terceros("tercero like '%" & l_str_marca & "' ) group by (tercero_nit", "tercero_nit", "tercero_nit, count(id) as cantidad", "01")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(2, CInt(l_dtt.Rows(0)("cantidad")))
        ' top N va al principio de la lista de columnas; el número pegado al "and" también.
        Dim l_int_id As Integer = CInt(ter_tercero.f_dttter_terceros("tercero like '%" & l_str_marca & "'", "tercero desc", "top 1 id", "01").Rows(0)("id"))
        Dim l_dtt_top As DataTable = ter_tercero.f_dttter_terceros("id=" & l_int_id & "and active=1", "", " top 2 tercero", "")
        Assert.Equal("Z" & l_str_marca, l_dtt_top.Rows(0)("tercero"))
        Assert.Equal(1, l_dtt_top.Rows.Count)
    End Sub

    <Fact>
    Public Sub Traduccion_deTSQLEnSentenciasCompletas()
        Dim l_str_marca As String = Guid.NewGuid().ToString("N")
        Dim l_int_id As Integer = f_int_tercero("T" & l_str_marca, "01", "77")
        Dim l_dtt As DataTable = tablas.f_dtt_ejecutarcomando(
            "select top 1 tercero + '-' + cast(id as varchar(20)) as nombre, isnull(null, 5) as cinco, " &
            "dateadd(day, 1, convert(smalldatetime, '31/12/2020', 103)) as manana, getdate()-1 as ayer " &
            "from [ter_tercero] where id=" & l_int_id & "and fechaCreacion > '1/1/1900' and tercero_nit <> 'x'")
        Assert.Equal("T" & l_str_marca & "-" & l_int_id, l_dtt.Rows(0)("nombre"))
        Assert.Equal(5, CInt(l_dtt.Rows(0)("cinco")))
        Assert.Equal(New Date(2021, 1, 1), CDate(l_dtt.Rows(0)("manana")))
        Assert.True(CDate(l_dtt.Rows(0)("ayer")) < Now.AddHours(-23))
        ' Una fecha sin comillas (01/01/1900) vale 1900-01-01 como en T-SQL.
        Assert.Equal(1, tablas.f_dtt_ejecutarcomando("select id from ter_tercero where id=" & l_int_id & " and fechaModificacion > 01/01/1900").Rows.Count)
        ' exec de un procedimiento pasa a CALL; un error devuelve su mensaje.
        Assert.NotEqual("", Idae.f_str_ejecutarComandoSQL("exec procedimientoQueNoExiste @p_id=1"))
    End Sub

    <Fact>
    Public Sub Subtipo_guardaEnSuTablaYEnLaDelPadre()
        Dim l_obj_ot As New doc_documento_ot(1)
        l_obj_ot.a_str_prefijo = "OT"
        l_obj_ot.a_int_documento_numero = 4711
        l_obj_ot.a_int_id_tipodocumento = enu_tipoDocumento.ot
        l_obj_ot.a_int_id_estadoTipoDocumento = 21
        l_obj_ot.a_str_motivoServicio = "Revisión"
        Assert.Equal("", l_obj_ot.f_strInsertar("lic", "01"))

        ' El documento general ve la orden con el mismo id, y la orden carga lo suyo y lo del padre.
        Dim l_obj_documento As New doc_documento(l_obj_ot.a_int_id, 1)
        Assert.Equal("OT", l_obj_documento.a_str_prefijo)
        Assert.Equal(2, l_obj_documento.a_int_id_tipodocumento)
        Dim l_obj_cargada As New doc_documento_ot(l_obj_ot.a_int_id, 1)
        Assert.Equal("Revisión", l_obj_cargada.a_str_motivoServicio)
        Assert.Equal(4711, l_obj_cargada.a_int_documento_numero)
        ' La vista del subtipo lleva las columnas de la vista del padre con su prefijo.
        Dim l_dtt As DataTable = doc_documento_ot.f_dttdoc_documento_otes("id=" & l_obj_ot.a_int_id & " and doc_documento_ot_doc_estadoTipoDocumento_estadoTipodocumento_codigo='NUE'", "", "motivoServicio, doc_documento_ot_prefijo", "01")
        Assert.Equal("OT", l_dtt.Rows(0)("doc_documento_ot_prefijo"))
    End Sub

    <Fact>
    Public Sub Lista_filtraPorUnaColumnaDeUnaTablaUnida()
        Dim l_str_marca As String = Guid.NewGuid().ToString("N")
        Dim l_obj_sucursal As New ter_sucursal(1)
        l_obj_sucursal.a_str_sucursal = "Sede " & l_str_marca
        Assert.Equal("", l_obj_sucursal.f_strInsertar("lic", "01"))
        Dim l_obj_equipo As New equ_equipo(1)
        l_obj_equipo.a_str_equipo = "Bomba"
        l_obj_equipo.a_int_id_sucursal = l_obj_sucursal.a_int_id
        Assert.Equal("", l_obj_equipo.f_strInsertar("lic", "01"))

        Dim l_dtt As DataTable = equ_equipo.f_dttequ_equipos("ter_sucursal_sucursal='Sede " & l_str_marca & "'", "", "id, equipo, ter_sucursal_sucursal", "01")
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(l_obj_equipo.a_int_id, CInt(l_dtt.Rows(0)("id")))
    End Sub

    <Fact>
    Public Sub Reflexion_listaDeUnaTablaPorSuNombre()
        Dim l_str_marca As String = Guid.NewGuid().ToString("N")
        f_int_tercero("R" & l_str_marca, "01")
        ' El nombre con punto lleva a la clase doc_documento_ot y a su lista f_dttdoc_documento_otes.
        Assert.NotNull(sellario.Aplicacion.f_dtt_datosXtabla("doc_documento.ot", "1=0", "id", "01"))
        Dim l_dtt As DataTable = sellario.Aplicacion.f_dtt_datosXtabla("ter_tercero", "tercero='R" & l_str_marca & "'", "id, tercero", "01")
        Assert.Equal(1, l_dtt.Rows.Count)
        ' Una tabla sin clase no tiene lista.
        Assert.Null(sellario.Aplicacion.f_dtt_datosXtabla("tabla_que_no_existe", "", "id", "01"))
    End Sub

End Class
