Imports sellario

''' <summary>
''' Equipos: movimientos, horómetros, variables, producción, hoja de vida, listas de chequeo y
''' catálogo (MOV, HOR, VAR, PRO, EQU, CHK, CAT).
''' </summary>
Public Class Equipos

    Private Const c_int_usuario As Integer = 1
    Private Shared ReadOnly s_dat_base As Date = Today.AddDays(-20).AddHours(8)

#Region "Ayudas"
    ''' <summary>Deja el subtipo de documento con su estado inicial en el flujo (si no lo tiene).</summary>
    Private Shared Sub s_flujo(ByVal p_int_subtipo As Integer, ByVal p_int_estado As Integer)
        tablas.f_dtt_ejecutarcomando("insert into [doc_estadoTipoDocumento_subtipoDocumento] (eid, active, id_subtipoDocumento, id_estadoTipoDocumento) " &
                                     "select '01', 1, " & p_int_subtipo & ", " & p_int_estado & " from dual where not exists (select 1 from [doc_estadoTipoDocumento_subtipoDocumento] " &
                                     "where active = 1 and id_subtipoDocumento = " & p_int_subtipo & " and id_estadoTipoDocumento = " & p_int_estado & ")")
    End Sub

    ''' <summary>Un modelo de equipo (cat_catalogo.equipo) con su nombre.</summary>
    Private Shared Function f_int_modelo(ByVal p_str_nombre As String, ByVal p_bol_manejaHorometro As Boolean, Optional ByVal p_int_subtipo As Integer = 1) As Integer
        Dim l_obj As New cat_catalogo_equipo(c_int_usuario)
        l_obj.a_bol_manejaHorometro = p_bol_manejaHorometro
        l_obj.a_str_catalogo_equipo = p_str_nombre
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("update cat_catalogo set catalogo = '" & p_str_nombre & "', id_tipoCatalogo = 1, id_subTipoCatalogo = " & p_int_subtipo & " where id = " & l_obj.a_int_id)
        Return l_obj.a_int_id
    End Function

    ''' <summary>Un equipo del modelo en la sucursal, montado en p_int_idPadre si se da.</summary>
    Private Shared Function f_int_equipo(ByVal p_int_idSucursal As Integer, ByVal p_str_serial As String, ByVal p_dbl_horometro As Double,
                                         ByVal p_int_idModelo As Integer, Optional ByVal p_int_idPadre As Integer = 0) As Integer
        Dim l_int_id As Integer = Datos.f_int_equipo(p_int_idSucursal, p_str_serial, p_dbl_horometro)
        Dim l_obj As New equ_equipo(l_int_id, c_int_usuario)
        l_obj.a_int_id_catalogo_equipo = p_int_idModelo
        l_obj.a_int_id_equipo = p_int_idPadre
        Assert.Equal("", l_obj.f_strActualizar())
        Return l_int_id
    End Function

    Private Shared Function f_dtt_trazas(ByVal p_int_idEquipo As Integer, Optional ByVal p_str_filtro As String = "1=1") As DataTable
        Return equ_trazabilidad.f_dttequ_trazabilidades("active=1 and id_equipo=" & p_int_idEquipo & " and (" & p_str_filtro & ")", "fecha_ff, id", "", "01")
    End Function
    ''' <summary>Una sección de preguntas (cat_seccionAtributo) con su orden.</summary>
    Private Shared Function f_int_seccion(ByVal p_str_nombre As String, ByVal p_int_orden As Integer, Optional ByVal p_str_codigo As String = "") As Integer
        Dim l_obj As New cat_seccionAtributo(c_int_usuario)
        l_obj.a_str_seccionAtributo = p_str_nombre
        l_obj.a_str_seccionAtributo_codigo = p_str_codigo
        l_obj.a_int_orden = p_int_orden
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una pregunta o variable (cat_atributo) de la sección.</summary>
    Private Shared Function f_int_atributo(ByVal p_str_nombre As String, ByVal p_int_idSeccion As Integer, ByVal p_bol_esVariable As Boolean, ByVal p_int_tipo As Integer,
                                           Optional ByVal p_dbl_minimo As Double = 0, Optional ByVal p_dbl_maximo As Double = 0) As Integer
        Dim l_obj As New cat_atributo(c_int_usuario)
        l_obj.a_str_atributo = p_str_nombre
        l_obj.a_str_atributo_codigo = p_str_nombre
        l_obj.a_int_id_seccionAtributo = p_int_idSeccion
        l_obj.a_bol_esVariable = p_bol_esVariable
        l_obj.a_int_id_tipoAtributo = p_int_tipo
        l_obj.a_dbl_valorMinimo = p_dbl_minimo
        l_obj.a_dbl_ValorMaximo = p_dbl_maximo
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Liga la pregunta al modelo (cat_catalogo.equipo_atributo) con su orden y su valor por defecto.</summary>
    Private Shared Sub s_atributoModelo(ByVal p_int_idModelo As Integer, ByVal p_int_idAtributo As Integer, ByVal p_int_orden As Integer, Optional ByVal p_str_defecto As String = "")
        tablas.f_dtt_ejecutarcomando("insert into [cat_catalogo.equipo_atributo] (eid, [id_catalogo.equipo], id_atributo, orden, [catalogo.equipo_atributo], unidad) values ('01', " &
                                     p_int_idModelo & ", " & p_int_idAtributo & ", " & p_int_orden & ", '" & p_str_defecto & "', 'u')")
    End Sub
    ''' <summary>Inserta una fila con SQL (columnas que ninguna clase expone) y devuelve su id, buscándola por la marca.</summary>
    Private Shared Function f_int_insertar(ByVal p_str_tabla As String, ByVal p_str_columnas As String, ByVal p_str_valores As String, ByVal p_str_columnaMarca As String, ByVal p_str_marca As String) As Integer
        tablas.f_dtt_ejecutarcomando("insert into [" & p_str_tabla & "] (eid, " & p_str_columnas & ") values ('01', " & p_str_valores & ")")
        Return CInt(tablas.f_dtt_ejecutarcomando("select max(id) from [" & p_str_tabla & "] where [" & p_str_columnaMarca & "] = '" & p_str_marca & "'").Rows(0)(0))
    End Function

    ''' <summary>
    ''' Dos formatos de la categoría (tabla) y el grupo de reportes: el primero (orden 2) con una
    ''' funcionalidad que tiene el perfil 2, el segundo (orden 1) con una que no. Devuelve sus ids.
    ''' </summary>
    Private Shared Function f_intV_formatos(ByVal p_str_tabla As String, ByVal p_str_grupo As String, ByVal p_str_marca As String) As Integer()
        Dim l_int_funcionalidad As Integer = New Random().Next(100000, 900000)
        tablas.f_dtt_ejecutarcomando("insert into seg_perfil_funcionalidad (eid, id_perfil, id_funcionalidad) values ('01', 2, " & l_int_funcionalidad & ")")
        Dim l_int_idCategoria As Integer = f_int_insertar("rep_categoria", "categoria", "'" & p_str_grupo & "'", "categoria", p_str_grupo)
        Dim l_intV(1) As Integer
        For i As Integer = 0 To 1
            l_intV(i) = f_int_insertar("rep_reporte", "reporte, esformato, orden, id_funcionalidad", "'F" & i & p_str_marca & "', 1, " & (2 - i) & ", " & (l_int_funcionalidad + i), "reporte", "F" & i & p_str_marca)
            tablas.f_dtt_ejecutarcomando("insert into rep_reporte_categoria (eid, reporte_categoria, id_categoria, id_reporte) values ('01', '" & p_str_tabla & "', " & l_int_idCategoria & ", " & l_intV(i) & ")")
        Next
        Return l_intV
    End Function

#End Region

#Region "Movimientos"
    <Fact>
    Public Sub MOV_1_instalaUnEquipoConSusComponentesYLoTrasladaConEntrada()
        Dim l_str_marca As String = Datos.f_str_marca()
        s_flujo(enu_subTipoDocumento.salidaTaller, 61)
        s_flujo(enu_subTipoDocumento.entrada, 51)
        Dim l_int_idSucursalOrigen As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Bodega " & l_str_marca)
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_idSucursalCliente As Integer = Datos.f_int_sucursal(l_int_idCliente, "Planta " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Compresor " & l_str_marca, True)
        Dim l_int_idModeloComponente As Integer = f_int_modelo("Motor " & l_str_marca, False, enu_subTipoCatalogo.Componentes)
        Dim l_int_idEquipo As Integer = f_int_equipo(l_int_idSucursalOrigen, "E" & l_str_marca, 100, l_int_idModelo)
        Dim l_int_idComponente1 As Integer = f_int_equipo(l_int_idSucursalOrigen, "C1" & l_str_marca, 0, l_int_idModeloComponente, l_int_idEquipo)
        Dim l_int_idComponente2 As Integer = f_int_equipo(l_int_idSucursalOrigen, "C2" & l_str_marca, 0, l_int_idModeloComponente, l_int_idComponente1)
        Dim l_dat_fecha As Date = s_dat_base.AddDays(1)

        ' Instalación en el cliente: un reporte de salida, el equipo y sus componentes en la planta.
        Assert.Equal("", Equipo.f_str_registrarInstalacionOTraslado(New equ_equipo(l_int_idEquipo, c_int_usuario), l_int_idCliente, l_int_idSucursalCliente, 0,
                                                                     l_dat_fecha, "Instalación " & l_str_marca, c_int_usuario, 150, Datos.c_str_uid, Datos.c_str_eid, True))
        Dim l_dtt_rs As DataTable = doc_documento_salida.f_dttdoc_documento_salidas("asunto='Instalación " & l_str_marca & "'", "", "id, id_subtipoDocumento, id_estadoTipoDocumento, id_tercero_cliente, id_sucursal", "01")
        Assert.Equal(1, l_dtt_rs.Rows.Count)
        Assert.Equal(15, CInt(l_dtt_rs.Rows(0)("id_subtipoDocumento")))
        Assert.Equal(61, CInt(l_dtt_rs.Rows(0)("id_estadoTipoDocumento")))
        Assert.Equal(l_int_idSucursalCliente, CInt(l_dtt_rs.Rows(0)("id_sucursal")))
        Dim l_obj_equipo As New equ_equipo(l_int_idEquipo, c_int_usuario)
        Assert.Equal(l_int_idSucursalCliente, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(l_int_idCliente, l_obj_equipo.a_int_id_tercero)
        Assert.Equal(150.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(1, f_dtt_trazas(l_int_idEquipo, "id_tipoTrazabilidad=4 and id_documento=" & CInt(l_dtt_rs.Rows(0)("id"))).Rows.Count)
        For Each l_int_id As Integer In {l_int_idComponente1, l_int_idComponente2}
            Dim l_obj_componente As New equ_equipo(l_int_id, c_int_usuario)
            Assert.Equal(l_int_idSucursalCliente, l_obj_componente.a_int_id_sucursal)
            ' El componente se desmonta y se vuelve a montar en su padre en la nueva sucursal.
            Dim l_dtt As DataTable = f_dtt_trazas(l_int_id, "id_tipoTrazabilidad in (4,5)")
            Assert.Equal("5,4", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id_tipoTrazabilidad").ToString)))
            Assert.Equal(l_obj_componente.a_int_id_equipo, CInt(l_dtt.Rows(1)("id_equipo_padre")))
            Assert.Equal(l_int_idSucursalCliente, CInt(l_dtt.Rows(1)("id_sucursal")))
        Next

        ' Traslado con registro a una sucursal de la empresa propia: una entrada.
        Dim l_obj_propia As New ter_tercero(Datos.f_int_tercero("Propia " & l_str_marca), c_int_usuario)
        l_obj_propia.a_bol_esEmpresaPropia = True
        Assert.Equal("", l_obj_propia.f_strActualizar())
        Dim l_int_idSucursalPropia As Integer = Datos.f_int_sucursal(l_obj_propia.a_int_id, "Taller " & l_str_marca)
        Assert.Equal("", Equipo.f_str_registrarInstalacionOTraslado(New equ_equipo(l_int_idEquipo, c_int_usuario), l_obj_propia.a_int_id, l_int_idSucursalPropia, 0,
                                                                     l_dat_fecha.AddDays(2), "Regreso " & l_str_marca, c_int_usuario, 0, Datos.c_str_uid, Datos.c_str_eid, False, True))
        Dim l_dtt_en As DataTable = doc_documento_entrada.f_dttdoc_documento_entradas("asunto='Regreso " & l_str_marca & "'", "", "id, id_subtipoDocumento", "01")
        Assert.Equal(6, CInt(l_dtt_en.Rows(0)("id_subtipoDocumento")))
        Assert.Equal(l_int_idSucursalPropia, New equ_equipo(l_int_idComponente2, c_int_usuario).a_int_id_sucursal)

        ' Una lectura con fecha futura: el movimiento se registra pero la lectura no.
        Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_registrarInstalacionOTraslado(New equ_equipo(l_int_idEquipo, c_int_usuario), l_int_idCliente, l_int_idSucursalCliente, 0,
                                                                     Now.AddDays(1), "Futuro " & l_str_marca, c_int_usuario, 300, Datos.c_str_uid, Datos.c_str_eid))
        Assert.Equal(l_int_idSucursalCliente, New equ_equipo(l_int_idEquipo, c_int_usuario).a_int_id_sucursal)
        Assert.Equal(0, f_dtt_trazas(l_int_idEquipo, "id_tipoTrazabilidad=0 and horometro=300").Rows.Count)
    End Sub
    <Fact>
    Public Sub MOV_2_montaCambiaDePadreYDesmontaComponentes()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idTercero As Integer = Datos.f_int_tercero("Dueño " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idTercero, "Patio " & l_str_marca)
        Dim l_int_idTercero2 As Integer = Datos.f_int_tercero("Otro " & l_str_marca)
        Dim l_int_idSucursal2 As Integer = Datos.f_int_sucursal(l_int_idTercero2, "Obra " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Camión " & l_str_marca, True)
        Dim l_int_idModeloComponente As Integer = f_int_modelo("Llanta " & l_str_marca, False, enu_subTipoCatalogo.Componentes)
        Dim l_int_idPadre As Integer = f_int_equipo(l_int_idSucursal, "P" & l_str_marca, 500, l_int_idModelo)
        Dim l_int_idPadre2 As Integer = f_int_equipo(l_int_idSucursal2, "Q" & l_str_marca, 50, l_int_idModelo)
        Dim l_int_idComponente1 As Integer = f_int_equipo(l_int_idSucursal, "L1" & l_str_marca, 0, l_int_idModeloComponente)
        Dim l_int_idComponente2 As Integer = f_int_equipo(l_int_idSucursal, "L2" & l_str_marca, 0, l_int_idModeloComponente)
        Dim l_obj_sistema As New cat_sistema(c_int_usuario)
        l_obj_sistema.a_str_sistema = "Rodaje " & l_str_marca
        Assert.Equal("", l_obj_sistema.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into cat_posicion (eid, id_equipo, posicion) values ('01', " & l_int_idModeloComponente & ", 'Delantera " & l_str_marca & "')")

        Assert.Equal("", Equipo.f_str_validarMontaje(l_int_idComponente1, l_int_idPadre, "01"))
        Assert.Equal("", Equipo.f_str_equipoAptoMontar(l_int_idComponente1, "01"))
        Dim l_dat_fecha As Date = s_dat_base
        Assert.Equal("", Equipo.f_str_registrarMontaje(New equ_equipo(l_int_idComponente1, c_int_usuario), l_int_idPadre, l_obj_sistema.a_int_id, 0, l_int_idTercero, l_int_idSucursal,
                                                       l_dat_fecha, "Montaje", c_int_usuario, 480, 7))
        Assert.Equal("", Equipo.f_str_registrarMontaje(New equ_equipo(l_int_idComponente2, c_int_usuario), l_int_idPadre, l_obj_sistema.a_int_id, 0, l_int_idTercero, l_int_idSucursal,
                                                       l_dat_fecha, "Montaje", c_int_usuario, 490))
        Dim l_obj_componente As New equ_equipo(l_int_idComponente1, c_int_usuario)
        Assert.Equal(l_int_idPadre, l_obj_componente.a_int_id_equipo)
        Assert.Equal(l_obj_sistema.a_int_id, l_obj_componente.a_int_id_sistema)
        Dim l_dtt_montaje As DataTable = f_dtt_trazas(l_int_idComponente1, "id_tipoTrazabilidad=4")
        Assert.Equal(l_int_idPadre, CInt(l_dtt_montaje.Rows(0)("id_equipo_padre")))
        Assert.Equal(7, CInt(l_dtt_montaje.Rows(0)("id_posicion")))

        ' Montar el padre bajo su componente cerraría un ciclo; el componente ya está montado.
        Assert.Equal("equipoEnMontaje", Equipo.f_str_validarMontaje(l_int_idPadre, l_int_idComponente1, "01"))
        Assert.Equal("equipoEnMontaje", Equipo.f_str_equipoAptoMontar(l_int_idComponente1, "01"))

        ' Los componentes del padre con las horas desde el montaje y la posición del modelo.
        Dim l_dtt_sub As DataTable = Equipo.f_dtt_subEquipos(l_int_idPadre, "01")
        Assert.Equal(2, l_dtt_sub.Rows.Count)
        Dim l_dtr_sub As DataRow = l_dtt_sub.Select("id=" & l_int_idComponente1)(0)
        Assert.Equal("Rodaje " & l_str_marca, l_dtr_sub("sistema"))
        Assert.Equal(20.0, CDbl(l_dtr_sub("horometro")))
        Assert.Equal("Delantera " & l_str_marca, l_dtr_sub("posicion"))
        Dim l_dtt_arbol As DataTable = Equipo.f_dtt_componentesEquipos(l_int_idPadre, 0, "id,equipo")
        Assert.Equal("0,1,1", String.Join(",", l_dtt_arbol.Rows.Cast(Of DataRow).Select(Function(r) r("nivel").ToString)))

        ' Al pasar a otro equipo el componente toma su dueño y su sucursal.
        Assert.Equal("", Equipo.f_str_registrarMovimientoHaciaEquipo(New equ_equipo(l_int_idComponente1, c_int_usuario), l_int_idPadre2, 0, 0, l_dat_fecha.AddDays(1), "Cambio", c_int_usuario))
        l_obj_componente = New equ_equipo(l_int_idComponente1, c_int_usuario)
        Assert.Equal(l_int_idPadre2, l_obj_componente.a_int_id_equipo)
        Assert.Equal(l_int_idSucursal2, l_obj_componente.a_int_id_sucursal)
        Assert.Equal(l_int_idTercero2, l_obj_componente.a_int_id_tercero)
        Dim l_dtt_cambio As DataTable = f_dtt_trazas(l_int_idComponente1, "fecha_ff>" & Idae.f_str_fechaBD_hora(l_dat_fecha))
        Assert.Equal("5:" & l_int_idPadre & ",4:" & l_int_idPadre2, String.Join(",", l_dtt_cambio.Rows.Cast(Of DataRow).Select(Function(r) r("id_tipoTrazabilidad").ToString & ":" & r("id_equipo_padre").ToString)))

        ' El desmontaje deja la traza del padre del que sale.
        Assert.Equal("", Equipo.f_str_registrarDesmontaje(New equ_equipo(l_int_idComponente2, c_int_usuario), 0, l_dat_fecha.AddDays(2), "Desmontaje", c_int_usuario, 495))
        Dim l_dtt_desmontaje As DataTable = f_dtt_trazas(l_int_idComponente2, "id_tipoTrazabilidad=5")
        Assert.Equal(l_int_idPadre, CInt(l_dtt_desmontaje.Rows(0)("id_equipo_padre")))
        Assert.Equal(495.0, CDbl(l_dtt_desmontaje.Rows(0)("horometro")))
    End Sub

    <Fact>
    Public Sub MOV_3_enviaASoporteYDevuelve()
        Dim l_str_marca As String = Datos.f_str_marca()
        s_flujo(enu_subTipoDocumento.salidaTaller, 61)
        s_flujo(enu_subTipoDocumento.entradaTaller, 51)
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idCliente, "Mina " & l_str_marca)
        Dim l_int_idSoporte As Integer = Datos.f_int_tercero("Soporte " & l_str_marca)
        Dim l_int_idSucursalSoporte As Integer = Datos.f_int_sucursal(l_int_idSoporte, "Taller " & l_str_marca)
        Dim l_int_idEquipo As Integer = f_int_equipo(l_int_idSucursal, "S" & l_str_marca, 100, f_int_modelo("Grúa " & l_str_marca, True))
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_idEquipo
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))

        ' Una fecha futura no deja enviar: nada se escribe.
        Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_generarSoporte(Now.AddDays(1), 120, l_int_idEquipo, l_int_idSucursalSoporte, l_int_idSoporte, l_obj_ot.a_int_id,
                                                                               Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Assert.Equal(-1, Equipo.f_int_equipoEnSoporte(l_int_idEquipo, "01"))

        Assert.Equal("", Equipo.f_str_generarSoporte(Now.AddHours(-2), 120, l_int_idEquipo, l_int_idSucursalSoporte, l_int_idSoporte, l_obj_ot.a_int_id,
                                                     Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Dim l_int_idSalida As Integer = Equipo.f_int_equipoEnSoporte(l_int_idEquipo, "01")
        Dim l_obj_salida As New doc_documento_salida(l_int_idSalida, c_int_usuario)
        Assert.Equal(15, l_obj_salida.a_int_id_subtipoDocumento)
        Assert.Equal(l_obj_ot.a_int_id, l_obj_salida.a_int_id_documento)
        Assert.Equal(l_int_idSucursal, l_obj_salida.a_int_id_sucursal)
        Dim l_obj_equipo As New equ_equipo(l_int_idEquipo, c_int_usuario)
        Assert.Equal(l_int_idSucursalSoporte, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(120.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(1, f_dtt_trazas(l_int_idEquipo, "esSoporte=1 and id_tipoTrazabilidad=8 and id_documento=" & l_int_idSalida).Rows.Count)
        Assert.Equal("equipoEnSoporte", Equipo.f_str_equipoAptoMontar(l_int_idEquipo, "01"))

        ' La devolución no puede ser anterior a la salida.
        Dim l_int_idEntrada As Integer = 0
        Assert.Equal("fechaInvalida", Equipo.f_str_devolverSoporte(Now.AddDays(-1), 130, l_int_idEquipo, l_int_idEntrada, Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Assert.Equal(0, l_int_idEntrada)
        Assert.Equal("", Equipo.f_str_devolverSoporte(Now, 130, l_int_idEquipo, l_int_idEntrada, Datos.c_str_uid, "01", "01", "01", c_int_usuario))
        Dim l_obj_entrada As New doc_documento_entrada(l_int_idEntrada, c_int_usuario)
        Assert.Equal(14, l_obj_entrada.a_int_id_subtipoDocumento)
        Assert.Equal(l_int_idSalida, l_obj_entrada.a_int_id_documento)
        l_obj_equipo = New equ_equipo(l_int_idEquipo, c_int_usuario)
        Assert.Equal(l_int_idSucursal, l_obj_equipo.a_int_id_sucursal)
        Assert.Equal(l_int_idCliente, l_obj_equipo.a_int_id_tercero)
        Assert.Equal(130.0, l_obj_equipo.a_dbl_horometroActual)
    End Sub

    <Fact>
    Public Sub MOV_4_historialDeMovimientosYQuienTieneElEquipo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_intV_terceros() As Integer = {Datos.f_int_tercero("A " & l_str_marca), Datos.f_int_tercero("B " & l_str_marca)}
        Dim l_intV_sucursales() As Integer = {Datos.f_int_sucursal(l_intV_terceros(0), "SA " & l_str_marca), Datos.f_int_sucursal(l_intV_terceros(1), "SB " & l_str_marca)}
        Dim l_int_idModelo As Integer = f_int_modelo("Bomba " & l_str_marca, False)
        Dim l_int_idEquipo1 As Integer = f_int_equipo(l_intV_sucursales(0), "M1" & l_str_marca, 0, l_int_idModelo)
        Dim l_int_idEquipo2 As Integer = f_int_equipo(l_intV_sucursales(0), "M2" & l_str_marca, 0, l_int_idModelo)
        ' El equipo 1 va de A a B y vuelve a A; el 2 va de A a B.
        Dim l_intV_destinos() As Integer = {0, 1, 0}
        For i As Integer = 0 To 2
            Assert.Equal("", Equipo.f_str_registrarMovimientoHaciaSucursal(New equ_equipo(l_int_idEquipo1, c_int_usuario), l_intV_terceros(l_intV_destinos(i)), l_intV_sucursales(l_intV_destinos(i)), 0,
                                                                            s_dat_base.AddDays(i * 5), "", c_int_usuario))
        Next
        For i As Integer = 0 To 1
            Assert.Equal("", Equipo.f_str_registrarMovimientoHaciaSucursal(New equ_equipo(l_int_idEquipo2, c_int_usuario), l_intV_terceros(i), l_intV_sucursales(i), 0,
                                                                            s_dat_base.AddDays(i * 3), "", c_int_usuario))
        Next

        Dim l_dtt As DataTable = Equipo.f_dtt_movimientoEquipo(l_int_idEquipo1)
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.EndsWith("SA " & l_str_marca, l_dtt.Rows(0)("origen").ToString)
        Assert.EndsWith("SB " & l_str_marca, l_dtt.Rows(0)("destino").ToString)
        Assert.Equal("5", l_dtt.Rows(0)("dias"))
        Assert.EndsWith("SA " & l_str_marca, l_dtt.Rows(1)("destino").ToString)
        Dim l_dtt_equipos As New DataTable
        l_dtt_equipos.Columns.Add("id_ObjImagen", GetType(Integer))
        l_dtt_equipos.Rows.Add(l_int_idEquipo1)
        l_dtt_equipos.Rows.Add(l_int_idEquipo2)
        l_dtt = Equipo.f_dtt_movimientoEquipo(l_dtt_equipos)
        Assert.Equal(3, l_dtt.Rows.Count)
        Assert.Equal("3", l_dtt.Select("id_=" & l_int_idEquipo2)(0)("dias"))

        ' Quién lo tiene: el préstamo de la última traza y el equipo en que está montado.
        Assert.Equal(0, Equipo.f_int_idPrestamo(l_int_idEquipo1, "01"))
        Assert.Equal(0, Equipo.f_int_idEquipoEnMontaje(l_int_idEquipo1, "01"))
        Dim l_obj_prestamo As New equ_prestamo(c_int_usuario)
        l_obj_prestamo.a_dat_fechaPrestamo_ff = s_dat_base.AddDays(12)
        Assert.Equal("", l_obj_prestamo.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_traza As New equ_trazabilidad(c_int_usuario)
        l_obj_traza.a_int_id_equipo = l_int_idEquipo1
        l_obj_traza.a_int_id_prestamo = l_obj_prestamo.a_int_id
        l_obj_traza.a_dat_fecha_ff = s_dat_base.AddDays(12)
        Assert.Equal("", l_obj_traza.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Assert.Equal(l_obj_prestamo.a_int_id, Equipo.f_int_idPrestamo(l_int_idEquipo1, "01"))
        Assert.Equal("equipoEnPrestamo", Equipo.f_str_equipoAptoMontar(l_int_idEquipo1, "01"))
        Assert.Equal("", Equipo.f_str_registrarMontaje(New equ_equipo(l_int_idEquipo2, c_int_usuario), l_int_idEquipo1, 0, 0, l_intV_terceros(1), l_intV_sucursales(1), s_dat_base.AddDays(13), "", c_int_usuario))
        Assert.Equal(l_int_idEquipo1, Equipo.f_int_idEquipoEnMontaje(l_int_idEquipo2, "01"))
    End Sub
#End Region

#Region "Horómetros"
    <Fact>
    Public Sub HOR_1_registraLecturasPorCadaFormaYLasValida()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Patio " & l_str_marca)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "H" & l_str_marca, 0, f_int_modelo("Tractor " & l_str_marca, True))
        Dim l_obj_doc As New doc_documento_ot(c_int_usuario)
        Assert.Equal("", l_obj_doc.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into equ_estadoEquipo (eid, estadoEquipo, estadoEquipo_codigo) values ('01', 'Operativo', 'OP" & l_str_marca & "')")
        Dim l_int_idEstado As Integer = CInt(equ_estadoEquipo.f_dttequ_estadoEquipos("estadoEquipo_codigo='OP" & l_str_marca & "'", "", "id", "01").Rows(0)(0))
        Dim d As Date = s_dat_base

        ' Cada forma en que las páginas registran una lectura.
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 100.0, d.AddDays(1), c_int_usuario))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 150.0, d.AddDays(2), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 200.0, d.AddDays(3), c_int_usuario, enu_tipoTraza.horometroEquipo, "Ronda"))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 250.0, d.AddDays(4), c_int_usuario, l_obj_doc.a_int_id))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 0, 300.0, d.AddDays(5), c_int_usuario))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 0, 350.0, d.AddDays(6), c_int_usuario, enu_tipoTraza.iniciaTurno, "Turno"))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 0, 400.0, d.AddDays(7), c_int_usuario, enu_tipoTraza.finTurno, "Fin", l_obj_doc.a_int_id))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 0, 450.0, d.AddDays(8), c_int_usuario, enu_tipoTraza.horometroEquipo, "", 0, 0))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 0, 500.0, d.AddDays(9), c_int_usuario, enu_tipoTraza.horometroEquipo, "", 0, 0, l_int_idEstado))
        Dim l_dtt As DataTable = f_dtt_trazas(l_int_id)
        Assert.Equal("0,7,7,0,0,1,2,7,7", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id_tipoTrazabilidad").ToString)))
        Assert.Equal("Hrs: 250", l_dtt.Rows(3)("trazabilidad"))
        Assert.Equal(l_obj_doc.a_int_id, CInt(l_dtt.Rows(6)("id_documento")))
        ' Corregir una lectura la deja con su tipo.
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, CInt(l_dtt.Rows(1)("id")), 160.0, d.AddDays(2), c_int_usuario, 0))
        Dim l_obj_traza As New equ_trazabilidad(CInt(l_dtt.Rows(1)("id")), c_int_usuario)
        Assert.Equal(160.0, l_obj_traza.a_dbl_horometro)
        Assert.Equal(7, l_obj_traza.a_int_id_tipoTrazabilidad)
        Dim l_obj_equipo As New equ_equipo(l_int_id, c_int_usuario)
        Assert.Equal(500.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(d.AddDays(9), l_obj_equipo.a_dat_ultimaLectura_fh)
        Assert.Equal(l_int_idEstado, l_obj_equipo.a_int_id_estadoEquipo)

        ' Una lectura atrasada válida queda como traza y no cambia el horómetro del equipo.
        Assert.Equal("", Equipo.f_str_horometroValido(180.0, l_int_id, d.AddDays(2).AddHours(5)))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 180.0, d.AddDays(2).AddHours(5), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Assert.Equal(500.0, New equ_equipo(l_int_id, c_int_usuario).a_dbl_horometroActual)
        ' Menor que una lectura anterior o con fecha futura: no se registra.
        Assert.Equal("horometroInvalido", Equipo.f_str_actualizarHorometro(l_int_id, 170.0, d.AddDays(5), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_horometroValido(600.0, l_int_id, Now.AddDays(1)))
        Assert.Equal(10, f_dtt_trazas(l_int_id).Rows.Count)
    End Sub

    <Fact>
    Public Sub HOR_1_laLecturaReplanificaLasVisitasPorTrabajoDelContrato()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idCliente, "Finca " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Cosechadora " & l_str_marca, True)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "V" & l_str_marca, 0, l_int_idModelo)
        Dim l_obj_tempario As New cat_catalogo_tempario(c_int_usuario)
        l_obj_tempario.a_str_catalogo = "Servicio 250 " & l_str_marca
        l_obj_tempario.a_int_periodoHoras = 250
        Assert.Equal("", l_obj_tempario.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into [cat_catalogo.equipo_catalogo.tempario] (eid, [id_catalogo.equipo], [id_catalogo.tempario]) values ('01', " & l_int_idModelo & ", " & l_obj_tempario.a_int_id & ")")
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 1000.0, s_dat_base, c_int_usuario, enu_tipoTraza.horometroEquipo))
        Dim l_obj_contrato As New cnt_contrato(c_int_usuario)
        l_obj_contrato.a_str_contrato = "Contrato " & l_str_marca
        l_obj_contrato.a_int_id_tercero = l_int_idCliente
        l_obj_contrato.a_dat_fechaInicio_ff = s_dat_base.Date.AddDays(-10)
        l_obj_contrato.a_dat_fechaFin_ff = Today.AddYears(1)
        Assert.Equal("", l_obj_contrato.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_detalle As New cnt_contratoDetalleVisita(c_int_usuario)
        l_obj_detalle.a_int_id_contrato = l_obj_contrato.a_int_id
        l_obj_detalle.a_bol_porTrabajo = True
        l_obj_detalle.a_dat_fecha_ff = l_obj_contrato.a_dat_fechaInicio_ff
        Assert.Equal("", l_obj_detalle.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_contratoEquipo As New cnt_contratoEquipo(c_int_usuario)
        l_obj_contratoEquipo.a_int_id_contrato = l_obj_contrato.a_int_id
        l_obj_contratoEquipo.a_int_id_contratoDetalleVisita = l_obj_detalle.a_int_id
        l_obj_contratoEquipo.a_int_id_equipo = l_int_id
        l_obj_contratoEquipo.a_dat_fecha_ff = l_obj_contrato.a_dat_fechaInicio_ff
        l_obj_contratoEquipo.a_dbl_promedio = 10
        Assert.Equal("", l_obj_contratoEquipo.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("update cnt_contratoEquipo set manejahorometro = 1 where id = " & l_obj_contratoEquipo.a_int_id)
        Dim l_obj_visita As New cnt_visitaFija(c_int_usuario)
        l_obj_visita.a_int_id_contratoEquipo = l_obj_contratoEquipo.a_int_id
        l_obj_visita.a_int_id_contratoDetalleVisita = l_obj_detalle.a_int_id
        l_obj_visita.a_int_id_catalogo_tempario = l_obj_tempario.a_int_id
        l_obj_visita.a_bol_esPorTrabajo = True
        l_obj_visita.a_dbl_horometro = 1250
        l_obj_visita.a_dat_fecha_ff = s_dat_base.Date.AddDays(25)
        Assert.Equal("", l_obj_visita.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))

        Datos.s_config("con", "actualizarVisitas", "7")
        Try
            Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 1200.0, s_dat_base.AddDays(10), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Finally
            tablas.f_dtt_ejecutarcomando("delete from gen_config where eid='01' and modulo='con' and config='actualizarVisitas'")
        End Try
        Assert.False(New cnt_visitaFija(l_obj_visita.a_int_id, c_int_usuario).a_bol_active)
        Dim l_dtt As DataTable = cnt_visitaFija.f_dttcnt_visitaFijas("active=1 and id_contratoEquipo=" & l_obj_contratoEquipo.a_int_id, "fecha_ff", "horometro, fecha_ff", "01")
        Assert.True(l_dtt.Rows.Count > 0)
        Assert.Equal(1250.0, CDbl(l_dtt.Rows(0)("horometro")))
        Assert.Equal(s_dat_base.Date.AddDays(15), CDate(l_dtt.Rows(0)("fecha_ff")).Date)
    End Sub

    <Fact>
    Public Sub HOR_2_eliminaUnaLecturaYDevuelveElHorometroAnterior()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Patio " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Cargador " & l_str_marca, True)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "D" & l_str_marca, 0, l_int_idModelo)
        For i As Integer = 1 To 3
            Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, i * 100.0, s_dat_base.AddDays(i), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Next
        Dim l_dtt As DataTable = f_dtt_trazas(l_int_id)
        ' Una lectura intermedia solo se desactiva.
        Assert.Equal("", Equipo.f_str_eliminarTraza(CInt(l_dtt.Rows(1)("id")), l_int_id, c_int_usuario))
        Assert.False(New equ_trazabilidad(CInt(l_dtt.Rows(1)("id")), c_int_usuario).a_bol_active)
        Assert.Equal(300.0, New equ_equipo(l_int_id, c_int_usuario).a_dbl_horometroActual)
        ' La última: el equipo vuelve a la lectura anterior que sigue activa.
        Assert.Equal("", Equipo.f_str_eliminarTraza(CInt(l_dtt.Rows(2)("id")), l_int_id, c_int_usuario))
        Dim l_obj_equipo As New equ_equipo(l_int_id, c_int_usuario)
        Assert.Equal(100.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(s_dat_base.AddDays(1), l_obj_equipo.a_dat_ultimaLectura_fh)
        ' Corregida la lectura equivocada, la nueva vuelve a ser la última.
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 250.0, s_dat_base.AddDays(4), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Assert.Equal(250.0, New equ_equipo(l_int_id, c_int_usuario).a_dbl_horometroActual)

        ' La única lectura de un equipo no se puede eliminar.
        Dim l_int_id2 As Integer = f_int_equipo(l_int_idSucursal, "D2" & l_str_marca, 0, l_int_idModelo)
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id2, 80.0, s_dat_base, c_int_usuario, enu_tipoTraza.horometroEquipo))
        Dim l_int_idTraza As Integer = CInt(f_dtt_trazas(l_int_id2).Rows(0)("id"))
        Assert.Equal("horometroNoEliminable", Equipo.f_str_eliminarTraza(l_int_idTraza, l_int_id2, c_int_usuario))
        Assert.True(New equ_trazabilidad(l_int_idTraza, c_int_usuario).a_bol_active)
    End Sub

    <Fact>
    Public Sub HOR_3_importaLecturasDeUnArchivo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Patio " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Grupo " & l_str_marca, True)
        Dim l_int_id1 As Integer = f_int_equipo(l_int_idSucursal, "I1" & l_str_marca, 0, l_int_idModelo)
        Dim l_int_id2 As Integer = f_int_equipo(l_int_idSucursal, "I2" & l_str_marca, 0, l_int_idModelo)
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id2, 900.0, s_dat_base.AddDays(5), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("serial", GetType(String))
        l_dtt.Columns.Add("horometro", GetType(Double))
        l_dtt.Columns.Add("fecha", GetType(Date))
        l_dtt.Rows.Add("I1" & l_str_marca, 120.0, s_dat_base.AddDays(1))
        l_dtt.Rows.Add("I2" & l_str_marca, 950.0, s_dat_base.AddDays(6))
        l_dtt.Rows.Add("I2" & l_str_marca, 100.0, s_dat_base.AddDays(7))
        l_dtt.Rows.Add("NO" & l_str_marca, 10.0, s_dat_base)

        Dim l_strV_lineas() As String = Equipo.f_str_actualizarHorometrosMasivo(l_dtt, "01", c_int_usuario).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Linea 1: Procesado", l_strV_lineas(0))
        Assert.Equal("Linea 2: Procesado", l_strV_lineas(1))
        Assert.Equal("Linea 3: SERIAL [I2" & l_str_marca & "] Horometro invalido", l_strV_lineas(2))
        Assert.StartsWith("Linea 4: SERIAL [NO" & l_str_marca & "] Equipo no encontrado", l_strV_lineas(3))
        Assert.Equal(120.0, New equ_equipo(l_int_id1, c_int_usuario).a_dbl_horometroActual)
        Assert.Equal(950.0, New equ_equipo(l_int_id2, c_int_usuario).a_dbl_horometroActual)
        Dim l_dtt_traza As DataTable = f_dtt_trazas(l_int_id2, "id_tipoTrazabilidad=7 and trazabilidad='horometroImportado'")
        Assert.Equal(1, l_dtt_traza.Rows.Count)
        Assert.Equal(s_dat_base.AddDays(6), CDate(l_dtt_traza.Rows(0)("fecha_ff")))
    End Sub

    <Fact>
    Public Sub HOR_4_registraOverhaulReiniciaElHorometroYMuestraLosCiclos()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Patio " & l_str_marca)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "O" & l_str_marca, 0, f_int_modelo("Motor " & l_str_marca, True))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 1500.0, s_dat_base.AddDays(1), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_id
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_dat_fecha As Date = s_dat_base.AddDays(2)

        ' Reparación mayor con reinicio: se cierra el ciclo y empieza uno nuevo en 0.
        Assert.Equal("", Equipo.f_str_registrarOverhall(l_int_id, l_obj_ot.a_int_id, True, True, True, 1600.0, 0.0, l_dat_fecha, "Overhaul " & l_str_marca, c_int_usuario, Datos.c_str_uid, "01"))
        Dim l_obj_equipo As New equ_equipo(l_int_id, c_int_usuario)
        Assert.Equal(0.0, l_obj_equipo.a_dbl_horometroActual)
        Dim l_dtt_ciclos As DataTable = Equipo.f_dtt_ciclosHorometro(l_int_id)
        Assert.Equal(1, l_dtt_ciclos.Rows.Count)
        Assert.Equal(1, CInt(l_dtt_ciclos.Rows(0)("nciclo")))
        Dim l_dtt_trazas As DataTable = f_dtt_trazas(l_int_id, "id_tipoTrazabilidad=12")
        Assert.Equal("1600:0,0:" & CInt(l_dtt_ciclos.Rows(0)("id")), String.Join(",", l_dtt_trazas.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("horometro")) & ":" & r("id_cicloHorometro").ToString)))
        Dim l_dtt_overhaul As DataTable = Equipo.f_dtt_overHaults(l_int_id)
        Assert.Equal("Lectura: 1600 Hrs.", l_dtt_overhaul.Rows(0)("overhall"))
        Assert.Equal(l_obj_ot.a_int_id, CInt(l_dtt_overhaul.Rows(0)("id_documento.ot")))
        Assert.Equal(CInt(l_dtt_ciclos.Rows(0)("id")), Equipo.f_obj_overhallExistenteOT(l_obj_ot.a_int_id, "01").a_int_id)
        Assert.Null(Equipo.f_obj_overhallExistenteOT(-1, "01"))

        ' En el ciclo nuevo una lectura menor que las del anterior es válida.
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 300.0, s_dat_base.AddDays(3), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Assert.Equal(300.0, New equ_equipo(l_int_id, c_int_usuario).a_dbl_horometroActual)
        ' Un segundo cambio de horómetro sin reparación: cierra el ciclo 1 en 300 y abre el 2 en 50.
        Assert.Equal("", Equipo.f_str_registrarOverhall(l_int_id, 0, False, False, True, 300.0, 50.0, s_dat_base.AddDays(4), "Cambio de tablero", c_int_usuario, Datos.c_str_uid, "01"))
        l_dtt_ciclos = Equipo.f_dtt_ciclosHorometro(l_int_id)
        Assert.Equal("0:300:300,50:50:0", String.Join(",", l_dtt_ciclos.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("horometroInicial")) & ":" & CDbl(r("horometroFinal")) & ":" & CDbl(r("horas")))))
        Assert.Equal(1, Equipo.f_dtt_overHaults(l_int_id).Rows.Count)
        Assert.Equal(300.0, Equipo.f_dbl_horometroAcumulado(New equ_equipo(l_int_id, c_int_usuario)))
    End Sub
#End Region

#Region "Variables"
    <Fact>
    Public Sub VAR_1_registraLasVariablesDeUnReporteYSuHorometro()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Patio " & l_str_marca)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "R" & l_str_marca, 0, f_int_modelo("Turbina " & l_str_marca, True))
        Dim l_int_idSeccion As Integer = f_int_seccion("Condición " & l_str_marca, 1)
        Dim l_int_idPresion As Integer = f_int_atributo("Presión " & l_str_marca, l_int_idSeccion, True, 2)
        Dim l_int_idTemperatura As Integer = f_int_atributo("Temperatura " & l_str_marca, l_int_idSeccion, True, 2)
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_id
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_reporte As New ort_reporteTecnico(c_int_usuario)
        l_obj_reporte.a_str_reporteTecnico = "Reporte " & l_str_marca
        Assert.Equal("", l_obj_reporte.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_programacion As New ort_programacion(c_int_usuario)
        l_obj_programacion.a_int_id_reporteTecnico = l_obj_reporte.a_int_id
        l_obj_programacion.a_int_id_documento_ot = l_obj_ot.a_int_id
        Assert.Equal("", l_obj_programacion.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_dtt_variables As New DataTable
        l_dtt_variables.Columns.Add("atributo", GetType(Integer))
        l_dtt_variables.Columns.Add("equipoAtributo", GetType(String))
        l_dtt_variables.Rows.Add(l_int_idPresion, "30")
        l_dtt_variables.Rows.Add(l_int_idTemperatura, "80")

        ' El reporte deja la lectura ligada a él y los valores del reporte y la OT.
        Assert.Equal("", New Variables().f_str_registrarVariables(l_dtt_variables, l_int_id, l_obj_reporte.a_int_id, l_obj_ot.a_int_id, 300, s_dat_base, c_int_usuario, "01", Datos.c_str_uid))
        Dim l_dtt_traza As DataTable = f_dtt_trazas(l_int_id, "id_reporteTecnico=" & l_obj_reporte.a_int_id)
        Assert.Equal(1, l_dtt_traza.Rows.Count)
        Assert.Equal(300.0, CDbl(l_dtt_traza.Rows(0)("horometro")))
        Dim l_dtt As DataTable = equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & l_int_id & " and id_reporteTecnico=" & l_obj_reporte.a_int_id & " and [id_documento.ot]=" & l_obj_ot.a_int_id, "id_atributo", "id_atributo, equipoAtributo", "01")
        Assert.Equal("30,80", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("equipoAtributo").ToString)))
        ' Corregido el reporte, la misma traza toma la nueva lectura.
        Assert.Equal("", New Variables().f_str_registrarVariables(l_dtt_variables, l_int_id, l_obj_reporte.a_int_id, l_obj_ot.a_int_id, 320, s_dat_base, c_int_usuario, "01", Datos.c_str_uid))
        Assert.Equal(320.0, New equ_trazabilidad(CInt(l_dtt_traza.Rows(0)("id")), c_int_usuario).a_dbl_horometro)
        Assert.Equal(320.0, New equ_equipo(l_int_id, c_int_usuario).a_dbl_horometroActual)
        ' Sin fecha no se registra nada.
        Assert.Equal("verificarInformacion", New Variables().f_str_registrarVariables(l_dtt_variables, l_int_id, l_obj_reporte.a_int_id, l_obj_ot.a_int_id, 330, #1/1/1900#, c_int_usuario, "01", Datos.c_str_uid))

        ' Una variable suelta con su lectura y el estado del equipo.
        tablas.f_dtt_ejecutarcomando("insert into equ_estadoEquipo (eid, estadoEquipo, estadoEquipo_codigo) values ('01', 'Alerta', 'AL" & l_str_marca & "')")
        Dim l_int_idEstado As Integer = CInt(equ_estadoEquipo.f_dttequ_estadoEquipos("estadoEquipo_codigo='AL" & l_str_marca & "'", "", "id", "01").Rows(0)(0))
        Assert.Equal("", Equipo.f_str_regVariables(l_int_id, s_dat_base.AddDays(1), "PRES", 350, 32.5, l_int_idPresion, c_int_usuario, l_int_idEstado, Datos.c_str_uid, "01"))
        Assert.Equal("32.5", equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & l_int_id & " and id_reporteTecnico=0", "", "equipoAtributo", "01").Rows(0)(0))
        Dim l_obj_equipo As New equ_equipo(l_int_id, c_int_usuario)
        Assert.Equal(350.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(l_int_idEstado, l_obj_equipo.a_int_id_estadoEquipo)
    End Sub

    <Fact>
    Public Sub VAR_2_muestraVariablesCaracteristicasYRespuestasDeLista()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Patio " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Caldera " & l_str_marca, True)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "W" & l_str_marca, 0, l_int_idModelo)
        Dim l_int_idSeccion1 As Integer = f_int_seccion("Motor " & l_str_marca, 1)
        Dim l_int_idSeccion2 As Integer = f_int_seccion("Placa " & l_str_marca, 2)
        Dim l_int_idPresion As Integer = f_int_atributo("Presión " & l_str_marca, l_int_idSeccion1, True, 2, 10, 50)
        Dim l_int_idNivel As Integer = f_int_atributo("Nivel " & l_str_marca, l_int_idSeccion1, True, 2)
        Dim l_int_idColor As Integer = f_int_atributo("Color " & l_str_marca, l_int_idSeccion2, False, 1)
        Dim l_int_idVoltaje As Integer = f_int_atributo("Voltaje " & l_str_marca, l_int_idSeccion2, False, 1)
        s_atributoModelo(l_int_idModelo, l_int_idPresion, 1)
        s_atributoModelo(l_int_idModelo, l_int_idNivel, 2)
        s_atributoModelo(l_int_idModelo, l_int_idColor, 1, "Rojo")
        s_atributoModelo(l_int_idModelo, l_int_idVoltaje, 2, "220")
        Assert.Equal("", Equipo.f_str_regVariables(l_int_id, s_dat_base, "", 100, 20, l_int_idPresion, c_int_usuario, 0, Datos.c_str_uid, "01"))
        Assert.Equal("", Equipo.f_str_regVariables(l_int_id, s_dat_base.AddDays(1), "", 110, 25, l_int_idPresion, c_int_usuario, 0, Datos.c_str_uid, "01"))
        Assert.Equal("", Equipo.f_str_regVariables(l_int_id, s_dat_base.AddDays(1), "", 110, 3, l_int_idNivel, c_int_usuario, 0, Datos.c_str_uid, "01"))
        Dim l_obj_color As New equ_equipoAtributo(c_int_usuario)
        l_obj_color.a_int_id_equipo = l_int_id
        l_obj_color.a_int_id_atributo = l_int_idColor
        l_obj_color.a_str_equipoAtributo = "Azul"
        l_obj_color.a_dat_fecha_ff = s_dat_base
        Assert.Equal("", l_obj_color.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))

        ' Las variables del modelo con su último valor; los límites del catálogo si el modelo no tiene.
        Dim l_dtt As DataTable = Equipo.f_dtt_variables(l_int_id, "01")
        Assert.Equal(2, l_dtt.Rows.Count)
        Dim l_dtr As DataRow = l_dtt.Select("id_atributo=" & l_int_idPresion)(0)
        Assert.Equal(25.0, CDbl(l_dtr("ultimovalor")))
        Assert.Equal(25.0, CDbl(l_dtr("valor")))
        Assert.Equal(50.0, CDbl(l_dtr("valormaximo")))
        Assert.Equal(s_dat_base.AddDays(1).ToString("dd/MM/yyyy"), l_dtr("fecha_ff"))
        ' Agrupadas: una fila de sección (-1) y sus variables con sangría.
        l_dtt = Equipo.f_dtt_variablesAgrupadas(l_int_id, "01", c_int_usuario)
        Assert.Equal(3, l_dtt.Rows.Count)
        Assert.Equal(-1, CInt(l_dtt.Rows(0)("id")))
        Assert.Equal(("Motor " & l_str_marca).ToUpper, l_dtt.Rows(0)("cat_atributo_atributo"))
        Assert.Equal(Miscelanea.f_str_espacios(3) & "Presión " & l_str_marca, l_dtt.Rows(1)("cat_atributo_atributo"))
        ' Las lecturas de una variable, con o sin rango de fechas.
        Assert.Equal(2, Equipo.f_dtt_variablesEditables(#1/1/1900#, #1/1/1900#, l_int_idPresion, l_int_id, "01").Rows.Count)
        l_dtt = Equipo.f_dtt_editarVariables(s_dat_base.AddHours(1), s_dat_base.AddDays(2), l_int_idPresion, l_int_id, "01", c_int_usuario)
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(25.0, CDbl(l_dtt.Rows(0)("valor")))

        ' Las características: cabecera de sección, el valor guardado o nada.
        l_dtt = Equipo.f_dtt_caracteristicas(l_int_id, "01")
        Assert.Equal("Placa " & l_str_marca, l_dtt.Rows(0)("cat_atributo_atributo"))
        Assert.Equal("Azul", l_dtt.Select("id_atributo=" & l_int_idColor)(0)("valor"))
        Assert.Equal("", l_dtt.Select("id_atributo=" & l_int_idVoltaje)(0)("valor"))
        Assert.Equal("220", l_dtt.Select("id_atributo=" & l_int_idVoltaje)(0)("valorDefecto"))

        ' Las respuestas de una lista de chequeo en una OT.
        Dim l_obj_lista As New cat_pruebaCheckList(c_int_usuario)
        l_obj_lista.a_str_pruebaCheckList = "Lista " & l_str_marca
        Assert.Equal("", l_obj_lista.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        For Each l_intV() As Integer In {New Integer() {l_int_idColor, 1}, New Integer() {l_int_idVoltaje, 2}, New Integer() {l_int_idPresion, 1}}
            Dim l_obj_pregunta As New cat_pruebaCheckList_atributo(c_int_usuario)
            l_obj_pregunta.a_int_id_pruebaCheckList = l_obj_lista.a_int_id
            l_obj_pregunta.a_int_id_atributo = l_intV(0)
            l_obj_pregunta.a_int_orden = l_intV(1)
            Assert.Equal("", l_obj_pregunta.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Next
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_id
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_respuesta As New equ_equipoAtributo(c_int_usuario)
        l_obj_respuesta.a_int_id_equipo = l_int_id
        l_obj_respuesta.a_int_id_atributo = l_int_idColor
        l_obj_respuesta.a_int_id_documento_ot = l_obj_ot.a_int_id
        l_obj_respuesta.a_int_id_pruebaCheckList = l_obj_lista.a_int_id
        l_obj_respuesta.a_str_equipoAtributo = "Verde"
        Assert.Equal("", l_obj_respuesta.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        l_dtt = Equipo.f_dtt_variablesChecklist(l_int_id, l_obj_ot.a_int_id, "01", l_obj_lista.a_int_id)
        Assert.Equal("Placa " & l_str_marca & "|Color " & l_str_marca & "=Verde|Voltaje " & l_str_marca & "=",
                     String.Join("|", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("cat_atributo_atributo").ToString & If(IsDBNull(r("id_atributo")) OrElse CInt(r("id_atributo")) = l_int_idSeccion2, "", "=" & r("valor").ToString))))
        l_dtt = Equipo.f_dtt_variablesChecklistEquipo(l_int_id, l_obj_ot.a_int_id, "01", l_obj_lista.a_int_id)
        Assert.Equal("Motor " & l_str_marca & "|Presión " & l_str_marca & "|Placa " & l_str_marca & "|Color " & l_str_marca & "|Voltaje " & l_str_marca,
                     String.Join("|", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("cat_atributo_atributo").ToString)))
    End Sub
#End Region

#Region "Producción"
    <Fact>
    Public Sub PRO_1_registraCorrigeYEliminaTurnos()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Mina " & l_str_marca)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "T" & l_str_marca, 0, f_int_modelo("Volqueta " & l_str_marca, True))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 1000.0, s_dat_base, c_int_usuario, enu_tipoTraza.horometroEquipo))
        Dim d As Date = s_dat_base.Date
        Assert.Equal("", Produccion.f_str_guardarTurno(l_int_id, d.AddDays(1).AddHours(6), d.AddDays(1).AddHours(14), 1000, 1008, "Turno A", 0, 0, c_int_usuario, "01"))
        Assert.Equal("", Produccion.f_str_guardarTurno(l_int_id, d.AddDays(2).AddHours(6), d.AddDays(2).AddHours(14), 1008, 1016, "Turno B", 0, 0, c_int_usuario, "01"))
        Dim l_dtt As DataTable = f_dtt_trazas(l_int_id, "id_tipoTrazabilidad in (1,2)")
        Assert.Equal("1:1000,2:1008,1:1008,2:1016", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id_tipoTrazabilidad").ToString & ":" & CDbl(r("horometro")))))
        Assert.Equal("Turno A", l_dtt.Rows(1)("trazabilidad"))
        Assert.Equal(1016.0, New equ_equipo(l_int_id, c_int_usuario).a_dbl_horometroActual)

        ' Corregir el primer turno cambia sus dos trazas.
        Assert.Equal("", Produccion.f_str_guardarTurno(l_int_id, d.AddDays(1).AddHours(6), d.AddDays(1).AddHours(13), 1000, 1007, "Corregido", CInt(l_dtt.Rows(0)("id")), CInt(l_dtt.Rows(1)("id")), c_int_usuario, "01"))
        Dim l_obj_fin As New equ_trazabilidad(CInt(l_dtt.Rows(1)("id")), c_int_usuario)
        Assert.Equal(1007.0, l_obj_fin.a_dbl_horometro)
        Assert.Equal(d.AddDays(1).AddHours(13), l_obj_fin.a_dat_fecha_ff)
        Assert.Equal(2, l_obj_fin.a_int_id_tipoTrazabilidad)

        ' Eliminar el segundo turno desactiva sus trazas.
        Assert.Equal("", Produccion.f_str_eliminarTurno(CInt(l_dtt.Rows(2)("id")), CInt(l_dtt.Rows(3)("id")), "01", c_int_usuario))
        Assert.Equal(2, f_dtt_trazas(l_int_id, "id_tipoTrazabilidad in (1,2)").Rows.Count)
        ' Un turno que empieza en el futuro no se registra.
        Assert.Equal("horometroInvalido", Produccion.f_str_guardarTurno(l_int_id, Now.AddDays(1), Now.AddDays(1).AddHours(8), 1020, 1028, "", 0, 0, c_int_usuario, "01"))
        Assert.Equal(2, f_dtt_trazas(l_int_id, "id_tipoTrazabilidad in (1,2)").Rows.Count)
    End Sub

    <Fact>
    Public Sub PRO_2_registraUnEventoConSusTrazasEstadosEInsumosYLoElimina()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idTercero As Integer = Datos.f_int_tercero("Dueño " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idTercero, "Planta " & l_str_marca)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "F" & l_str_marca, 0, f_int_modelo("Molino " & l_str_marca, True))
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 2000.0, s_dat_base, c_int_usuario, enu_tipoTraza.horometroEquipo))
        Dim d As Date = s_dat_base.Date.AddDays(1)
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_id
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim f_obj_evento = Function(p_dat_inicio As Date, p_dat_fin As Date, p_str_nombre As String) As dis_evento
                               Dim l_obj As New dis_evento(c_int_usuario)
                               l_obj.a_int_id_equipo = l_int_id
                               l_obj.a_dat_fechaHoraInicio_ff = p_dat_inicio
                               l_obj.a_dat_duracion_hh = p_dat_fin
                               Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
                               tablas.f_dtt_ejecutarcomando("update dis_evento set evento = '" & p_str_nombre & "', codigo = '" & p_str_nombre & "' where id = " & l_obj.a_int_id)
                               Return l_obj
                           End Function
        Dim l_obj_evento As dis_evento = f_obj_evento(d.AddHours(10), d.AddHours(14), "Parada " & l_str_marca)
        Dim l_obj_abierto As dis_evento = f_obj_evento(d.AddDays(1).AddHours(8), #1/1/1900#, "Abierto " & l_str_marca)

        ' Cruces y consultas de los eventos.
        Dim l_obj_cruce As New dis_evento(c_int_usuario)
        l_obj_cruce.a_int_id_equipo = l_int_id
        l_obj_cruce.a_dat_fechaHoraInicio_ff = d.AddHours(12)
        l_obj_cruce.a_dat_duracion_hh = d.AddHours(16)
        Assert.Equal("Parada " & l_str_marca, Produccion.f_str_CruceEvento(l_obj_cruce, "01"))
        l_obj_cruce.a_dat_fechaHoraInicio_ff = d.AddHours(14)
        Assert.Equal("", Produccion.f_str_CruceEvento(l_obj_cruce, "01"))
        Assert.Equal(l_obj_abierto.a_int_id, CInt(Produccion.f_dtt_eventosAbiertosEquipo(l_int_id.ToString, "01").Rows(0)("id")))
        Assert.Equal(1, Produccion.f_dtt_eventosAbiertosEquipo(l_int_id.ToString, d, Now, "01").Rows.Count)
        Assert.Equal(0, Produccion.f_dtt_eventosAbiertosEquipoDistintoAActual(l_int_id.ToString, "01", l_obj_abierto.a_int_id).Rows.Count)
        Assert.True(Produccion.f_bol_tieneEventoResgitradoCodigo("Parada " & l_str_marca, 0))
        Assert.False(Produccion.f_bol_tieneEventoResgitradoCodigo("Parada " & l_str_marca, l_obj_evento.a_int_id))
        tablas.f_dtt_ejecutarcomando("insert into dis_motivoEvento (eid, motivoEvento, esFalla) values ('01', 'Rotura " & l_str_marca & "', 1)")
        Assert.True(Produccion.f_bln_motivoEsFalla(CInt(dis_motivoEvento.f_dttdis_motivoEventos("motivoEvento='Rotura " & l_str_marca & "'", "", "id", "01").Rows(0)(0))))

        ' La traza del evento; registrarla de nuevo la corrige.
        Assert.Equal("", Produccion.f_str_crearTrazaEvento(l_obj_evento, 2010, c_int_usuario, l_obj_ot.a_int_id, Datos.c_str_uid, "01"))
        Assert.Equal("", Produccion.f_str_crearTrazaEvento(l_obj_evento, 2012, c_int_usuario, l_obj_ot.a_int_id, Datos.c_str_uid, "01"))
        Dim l_dtt As DataTable = f_dtt_trazas(l_int_id, "id_evento=" & l_obj_evento.a_int_id)
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(7, CInt(l_dtt.Rows(0)("id_tipoTrazabilidad")))
        Assert.Equal(2012.0, Produccion.f_dbl_horometroEvento(l_obj_evento.a_int_id, "01"))
        Assert.Equal(l_obj_ot.a_int_id, CInt(Produccion.f_int_otEvento(l_obj_evento.a_int_id, "01")))
        Assert.Equal(2012.0, New equ_equipo(l_int_id, c_int_usuario).a_dbl_horometroActual)
        ' En alquiler: una traza al inicio y otra de retiro al final, en la sucursal de la línea.
        Dim l_obj_detalle As New equ_detalleAlquiler(c_int_usuario)
        l_obj_detalle.a_int_id_equipo = l_int_id
        l_obj_detalle.a_int_id_sucursal = l_int_idSucursal
        l_obj_detalle.a_int_id_tercero = l_int_idTercero
        Assert.Equal("", l_obj_detalle.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_evento2 As dis_evento = f_obj_evento(d.AddHours(16), d.AddHours(20), "Standby " & l_str_marca)
        Assert.Equal("", Produccion.f_str_crearTrazaEvento(l_obj_evento2, 2020, c_int_usuario, 0, Datos.c_str_uid, "01", l_obj_detalle.a_int_id, 2025))
        l_dtt = f_dtt_trazas(l_int_id, "id_evento=" & l_obj_evento2.a_int_id)
        Assert.Equal("1:2020,2:2025", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id_tipoTrazabilidad").ToString & ":" & CDbl(r("horometro")))))
        Assert.Equal(d.AddHours(20), CDate(l_dtt.Rows(1)("fecha_ff")))

        ' Los estados del evento: el primero queda con la fecha de inicio del evento.
        Assert.Equal("", Produccion.f_str_guardarEstatusEvento(l_obj_evento.a_int_id, 0, 1, d.AddHours(10).AddMinutes(30), "Reportado", True, 0, c_int_usuario, "01", Datos.c_str_uid))
        Assert.Equal("", Produccion.f_str_guardarEstatusEvento(l_obj_evento.a_int_id, 1, 2, d.AddHours(12).AddSeconds(45), "En reparación", False, 0, c_int_usuario, "01", Datos.c_str_uid))
        Assert.Equal("", Produccion.f_str_guardarEstatusEvento(l_obj_evento.a_int_id, 2, 2, d.AddHours(13), "Esperando repuesto", False, 0, c_int_usuario, "01", Datos.c_str_uid))
        l_dtt = dis_evento_estadoEvento.f_dttdis_evento_estadoEventos("id_evento=" & l_obj_evento.a_int_id, "id", "id_estadoEvento, fechaHoraRegistro_fh, evento_estadoEvento", "01")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(d.AddHours(10), CDate(l_dtt.Rows(0)("fechaHoraRegistro_fh")))
        Assert.Equal(d.AddHours(13), CDate(l_dtt.Rows(1)("fechaHoraRegistro_fh")))
        Assert.Equal("Esperando repuesto", l_dtt.Rows(1)("evento_estadoEvento"))

        ' Los insumos del evento, cada uno con la cantidad y el nombre de su actividad.
        Dim l_intV_actividades(1) As Integer
        For i As Integer = 0 To 1
            Dim l_obj_actividad As New cat_catalogo_actividad(c_int_usuario)
            l_obj_actividad.a_str_catalogo = "Actividad " & i & " " & l_str_marca
            l_obj_actividad.a_str_catalogo_actividad = "Cambiar " & i
            Assert.Equal("", l_obj_actividad.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
            l_intV_actividades(i) = l_obj_actividad.a_int_id
        Next
        Assert.Equal("", Produccion.f_str_guardarEventoCatalogo(String.Join(",", l_intV_actividades), l_obj_evento.a_int_id, 2, Datos.c_str_uid, "01", c_int_usuario))
        l_dtt = dis_evento_catalogo.f_dttdis_evento_catalogos("active=1 and id_evento=" & l_obj_evento.a_int_id, "id_catalogo", "id_catalogo, cantidad, evento_catalogo", "01")
        Assert.Equal("Cambiar 0:2,Cambiar 1:2", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("evento_catalogo").ToString & ":" & CDbl(r("cantidad")))))

        ' Eliminar el evento desactiva sus trazas, sus insumos y el evento.
        Assert.Equal("", Produccion.f_str_eliminarEvento(l_obj_evento.a_int_id, "01", c_int_usuario))
        Assert.Equal(0, f_dtt_trazas(l_int_id, "id_evento=" & l_obj_evento.a_int_id).Rows.Count)
        Assert.Equal(0, dis_evento_catalogo.f_dttdis_evento_catalogos("active=1 and id_evento=" & l_obj_evento.a_int_id, "", "id", "01").Rows.Count)
        Assert.False(New dis_evento(l_obj_evento.a_int_id, c_int_usuario).a_bol_active)
    End Sub
#End Region

#Region "Hoja de vida del equipo"
    <Fact>
    Public Sub EQU_1_serialNombreGeneradoCamposOcultosUbicacionYFormato()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idTercero As Integer = Datos.f_int_tercero("Dueño " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idTercero, "Sede " & l_str_marca)
        Dim l_int_idFamilia As Integer = f_int_insertar("gen_familia", "familia", "'Familia " & l_str_marca & "'", "familia", "Familia " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Modelo " & l_str_marca, True)
        tablas.f_dtt_ejecutarcomando("update [cat_catalogo.equipo] set id_familia = " & l_int_idFamilia & " where id = " & l_int_idModelo)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "N" & l_str_marca, 0, l_int_idModelo)

        ' El serial ya usado por otro equipo devuelve ese equipo y su dueño.
        Assert.Equal("Equipo N" & l_str_marca & "-Dueño " & l_str_marca, Equipo.f_str_validarSerial(0, "N" & l_str_marca, "01"))
        Assert.Equal("", Equipo.f_str_validarSerial(l_int_id, "N" & l_str_marca, "01"))

        ' El nombre generado: serial y CMM del modelo (clase y modelo), o el campo configurado.
        Dim l_str_cmm As String = "N" & l_str_marca & " Familia " & l_str_marca & " Modelo " & l_str_marca
        Assert.Equal(l_str_cmm, Equipo.f_str_CMM(l_int_id.ToString, enu_cmm_procedimiento.sel_equ_CMM_general.ToString))
        Assert.Equal("X1 Familia " & l_str_marca & " Modelo " & l_str_marca, Equipo.f_str_CMM("X1", l_int_idModelo, "01"))
        Datos.s_config("equipos", "cmm", "1catalogo_codigo")
        Try
            tablas.f_dtt_ejecutarcomando("update cat_catalogo set catalogo_codigo = 'REF-" & l_str_marca & "' where id = " & l_int_idModelo)
            Assert.Equal("X1 REF-" & l_str_marca, Equipo.f_str_CMM("X1", l_int_idModelo, "01"))
            Datos.s_config("equipos", "cmm", "0campoQueNoExiste")
            Assert.Equal("Familia " & l_str_marca & " Modelo " & l_str_marca, Equipo.f_str_CMM("X1", l_int_idModelo, "01"))
        Finally
            tablas.f_dtt_ejecutarcomando("delete from gen_config where eid='01' and modulo='equipos' and config='cmm'")
        End Try
        ' La variante de actualización deja el nombre en el equipo.
        Assert.Equal(l_str_cmm, Equipo.f_str_CMM(l_int_id.ToString, enu_cmm_procedimiento.sel_equ_CMM_Actualizar.ToString))
        Assert.Equal(l_str_cmm, New equ_equipo(l_int_id, c_int_usuario).a_str_equipo)
        ' El de una OT: serial, equipo, sucursal y cliente.
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_id
        l_obj_ot.a_int_id_sucursal = l_int_idSucursal
        l_obj_ot.a_int_id_tercero_cliente = l_int_idTercero
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Assert.Equal(OT.f_str_CMMOT("N" & l_str_marca, l_str_cmm, "Sede " & l_str_marca, "Dueño " & l_str_marca), Documento.f_str_CMM(l_obj_ot.a_int_id.ToString, enu_cmm_procedimiento.sel_doc_CMM_general.ToString))

        ' Campos ocultos: se ven solo los que lista la configuración.
        tablas.f_dtt_ejecutarcomando("delete from gen_config where eid='01' and modulo='param' and config='CamposEquipos'")
        Assert.Equal("", Equipo.f_str_camposOcultos("01"))
        Datos.s_config("param", "CamposEquipos", "1,4,6")
        Try
            Assert.Equal("ter_tercero_servicio_tercero, ter_tercero_comprador_tercero, nombreContacto, horasGarantia, fechaImportacion_ff, observaciones, costo, ", Equipo.f_str_camposOcultos("01"))
        Finally
            tablas.f_dtt_ejecutarcomando("delete from gen_config where eid='01' and modulo='param' and config='CamposEquipos'")
        End Try

        ' La ubicación del equipo pasa a sus componentes, a cualquier profundidad.
        Dim l_obj_padre As New equ_equipo(l_int_id, c_int_usuario)
        l_obj_padre.a_str_ubicacion = "Nave 3"
        l_obj_padre.a_int_id_zona = 7
        Assert.Equal("", l_obj_padre.f_strActualizar())
        Dim l_int_idOtraSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Otro " & l_str_marca), "Lejos " & l_str_marca)
        Dim l_int_idHijo As Integer = f_int_equipo(l_int_idOtraSucursal, "NH" & l_str_marca, 0, l_int_idModelo, l_int_id)
        Dim l_int_idNieto As Integer = f_int_equipo(l_int_idOtraSucursal, "NN" & l_str_marca, 0, l_int_idModelo, l_int_idHijo)
        Assert.Equal("", Equipo.f_str_actualizarDetalleEquipos(l_int_id, 0, c_int_usuario))
        For Each l_int_idComponente As Integer In {l_int_idHijo, l_int_idNieto}
            Dim l_obj As New equ_equipo(l_int_idComponente, c_int_usuario)
            Assert.Equal(l_int_idSucursal, l_obj.a_int_id_sucursal)
            Assert.Equal(l_int_idTercero, l_obj.a_int_id_tercero)
            Assert.Equal(7, l_obj.a_int_id_zona)
            Assert.Equal("Nave 3", l_obj.a_str_ubicacion)
        Next

        ' El formato de impresión: el de menor orden que el perfil puede ver.
        tablas.f_dtt_ejecutarcomando("update rep_reporte_categoria set active = 0 where reporte_categoria = 'equ_equipo'")
        Assert.Equal(0, Equipo.f_int_obtener_idReporte("01", Datos.f_int_usuario("S" & l_str_marca, 1)))
        Dim l_intV_reportes() As Integer = f_intV_formatos("equ_equipo", "Equipos", l_str_marca)
        Assert.Equal(l_intV_reportes(1), Equipo.f_int_obtener_idReporte("01", Datos.f_int_usuario("S" & l_str_marca, 1)))
        Assert.Equal(l_intV_reportes(0), Equipo.f_int_obtener_idReporte("01", Datos.f_int_usuario("A" & l_str_marca, 2)))
    End Sub

    <Fact>
    Public Sub EQU_2_duplicaUnEquipoYCopiaSusCaracteristicas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Dueño " & l_str_marca), "Sede " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Planta " & l_str_marca, True)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "DU" & l_str_marca, 0, l_int_idModelo)
        Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, 700.0, s_dat_base, c_int_usuario, enu_tipoTraza.horometroEquipo))
        Dim l_int_idSeccion As Integer = f_int_seccion("Datos " & l_str_marca, 1)
        For Each l_str_valor As String In {"Diésel", "4 tiempos"}
            Dim l_obj As New equ_equipoAtributo(c_int_usuario)
            l_obj.a_int_id_equipo = l_int_id
            l_obj.a_int_id_atributo = f_int_atributo(l_str_valor & " " & l_str_marca, l_int_idSeccion, False, 1)
            l_obj.a_str_equipoAtributo = l_str_valor
            Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Next

        Dim l_str_id As String = Equipo.f_str_duplicarEquipo(l_int_id, "DU2" & l_str_marca, c_int_usuario, "01", Datos.c_str_uid)
        Dim l_obj_copia As New equ_equipo(CInt(l_str_id), c_int_usuario)
        Assert.Equal("DU2" & l_str_marca, l_obj_copia.a_str_equipo_serial)
        Assert.Equal(l_int_idModelo, l_obj_copia.a_int_id_catalogo_equipo)
        Assert.Equal(700.0, l_obj_copia.a_dbl_horometroActual)
        Dim l_dtt_traza As DataTable = f_dtt_trazas(l_obj_copia.a_int_id)
        Assert.Equal(700.0, CDbl(l_dtt_traza.Rows(0)("horometro")))
        Assert.Equal(s_dat_base, CDate(l_dtt_traza.Rows(0)("fecha_ff")))
        Assert.Equal("existeSerial", Equipo.f_str_duplicarEquipo(l_int_id, "DU2" & l_str_marca, c_int_usuario, "01", Datos.c_str_uid))

        Assert.Equal("", Equipo.f_str_duplicarEquipos(l_int_id, l_obj_copia.a_int_id, "DU2" & l_str_marca, c_int_usuario, "01", Datos.c_str_uid))
        Dim l_dtt As DataTable = equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & l_obj_copia.a_int_id, "id", "equipoAtributo", "01")
        Assert.Equal("Diésel,4 tiempos", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        ' Solo entre equipos del mismo modelo.
        Dim l_int_idOtro As Integer = f_int_equipo(l_int_idSucursal, "DU3" & l_str_marca, 0, f_int_modelo("Otro " & l_str_marca, False))
        Assert.Equal("", Equipo.f_str_duplicarEquipos(l_int_id, l_int_idOtro, "DU3" & l_str_marca, c_int_usuario, "01", Datos.c_str_uid))
        Assert.Equal(0, equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & l_int_idOtro, "", "id", "01").Rows.Count)
    End Sub

    <Fact>
    Public Sub EQU_3_servicioContratosPromediosYGarantia()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_idProveedor As Integer = Datos.f_int_tercero("Proveedor " & l_str_marca)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idCliente, "Sede " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Ascensor " & l_str_marca, True)
        tablas.f_dtt_ejecutarcomando("update [cat_catalogo.equipo] set garantiaHoras = 1000 where id = " & l_int_idModelo)
        Dim l_int_id As Integer = f_int_equipo(l_int_idSucursal, "G1" & l_str_marca, 0, l_int_idModelo)
        Dim l_int_id2 As Integer = f_int_equipo(l_int_idSucursal, "G2" & l_str_marca, 0, l_int_idModelo)
        Dim l_obj_equipo As New equ_equipo(l_int_id2, c_int_usuario)
        l_obj_equipo.a_int_id_tercero_servicio = l_int_idCliente
        Assert.Equal("", l_obj_equipo.f_strActualizar())

        ' Proveedor del servicio: el del equipo o el del contrato vigente.
        Assert.Equal(0, Equipo.f_int_terceroServicio(New equ_equipo(l_int_id, c_int_usuario)))
        Dim l_dtt_contratos As DataTable = Nothing
        Assert.False(Equipo.f_bln_enContrato(l_int_id, "01", l_dtt_contratos))
        Dim l_int_idTipo As Integer = f_int_insertar("cnt_tipocontrato", "tipocontrato", "'Tipo " & l_str_marca & "'", "tipocontrato", "Tipo " & l_str_marca)
        Dim l_obj_contrato As New cnt_contrato(c_int_usuario)
        l_obj_contrato.a_str_contrato = "Contrato " & l_str_marca
        l_obj_contrato.a_int_id_tercero_servicio = l_int_idProveedor
        l_obj_contrato.a_int_id_tipoContrato = l_int_idTipo
        l_obj_contrato.a_dat_fechaInicio_ff = Today.AddDays(-10)
        l_obj_contrato.a_dat_fechaFin_ff = Today.AddDays(10)
        Assert.Equal("", l_obj_contrato.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into cnt_tiempoRespuesta (eid, id_contrato, tiempolimite) values ('01', " & l_obj_contrato.a_int_id & ", 8)")
        For Each l_int_idEquipo As Integer In {l_int_id, l_int_id2}
            Dim l_obj_ce As New cnt_contratoEquipo(c_int_usuario)
            l_obj_ce.a_int_id_contrato = l_obj_contrato.a_int_id
            l_obj_ce.a_int_id_equipo = l_int_idEquipo
            Assert.Equal("", l_obj_ce.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Next
        Assert.Equal(l_int_idProveedor, Equipo.f_int_terceroServicio(New equ_equipo(l_int_id, c_int_usuario)))
        Assert.Equal(l_int_idCliente, Equipo.f_int_terceroServicio(New equ_equipo(l_int_id2, c_int_usuario)))
        Assert.True(Equipo.f_bln_enContrato(New equ_equipo(l_int_id, c_int_usuario), l_dtt_contratos))
        Assert.Equal("Contrato " & l_str_marca, l_dtt_contratos.Rows(0)("contrato"))
        Assert.Equal("Tipo " & l_str_marca, l_dtt_contratos.Rows(0)("tipocontrato"))
        Assert.Equal(8, CInt(l_dtt_contratos.Rows(0)("tiempolimite")))

        ' Los servicios del modelo.
        Dim l_intV_temparios(1) As Integer
        For i As Integer = 0 To 1
            Dim l_obj_tempario As New cat_catalogo_tempario(c_int_usuario)
            l_obj_tempario.a_str_catalogo = "Servicio " & i & " " & l_str_marca
            Assert.Equal("", l_obj_tempario.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
            l_intV_temparios(i) = l_obj_tempario.a_int_id
            tablas.f_dtt_ejecutarcomando("insert into [cat_catalogo.equipo_catalogo.tempario] (eid, [id_catalogo.equipo], [id_catalogo.tempario]) values ('01', " & l_int_idModelo & ", " & l_obj_tempario.a_int_id & ")")
        Next
        Assert.Equal(String.Join(",", l_intV_temparios), Equipo.f_str_tempariosXEquipo(l_int_id, "01", c_int_usuario))

        ' Promedios de uso: entre las dos últimas lecturas y en toda la vida.
        Dim l_dblV_lecturas() As Double = {1000, 1100, 1200}
        Dim l_intV_dias() As Integer = {0, 4, 5}
        For i As Integer = 0 To 2
            Assert.Equal("", Equipo.f_str_actualizarHorometro(l_int_id, l_dblV_lecturas(i), s_dat_base.AddDays(l_intV_dias(i)), c_int_usuario, enu_tipoTraza.horometroEquipo))
        Next
        Assert.Equal(100.0, Equipo.f_dbl_promedioUltimaTraza(l_int_id, "01"))
        Assert.Equal(40.0, Equipo.f_dbl_promedioVida(l_int_id, "01"))

        ' La garantía del distribuidor: vigente por fecha y por horas.
        l_obj_equipo = New equ_equipo(l_int_id2, c_int_usuario)
        l_obj_equipo.a_dat_vencimientoGarantiaDistribuidor_ff = Today.AddDays(30)
        l_obj_equipo.a_dbl_horometroActual = 900
        Assert.Equal("", l_obj_equipo.f_strActualizar())
        tablas.f_dtt_ejecutarcomando("update equ_equipo set vencimientoGarantiaDistribuidor_ff = '" & Today.AddDays(30).ToString("yyyy-MM-dd") & "' where id = " & l_int_id)
        Dim l_str_columnas As String = Equipo.f_str_columnasCalculargarantia("id,horometroActual")
        Assert.Equal("id,horometroActual,vencimientoGarantiaDistribuidor_ff,[cat_catalogo.equipo_manejaHorometro],[cat_catalogo.equipo_garantiaHoras] as 'horasGarantia',garantiaCancelada", l_str_columnas)
        Dim l_dtt As DataTable = equ_equipo.f_dttequ_equipos("id in (" & l_int_id & "," & l_int_id2 & ")", "id", l_str_columnas & ",[cat_catalogo.equipo_garantiaHoras],0 as ico_garantia", "01")
        Assert.Equal(1000.0, CDbl(l_dtt.Rows(0)("horasGarantia")))
        Assert.True(Equipo.f_bol_tablaEquipoColumnasOk(l_dtt))
        Assert.Equal("False,True", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CBool(r("ico_garantia")).ToString)))
        Assert.False(Equipo.f_bol_tablaEquipoColumnasOk(equ_equipo.f_dttequ_equipos("id=" & l_int_id, "", "id", "01")))
        Assert.True(Equipo.f_bln_enGarantiaFabrica(Today.AddDays(1), ""))
        Assert.False(Equipo.f_bln_enGarantiaFabrica(Today, ""))
        Assert.False(Equipo.f_bln_enGarantiaDistribuidor(Today.AddDays(1), True, 10, 100, "Anulada"))
    End Sub

    <Fact>
    Public Sub EQU_4_equiposPendientesYAtendidosDeUnaCampana()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idCliente1 As Integer = Datos.f_int_tercero("A " & l_str_marca)
        Dim l_int_idCliente2 As Integer = Datos.f_int_tercero("B " & l_str_marca)
        Dim l_int_idSucursal1 As Integer = Datos.f_int_sucursal(l_int_idCliente1, "SA " & l_str_marca)
        Dim l_int_idSucursal2 As Integer = Datos.f_int_sucursal(l_int_idCliente2, "SB " & l_str_marca)
        Dim l_int_idModelo As Integer = f_int_modelo("Modelo " & l_str_marca, False)
        Dim l_obj_tempario As New cat_catalogo_tempario(c_int_usuario)
        l_obj_tempario.a_str_catalogo = "Campaña filtros " & l_str_marca
        Assert.Equal("", l_obj_tempario.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into [cat_catalogo.equipo_catalogo.tempario] (eid, [id_catalogo.equipo], [id_catalogo.tempario]) values ('01', " & l_int_idModelo & ", " & l_obj_tempario.a_int_id & ")")
        Dim l_int_idCampana As Integer = f_int_insertar("equ_campana", "campana, [id_catalogo.tempario]", "'Campaña " & l_str_marca & "', " & l_obj_tempario.a_int_id, "campana", "Campaña " & l_str_marca)
        Dim l_int_id1 As Integer = f_int_equipo(l_int_idSucursal1, "K1" & l_str_marca, 0, l_int_idModelo)
        Dim l_int_id2 As Integer = f_int_equipo(l_int_idSucursal2, "K2" & l_str_marca, 0, l_int_idModelo)
        Dim l_int_id3 As Integer = f_int_equipo(l_int_idSucursal2, "K3" & l_str_marca, 0, l_int_idModelo)
        f_int_equipo(l_int_idSucursal1, "K4" & l_str_marca, 0, f_int_modelo("Otro " & l_str_marca, False))
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_id3
        l_obj_ot.a_str_prefijo = "OT"
        l_obj_ot.a_int_documento_numero = 77
        Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        tablas.f_dtt_ejecutarcomando("insert into [equ_campana_documento.ot] (eid, id_campana, [id_documento.ot]) values ('01', " & l_int_idCampana & ", " & l_obj_ot.a_int_id & ")")

        Dim l_dtt As DataTable = Equipo.f_dtt_equiposCampana(l_int_idCampana, True, "01")
        Assert.Equal(l_int_id1 & "," & l_int_id2, String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id").ToString)))
        Assert.Equal("SA " & l_str_marca, l_dtt.Rows(0)("ter_sucursal_sucursal"))
        l_dtt = Equipo.f_dtt_equiposCampana(l_int_idCampana, True, "01", l_int_idCliente2.ToString)
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(l_int_id2, CInt(l_dtt.Rows(0)("id")))
        l_dtt = Equipo.f_dtt_equiposCampana(l_int_idCampana, False, "01")
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(l_int_id3, CInt(l_dtt.Rows(0)("id")))
        Assert.Equal("OT-77", l_dtt.Rows(0)("ot"))
    End Sub
#End Region

#Region "Listas de chequeo"
    ''' <summary>La fila que la página arma para una pregunta de la plantilla.</summary>
    Private Shared Function f_dtr_pregunta(ByVal p_int_id As Integer, ByVal p_bol_active As Boolean, ByVal p_str_nombre As String, ByVal p_int_tipo As Integer,
                                           ByVal p_int_idSeccion As Integer, ByVal p_int_idLista As Integer, ByVal p_int_orden As Integer) As DataRow
        Dim l_dtt As New DataTable
        For Each l_str As String In {"id", "tipo", "id_seccionAtributo", "id_pruebaChecklist", "orden"}
            l_dtt.Columns.Add(l_str, GetType(Integer))
        Next
        For Each l_str As String In {"active", "esVariable", "obligatorio"}
            l_dtt.Columns.Add(l_str, GetType(Boolean))
        Next
        l_dtt.Columns.Add("valormin", GetType(Double))
        l_dtt.Columns.Add("valormax", GetType(Double))
        l_dtt.Columns.Add("nombre", GetType(String))
        l_dtt.Columns.Add("codigo", GetType(String))
        Return l_dtt.Rows.Add(p_int_id, p_int_tipo, p_int_idSeccion, p_int_idLista, p_int_orden, p_bol_active, False, True, 0, 0, p_str_nombre, p_str_nombre)
    End Function

    ''' <summary>Las opciones (id, active, nombre, orden) que la página manda con una pregunta.</summary>
    Private Shared Function f_dtt_opciones(ByVal ParamArray p_strV_nombres() As String) As DataTable
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id", GetType(Integer))
        l_dtt.Columns.Add("active", GetType(Boolean))
        l_dtt.Columns.Add("nombre", GetType(String))
        l_dtt.Columns.Add("orden", GetType(Integer))
        For i As Integer = 0 To p_strV_nombres.Length - 1
            l_dtt.Rows.Add(0, True, p_strV_nombres(i), i + 1)
        Next
        Return l_dtt
    End Function

    Private Shared Function f_int_idDe(ByVal p_str_resultado As String) As Integer
        Assert.StartsWith("ok|", p_str_resultado)
        Return CInt(p_str_resultado.Split("|"c)(1))
    End Function

    <Fact>
    Public Sub CHK_1_editaUnaPlantillaConSeccionesPreguntasYOpciones()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idLista As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularChecklist(0, True, "Inventario " & l_str_marca, "PLA-" & l_str_marca, True, Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("ok|" & l_int_idLista, PlantillaCheckList.f_str_manipularChecklist(l_int_idLista, True, "Inventario sitio " & l_str_marca, "PLA-" & l_str_marca, True, Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("Inventario sitio " & l_str_marca, New cat_pruebaCheckList(l_int_idLista, c_int_usuario).a_str_pruebaCheckList)

        ' Secciones: la de equipo toma el número de la de sucursal de la misma plantilla.
        Dim l_int_idSitio As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularSeccion(0, True, "Sitio", "SUC-4", 1, l_int_idLista, Datos.c_str_uid, "01", c_int_usuario))
        f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(0, True, "Teléfono " & l_str_marca, 1, l_int_idSitio, l_int_idLista, 0), f_dtt_opciones(), Datos.c_str_uid, "01", c_int_usuario))
        Dim l_str_seccion As String = PlantillaCheckList.f_str_manipularSeccion(0, True, "Equipo", "EQU", 2, l_int_idLista, Datos.c_str_uid, "01", c_int_usuario)
        Assert.EndsWith("|EQU-4", l_str_seccion)
        Dim l_int_idSeccion As Integer = f_int_idDe(l_str_seccion)

        ' Una pregunta de lista con sus dos opciones, y otra que depende de una opción.
        Dim l_dtt_opciones As DataTable = f_dtt_opciones("Bueno", "Malo")
        Dim l_int_idEstado As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(0, True, "Estado " & l_str_marca, 4, l_int_idSeccion, l_int_idLista, 0), l_dtt_opciones, Datos.c_str_uid, "01", c_int_usuario))
        Dim l_dtt As DataTable = equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo=" & l_int_idEstado, "orden", "id, opcionAtributo", "01")
        Assert.Equal("Bueno,Malo", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("opcionAtributo").ToString)))
        Assert.Equal(CInt(l_dtt.Rows(1)("id")), CInt(l_dtt_opciones.Rows(1)("id")))
        Dim l_int_idFalla As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(0, True, "Falla " & l_str_marca, 1, l_int_idSeccion, l_int_idLista, 0), f_dtt_opciones(), Datos.c_str_uid, "01", c_int_usuario))
        l_dtt = cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("active=1 and id_pruebaCheckList=" & l_int_idLista & " and cat_atributo_id_seccionAtributo=" & l_int_idSeccion, "orden", "id_atributo, orden", "01")
        Assert.Equal(l_int_idEstado & ":1," & l_int_idFalla & ":2", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id_atributo").ToString & ":" & r("orden").ToString)))
        Dim l_int_idDependencia As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributoOpcionesAtributo(True, l_int_idFalla, CInt(l_dtt_opciones.Rows(1)("id")), Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("ok|" & l_int_idDependencia, PlantillaCheckList.f_str_manipularAtributoOpcionesAtributo(False, l_int_idFalla, CInt(l_dtt_opciones.Rows(1)("id")), Datos.c_str_uid, "01", c_int_usuario))
        Assert.False(New cat_atributo_opcionAtributo(l_int_idDependencia, c_int_usuario).a_bol_active)

        ' Una opción más, renombrada y luego retirada.
        Dim l_int_idOpcion As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularOpcionesAtributo(0, True, "Regular", 3, l_int_idEstado, Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("ok|" & l_int_idOpcion, PlantillaCheckList.f_str_manipularOpcionesAtributo(l_int_idOpcion, True, "Aceptable", 3, l_int_idEstado, Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("Aceptable", New equ_opcionAtributo(l_int_idOpcion, c_int_usuario).a_str_opcionAtributo)
        Assert.Equal("ok|" & l_int_idOpcion, PlantillaCheckList.f_str_manipularOpcionesAtributo(l_int_idOpcion, False, "", 0, 0, Datos.c_str_uid, "01", c_int_usuario))
        Assert.False(New equ_opcionAtributo(l_int_idOpcion, c_int_usuario).a_bol_active)

        ' Guardar de nuevo la sección de equipo pone sus preguntas en los modelos de equipo.
        Dim l_int_idModelo As Integer = f_int_modelo("Antena " & l_str_marca, False)
        Assert.Equal("ok|" & l_int_idSeccion & "|EQU-4", PlantillaCheckList.f_str_manipularSeccion(l_int_idSeccion, True, "Equipo", "EQU-4", 2, l_int_idLista, Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal(3, cat_catalogo_equipo_atributo.f_dttcat_catalogo_equipo_atributos("active=1 and [id_catalogo.equipo]=" & l_int_idModelo, "", "id_atributo", "01").Rows.Count)

        ' Retirar una pregunta retira sus opciones y su lugar en la plantilla.
        Assert.Equal("ok|" & l_int_idEstado, PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(l_int_idEstado, False, "", 4, l_int_idSeccion, l_int_idLista, 1), l_dtt_opciones, Datos.c_str_uid, "01", c_int_usuario))
        Assert.False(New cat_atributo(l_int_idEstado, c_int_usuario).a_bol_active)
        Assert.Equal(0, equ_opcionAtributo.f_dttequ_opcionAtributos("active=1 and id_atributo=" & l_int_idEstado, "", "id", "01").Rows.Count)
        Assert.Equal(2, cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("active=1 and id_pruebaCheckList=" & l_int_idLista, "", "id", "01").Rows.Count)
        Assert.Equal("ok|" & l_int_idSitio & "|SUC-4", PlantillaCheckList.f_str_manipularSeccion(l_int_idSitio, False, "", "", 0, l_int_idLista, Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("ok|" & l_int_idLista, PlantillaCheckList.f_str_manipularChecklist(l_int_idLista, False, "", "", False, Datos.c_str_uid, "01", c_int_usuario))
        Assert.False(New cat_pruebaCheckList(l_int_idLista, c_int_usuario).a_bol_active)
    End Sub

    <Fact>
    Public Sub CHK_2_duplicaPlantillaYSeccionYReplicaPreguntasDependientes()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idLista As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularChecklist(0, True, "Torre " & l_str_marca, "T-" & l_str_marca, True, Datos.c_str_uid, "01", c_int_usuario))
        Dim l_int_idSeccion As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularSeccion(0, True, "Energía " & l_str_marca, "ENE", 1, l_int_idLista, Datos.c_str_uid, "01", c_int_usuario))
        Dim l_dtt_cuantos As DataTable = f_dtt_opciones("Sí", "No")
        Dim l_int_idTiene As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(0, True, "Tiene baterías", 9, l_int_idSeccion, l_int_idLista, 0), l_dtt_cuantos, Datos.c_str_uid, "01", c_int_usuario))
        Dim l_int_idMarca As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(0, True, "Marca batería", 1, l_int_idSeccion, l_int_idLista, 0), f_dtt_opciones(), Datos.c_str_uid, "01", c_int_usuario))
        Dim l_int_idCarga As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(0, True, "Carga batería", 4, l_int_idSeccion, l_int_idLista, 0), f_dtt_opciones("Llena", "Baja"), Datos.c_str_uid, "01", c_int_usuario))
        f_int_idDe(PlantillaCheckList.f_str_manipularAtributoOpcionesAtributo(True, l_int_idMarca, CInt(l_dtt_cuantos.Rows(0)("id")), Datos.c_str_uid, "01", c_int_usuario))

        ' La plantilla copiada con sus preguntas y opciones.
        Dim l_int_idCopia As Integer = CInt(PlantillaCheckList.f_str_duplicarChecklist(l_int_idLista, "Copia " & l_str_marca, "C-" & l_str_marca, Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("C-" & l_str_marca, New cat_pruebaCheckList(l_int_idCopia, c_int_usuario).a_str_pruebaCheckList_codigo)
        Dim l_dtt As DataTable = cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("active=1 and id_pruebaCheckList=" & l_int_idCopia, "orden", "id_atributo, cat_atributo_atributo", "01")
        Assert.Equal("Tiene baterías,Marca batería,Carga batería", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("cat_atributo_atributo").ToString)))
        Assert.DoesNotContain(l_int_idMarca, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id_atributo"))))

        ' La sección duplicada: preguntas nuevas en la misma plantilla y la dependencia entre ellas.
        Assert.Equal("", PlantillaCheckList.f_str_duplicarSeccion(l_int_idLista, l_int_idSeccion, Datos.c_str_uid, "01", c_int_usuario))
        Dim l_int_idSeccionCopia As Integer = CInt(cat_seccionAtributo.f_dttcat_seccionAtributos("seccionAtributo='Energía " & l_str_marca & " (Duplicada)'", "", "id", "01").Rows(0)(0))
        l_dtt = cat_atributo.f_dttcat_atributos("id_seccionAtributo=" & l_int_idSeccionCopia, "id", "id, atributo", "01")
        Assert.Equal(3, l_dtt.Rows.Count)
        Dim l_int_idMarcaCopia As Integer = CInt(l_dtt.Select("atributo='Marca batería'")(0)("id"))
        Dim l_int_idTieneCopia As Integer = CInt(l_dtt.Select("atributo='Tiene baterías'")(0)("id"))
        Dim l_dtt_dependencia As DataTable = cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_atributo=" & l_int_idMarcaCopia, "", "id_opcionAtributo", "01")
        Assert.Equal(l_int_idTieneCopia, New equ_opcionAtributo(CInt(l_dtt_dependencia.Rows(0)(0)), c_int_usuario).a_int_id_atributo)
        Assert.Equal(6, cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("active=1 and id_pruebaCheckList=" & l_int_idLista, "", "id", "01").Rows.Count)

        ' Replicar dos preguntas para hasta dos baterías de la lista condicional "Cuántas".
        Dim l_int_idCuantas As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(0, True, "Cuántas", 9, l_int_idSeccion, l_int_idLista, 0), f_dtt_opciones(), Datos.c_str_uid, "01", c_int_usuario))
        Assert.Equal("", PlantillaCheckList.f_str_replicarDependientes(l_int_idLista, l_int_idMarca & "," & l_int_idCarga, 2, l_int_idCuantas, Datos.c_str_uid, "01", c_int_usuario))
        Dim l_dtt_cuantas As DataTable = equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo=" & l_int_idCuantas, "orden", "id, opcionAtributo", "01")
        Assert.Equal("1,2", String.Join(",", l_dtt_cuantas.Rows.Cast(Of DataRow).Select(Function(r) r("opcionAtributo").ToString)))
        l_dtt = cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("active=1 and id_pruebaCheckList=" & l_int_idLista & " and cat_atributo_atributo like '%batería - %'", "orden, id", "id_atributo, cat_atributo_atributo", "01")
        Assert.Equal("Marca batería - 1,Carga batería - 1,Marca batería - 2,Carga batería - 2", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("cat_atributo_atributo").ToString)))
        ' La copia 1 se pregunta con una o dos baterías; la 2 solo con dos.
        Dim l_int_idMarca2 As Integer = CInt(l_dtt.Rows(2)("id_atributo"))
        Dim l_dtt_de2 As DataTable = cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_atributo=" & l_int_idMarca2, "", "id_opcionAtributo", "01")
        Assert.Equal(1, l_dtt_de2.Rows.Count)
        Assert.Equal(CInt(l_dtt_cuantas.Rows(1)("id")), CInt(l_dtt_de2.Rows(0)(0)))
        Assert.Equal(2, cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_atributo=" & CInt(l_dtt.Rows(0)("id_atributo")), "", "id", "01").Rows.Count)
        Dim l_int_idCarga1 As Integer = CInt(l_dtt.Rows(1)("id_atributo"))
        Assert.Equal("Llena - 1,Baja - 1", String.Join(",", equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo=" & l_int_idCarga1, "orden", "opcionAtributo", "01").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        ' Las originales quedan retiradas.
        Assert.False(New cat_atributo(l_int_idMarca, c_int_usuario).a_bol_active)
        Assert.Equal(0, equ_opcionAtributo.f_dttequ_opcionAtributos("active=1 and id_atributo=" & l_int_idCarga, "", "id", "01").Rows.Count)
    End Sub
    ''' <summary>Una tabla del reporte móvil: el nombre lleva el id de la pregunta (y "-n" para el componente n).</summary>
    Private Shared Function f_dtt_respuestas(ByVal p_dts As DataSet, ByVal p_str_nombre As String, ByVal p_strV_columnas() As String, ByVal ParamArray p_objV_valores() As Object) As DataTable
        Dim l_dtt As DataTable = p_dts.Tables.Add(p_str_nombre)
        For Each l_str As String In p_strV_columnas
            l_dtt.Columns.Add(l_str)
        Next
        l_dtt.Rows.Add(p_objV_valores)
        Return l_dtt
    End Function

    <Fact>
    Public Sub CHK_3_cargaUnReporteDeInventarioMovilYSusFotos()
        PeticionWeb.s_iniciar()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Operador " & l_str_marca)
        tablas.f_dtt_ejecutarcomando("update ter_tercero set tercero_codigo = '" & l_str_marca & "' where id = " & l_int_idCliente)
        Dim l_int_idSucursal As Integer = Datos.f_int_sucursal(l_int_idCliente, "Torre " & l_str_marca)
        Dim l_int_idModeloSitio As Integer = f_int_modelo("Estación " & l_str_marca, False)
        Dim l_int_idModeloAntena As Integer = f_int_modelo("Antena " & l_str_marca, False, enu_subTipoCatalogo.Componentes)

        ' Sin plantilla PLA-<código del cliente> no se carga nada.
        Assert.Equal("No existe lista de chequeo", PlantillaCheckList.f_str_cargarReporteInventario(New DataSet, {}, l_int_idSucursal, Datos.c_str_uid, "01", c_int_usuario))

        Dim l_int_idLista As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularChecklist(0, True, "Inventario " & l_str_marca, "PLA-" & l_str_marca, True, Datos.c_str_uid, "01", c_int_usuario))
        Dim l_int_idSecSitio As Integer = f_int_seccion("Sitio", 1, "SUC-1")
        Dim l_int_idSecEquipo As Integer = f_int_seccion("Equipo", 2, "EQU-1")
        Dim l_int_idSecComponente As Integer = f_int_seccion("Antenas", 3, "CPT-1")
        Dim l_int_idTelefono As Integer = f_int_atributo("Teléfono " & l_str_marca, l_int_idSecSitio, False, 1)
        tablas.f_dtt_ejecutarcomando("update cat_atributo set atributo_codigo = 'dfl-telefono' where id = " & l_int_idTelefono)
        Dim l_int_idUbicacion As Integer = f_int_atributo("Ubicación " & l_str_marca, l_int_idSecEquipo, False, 1)
        tablas.f_dtt_ejecutarcomando("update cat_atributo set atributo_codigo = 'dfl-ubicacion' where id = " & l_int_idUbicacion)
        Dim l_int_idNota As Integer = f_int_atributo("Nota " & l_str_marca, l_int_idSecEquipo, False, 1)
        Dim l_int_idBanda As Integer = f_int_atributo("Banda " & l_str_marca, l_int_idSecComponente, False, 5)
        Dim l_int_idSerie As Integer = f_int_atributo("Serie " & l_str_marca, l_int_idSecComponente, False, 1)
        Dim l_dtt_bandas As DataTable = f_dtt_opciones("700", "1900")
        f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(f_dtr_pregunta(l_int_idBanda, True, "Banda " & l_str_marca, 5, l_int_idSecComponente, l_int_idLista, 0), l_dtt_bandas, Datos.c_str_uid, "01", c_int_usuario))

        ' El reporte: modelo y respuestas del sitio, y dos antenas (componentes 1 y 2).
        Dim l_dts As New DataSet
        Dim l_strV_texto() As String = {"texto"}
        Dim l_strV_componente() As String = {"texto", "seleccionados", "id_seccion"}
        f_dtt_respuestas(l_dts, "id0", {"tipo"}, l_int_idModeloSitio)
        f_dtt_respuestas(l_dts, "id" & l_int_idTelefono, l_strV_texto, "555-0101")
        f_dtt_respuestas(l_dts, "id" & l_int_idUbicacion, l_strV_texto, "Azotea")
        f_dtt_respuestas(l_dts, "id" & l_int_idNota, l_strV_texto, "Sin novedad")
        f_dtt_respuestas(l_dts, "id0-1", {"tipo", "id_seccion"}, l_int_idModeloAntena, l_int_idSecComponente)
        f_dtt_respuestas(l_dts, "id" & l_int_idBanda & "-1", l_strV_componente, "", "," & l_dtt_bandas.Rows(0)("id").ToString & "," & l_dtt_bandas.Rows(1)("id").ToString, l_int_idSecComponente)
        f_dtt_respuestas(l_dts, "id" & l_int_idSerie & "-1", l_strV_componente, "A1-" & l_str_marca, "", l_int_idSecComponente)
        f_dtt_respuestas(l_dts, "id" & l_int_idSerie & "-2", l_strV_componente, "A2-" & l_str_marca, "", l_int_idSecComponente)
        Dim l_strV_nombres() As String = l_dts.Tables.Cast(Of DataTable).Select(Function(t) t.TableName).ToArray()

        Dim l_strV_resultado() As String = PlantillaCheckList.f_str_cargarReporteInventario(l_dts, l_strV_nombres, l_int_idSucursal, Datos.c_str_uid, "01", c_int_usuario).Split("|"c)
        Assert.Equal("ok", l_strV_resultado(0))
        Dim l_obj_sitio As New equ_equipo(CInt(l_strV_resultado(1)), c_int_usuario)
        Dim l_intV_componentes() As Integer = l_strV_resultado(2).TrimEnd(","c).Split(","c).Select(Function(x) CInt(x)).ToArray()
        Assert.Equal(2, l_intV_componentes.Length)
        Assert.Equal(l_int_idSucursal, l_obj_sitio.a_int_id_sucursal)
        Assert.StartsWith("ss ", l_obj_sitio.a_str_equipo_serial)
        Assert.Equal(l_int_idModeloSitio, l_obj_sitio.a_int_id_catalogo_equipo)
        Assert.Equal(l_obj_sitio.a_str_equipo_serial & " Estación " & l_str_marca, l_obj_sitio.a_str_equipo)
        Assert.Equal("Azotea", l_obj_sitio.a_str_ubicacion)
        Assert.Equal("555-0101", New ter_sucursal(l_int_idSucursal, c_int_usuario).a_str_Telefono)
        Dim l_obj_antena As New equ_equipo(l_intV_componentes(0), c_int_usuario)
        Assert.Equal(l_obj_sitio.a_int_id, l_obj_antena.a_int_id_equipo)
        Assert.Equal(l_int_idModeloAntena, l_obj_antena.a_int_id_catalogo_equipo)
        Assert.EndsWith(" Antena " & l_str_marca, l_obj_antena.a_str_equipo)
        Assert.Equal(l_obj_sitio.a_int_id, New equ_equipo(l_intV_componentes(1), c_int_usuario).a_int_id_equipo)
        Assert.Equal("Sin novedad", equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & l_obj_sitio.a_int_id & " and id_pruebaCheckList=" & l_int_idLista, "", "equipoAtributo", "01").Rows(0)(0))
        Dim l_dtt As DataTable = equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & l_intV_componentes(0) & " and id_atributo=" & l_int_idBanda, "id_opcionAtributo", "id_opcionAtributo", "01")
        Assert.Equal(l_dtt_bandas.Rows(0)("id") & "," & l_dtt_bandas.Rows(1)("id"), String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Assert.Equal("A2-" & l_str_marca, equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & l_intV_componentes(1), "", "equipoAtributo", "01").Rows(0)(0))

        ' Las fotos: la de la antena 2 (por su serie) y la de la nota del sitio.
        Dim l_dts_foto As New DataSet
        f_dtt_respuestas(l_dts_foto, "inventario", {"id_sucursal", "consecutivo", "id_atributo"}, l_int_idSucursal, "A2-" & l_str_marca, l_int_idSerie)
        f_dtt_respuestas(l_dts_foto, "datos", {"x"}, "")
        f_dtt_respuestas(l_dts_foto, "imagen", {"base64"}, "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==")
        l_strV_resultado = PlantillaCheckList.f_str_cargarImagenEquipo(l_dts_foto, "http://sitio", "01", Datos.c_str_uid, c_int_usuario).Split("|"c)
        Assert.Equal("OK", l_strV_resultado(0))
        Assert.Equal("http://sitio/archivos/equ_equipo/" & l_intV_componentes(1) & "/Serie " & l_str_marca & ".png", l_strV_resultado(2))
        Assert.True(IO.File.Exists(PeticionWeb.CarpetaSitio & "archivos/equ_equipo/" & l_intV_componentes(1) & "/Serie " & l_str_marca & ".png"))
        Dim l_obj_archivo As New gen_archivo(CInt(l_strV_resultado(1)), c_int_usuario)
        Assert.Equal(l_intV_componentes(1), l_obj_archivo.a_int_idObjeto)
        Assert.Equal("equ_equipo", l_obj_archivo.a_str_tabla)
        l_dts_foto.Tables("inventario").Rows(0)("consecutivo") = ""
        l_dts_foto.Tables("inventario").Rows(0)("id_atributo") = l_int_idNota
        l_strV_resultado = PlantillaCheckList.f_str_cargarImagen(l_dts_foto, "http://sitio", "01", Datos.c_str_uid, c_int_usuario).Split("|"c)
        Assert.Equal("OK", l_strV_resultado(0))
        Dim l_str_carpeta As String = l_strV_resultado(2).Replace("http://sitio/", PeticionWeb.CarpetaSitio)
        Assert.True(IO.File.Exists(l_str_carpeta))
        Assert.Equal("equ_equipoAtributo", New gen_archivo(CInt(l_strV_resultado(1)), c_int_usuario).a_str_tabla)
    End Sub
#End Region

#Region "Catálogo"
    ''' <summary>Un elemento del catálogo del tipo y subtipo dados.</summary>
    Private Shared Function f_int_catalogo(ByVal p_str_nombre As String, ByVal p_int_tipo As Integer, ByVal p_int_subtipo As Integer, Optional ByVal p_dbl_precio As Double = 0, Optional ByVal p_str_codigo As String = "") As Integer
        Dim l_obj As New cat_catalogo(c_int_usuario)
        l_obj.a_str_catalogo = p_str_nombre
        l_obj.a_int_id_tipoCatalogo = p_int_tipo
        l_obj.a_int_id_subTipoCatalogo = p_int_subtipo
        l_obj.a_dbl_precioVenta = p_dbl_precio
        l_obj.a_str_codigoInventario = p_str_codigo
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una línea del tempario con su cantidad estándar (la tropicalizada igual) y el sistema.</summary>
    Private Shared Function f_int_detalleTempario(ByVal p_int_idTempario As Integer, ByVal p_int_idCatalogo As Integer, ByVal p_dbl_estandar As Double, Optional ByVal p_int_idSistema As Integer = 0) As Integer
        Return f_int_insertar("cat_detalleTempario", "detalleTempario, [id_catalogo.tempario], id_catalogo, cantidadEstandar, cantidadTropicalizada, id_sistema",
                              "'D" & p_int_idTempario & "-" & p_int_idCatalogo & "', " & p_int_idTempario & ", " & p_int_idCatalogo & ", " & p_dbl_estandar & ", " & p_dbl_estandar & ", " & p_int_idSistema,
                              "detalleTempario", "D" & p_int_idTempario & "-" & p_int_idCatalogo)
    End Function

    Private Shared Function f_int_tempario(ByVal p_str_nombre As String) As Integer
        Dim l_obj As New cat_catalogo_tempario(c_int_usuario)
        l_obj.a_str_catalogo = p_str_nombre
        l_obj.a_int_id_tipoCatalogo = enu_tipoCatalogo.Temparios
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    Private Shared Function f_dbl_tropicalizada(ByVal p_int_idDetalle As Integer) As Double
        Return Math.Round(New cat_detalleTempario(p_int_idDetalle, c_int_usuario).a_dbl_cantidadTropicalizada, 4)
    End Function

    <Fact>
    Public Sub CAT_1_tropicalizaLosTiemposDelTempario()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idTempario As Integer = f_int_tempario("Mantenimiento " & l_str_marca)
        Dim l_int_idActividad1 As Integer = f_int_catalogo("Cambio aceite " & l_str_marca, 3, 5)
        Dim l_int_idActividad2 As Integer = f_int_catalogo("Engrase " & l_str_marca, 3, 5)
        Dim l_int_idRepuesto As Integer = f_int_catalogo("Filtro " & l_str_marca, 2, 3)
        Dim l_int_idDetalle1 As Integer = f_int_detalleTempario(l_int_idTempario, l_int_idActividad1, 2)
        Dim l_int_idDetalle2 As Integer = f_int_detalleTempario(l_int_idTempario, l_int_idActividad2, 4)
        Dim l_int_idDetalleRepuesto As Integer = f_int_detalleTempario(l_int_idTempario, l_int_idRepuesto, 1)
        For Each l_dbl As Double In {0.5, 1.0}
            tablas.f_dtt_ejecutarcomando("insert into cat_soporteActividad (eid, id_detalleTempario, duracion) values ('01', " & l_int_idDetalle1 & ", " & l_dbl & ")")
        Next

        ' Desde los soportes: la actividad con soportes toma su suma.
        Assert.Equal("", Catalogo.f_str_tropicalizarActividades(l_int_idTempario, "01", c_int_usuario))
        Assert.Equal(1.5, f_dbl_tropicalizada(l_int_idDetalle1))
        Assert.Equal(4.0, f_dbl_tropicalizada(l_int_idDetalle2))

        ' Desde el histórico: el promedio ejecutado en las OT cerradas del periodo; los soportes se escalan.
        For Each l_arr() As Object In {New Object() {24, 3.0}, New Object() {24, 5.0}, New Object() {21, 100.0}}
            Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
            l_obj_ot.a_int_id_tipodocumento = 2
            l_obj_ot.a_int_id_estadoTipoDocumento = CInt(l_arr(0))
            l_obj_ot.a_dat_fechaCierre_ff = s_dat_base
            Assert.Equal("", l_obj_ot.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
            Dim l_obj_item As New doc_itemDocumento(c_int_usuario)
            l_obj_item.a_int_id_documento = l_obj_ot.a_int_id
            l_obj_item.a_int_id_catalogo = l_int_idActividad1
            l_obj_item.a_dbl_cantidadEjecutado = CDbl(l_arr(1))
            Assert.Equal("", l_obj_item.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Next
        Assert.Equal("", Catalogo.f_str_tropicalizarPorHistorico(l_int_idTempario, c_int_usuario, "01", "01", "01", s_dat_base.AddDays(-1), s_dat_base.AddDays(1)))
        Assert.Equal(4.0, f_dbl_tropicalizada(l_int_idDetalle1))
        Dim l_dtt As DataTable = cat_soporteActividad.f_dttcat_soporteActividades("id_detalleTempario=" & l_int_idDetalle1, "duracion", "duracion", "01")
        Assert.Equal("1.3333,2.6667", String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) Math.Round(CDbl(r(0)), 4).ToString(Globalization.CultureInfo.InvariantCulture))))
        Assert.Equal(4.0, f_dbl_tropicalizada(l_int_idDetalle2))

        ' Por porcentaje sobre la cantidad estándar, solo las actividades.
        Assert.Equal("", Catalogo.f_str_tropicalizarPorPorcentaje(l_int_idTempario, c_int_usuario, 10, "01"))
        Assert.Equal(2.2, f_dbl_tropicalizada(l_int_idDetalle1))
        Assert.Equal(4.4, f_dbl_tropicalizada(l_int_idDetalle2))
        Assert.Equal(1.0, f_dbl_tropicalizada(l_int_idDetalleRepuesto))
        Assert.Equal(2.2, Math.Round(Catalogo.f_dbl_tiempoTropicalizado(l_int_idActividad1, "01"), 4))
    End Sub

    <Fact>
    Public Sub CAT_2_preciosYDescuentosDeUnElemento()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idMoneda As Integer = f_int_insertar("gen_moneda", "moneda, cambio", "'M" & l_str_marca & "', 1", "moneda", "M" & l_str_marca)
        Dim l_int_idCliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_idProveedor As Integer = Datos.f_int_tercero("Proveedor " & l_str_marca)
        Dim l_int_id As Integer = f_int_catalogo("Rodamiento " & l_str_marca, 2, 3, 100)
        Dim f_int_lista = Function(p_str_nombre As String, p_bol_privada As Boolean, p_bol_compra As Boolean, p_dbl_descuento As Double, p_int_idTercero As Integer) As Integer
                              Dim l_int As Integer = f_int_insertar("cat_listaPrecio", "listaPrecio, esPrivado, paraCompra, porcentajeDescuento, id_moneda",
                                                                    "'" & p_str_nombre & "', " & If(p_bol_privada, 1, 0) & ", " & If(p_bol_compra, 1, 0) & ", " & p_dbl_descuento & ", " & l_int_idMoneda, "listaPrecio", p_str_nombre)
                              If p_int_idTercero > 0 Then tablas.f_dtt_ejecutarcomando("insert into ter_tercero_listaprecio (eid, id_tercero, id_listaprecio) values ('01', " & p_int_idTercero & ", " & l_int & ")")
                              Return l_int
                          End Function
        Dim l_int_idPrivada As Integer = f_int_lista("Privada " & l_str_marca, True, False, 0, l_int_idCliente)
        Dim l_int_idPorTipo As Integer = f_int_lista("Por tipo " & l_str_marca, False, False, 0, 0)
        Dim l_int_idGeneral As Integer = f_int_lista("General " & l_str_marca, False, False, 5, 0)
        Dim l_int_idAjena As Integer = f_int_lista("Ajena " & l_str_marca, True, False, 0, 0)
        Dim l_int_idCompra As Integer = f_int_lista("Compra " & l_str_marca, True, True, 0, l_int_idProveedor)
        For Each l_arr() As Double In {New Double() {l_int_idPrivada, 90, 7}, New Double() {l_int_idAjena, 70, 0}, New Double() {l_int_idCompra, 0, 12}}
            tablas.f_dtt_ejecutarcomando("insert into cat_catalogo_listaPrecio (eid, id_catalogo, id_listaPrecio, precioventa, porcDto) values ('01', " & l_int_id & ", " & l_arr(0) & ", " & l_arr(1) & ", " & l_arr(2) & ")")
        Next
        tablas.f_dtt_ejecutarcomando("insert into cat_tipoCatalogo_listaPrecio (eid, id_tipocatalogo, id_listaprecio, porcentaje) values ('01', 2, " & l_int_idPorTipo & ", 20)")

        ' Las listas del cliente en la moneda: su precio del elemento, el descuento de su tipo y el general.
        Dim l_dtt As DataTable = Catalogo.f_dtt_listasDePrecioXCatalogo(l_int_id, l_int_idMoneda, l_int_idCliente)
        Assert.Equal(l_int_idPrivada & ":90:0," & l_int_idPorTipo & ":80:20," & l_int_idGeneral & ":95:5",
                     String.Join(",", l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("id_listaprecio").ToString & ":" & CDbl(r("precioventa")) & ":" & CDbl(r("porcentaje")))))
        Assert.True(l_dtt.Rows.Cast(Of DataRow).All(Function(r) CDbl(r("vlr_base")) = 100))

        ' El costo en una bodega.
        Dim l_int_idBodega As Integer = f_int_insertar("gen_bodega", "bodega", "'Bodega " & l_str_marca & "'", "bodega", "Bodega " & l_str_marca)
        tablas.f_dtt_ejecutarcomando("insert into cat_catalogo_bodega (eid, id_catalogo, id_bodega, costo) values ('01', " & l_int_id & ", " & l_int_idBodega & ", 60)")
        l_dtt = Catalogo.dtt_preciosCompraXCatalogo(l_int_id, l_int_idBodega, "01")
        Assert.Equal("Bodega " & l_str_marca, l_dtt.Rows(0)("lista_precio"))
        Assert.Equal(60.0, CDbl(l_dtt.Rows(0)("precioventa")))

        ' El descuento para un documento: de compra en las listas de compra del tercero, si no en las otras.
        Dim f_int_documento = Function(p_int_tipo As Integer, p_int_idTercero As Integer) As Integer
                                  Dim l_obj As New doc_documento(c_int_usuario)
                                  l_obj.a_int_id_tipodocumento = p_int_tipo
                                  l_obj.a_int_id_tercero_cliente = p_int_idTercero
                                  Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
                                  Return l_obj.a_int_id
                              End Function
        Assert.Equal("12", Catalogo.dtt_preciosCompraXCatalogoDTO(f_int_documento(7, l_int_idProveedor), l_int_id, l_int_idMoneda))
        Assert.Equal("7", Catalogo.dtt_preciosCompraXCatalogoDTO(f_int_documento(2, l_int_idCliente), l_int_id, l_int_idMoneda))
        Assert.Equal("", Catalogo.dtt_preciosCompraXCatalogoDTO(f_int_documento(2, l_int_idProveedor), l_int_id, l_int_idMoneda))
    End Sub

    <Fact>
    Public Sub CAT_3_unificaDosElementosDelCatalogo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_idOrigen As Integer = f_int_catalogo("Tornillo viejo " & l_str_marca, 2, 3)
        Dim l_int_idDestino As Integer = f_int_catalogo("Tornillo " & l_str_marca, 2, 3)
        Dim l_intV_bodegas() As Integer = {f_int_insertar("gen_bodega", "bodega", "'B1 " & l_str_marca & "'", "bodega", "B1 " & l_str_marca),
                                           f_int_insertar("gen_bodega", "bodega", "'B2 " & l_str_marca & "'", "bodega", "B2 " & l_str_marca)}
        Dim f_int_existencia = Function(p_int_idCatalogo As Integer, p_int_idBodega As Integer, p_dbl_existencia As Double) As Integer
                                   Dim l_obj As New cat_catalogo_bodega(c_int_usuario)
                                   l_obj.a_int_id_catalogo = p_int_idCatalogo
                                   l_obj.a_int_id_bodega = p_int_idBodega
                                   l_obj.a_dbl_existencia = p_dbl_existencia
                                   l_obj.a_dbl_disponible = p_dbl_existencia
                                   Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
                                   Return l_obj.a_int_id
                               End Function
        Dim l_int_idOrigen1 As Integer = f_int_existencia(l_int_idOrigen, l_intV_bodegas(0), 10)
        Dim l_int_idOrigen2 As Integer = f_int_existencia(l_int_idOrigen, l_intV_bodegas(1), 3)
        Dim l_int_idDestino1 As Integer = f_int_existencia(l_int_idDestino, l_intV_bodegas(0), 5)
        Dim l_obj_doc As New doc_documento(c_int_usuario)
        Assert.Equal("", l_obj_doc.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        For i As Integer = 1 To 2
            Dim l_obj_item As New doc_itemDocumento(c_int_usuario)
            l_obj_item.a_int_id_documento = l_obj_doc.a_int_id
            l_obj_item.a_int_id_catalogo = l_int_idOrigen
            Assert.Equal("", l_obj_item.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Next

        ' Las existencias del origen, leídas por su nombre de clase.
        Assert.Equal(2, Catalogo.f_dtt_cargarDatosCatalogos(l_int_idOrigen, "01").Rows.Count)
        ' Donde el destino ya tiene existencia se suman allí; donde no, se le pasa la del origen.
        Assert.Equal("", Catalogo.f_str_actualizarExistencia(l_int_idDestino1, l_int_idOrigen1, 15, 1, 14, c_int_usuario))
        Dim l_obj_destino As New cat_catalogo_bodega(l_int_idDestino1, c_int_usuario)
        Assert.Equal(15.0, l_obj_destino.a_dbl_existencia)
        Assert.Equal(14.0, l_obj_destino.a_dbl_disponible)
        Assert.Equal("", Catalogo.f_str_insertarExistencia(l_int_idOrigen2, c_int_usuario, l_int_idDestino, Datos.c_str_uid, "01"))
        Dim l_dtt As DataTable = Catalogo.f_dtt_cargarDatosCatalogos(l_int_idDestino, "01")
        Assert.Equal(3.0, CDbl(l_dtt.Select("id_bodega=" & l_intV_bodegas(1))(0)("existencia")))
        Assert.Equal(0, Catalogo.f_dtt_cargarDatosCatalogos(l_int_idOrigen, "01").Rows.Count)
        ' Las líneas de documento pasan al destino y el origen se retira.
        Assert.Equal("", Catalogo.f_str_actualizarItems(l_int_idDestino, l_int_idOrigen, c_int_usuario))
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_obj_doc.a_int_id & " and id_catalogo=" & l_int_idDestino, "", "id", "01").Rows.Count)
        Catalogo.s_eliminarOrigen("cat_catalogo", l_int_idOrigen, c_int_usuario)
        Assert.False(New cat_catalogo(l_int_idOrigen, c_int_usuario).a_bol_active)
        Assert.True(New cat_catalogo(l_int_idDestino, c_int_usuario).a_bol_active)
    End Sub

    <Fact>
    Public Sub CAT_4_codigoVersionTotalYFormatoDelTempario()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' El código de inventario ya usado por otro elemento.
        Dim l_int_idRepuesto As Integer = f_int_catalogo("Correa " & l_str_marca, 2, 3, 30, "COD-" & l_str_marca)
        Assert.Equal("Correa " & l_str_marca, Catalogo.f_str_validarCodigo("COD-" & l_str_marca, 0, "01"))
        Assert.Equal("", Catalogo.f_str_validarCodigo("COD-" & l_str_marca, l_int_idRepuesto, "01"))

        ' La nueva versión de un modelo recibe las líneas de los temparios del modelo.
        Dim l_int_idActividad As Integer = f_int_catalogo("Ajuste " & l_str_marca, 3, 5, 50)
        Dim l_int_idTempario1 As Integer = f_int_tempario("Revisión A " & l_str_marca)
        Dim l_int_idTempario2 As Integer = f_int_tempario("Revisión B " & l_str_marca)
        Dim l_obj_sistema As New cat_sistema(c_int_usuario)
        l_obj_sistema.a_str_sistema = "Motor " & l_str_marca
        Assert.Equal("", l_obj_sistema.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        f_int_detalleTempario(l_int_idTempario1, l_int_idActividad, 2, l_obj_sistema.a_int_id)
        f_int_detalleTempario(l_int_idTempario1, l_int_idRepuesto, 3, l_obj_sistema.a_int_id)
        f_int_detalleTempario(l_int_idTempario2, l_int_idActividad, 1)
        Dim l_int_idModelo As Integer = f_int_modelo("Bus " & l_str_marca, True)
        For Each l_int_idTempario As Integer In {l_int_idTempario1, l_int_idTempario2}
            tablas.f_dtt_ejecutarcomando("insert into [cat_catalogo.equipo_catalogo.tempario] (eid, [id_catalogo.equipo], [id_catalogo.tempario]) values ('01', " & l_int_idModelo & ", " & l_int_idTempario & ")")
        Next
        Dim l_obj_version As New cat_versionEquipo(c_int_usuario)
        l_obj_version.a_int_id_catalogo_equipo = l_int_idModelo
        Assert.Equal("", l_obj_version.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Assert.Equal("", Catalogo.f_str_copiarDetalleANuevaVersion(l_obj_version, "01", Datos.c_str_uid, c_int_usuario))
        Assert.Equal(3, cat_versionEquipo_detalleTempario.f_dttcat_versionEquipo_detalleTemparios("id_versionEquipo=" & l_obj_version.a_int_id, "", "id", "01").Rows.Count)

        ' Si algún elemento de la lista está en el tempario para ese sistema.
        Assert.True(Catalogo.f_bln_elementoEnCatalogo("x," & l_int_idRepuesto, l_obj_sistema.a_int_id, l_int_idTempario1))
        Assert.False(Catalogo.f_bln_elementoEnCatalogo(l_int_idRepuesto.ToString, l_obj_sistema.a_int_id, l_int_idTempario2))

        ' El total del tempario: sin facturar todo, la suma de precios; con él, según tipo y configuración.
        Dim l_obj_tempario As New cat_catalogo_tempario(l_int_idTempario1, c_int_usuario)
        Assert.Equal(80.0, Catalogo.dbl_sumatoriaTempario(l_obj_tempario, "01"))
        l_obj_tempario.a_bol_facturaTodo = True
        Assert.Equal("", l_obj_tempario.f_strActualizar())
        Try
            tablas.f_dtt_ejecutarcomando("delete from gen_config where eid='01' and modulo='catalogo' and config='facturaTodo'")
            Assert.Equal(90.0, Catalogo.dbl_sumatoriaTempario(l_obj_tempario, "01"))
            Datos.s_config("catalogo", "facturaTodo", "2,3")
            Datos.s_config("ots", "cobroActividadHora", "0")
            Assert.Equal(140.0, Catalogo.dbl_sumatoriaTempario(l_obj_tempario, "01"))
            Datos.s_config("ots", "cobroActividadHora", "1")
            Assert.Equal(190.0, Catalogo.dbl_sumatoriaTempario(l_obj_tempario, "01"))
        Finally
            tablas.f_dtt_ejecutarcomando("delete from gen_config where eid='01' and ((modulo='catalogo' and config='facturaTodo') or (modulo='ots' and config='cobroActividadHora'))")
        End Try

        ' El formato de impresión del tempario.
        tablas.f_dtt_ejecutarcomando("update rep_reporte_categoria set active = 0 where reporte_categoria = 'cat_catalogo_tempario'")
        Dim l_intV_reportes() As Integer = f_intV_formatos("cat_catalogo_tempario", "Temparios", l_str_marca)
        Assert.Equal(l_intV_reportes(1), Catalogo.f_int_obtener_idReporte("01", Datos.f_int_usuario("S" & l_str_marca, 1)))
        Assert.Equal(l_intV_reportes(0), Catalogo.f_int_obtener_idReporte("01", Datos.f_int_usuario("A" & l_str_marca, 2)))
    End Sub
#End Region

End Class
