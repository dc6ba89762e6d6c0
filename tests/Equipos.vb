Imports sellario

''' <summary>
''' Equipos: movimientos, horómetros, variables, producción, hoja de vida, listas de chequeo y
''' catálogo (MOV, HOR, VAR, PRO, EQU, CHK, CAT).
''' </summary>
Public Class Equipos

    ''' <summary>
    ''' User id passed to every entity constructor and to every action that records who made a
    ''' change; all rows created here share it.
    ''' </summary>
    Private Const c_int_usr As Integer = 1
    ''' <summary>
    ''' The uid handed to inserts and to the actions that create rows. It comes from Datos, so each
    ''' test uses the same value.
    ''' </summary>
    Private Const c_str_uid As String = Datos.c_str_uid
    ''' <summary>
    ''' Every dated step is an offset from this instant: 08:00, twenty days before the day the class
    ''' is first used. Offsets of up to about +13 days still land before now, so the reading-date
    ''' checks accept them. `Now.AddDays(1)` is the deliberate way to get a rejected future date.
    ''' </summary>
    Private Shared ReadOnly s_dat_base As Date = Today.AddDays(-20).AddHours(8)

#Region "Ayudas"
    ''' <summary>
    ''' Actions return an empty string on success and an error code otherwise. Comparing with ""
    ''' puts the returned code in the failure message.
    ''' </summary>
    Private Shared Sub s_ok(p_str_resultado As String)
        Assert.Equal("", p_str_resultado)
    End Sub

    ''' <summary>
    ''' Runs raw SQL through `tablas.f_dtt_ejecutarcomando`. Callers build the text by concatenation
    ''' and must quote string values themselves.
    ''' </summary>
    Private Shared Sub s_sql(p_str_sql As String)
        tablas.f_dtt_ejecutarcomando(p_str_sql)
    End Sub

    ''' <summary>
    ''' Inserts under company "01" with the shared uid, fails the test on any non-empty result, and
    ''' then reads `a_int_id`. Callers rely on the insert filling that id on the same object.
    ''' </summary>
    Private Shared Function f_int_guardar(p_obj As registro) As Integer
        s_ok(p_obj.f_strInsertar(c_str_uid, "01"))
        Return p_obj.a_int_id
    End Function

    ''' <summary>Inserta una fila con SQL (columnas que ninguna clase expone) y devuelve su id, buscándola por la marca.</summary>
    Private Shared Function f_int_fila(p_str_tabla As String, p_str_columnas As String, p_str_valores As String, p_str_columnaMarca As String, p_str_marca As String) As Integer
        ' Prefixes eid '01' to the caller's column and value lists, so the two lists must match in
        ' count and order. String values arrive already quoted.
        s_sql("insert into [" & p_str_tabla & "] (eid, " & p_str_columnas & ") values ('01', " & p_str_valores & ")")
        ' The new row is found again by its marker column, taking max(id). If the marker was used
        ' before, the newest row wins. For example, f_int_estado("OP" & m) inserts
        ' estadoEquipo_codigo 'OP…' and reads back the id of that row.
        Return CInt(tablas.f_dtt_ejecutarcomando("select max(id) from [" & p_str_tabla & "] where [" & p_str_columnaMarca & "] = '" & p_str_marca & "'").Rows(0)(0))
    End Function

    ''' <summary>
    ''' Builds one string per row, in the table's row order, joined by commas. This lets a single
    ''' assert check a whole ordered sequence. An empty table gives "".
    ''' </summary>
    Private Shared Function f_str_unir(p_dtt As DataTable, p_fun As Func(Of DataRow, String)) As String
        Return String.Join(",", p_dtt.Rows.Cast(Of DataRow).Select(p_fun))
    End Function

    ''' <summary>
    ''' Always builds a new equ_equipo from the id, so asserts read what was stored rather than a
    ''' stale object changed earlier in the test.
    ''' </summary>
    Private Shared Function f_obj_eq(p_int_id As Integer) As equ_equipo
        Return New equ_equipo(p_int_id, c_int_usr)
    End Function

    ''' <summary>Una sucursal de un tercero nuevo que se llama "T " y el nombre de la sucursal.</summary>
    Private Shared Function f_int_sucursal(p_str_nombre As String) As Integer
        ' Creates a new tercero on every call, so two sucursales made here never share an owner.
        ' MOV_4 relies on this by reading each sucursal's tercero separately.
        Return Datos.f_int_sucursal(Datos.f_int_tercero("T " & p_str_nombre), p_str_nombre)
    End Function

    ''' <summary>Deja el subtipo de documento con su estado inicial en el flujo (si no lo tiene).</summary>
    Private Shared Sub s_flujo(p_int_subtipo As Integer, p_int_estado As Integer)
        ' Uses insert … select … where not exists, so calling it from several tests, in any order,
        ' leaves a single active link per subtype and state.
        s_sql("insert into [doc_estadoTipoDocumento_subtipoDocumento] (eid, active, id_subtipoDocumento, id_estadoTipoDocumento) select '01', 1, " & p_int_subtipo & ", " & p_int_estado &
                                     " from dual where not exists (select 1 from [doc_estadoTipoDocumento_subtipoDocumento] where active = 1 and id_subtipoDocumento = " & p_int_subtipo & " and id_estadoTipoDocumento = " & p_int_estado & ")")
    End Sub

    ''' <summary>Un modelo de equipo (cat_catalogo.equipo) con su nombre.</summary>
    Private Shared Function f_int_modelo(p_str_nombre As String, p_bol_manejaHorometro As Boolean, Optional p_int_subtipo As Integer = 1) As Integer
        ' The class stores the horometro flag and the name. The following SQL then forces
        ' `catalogo`, tipo 1 and the subtype on the shared cat_catalogo row. Later asserts need
        ' that catalogo name, for example " Modelo " & m in the generated name, or the " Antena "
        ' suffix.
        Dim obj As New cat_catalogo_equipo(c_int_usr)
        obj.a_bol_manejaHorometro = p_bol_manejaHorometro
        obj.a_str_catalogo_equipo = p_str_nombre
        f_int_guardar(obj)
        ' The subtype defaults to 1. Component models pass `enu_subTipoCatalogo.Componentes`
        ' instead.
        s_sql("update cat_catalogo set catalogo = '" & p_str_nombre & "', id_tipoCatalogo = 1, id_subTipoCatalogo = " & p_int_subtipo & " where id = " & obj.a_int_id)
        Return obj.a_int_id
    End Function

    ''' <summary>Un equipo del modelo en la sucursal, montado en p_int_idPadre si se da.</summary>
    Private Shared Function f_int_equipo(p_int_idSucursal As Integer, p_str_serial As String, p_dbl_horometro As Double, p_int_idModelo As Integer, Optional p_int_idPadre As Integer = 0) As Integer
        ' Datos creates the equipo with its serial and starting horometro. It is then reloaded,
        ' given its model and parent, and updated. A parent of 0 means the equipo is not mounted.
        Dim obj As equ_equipo = f_obj_eq(Datos.f_int_equipo(p_int_idSucursal, p_str_serial, p_dbl_horometro))
        obj.a_int_id_catalogo_equipo = p_int_idModelo
        obj.a_int_id_equipo = p_int_idPadre
        s_ok(obj.f_strActualizar())
        Return obj.a_int_id
    End Function

    ''' <summary>Una lectura de horómetro del equipo como la registra la página de lecturas.</summary>
    Private Shared Sub s_lectura(p_int_id As Integer, p_dbl_horometro As Double, p_dat_fecha As Date)
        ' Always records with `enu_tipoTraza.horometroEquipo`. HOR_1 shows that this type is
        ' stored as id_tipoTrazabilidad 7.
        s_ok(Equipo.f_str_actualizarHorometro(p_int_id, p_dbl_horometro, p_dat_fecha, c_int_usr, enu_tipoTraza.horometroEquipo))
    End Sub

    Private Shared Function f_int_ot(p_int_idEquipo As Integer) As Integer
        ' Saves an OT for the equipo and returns its id. HOR_1 and CAT_3 pass 0 when any document
        ' id will do.
        Dim obj As New doc_documento_ot(c_int_usr)
        obj.a_int_id_equipo = p_int_idEquipo
        Return f_int_guardar(obj)
    End Function

    Private Shared Function f_dtt_trazas(p_int_idEquipo As Integer, Optional p_str_filtro As String = "1=1") As DataTable
        ' Returns only active traces of the equipo. The extra filter is wrapped in parentheses so
        ' an "a or b" filter cannot escape the "and". Ordering by fecha_ff and then id is what
        ' makes positional asserts such as Rows(1) or "5,4" meaningful.
        Return equ_trazabilidad.f_dttequ_trazabilidades("active=1 and id_equipo=" & p_int_idEquipo & " and (" & p_str_filtro & ")", "fecha_ff, id", "", "01")
    End Function

    Private Shared Function f_int_estado(p_str_codigo As String) As Integer
        ' An equipo state is identified by its code. The code carries the marker, so the lookup by
        ' code returns this row.
        Return f_int_fila("equ_estadoEquipo", "estadoEquipo, estadoEquipo_codigo", "'Estado', '" & p_str_codigo & "'", "estadoEquipo_codigo", p_str_codigo)
    End Function

    Private Shared Sub s_temparioModelo(p_int_idModelo As Integer, p_int_idTempario As Integer)
        ' Links a model to a tempario. The table and column names contain dots, so they need
        ' brackets.
        s_sql("insert into [cat_catalogo.equipo_catalogo.tempario] (eid, [id_catalogo.equipo], [id_catalogo.tempario]) values ('01', " & p_int_idModelo & ", " & p_int_idTempario & ")")
    End Sub

    Private Shared Function f_int_tempario(p_str_nombre As String, Optional p_int_periodoHoras As Integer = 0) As Integer
        ' periodoHoras 0 is the default. HOR_1 uses 250 so the tempario has a period in hours.
        Dim obj As New cat_catalogo_tempario(c_int_usr)
        obj.a_str_catalogo = p_str_nombre
        obj.a_int_id_tipoCatalogo = enu_tipoCatalogo.Temparios
        obj.a_int_periodoHoras = p_int_periodoHoras
        Return f_int_guardar(obj)
    End Function

    ''' <summary>Una sección de preguntas (cat_seccionAtributo) con su orden.</summary>
    Private Shared Function f_int_seccion(p_str_nombre As String, p_int_orden As Integer, Optional p_str_codigo As String = "") As Integer
        ' The code defaults to "" here. CHK_3 passes codes such as "EQU-1" and "SUC-1" when the
        ' section must be recognised by code.
        Dim obj As New cat_seccionAtributo(c_int_usr)
        obj.a_str_seccionAtributo = p_str_nombre
        obj.a_str_seccionAtributo_codigo = p_str_codigo
        obj.a_int_orden = p_int_orden
        Return f_int_guardar(obj)
    End Function

    ''' <summary>Una pregunta o variable (cat_atributo) de la sección.</summary>
    Private Shared Function f_int_atributo(p_str_nombre As String, p_int_idSeccion As Integer, p_bol_esVariable As Boolean, p_int_tipo As Integer,
                                           Optional p_dbl_maximo As Double = 0, Optional p_str_codigo As String = "") As Integer
        Dim obj As New cat_atributo(c_int_usr)
        obj.a_str_atributo = p_str_nombre
        ' An empty code falls back to the name, so each attribute gets a code.
        obj.a_str_atributo_codigo = If(p_str_codigo = "", p_str_nombre, p_str_codigo)
        obj.a_int_id_seccionAtributo = p_int_idSeccion
        obj.a_bol_esVariable = p_bol_esVariable
        obj.a_int_id_tipoAtributo = p_int_tipo
        obj.a_dbl_ValorMaximo = p_dbl_maximo
        Return f_int_guardar(obj)
    End Function

    ''' <summary>Un valor de una pregunta para un equipo (equ_equipoAtributo).</summary>
    Private Shared Function f_int_valor(p_int_idEquipo As Integer, p_int_idAtributo As Integer, p_str_valor As String, Optional p_int_idOT As Integer = 0, Optional p_int_idLista As Integer = 0) As Integer
        ' The value is always dated s_dat_base. An OT or list id of 0 means the value belongs to
        ' neither.
        Dim obj As New equ_equipoAtributo(c_int_usr)
        obj.a_int_id_equipo = p_int_idEquipo
        obj.a_int_id_atributo = p_int_idAtributo
        obj.a_str_equipoAtributo = p_str_valor
        obj.a_dat_fecha_ff = s_dat_base
        obj.a_int_id_documento_ot = p_int_idOT
        obj.a_int_id_pruebaCheckList = p_int_idLista
        Return f_int_guardar(obj)
    End Function

    ''' <summary>Dos formatos de la tabla: el primero (orden 2) visible al perfil 2, el segundo (orden 1) no.</summary>
    Private Shared Function f_intV_formatos(p_str_tabla As String, p_str_grupo As String, p_str_marca As String) As Integer()
        ' First deactivates every category link of the table, so only the two formats created
        ' below are candidates when the report is chosen.
        s_sql("update rep_reporte_categoria set active = 0 where reporte_categoria = '" & p_str_tabla & "'")
        ' A random functionality id between 100000 and 899999. Only this id is granted to perfil
        ' 2; the second format uses id+1, which perfil 2 does not get.
        Dim int_funcionalidad As Integer = New Random().Next(100000, 900000)
        s_sql("insert into seg_perfil_funcionalidad (eid, id_perfil, id_funcionalidad) values ('01', 2, " & int_funcionalidad & ")")
        Dim int_categoria As Integer = f_int_fila("rep_categoria", "categoria", "'" & p_str_grupo & "'", "categoria", p_str_grupo)
        Dim intV(1) As Integer
        For i As Integer = 0 To 1
            ' With i=0 the format is "F0"&m with orden 2 and the granted functionality. With i=1
            ' it is "F1"&m with orden 1 and the ungranted one. EQU_1 and CAT_4 expect perfil 1 to
            ' get intV(1) and perfil 2 to get intV(0).
            intV(i) = f_int_fila("rep_reporte", "reporte, esformato, orden, id_funcionalidad", "'F" & i & p_str_marca & "', 1, " & (2 - i) & ", " & (int_funcionalidad + i), "reporte", "F" & i & p_str_marca)
            s_sql("insert into rep_reporte_categoria (eid, reporte_categoria, id_categoria, id_reporte) values ('01', '" & p_str_tabla & "', " & int_categoria & ", " & intV(i) & ")")
        Next
        Return intV
    End Function
#End Region

#Region "Movimientos"
    ''' <summary>
    ''' Takes an equipo with two levels of components through an installation at a client, a return
    ''' to the company's own site, and a move into an alquiler. It checks documents, traces and
    ''' where each component ends up.
    ''' </summary>
    <Fact>
    Public Sub MOV_1_instalaTrasladaYMueveEnAlquilerUnEquipoConSusComponentes()
        ' La fecha límite lee las horas de programación con la cultura del sitio.
        Using Datos.f_obj_culturaSitio()
            Dim m As String = Datos.f_str_marca()
            ' Gives salidaTaller and entrada a starting state in the flow. The salida assert below
            ' expects state 61.
            s_flujo(enu_subTipoDocumento.salidaTaller, 61)
            s_flujo(enu_subTipoDocumento.entrada, 51)
            Dim int_sucOrigen As Integer = f_int_sucursal("Bodega " & m)
            Dim int_cliente As Integer = Datos.f_int_tercero("Cliente " & m)
            Dim int_sucCliente As Integer = Datos.f_int_sucursal(int_cliente, "Planta " & m)
            Dim int_modeloComp As Integer = f_int_modelo("Motor " & m, False, enu_subTipoCatalogo.Componentes)
            ' The parent's model manages horometro and starts at 100. comp1 hangs from the parent
            ' and comp2 from comp1, so component moves are checked two levels deep.
            Dim int_id As Integer = f_int_equipo(int_sucOrigen, "E" & m, 100, f_int_modelo("Compresor " & m, True))
            Dim int_comp1 As Integer = f_int_equipo(int_sucOrigen, "C1" & m, 0, int_modeloComp, int_id)
            Dim int_comp2 As Integer = f_int_equipo(int_sucOrigen, "C2" & m, 0, int_modeloComp, int_comp1)
            Dim d As Date = s_dat_base.AddDays(1)

            ' Instalación en el cliente: un reporte de salida; el equipo y sus componentes quedan en la planta.
            s_ok(Equipo.f_str_registrarInstalacionOTraslado(f_obj_eq(int_id), int_cliente, int_sucCliente, 0, d, "Instalación " & m, c_int_usr, 150, c_str_uid, "01", True))
            ' The marker in the subject finds the salida document just created.
            Dim obj_rs As New doc_documento_salida(CInt(doc_documento_salida.f_dttdoc_documento_salidas("asunto='Instalación " & m & "'", "", "id", "01").Rows(0)(0)), c_int_usr)
            ' The expected values are subtype 15, the state 61 seeded above, and the client's
            ' sucursal.
            Assert.Equal("15:61:" & int_sucCliente, obj_rs.a_int_id_subtipoDocumento & ":" & obj_rs.a_int_id_estadoTipoDocumento & ":" & obj_rs.a_int_id_sucursal)
            Dim obj_equipo As equ_equipo = f_obj_eq(int_id)
            Assert.Equal(int_cliente, obj_equipo.a_int_id_tercero)
            Assert.Equal(150.0, obj_equipo.a_dbl_horometroActual)
            ' Exactly one type-4 trace is expected, tied to that salida.
            Assert.Equal(1, f_dtt_trazas(int_id, "id_tipoTrazabilidad=4 and id_documento=" & obj_rs.a_int_id).Rows.Count)
            For Each int_comp As Integer In {int_comp1, int_comp2}
                Assert.Equal(int_sucCliente, f_obj_eq(int_comp).a_int_id_sucursal)
                ' El componente se desmonta y se vuelve a montar en su padre en la nueva sucursal.
                Dim dtt As DataTable = f_dtt_trazas(int_comp, "id_tipoTrazabilidad in (4,5)")
                ' Traces come back ordered by date and id, so "5,4" means a type-5 trace came
                ' before a type-4 trace for each component.
                Assert.Equal("5,4", f_str_unir(dtt, Function(r) r("id_tipoTrazabilidad").ToString))
            Next

            ' Traslado con registro a una sucursal de la empresa propia: una entrada.
            Dim obj_propia As New ter_tercero(Datos.f_int_tercero("Propia " & m), c_int_usr)
            ' Marking the tercero as the company's own is what turns the next move into an entrada
            ' document.
            obj_propia.a_bol_esEmpresaPropia = True
            s_ok(obj_propia.f_strActualizar())
            Dim int_sucPropia As Integer = Datos.f_int_sucursal(obj_propia.a_int_id, "Taller " & m)
            s_ok(Equipo.f_str_registrarInstalacionOTraslado(f_obj_eq(int_id), obj_propia.a_int_id, int_sucPropia, 0, d.AddDays(2), "Regreso " & m, c_int_usr, 0, c_str_uid, "01", False, True))
            ' The query asks for id_subtipoDocumento only, so column 0 is the subtype, which is
            ' expected to be 6.
            Assert.Equal(6, CInt(doc_documento_entrada.f_dttdoc_documento_entradas("asunto='Regreso " & m & "'", "", "id_subtipoDocumento", "01").Rows(0)(0)))
            ' Checking comp2, the grandchild, shows the move reaches every level below the equipo.
            Assert.Equal(int_sucPropia, f_obj_eq(int_comp2).a_int_id_sucursal)

            ' A la sucursal de un alquiler: la traza lleva el alquiler y los componentes van con el equipo.
            Dim obj_alquiler As New doc_documento_alquiler(c_int_usr)
            ' The alquiler only needs to exist; its id is passed to the move and then looked up in
            ' the trace.
            f_int_guardar(obj_alquiler)
            s_ok(Equipo.f_str_registrarMovimientoAlquiler(f_obj_eq(int_id), int_cliente, int_sucCliente, 0, d.AddDays(3), "Alquiler", c_int_usr, 0, c_str_uid, "01", obj_alquiler.a_int_id))
            Assert.Equal(1, f_dtt_trazas(int_id, "[id_documento.alquiler]=" & obj_alquiler.a_int_id).Rows.Count)
            Assert.Equal(int_sucCliente, f_obj_eq(int_comp2).a_int_id_sucursal)

            ' Una lectura con fecha futura: el movimiento se registra pero la lectura no.
            Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_registrarInstalacionOTraslado(f_obj_eq(int_id), int_cliente, int_sucPropia, 0, Now.AddDays(1), "", c_int_usr, 300, c_str_uid, "01"))
            Assert.Equal(0, f_dtt_trazas(int_id, "id_tipoTrazabilidad=0 and horometro=300").Rows.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Mounts two components on a parent, rejects a cycle, lists components with the hours since
    ''' mounting, moves one component to another parent, and dismounts the other.
    ''' </summary>
    <Fact>
    Public Sub MOV_2_montaCambiaDePadreYDesmontaComponentes()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc As Integer = f_int_sucursal("Patio " & m)
        ' The sucursal's own tercero is passed as owner when mounting.
        Dim int_ter As Integer = New ter_sucursal(int_suc, c_int_usr).a_int_id_tercero
        Dim int_suc2 As Integer = f_int_sucursal("Obra " & m)
        Dim int_modelo As Integer = f_int_modelo("Camión " & m, True)
        Dim int_modeloComp As Integer = f_int_modelo("Llanta " & m, False, enu_subTipoCatalogo.Componentes)
        Dim int_padre As Integer = f_int_equipo(int_suc, "P" & m, 500, int_modelo)
        Dim int_padre2 As Integer = f_int_equipo(int_suc2, "Q" & m, 50, int_modelo)
        Dim int_comp1 As Integer = f_int_equipo(int_suc, "L1" & m, 0, int_modeloComp)
        Dim int_comp2 As Integer = f_int_equipo(int_suc, "L2" & m, 0, int_modeloComp)
        Dim obj_sistema As New cat_sistema(c_int_usr)
        obj_sistema.a_str_sistema = "Rodaje " & m
        f_int_guardar(obj_sistema)
        ' The position row belongs to the component model (its id goes in id_equipo). The
        ' subEquipos listing later reports 'Delantera' from it.
        s_sql("insert into cat_posicion (eid, id_equipo, posicion) values ('01', " & int_modeloComp & ", 'Delantera')")

        Assert.Equal("", Equipo.f_str_validarMontaje(int_comp1, int_padre, "01"))
        Assert.Equal("", Equipo.f_str_equipoAptoMontar(int_comp1, "01"))
        ' comp1 is mounted at reading 480 with position 7, which the trace must keep. comp2 below
        ' is mounted at 490 with no position.
        s_ok(Equipo.f_str_registrarMontaje(f_obj_eq(int_comp1), int_padre, obj_sistema.a_int_id, 0, int_ter, int_suc, s_dat_base, "Montaje", c_int_usr, 480, 7))
        s_ok(Equipo.f_str_registrarMontaje(f_obj_eq(int_comp2), int_padre, obj_sistema.a_int_id, 0, int_ter, int_suc, s_dat_base, "Montaje", c_int_usr, 490))
        Dim dtt As DataTable = f_dtt_trazas(int_comp1, "id_tipoTrazabilidad=4")
        Assert.Equal(int_padre, CInt(dtt.Rows(0)("id_equipo_padre")))
        Assert.Equal(7, CInt(dtt.Rows(0)("id_posicion")))

        ' Montar el padre bajo su componente cerraría un ciclo; el componente ya está montado.
        Assert.Equal("equipoEnMontaje", Equipo.f_str_validarMontaje(int_padre, int_comp1, "01"))
        Assert.Equal("equipoEnMontaje", Equipo.f_str_equipoAptoMontar(int_comp1, "01"))

        ' Los componentes del padre con las horas desde el montaje y la posición del modelo.
        dtt = Equipo.f_dtt_subEquipos(int_padre, "01")
        Assert.Equal(2, dtt.Rows.Count)
        Dim dtr As DataRow = dtt.Select("id=" & int_comp1)(0)
        ' The horometro shown is the parent's current 500 minus the 480 at which comp1 was
        ' mounted, giving 20.
        Assert.Equal("Rodaje " & m & ":20:Delantera", dtr("sistema").ToString & ":" & CDbl(dtr("horometro")) & ":" & dtr("posicion").ToString)
        ' Level 0 is the parent itself; both components are at level 1.
        Assert.Equal("0,1,1", f_str_unir(Equipo.f_dtt_componentesEquipos(int_padre, 0, "id,equipo"), Function(r) r("nivel").ToString))

        ' Al pasar a otro equipo el componente toma su dueño y su sucursal.
        s_ok(Equipo.f_str_registrarMovimientoHaciaEquipo(f_obj_eq(int_comp1), int_padre2, 0, 0, s_dat_base.AddDays(1), "Cambio", c_int_usr))
        Dim obj_comp As equ_equipo = f_obj_eq(int_comp1)
        Assert.Equal(int_padre2 & ":" & int_suc2, obj_comp.a_int_id_equipo & ":" & obj_comp.a_int_id_sucursal)
        ' The strict ">" leaves out the mount traces dated exactly s_dat_base. The remaining
        ' traces are the dismount from the first parent followed by the mount on the second.
        dtt = f_dtt_trazas(int_comp1, "fecha_ff>" & Idae.f_str_fechaBD_hora(s_dat_base))
        Assert.Equal("5:" & int_padre & ",4:" & int_padre2, f_str_unir(dtt, Function(r) r("id_tipoTrazabilidad").ToString & ":" & r("id_equipo_padre").ToString))

        ' El desmontaje deja la traza del padre del que sale.
        s_ok(Equipo.f_str_registrarDesmontaje(f_obj_eq(int_comp2), 0, s_dat_base.AddDays(2), "Desmontaje", c_int_usr, 495))
        dtt = f_dtt_trazas(int_comp2, "id_tipoTrazabilidad=5")
        Assert.Equal(int_padre & ":495", dtt.Rows(0)("id_equipo_padre").ToString & ":" & CDbl(dtt.Rows(0)("horometro")))
    End Sub

    ''' <summary>
    ''' Sends an equipo with an OT to a support tercero's workshop and brings it back. It checks the
    ''' dates, the documents and the equipo's sucursal and horometro at each step.
    ''' </summary>
    <Fact>
    Public Sub MOV_3_enviaASoporteYDevuelve()
        Dim m As String = Datos.f_str_marca()
        ' The workshop exit and entry subtypes each get a starting state in the flow.
        s_flujo(enu_subTipoDocumento.salidaTaller, 61)
        s_flujo(enu_subTipoDocumento.entradaTaller, 51)
        Dim int_suc As Integer = f_int_sucursal("Mina " & m)
        Dim int_soporte As Integer = Datos.f_int_tercero("Soporte " & m)
        Dim int_sucSoporte As Integer = Datos.f_int_sucursal(int_soporte, "Taller " & m)
        Dim int_id As Integer = f_int_equipo(int_suc, "S" & m, 100, f_int_modelo("Grúa " & m, True))
        Dim int_ot As Integer = f_int_ot(int_id)

        ' Una fecha futura no deja enviar: nada se escribe.
        Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_generarSoporte(Now.AddDays(1), 120, int_id, int_sucSoporte, int_soporte, int_ot, c_str_uid, "01", "01", "01", c_int_usr))
        Assert.Equal(-1, Equipo.f_int_equipoEnSoporte(int_id, "01"))

        ' Two hours before now is a valid reading date, and it is earlier than the return
        ' registered at Now below.
        s_ok(Equipo.f_str_generarSoporte(Now.AddHours(-2), 120, int_id, int_sucSoporte, int_soporte, int_ot, c_str_uid, "01", "01", "01", c_int_usr))
        Dim int_salida As Integer = Equipo.f_int_equipoEnSoporte(int_id, "01")
        Dim obj_salida As New doc_documento_salida(int_salida, c_int_usr)
        ' The exit is expected with subtype 15, linked to the OT, and issued from the origin
        ' sucursal, not the workshop.
        Assert.Equal("15:" & int_ot & ":" & int_suc, obj_salida.a_int_id_subtipoDocumento & ":" & obj_salida.a_int_id_documento & ":" & obj_salida.a_int_id_sucursal)
        Dim obj_equipo As equ_equipo = f_obj_eq(int_id)
        Assert.Equal(int_sucSoporte, obj_equipo.a_int_id_sucursal)
        Assert.Equal(120.0, obj_equipo.a_dbl_horometroActual)
        ' Exactly one type-8 trace flagged esSoporte is expected, tied to the exit.
        Assert.Equal(1, f_dtt_trazas(int_id, "esSoporte=1 and id_tipoTrazabilidad=8 and id_documento=" & int_salida).Rows.Count)
        Assert.Equal("equipoEnSoporte", Equipo.f_str_equipoAptoMontar(int_id, "01"))

        ' La devolución no puede ser anterior a la salida.
        Dim int_entrada As Integer = 0
        ' One day ago is before the exit at now minus two hours, so the return is rejected with
        ' "fechaInvalida".
        Assert.Equal("fechaInvalida", Equipo.f_str_devolverSoporte(Now.AddDays(-1), 130, int_id, int_entrada, c_str_uid, "01", "01", "01", c_int_usr))
        s_ok(Equipo.f_str_devolverSoporte(Now, 130, int_id, int_entrada, c_str_uid, "01", "01", "01", c_int_usr))
        Dim obj_entrada As New doc_documento_entrada(int_entrada, c_int_usr)
        ' The entry is subtype 14 and points back at the exit document.
        Assert.Equal("14:" & int_salida, obj_entrada.a_int_id_subtipoDocumento & ":" & obj_entrada.a_int_id_documento)
        obj_equipo = f_obj_eq(int_id)
        Assert.Equal(int_suc, obj_equipo.a_int_id_sucursal)
        Assert.Equal(130.0, obj_equipo.a_dbl_horometroActual)
    End Sub

    ''' <summary>
    ''' Builds a movement history for two equipos, reads it per equipo and for a list of equipos,
    ''' then checks loan and mount lookups.
    ''' </summary>
    <Fact>
    Public Sub MOV_4_historialDeMovimientosYQuienTieneElEquipo()
        Dim m As String = Datos.f_str_marca()
        ' The two sucursales each have their own tercero, and intV_ter lines up with intV_suc by
        ' index.
        Dim intV_suc() As Integer = {f_int_sucursal("SA " & m), f_int_sucursal("SB " & m)}
        Dim intV_ter() As Integer = intV_suc.Select(Function(s) New ter_sucursal(s, c_int_usr).a_int_id_tercero).ToArray()
        Dim int_modelo As Integer = f_int_modelo("Bomba " & m, False)
        Dim int_id1 As Integer = f_int_equipo(intV_suc(0), "M1" & m, 0, int_modelo)
        Dim int_id2 As Integer = f_int_equipo(intV_suc(0), "M2" & m, 0, int_modelo)
        ' El equipo 1 va de A a B y vuelve a A; el 2 va de A a B.
        For Each intV() As Integer In {New Integer() {int_id1, 0, 0}, New Integer() {int_id1, 1, 5}, New Integer() {int_id1, 0, 10}, New Integer() {int_id2, 0, 0}, New Integer() {int_id2, 1, 3}}
            s_ok(Equipo.f_str_registrarMovimientoHaciaSucursal(f_obj_eq(intV(0)), intV_ter(intV(1)), intV_suc(intV(1)), 0, s_dat_base.AddDays(intV(2)), "", c_int_usr))
        Next

        Dim dtt As DataTable = Equipo.f_dtt_movimientoEquipo(int_id1)
        ' Three moves give two rows: A to B over 5 days, then B to A. The first move to A at day 0
        ' does not add a row of its own.
        Assert.Equal(2, dtt.Rows.Count)
        Assert.EndsWith("SA " & m, dtt.Rows(0)("origen").ToString)
        Assert.EndsWith("SB " & m, dtt.Rows(0)("destino").ToString)
        Assert.Equal("5", dtt.Rows(0)("dias"))
        ' The table overload reads the equipo ids from the id_ObjImagen column.
        Dim dtt_equipos As New DataTable
        dtt_equipos.Columns.Add("id_ObjImagen", GetType(Integer))
        dtt_equipos.Rows.Add(int_id1)
        dtt_equipos.Rows.Add(int_id2)
        dtt = Equipo.f_dtt_movimientoEquipo(dtt_equipos)
        ' The rows are equipo 1's two plus equipo 2's single A-to-B row of 3 days.
        Assert.Equal(3, dtt.Rows.Count)
        Assert.Equal("3", dtt.Select("id_=" & int_id2)(0)("dias"))

        ' Quién lo tiene: el préstamo de la última traza y el equipo en que está montado.
        Assert.Equal(0, Equipo.f_int_idPrestamo(int_id1, "01"))
        Assert.Equal(0, Equipo.f_int_idEquipoEnMontaje(int_id1, "01"))
        ' The loan trace is dated day 12, after the last move at day 10, so it is the newest trace
        ' that f_int_idPrestamo reads.
        Dim obj_prestamo As New equ_prestamo(c_int_usr)
        f_int_guardar(obj_prestamo)
        Dim obj_traza As New equ_trazabilidad(c_int_usr)
        obj_traza.a_int_id_equipo = int_id1
        obj_traza.a_int_id_prestamo = obj_prestamo.a_int_id
        obj_traza.a_dat_fecha_ff = s_dat_base.AddDays(12)
        f_int_guardar(obj_traza)
        Assert.Equal(obj_prestamo.a_int_id, Equipo.f_int_idPrestamo(int_id1, "01"))
        Assert.Equal("equipoEnPrestamo", Equipo.f_str_equipoAptoMontar(int_id1, "01"))
        ' Equipo 2 is at B after its moves, so it is mounted with B's tercero and sucursal, at day
        ' 13 after the loan trace.
        s_ok(Equipo.f_str_registrarMontaje(f_obj_eq(int_id2), int_id1, 0, 0, intV_ter(1), intV_suc(1), s_dat_base.AddDays(13), "", c_int_usr))
        Assert.Equal(int_id1, Equipo.f_int_idEquipoEnMontaje(int_id2, "01"))
    End Sub
#End Region

#Region "Horómetros"
    ''' <summary>
    ''' Registers one reading through each overload of f_str_actualizarHorometro, then checks the
    ''' trace types, a correction, a late reading, and the rejected cases.
    ''' </summary>
    <Fact>
    Public Sub HOR_1_registraLecturasPorCadaFormaYLasValida()
        Dim m As String = Datos.f_str_marca()
        Dim int_id As Integer = f_int_equipo(f_int_sucursal("Patio " & m), "H" & m, 0, f_int_modelo("Tractor " & m, True))
        ' An OT with no equipo, used only as a document id for two of the readings.
        Dim int_doc As Integer = f_int_ot(0)
        Dim int_estado As Integer = f_int_estado("OP" & m)
        Dim d As Date = s_dat_base

        ' Cada forma en que las páginas registran una lectura.
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 100.0, d.AddDays(1), c_int_usr))
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 150.0, d.AddDays(2), c_int_usr, enu_tipoTraza.horometroEquipo))
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 200.0, d.AddDays(3), c_int_usr, enu_tipoTraza.horometroEquipo, "Ronda"))
        ' The fifth argument is an Integer document id, not an enu_tipoTraza, so this overload
        ' stores type 0 with the text "Hrs: 250".
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 250.0, d.AddDays(4), c_int_usr, int_doc))
        ' The 0 in the second position is the trace id. 0 means a new reading is recorded rather
        ' than an existing one updated.
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 0, 300.0, d.AddDays(5), c_int_usr))
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 0, 350.0, d.AddDays(6), c_int_usr, enu_tipoTraza.iniciaTurno, "Turno"))
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 0, 400.0, d.AddDays(7), c_int_usr, enu_tipoTraza.finTurno, "Fin", int_doc))
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 0, 450.0, d.AddDays(8), c_int_usr, enu_tipoTraza.horometroEquipo, "", 0, 0))
        s_ok(Equipo.f_str_actualizarHorometro(int_id, 0, 500.0, d.AddDays(9), c_int_usr, enu_tipoTraza.horometroEquipo, "", 0, 0, int_estado))
        Dim dtt As DataTable = f_dtt_trazas(int_id)
        Assert.Equal("0,7,7,0,0,1,2,7,7", f_str_unir(dtt, Function(r) r("id_tipoTrazabilidad").ToString))
        Assert.Equal("Hrs: 250", dtt.Rows(3)("trazabilidad"))
        Assert.Equal(int_doc, CInt(dtt.Rows(6)("id_documento")))
        ' Corregir una lectura la deja con su tipo.
        s_ok(Equipo.f_str_actualizarHorometro(int_id, CInt(dtt.Rows(1)("id")), 160.0, d.AddDays(2), c_int_usr, 0))
        Dim obj_traza As New equ_trazabilidad(CInt(dtt.Rows(1)("id")), c_int_usr)
        Assert.Equal("160:7", obj_traza.a_dbl_horometro & ":" & obj_traza.a_int_id_tipoTrazabilidad)
        Dim obj_equipo As equ_equipo = f_obj_eq(int_id)
        ' After the calls the equipo holds the newest reading (500 at day 9) and the state passed
        ' with it.
        Assert.Equal(500.0, obj_equipo.a_dbl_horometroActual)
        Assert.Equal(d.AddDays(9), obj_equipo.a_dat_ultimaLectura_fh)
        Assert.Equal(int_estado, obj_equipo.a_int_id_estadoEquipo)

        ' Una lectura atrasada válida queda como traza y no cambia el horómetro del equipo.
        Assert.Equal("", Equipo.f_str_horometroValido(180.0, int_id, d.AddDays(2).AddHours(5)))
        s_lectura(int_id, 180.0, d.AddDays(2).AddHours(5))
        Assert.Equal(500.0, f_obj_eq(int_id).a_dbl_horometroActual)
        ' Menor que una lectura anterior o con fecha futura: no se registra.
        Assert.Equal("horometroInvalido", Equipo.f_str_actualizarHorometro(int_id, 170.0, d.AddDays(5), c_int_usr, enu_tipoTraza.horometroEquipo))
        Assert.Equal("fechaInvalidaParaHorometro", Equipo.f_str_horometroValido(600.0, int_id, Now.AddDays(1)))
        ' Nine readings plus the late one make ten. The correction changed a row in place, and the
        ' refused readings added none.
        Assert.Equal(10, f_dtt_trazas(int_id).Rows.Count)
    End Sub

    ''' <summary>
    ''' Sets up a contract visit due at 1250 hours, with an average of 10 h/day. It then checks that
    ''' a new reading, with the actualizarVisitas setting on, replaces the visit with one dated from
    ''' the reading.
    ''' </summary>
    <Fact>
    Public Sub HOR_1_laLecturaReplanificaLasVisitasPorTrabajoDelContrato()
        Dim m As String = Datos.f_str_marca()
        Dim int_modelo As Integer = f_int_modelo("Cosechadora " & m, True)
        Dim int_id As Integer = f_int_equipo(f_int_sucursal("Finca " & m), "V" & m, 0, int_modelo)
        ' A tempario with a 250-hour period is linked to the model and used by the visit below.
        Dim int_tempario As Integer = f_int_tempario("Servicio 250 " & m, 250)
        s_temparioModelo(int_modelo, int_tempario)
        ' Starts the equipo at 1000 on the base date.
        s_lectura(int_id, 1000.0, s_dat_base)
        Dim obj_contrato As New cnt_contrato(c_int_usr)
        obj_contrato.a_dat_fechaInicio_ff = s_dat_base.Date.AddDays(-10)
        obj_contrato.a_dat_fechaFin_ff = Today.AddYears(1)
        f_int_guardar(obj_contrato)
        Dim obj_detalle As New cnt_contratoDetalleVisita(c_int_usr)
        obj_detalle.a_int_id_contrato = obj_contrato.a_int_id
        obj_detalle.a_bol_porTrabajo = True
        obj_detalle.a_dat_fecha_ff = obj_contrato.a_dat_fechaInicio_ff
        f_int_guardar(obj_detalle)
        Dim obj_ce As New cnt_contratoEquipo(c_int_usr)
        obj_ce.a_int_id_contrato = obj_contrato.a_int_id
        obj_ce.a_int_id_contratoDetalleVisita = obj_detalle.a_int_id
        obj_ce.a_int_id_equipo = int_id
        obj_ce.a_dat_fecha_ff = obj_contrato.a_dat_fechaInicio_ff
        ' 10 is the daily average the new visit date is projected with.
        obj_ce.a_dbl_promedio = 10
        f_int_guardar(obj_ce)
        ' The manejahorometro flag has no property on the class, so it is set with SQL.
        s_sql("update cnt_contratoEquipo set manejahorometro = 1 where id = " & obj_ce.a_int_id)
        Dim obj_visita As New cnt_visitaFija(c_int_usr)
        obj_visita.a_int_id_contratoEquipo = obj_ce.a_int_id
        obj_visita.a_int_id_contratoDetalleVisita = obj_detalle.a_int_id
        obj_visita.a_int_id_catalogo_tempario = int_tempario
        obj_visita.a_bol_esPorTrabajo = True
        ' The visit is due at 1250 hours and dated base + 25 days.
        obj_visita.a_dbl_horometro = 1250
        obj_visita.a_dat_fecha_ff = s_dat_base.Date.AddDays(25)
        f_int_guardar(obj_visita)

        ' Con la lectura de horómetro configurada, la visita se vuelve a proyectar desde la lectura (10 h/día).
        Datos.s_config("con", "actualizarVisitas", "7")
        Try
            s_lectura(int_id, 1200.0, s_dat_base.AddDays(10))
        Finally
            s_sql("delete from gen_config where eid='01' and modulo='con' and config='actualizarVisitas'")
        End Try
        ' The filter has no active condition, so zero rows means the old visit row no longer
        ' exists at all.
        Assert.Equal(0, cnt_visitaFija.f_dttcnt_visitaFijas("id=" & obj_visita.a_int_id, "", "id", "").Rows.Count)
        Dim dtt As DataTable = cnt_visitaFija.f_dttcnt_visitaFijas("active=1 and id_contratoEquipo=" & obj_ce.a_int_id, "fecha_ff", "horometro, fecha_ff", "01")
        ' The replacement is still due at 1250. Reading 1200 at base + 10 leaves 50 hours; at 10
        ' h/day that is 5 days, giving base + 15.
        Assert.Equal(1250.0, CDbl(dtt.Rows(0)("horometro")))
        Assert.Equal(s_dat_base.Date.AddDays(15), CDate(dtt.Rows(0)("fecha_ff")).Date)
    End Sub

    ''' <summary>
    ''' Deletes horometro readings and checks which reading the equipo falls back to. The only
    ''' reading of an equipo cannot be removed.
    ''' </summary>
    <Fact>
    Public Sub HOR_2_eliminaUnaLecturaYDevuelveElHorometroAnterior()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc As Integer = f_int_sucursal("Patio " & m)
        Dim int_modelo As Integer = f_int_modelo("Cargador " & m, True)
        Dim int_id As Integer = f_int_equipo(int_suc, "D" & m, 0, int_modelo)
        ' Readings of 100, 200 and 300 on days 1, 2 and 3.
        For i As Integer = 1 To 3
            s_lectura(int_id, i * 100.0, s_dat_base.AddDays(i))
        Next
        Dim dtt As DataTable = f_dtt_trazas(int_id)
        ' Una lectura intermedia solo se desactiva.
        s_ok(Equipo.f_str_eliminarTraza(CInt(dtt.Rows(1)("id")), int_id, c_int_usr))
        Assert.False(New equ_trazabilidad(CInt(dtt.Rows(1)("id")), c_int_usr).a_bol_active)
        Assert.Equal(300.0, f_obj_eq(int_id).a_dbl_horometroActual)
        ' La última: el equipo vuelve a la lectura anterior que sigue activa.
        s_ok(Equipo.f_str_eliminarTraza(CInt(dtt.Rows(2)("id")), int_id, c_int_usr))
        Dim obj_equipo As equ_equipo = f_obj_eq(int_id)
        Assert.Equal(100.0, obj_equipo.a_dbl_horometroActual)
        Assert.Equal(s_dat_base.AddDays(1), obj_equipo.a_dat_ultimaLectura_fh)
        ' Corregida la lectura equivocada, la nueva vuelve a ser la última.
        s_lectura(int_id, 250.0, s_dat_base.AddDays(4))
        Assert.Equal(250.0, f_obj_eq(int_id).a_dbl_horometroActual)

        ' La única lectura de un equipo no se puede eliminar.
        Dim int_id2 As Integer = f_int_equipo(int_suc, "D2" & m, 0, int_modelo)
        s_lectura(int_id2, 80.0, s_dat_base)
        Dim int_traza As Integer = CInt(f_dtt_trazas(int_id2).Rows(0)("id"))
        Assert.Equal("horometroNoEliminable", Equipo.f_str_eliminarTraza(int_traza, int_id2, c_int_usr))
        Assert.True(New equ_trazabilidad(int_traza, c_int_usr).a_bol_active)
    End Sub

    ''' <summary>
    ''' Imports a table of serial, reading and date. It checks the per-line result text and which
    ''' readings were applied.
    ''' </summary>
    <Fact>
    Public Sub HOR_3_importaLecturasDeUnArchivo()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc As Integer = f_int_sucursal("Patio " & m)
        Dim int_modelo As Integer = f_int_modelo("Grupo " & m, True)
        Dim int_id1 As Integer = f_int_equipo(int_suc, "I1" & m, 0, int_modelo)
        Dim int_id2 As Integer = f_int_equipo(int_suc, "I2" & m, 0, int_modelo)
        ' Equipo 2 already reads 900 at day 5, which decides whether its imported rows are valid.
        s_lectura(int_id2, 900.0, s_dat_base.AddDays(5))
        Dim dtt As New DataTable
        dtt.Columns.Add("serial", GetType(String))
        dtt.Columns.Add("horometro", GetType(Double))
        dtt.Columns.Add("fecha", GetType(Date))
        dtt.Rows.Add("I1" & m, 120.0, s_dat_base.AddDays(1))
        dtt.Rows.Add("I2" & m, 950.0, s_dat_base.AddDays(6))
        dtt.Rows.Add("I2" & m, 100.0, s_dat_base.AddDays(7))
        dtt.Rows.Add("NO" & m, 10.0, s_dat_base)

        ' The result has one line per row, separated by vbCrLf, numbered from 1. Empty entries are
        ' dropped before comparing.
        Dim strV_lineas() As String = Equipo.f_str_actualizarHorometrosMasivo(dtt, "01", c_int_usr).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Linea 1: Procesado|Linea 2: Procesado|Linea 3: SERIAL [I2" & m & "] Horometro invalido", String.Join("|", strV_lineas.Take(3)))
        ' StartsWith is used because the not-found line may carry more text after the fixed part.
        Assert.StartsWith("Linea 4: SERIAL [NO" & m & "] Equipo no encontrado", strV_lineas(3))
        Assert.Equal(120.0, f_obj_eq(int_id1).a_dbl_horometroActual)
        Assert.Equal(950.0, f_obj_eq(int_id2).a_dbl_horometroActual)
        ' Only the accepted row for equipo 2 leaves a type-7 "horometroImportado" trace, dated day
        ' 6.
        Dim dtt_traza As DataTable = f_dtt_trazas(int_id2, "id_tipoTrazabilidad=7 and trazabilidad='horometroImportado'")
        Assert.Equal(1, dtt_traza.Rows.Count)
        Assert.Equal(s_dat_base.AddDays(6), CDate(dtt_traza.Rows(0)("fecha_ff")))
    End Sub

    ''' <summary>
    ''' Registers a major repair that resets the horometro and closes a cycle. It then checks that a
    ''' lower reading is valid in the new cycle, and that a meter change closes and opens another
    ''' cycle.
    ''' </summary>
    <Fact>
    Public Sub HOR_4_registraOverhaulReiniciaElHorometroYMuestraLosCiclos()
        Dim m As String = Datos.f_str_marca()
        Dim int_id As Integer = f_int_equipo(f_int_sucursal("Patio " & m), "O" & m, 0, f_int_modelo("Motor " & m, True))
        s_lectura(int_id, 1500.0, s_dat_base.AddDays(1))
        Dim int_ot As Integer = f_int_ot(int_id)

        ' Reparación mayor con reinicio: se cierra el ciclo y empieza uno nuevo en 0.
        s_ok(Equipo.f_str_registrarOverhall(int_id, int_ot, True, True, True, 1600.0, 0.0, s_dat_base.AddDays(2), "Overhaul", c_int_usr, c_str_uid, "01"))
        Assert.Equal(0.0, f_obj_eq(int_id).a_dbl_horometroActual)
        Dim dtt_ciclos As DataTable = Equipo.f_dtt_ciclosHorometro(int_id)
        Assert.Equal("1", f_str_unir(dtt_ciclos, Function(r) r("nciclo").ToString))
        Dim int_ciclo As Integer = CInt(dtt_ciclos.Rows(0)("id"))
        ' Two type-12 traces are expected: 1600 with cycle 0, and the restart at 0 carrying the
        ' new cycle's id.
        Assert.Equal("1600:0,0:" & int_ciclo, f_str_unir(f_dtt_trazas(int_id, "id_tipoTrazabilidad=12"), Function(r) CDbl(r("horometro")) & ":" & r("id_cicloHorometro").ToString))
        Dim dtt As DataTable = Equipo.f_dtt_overHaults(int_id)
        Assert.Equal("Lectura: 1600 Hrs.:" & int_ot, dtt.Rows(0)("overhall").ToString & ":" & dtt.Rows(0)("id_documento.ot").ToString)
        ' Looking up by the OT returns the cycle; an OT id of -1 returns Nothing.
        Assert.Equal(int_ciclo, Equipo.f_obj_overhallExistenteOT(int_ot, "01").a_int_id)
        Assert.Null(Equipo.f_obj_overhallExistenteOT(-1, "01"))

        ' En el ciclo nuevo una lectura menor que las del anterior es válida.
        s_lectura(int_id, 300.0, s_dat_base.AddDays(3))
        Assert.Equal(300.0, f_obj_eq(int_id).a_dbl_horometroActual)
        ' Un cambio de horómetro sin reparación: cierra el ciclo 1 en 300 y abre el 2 en 50.
        s_ok(Equipo.f_str_registrarOverhall(int_id, 0, False, False, True, 300.0, 50.0, s_dat_base.AddDays(4), "Cambio de tablero", c_int_usr, c_str_uid, "01"))
        dtt_ciclos = Equipo.f_dtt_ciclosHorometro(int_id)
        ' Each cycle reads initial:final:hours. The first is 0 to 300, giving 300 hours; the new
        ' one is 50 to 50, giving 0.
        Assert.Equal("0:300:300,50:50:0", f_str_unir(dtt_ciclos, Function(r) CDbl(r("horometroInicial")) & ":" & CDbl(r("horometroFinal")) & ":" & CDbl(r("horas"))))
        Assert.Equal(300.0, Equipo.f_dbl_horometroAcumulado(f_obj_eq(int_id)))
    End Sub
#End Region

#Region "Variables"
    ''' <summary>
    ''' Registers variables from a technical report with a reading, corrects them, refuses a missing
    ''' date, and registers one loose variable with a state change.
    ''' </summary>
    <Fact>
    Public Sub VAR_1_registraLasVariablesDeUnReporteYSuHorometro()
        Dim m As String = Datos.f_str_marca()
        Dim int_id As Integer = f_int_equipo(f_int_sucursal("Patio " & m), "R" & m, 0, f_int_modelo("Turbina " & m, True))
        Dim int_seccion As Integer = f_int_seccion("Condición " & m, 1)
        ' Presión and Temperatura are variables (esVariable True) of type 2 in the same section.
        Dim int_presion As Integer = f_int_atributo("Presión " & m, int_seccion, True, 2)
        Dim int_ot As Integer = f_int_ot(int_id)
        Dim obj_reporte As New ort_reporteTecnico(c_int_usr)
        Dim int_rt As Integer = f_int_guardar(obj_reporte)
        ' The programación ties the report to the OT, and the values are later expected with both
        ' ids.
        Dim obj_programacion As New ort_programacion(c_int_usr)
        obj_programacion.a_int_id_reporteTecnico = int_rt
        obj_programacion.a_int_id_documento_ot = int_ot
        f_int_guardar(obj_programacion)
        ' The table carries the attribute id in "atributo" and the value text in "equipoAtributo".
        Dim dtt_variables As New DataTable
        dtt_variables.Columns.Add("atributo", GetType(Integer))
        dtt_variables.Columns.Add("equipoAtributo", GetType(String))
        dtt_variables.Rows.Add(int_presion, "30")
        dtt_variables.Rows.Add(f_int_atributo("Temperatura " & m, int_seccion, True, 2), "80")

        ' El reporte deja la lectura ligada a él y los valores del reporte y la OT.
        s_ok(New Variables().f_str_registrarVariables(dtt_variables, int_id, int_rt, int_ot, 300, s_dat_base, c_int_usr, "01", c_str_uid))
        Dim dtt_traza As DataTable = f_dtt_trazas(int_id, "id_reporteTecnico=" & int_rt)
        ' Exactly one trace is linked to the report, holding reading 300.
        Assert.Equal("300", f_str_unir(dtt_traza, Function(r) CDbl(r("horometro")).ToString))
        Dim dtt As DataTable = equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & int_id & " and id_reporteTecnico=" & int_rt & " and [id_documento.ot]=" & int_ot, "id_atributo", "equipoAtributo", "01")
        ' The values come back ordered by id_atributo. Presión was created first, so "30,80".
        Assert.Equal("30,80", f_str_unir(dtt, Function(r) r(0).ToString))
        ' Corregido el reporte, la misma traza toma la nueva lectura.
        s_ok(New Variables().f_str_registrarVariables(dtt_variables, int_id, int_rt, int_ot, 320, s_dat_base, c_int_usr, "01", c_str_uid))
        ' Registering the same report again updates the same trace to 320 and moves the equipo to
        ' 320.
        Assert.Equal(320.0, New equ_trazabilidad(CInt(dtt_traza.Rows(0)("id")), c_int_usr).a_dbl_horometro)
        Assert.Equal(320.0, f_obj_eq(int_id).a_dbl_horometroActual)
        ' Sin fecha no se registra nada.
        Assert.Equal("verificarInformacion", New Variables().f_str_registrarVariables(dtt_variables, int_id, int_rt, int_ot, 330, #1/1/1900#, c_int_usr, "01", c_str_uid))

        ' Una variable suelta con su lectura y el estado del equipo.
        Dim int_estado As Integer = f_int_estado("AL" & m)
        s_ok(Equipo.f_str_regVariables(int_id, s_dat_base.AddDays(1), "PRES", 350, 32.5, int_presion, c_int_usr, int_estado, c_str_uid, "01"))
        ' The id_reporteTecnico=0 filter selects the loose value. It is stored as the text "32.5".
        Assert.Equal("32.5", equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & int_id & " and id_reporteTecnico=0", "", "equipoAtributo", "01").Rows(0)(0))
        Dim obj_equipo As equ_equipo = f_obj_eq(int_id)
        Assert.Equal(350.0, obj_equipo.a_dbl_horometroActual)
        Assert.Equal(int_estado, obj_equipo.a_int_id_estadoEquipo)
    End Sub

    ''' <summary>
    ''' Builds a model with two variables and two characteristics in two sections. It checks every
    ''' listing: last values, grouped rows, editable readings, characteristics with defaults, and
    ''' checklist answers.
    ''' </summary>
    <Fact>
    Public Sub VAR_2_muestraVariablesCaracteristicasYRespuestasDeLista()
        Dim m As String = Datos.f_str_marca()
        Dim int_modelo As Integer = f_int_modelo("Caldera " & m, True)
        Dim int_id As Integer = f_int_equipo(f_int_sucursal("Patio " & m), "W" & m, 0, int_modelo)
        Dim int_seccion1 As Integer = f_int_seccion("Motor " & m, 1)
        Dim int_seccion2 As Integer = f_int_seccion("Placa " & m, 2)
        ' Presión has a catalog maximum of 50; Nivel has none.
        Dim int_presion As Integer = f_int_atributo("Presión " & m, int_seccion1, True, 2, 50)
        Dim int_nivel As Integer = f_int_atributo("Nivel " & m, int_seccion1, True, 2)
        Dim int_color As Integer = f_int_atributo("Color " & m, int_seccion2, False, 1)
        Dim int_voltaje As Integer = f_int_atributo("Voltaje " & m, int_seccion2, False, 1)
        ' Each triple is {attribute, orden, default}. The default goes into
        ' [catalogo.equipo_atributo]: Rojo for Color, 220 for Voltaje, none for the variables.
        For Each objV() As Object In {New Object() {int_presion, 1, ""}, New Object() {int_nivel, 2, ""}, New Object() {int_color, 1, "Rojo"}, New Object() {int_voltaje, 2, "220"}}
            s_sql("insert into [cat_catalogo.equipo_atributo] (eid, [id_catalogo.equipo], id_atributo, orden, [catalogo.equipo_atributo]) values ('01', " & int_modelo & ", " & objV(0) & ", " & objV(1) & ", '" & objV(2).ToString & "')")
        Next
        ' Presión reads 20 on day 0 and 25 on day 1, Nivel reads 3 on day 1, and Color is saved as
        ' "Azul".
        s_ok(Equipo.f_str_regVariables(int_id, s_dat_base, "", 100, 20, int_presion, c_int_usr, 0, c_str_uid, "01"))
        s_ok(Equipo.f_str_regVariables(int_id, s_dat_base.AddDays(1), "", 110, 25, int_presion, c_int_usr, 0, c_str_uid, "01"))
        s_ok(Equipo.f_str_regVariables(int_id, s_dat_base.AddDays(1), "", 110, 3, int_nivel, c_int_usr, 0, c_str_uid, "01"))
        f_int_valor(int_id, int_color, "Azul")

        ' Las variables del modelo con su último valor; los límites del catálogo si el modelo no tiene.
        Dim dtt As DataTable = Equipo.f_dtt_variables(int_id, "01")
        ' Only the two variables are listed, not the characteristics.
        Assert.Equal(2, dtt.Rows.Count)
        Dim dtr As DataRow = dtt.Select("id_atributo=" & int_presion)(0)
        ' The last value is 25, the maximum is the catalog's 50, and the date comes back as
        ' dd/MM/yyyy text.
        Assert.Equal("25:25:50:" & s_dat_base.AddDays(1).ToString("dd/MM/yyyy"), CDbl(dtr("ultimovalor")) & ":" & CDbl(dtr("valor")) & ":" & CDbl(dtr("valormaximo")) & ":" & dtr("fecha_ff").ToString)
        ' Agrupadas: una fila de sección (-1) y sus variables con sangría.
        dtt = Equipo.f_dtt_variablesAgrupadas(int_id, "01", c_int_usr)
        ' The section row has id -1 and an upper-case name. Each variable follows with three
        ' leading spaces.
        Assert.Equal("-1:" & ("Motor " & m).ToUpper & ",0:   Presión " & m & ",0:   Nivel " & m, f_str_unir(dtt, Function(r) r("id").ToString & ":" & r("cat_atributo_atributo").ToString))
        ' Las lecturas de una variable, con o sin rango de fechas.
        Assert.Equal(2, Equipo.f_dtt_variablesEditables(#1/1/1900#, #1/1/1900#, int_presion, int_id, "01").Rows.Count)
        ' The range starts at 09:00 on the base day, which leaves out the 08:00 reading of 20 and
        ' keeps 25.
        dtt = Equipo.f_dtt_editarVariables(s_dat_base.AddHours(1), s_dat_base.AddDays(2), int_presion, int_id, "01", c_int_usr)
        Assert.Equal("25", f_str_unir(dtt, Function(r) CDbl(r("valor")).ToString))

        ' Las características: cabecera de sección, el valor guardado o nada, y el valor por defecto del modelo.
        dtt = Equipo.f_dtt_caracteristicas(int_id, "01")
        ' Only section 2 has characteristics, so its header is the first row.
        Assert.Equal("Placa " & m, dtt.Rows(0)("cat_atributo_atributo"))
        Assert.Equal("Azul", dtt.Select("id_atributo=" & int_color)(0)("valor"))
        ' Voltaje has no saved value, so valor is empty and valorDefecto shows the model's 220.
        Assert.Equal(":220", dtt.Select("id_atributo=" & int_voltaje)(0)("valor").ToString & ":" & dtt.Select("id_atributo=" & int_voltaje)(0)("valorDefecto").ToString)

        ' Las respuestas de una lista de chequeo en una OT.
        Dim obj_lista As New cat_pruebaCheckList(c_int_usr)
        f_int_guardar(obj_lista)
        ' Each pair is {attribute, orden} in the checklist: Color 1, Voltaje 2, Presión 1.
        For Each intV() As Integer In {New Integer() {int_color, 1}, New Integer() {int_voltaje, 2}, New Integer() {int_presion, 1}}
            Dim obj_pregunta As New cat_pruebaCheckList_atributo(c_int_usr)
            obj_pregunta.a_int_id_pruebaCheckList = obj_lista.a_int_id
            obj_pregunta.a_int_id_atributo = intV(0)
            obj_pregunta.a_int_orden = intV(1)
            f_int_guardar(obj_pregunta)
        Next
        Dim int_ot As Integer = f_int_ot(int_id)
        ' The answer "Verde" is saved for this OT and list only; the earlier "Azul" has neither.
        f_int_valor(int_id, int_color, "Verde", int_ot, obj_lista.a_int_id)
        dtt = Equipo.f_dtt_variablesChecklist(int_id, int_ot, "01", obj_lista.a_int_id)
        Assert.Equal("Placa " & m & ",Color " & m & "=Verde,Voltaje " & m & "=",
                     f_str_unir(dtt, Function(r) r("cat_atributo_atributo").ToString & If(IsDBNull(r("id_atributo")) OrElse CInt(r("id_atributo")) = int_seccion2, "", "=" & r("valor").ToString)))
        dtt = Equipo.f_dtt_variablesChecklistEquipo(int_id, int_ot, "01", obj_lista.a_int_id)
        ' The equipo variant lists both sections with all their attributes, Motor first.
        Assert.Equal("Motor " & m & ",Presión " & m & ",Placa " & m & ",Color " & m & ",Voltaje " & m, f_str_unir(dtt, Function(r) r("cat_atributo_atributo").ToString))
    End Sub
#End Region

#Region "Producción"
    ''' <summary>
    ''' Saves two shifts as pairs of start and end traces, corrects the first, deletes the second,
    ''' and refuses a shift that starts in the future.
    ''' </summary>
    <Fact>
    Public Sub PRO_1_registraCorrigeYEliminaTurnos()
        Dim m As String = Datos.f_str_marca()
        Dim int_id As Integer = f_int_equipo(f_int_sucursal("Mina " & m), "T" & m, 0, f_int_modelo("Volqueta " & m, True))
        ' Starts the equipo at 1000, so the first shift's start reading is valid.
        s_lectura(int_id, 1000.0, s_dat_base)
        Dim d As Date = s_dat_base.Date
        s_ok(Produccion.f_str_guardarTurno(int_id, d.AddDays(1).AddHours(6), d.AddDays(1).AddHours(14), 1000, 1008, "Turno A", 0, 0, c_int_usr, "01"))
        s_ok(Produccion.f_str_guardarTurno(int_id, d.AddDays(2).AddHours(6), d.AddDays(2).AddHours(14), 1008, 1016, "Turno B", 0, 0, c_int_usr, "01"))
        Dim dtt As DataTable = f_dtt_trazas(int_id, "id_tipoTrazabilidad in (1,2)")
        ' Each shift gives a type-1 trace with the start reading and a type-2 trace with the end
        ' reading. Only the end trace carries the text.
        Assert.Equal("1:1000,2:1008:Turno A,1:1008,2:1016:Turno B", f_str_unir(dtt, Function(r) r("id_tipoTrazabilidad").ToString & ":" & CDbl(r("horometro")) & If(r("trazabilidad").ToString = "", "", ":" & r("trazabilidad").ToString)))
        Assert.Equal(1016.0, f_obj_eq(int_id).a_dbl_horometroActual)

        ' Corregir el primer turno cambia sus dos trazas.
        s_ok(Produccion.f_str_guardarTurno(int_id, d.AddDays(1).AddHours(6), d.AddDays(1).AddHours(13), 1000, 1007, "Corregido", CInt(dtt.Rows(0)("id")), CInt(dtt.Rows(1)("id")), c_int_usr, "01"))
        Dim obj_fin As New equ_trazabilidad(CInt(dtt.Rows(1)("id")), c_int_usr)
        Assert.Equal("1007:2", obj_fin.a_dbl_horometro & ":" & obj_fin.a_int_id_tipoTrazabilidad)
        Assert.Equal(d.AddDays(1).AddHours(13), obj_fin.a_dat_fecha_ff)

        ' Eliminar el segundo turno desactiva sus trazas.
        s_ok(Produccion.f_str_eliminarTurno(CInt(dtt.Rows(2)("id")), CInt(dtt.Rows(3)("id")), "01", c_int_usr))
        Assert.Equal(2, f_dtt_trazas(int_id, "id_tipoTrazabilidad in (1,2)").Rows.Count)
        ' Un turno que empieza en el futuro no se registra.
        Assert.Equal("horometroInvalido", Produccion.f_str_guardarTurno(int_id, Now.AddDays(1), Now.AddDays(1).AddHours(8), 1020, 1028, "", 0, 0, c_int_usr, "01"))
        Assert.Equal(2, f_dtt_trazas(int_id, "id_tipoTrazabilidad in (1,2)").Rows.Count)
    End Sub

    ''' <summary>
    ''' Creates equipment events and checks overlap, open events, event traces (also under an
    ''' alquiler line), event states, consumables, and deletion.
    ''' </summary>
    <Fact>
    Public Sub PRO_2_registraUnEventoConSusTrazasEstadosEInsumosYLoElimina()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc As Integer = f_int_sucursal("Planta " & m)
        Dim int_id As Integer = f_int_equipo(int_suc, "F" & m, 0, f_int_modelo("Molino " & m, True))
        s_lectura(int_id, 2000.0, s_dat_base)
        Dim d As Date = s_dat_base.Date.AddDays(1)
        Dim int_ot As Integer = f_int_ot(int_id)
        ' Inserts a dis_evento row and loads it. The end time is written into duracion_hh. The
        ' name doubles as code and as the marker the row is found by.
        Dim f_obj_evento = Function(p_dat_inicio As Date, p_dat_fin As Date, p_str_nombre As String) New dis_evento(f_int_fila("dis_evento", "id_equipo, fechaHoraInicio_ff, duracion_hh, evento, codigo",
            int_id & ", " & Idae.f_str_fechaBD_hora(p_dat_inicio) & ", " & Idae.f_str_fechaBD_hora(p_dat_fin) & ", '" & p_str_nombre & "', '" & p_str_nombre & "'", "evento", p_str_nombre), c_int_usr)
        ' A closed event from 10:00 to 14:00 on day 1.
        Dim obj_evento As dis_evento = f_obj_evento(d.AddHours(10), d.AddHours(14), "Parada " & m)
        ' #1/1/1900# as the end leaves the event open.
        Dim obj_abierto As dis_evento = f_obj_evento(d.AddDays(1).AddHours(8), #1/1/1900#, "Abierto " & m)

        ' Cruces y consultas de los eventos.
        Dim obj_cruce As New dis_evento(c_int_usr)
        obj_cruce.a_int_id_equipo = int_id
        obj_cruce.a_dat_fechaHoraInicio_ff = d.AddHours(12)
        obj_cruce.a_dat_duracion_hh = d.AddHours(16)
        ' 12:00–16:00 overlaps 10:00–14:00, so the call returns the overlapped event's name.
        ' Starting at 14:00 only touches it and returns "".
        Assert.Equal("Parada " & m, Produccion.f_str_CruceEvento(obj_cruce, "01"))
        obj_cruce.a_dat_fechaHoraInicio_ff = d.AddHours(14)
        Assert.Equal("", Produccion.f_str_CruceEvento(obj_cruce, "01"))
        Assert.Equal(obj_abierto.a_int_id, CInt(Produccion.f_dtt_eventosAbiertosEquipo(int_id.ToString, "01").Rows(0)("id")))
        ' The open event falls between day 1 and now, so it is the one row.
        Assert.Equal(1, Produccion.f_dtt_eventosAbiertosEquipo(int_id.ToString, d, Now, "01").Rows.Count)
        ' Leaving out the only open event leaves none.
        Assert.Equal(0, Produccion.f_dtt_eventosAbiertosEquipoDistintoAActual(int_id.ToString, "01", obj_abierto.a_int_id).Rows.Count)
        Assert.True(Produccion.f_bol_tieneEventoResgitradoCodigo("Parada " & m, 0))
        Assert.True(Produccion.f_bln_motivoEsFalla(f_int_fila("dis_motivoEvento", "motivoEvento, esFalla", "'Rotura " & m & "', 1", "motivoEvento", "Rotura " & m)))

        ' La traza del evento; registrarla de nuevo la corrige.
        s_ok(Produccion.f_str_crearTrazaEvento(obj_evento, 2010, c_int_usr, int_ot, c_str_uid, "01"))
        s_ok(Produccion.f_str_crearTrazaEvento(obj_evento, 2012, c_int_usr, int_ot, c_str_uid, "01"))
        Assert.Equal("7:2012", f_str_unir(f_dtt_trazas(int_id, "id_evento=" & obj_evento.a_int_id), Function(r) r("id_tipoTrazabilidad").ToString & ":" & CDbl(r("horometro"))))
        Assert.Equal(2012.0, Produccion.f_dbl_horometroEvento(obj_evento.a_int_id, "01"))
        Assert.Equal(int_ot, CInt(Produccion.f_int_otEvento(obj_evento.a_int_id, "01")))
        ' En alquiler: una traza al inicio y otra de retiro al final, en la sucursal de la línea.
        Dim obj_detalle As New equ_detalleAlquiler(c_int_usr)
        obj_detalle.a_int_id_equipo = int_id
        obj_detalle.a_int_id_sucursal = int_suc
        f_int_guardar(obj_detalle)
        Dim obj_evento2 As dis_evento = f_obj_evento(d.AddHours(16), d.AddHours(20), "Standby " & m)
        s_ok(Produccion.f_str_crearTrazaEvento(obj_evento2, 2020, c_int_usr, 0, c_str_uid, "01", obj_detalle.a_int_id, 2025))
        Dim dtt As DataTable = f_dtt_trazas(int_id, "id_evento=" & obj_evento2.a_int_id)
        ' A type-1 trace at 2020 and a type-2 trace at 2025; the second is dated at the event's
        ' end, 20:00.
        Assert.Equal("1:2020,2:2025", f_str_unir(dtt, Function(r) r("id_tipoTrazabilidad").ToString & ":" & CDbl(r("horometro"))))
        Assert.Equal(d.AddHours(20), CDate(dtt.Rows(1)("fecha_ff")))

        ' Los estados del evento: el primero queda con la fecha de inicio del evento.
        s_ok(Produccion.f_str_guardarEstatusEvento(obj_evento.a_int_id, 0, 1, d.AddHours(10).AddMinutes(30), "Reportado", True, 0, c_int_usr, "01", c_str_uid))
        s_ok(Produccion.f_str_guardarEstatusEvento(obj_evento.a_int_id, 1, 2, d.AddHours(12).AddSeconds(45), "En reparación", False, 0, c_int_usr, "01", c_str_uid))
        s_ok(Produccion.f_str_guardarEstatusEvento(obj_evento.a_int_id, 2, 2, d.AddHours(13), "Esperando repuesto", False, 0, c_int_usr, "01", c_str_uid))
        dtt = dis_evento_estadoEvento.f_dttdis_evento_estadoEventos("id_evento=" & obj_evento.a_int_id, "id", "fechaHoraRegistro_fh, evento_estadoEvento", "01")
        ' Times are compared as HH:mm, so the seconds passed with the second save play no part.
        Assert.Equal(d.AddHours(10).ToString("HH:mm") & " Reportado," & d.AddHours(13).ToString("HH:mm") & " Esperando repuesto", f_str_unir(dtt, Function(r) CDate(r(0)).ToString("HH:mm") & " " & r(1).ToString))

        ' Los insumos del evento, cada uno con la cantidad y el nombre de su actividad.
        Dim intV_actividades(1) As Integer
        For i As Integer = 0 To 1
            Dim obj_actividad As New cat_catalogo_actividad(c_int_usr)
            obj_actividad.a_str_catalogo_actividad = "Cambiar " & i
            intV_actividades(i) = f_int_guardar(obj_actividad)
        Next
        ' The activity ids go in as one comma-separated string, and each gets quantity 2.
        s_ok(Produccion.f_str_guardarEventoCatalogo(String.Join(",", intV_actividades), obj_evento.a_int_id, 2, c_str_uid, "01", c_int_usr))
        dtt = dis_evento_catalogo.f_dttdis_evento_catalogos("active=1 and id_evento=" & obj_evento.a_int_id, "id_catalogo", "cantidad, evento_catalogo", "01")
        ' Each consumable row is expected to carry its activity's name and the quantity 2.
        Assert.Equal("Cambiar 0:2,Cambiar 1:2", f_str_unir(dtt, Function(r) r("evento_catalogo").ToString & ":" & CDbl(r("cantidad"))))

        ' Eliminar el evento desactiva sus trazas, sus insumos y el evento.
        s_ok(Produccion.f_str_eliminarEvento(obj_evento.a_int_id, "01", c_int_usr))
        ' After deletion no active trace, no active consumable and no active event remain.
        Assert.Equal(0, f_dtt_trazas(int_id, "id_evento=" & obj_evento.a_int_id).Rows.Count)
        Assert.Equal(0, dis_evento_catalogo.f_dttdis_evento_catalogos("active=1 and id_evento=" & obj_evento.a_int_id, "", "id", "01").Rows.Count)
        Assert.False(New dis_evento(obj_evento.a_int_id, c_int_usr).a_bol_active)
    End Sub
#End Region

#Region "Hoja de vida del equipo"
    ''' <summary>
    ''' Checks serial validation, generated names (including the configurable field), hidden fields,
    ''' how location passes to components, and which print format each profile gets.
    ''' </summary>
    <Fact>
    Public Sub EQU_1_serialNombreGeneradoCamposOcultosUbicacionYFormato()
        Dim m As String = Datos.f_str_marca()
        Dim int_ter As Integer = Datos.f_int_tercero("Dueño " & m)
        Dim int_suc As Integer = Datos.f_int_sucursal(int_ter, "Sede " & m)
        Dim int_modelo As Integer = f_int_modelo("Modelo " & m, True)
        ' Gives the model a family through SQL. The family name then appears in the generated
        ' name.
        s_sql("update [cat_catalogo.equipo] set id_familia = " & f_int_fila("gen_familia", "familia", "'Familia " & m & "'", "familia", "Familia " & m) & " where id = " & int_modelo)
        Dim int_id As Integer = f_int_equipo(int_suc, "N" & m, 0, int_modelo)

        ' El serial ya usado por otro equipo devuelve ese equipo y su dueño.
        Assert.Equal("Equipo N" & m & "-Dueño " & m, Equipo.f_str_validarSerial(0, "N" & m, "01"))
        Assert.Equal("", Equipo.f_str_validarSerial(int_id, "N" & m, "01"))

        ' El nombre generado: serial y CMM del modelo (clase y modelo), o el campo configurado.
        Dim str_cmm As String = " Familia " & m & " Modelo " & m
        Assert.Equal("N" & m & str_cmm, Equipo.f_str_CMM(int_id.ToString, enu_cmm_procedimiento.sel_equ_CMM_general.ToString))
        ' The overload with serial and model builds the same text for a serial that no equipo has.
        Assert.Equal("X1" & str_cmm, Equipo.f_str_CMM("X1", int_modelo, "01"))
        s_sql("update cat_catalogo set catalogo_codigo = 'REF-" & m & "' where id = " & int_modelo)
        Datos.s_config("equipos", "cmm", "1catalogo_codigo")
        Try
            ' With the setting "1catalogo_codigo" the name becomes "X1 REF-…". With
            ' "0campoQueNoExiste" it is expected to be just the family and model text, without the
            ' serial.
            Assert.Equal("X1 REF-" & m, Equipo.f_str_CMM("X1", int_modelo, "01"))
            Datos.s_config("equipos", "cmm", "0campoQueNoExiste")
            Assert.Equal(str_cmm.Trim(), Equipo.f_str_CMM("X1", int_modelo, "01"))
        Finally
            ' The Finally removes the cmm setting so later calls use the default name.
            s_sql("delete from gen_config where eid='01' and modulo='equipos' and config='cmm'")
        End Try
        ' La variante de actualización deja el nombre en el equipo.
        Assert.Equal("N" & m & str_cmm, Equipo.f_str_CMM(int_id.ToString, enu_cmm_procedimiento.sel_equ_CMM_Actualizar.ToString))
        ' Unlike the general variant, the Actualizar variant also stores the name on the equipo.
        Assert.Equal("N" & m & str_cmm, f_obj_eq(int_id).a_str_equipo)
        ' El de una OT: serial, equipo, sucursal y cliente.
        Dim obj_ot As New doc_documento_ot(c_int_usr)
        obj_ot.a_int_id_equipo = int_id
        obj_ot.a_int_id_sucursal = int_suc
        obj_ot.a_int_id_tercero_cliente = int_ter
        f_int_guardar(obj_ot)
        ' The document's generated name is expected to equal what OT.f_str_CMMOT builds from the
        ' serial, the equipo name, the sucursal and the owner.
        Assert.Equal(OT.f_str_CMMOT("N" & m, "N" & m & str_cmm, "Sede " & m, "Dueño " & m), Documento.f_str_CMM(obj_ot.a_int_id.ToString, enu_cmm_procedimiento.sel_doc_CMM_general.ToString))

        ' Campos ocultos: se ven solo los que lista la configuración.
        s_sql("delete from gen_config where eid='01' and modulo='param' and config='CamposEquipos'")
        Assert.Equal("", Equipo.f_str_camposOcultos("01"))
        Datos.s_config("param", "CamposEquipos", "1,4,6")
        Try
            Assert.Equal("ter_tercero_servicio_tercero, ter_tercero_comprador_tercero, nombreContacto, horasGarantia, fechaImportacion_ff, observaciones, costo, ", Equipo.f_str_camposOcultos("01"))
        Finally
            s_sql("delete from gen_config where eid='01' and modulo='param' and config='CamposEquipos'")
        End Try

        ' La ubicación del equipo pasa a sus componentes, a cualquier profundidad.
        Dim obj_padre As equ_equipo = f_obj_eq(int_id)
        obj_padre.a_str_ubicacion = "Nave 3"
        obj_padre.a_int_id_zona = 7
        s_ok(obj_padre.f_strActualizar())
        Dim int_hijo As Integer = f_int_equipo(f_int_sucursal("Lejos " & m), "NH" & m, 0, int_modelo, int_id)
        Dim int_nieto As Integer = f_int_equipo(f_int_sucursal("Otra " & m), "NN" & m, 0, int_modelo, int_hijo)
        s_ok(Equipo.f_str_actualizarDetalleEquipos(int_id, 0, c_int_usr))
        For Each obj As equ_equipo In {f_obj_eq(int_hijo), f_obj_eq(int_nieto)}
            ' Both levels end with the parent's sucursal, owner, zona and location.
            Assert.Equal(int_suc & ":" & int_ter & ":7:Nave 3", obj.a_int_id_sucursal & ":" & obj.a_int_id_tercero & ":" & obj.a_int_id_zona & ":" & obj.a_str_ubicacion)
        Next

        ' El formato de impresión: el de menor orden que el perfil puede ver.
        Dim int_admin As Integer = Datos.f_int_usuario("S" & m, 1)
        Dim intV_reportes() As Integer = f_intV_formatos("equ_equipo", "Equipos", m)
        Assert.Equal(intV_reportes(1), Equipo.f_int_obtener_idReporte("01", int_admin))
        Assert.Equal(intV_reportes(0), Equipo.f_int_obtener_idReporte("01", Datos.f_int_usuario("A" & m, 2)))
        s_sql("update rep_reporte_categoria set active = 0 where reporte_categoria = 'equ_equipo'")
        Assert.Equal(0, Equipo.f_int_obtener_idReporte("01", int_admin))
    End Sub

    ''' <summary>
    ''' Duplicates an equipo under a new serial. It checks the copy's data and first trace, refuses
    ''' a repeated serial, and copies characteristics only between equipos of the same model.
    ''' </summary>
    <Fact>
    Public Sub EQU_2_duplicaUnEquipoYCopiaSusCaracteristicas()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc As Integer = f_int_sucursal("Sede " & m)
        Dim int_modelo As Integer = f_int_modelo("Planta " & m, True)
        Dim int_id As Integer = f_int_equipo(int_suc, "DU" & m, 0, int_modelo)
        s_lectura(int_id, 700.0, s_dat_base)
        Dim int_seccion As Integer = f_int_seccion("Datos " & m, 1)
        ' Two characteristics with their values, which are copied later in the test.
        For Each str_valor As String In {"Diésel", "4 tiempos"}
            f_int_valor(int_id, f_int_atributo(str_valor & " " & m, int_seccion, False, 1), str_valor)
        Next

        ' La copia: otro serial, lo demás del original y una traza con su última lectura.
        Dim obj_copia As equ_equipo = f_obj_eq(CInt(Equipo.f_str_duplicarEquipo(int_id, "DU2" & m, c_int_usr, "01", c_str_uid)))
        Assert.Equal("DU2" & m & ":" & int_modelo & ":700", obj_copia.a_str_equipo_serial & ":" & obj_copia.a_int_id_catalogo_equipo & ":" & obj_copia.a_dbl_horometroActual)
        Dim dtt As DataTable = f_dtt_trazas(obj_copia.a_int_id)
        ' The copy's first trace repeats the original's last reading: 700 at the base date.
        Assert.Equal(700.0, CDbl(dtt.Rows(0)("horometro")))
        Assert.Equal(s_dat_base, CDate(dtt.Rows(0)("fecha_ff")))
        Assert.Equal("existeSerial", Equipo.f_str_duplicarEquipo(int_id, "DU2" & m, c_int_usr, "01", c_str_uid))

        s_ok(Equipo.f_str_duplicarEquipos(int_id, obj_copia.a_int_id, "DU2" & m, c_int_usr, "01", c_str_uid))
        dtt = equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & obj_copia.a_int_id, "id", "equipoAtributo", "01")
        Assert.Equal("Diésel,4 tiempos", f_str_unir(dtt, Function(r) r(0).ToString))
        ' Solo entre equipos del mismo modelo.
        Dim int_otro As Integer = f_int_equipo(int_suc, "DU3" & m, 0, f_int_modelo("Otro " & m, False))
        ' A different model still returns "", but no characteristic is copied.
        s_ok(Equipo.f_str_duplicarEquipos(int_id, int_otro, "DU3" & m, c_int_usr, "01", c_str_uid))
        Assert.Equal(0, equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & int_otro, "", "id", "01").Rows.Count)
    End Sub

    ''' <summary>
    ''' Checks the service provider, contract membership, the model's temparios, usage averages, and
    ''' warranty by date and hours.
    ''' </summary>
    <Fact>
    Public Sub EQU_3_servicioContratosPromediosYGarantia()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc As Integer = f_int_sucursal("Sede " & m)
        Dim int_proveedor As Integer = Datos.f_int_tercero("Proveedor " & m)
        Dim int_servicio As Integer = Datos.f_int_tercero("Servicio " & m)
        Dim int_modelo As Integer = f_int_modelo("Ascensor " & m, True)
        ' A 1000-hour warranty on the model, which the hours check compares against.
        s_sql("update [cat_catalogo.equipo] set garantiaHoras = 1000 where id = " & int_modelo)
        Dim int_id As Integer = f_int_equipo(int_suc, "G1" & m, 0, int_modelo)
        ' Equipo 2 reads 900, has its own service tercero, and a distributor warranty valid for 30
        ' more days.
        Dim obj_equipo2 As equ_equipo = f_obj_eq(f_int_equipo(int_suc, "G2" & m, 900, int_modelo))
        obj_equipo2.a_int_id_tercero_servicio = int_servicio
        obj_equipo2.a_dat_vencimientoGarantiaDistribuidor_ff = Today.AddDays(30)
        s_ok(obj_equipo2.f_strActualizar())

        ' Proveedor del servicio: el del equipo o el del contrato vigente.
        Assert.Equal(0, Equipo.f_int_terceroServicio(f_obj_eq(int_id)))
        ' dtt_contratos is passed in empty and filled by the call when there is a contract.
        Dim dtt_contratos As DataTable = Nothing
        Assert.False(Equipo.f_bln_enContrato(int_id, "01", dtt_contratos))
        Dim obj_contrato As New cnt_contrato(c_int_usr)
        obj_contrato.a_str_contrato = "Contrato " & m
        obj_contrato.a_int_id_tercero_servicio = int_proveedor
        obj_contrato.a_int_id_tipoContrato = f_int_fila("cnt_tipocontrato", "tipocontrato", "'Tipo " & m & "'", "tipocontrato", "Tipo " & m)
        obj_contrato.a_dat_fechaInicio_ff = Today.AddDays(-10)
        obj_contrato.a_dat_fechaFin_ff = Today.AddDays(10)
        f_int_guardar(obj_contrato)
        s_sql("insert into cnt_tiempoRespuesta (eid, id_contrato, tiempolimite) values ('01', " & obj_contrato.a_int_id & ", 8)")
        For Each int_equipo As Integer In {int_id, obj_equipo2.a_int_id}
            Dim obj_ce As New cnt_contratoEquipo(c_int_usr)
            obj_ce.a_int_id_contrato = obj_contrato.a_int_id
            obj_ce.a_int_id_equipo = int_equipo
            f_int_guardar(obj_ce)
        Next
        ' Equipo 1 takes the contract's provider. Equipo 2 keeps its own service tercero even
        ' though it is also in the contract.
        Assert.Equal(int_proveedor, Equipo.f_int_terceroServicio(f_obj_eq(int_id)))
        Assert.Equal(int_servicio, Equipo.f_int_terceroServicio(obj_equipo2))
        Assert.True(Equipo.f_bln_enContrato(f_obj_eq(int_id), dtt_contratos))
        ' The row joins the contract name, its type and the response time 8.
        Assert.Equal("Contrato " & m & ":Tipo " & m & ":8", dtt_contratos.Rows(0)("contrato").ToString & ":" & dtt_contratos.Rows(0)("tipocontrato").ToString & ":" & dtt_contratos.Rows(0)("tiempolimite").ToString)

        ' Los servicios del modelo.
        Dim intV_temparios() As Integer = {f_int_tempario("Servicio A " & m), f_int_tempario("Servicio B " & m)}
        s_temparioModelo(int_modelo, intV_temparios(0))
        s_temparioModelo(int_modelo, intV_temparios(1))
        ' The ids come back comma-joined in creation order.
        Assert.Equal(String.Join(",", intV_temparios), Equipo.f_str_tempariosXEquipo(int_id, "01", c_int_usr))

        ' Promedios de uso: entre las dos últimas lecturas y en toda la vida.
        s_lectura(int_id, 1000, s_dat_base)
        s_lectura(int_id, 1100, s_dat_base.AddDays(4))
        s_lectura(int_id, 1200, s_dat_base.AddDays(5))
        Assert.Equal(100.0, Equipo.f_dbl_promedioUltimaTraza(int_id, "01"))
        Assert.Equal(40.0, Equipo.f_dbl_promedioVida(int_id, "01"))

        ' La garantía del distribuidor: vigente por fecha y por horas.
        s_sql("update equ_equipo set vencimientoGarantiaDistribuidor_ff = '" & Today.AddDays(30).ToString("yyyy-MM-dd") & "' where id = " & int_id)
        Dim str_columnas As String = Equipo.f_str_columnasCalculargarantia("id,horometroActual")
        Assert.Equal("id,horometroActual,vencimientoGarantiaDistribuidor_ff,[cat_catalogo.equipo_manejaHorometro],[cat_catalogo.equipo_garantiaHoras] as 'horasGarantia',garantiaCancelada", str_columnas)
        ' ico_garantia is selected as 0 and is expected to be filled by
        ' f_bol_tablaEquipoColumnasOk.
        Dim dtt As DataTable = equ_equipo.f_dttequ_equipos("id in (" & int_id & "," & obj_equipo2.a_int_id & ")", "id", str_columnas & ",[cat_catalogo.equipo_garantiaHoras],0 as ico_garantia", "01")
        Assert.True(Equipo.f_bol_tablaEquipoColumnasOk(dtt))
        ' Both dates are still valid. Equipo 1 reads 1200, above the model's 1000 hours; equipo 2
        ' reads 900, below it.
        Assert.Equal("False,True", f_str_unir(dtt, Function(r) CBool(r("ico_garantia")).ToString))
        ' The factory warranty is in force only for a date after today. The distributor warranty
        ' is not in force when its cancellation text is "Anulada".
        Assert.True(Equipo.f_bln_enGarantiaFabrica(Today.AddDays(1), ""))
        Assert.False(Equipo.f_bln_enGarantiaFabrica(Today, ""))
        Assert.False(Equipo.f_bln_enGarantiaDistribuidor(Today.AddDays(1), True, 10, 100, "Anulada"))
    End Sub

    ''' <summary>
    ''' Lists the equipos of a campaign's tempario models, pending (optionally for one client) or
    ''' attended with their OT.
    ''' </summary>
    <Fact>
    Public Sub EQU_4_equiposPendientesYAtendidosDeUnaCampana()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc1 As Integer = f_int_sucursal("SA " & m)
        Dim int_suc2 As Integer = f_int_sucursal("SB " & m)
        Dim int_modelo As Integer = f_int_modelo("Modelo " & m, False)
        Dim int_tempario As Integer = f_int_tempario("Campaña filtros " & m)
        s_temparioModelo(int_modelo, int_tempario)
        ' The campaign points at the tempario, which is linked to the model.
        Dim int_campana As Integer = f_int_fila("equ_campana", "campana, [id_catalogo.tempario]", "'Campaña " & m & "', " & int_tempario, "campana", "Campaña " & m)
        Dim int_id1 As Integer = f_int_equipo(int_suc1, "K1" & m, 0, int_modelo)
        Dim int_id2 As Integer = f_int_equipo(int_suc2, "K2" & m, 0, int_modelo)
        Dim int_id3 As Integer = f_int_equipo(int_suc2, "K3" & m, 0, int_modelo)
        ' K4 belongs to another model, so it never appears in the campaign.
        f_int_equipo(int_suc1, "K4" & m, 0, f_int_modelo("Otro " & m, False))
        Dim obj_ot As New doc_documento_ot(c_int_usr)
        obj_ot.a_int_id_equipo = int_id3
        obj_ot.a_str_prefijo = "OT"
        obj_ot.a_int_documento_numero = 77
        f_int_guardar(obj_ot)
        ' K3's OT is linked to the campaign, which makes K3 attended rather than pending.
        s_sql("insert into [equ_campana_documento.ot] (eid, id_campana, [id_documento.ot]) values ('01', " & int_campana & ", " & obj_ot.a_int_id & ")")

        ' Pendientes: los de modelos del tempario de la campaña sin OT de campaña; también por cliente.
        Dim dtt As DataTable = Equipo.f_dtt_equiposCampana(int_campana, True, "01")
        ' K1 and K2 are pending, K3 is not, and the first row carries sucursal SA's name.
        Assert.Equal(int_id1 & "," & int_id2, f_str_unir(dtt, Function(r) r("id").ToString))
        Assert.Equal("SA " & m, dtt.Rows(0)("ter_sucursal_sucursal"))
        ' The client filter is the id of SB's tercero as text, which leaves only K2.
        dtt = Equipo.f_dtt_equiposCampana(int_campana, True, "01", New ter_sucursal(int_suc2, c_int_usr).a_int_id_tercero.ToString)
        Assert.Equal(int_id2.ToString, f_str_unir(dtt, Function(r) r("id").ToString))
        ' Atendidos: con su OT.
        dtt = Equipo.f_dtt_equiposCampana(int_campana, False, "01")
        ' The OT is shown as prefix-number: "OT-77".
        Assert.Equal(int_id3 & ":OT-77", f_str_unir(dtt, Function(r) r("id").ToString & ":" & r("ot").ToString))
    End Sub
#End Region

#Region "Listas de chequeo"
    ''' <summary>Guarda con f_str_manipularAtributo la pregunta que arma la página, con sus opciones, y devuelve su id.</summary>
    Private Shared Function f_int_pregunta(p_str_nombre As String, p_int_tipo As Integer, p_int_idSeccion As Integer, p_int_idLista As Integer,
                                           Optional p_dtt_opciones As DataTable = Nothing, Optional p_int_id As Integer = 0, Optional p_bol_active As Boolean = True) As Integer
        ' The columns are untyped, as the page sends them. Each question is built with orden 1,
        ' esVariable False, obligatorio True, limits 0, and its name also used as its code.
        Dim dtt As New DataTable
        For Each str As String In {"id", "tipo", "id_seccionAtributo", "id_pruebaChecklist", "orden", "active", "esVariable", "obligatorio", "valormin", "valormax", "nombre", "codigo"}
            dtt.Columns.Add(str)
        Next
        Dim dtr As DataRow = dtt.Rows.Add(p_int_id, p_int_tipo, p_int_idSeccion, p_int_idLista, 1, p_bol_active, False, True, 0, 0, p_str_nombre, p_str_nombre)
        ' With no options given, an empty options table is sent. The id is read from the "ok|<id>"
        ' reply.
        Return f_int_idDe(PlantillaCheckList.f_str_manipularAtributo(dtr, If(p_dtt_opciones, f_dtt_opciones()), c_str_uid, "01", c_int_usr))
    End Function

    ''' <summary>Las opciones (id, active, nombre, orden) que la página manda con una pregunta.</summary>
    Private Shared Function f_dtt_opciones(ParamArray p_strV_nombres() As String) As DataTable
        Dim dtt As New DataTable
        dtt.Columns.Add("id", GetType(Integer))
        dtt.Columns.Add("active", GetType(Boolean))
        dtt.Columns.Add("nombre", GetType(String))
        dtt.Columns.Add("orden", GetType(Integer))
        ' New options have id 0, are active, and are numbered 1, 2, … in the given order. CHK_1
        ' expects the saved ids to be written back into this table.
        For i As Integer = 0 To p_strV_nombres.Length - 1
            dtt.Rows.Add(0, True, p_strV_nombres(i), i + 1)
        Next
        Return dtt
    End Function

    Private Shared Function f_int_idDe(p_str_resultado As String) As Integer
        ' Only the second field is taken, so replies such as "ok|<id>|EQU-4" also work.
        Assert.StartsWith("ok|", p_str_resultado)
        Return CInt(p_str_resultado.Split("|"c)(1))
    End Function

    Private Shared Function f_int_lista(p_str_nombre As String, p_str_codigo As String) As Integer
        ' Id 0 creates a new active list with the given name and code.
        Return f_int_idDe(PlantillaCheckList.f_str_manipularChecklist(0, True, p_str_nombre, p_str_codigo, True, c_str_uid, "01", c_int_usr))
    End Function

    Private Shared Function f_str_seccion(p_int_id As Integer, p_bol_active As Boolean, p_str_codigo As String, p_int_idLista As Integer) As String
        ' The section is named "Sección " plus its code, with orden 1.
        Return PlantillaCheckList.f_str_manipularSeccion(p_int_id, p_bol_active, "Sección " & p_str_codigo, p_str_codigo, 1, p_int_idLista, c_str_uid, "01", c_int_usr)
    End Function

    Private Shared Function f_dtt_opcionesDe(p_int_idAtributo As Integer, Optional p_str_filtro As String = "1=1") As DataTable
        ' Options come back ordered by orden and then id.
        Return equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo=" & p_int_idAtributo & " and " & p_str_filtro, "orden, id", "id, opcionAtributo", "01")
    End Function

    Private Shared Function f_dtt_preguntasDe(p_int_idLista As Integer, Optional p_str_filtro As String = "1=1") As DataTable
        ' Only active questions of the list, ordered by orden and then id.
        Return cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("active=1 and id_pruebaCheckList=" & p_int_idLista & " and " & p_str_filtro, "orden, id", "id_atributo, orden, cat_atributo_atributo", "01")
    End Function

    ''' <summary>
    ''' Edits a checklist template: renames it, numbers sections by code, adds and edits questions,
    ''' options and dependencies, pushes questions to models, and retires everything in turn.
    ''' </summary>
    <Fact>
    Public Sub CHK_1_editaUnaPlantillaConSeccionesPreguntasYOpciones()
        Dim m As String = Datos.f_str_marca()
        Dim int_lista As Integer = f_int_lista("Inventario " & m, "PLA-" & m)
        ' Saving with an existing id renames the list and returns the same id.
        Assert.Equal("ok|" & int_lista, PlantillaCheckList.f_str_manipularChecklist(int_lista, True, "Sitio " & m, "PLA-" & m, True, c_str_uid, "01", c_int_usr))
        Assert.Equal("Sitio " & m, New cat_pruebaCheckList(int_lista, c_int_usr).a_str_pruebaCheckList)

        ' Secciones: la de equipo toma el número de la de sucursal de la misma plantilla.
        Dim int_sitio As Integer = f_int_idDe(f_str_seccion(0, True, "SUC-4", int_lista))
        f_int_pregunta("Teléfono", 1, int_sitio, int_lista)
        Dim str_seccion As String = f_str_seccion(0, True, "EQU", int_lista)
        ' The "EQU" section takes the number 4 from the list's "SUC-4" section, so its code
        ' becomes EQU-4.
        Assert.EndsWith("|EQU-4", str_seccion)
        Dim int_seccion As Integer = f_int_idDe(str_seccion)

        ' Una pregunta de lista con sus dos opciones, y otra que depende de una opción.
        Dim dtt_opciones As DataTable = f_dtt_opciones("Bueno", "Malo")
        Dim int_estado As Integer = f_int_pregunta("Estado", 4, int_seccion, int_lista, dtt_opciones)
        Dim dtt As DataTable = f_dtt_opcionesDe(int_estado)
        Assert.Equal("Bueno,Malo", f_str_unir(dtt, Function(r) r("opcionAtributo").ToString))
        ' The option id in the database equals the one now in dtt_opciones, so the call writes ids
        ' back into the table it was given.
        Assert.Equal(CInt(dtt.Rows(1)("id")), CInt(dtt_opciones.Rows(1)("id")))
        Dim int_falla As Integer = f_int_pregunta("Falla", 1, int_seccion, int_lista)
        ' Both questions were sent with orden 1 and are stored as 1 and 2.
        Assert.Equal(int_estado & ":1," & int_falla & ":2", f_str_unir(f_dtt_preguntasDe(int_lista, "cat_atributo_id_seccionAtributo=" & int_seccion), Function(r) r("id_atributo").ToString & ":" & r("orden").ToString))
        ' Makes Falla depend on the option "Malo". The call with False returns the same link id
        ' and deactivates it.
        Dim int_dependencia As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularAtributoOpcionesAtributo(True, int_falla, CInt(dtt_opciones.Rows(1)("id")), c_str_uid, "01", c_int_usr))
        Assert.Equal("ok|" & int_dependencia, PlantillaCheckList.f_str_manipularAtributoOpcionesAtributo(False, int_falla, CInt(dtt_opciones.Rows(1)("id")), c_str_uid, "01", c_int_usr))
        Assert.False(New cat_atributo_opcionAtributo(int_dependencia, c_int_usr).a_bol_active)

        ' Una opción más, renombrada y luego retirada.
        Dim int_opcion As Integer = f_int_idDe(PlantillaCheckList.f_str_manipularOpcionesAtributo(0, True, "Regular", 3, int_estado, c_str_uid, "01", c_int_usr))
        f_int_idDe(PlantillaCheckList.f_str_manipularOpcionesAtributo(int_opcion, True, "Aceptable", 3, int_estado, c_str_uid, "01", c_int_usr))
        Assert.Equal("Aceptable", New equ_opcionAtributo(int_opcion, c_int_usr).a_str_opcionAtributo)
        Assert.Equal("ok|" & int_opcion, PlantillaCheckList.f_str_manipularOpcionesAtributo(int_opcion, False, "", 0, 0, c_str_uid, "01", c_int_usr))
        Assert.False(New equ_opcionAtributo(int_opcion, c_int_usr).a_bol_active)

        ' Guardar de nuevo la sección de equipo pone las preguntas de la plantilla en los modelos de equipo.
        Dim int_modelo As Integer = f_int_modelo("Antena " & m, False)
        ' The model is created before the section is saved again. The save then gives it three
        ' active attributes.
        Assert.Equal("ok|" & int_seccion & "|EQU-4", f_str_seccion(int_seccion, True, "EQU-4", int_lista))
        Assert.Equal(3, cat_catalogo_equipo_atributo.f_dttcat_catalogo_equipo_atributos("active=1 and [id_catalogo.equipo]=" & int_modelo, "", "id_atributo", "01").Rows.Count)

        ' Retirar una pregunta retira sus opciones y su lugar en la plantilla; luego la sección y la plantilla.
        Assert.Equal(int_estado, f_int_pregunta("", 4, int_seccion, int_lista, dtt_opciones, int_estado, False))
        Assert.False(New cat_atributo(int_estado, c_int_usr).a_bol_active)
        Assert.Equal(0, f_dtt_opcionesDe(int_estado, "active=1").Rows.Count)
        Assert.Equal(2, f_dtt_preguntasDe(int_lista).Rows.Count)
        ' Retiring the SUC section still replies with its id and code.
        Assert.Equal("ok|" & int_sitio & "|SUC-4", f_str_seccion(int_sitio, False, "", int_lista))
        f_int_idDe(PlantillaCheckList.f_str_manipularChecklist(int_lista, False, "", "", False, c_str_uid, "01", c_int_usr))
        Assert.False(New cat_pruebaCheckList(int_lista, c_int_usr).a_bol_active)
    End Sub

    ''' <summary>
    ''' Duplicates a template and one section with their dependency, and replicates two questions
    ''' per count from a conditional "Cuántas" list.
    ''' </summary>
    <Fact>
    Public Sub CHK_2_duplicaPlantillaYSeccionYReplicaPreguntasDependientes()
        Dim m As String = Datos.f_str_marca()
        Dim int_lista As Integer = f_int_lista("Torre " & m, "T-" & m)
        Dim int_seccion As Integer = f_int_idDe(f_str_seccion(0, True, "ENE " & m, int_lista))
        Dim dtt_siNo As DataTable = f_dtt_opciones("Sí", "No")
        f_int_pregunta("Tiene baterías", 9, int_seccion, int_lista, dtt_siNo)
        Dim int_marca As Integer = f_int_pregunta("Marca batería", 1, int_seccion, int_lista)
        Dim int_carga As Integer = f_int_pregunta("Carga batería", 4, int_seccion, int_lista, f_dtt_opciones("Llena", "Baja"))
        ' Marca depends on the "Sí" option of Tiene baterías.
        f_int_idDe(PlantillaCheckList.f_str_manipularAtributoOpcionesAtributo(True, int_marca, CInt(dtt_siNo.Rows(0)("id")), c_str_uid, "01", c_int_usr))

        ' La plantilla copiada con sus preguntas propias.
        Dim int_copia As Integer = CInt(PlantillaCheckList.f_str_duplicarChecklist(int_lista, "Copia " & m, "C-" & m, c_str_uid, "01", c_int_usr))
        Assert.Equal("C-" & m, New cat_pruebaCheckList(int_copia, c_int_usr).a_str_pruebaCheckList_codigo)
        Dim dtt As DataTable = f_dtt_preguntasDe(int_copia)
        Assert.Equal("Tiene baterías,Marca batería,Carga batería", f_str_unir(dtt, Function(r) r("cat_atributo_atributo").ToString))

        ' La sección duplicada: preguntas nuevas en la misma plantilla y la dependencia entre ellas.
        s_ok(PlantillaCheckList.f_str_duplicarSeccion(int_lista, int_seccion, c_str_uid, "01", c_int_usr))
        ' The duplicated section is found by the name "(Duplicada)" appended to the original's.
        Dim int_seccionCopia As Integer = CInt(cat_seccionAtributo.f_dttcat_seccionAtributos("seccionAtributo='Sección ENE " & m & " (Duplicada)'", "", "id", "01").Rows(0)(0))
        dtt = cat_atributo.f_dttcat_atributos("id_seccionAtributo=" & int_seccionCopia, "id", "id, atributo", "01")
        Assert.Equal(3, dtt.Rows.Count)
        Dim int_opcion As Integer = CInt(cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_atributo=" & CInt(dtt.Select("atributo='Marca batería'")(0)("id")), "", "id_opcionAtributo", "01").Rows(0)(0))
        ' The copied Marca depends on an option of the copied Tiene baterías, not of the original.
        Assert.Equal(CInt(dtt.Select("atributo='Tiene baterías'")(0)("id")), New equ_opcionAtributo(int_opcion, c_int_usr).a_int_id_atributo)
        ' The list now holds the three original questions and the three copies.
        Assert.Equal(6, f_dtt_preguntasDe(int_lista).Rows.Count)

        ' Replicar dos preguntas para hasta dos baterías de la lista condicional "Cuántas".
        Dim int_cuantas As Integer = f_int_pregunta("Cuántas", 9, int_seccion, int_lista)
        ' Replicates Marca and Carga twice, driven by Cuántas, which starts with no options.
        s_ok(PlantillaCheckList.f_str_replicarDependientes(int_lista, int_marca & "," & int_carga, 2, int_cuantas, c_str_uid, "01", c_int_usr))
        Dim dtt_cuantas As DataTable = f_dtt_opcionesDe(int_cuantas)
        ' Cuántas receives the options "1" and "2".
        Assert.Equal("1,2", f_str_unir(dtt_cuantas, Function(r) r("opcionAtributo").ToString))
        dtt = f_dtt_preguntasDe(int_lista, "cat_atributo_atributo like '%batería - %'")
        ' The copies are named "<name> - n" and ordered by set: Marca 1, Carga 1, Marca 2, Carga
        ' 2.
        Assert.Equal("Marca batería - 1,Carga batería - 1,Marca batería - 2,Carga batería - 2", f_str_unir(dtt, Function(r) r("cat_atributo_atributo").ToString))
        ' La copia 1 se pregunta con una o dos baterías; la 2 solo con dos.
        Dim f_str_opcionesDe = Function(p_int_idAtributo As Integer) f_str_unir(cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_atributo=" & p_int_idAtributo, "id_opcionAtributo", "id_opcionAtributo", "01"), Function(r) r(0).ToString)
        ' Copy 1 depends on both options of Cuántas; copy 2 depends only on "2".
        Assert.Equal(f_str_unir(dtt_cuantas, Function(r) r("id").ToString), f_str_opcionesDe(CInt(dtt.Rows(0)("id_atributo"))))
        Assert.Equal(dtt_cuantas.Rows(1)("id").ToString, f_str_opcionesDe(CInt(dtt.Rows(2)("id_atributo"))))
        ' The copied options carry the copy's suffix.
        Assert.Equal("Llena - 1,Baja - 1", f_str_unir(f_dtt_opcionesDe(CInt(dtt.Rows(1)("id_atributo"))), Function(r) r("opcionAtributo").ToString))
        ' Las originales quedan retiradas.
        Assert.False(New cat_atributo(int_marca, c_int_usr).a_bol_active)
        Assert.Equal(0, f_dtt_opcionesDe(int_carga, "active=1").Rows.Count)
    End Sub

    ''' <summary>Una tabla del reporte móvil: el nombre lleva el id de la pregunta (y "-n" para el componente n).</summary>
    Private Shared Sub s_respuestas(p_dts As DataSet, p_str_nombre As String, p_strV_columnas() As String, ParamArray p_objV_valores() As Object)
        ' Adds a table with untyped columns and one row. The table name is what the upload uses to
        ' identify the answer.
        Dim dtt As DataTable = p_dts.Tables.Add(p_str_nombre)
        For Each str As String In p_strV_columnas
            dtt.Columns.Add(str)
        Next
        dtt.Rows.Add(p_objV_valores)
    End Sub

    ''' <summary>
    ''' Uploads a mobile inventory report for a sucursal, building the site equipo and two antenna
    ''' components with their answers. It then attaches one photo to a component and one to an
    ''' answer.
    ''' </summary>
    <Fact>
    Public Sub CHK_3_cargaUnReporteDeInventarioMovilYSusFotos()
        ' Initialises PeticionWeb before the image uploads. The photo asserts build file paths
        ' from PeticionWeb.CarpetaSitio.
        PeticionWeb.s_iniciar()
        Dim m As String = Datos.f_str_marca()
        Dim int_suc As Integer = f_int_sucursal("Torre " & m)
        ' The client code becomes the marker, so the list found for this sucursal is "PLA-" & m.
        s_sql("update ter_tercero set tercero_codigo = '" & m & "' where id = " & New ter_sucursal(int_suc, c_int_usr).a_int_id_tercero)
        Dim int_modeloSitio As Integer = f_int_modelo("Estación " & m, False)
        Dim int_modeloAntena As Integer = f_int_modelo("Antena " & m, False, enu_subTipoCatalogo.Componentes)

        ' Sin plantilla PLA-<código del cliente> no se carga nada.
        Assert.Equal("No existe lista de chequeo", PlantillaCheckList.f_str_cargarReporteInventario(New DataSet, {}, int_suc, c_str_uid, "01", c_int_usr))

        Dim int_lista As Integer = f_int_lista("Inventario " & m, "PLA-" & m)
        Dim int_secEquipo As Integer = f_int_seccion("Equipo", 2, "EQU-1")
        Dim int_secComp As Integer = f_int_seccion("Antenas", 3, "CPT-1")
        ' The codes dfl-telefono and dfl-ubicacion are the ones whose answers end up as the
        ' sucursal's phone and the site's location.
        Dim int_telefono As Integer = f_int_atributo("Teléfono " & m, f_int_seccion("Sitio", 1, "SUC-1"), False, 1, 0, "dfl-telefono")
        Dim int_ubicacion As Integer = f_int_atributo("Ubicación " & m, int_secEquipo, False, 1, 0, "dfl-ubicacion")
        Dim int_nota As Integer = f_int_atributo("Nota " & m, int_secEquipo, False, 1)
        Dim int_serie As Integer = f_int_atributo("Serie " & m, int_secComp, False, 1)
        Dim dtt_bandas As DataTable = f_dtt_opciones("700", "1900")
        Dim int_banda As Integer = f_int_pregunta("Banda " & m, 5, int_secComp, int_lista, dtt_bandas)

        ' El reporte: modelo y respuestas del sitio, y dos antenas (componentes 1 y 2).
        Dim dts As New DataSet
        Dim strV_componente() As String = {"texto", "seleccionados", "id_seccion"}
        ' "id0" carries the site model. "id<attribute>" tables carry the site answers. The "-n"
        ' suffix marks component n.
        s_respuestas(dts, "id0", {"tipo"}, int_modeloSitio)
        s_respuestas(dts, "id" & int_telefono, {"texto"}, "555-0101")
        s_respuestas(dts, "id" & int_ubicacion, {"texto"}, "Azotea")
        s_respuestas(dts, "id" & int_nota, {"texto"}, "Sin novedad")
        ' Only component 1 gets a model table. Component 2 is sent only its serial.
        s_respuestas(dts, "id0-1", {"tipo", "id_seccion"}, int_modeloAntena, int_secComp)
        ' Banda is multi-select. "seleccionados" is a comma list of option ids with a leading
        ' comma.
        s_respuestas(dts, "id" & int_banda & "-1", strV_componente, "", "," & f_str_unir(dtt_bandas, Function(r) r("id").ToString), int_secComp)
        s_respuestas(dts, "id" & int_serie & "-1", strV_componente, "A1-" & m, "", int_secComp)
        s_respuestas(dts, "id" & int_serie & "-2", strV_componente, "A2-" & m, "", int_secComp)
        ' The reply is "ok|<site id>|<component ids>," with a trailing comma.
        Dim strV_resultado() As String = PlantillaCheckList.f_str_cargarReporteInventario(dts, dts.Tables.Cast(Of DataTable).Select(Function(t) t.TableName).ToArray(), int_suc, c_str_uid, "01", c_int_usr).Split("|"c)
        Assert.Equal("ok", strV_resultado(0))
        Dim obj_sitio As equ_equipo = f_obj_eq(CInt(strV_resultado(1)))
        Dim intV_comp() As Integer = strV_resultado(2).TrimEnd(","c).Split(","c).Select(Function(x) CInt(x)).ToArray()
        Assert.Equal(int_suc & ":" & int_modeloSitio & ":Azotea", obj_sitio.a_int_id_sucursal & ":" & obj_sitio.a_int_id_catalogo_equipo & ":" & obj_sitio.a_str_ubicacion)
        ' The site's name is its serial followed by the model name.
        Assert.Equal(obj_sitio.a_str_equipo_serial & " Estación " & m, obj_sitio.a_str_equipo)
        Assert.Equal("555-0101", New ter_sucursal(int_suc, c_int_usr).a_str_Telefono)
        Dim obj_antena As equ_equipo = f_obj_eq(intV_comp(0))
        Assert.Equal(obj_sitio.a_int_id & ":" & int_modeloAntena, obj_antena.a_int_id_equipo & ":" & obj_antena.a_int_id_catalogo_equipo)
        Assert.EndsWith(" Antena " & m, obj_antena.a_str_equipo)
        ' Component 2 also hangs from the site, although no model table was sent for it.
        Assert.Equal(obj_sitio.a_int_id, f_obj_eq(intV_comp(1)).a_int_id_equipo)
        ' Joins each value with its id_opcionAtributo, so a plain text answer ends in "0".
        Dim f_str_valores = Function(p_str_filtro As String) f_str_unir(equ_equipoAtributo.f_dttequ_equipoAtributos(p_str_filtro, "id", "equipoAtributo, id_opcionAtributo", "01"), Function(r) r(0).ToString & r(1).ToString)
        ' Only Nota is stored as a checklist value for the site. Teléfono and Ubicación went to
        ' the sucursal and the equipo instead.
        Assert.Equal("Sin novedad0", f_str_valores("id_equipo=" & obj_sitio.a_int_id & " and id_pruebaCheckList=" & int_lista))
        ' Banda stores one row per selected option, each with empty text and the option id.
        Assert.Equal(f_str_unir(dtt_bandas, Function(r) r("id").ToString), f_str_valores("id_equipo=" & intV_comp(0) & " and id_atributo=" & int_banda))
        Assert.Equal("A2-" & m & "0", f_str_valores("id_equipo=" & intV_comp(1)))

        ' Las fotos: la de la antena 2 (por su serie) y la de la nota del sitio.
        Dim dts_foto As New DataSet
        ' The row names the sucursal, the serial "A2-…" as consecutivo, and the Serie attribute,
        ' which identifies component 2.
        s_respuestas(dts_foto, "inventario", {"id_sucursal", "consecutivo", "id_atributo"}, int_suc, "A2-" & m, int_serie)
        s_respuestas(dts_foto, "datos", {"x"}, "")
        ' The image arrives as a base64 string in the "imagen" table.
        s_respuestas(dts_foto, "imagen", {"base64"}, "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==")
        strV_resultado = PlantillaCheckList.f_str_cargarImagenEquipo(dts_foto, "http://sitio", "01", c_str_uid, c_int_usr).Split("|"c)
        Assert.Equal("OK|http://sitio/archivos/equ_equipo/" & intV_comp(1) & "/Serie " & m & ".png", strV_resultado(0) & "|" & strV_resultado(2))
        Assert.True(IO.File.Exists(PeticionWeb.CarpetaSitio & "archivos/equ_equipo/" & intV_comp(1) & "/Serie " & m & ".png"))
        Dim obj_archivo As New gen_archivo(CInt(strV_resultado(1)), c_int_usr)
        Assert.Equal(intV_comp(1) & ":equ_equipo", obj_archivo.a_int_idObjeto & ":" & obj_archivo.a_str_tabla)
        ' With no consecutivo and the Nota attribute, f_str_cargarImagen attaches the photo to the
        ' answer, in equ_equipoAtributo.
        dts_foto.Tables("inventario").Rows(0)("consecutivo") = ""
        dts_foto.Tables("inventario").Rows(0)("id_atributo") = int_nota
        strV_resultado = PlantillaCheckList.f_str_cargarImagen(dts_foto, "http://sitio", "01", c_str_uid, c_int_usr).Split("|"c)
        Assert.Equal("OK", strV_resultado(0))
        ' Replacing the site URL with CarpetaSitio turns the returned URL into the local path that
        ' must exist.
        Assert.True(IO.File.Exists(strV_resultado(2).Replace("http://sitio/", PeticionWeb.CarpetaSitio)))
        Assert.Equal("equ_equipoAtributo", New gen_archivo(CInt(strV_resultado(1)), c_int_usr).a_str_tabla)
    End Sub
#End Region

#Region "Catálogo"
    ''' <summary>Un elemento del catálogo del tipo y subtipo dados.</summary>
    Private Shared Function f_int_catalogo(p_str_nombre As String, p_int_tipo As Integer, p_int_subtipo As Integer, Optional p_dbl_precio As Double = 0, Optional p_str_codigo As String = "") As Integer
        ' Saves a catalog item with the given type, subtype, sale price and inventory code.
        Dim obj As New cat_catalogo(c_int_usr)
        obj.a_str_catalogo = p_str_nombre
        obj.a_int_id_tipoCatalogo = p_int_tipo
        obj.a_int_id_subTipoCatalogo = p_int_subtipo
        obj.a_dbl_precioVenta = p_dbl_precio
        obj.a_str_codigoInventario = p_str_codigo
        Return f_int_guardar(obj)
    End Function

    ''' <summary>Una línea del tempario con su cantidad estándar (la tropicalizada igual) y el sistema.</summary>
    Private Shared Function f_int_detalle(p_int_idTempario As Integer, p_int_idCatalogo As Integer, p_dbl_estandar As Double, Optional p_int_idSistema As Integer = 0) As Integer
        ' The marker "D<tempario>-<item>" is unique for each pair, and the tropicalized quantity
        ' starts equal to the standard one.
        Dim str_marca As String = "D" & p_int_idTempario & "-" & p_int_idCatalogo
        Return f_int_fila("cat_detalleTempario", "detalleTempario, [id_catalogo.tempario], id_catalogo, cantidadEstandar, cantidadTropicalizada, id_sistema",
                          "'" & str_marca & "', " & p_int_idTempario & ", " & p_int_idCatalogo & ", " & p_dbl_estandar & ", " & p_dbl_estandar & ", " & p_int_idSistema, "detalleTempario", str_marca)
    End Function

    Private Shared Function f_dbl_tropicalizada(p_int_idDetalle As Integer) As Double
        ' Rounded to 4 places so results such as 1.3333 compare exactly.
        Return Math.Round(New cat_detalleTempario(p_int_idDetalle, c_int_usr).a_dbl_cantidadTropicalizada, 4)
    End Function

    ''' <summary>
    ''' Tropicalizes tempario times from supports, then from executed history (scaling the
    ''' supports), and finally by a percentage that applies only to activities.
    ''' </summary>
    <Fact>
    Public Sub CAT_1_tropicalizaLosTiemposDelTempario()
        Dim m As String = Datos.f_str_marca()
        Dim int_tempario As Integer = f_int_tempario("Mantenimiento " & m)
        ' The two activities are type 3 subtype 5; the filter item below is type 2 subtype 3.
        Dim int_actividad1 As Integer = f_int_catalogo("Cambio aceite " & m, 3, 5)
        Dim int_detalle1 As Integer = f_int_detalle(int_tempario, int_actividad1, 2)
        Dim int_detalle2 As Integer = f_int_detalle(int_tempario, f_int_catalogo("Engrase " & m, 3, 5), 4)
        Dim int_detalleRepuesto As Integer = f_int_detalle(int_tempario, f_int_catalogo("Filtro " & m, 2, 3), 1)
        ' Two supports on the first line: 0.5 and 1.0.
        For Each dbl As Double In {0.5, 1.0}
            s_sql("insert into cat_soporteActividad (eid, id_detalleTempario, duracion) values ('01', " & int_detalle1 & ", " & dbl & ")")
        Next

        ' Desde los soportes: la actividad con soportes toma su suma.
        s_ok(Catalogo.f_str_tropicalizarActividades(int_tempario, "01", c_int_usr))
        Assert.Equal("1.5:4", f_dbl_tropicalizada(int_detalle1).ToString(Globalization.CultureInfo.InvariantCulture) & ":" & f_dbl_tropicalizada(int_detalle2))

        ' Desde el histórico: el promedio ejecutado en las OT cerradas del periodo; los soportes se escalan.
        For Each dblV() As Double In {New Double() {24, 3}, New Double() {24, 5}, New Double() {21, 100}}
            Dim obj_ot As New doc_documento_ot(c_int_usr)
            obj_ot.a_int_id_tipodocumento = enu_tipoDocumento.ot
            obj_ot.a_int_id_estadoTipoDocumento = CInt(dblV(0))
            obj_ot.a_dat_fechaCierre_ff = s_dat_base
            Dim obj_item As New doc_itemDocumento(c_int_usr)
            obj_item.a_int_id_documento = f_int_guardar(obj_ot)
            obj_item.a_int_id_catalogo = int_actividad1
            obj_item.a_dbl_cantidadEjecutado = dblV(1)
            f_int_guardar(obj_item)
        Next
        s_ok(Catalogo.f_str_tropicalizarPorHistorico(int_tempario, c_int_usr, "01", "01", "01", s_dat_base.AddDays(-1), s_dat_base.AddDays(1)))
        ' 4 is the average of 3 and 5. The state-21 OT with 100 is not counted.
        Assert.Equal(4.0, f_dbl_tropicalizada(int_detalle1))
        Dim dtt As DataTable = cat_soporteActividad.f_dttcat_soporteActividades("id_detalleTempario=" & int_detalle1, "duracion", "duracion", "01")
        ' The supports are scaled by the new 4 over the old 1.5: 0.5 × 4 / 1.5 = 1.3333 and 1.0 ×
        ' 4 / 1.5 = 2.6667.
        Assert.Equal("1.3333,2.6667", f_str_unir(dtt, Function(r) Math.Round(CDbl(r(0)), 4).ToString(Globalization.CultureInfo.InvariantCulture)))
        ' Con la cantidad tropicalizada en 0 no hay proporción: los soportes quedan como estaban.
        s_sql("update cat_detalleTempario set cantidadTropicalizada = 0 where id = " & int_detalle1)
        s_ok(Catalogo.f_str_tropicalizarPorHistorico(int_tempario, c_int_usr, "01", "01", "01", s_dat_base.AddDays(-1), s_dat_base.AddDays(1)))
        Assert.Equal(4.0, f_dbl_tropicalizada(int_detalle1))
        dtt = cat_soporteActividad.f_dttcat_soporteActividades("id_detalleTempario=" & int_detalle1, "duracion", "duracion", "01")
        Assert.Equal("1.3333,2.6667", f_str_unir(dtt, Function(r) Math.Round(CDbl(r(0)), 4).ToString(Globalization.CultureInfo.InvariantCulture)))

        ' Por porcentaje sobre la cantidad estándar, solo las actividades.
        s_ok(Catalogo.f_str_tropicalizarPorPorcentaje(int_tempario, c_int_usr, 10, "01"))
        ' 10% over the standard quantity: 2 becomes 2.2 and 4 becomes 4.4. The filter line stays
        ' at 1.
        Assert.Equal("2.2:4.4:1", String.Join(":", {int_detalle1, int_detalle2, int_detalleRepuesto}.Select(Function(x) f_dbl_tropicalizada(x).ToString(Globalization.CultureInfo.InvariantCulture))))
        Assert.Equal(2.2, Math.Round(Catalogo.f_dbl_tiempoTropicalizado(int_actividad1, "01"), 4))
    End Sub

    ''' <summary>
    ''' Checks the price lists a client sees for an item, a warehouse cost, and which discount a
    ''' document gets depending on its type and tercero.
    ''' </summary>
    <Fact>
    Public Sub CAT_2_preciosYDescuentosDeUnElemento()
        Dim m As String = Datos.f_str_marca()
        ' A currency with exchange rate 1, so list prices need no conversion.
        Dim int_moneda As Integer = f_int_fila("gen_moneda", "moneda, cambio", "'M" & m & "', 1", "moneda", "M" & m)
        Dim int_cliente As Integer = Datos.f_int_tercero("Cliente " & m)
        Dim int_proveedor As Integer = Datos.f_int_tercero("Proveedor " & m)
        ' Sale price 100, the base that list discounts apply to.
        Dim int_id As Integer = f_int_catalogo("Rodamiento " & m, 2, 3, 100)
        ' Creates a list (private flag, purchase flag, discount, this currency). If a tercero id
        ' is given, it also links the list to that tercero.
        Dim f_int_lista = Function(p_str_nombre As String, p_int_privada As Integer, p_int_compra As Integer, p_dbl_descuento As Double, p_int_idTercero As Integer) As Integer
                              Dim int As Integer = f_int_fila("cat_listaPrecio", "listaPrecio, esPrivado, paraCompra, porcentajeDescuento, id_moneda",
                                                                "'" & p_str_nombre & m & "', " & p_int_privada & ", " & p_int_compra & ", " & p_dbl_descuento & ", " & int_moneda, "listaPrecio", p_str_nombre & m)
                              If p_int_idTercero > 0 Then s_sql("insert into ter_tercero_listaprecio (eid, id_tercero, id_listaprecio) values ('01', " & p_int_idTercero & ", " & int & ")")
                              Return int
                          End Function
        Dim int_privada As Integer = f_int_lista("Privada ", 1, 0, 0, int_cliente)
        Dim int_porTipo As Integer = f_int_lista("Por tipo ", 0, 0, 0, 0)
        Dim int_general As Integer = f_int_lista("General ", 0, 0, 5, 0)
        ' Each triple is {list, item price, item discount}. Privada is the client's: 90 and 7.
        ' Ajena is private but linked to nobody: 70. Compra is the provider's purchase list: 0 and
        ' 12.
        For Each intV() As Integer In {New Integer() {int_privada, 90, 7}, New Integer() {f_int_lista("Ajena ", 1, 0, 0, 0), 70, 0}, New Integer() {f_int_lista("Compra ", 1, 1, 0, int_proveedor), 0, 12}}
            s_sql("insert into cat_catalogo_listaPrecio (eid, id_catalogo, id_listaPrecio, precioventa, porcDto) values ('01', " & int_id & ", " & intV(0) & ", " & intV(1) & ", " & intV(2) & ")")
        Next
        ' Gives the "Por tipo" list 20% on catalog type 2, the item's type.
        s_sql("insert into cat_tipoCatalogo_listaPrecio (eid, id_tipocatalogo, id_listaprecio, porcentaje) values ('01', 2, " & int_porTipo & ", 20)")

        ' Las listas del cliente en la moneda: su precio del elemento, el descuento de su tipo y el general; no la privada ajena.
        Dim dtt As DataTable = Catalogo.f_dtt_listasDePrecioXCatalogo(int_id, int_moneda, int_cliente)
        ' Privada shows its own 90. Por tipo shows 100 less 20%, giving 80. General shows 100 less
        ' 5%, giving 95. The foreign private list and the purchase list are left out.
        Assert.Equal(int_privada & ":90:0:100," & int_porTipo & ":80:20:100," & int_general & ":95:5:100",
                     f_str_unir(dtt, Function(r) r("id_listaprecio").ToString & ":" & CDbl(r("precioventa")) & ":" & CDbl(r("porcentaje")) & ":" & CDbl(r("vlr_base"))))

        ' El costo en una bodega.
        Dim int_bodega As Integer = f_int_fila("gen_bodega", "bodega", "'Bodega " & m & "'", "bodega", "Bodega " & m)
        s_sql("insert into cat_catalogo_bodega (eid, id_catalogo, id_bodega, costo) values ('01', " & int_id & ", " & int_bodega & ", 60)")
        ' The warehouse cost of 60 is returned as the price, with the warehouse name as the list
        ' name.
        Assert.Equal("Bodega " & m & ":60", f_str_unir(Catalogo.dtt_preciosCompraXCatalogo(int_id, int_bodega, "01"), Function(r) r("lista_precio").ToString & ":" & CDbl(r("precioventa"))))

        ' El descuento para un documento: de compra en las listas de compra del tercero, si no en las otras.
        Dim f_int_documento = Function(p_int_tipo As Integer, p_int_idTercero As Integer) As Integer
                                  Dim obj As New doc_documento(c_int_usr)
                                  obj.a_int_id_tipodocumento = p_int_tipo
                                  obj.a_int_id_tercero_cliente = p_int_idTercero
                                  Return f_int_guardar(obj)
                              End Function
        ' Type 7 for the provider takes the purchase list's 12. Type 2 for the client takes the
        ' private list's 7. Type 2 for the provider finds no discount.
        Assert.Equal("12", Catalogo.dtt_preciosCompraXCatalogoDTO(f_int_documento(7, int_proveedor), int_id, int_moneda))
        Assert.Equal("7", Catalogo.dtt_preciosCompraXCatalogoDTO(f_int_documento(2, int_cliente), int_id, int_moneda))
        Assert.Equal("", Catalogo.dtt_preciosCompraXCatalogoDTO(f_int_documento(2, int_proveedor), int_id, int_moneda))
    End Sub

    ''' <summary>
    ''' Merges one catalog item into another: stock per warehouse, document lines, and retiring the
    ''' source.
    ''' </summary>
    <Fact>
    Public Sub CAT_3_unificaDosElementosDelCatalogo()
        Dim m As String = Datos.f_str_marca()
        Dim int_origen As Integer = f_int_catalogo("Tornillo viejo " & m, 2, 3)
        Dim int_destino As Integer = f_int_catalogo("Tornillo " & m, 2, 3)
        Dim intV_bodegas() As Integer = {f_int_fila("gen_bodega", "bodega", "'B1 " & m & "'", "bodega", "B1 " & m), f_int_fila("gen_bodega", "bodega", "'B2 " & m & "'", "bodega", "B2 " & m)}
        Dim f_int_existencia = Function(p_int_idCatalogo As Integer, p_int_idBodega As Integer, p_dbl_existencia As Double) As Integer
                                   Dim obj As New cat_catalogo_bodega(c_int_usr)
                                   obj.a_int_id_catalogo = p_int_idCatalogo
                                   obj.a_int_id_bodega = p_int_idBodega
                                   obj.a_dbl_existencia = p_dbl_existencia
                                   Return f_int_guardar(obj)
                               End Function
        ' The source has 10 in B1 and 3 in B2. The destination has 5 in B1 only.
        Dim int_origen1 As Integer = f_int_existencia(int_origen, intV_bodegas(0), 10)
        Dim int_origen2 As Integer = f_int_existencia(int_origen, intV_bodegas(1), 3)
        Dim int_destino1 As Integer = f_int_existencia(int_destino, intV_bodegas(0), 5)
        Dim int_doc As Integer = f_int_ot(0)
        For i As Integer = 1 To 2
            Dim obj_item As New doc_itemDocumento(c_int_usr)
            obj_item.a_int_id_documento = int_doc
            obj_item.a_int_id_catalogo = int_origen
            f_int_guardar(obj_item)
        Next

        ' Las existencias del origen, leídas por el nombre de la clase.
        Assert.Equal(2, Catalogo.f_dtt_cargarDatosCatalogos(int_origen, "01").Rows.Count)
        ' Donde el destino ya tiene existencia se suman allí; donde no, se le pasa la del origen.
        s_ok(Catalogo.f_str_actualizarExistencia(int_destino1, int_origen1, 15, 1, 14, c_int_usr))
        Dim obj_destino As New cat_catalogo_bodega(int_destino1, c_int_usr)
        Assert.Equal("15:14", obj_destino.a_dbl_existencia & ":" & obj_destino.a_dbl_disponible)
        ' B2 has no destination row, so the source's stock of 3 passes to the destination and the
        ' source is left with no rows.
        s_ok(Catalogo.f_str_insertarExistencia(int_origen2, c_int_usr, int_destino, c_str_uid, "01"))
        Assert.Equal(3.0, CDbl(Catalogo.f_dtt_cargarDatosCatalogos(int_destino, "01").Select("id_bodega=" & intV_bodegas(1))(0)("existencia")))
        Assert.Equal(0, Catalogo.f_dtt_cargarDatosCatalogos(int_origen, "01").Rows.Count)
        ' Las líneas de documento pasan al destino y el origen se retira (por el nombre de su tabla).
        s_ok(Catalogo.f_str_actualizarItems(int_destino, int_origen, c_int_usr))
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & int_doc & " and id_catalogo=" & int_destino, "", "id", "01").Rows.Count)
        Catalogo.s_eliminarOrigen("cat_catalogo", int_origen, c_int_usr)
        Assert.False(New cat_catalogo(int_origen, c_int_usr).a_bol_active)
    End Sub

    ''' <summary>
    ''' Checks inventory-code lookup, copying tempario lines into a new model version, item
    ''' membership by system, tempario totals under each setting, and the print format.
    ''' </summary>
    <Fact>
    Public Sub CAT_4_codigoVersionTotalYFormatoDelTempario()
        Dim m As String = Datos.f_str_marca()
        ' El código de inventario ya usado por otro elemento.
        Dim int_repuesto As Integer = f_int_catalogo("Correa " & m, 2, 3, 30, "COD-" & m)
        ' A used code returns the holder's name. With the holder's own id it returns "".
        Assert.Equal("Correa " & m, Catalogo.f_str_validarCodigo("COD-" & m, 0, "01"))
        Assert.Equal("", Catalogo.f_str_validarCodigo("COD-" & m, int_repuesto, "01"))

        ' La nueva versión de un modelo recibe las líneas de los temparios del modelo.
        Dim int_actividad As Integer = f_int_catalogo("Ajuste " & m, 3, 5, 50)
        Dim int_tempario1 As Integer = f_int_tempario("Revisión A " & m)
        Dim int_tempario2 As Integer = f_int_tempario("Revisión B " & m)
        Dim obj_sistema As New cat_sistema(c_int_usr)
        Dim int_sistema As Integer = f_int_guardar(obj_sistema)
        ' Tempario 1 holds the activity (2 units) and the part (3 units) in the system. Tempario 2
        ' holds the activity once, with no system.
        f_int_detalle(int_tempario1, int_actividad, 2, int_sistema)
        f_int_detalle(int_tempario1, int_repuesto, 3, int_sistema)
        f_int_detalle(int_tempario2, int_actividad, 1)
        Dim int_modelo As Integer = f_int_modelo("Bus " & m, True)
        s_temparioModelo(int_modelo, int_tempario1)
        s_temparioModelo(int_modelo, int_tempario2)
        Dim obj_version As New cat_versionEquipo(c_int_usr)
        obj_version.a_int_id_catalogo_equipo = int_modelo
        f_int_guardar(obj_version)
        s_ok(Catalogo.f_str_copiarDetalleANuevaVersion(obj_version, "01", c_str_uid, c_int_usr))
        ' The version receives 3 lines: two from tempario 1 and one from tempario 2.
        Assert.Equal(3, cat_versionEquipo_detalleTempario.f_dttcat_versionEquipo_detalleTemparios("id_versionEquipo=" & obj_version.a_int_id, "", "id", "01").Rows.Count)

        ' Si algún elemento de la lista está en el tempario para ese sistema.
        Assert.True(Catalogo.f_bln_elementoEnCatalogo("x," & int_repuesto, int_sistema, int_tempario1))
        Assert.False(Catalogo.f_bln_elementoEnCatalogo(int_repuesto.ToString, int_sistema, int_tempario2))

        ' El total del tempario: sin facturar todo, la suma de precios; con él, según tipo y configuración.
        Dim obj_tempario As New cat_catalogo_tempario(int_tempario1, c_int_usr)
        ' Without facturaTodo the total matches the plain sum of prices: 50 + 30 = 80.
        Assert.Equal(80.0, Catalogo.dbl_sumatoriaTempario(obj_tempario, "01"))
        obj_tempario.a_bol_facturaTodo = True
        s_ok(obj_tempario.f_strActualizar())
        Try
            ' Removing the facturaTodo setting first makes the 90 case run with no setting at all.
            s_sql("delete from gen_config where eid='01' and modulo='catalogo' and config='facturaTodo'")
            Assert.Equal(90.0, Catalogo.dbl_sumatoriaTempario(obj_tempario, "01"))
            Datos.s_config("catalogo", "facturaTodo", "2,3")
            Datos.s_config("ots", "cobroActividadHora", "0")
            ' The expected totals match 50 + 3 × 30 = 140, and with cobroActividadHora on, 2 × 50
            ' + 3 × 30 = 190.
            Assert.Equal(140.0, Catalogo.dbl_sumatoriaTempario(obj_tempario, "01"))
            Datos.s_config("ots", "cobroActividadHora", "1")
            Assert.Equal(190.0, Catalogo.dbl_sumatoriaTempario(obj_tempario, "01"))
        Finally
            ' Removes both settings whatever the asserts did, so other tests see neither.
            s_sql("delete from gen_config where eid='01' and ((modulo='catalogo' and config='facturaTodo') or (modulo='ots' and config='cobroActividadHora'))")
        End Try

        ' El formato de impresión del tempario según el perfil.
        Dim intV_reportes() As Integer = f_intV_formatos("cat_catalogo_tempario", "Temparios", m)
        Assert.Equal(intV_reportes(1), Catalogo.f_int_obtener_idReporte("01", Datos.f_int_usuario("S" & m, 1)))
        Assert.Equal(intV_reportes(0), Catalogo.f_int_obtener_idReporte("01", Datos.f_int_usuario("A" & m, 2)))
    End Sub
#End Region

End Class
