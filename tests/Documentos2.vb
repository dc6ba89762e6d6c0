Imports sellario

''' <summary>
''' Documentos, parte 2: temparios, pendientes y recordatorios, comentarios, contactos, asociación
''' al padre, costeo, gastos, configuración de estados y flujos, formularios, paneles de la OT,
''' formato de impresión y búsqueda por número (DOC-17 a DOC-31).
''' </summary>
Public Class Documentos2

#Region "Ayudas"
    ''' <summary>
    ''' Acting user id handed to every entity constructor and to the library calls that take a user.
    ''' Tests that need a separate author, approver or profile create their own user instead of
    ''' reusing this one.
    ''' </summary>
    Private Const c_int_usuario As Integer = 1

    ''' <summary>
    ''' Inserts an OT of the ordenTrabajo subtype, priced in currency 1 and dated now, and returns
    ''' its new id. Its description is "OT " plus the caller's text, so callers add suffixes such as
    ''' "b" or "c" when they need several OTs with distinct descriptions. The state defaults to 21,
    ''' and parent 0 and equipment 0 leave the OT unattached.
    ''' </summary>
    Private Shared Function f_int_ot(ByVal p_str_marca As String, Optional ByVal p_int_estado As Integer = 21, Optional ByVal p_int_idPadre As Integer = 0, Optional ByVal p_int_idEquipo As Integer = 0) As Integer
        Dim l_obj As New doc_documento_ot(c_int_usuario)
        l_obj.a_str_documento = "OT " & p_str_marca
        l_obj.a_str_prefijo = "OT"
        l_obj.a_int_id_tipodocumento = enu_tipoDocumento.ot
        l_obj.a_int_id_subtipoDocumento = enu_subTipoDocumento.ordenTrabajo
        l_obj.a_int_id_estadoTipoDocumento = p_int_estado
        l_obj.a_int_id_documento = p_int_idPadre
        l_obj.a_int_id_equipo = p_int_idEquipo
        l_obj.a_int_id_moneda = 1
        l_obj.a_dat_fecha_fh = Now
        ' Empty text is the success result of every f_strInsertar and f_strActualizar here.
        ' Asserting it makes a failed setup stop the test at this point instead of in a later
        ' lookup. The insert also fills a_int_id, which is returned next.
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Inserts a catalog item with only name, type, subtype and sale price set. The tests use the
    ''' price as the list value for tempario splits and as the unit value that gastos lines receive
    ''' in the OTs.
    ''' </summary>
    Private Shared Function f_int_catalogo(ByVal p_str_nombre As String, ByVal p_int_tipo As Integer, ByVal p_int_subtipo As Integer, ByVal p_dbl_precio As Double) As Integer
        Dim l_obj As New cat_catalogo(c_int_usuario)
        l_obj.a_str_catalogo = p_str_nombre
        l_obj.a_int_id_tipoCatalogo = p_int_tipo
        l_obj.a_int_id_subTipoCatalogo = p_int_subtipo
        l_obj.a_dbl_precioVenta = p_dbl_precio
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' A tempario is a catalog of tipo Temparios with facturaTodo on. Its sale price is what gets
    ''' spread over its detail lines, and its estimated duration is what OT.f_dbl_duracionOT adds
    ''' up. The duration defaults to 0 when a test does not care about it.
    ''' </summary>
    Private Shared Function f_int_tempario(ByVal p_str_nombre As String, ByVal p_dbl_precio As Double, Optional ByVal p_dbl_duracion As Double = 0) As Integer
        Dim l_obj As New cat_catalogo_tempario(c_int_usuario)
        l_obj.a_str_catalogo = p_str_nombre
        l_obj.a_int_id_tipoCatalogo = enu_tipoCatalogo.Temparios
        l_obj.a_dbl_precioVenta = p_dbl_precio
        l_obj.a_dbl_duracionEstimada = p_dbl_duracion
        l_obj.a_bol_facturaTodo = True
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ' Tipos y subtipos de catálogo con id alto, para no chocar con los ids de las enumeraciones.
    Private Shared Function f_int_tipoCatalogo(ByVal p_str_tabla As String, ByVal p_str_columnas As String, ByVal p_str_valores As String) As Integer
        ' Next id is the table's largest id plus one, but never below 1001. On an empty table
        ' coalesce turns the null max into 0, and greatest(0, 1000) + 1 gives 1001. With a largest
        ' id of 1005 the result is 1006.
        Dim l_int_id As Integer = CInt(f_dtt("select greatest(coalesce(max(id), 0), 1000) + 1 from " & p_str_tabla).Rows(0)(0))
        ' The column list and value list are pasted into the statement as raw SQL text, so callers
        ' must quote their own string literals, as in "'Repuestos', 1". eid is always '01'.
        f_dtt("insert into " & p_str_tabla & " (id, eid, " & p_str_columnas & ") values (" & l_int_id & ", '01', " & p_str_valores & ")")
        Return l_int_id
    End Function

    Private Shared Function f_int_subtipoCatalogo(ByVal p_int_tipo As Integer) As Integer
        ' Adds a subtype named 'Subtipo' under the given catalog type, using the same high-id
        ' allocation so it cannot collide with enumeration ids.
        Return f_int_tipoCatalogo("cat_subtipoCatalogo", "id_tipoCatalogo, subtipoCatalogo", p_int_tipo & ", 'Subtipo'")
    End Function

    ' Los subtipos, tipos y perfiles de cada prueba son propios, para que sus flujos y permisos no se crucen con los de otras.
    Private Shared Function f_int_documento(ByVal p_int_tipo As Integer, ByVal p_int_subtipo As Integer, ByVal p_int_estado As Integer, ByVal p_str_prefijo As String, ByVal p_int_numero As Integer, Optional ByVal p_int_idPadre As Integer = 0) As Integer
        ' Inserts a plain doc_documento with explicit tipo, subtipo, state, prefix and number,
        ' plus an optional parent through a_int_id_documento. No description or date is set.
        ' Prefix and number are what the "OT_502" parent text and the "PREFIJO-123" lookup later
        ' rely on.
        Dim l_obj As New doc_documento(c_int_usuario)
        l_obj.a_int_id_tipodocumento = p_int_tipo
        l_obj.a_int_id_subtipoDocumento = p_int_subtipo
        l_obj.a_int_id_estadoTipoDocumento = p_int_estado
        l_obj.a_str_prefijo = p_str_prefijo
        l_obj.a_int_documento_numero = p_int_numero
        l_obj.a_int_id_documento = p_int_idPadre
        l_obj.a_int_id_moneda = 1
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' The comment is built with the commenting user as acting user, and that user is stored as
    ''' both author and original author, which f_bol_creadoporusuarioActual later checks. A root id
    ''' of 0 starts a new thread; any other id makes the comment a reply in that thread. An omitted
    ''' reminder date stays at the Date default.
    ''' </summary>
    Private Shared Function f_int_comentario(ByVal p_int_idDocumento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_bol_cerrada As Boolean, Optional ByVal p_int_idRaiz As Integer = 0, Optional ByVal p_dat_recordar As Date = Nothing) As Integer
        Dim l_obj As New doc_documentoComentario(p_int_idUsuario)
        l_obj.a_int_id_documento = p_int_idDocumento
        l_obj.a_int_id_usuario = p_int_idUsuario
        l_obj.a_int_id_usuarioOriginal = p_int_idUsuario
        l_obj.a_int_id_documentoComentario = p_int_idRaiz
        l_obj.a_bol_cerrada = p_bol_cerrada
        l_obj.a_dat_fechaRecordar_fh = p_dat_recordar
        l_obj.a_str_comentario = "Comentario"
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' The prefix doubles as name and code. Tests build prefixes from their marca, which keeps each
    ''' test's subtype apart from the others. The consecutive check and
    ''' f_int_obtener_subtipoXprefijo both find subtypes through this prefix.
    ''' </summary>
    Private Shared Function f_int_subtipo(ByVal p_int_tipo As Integer, ByVal p_str_prefijo As String) As Integer
        Dim l_obj As New doc_subtipoDocumento(c_int_usuario)
        l_obj.a_int_id_tipoDocumento = p_int_tipo
        l_obj.a_str_prefijo = p_str_prefijo
        l_obj.a_str_subtipoDocumento = p_str_prefijo
        l_obj.a_str_subtipoDocumento_codigo = p_str_prefijo
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' A flow rule reads: from a document of the origin subtype in the origin state, a document of
    ''' the destination subtype may be made, and the origin moves to the result state. DOC-27 passes
    ''' destination subtype 0 for the rule that allows closing.
    ''' </summary>
    Private Shared Sub s_flujo(ByVal p_int_subtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_int_subtipoDestino As Integer, ByVal p_int_estadoResultado As Integer)
        f_dtt("insert into doc_flujoDocumento (eid, id_subtipoDocumento_origen, id_estadoTipoDocumento_origen, id_subTipoDocumento_destino, id_estadoTipoDocumento_resultado) values ('01', " &
              p_int_subtipoOrigen & ", " & p_int_estadoOrigen & ", " & p_int_subtipoDestino & ", " & p_int_estadoResultado & ")")
    End Sub

    ''' <summary>
    ''' The insert and "select last_insert_id()" go in a single command, so the id is read on the
    ''' connection that performed the insert. The first cell of the returned table is taken as that
    ''' id, which needs the command's result to be the select's rows.
    ''' </summary>
    Private Shared Function f_int_id(ByVal p_str_insert As String) As Integer
        Return CInt(f_dtt(p_str_insert & "; select last_insert_id()").Rows(0)(0))
    End Function

    ''' <summary>
    ''' Every raw query in this file passes through here, both setup writes and the reads used for
    ''' assertions. All SQL is built by concatenating ids and names the test itself produced.
    ''' </summary>
    Private Shared Function f_dtt(ByVal p_str_sql As String) As DataTable
        Return tablas.f_dtt_ejecutarcomando(p_str_sql)
    End Function
#End Region

#Region "DOC-17 temparios y visitas de contrato"
    ''' <summary>
    ''' Un tempario de dos repuestos del mismo sistema: raíz, sistema, subtipo y dos detalles, con
    ''' el precio del tempario repartido según el valor de lista de cada línea.
    ''' </summary>
    <Fact>
    Public Sub DOC_17_agregaElTemparioComoArbolYLoEnlazaAlDocumento()
        ' The marca is appended to names and prefixes, so this test's rows can be picked out among
        ' rows left in the database by other tests.
        Dim l_str_marca As String = f_str_marca()
        ' An inventory-affecting catalog type gets its own id above 1000, and its subtype is
        ' created next. The tree built by the tempario has a subtype level, so the detail catalogs
        ' need one.
        Dim l_int_tipo As Integer = f_int_tipoCatalogo("cat_tipoCatalogo", "tipoCatalogo, afectaInventario", "'Repuestos', 1")
        Dim l_int_sub As Integer = f_int_subtipoCatalogo(l_int_tipo)
        ' A price of 1000 is the amount the tempario spreads over its detail lines.
        Dim l_int_tempario As Integer = f_int_tempario("Tempario " & l_str_marca, 1000)
        ' The system's name is expected to become the second level of the item tree, in row 1.
        Dim l_int_idSistema As Integer = f_int_id("insert into cat_sistema (eid, sistema) values ('01', 'Motor " & l_str_marca & "')")
        ' List prices 50 and 100, with the standard quantities 4 and 2 given below, give line
        ' values 200 and 200. Their sum, 400, is the figure passed to f_str_agregarItemsTempario.
        Dim l_int_cat1 As Integer = f_int_catalogo("Filtro " & l_str_marca, l_int_tipo, l_int_sub, 50)
        Dim l_int_cat2 As Integer = f_int_catalogo("Aceite " & l_str_marca, l_int_tipo, l_int_sub, 100)
        ' Each pair is (catalog id, standard quantity). Both details share one system, so they end
        ' up under a single system node and a single subtype node.
        For Each l_par In {({l_int_cat1, 4}), ({l_int_cat2, 2})}
            f_dtt("insert into cat_detalleTempario (eid, active, `id_catalogo.tempario`, id_catalogo, id_sistema, cantidadEstandar) values ('01', 1, " & l_int_tempario & ", " & l_par(0) & ", " & l_int_idSistema & ", " & l_par(1) & ")")
        Next
        ' The OT is created last, so it starts with no items and every row read back below comes
        ' from the call under test.
        Dim l_int_idOT As Integer = f_int_ot(l_str_marca)

        ' 400 is the sum of list value times quantity over the details (50*4 + 100*2), and 1000 is
        ' the tempario price. Each line receives price * its list value / 400, divided by its own
        ' quantity.
        Dim l_str As String = New Documento().f_str_agregarItemsTempario(l_int_tempario, l_int_idOT, 0, 2, 400, 1000, c_str_uid, c_str_eid, c_int_usuario)

        Assert.Equal("", l_str)
        ' Ordering by id returns the rows in creation order: root, system, subtype, then the
        ' details. The positional checks below depend on this order.
        Dim l_dtt As DataTable = f_dtt("select id, id_catalogo, itemDocumento, id_itemDocumento_superior, cantidadPlaneado, valorUnitarioPlaneado from doc_itemDocumento where id_documento=" & l_int_idOT & " order by id")
        ' Five rows: the tempario root, the system, the subtype and the two repuestos.
        Assert.Equal(5, l_dtt.Rows.Count)
        Assert.Equal("Tempario " & l_str_marca, l_dtt.Rows(0)("itemDocumento"))
        Assert.Equal("Motor " & l_str_marca, l_dtt.Rows(1)("itemDocumento"))
        ' Root to system to subtype forms a chain through id_itemDocumento_superior. The root
        ' itself is the top of the OT's tree.
        Assert.Equal(l_dtt.Rows(0)("id"), l_dtt.Rows(1)("id_itemDocumento_superior"))
        Assert.Equal(l_dtt.Rows(1)("id"), l_dtt.Rows(2)("id_itemDocumento_superior"))
        ' 1000 * (50 * 4) / 400 = 500 para 4 unidades: 125; 1000 * (100 * 2) / 400 = 500 para 2: 250.
        Assert.Equal(125.0, CDbl(l_dtt.Select("id_catalogo=" & l_int_cat1)(0)("valorUnitarioPlaneado")))
        ' Worked: oil is 100*2 = 200 of 400, so it gets 500 of the 1000 price; 500 / 2 units = 250
        ' per unit.
        Assert.Equal(250.0, CDbl(l_dtt.Select("id_catalogo=" & l_int_cat2)(0)("valorUnitarioPlaneado")))
        ' The detail lines hang from the subtype row, not from the system or the root.
        Assert.Equal(l_dtt.Rows(2)("id"), l_dtt.Select("id_catalogo=" & l_int_cat2)(0)("id_itemDocumento_superior"))
        ' Besides the items, the OT gets one link row to the tempario, pointing at the root item.
        Dim l_dtt_enlace As DataTable = doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & l_int_idOT, "", "id, id_itemDocumento", c_str_eid)
        Assert.Equal(1, l_dtt_enlace.Rows.Count)
        ' The link stores the root item's id, which is what the reactivation test later passes as
        ' root.
        Assert.Equal(l_dtt.Rows(0)("id"), l_dtt_enlace.Rows(0)("id_itemDocumento"))
    End Sub

    ''' <summary>
    ''' La visita de contrato trae su tempario (un repuesto) y dos catálogos propios a la OT; el
    ''' enlace del tempario desactivado se reactiva en vez de duplicarse.
    ''' </summary>
    <Fact>
    Public Sub DOC_17_agregaLasLineasDeLaVisitaDeContratoYReactivaElEnlace()
        ' This test has a tempario with one detail and a contract visit that also carries two
        ' plain catalogs.
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_tipo As Integer = f_int_tipoCatalogo("cat_tipoCatalogo", "tipoCatalogo, afectaInventario", "'Repuestos', 1")
        ' With a single detail line, the whole 300 of the tempario price lands on that line.
        Dim l_int_tempario As Integer = f_int_tempario("Tempario " & l_str_marca, 300)
        Dim l_int_cat As Integer = f_int_catalogo("Correa " & l_str_marca, l_int_tipo, f_int_subtipoCatalogo(l_int_tipo), 60)
        ' No id_sistema is given for this detail, so the tree skips the system level: root,
        ' subtype, then the repuesto.
        f_dtt("insert into cat_detalleTempario (eid, `id_catalogo.tempario`, id_catalogo, cantidadEstandar) values ('01', " & l_int_tempario & ", " & l_int_cat & ", 2)")
        ' A fixed contract visit that points at the tempario. f_str_insertarItemContrato expands
        ' the visit into OT lines.
        Dim l_obj_visita As New cnt_visitaFija(c_int_usuario)
        l_obj_visita.a_str_visitaFija = "Visita " & l_str_marca
        l_obj_visita.a_int_id_catalogo_tempario = l_int_tempario
        Assert.Equal("", l_obj_visita.f_strInsertar(c_str_uid, c_str_eid))
        ' Two type 6 catalogs with subtype 0 hang directly from the visit through
        ' cnt_visitaFija_catalogo, not through the tempario.
        Dim l_intV_otros() As Integer = {f_int_catalogo("Limpieza " & l_str_marca, 6, 0, 10), f_int_catalogo("Viaje " & l_str_marca, 6, 0, 20)}
        For Each l_int_otro As Integer In l_intV_otros
            f_dtt("insert into cnt_visitaFija_catalogo (eid, id_visitaFija, id_catalogo) values ('01', " & l_obj_visita.a_int_id & ", " & l_int_otro & ")")
        Next
        ' The OT is created empty. The call below receives it as a doc_documento_ot loaded by id.
        Dim l_int_idOT As Integer = f_int_ot(l_str_marca)

        ' The visit object passed here is the one just inserted, so its a_int_id is set and its
        ' catalogs can be found.
        Assert.Equal("", New Documento().f_str_insertarItemContrato(l_obj_visita, New doc_documento_ot(l_int_idOT, c_int_usuario), c_str_uid, c_str_eid, c_int_usuario))

        ' Rows in creation order: root, subtype, repuesto, then the visit's own catalogs.
        Dim l_dtt As DataTable = f_dtt("select id, id_catalogo, id_itemDocumento_superior, cantidadPlaneado, valorUnitarioPlaneado from doc_itemDocumento where id_documento=" & l_int_idOT & " order by id")
        ' Raíz, subtipo (sin sistema), el repuesto y los dos catálogos de la visita.
        Assert.Equal(5, l_dtt.Rows.Count)
        ' Todo el precio del tempario va a su única línea: 300 / 2 unidades.
        Assert.Equal(150.0, CDbl(l_dtt.Select("id_catalogo=" & l_int_cat)(0)("valorUnitarioPlaneado")))
        ' The visit's own catalogs sit at the top level with superior 0, not under the tempario
        ' root.
        For Each l_int_otro As Integer In l_intV_otros
            Assert.Equal(0, CInt(l_dtt.Select("id_catalogo=" & l_int_otro)(0)("id_itemDocumento_superior")))
        Next
        ' The root is the first row created, and its id is the third argument of the reactivation
        ' call below.
        Dim l_int_idRaiz As Integer = CInt(l_dtt.Rows(0)("id"))
        Dim l_dtt_enlace As DataTable = doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & l_int_idOT, "", "id", c_str_eid)
        Assert.Equal(1, l_dtt_enlace.Rows.Count)
        ' f_strActivarXID with "0" switches the single link off. This sets up the case where the
        ' later call must find an inactive link.
        Assert.Equal("", doc_documento_catalogo_tempario.f_strActivarXID(l_dtt_enlace.Rows(0)("id").ToString, "0", c_int_usuario))

        ' Updating the tempario link for the same OT, tempario and root must reuse the inactive
        ' row rather than insert a second one.
        Assert.Equal("", Documento.f_str_actualizarCatalogoTempario_Documento(l_int_idOT, l_int_tempario, l_int_idRaiz, c_str_uid, c_str_eid, c_int_usuario))

        ' Reading "active" as well shows both outcomes: the row count stays at 1 and the row is
        ' active again.
        l_dtt_enlace = doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & l_int_idOT, "", "id, active", c_str_eid)
        Assert.Equal(1, l_dtt_enlace.Rows.Count)
        Assert.True(CBool(l_dtt_enlace.Rows(0)("active")))
    End Sub
#End Region

#Region "DOC-18 pendientes y sugeridos"
    ''' <summary>
    ''' Los pendientes y recordatorios de otra OT y de una solicitud del mismo equipo avisan en la
    ''' OT nueva; los dos sugeridos pasan a ser líneas de la OT, enlazadas a su pendiente.
    ''' </summary>
    <Fact>
    Public Sub DOC_18_avisaPendientesDelEquipoYAgregaLosSugeridos()
        ' Everything in this test hangs off one equipment. The pending items and the reminder
        ' belong to other documents of that equipment, not to the OT being checked.
        Dim l_str_marca As String = f_str_marca()
        ' Equipment, branch and client are created in a chain. The client of the no-equipment OT
        ' below is a different, fresh tercero.
        Dim l_int_idEquipo As Integer = f_int_equipo(f_int_sucursal(f_int_tercero("Cliente " & l_str_marca), "Sede " & l_str_marca), l_str_marca)
        ' The earlier OT is in state 24 and holds the pending rows. It shares the equipment with
        ' the new OT.
        Dim l_int_idOTAnterior As Integer = f_int_ot(l_str_marca, 24, 0, l_int_idEquipo)
        ' A service request on the same equipment. It will carry the reminder comment.
        Dim l_obj_sol As New doc_documento_solicitud(c_int_usuario)
        l_obj_sol.a_int_id_tipodocumento = enu_tipoDocumento.solicitud
        l_obj_sol.a_int_id_subtipoDocumento = enu_subTipoDocumento.solicitudServicio
        l_obj_sol.a_int_id_equipo = l_int_idEquipo
        Assert.Equal("", l_obj_sol.f_strInsertar(c_str_uid, c_str_eid))
        ' Two catalogs of tipo 2 with prices 40 and 70. The pending rows refer to them, and the
        ' suggested lines must keep them.
        Dim l_intV_cat() As Integer = {f_int_catalogo("Filtro " & l_str_marca, 2, 0, 40), f_int_catalogo("Manguera " & l_str_marca, 2, 0, 70)}
        Dim l_strL_pendientes As New List(Of String)
        ' Two pending rows on the earlier OT, not forgotten (olvidar 0). Row i has quantity i + 2
        ' (2 and 3) and text "Cambiar i". Their ids are kept as strings to build the "(a,b)" list.
        For l_int_i As Integer = 0 To 1
            l_strL_pendientes.Add(f_int_id("insert into doc_pendienteDocumento (eid, id_documento, pendienteDocumento, olvidar, cantidad, id_catalogo) values ('01', " & l_int_idOTAnterior & ", 'Cambiar " & l_int_i & "', 0, " & (l_int_i + 2) & ", " & l_intV_cat(l_int_i) & ")").ToString)
        Next
        ' A comment with a_bol_recordar True on the request acts as the reminder.
        ' f_bol_comentariosPendientes should report it in the new OT.
        Dim l_obj_comentario As New doc_documentoComentario(c_int_usuario)
        l_obj_comentario.a_int_id_documento = l_obj_sol.a_int_id
        l_obj_comentario.a_str_comentario = "Revisar la placa " & l_str_marca
        l_obj_comentario.a_bol_recordar = True
        Assert.Equal("", l_obj_comentario.f_strInsertar(c_str_uid, c_str_eid))
        ' The new OT in state 21 on the same equipment. Both checks must return True for it.
        Dim l_int_idOT As Integer = f_int_ot(l_str_marca & "b", 21, 0, l_int_idEquipo)
        ' Sin equipo se miran los del cliente, que no tiene ninguno.
        Dim l_obj_otSinEquipo As New doc_documento_ot(f_int_ot(l_str_marca & "c"), c_int_usuario)
        ' An OT with no equipment is looked up by its client, and this client has nothing pending,
        ' so both checks return False.
        l_obj_otSinEquipo.a_int_id_tercero_cliente = f_int_tercero("Otro " & l_str_marca)
        Assert.Equal("", l_obj_otSinEquipo.f_strActualizar())
        ' Turns on the "usarRecordatorio" setting under "documentos", which
        ' f_bol_usarRecordatorios reads back.
        Datos.s_config("documentos", "usarRecordatorio", "1")

        Assert.True(Documento.f_bol_usarRecordatorios(c_str_eid))
        Assert.True(Documento.f_bol_documentosPendientes(l_int_idOT, c_str_eid))
        Assert.True(Documento.f_bol_comentariosPendientes(l_int_idOT, c_str_eid))
        Assert.False(Documento.f_bol_documentosPendientes(l_obj_otSinEquipo.a_int_id, c_str_eid))
        Assert.False(Documento.f_bol_comentariosPendientes(l_obj_otSinEquipo.a_int_id, c_str_eid))
        ' The pending ids are passed as a parenthesized, comma-separated list. A list containing
        ' anything other than numbers returns False without adding lines.
        Assert.True(Documento.f_bol_agregarSugeridosADocumento("(" & String.Join(",", l_strL_pendientes) & ")", l_int_idOT, c_int_usuario, c_str_eid, c_str_uid))

        ' The join keeps only OT lines created from a pending row, each paired with the pending it
        ' came from through the link table.
        Dim l_dtt As DataTable = f_dtt("select i.id_catalogo, i.cantidadPlaneado, i.detalle, p.id_pendienteDocumento from doc_itemDocumento i join doc_pendienteDocumento_doc_itemDocumento p on p.id_itemDocumento = i.id where i.id_documento=" & l_int_idOT & " order by i.id")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(l_intV_cat(1), CInt(l_dtt.Rows(1)("id_catalogo")))
        ' The second pending had quantity 1 + 2 = 3. Its text becomes the line's detalle, while
        ' catalog and quantity carry over as well.
        Assert.Equal(3.0, CDbl(l_dtt.Rows(1)("cantidadPlaneado")))
        Assert.Equal("Cambiar 1", l_dtt.Rows(1)("detalle"))
        ' Lines are created in the order of the list, so the first line links to the first
        ' pending.
        Assert.Equal(l_strL_pendientes(0), l_dtt.Rows(0)("id_pendienteDocumento").ToString)
        ' Una lista con otra cosa que números no se consulta.
        Assert.False(Documento.f_bol_agregarSugeridosADocumento("(1) or 1=1", l_int_idOT, c_int_usuario, c_str_eid, c_str_uid))
    End Sub
#End Region

#Region "DOC-19 hilos de comentarios y recordatorios"
    ''' <summary>
    ''' Un hilo cerrado se finaliza entero desde la respuesta; uno con un comentario abierto de un
    ''' usuario no se finaliza y devuelve el texto del recurso.
    ''' </summary>
    <Fact>
    Public Sub DOC_19_finalizaElHiloCerradoYNoElAbierto()
        ' A separate user writes all four comments, which form two threads on one OT.
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_idUsuario As Integer = f_int_usuario("u" & l_str_marca)
        Dim l_int_idDoc As Integer = f_int_ot(l_str_marca)
        ' Thread A: a closed root and a closed reply to it.
        Dim l_int_idRaiz As Integer = f_int_comentario(l_int_idDoc, l_int_idUsuario, True)
        Dim l_int_idRespuesta As Integer = f_int_comentario(l_int_idDoc, l_int_idUsuario, True, l_int_idRaiz)
        ' Thread B: a closed root whose reply, added next, stays open (cerrada False). That open
        ' reply blocks finalizing.
        Dim l_int_idAbierto As Integer = f_int_comentario(l_int_idDoc, l_int_idUsuario, True)
        f_int_comentario(l_int_idDoc, l_int_idUsuario, False, l_int_idAbierto)

        ' Finalizing from a reply finalizes the whole thread, root included. The "True" argument
        ' is passed as text.
        Assert.Equal("", New Documento().f_str_finalizarComentarios(l_int_idRespuesta, "True", l_int_idUsuario, c_str_eid, c_str_uid))
        ' Finalizing refuses when any comment in the thread is still open, and returns this
        ' resource message instead of an empty string. Nothing in thread B changes.
        Assert.Equal("No se pueden finalizar los comentarios: hay comentarios de usuarios sin cerrar", New Documento().f_str_finalizarComentarios(l_int_idAbierto, "True", l_int_idUsuario, c_str_eid, c_str_uid))

        Dim l_dtt As DataTable = f_dtt("select id, finalizado from doc_documentoComentario where id_documento=" & l_int_idDoc & " order by id")
        ' Ordered by id, the rows are A root, A reply, B root, B reply. Only thread A is flagged
        ' finalizado.
        Assert.Equal({1, 1, 0, 0}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("finalizado"))).ToArray())
    End Sub

    ''' <summary>
    ''' La cadena de padres de un documento, las versiones anteriores de una cotización, quién
    ''' puede ver un comentario y el siguiente, anterior o vencido de los recordatorios del usuario.
    ''' </summary>
    <Fact>
    Public Sub DOC_19_padresVersionesAutorYRecordatorios()
        Dim l_str_marca As String = f_str_marca()
        ' A three-level chain, SOL then OT then RQ, each a different tipo with its own state and
        ' number.
        Dim l_int_sol As Integer = f_int_documento(1, 1, 11, "SOL", 501)
        Dim l_int_ot As Integer = f_int_documento(2, 2, 21, "OT", 502, l_int_sol)
        Dim l_int_rq As Integer = f_int_documento(3, 3, 31, "RQ", 503, l_int_ot)
        ' Starting from the RQ, one row per parent link is returned walking upward: RQ to OT, then
        ' OT to SOL. "item" is the parent's prefix and number joined with an underscore.
        Dim l_dtt As DataTable = Documento.f_dtt_comentariosPadres(l_int_rq, c_str_eid)
        Assert.Equal(2, l_dtt.Rows.Count)
        ' The ids come back as text, which is why they are compared with ToString values.
        Assert.Equal({l_int_rq.ToString, l_int_ot.ToString, "OT_502"}, {l_dtt.Rows(0)("id"), l_dtt.Rows(0)("padre"), l_dtt.Rows(0)("item")})
        Assert.Equal({l_int_ot.ToString, l_int_sol.ToString, "SOL_501"}, {l_dtt.Rows(1)("id"), l_dtt.Rows(1)("padre"), l_dtt.Rows(1)("item")})

        Dim l_intL_versiones As New List(Of Integer)
        ' Three versions of the same quotation COT-77, all under the OT, inserted as versions 1, 2
        ' and 3.
        For l_int_version As Integer = 1 To 3
            Dim l_obj_cot As New doc_documento_cotizacion(c_int_usuario)
            l_obj_cot.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion
            l_obj_cot.a_int_id_subtipoDocumento = enu_subTipoDocumento.cotizacion
            l_obj_cot.a_str_prefijo = "COT"
            l_obj_cot.a_int_documento_numero = 77
            l_obj_cot.a_int_id_documento = l_int_ot
            l_obj_cot.a_int_version = l_int_version
            Assert.Equal("", l_obj_cot.f_strInsertar(c_str_uid, c_str_eid))
            l_intL_versiones.Add(l_obj_cot.a_int_id)
        Next
        ' From version 3, the earlier versions come newest first: version 2, then version 1. The
        ' item text includes the version in parentheses, as in "COT - 77 (2)".
        l_dtt = Documento.f_dtt_comentariosVersionesAnteriores(l_intL_versiones(2), c_str_eid)
        Assert.Equal({l_intL_versiones(1).ToString, l_intL_versiones(0).ToString}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("padre").ToString).ToArray())
        Assert.Equal("COT - 77 (2)", l_dtt.Rows(0)("item"))
        ' A document with no earlier versions gives Nothing, not an empty table, so callers must
        ' check for Nothing.
        Assert.Null(Documento.f_dtt_comentariosVersionesAnteriores(l_int_ot, c_str_eid))

        Dim l_int_autor As Integer = f_int_usuario("a" & l_str_marca)
        Dim l_int_otro As Integer = f_int_usuario("o" & l_str_marca)
        ' This user gets profile 1. The check below lets that profile pass, although another user
        ' wrote the comment.
        Dim l_int_admin As Integer = f_int_usuario("s" & l_str_marca, 1)
        Dim l_dat_hoy As Date = Now
        ' Three open reminders by the author, due yesterday, tomorrow and the day after.
        ' Yesterday's is the overdue one.
        Dim l_intV() As Integer = {f_int_comentario(l_int_ot, l_int_autor, False, 0, l_dat_hoy.AddDays(-1)),
                                   f_int_comentario(l_int_ot, l_int_autor, False, 0, l_dat_hoy.AddDays(1)),
                                   f_int_comentario(l_int_ot, l_int_autor, False, 0, l_dat_hoy.AddDays(2))}
        ' True only for the author and for the profile-1 user. The other plain user is refused.
        Assert.True(Documento.f_bol_creadoporusuarioActual(l_intV(0), l_int_autor, c_str_eid))
        Assert.False(Documento.f_bol_creadoporusuarioActual(l_intV(0), l_int_otro, c_str_eid))
        Assert.True(Documento.f_bol_creadoporusuarioActual(l_intV(0), l_int_admin, c_str_eid))

        ' The middle reminder, due tomorrow, serves as the current position for next and previous.
        Dim l_obj_medio As New doc_documentoComentario(l_intV(1), l_int_autor)
        Dim l_str_filtro As String = "id=" & l_int_ot
        ' True asks for the next reminder by date, which is the one due in two days. False asks
        ' for the previous one, due yesterday.
        Assert.Equal(l_intV(2), Documento.f_int_calcularID(l_obj_medio, True, l_str_filtro, l_int_autor, c_str_eid, False))
        Assert.Equal(l_intV(0), Documento.f_int_calcularID(l_obj_medio, False, l_str_filtro, l_int_autor, c_str_eid, False))
        ' From the last reminder there is no next one, and the result is 0.
        Assert.Equal(0, Documento.f_int_calcularID(New doc_documentoComentario(l_intV(2), l_int_autor), True, l_str_filtro, l_int_autor, c_str_eid, False))
        ' El vencido se busca con la fecha en el formato de la página (día/mes/año).
        Dim l_cul As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The overdue search builds its date as text in the page's day/month/year form, so the
        ' thread culture is set to es-CO for the call.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        Try
            ' A Nothing current comment with the last argument True asks for the overdue reminder,
            ' which is the one due yesterday.
            Assert.Equal(l_intV(0), Documento.f_int_calcularID(Nothing, True, l_str_filtro, l_int_autor, c_str_eid, True))
        Finally
            ' Restoring the culture in Finally keeps later tests on the original culture even if
            ' the assertion fails.
            Threading.Thread.CurrentThread.CurrentCulture = l_cul
        End Try
    End Sub
#End Region

#Region "DOC-20 contactos"
    ''' <summary>Con dos contactos activos se desactiva solo el primero; sin contactos no hay nada que hacer.</summary>
    <Fact>
    Public Sub DOC_20_desactivaElPrimerContactoActivo()
        ' Two contacts are linked to one OT. The deactivation must touch only one of them.
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_idDoc As Integer = f_int_ot(l_str_marca)
        ' 11 and 12 are only values stored in id_contacto. No contact rows are created for them.
        For Each l_int_contacto As Integer In {11, 12}
            f_dtt("insert into doc_documento_contacto (eid, id_documento, id_contacto) values ('01', " & l_int_idDoc & ", " & l_int_contacto & ")")
        Next

        ' Only the first active link by id is deactivated per call.
        Assert.Equal("", New Documento().f_str_InhabilitarContacto(l_int_idDoc, c_int_usuario, c_str_eid, c_str_uid))

        ' Reading by id order shows the earlier link inactive and the later one still active.
        Dim l_dtt As DataTable = f_dtt("select id_contacto, active from doc_documento_contacto where id_documento=" & l_int_idDoc & " order by id")
        Assert.False(CBool(l_dtt.Rows(0)("active")))
        Assert.True(CBool(l_dtt.Rows(1)("active")))
        ' An OT with no contacts still returns empty text; there is simply nothing to deactivate.
        Assert.Equal("", New Documento().f_str_InhabilitarContacto(f_int_ot(l_str_marca & "b"), c_int_usuario, c_str_eid, c_str_uid))
    End Sub
#End Region

#Region "DOC-21 asociar al documento padre"
    ''' <summary>
    ''' Una OT sin historia se asocia a una solicitud nueva: la solicitud pasa al estado del flujo y
    ''' las dos quedan con su nota en la historia; después se desasocia. Sin flujo desde el estado
    ''' del padre y sin permiso en la barra se rechaza con los dos códigos.
    ''' </summary>
    <Fact>
    Public Sub DOC_21_asociaYDesasociaElPadreSegunFlujoYPermiso()
        ' The subtypes, flows and profile are all created by this test, so its flow and permission
        ' checks cannot match rules from other tests.
        Dim l_str_marca As String = f_str_marca()
        ' Subtypes for tipo 1 (request) and tipo 2 (OT), named from the marca.
        Dim l_int_subSol As Integer = f_int_subtipo(1, "S" & l_str_marca)
        Dim l_int_subOT As Integer = f_int_subtipo(2, "O" & l_str_marca)
        ' El padre se mueve antes de validar: la validación mira el flujo desde el estado nuevo.
        s_flujo(l_int_subSol, 11, l_int_subOT, 13)
        ' Without this 13 to 13 rule, validation would find no flow from 13 once the parent has
        ' already moved, and the association would fail with flujoInvalido.
        s_flujo(l_int_subSol, 13, l_int_subOT, 13)
        ' A profile holding the "genOT" command under the doc_documento_solicitud control. That is
        ' the permission association checks for.
        Dim l_int_perfil As Integer = f_int_id("insert into seg_perfil (eid, perfil) values ('01', 'P" & l_str_marca & "')")
        Dim l_int_funcionalidad As Integer = f_int_id("insert into gui_funcionalidad (eid, funcionalidad, id_tipoFuncionalidad, nombrecomando) values ('01', 'Generar OT', 2, 'genOT')")
        f_dtt("insert into seg_perfil_funcionalidad (eid, id_perfil, id_funcionalidad, controlPadre) values ('01', " & l_int_perfil & ", " & l_int_funcionalidad & ", 'doc_documento_solicitud')")
        ' The acting user carries that profile. Its name, "u" plus the marca, appears in the
        ' history note.
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca, l_int_perfil)
        ' The request starts in 11, where the first flow rule applies. The OT starts in 21 with no
        ' history rows.
        Dim l_int_sol As Integer = f_int_documento(1, l_int_subSol, 11, "SOL", 1)
        Dim l_int_ot As Integer = f_int_documento(2, l_int_subOT, 21, "OT", 1)

        ' True means associate. The last argument is the text that opens the note written to
        ' history.
        Assert.Equal("", Documento.f_str_AsociarDesasociarDOCPADRE(l_int_ot, l_int_sol, l_int_usuario, c_str_eid, c_str_uid, True, "Asociado por"))

        ' The OT now points to the request as its parent.
        Assert.Equal(l_int_sol, New doc_documento(l_int_ot, 1).a_int_id_documento)
        ' The request moved to 13, the result state of the flow rule from 11.
        Assert.Equal(13, New doc_documento(l_int_sol, 1).a_int_id_estadoTipoDocumento)
        ' Because the OT had no history, one row is written for each document: the request's new
        ' state and the OT's own state.
        Dim l_dtt As DataTable = f_dtt("select id_documento, id_estadoTipoDocumento, notas from doc_documento_estadoTipoDocumento where id_documento in (" & l_int_sol & "," & l_int_ot & ") order by id")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal({l_int_sol, 13}, {CInt(l_dtt.Rows(0)("id_documento")), CInt(l_dtt.Rows(0)("id_estadoTipoDocumento"))})
        Assert.Equal({l_int_ot, 21}, {CInt(l_dtt.Rows(1)("id_documento")), CInt(l_dtt.Rows(1)("id_estadoTipoDocumento"))})
        ' The note is the given text, the user's name, then " el " followed by the time.
        Assert.StartsWith("Asociado por u" & l_str_marca & " el ", l_dtt.Rows(1)("notas").ToString)

        ' La OT ya tiene historia: desasociarla sobrescribe su nota y no mueve al padre.
        Assert.Equal("", Documento.f_str_AsociarDesasociarDOCPADRE(l_int_ot, 0, l_int_usuario, c_str_eid, c_str_uid, False, "Desasociado por"))
        ' Disassociating sets the parent back to 0.
        Assert.Equal(0, New doc_documento(l_int_ot, 1).a_int_id_documento)
        ' The OT's single history row is overwritten in place rather than a new row being added.
        Assert.StartsWith("Desasociado por", f_dtt("select notas from doc_documento_estadoTipoDocumento where id_documento=" & l_int_ot).Rows(0)(0).ToString)

        ' Una solicitud cerrada no tiene flujo y el otro usuario no tiene genOT.
        Dim l_int_otro As Integer = f_int_usuario("o" & l_str_marca, f_int_id("insert into seg_perfil (eid, perfil) values ('01', 'Q" & l_str_marca & "')"))
        ' A request in state 14 has no flow rule from that state, and the other user's profile
        ' lacks genOT.
        Dim l_int_solCerrada As Integer = f_int_documento(1, l_int_subSol, 14, "SOL", 2)
        ' Both failures are reported, flow code first and permission code second, joined by "|".
        ' The parent is not set.
        Assert.Equal("flujoInvalido|permisoInvalido", Documento.f_str_AsociarDesasociarDOCPADRE(l_int_ot, l_int_solCerrada, l_int_otro, c_str_eid, c_str_uid, True, "Asociado por"))
        Assert.Equal(0, New doc_documento(l_int_ot, 1).a_int_id_documento)

        ' Sin permiso, una OT sin historia no mueve a la solicitud aunque haya flujo.
        Dim l_int_sol2 As Integer = f_int_documento(1, l_int_subSol, 11, "SOL", 3)
        ' Here only the permission fails, so the flow part of the result is empty and the text
        ' starts with "|".
        Assert.Equal("|permisoInvalido", Documento.f_str_AsociarDesasociarDOCPADRE(f_int_documento(2, l_int_subOT, 21, "OT", 3), l_int_sol2, l_int_otro, c_str_eid, c_str_uid, True, "Asociado por"))
        ' The request stays in 11 although a flow from 11 exists, and no history row is written
        ' for it.
        Assert.Equal(11, New doc_documento(l_int_sol2, 1).a_int_id_estadoTipoDocumento)
        Assert.Equal(0, f_dtt("select id from doc_documento_estadoTipoDocumento where id_documento=" & l_int_sol2).Rows.Count)
    End Sub

    ''' <summary>El padre y el hijo no pueden tener líneas los dos; sin padre dado se compara con el actual.</summary>
    <Fact>
    Public Sub DOC_21_rechazaLineasEnAmbosDocumentos()
        ' The request and its child OT must not both have lines when they are associated.
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_sol As Integer = f_int_documento(1, 1, 11, "SOL", 2)
        Dim l_int_ot As Integer = f_int_documento(2, 2, 21, "OT", 2, l_int_sol)
        ' The loop visits the OT twice, so the child OT gets two lines.
        For Each l_int_doc As Integer In {l_int_ot, l_int_ot}
            f_dtt("insert into doc_itemDocumento (eid, id_documento, itemDocumento) values ('01', " & l_int_doc & ", 'Linea')")
        Next
        ' Parent id 0 makes the check compare with the OT's current parent. That request has no
        ' lines yet, so the result is empty.
        Assert.Equal("", Documento.f_str_docvalidoItemsAsociacion(l_int_ot, 0, c_str_eid))
        f_dtt("insert into doc_itemDocumento (eid, id_documento, itemDocumento) values ('01', " & l_int_sol & ", 'Linea')")
        ' Once both sides have lines the result is "|itemsInvalido", whether the parent is
        ' implicit or passed explicitly.
        Assert.Equal("|itemsInvalido", Documento.f_str_docvalidoItemsAsociacion(l_int_ot, 0, c_str_eid))
        Assert.Equal("|itemsInvalido", Documento.f_str_docvalidoItemsAsociacion(l_int_ot, l_int_sol, c_str_eid))
        ' A fresh request without lines passes even though the OT has lines.
        Assert.Equal("", Documento.f_str_docvalidoItemsAsociacion(l_int_ot, f_int_documento(1, 1, 11, "SOL", 3), c_str_eid))
    End Sub
#End Region

#Region "DOC-22 recostear y ponderar"
    ''' <summary>
    ''' Inserts a costed line whose executed quantity and subtotal equal the planned ones. IVA is
    ''' 19% of the subtotal. Worked: 3 x 100 gives subtotal 300, IVA 57 and total 357. Bodega and
    ''' parent item are optional; the parent item is what ties purchase-order lines to an OT line.
    ''' </summary>
    Private Shared Function f_int_item(ByVal p_int_idDoc As Integer, ByVal p_int_idCatalogo As Integer, ByVal p_dbl_cantidad As Double, ByVal p_dbl_valor As Double,
                                       Optional ByVal p_int_idBodega As Integer = 0, Optional ByVal p_int_idItemPadre As Integer = 0) As Integer
        Dim l_obj As New doc_itemDocumento(c_int_usuario)
        l_obj.a_int_id_documento = p_int_idDoc
        l_obj.a_int_id_catalogo = p_int_idCatalogo
        l_obj.a_str_itemDocumento = "Linea"
        l_obj.a_int_id_bodega = p_int_idBodega
        l_obj.a_int_id_itemDocumento = p_int_idItemPadre
        l_obj.a_bol_costear = True
        l_obj.a_dbl_cantidadPlaneado = p_dbl_cantidad
        l_obj.a_dbl_cantidadEjecutado = p_dbl_cantidad
        l_obj.a_dbl_valorUnitarioPlaneado = p_dbl_valor
        l_obj.a_dbl_subtotalPlaneado = p_dbl_cantidad * p_dbl_valor
        l_obj.a_dbl_ivaPlaneado = l_obj.a_dbl_subtotalPlaneado * 0.19
        l_obj.a_dbl_totalPlaneado = l_obj.a_dbl_subtotalPlaneado + l_obj.a_dbl_ivaPlaneado
        l_obj.a_dbl_subtotalEjecutado = l_obj.a_dbl_subtotalPlaneado
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Los repuestos toman el costo de inventario de su bodega y las líneas compradas el de las
    ''' órdenes de compra hijas (sumado por línea); los totales se rehacen. Las actividades no se
    ''' recostean.
    ''' </summary>
    <Fact>
    Public Sub DOC_22_recosteaRepuestosYOrdenesDeCompra()
        ' Repuestos are recosted from inventory first, then the first line is recosted from
        ' purchase orders.
        Dim l_str_marca As String = f_str_marca()
        ' Subtype for catalog type 2, shared by both repuestos.
        Dim l_int_sub As Integer = f_int_subtipoCatalogo(2)
        Dim l_int_idOT As Integer = f_int_ot(l_str_marca)
        Dim l_intV_cat() As Integer = {f_int_catalogo("Rodamiento " & l_str_marca, 2, l_int_sub, 30), f_int_catalogo("Sello " & l_str_marca, 2, l_int_sub, 40)}
        ' 900 is only the bodega id stored in cat_catalogo_bodega and on the lines. No bodega row
        ' is created.
        Dim l_int_bodega As Integer = 900
        For Each l_par In {({l_intV_cat(0), 12.5}), ({l_intV_cat(1), 20.0})}
            ' The invariant culture writes the cost with a decimal point, so 12.5 stays a valid
            ' SQL number under cultures that use a comma.
            f_dtt("insert into cat_catalogo_bodega (eid, id_catalogo, id_bodega, costo) values ('01', " & l_par(0) & ", " & l_int_bodega & ", " & l_par(1).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
        Next
        ' Three units at list 30 from bodega 900; the recost replaces the cost with the bodega's
        ' cost.
        Dim l_int_item1 As Integer = f_int_item(l_int_idOT, l_intV_cat(0), 3, 30, l_int_bodega)
        Dim l_int_item2 As Integer = f_int_item(l_int_idOT, l_intV_cat(1), 2, 40, l_int_bodega)

        ' The second flag selects the inventory recost. The other flags stay off.
        Assert.Equal("", Documento.f_str_recostear(l_int_idOT, False, True, False, False, c_int_usuario, c_str_eid))

        ' 3 x 12.5 = 37.5 and 2 x 20 = 40. The document cost is their sum, 77.5.
        Assert.Equal(37.5, New doc_itemDocumento(l_int_item1, 1).a_dbl_costoEjecutado)
        Assert.Equal(40.0, New doc_itemDocumento(l_int_item2, 1).a_dbl_costoEjecutado)
        Assert.Equal(77.5, New doc_documento(l_int_idOT, 1).a_dbl_costo)

        ' Dos líneas de una orden de compra (subtipo OC) y una de otra compran la primera línea.
        Dim l_int_oc1 As Integer = f_int_documento(7, 8, 71, "OC", 1, l_int_idOT)
        ' Tipo 7, subtype 8 documents under the OT. The test's own comment calls them purchase
        ' orders.
        Dim l_int_oc2 As Integer = f_int_documento(7, 8, 71, "OC", 2, l_int_idOT)
        ' The first order is listed twice, so it gets two lines. Each line is 1 unit at 11 and
        ' points at the first OT line as its parent item.
        For Each l_int_oc As Integer In {l_int_oc1, l_int_oc1, l_int_oc2}
            f_int_item(l_int_oc, l_intV_cat(0), 1, 11, 0, l_int_item1)
        Next

        ' The third flag selects the purchase-order recost.
        Assert.Equal("", Documento.f_str_recostear(l_int_idOT, False, False, True, False, c_int_usuario, c_str_eid))

        Dim l_obj_item As New doc_itemDocumento(l_int_item1, 1)
        ' 3 purchased units x 11 = 33 replaces 37.5. The executed quantity becomes the purchased
        ' total of 3.
        Assert.Equal(33.0, l_obj_item.a_dbl_costoEjecutado)
        Assert.Equal(3.0, l_obj_item.a_dbl_cantidadEjecutado)
        ' 33 + 40 = 73. The second line keeps its inventory cost because no order buys it.
        Assert.Equal(73.0, New doc_documento(l_int_idOT, 1).a_dbl_costo)
        ' The first flag selects a mode that only answers "noImplementado".
        Assert.Equal("noImplementado", Documento.f_str_recostear(l_int_idOT, True, False, False, False, c_int_usuario, c_str_eid))
    End Sub

    ''' <summary>Los valores ejecutados de cada línea se escalan al nuevo total del documento.</summary>
    <Fact>
    Public Sub DOC_22_ponderaLasLineasAlNuevoTotal()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_idOT As Integer = f_int_ot(l_str_marca)
        ' Two uncosted lines with catalog 0: 1 x 100 and 3 x 100. With 19% IVA their totals are
        ' 119 and 357.
        Dim l_int_item1 As Integer = f_int_item(l_int_idOT, 0, 1, 100)
        Dim l_int_item2 As Integer = f_int_item(l_int_idOT, 0, 3, 100)
        ' True makes the document total be rebuilt from its lines: 119 + 357 = 476.
        Assert.Equal("", Documento.f_str_totalizarDocumento(l_int_idOT, True, c_str_eid, c_int_usuario))
        Dim l_obj_doc As doc_documento = New doc_documento(l_int_idOT, c_int_usuario)
        ' The 6 is the decimal precision for comparing doubles, which absorbs rounding in the 19%
        ' products.
        Assert.Equal(476.0, l_obj_doc.a_dbl_totalPlaneado, 6)

        ' 952 is twice 476, so every executed value is scaled by 952 / 476 = 2.
        Assert.Equal("", Documento.f_str_ponderarItems(l_obj_doc, 952, c_int_usuario, c_str_eid, c_str_uid))

        Dim l_obj_item As New doc_itemDocumento(l_int_item2, 1)
        ' 357 x 2 = 714 total and 300 x 2 = 600 subtotal. The unit value is 600 / 3 units = 200.
        Assert.Equal(714.0, l_obj_item.a_dbl_totalEjecutado, 6)
        Assert.Equal(600.0, l_obj_item.a_dbl_subtotalEjecutado, 6)
        Assert.Equal(200.0, l_obj_item.a_dbl_valorUnitarioEjecutado, 6)
        ' 119 x 2 = 238, and the document total becomes the requested 952.
        Assert.Equal(238.0, New doc_itemDocumento(l_int_item1, 1).a_dbl_totalEjecutado, 6)
        Assert.Equal(952.0, New doc_documento(l_int_idOT, 1).a_dbl_total, 6)
    End Sub
#End Region

#Region "DOC-23 a DOC-25 gastos"
    ''' <summary>Las líneas de un gasto como las arma la página: idCatalogo, cantidad, valor, detalleGasto.</summary>
    Private Shared Function f_dtt_lineasGasto(ByVal ParamArray p_objV_lineas()() As Object) As DataTable
        ' Column order must match the row arrays, because rows are added positionally: catalog,
        ' quantity, value, detail.
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("idCatalogo", GetType(Integer))
        l_dtt.Columns.Add("cantidad", GetType(Double))
        l_dtt.Columns.Add("valor", GetType(Double))
        l_dtt.Columns.Add("detalleGasto", GetType(String))
        ' Each argument is one Object() row. No arguments give an empty table, which s_crearGasto
        ' turns down.
        For Each l_objV As Object() In p_objV_lineas
            l_dtt.Rows.Add(l_objV)
        Next
        Return l_dtt
    End Function

    ''' <summary>
    ''' Un gasto de dos líneas repartido sobre dos OT: el gasto queda NUE y registrado, cada línea
    ''' enlazada a las dos OT y cada OT con una línea por detalle bajo la categoría de gastos.
    ''' </summary>
    <Fact>
    Public Sub DOC_23_registraElGastoYLoRepartePorLasOTs()
        ' One two-line gasto is charged to two OTs.
        Dim l_str_marca As String = f_str_marca()
        Dim l_intV_ot() As Integer = {f_int_ot(l_str_marca), f_int_ot(l_str_marca & "b")}
        ' Prices 80 and 15 are the catalog prices. The OT lines take these, not the gasto's
        ' values.
        Dim l_intV_cat() As Integer = {f_int_catalogo("Hotel " & l_str_marca, 6, 0, 80), f_int_catalogo("Taxi " & l_str_marca, 6, 0, 15)}
        Dim l_dat_fecha As New Date(2026, 3, 10)
        ' 2 nights at 100 and 4 taxis at 12. The detail text becomes each OT line's text.
        Dim l_dtt_lineas As DataTable = f_dtt_lineasGasto({l_intV_cat(0), 2.0, 100.0, "Noche en Cali"}, {l_intV_cat(1), 4.0, 12.0, "Taxi aeropuerto"})

        ' The OTs are passed as one comma-separated string of ids, and the new gasto's id is
        ' returned.
        Dim l_int_idGasto As Integer = Gasto.s_crearGasto(l_dtt_lineas, "Viaje " & l_str_marca, l_dat_fecha, l_intV_ot(0) & "," & l_intV_ot(1), c_int_usuario, c_str_uid, c_str_eid)

        Dim l_obj_gasto As New gas_gasto(l_int_idGasto, c_int_usuario)
        ' NUE del tipo 0, gasto registrado (2) y numerado con su id; el siguiente número es mayor.
        Assert.Equal({1, 2, l_int_idGasto}, {l_obj_gasto.a_int_id_estadoTipoDocumento, l_obj_gasto.a_int_id_tipogasto, l_obj_gasto.a_int_numero})
        ' After this gasto, the next gasto number must be above its id.
        Assert.True(Gasto.f_int_siguenteGasto(c_str_eid) > l_int_idGasto)
        ' The link table holds one row per line and OT, so 2 lines x 2 OTs = 4 rows.
        Dim l_dtt_enlaces As DataTable = f_dtt("select e.`id_documento.ot` as ot, e.id_itemDocumento, d.id_catalogo from `gas_documento.ot_detalleGasto` e join gas_detalleGasto d on d.id = e.id_detalleGasto where d.id_gasto=" & l_int_idGasto)
        Assert.Equal(4, l_dtt_enlaces.Rows.Count)
        For Each l_int_ot As Integer In l_intV_ot
            ' Only active lines are counted. Each OT should hold its category and one line per
            ' detail.
            Dim l_dtt_items As DataTable = f_dtt("select id, id_catalogo, itemDocumento, id_itemDocumento_superior, cantidadPlaneado, valorUnitarioPlaneado from doc_itemDocumento where active=1 and id_documento=" & l_int_ot & " order by id")
            Assert.Equal(3, l_dtt_items.Rows.Count)
            ' The category row has catalog 0 and the fixed text "Relación de gastos".
            Dim l_dtr_categoria As DataRow = l_dtt_items.Select("id_catalogo=0")(0)
            Assert.Equal("Relación de gastos", l_dtr_categoria("itemDocumento"))
            Dim l_dtr_hotel As DataRow = l_dtt_items.Select("id_catalogo=" & l_intV_cat(0))(0)
            ' Each OT shows the full quantity 2 with the catalog price 80, not the gasto value
            ' 100. Values are compared as text.
            Assert.Equal({"Noche en Cali", "2", "80"}, {l_dtr_hotel("itemDocumento").ToString, l_dtr_hotel("cantidadPlaneado").ToString, l_dtr_hotel("valorUnitarioPlaneado").ToString})
            Assert.Equal(l_dtr_categoria("id"), l_dtr_hotel("id_itemDocumento_superior"))
            Assert.Equal(l_dtr_categoria("id"), l_dtt_items.Select("id_catalogo=" & l_intV_cat(1))(0)("id_itemDocumento_superior"))
            ' Every link row points at the OT line with the same catalog in that OT.
            For Each l_dtr_enlace As DataRow In l_dtt_enlaces.Select("ot=" & l_int_ot)
                Assert.Equal(l_dtt_items.Select("id_catalogo=" & l_dtr_enlace("id_catalogo"))(0)("id"), l_dtr_enlace("id_itemDocumento"))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Una línea más entra bajo la categoría que ya tiene la OT, una repetida (mismo gasto, fecha y
    ''' catálogo) no se crea, y al cambiar el catálogo de la línea su ítem en la OT lo sigue. Sin
    ''' líneas no se crea el gasto.
    ''' </summary>
    <Fact>
    Public Sub DOC_23_agregaLineasYReacomodaLaOTCuandoCambiaLaLinea()
        ' Adding, de-duplicating and re-pointing gasto lines, all on a single OT.
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_ot As Integer = f_int_ot(l_str_marca)
        Dim l_intV_cat() As Integer = {f_int_catalogo("Peaje " & l_str_marca, 6, 0, 10), f_int_catalogo("Comida " & l_str_marca, 6, 0, 20), f_int_catalogo("Cena " & l_str_marca, 6, 0, 30)}
        Dim l_dat_fecha As New Date(2026, 3, 11)
        ' A one-line gasto (peaje) that creates the category and one line in the OT.
        Dim l_int_idGasto As Integer = Gasto.s_crearGasto(f_dtt_lineasGasto({l_intV_cat(0), 1.0, 9.0, "Peaje"}), "Ruta " & l_str_marca, l_dat_fecha, l_int_ot.ToString, c_int_usuario, c_str_uid, c_str_eid)
        ' An empty line table makes s_crearGasto return 0, and no gasto is created.
        Assert.Equal(0, Gasto.s_crearGasto(f_dtt_lineasGasto(), "Vacío", l_dat_fecha, l_int_ot.ToString, c_int_usuario, c_str_uid, c_str_eid))

        ' The same detail is added twice with the same gasto, date and catalog. The second call is
        ' ignored.
        For l_int_vez As Integer = 1 To 2
            Gasto.s_crearDetalleGasto(l_int_idGasto, 3, 18, l_intV_cat(1), l_dat_fecha, l_int_ot.ToString, "Almuerzo", c_int_usuario, c_str_uid, c_str_eid)
        Next

        Dim l_dtt_lineas As DataTable = f_dtt("select id from gas_detalleGasto where id_gasto=" & l_int_idGasto & " order by id")
        ' Two lines remain: the peaje and one almuerzo.
        Assert.Equal(2, l_dtt_lineas.Rows.Count)
        Dim l_dtt_items As DataTable = f_dtt("select id, id_catalogo, id_itemDocumento_superior from doc_itemDocumento where active=1 and id_documento=" & l_int_ot & " order by id")
        ' Category, peaje and almuerzo. The new line reuses the existing category instead of
        ' adding a second one.
        Assert.Equal(3, l_dtt_items.Rows.Count)
        Assert.Equal(l_dtt_items.Select("id_catalogo=0")(0)("id"), l_dtt_items.Select("id_catalogo=" & l_intV_cat(1))(0)("id_itemDocumento_superior"))

        ' The second line by id is the almuerzo added above.
        Dim l_int_idLinea As Integer = CInt(l_dtt_lineas.Rows(1)("id"))
        Dim l_obj_linea As New gas_detalleGasto(l_int_idLinea, c_int_usuario)
        ' The line's catalog and text change only in gas_detalleGasto. The OT line is updated by
        ' the adjust call below.
        l_obj_linea.a_int_id_catalogo = l_intV_cat(2)
        l_obj_linea.a_str_detalleGasto = "Cena de trabajo"
        Assert.Equal("", l_obj_linea.f_strActualizar())

        ' Passing the line id and gasto id re-synchronises the OT line tied to that detail. The
        ' first argument is 0.
        Assert.Equal("", New Gasto().f_str_ajustarGastosOtsReporte(0, l_int_idLinea, l_int_idGasto, c_int_usuario, c_str_eid, c_str_uid))

        ' The OT line is found through the link row of the changed detail, then checked for the
        ' new catalog and text.
        Dim l_obj_item As New doc_itemDocumento(CInt(f_dtt("select id_itemDocumento from `gas_documento.ot_detalleGasto` where id_detalleGasto=" & l_int_idLinea).Rows(0)(0)), c_int_usuario)
        Assert.Equal(l_intV_cat(2), l_obj_item.a_int_id_catalogo)
        Assert.Equal("Cena de trabajo", l_obj_item.a_str_itemDocumento)
    End Sub

    ''' <summary>Un gasto en el estado dado, del tipo dado, con sus líneas enlazadas a las OT (sin ítem todavía).</summary>
    Private Shared Function f_obj_gasto(ByVal p_int_tipo As Integer, ByVal p_int_estado As Integer, ByVal ParamArray p_objV_lineas()() As Object) As gas_gasto
        ' The gasto is inserted first and then numbered with its own id, because the id only
        ' exists after the insert.
        Dim l_obj_gasto As New gas_gasto(c_int_usuario)
        l_obj_gasto.a_int_id_tipogasto = p_int_tipo
        l_obj_gasto.a_int_id_estadoTipoDocumento = p_int_estado
        l_obj_gasto.a_str_gasto = "Gasto"
        l_obj_gasto.a_dat_fecha_ff = Today
        Assert.Equal("", l_obj_gasto.f_strInsertar(c_str_uid, c_str_eid))
        l_obj_gasto.a_int_numero = l_obj_gasto.a_int_id
        Assert.Equal("", l_obj_gasto.f_strActualizar())
        ' Cada línea: catálogo, cantidad, valor, detalle y las OT que la llevan.
        For Each l_objV As Object() In p_objV_lineas
            Dim l_obj_linea As New gas_detalleGasto(c_int_usuario)
            l_obj_linea.a_int_id_gasto = l_obj_gasto.a_int_id
            l_obj_linea.a_int_id_catalogo = CInt(l_objV(0))
            l_obj_linea.a_dbl_cantidad = CDbl(l_objV(1))
            l_obj_linea.a_dbl_valor = CDbl(l_objV(2))
            l_obj_linea.a_str_detalleGasto = l_objV(3).ToString
            l_obj_linea.a_dat_fecha_ff = Today
            Assert.Equal("", l_obj_linea.f_strInsertar(c_str_uid, c_str_eid))
            ' Links each line to its OTs through gas_documento_ot_detalleGasto. No OT line exists
            ' yet, so item id 0 is stored, and approval must replace it.
            Assert.Equal("", New gas_documento_ot_detalleGasto(c_int_usuario).f_str_actualizarXdetalleGasto(CType(l_objV(4), Integer()), l_obj_linea.a_int_id, c_str_eid, c_str_uid))
        Next
        Return l_obj_gasto
    End Function

    ''' <summary>
    ''' El adelanto aprobado (APR, con aprobador) planea en cada OT las líneas bajo la categoría del
    ''' tipo de gasto, repartidas entre sus OT; la línea que ya estaba suma su parte.
    ''' </summary>
    <Fact>
    Public Sub DOC_24_apruebaElAdelantoYPlaneaLasLineasEnLasOTs()
        ' An advance gasto is approved and its lines are planned in the OTs.
        Dim l_str_marca As String = f_str_marca()
        ' La categoría de gastos la marca un subtipo de catálogo del tipo 6.
        Dim l_int_sub As Integer = f_int_subtipoCatalogo(6)
        ' Two OTs. The hotel line goes to both, the taxi line only to the first.
        Dim l_intV_ot() As Integer = {f_int_ot(l_str_marca), f_int_ot(l_str_marca & "b")}
        ' Both catalogs are tipo 9 in the gastos subtype created above.
        Dim l_int_hotel As Integer = f_int_catalogo("Hotel " & l_str_marca, 9, l_int_sub, 80)
        Dim l_int_taxi As Integer = f_int_catalogo("Taxi " & l_str_marca, 9, l_int_sub, 15)
        ' The first OT already has 1 taxi at 15 outside any category. Approval must add to this
        ' line.
        Dim l_int_taxiOT As Integer = f_int_item(l_intV_ot(0), l_int_taxi, 1, 15)
        ' A gasto type whose name becomes the text of the category line in each OT.
        Dim l_int_tipo As Integer = f_int_id("insert into gas_tipoGasto (eid, tipoGasto, tipoGasto_codigo) values ('01', 'Adelanto " & l_str_marca & "', 'ADG')")
        ' The approver is a separate user, so the stored approver can be told apart from the
        ' acting user.
        Dim l_int_aprobador As Integer = f_int_usuario("a" & l_str_marca)
        ' The gasto starts in state 1. Hotel: 4 at 100 over both OTs. Taxi: 2 at 12 in the first
        ' OT.
        Dim l_obj_gasto As gas_gasto = f_obj_gasto(l_int_tipo, 1, New Object() {l_int_hotel, 4, 100, "Hotel", l_intV_ot}, New Object() {l_int_taxi, 2, 12, "Taxi", New Integer() {l_intV_ot(0)}})

        ' The approver is passed separately from the acting user.
        Assert.Equal("", Gasto.f_str_aprobarAdelantoDeFondos(l_obj_gasto, c_str_uid, c_str_eid, l_int_aprobador))

        l_obj_gasto = New gas_gasto(l_obj_gasto.a_int_id, 1)
        ' Approval moves the gasto to state 2 and records who approved it.
        Assert.Equal(2, l_obj_gasto.a_int_id_estadoTipoDocumento)
        Assert.Equal(l_int_aprobador, l_obj_gasto.a_int_id_usuario_aprobo)
        ' No link keeps item 0, so every line and OT pair received an OT line.
        Assert.Equal(0, CInt(f_dtt("select count(*) from `gas_documento.ot_detalleGasto` e join gas_detalleGasto d on d.id=e.id_detalleGasto where e.id_itemDocumento=0 and d.id_gasto=" & l_obj_gasto.a_int_id).Rows(0)(0)))
        For Each l_int_ot As Integer In l_intV_ot
            Dim l_dtt As DataTable = f_dtt("select id, id_catalogo, itemDocumento, id_itemDocumento_superior, cantidadPlaneado, valorUnitarioPlaneado, totalPlaneado from doc_itemDocumento where id_documento=" & l_int_ot & " order by id")
            Dim l_dtr_categoria As DataRow = l_dtt.Select("id_catalogo=0")(0)
            Assert.Equal("Adelanto " & l_str_marca, l_dtr_categoria("itemDocumento"))
            Dim l_dtr_hotel As DataRow = l_dtt.Select("id_catalogo=" & l_int_hotel)(0)
            ' 4 nights over 2 OTs gives 2 each. The unit value is the catalog's 80, not the
            ' gasto's 100.
            Assert.Equal(2.0, CDbl(l_dtr_hotel("cantidadPlaneado")))
            Assert.Equal(80.0, CDbl(l_dtr_hotel("valorUnitarioPlaneado")))
            Assert.Equal(l_dtr_categoria("id"), l_dtr_hotel("id_itemDocumento_superior"))
        Next
        Dim l_obj_taxi As New doc_itemDocumento(l_int_taxiOT, 1)
        ' The existing taxi line grows from 1 to 1 + 2 = 3 and moves under the category.
        Assert.Equal(3.0, l_obj_taxi.a_dbl_cantidadPlaneado)
        Assert.Equal(CInt(f_dtt("select id from doc_itemDocumento where id_catalogo=0 and id_documento=" & l_intV_ot(0)).Rows(0)(0)), l_obj_taxi.a_int_id_itemDocumento_superior)
        ' La categoría suma sus líneas (3 x 15 + 2 x 80) y la OT la totaliza; la otra OT solo tiene el hotel.
        Assert.Equal(205.0, New doc_documento(l_intV_ot(0), 1).a_dbl_totalPlaneado)
        Assert.Equal(205.0, New doc_itemDocumento(l_obj_taxi.a_int_id_itemDocumento_superior, 1).a_dbl_totalPlaneado)
        ' The second OT has only 2 hotel nights at 80 = 160.
        Assert.Equal(160.0, New doc_documento(l_intV_ot(1), 1).a_dbl_totalPlaneado)
    End Sub

    ''' <summary>
    ''' Legalizar directo (costeoGastos 1): cada OT ejecuta su parte de cada línea del gasto, con
    ''' el costo del gasto, y el gasto queda CER con quien legaliza como aprobador. Un gasto sin
    ''' líneas no se legaliza.
    ''' </summary>
    <Fact>
    Public Sub DOC_25_legalizaElGastoEnSusOTs()
        Dim l_str_marca As String = f_str_marca()
        ' costeoGastos 1 selects direct legalization. It is set before the gasto is created.
        Datos.s_config("ots", "costeoGastos", "1")
        Dim l_intV_ot() As Integer = {f_int_ot(l_str_marca), f_int_ot(l_str_marca & "b")}
        Dim l_int_hotel As Integer = f_int_catalogo("Hotel " & l_str_marca, 9, 0, 80)
        Dim l_int_taxi As Integer = f_int_catalogo("Taxi " & l_str_marca, 9, 0, 15)
        ' Hotel 4 at 100 and taxi 2 at 12, both over the two OTs.
        Dim l_int_idGasto As Integer = Gasto.s_crearGasto(f_dtt_lineasGasto({l_int_hotel, 4.0, 100.0, "Hotel"}, {l_int_taxi, 2.0, 12.0, "Taxi"}), "Viaje", Today, l_intV_ot(0) & "," & l_intV_ot(1), c_int_usuario, c_str_uid, c_str_eid)
        ' The legalizing user is distinct, so it can be recognised as the recorded approver.
        Dim l_int_usuario As Integer = f_int_usuario("l" & l_str_marca)
        Assert.True(Gasto.f_bol_tieneDetalleGasto(l_int_idGasto))
        ' Before legalizing, the gasto is not in the legalized state.
        Assert.False(Gasto.f_bol_gastoEstadoLegalizado(l_int_idGasto, c_int_usuario, c_str_eid))

        ' The same user acts and approves.
        Assert.Equal("", Gasto.f_str_legalizarGasto(New gas_gasto(l_int_idGasto, l_int_usuario), c_str_uid, c_str_eid, l_int_usuario))

        Assert.True(Gasto.f_bol_gastoEstadoLegalizado(l_int_idGasto, c_int_usuario, c_str_eid))
        ' The legalizer is stored as approver.
        Assert.Equal(l_int_usuario, New gas_gasto(l_int_idGasto, 1).a_int_id_usuario_aprobo)
        For Each l_int_ot As Integer In l_intV_ot
            ' Catalog > 0 skips the category line. Only active lines are read.
            Dim l_dtt As DataTable = f_dtt("select id_catalogo, cantidadEjecutado, valorUnitarioEjecutado, costoEjecutado from doc_itemDocumento where active=1 and id_catalogo>0 and id_documento=" & l_int_ot)
            Dim l_dtr_hotel As DataRow = l_dtt.Select("id_catalogo=" & l_int_hotel)(0)
            ' 4 noches entre 2 OT a 100: 2 noches y 200 de costo en cada una.
            Assert.Equal({2.0, 80.0, 200.0}, {CDbl(l_dtr_hotel("cantidadEjecutado")), CDbl(l_dtr_hotel("valorUnitarioEjecutado")), CDbl(l_dtr_hotel("costoEjecutado"))})
            ' Taxi: 2 x 12 = 24 over 2 OTs gives a cost of 12 in each.
            Assert.Equal(12.0, CDbl(l_dtt.Select("id_catalogo=" & l_int_taxi)(0)("costoEjecutado")))
        Next
        ' DOC-22: recostear desde los gastos rehace el costo de las líneas del gasto.
        f_dtt("update doc_itemDocumento set costoEjecutado=999 where id_catalogo=" & l_int_hotel)
        ' The fourth flag recosts from gastos. It restores the hotel cost of 200 in the first OT
        ' after the 999 overwrite.
        Assert.Equal("", Documento.f_str_recostear(l_intV_ot(0), False, False, False, True, l_int_usuario, c_str_eid))
        Assert.Equal(200.0, CDbl(f_dtt("select costoEjecutado from doc_itemDocumento where id_catalogo=" & l_int_hotel & " and id_documento=" & l_intV_ot(0)).Rows(0)(0)))

        ' A gasto of type 2 in state 1 with no lines.
        Dim l_int_vacio As Integer = f_obj_gasto(2, 1).a_int_id
        Assert.False(Gasto.f_bol_tieneDetalleGasto(l_int_vacio))
        ' With no lines, legalizing returns "noDetalleGasto" and the state stays 1.
        Assert.Equal("noDetalleGasto", Gasto.f_str_legalizarGasto(New gas_gasto(l_int_vacio, 1), c_str_uid, c_str_eid, 1))
        Assert.Equal(1, New gas_gasto(l_int_vacio, 1).a_int_id_estadoTipoDocumento)
    End Sub

    ''' <summary>
    ''' Legalizar por prorrateo (costeoGastos 2): el costo de la línea se reparte según las horas
    ''' reportadas por cada OT; si sus OT no tienen horas no se legaliza y las OT reciben la nota.
    ''' </summary>
    <Fact>
    Public Sub DOC_25_legalizaPorHorasReportadas()
        Dim l_str_marca As String = f_str_marca()
        ' costeoGastos 2 splits each line's cost by hours reported per OT.
        Datos.s_config("ots", "costeoGastos", "2")
        Dim l_intV_ot() As Integer = {f_int_ot(l_str_marca), f_int_ot(l_str_marca & "b")}
        Dim l_int_hotel As Integer = f_int_catalogo("Hotel " & l_str_marca, 9, 0, 80)
        ' One hotel line of 4 at 50, so 200 to split.
        Dim l_int_idGasto As Integer = Gasto.s_crearGasto(f_dtt_lineasGasto({l_int_hotel, 4.0, 50.0, "Hotel"}), "Viaje", Today, l_intV_ot(0) & "," & l_intV_ot(1), c_int_usuario, c_str_uid, c_str_eid)
        Dim l_obj_gasto As New gas_gasto(l_int_idGasto, c_int_usuario)

        ' With no hours on any OT, legalizing refuses with this message.
        Assert.Equal("Las OT del gasto deben tener al menos una hora reportada en el calendario de actividades", Gasto.f_str_legalizarGasto(l_obj_gasto, c_str_uid, c_str_eid, c_int_usuario))

        Assert.Equal(1, New gas_gasto(l_int_idGasto, 1).a_int_id_estadoTipoDocumento)
        ' The refusal is also written to the OTs' history notes, starting with the gasto number.
        Assert.StartsWith("Legalizacion de gasto No " & l_int_idGasto & "  no se puede legalizar: ", f_dtt("select notas from doc_documento_estadoTipoDocumento where id_documento=" & l_intV_ot(1)).Rows(0)(0).ToString)

        ' Programación rows of type 6 with durations 6 and 18 hours, 24 in all.
        For Each l_par In {({l_intV_ot(0), 6}), ({l_intV_ot(1), 18})}
            f_dtt("insert into ort_programacion (eid, `id_documento.ot`, id_tipoProgramacion, duracion, desde_fh) values ('01', " & l_par(0) & ", 6, " & l_par(1) & ", now())")
        Next
        Dim l_int_usuario As Integer = f_int_usuario("l" & l_str_marca)
        ' With hours present, legalization succeeds for the new user.
        Assert.Equal("", Gasto.f_str_legalizarGasto(New gas_gasto(l_int_idGasto, l_int_usuario), c_str_uid, c_str_eid, l_int_usuario))

        ' The gasto ends in state 4 after legalizing by hours.
        Assert.Equal(4, New gas_gasto(l_int_idGasto, 1).a_int_id_estadoTipoDocumento)
        ' 50 x 4 = 200 repartido 6 h / 24 h y 18 h / 24 h; la cantidad ejecutada es la parte del gasto de cada OT.
        For Each l_par In {({l_intV_ot(0), 50.0}), ({l_intV_ot(1), 150.0})}
            ' Each OT's hotel line is read back to check cost and quantity.
            Dim l_obj_item As New doc_itemDocumento(CInt(f_dtt("select id from doc_itemDocumento where id_catalogo=" & l_int_hotel & " and id_documento=" & l_par(0)).Rows(0)(0)), 1)
            ' The cost follows the hours: 200 x 6/24 = 50 and 200 x 18/24 = 150.
            Assert.Equal(l_par(1), l_obj_item.a_dbl_costoEjecutado)
            ' The quantity is split evenly rather than by hours: 4 / 2 = 2.
            Assert.Equal(2.0, l_obj_item.a_dbl_cantidadEjecutado)
            ' The newest history note of each OT ends with "Exitosa".
            Assert.EndsWith("Exitosa", f_dtt("select notas from doc_documento_estadoTipoDocumento where id_documento=" & CInt(l_par(0)) & " order by id desc").Rows(0)(0).ToString)
        Next
    End Sub
#End Region

#Region "DOC-26 configuración de estados, flujos, motivos y consecutivos"
    ' Un tipo de documento propio, con id alto, para no tocar los estados de los tipos de referencia.
    Private Shared Function f_int_tipoDocumento(ByVal p_str_marca As String) As Integer
        ' Next id is above 1000. The id is read back by the type's name, which the marca makes
        ' unique.
        f_dtt("insert into doc_tipoDocumento (id, eid, tipoDocumento) select greatest(max(id), 1000) + 1, '01', 'Tipo " & p_str_marca & "' from doc_tipoDocumento")
        Return CInt(f_dtt("select id from doc_tipoDocumento where tipoDocumento='Tipo " & p_str_marca & "'").Rows(0)(0))
    End Function

    ''' <summary>
    ''' Name and code are both set to the code. With p_bol_insertar False the state stays unsaved,
    ''' so the ordering methods can place it before its insert.
    ''' </summary>
    Private Shared Function f_obj_estado(ByVal p_int_tipo As Integer, ByVal p_str_codigo As String, ByVal p_int_orden As Integer, Optional ByVal p_bol_insertar As Boolean = True) As doc_estadoTipoDocumento
        Dim l_obj As New doc_estadoTipoDocumento(c_int_usuario)
        l_obj.a_int_id_tipoDocumento = p_int_tipo
        l_obj.a_str_estadoTipoDocumento = p_str_codigo
        l_obj.a_str_estadoTipoDocumento_codigo = p_str_codigo
        l_obj.a_int_orden = p_int_orden
        If p_bol_insertar Then Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj
    End Function

    ''' <summary>
    ''' Un estado nuevo en el segundo lugar corre los siguientes; uno más allá del último va al
    ''' final; las reglas de flujo que salen de NUE se copian enteras para el estado nuevo.
    ''' </summary>
    <Fact>
    Public Sub DOC_26_ordenaElEstadoNuevoYLeCopiaLasReglasDeFlujo()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_tipo As Integer = f_int_tipoDocumento(l_str_marca)
        ' NUE, CUR and CER take orders 1, 2 and 3.
        Dim l_obj_nue As doc_estadoTipoDocumento = f_obj_estado(l_int_tipo, "NUE", 1)
        Dim l_obj_cur As doc_estadoTipoDocumento = f_obj_estado(l_int_tipo, "CUR", 2)
        Dim l_obj_cer As doc_estadoTipoDocumento = f_obj_estado(l_int_tipo, "CER", 3)
        ' REV asks for order 2 but is not inserted yet.
        Dim l_obj_rev As doc_estadoTipoDocumento = f_obj_estado(l_int_tipo, "REV", 2, False)

        ' Placing REV at 2 shifts the states at 2 and above up by one.
        Assert.Equal("", Documento.f_str_establecerOrdenIns(l_obj_rev, c_str_eid, c_int_usuario))

        ' CUR 2 to 3 and CER 3 to 4. NUE at 1 is untouched.
        Assert.Equal(3, New doc_estadoTipoDocumento(l_obj_cur.a_int_id, 1).a_int_orden)
        Assert.Equal(4, New doc_estadoTipoDocumento(l_obj_cer.a_int_id, 1).a_int_orden)
        Assert.Equal(1, New doc_estadoTipoDocumento(l_obj_nue.a_int_id, 1).a_int_orden)
        ' REV is inserted only after its place is set.
        Assert.Equal("", l_obj_rev.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_ultimo As doc_estadoTipoDocumento = f_obj_estado(l_int_tipo, "ANU", 9, False)
        ' ANU asks for 9 while the last order is 4, so it is placed at 5, right after the last.
        Assert.Equal("", Documento.f_str_establecerOrdenIns(l_obj_ultimo, c_str_eid, c_int_usuario))
        Assert.Equal(5, l_obj_ultimo.a_int_orden)
        ' Subir el estado de lugar no cambia los demás.
        l_obj_rev.a_int_orden = 1
        ' The second argument, 2, is REV's former order. Moving it from 2 to 1 leaves the others
        ' as they were.
        Assert.Equal("", Documento.f_str_establecerOrdenUpd(l_obj_rev, 2, c_str_eid, c_int_usuario))
        Assert.Equal(1, l_obj_rev.a_int_orden)
        Assert.Equal(3, New doc_estadoTipoDocumento(l_obj_cur.a_int_id, 1).a_int_orden)

        ' Two flow rules out of NUE, to destination subtypes 2 and 3. Both result in CUR and have
        ' replicarItems on.
        Dim l_int_sub As Integer = f_int_subtipo(l_int_tipo, "T" & l_str_marca)
        For Each l_int_destino As Integer In {2, 3}
            f_dtt("insert into doc_flujoDocumento (eid, flujoDocumento_codigo, id_subtipoDocumento_origen, id_estadoTipoDocumento_origen, id_subTipoDocumento_destino, id_estadoTipoDocumento_resultado, replicarItems) values ('01', 'F" & l_int_destino & "', " &
                  l_int_sub & ", " & l_obj_nue.a_int_id & ", " & l_int_destino & ", " & l_obj_cur.a_int_id & ", 1)")
        Next

        ' Copies every flow rule whose origin is the NUE state of this tipo to REV.
        Documento.s_copiarReglasDeFlujoDocumento(New doc_estadoTipoDocumento(l_obj_rev.a_int_id, 1), "NUE", c_int_usuario)

        Dim l_dtt As DataTable = f_dtt("select flujoDocumento_codigo, id_subtipoDocumento_origen, id_subTipoDocumento_destino, id_estadoTipoDocumento_resultado, replicarItems from doc_flujoDocumento where id_estadoTipoDocumento_origen=" & l_obj_rev.a_int_id & " order by id")
        ' Both rules are copied. The F3 copy comes second by id.
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal("F3", l_dtt.Rows(1)("flujoDocumento_codigo"))
        ' The copy keeps code, origin subtype, destination, result state and replicarItems.
        Assert.Equal({l_int_sub, 3, l_obj_cur.a_int_id, 1}, {CInt(l_dtt.Rows(1)("id_subtipoDocumento_origen")), CInt(l_dtt.Rows(1)("id_subTipoDocumento_destino")), CInt(l_dtt.Rows(1)("id_estadoTipoDocumento_resultado")), Convert.ToInt32(l_dtt.Rows(1)("replicarItems"))})
        ' The original rules from NUE remain; copying does not move them.
        Assert.Equal(2, CInt(f_dtt("select count(*) from doc_flujoDocumento where id_estadoTipoDocumento_origen=" & l_obj_nue.a_int_id).Rows(0)(0)))
    End Sub

    ''' <summary>Un motivo de cambio de estado se desactiva; el consecutivo no puede quedar por debajo de otro subtipo con el mismo prefijo.</summary>
    <Fact>
    Public Sub DOC_26_eliminaMotivosYValidaConsecutivos()
        Dim l_str_marca As String = f_str_marca()
        ' A reason for state changes, tied to state 21.
        Dim l_int_motivo As Integer = f_int_id("insert into doc_motivoestado (eid, motivoestado, id_estadoTipoDocumento) values ('01', 'Motivo " & l_str_marca & "', 21)")
        Assert.Equal("", Documento.f_str_eliminarMotivoCambioEstado(l_int_motivo, c_int_usuario))
        ' Deleting the reason only deactivates it; the row still loads.
        Assert.False(New doc_motivoestado(l_int_motivo, 1).a_bol_active)

        Dim l_str_prefijo As String = "C" & l_str_marca
        ' An existing OT subtype with this prefix and consecutive 50.
        Dim l_obj_existente As New doc_subtipoDocumento(f_int_subtipo(2, l_str_prefijo), c_int_usuario)
        l_obj_existente.a_int_consecutivo = 50
        Assert.Equal("", l_obj_existente.f_strActualizar())
        Dim l_obj As New doc_subtipoDocumento(c_int_usuario)
        l_obj.a_int_id_tipoDocumento = enu_tipoDocumento.ot
        l_obj.a_str_prefijo = l_str_prefijo
        l_obj.a_int_consecutivo = 40
        ' 40 is below the 50 already used by the same prefix, so it is invalid.
        Assert.False(Documento.f_bol_consecutivoValido(l_obj, c_str_eid))
        l_obj.a_int_consecutivo = 50
        ' Equal to the existing 50 is accepted.
        Assert.True(Documento.f_bol_consecutivoValido(l_obj, c_str_eid))
        l_obj.a_int_consecutivo = 40
        l_obj.a_int_id_tipoDocumento = enu_tipoDocumento.requisicion
        ' With another tipo, 40 is valid: only subtypes of the same tipo and prefix are compared.
        Assert.True(Documento.f_bol_consecutivoValido(l_obj, c_str_eid))
    End Sub
#End Region

#Region "DOC-27 qué se puede hacer con un documento"
    ''' <summary>
    ''' A state change allowed within a subtype. Inactive rows are stored with active 0.
    ''' </summary>
    Private Shared Sub s_transicion(ByVal p_int_subtipo As Integer, ByVal p_int_origen As Integer, ByVal p_int_destino As Integer, Optional ByVal p_bol_activa As Boolean = True)
        f_dtt("insert into doc_estadoTipoDocumento_subtipoDocumento (eid, active, id_subtipoDocumento, id_estadoTipoDocumento, id_estadoTipoDocumento_destino) values ('01', " & If(p_bol_activa, 1, 0) & ", " & p_int_subtipo & ", " & p_int_origen & ", " & p_int_destino & ")")
    End Sub

    ''' <summary>
    ''' Creates a profile and lists the states it may use.
    ''' </summary>
    Private Shared Function f_int_perfil(ByVal p_str_nombre As String, ParamArray p_intV_estados() As Integer) As Integer
        Dim l_int_perfil As Integer = f_int_id("insert into seg_perfil (eid, perfil) values ('01', '" & p_str_nombre & "')")
        For Each l_int_estado As Integer In p_intV_estados
            f_dtt("insert into doc_estadoTipoDocumento_perfil (eid, id_perfil, id_estadoTipoDocumento) values ('01', " & l_int_perfil & ", " & l_int_estado & ")")
        Next
        Return l_int_perfil
    End Function

    ''' <summary>
    ''' Los estados siguientes de una OT según las transiciones activas de su subtipo (y los que
    ''' el perfil tiene), y si puede cerrarse por transición, por flujo y por perfil.
    ''' </summary>
    <Fact>
    Public Sub DOC_27_estadosSiguientesYSiPuedeCerrarse()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_sub As Integer = f_int_subtipo(2, "E" & l_str_marca)
        ' Transitions from 21 to 25, 23 and 24 are inserted out of order.
        For Each l_int_destino As Integer In {25, 23, 24}
            s_transicion(l_int_sub, 21, l_int_destino)
        Next
        ' 21 to 22 exists but is inactive.
        s_transicion(l_int_sub, 21, 22, False)
        ' A flow with destination subtype 0 from 21 resulting in 24. f_bln_puedeCerrar needs it.
        s_flujo(l_int_sub, 21, 0, 24)
        ' One profile holds 24 and 23, the other only 23.
        Dim l_int_conCierre As Integer = f_int_perfil("P" & l_str_marca, 24, 23)
        Dim l_int_sinCierre As Integer = f_int_perfil("Q" & l_str_marca, 23)
        Dim l_int_doc As Integer = f_int_documento(2, l_int_sub, 21, "OT", 1)

        Dim l_dtt As DataTable = Documento.f_dtt_estadosDocumentoActual(l_int_doc, c_int_usuario, c_str_eid)
        ' Only active transitions are listed, and 22 is left out. The order CUR, CER, CAN comes
        ' from the method, not from insertion.
        Assert.Equal({"CUR", "CER", "CAN"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("codigo").ToString).ToArray())
        ' With a profile, only the states it holds remain: 23 and 24.
        Assert.Equal({23, 24}, Documento.f_dtt_estadosDocumentoActual(l_int_doc, c_int_usuario, c_str_eid, l_int_conCierre).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())
        ' State 24 can be reached from 21.
        Assert.Contains(21, Documento.f_dtt_estadosDisponiblesParaCerrar(24, c_int_usuario, c_str_eid).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))))

        ' Closing from 21 is allowed by transition and flow. A profile without 24 blocks it.
        Assert.True(Documento.f_bln_puedeCerrar(l_int_sub, 21, 0, c_str_eid))
        Assert.True(Documento.f_bln_puedeCerrar(l_int_sub, 21, 0, c_str_eid, l_int_conCierre))
        Assert.False(Documento.f_bln_puedeCerrar(l_int_sub, 21, 0, c_str_eid, l_int_sinCierre))
        ' No transitions leave 23, so closing is refused.
        Assert.False(Documento.f_bln_puedeCerrar(l_int_sub, 23, 0, c_str_eid))
        Dim l_obj_doc As New doc_documento(l_int_doc, 1)
        Assert.True(Documento.f_bln_puedeCerrarXreglasEstado(l_obj_doc, l_int_conCierre, c_str_eid))
        ' Profile 1 passes as the profile holding 24 does.
        Assert.True(Documento.f_bln_puedeCerrarXreglasEstado(l_obj_doc, 1, c_str_eid))
        Assert.False(Documento.f_bln_puedeCerrarXreglasEstado(l_obj_doc, l_int_sinCierre, c_str_eid))
        Assert.False(Documento.f_bln_puedeCerrarXreglasEstado(New doc_documento(f_int_documento(2, l_int_sub, 23, "OT", 2), 1), 1, c_str_eid))
        ' La transición inactiva también cuenta como válida.
        Assert.True(Documento.f_bln_estadoValido(l_int_sub, 21, 22, c_str_eid))
        ' The transition is stored only from 21 to 22, so the reverse is invalid.
        Assert.False(Documento.f_bln_estadoValido(l_int_sub, 22, 21, c_str_eid))
    End Sub

    ''' <summary>
    ''' Qué documentos se pueden crear desde una OT según los flujos, qué subtipos nacen sin estado
    ''' previo, y si se puede editar, cancelar (ella o la solicitud padre) o borrar.
    ''' </summary>
    <Fact>
    Public Sub DOC_27_crearEditarCancelarYBorrar()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_sub As Integer = f_int_subtipo(2, "E" & l_str_marca)
        ' Three subtypes of tipo 3, each with a different creation rule.
        Dim l_intV_rq() As Integer = {f_int_subtipo(3, "R" & l_str_marca), f_int_subtipo(3, "S" & l_str_marca), f_int_subtipo(3, "T" & l_str_marca)}
        ' From 21 the OT subtype can create R.
        s_flujo(l_int_sub, 21, l_intV_rq(0), 21)
        ' A rule with origin state 0 to S.
        s_flujo(l_int_sub, 0, l_intV_rq(1), 21)
        ' A flow from subtype 0 to T with no states, identified by the code N plus the marca.
        f_dtt("insert into doc_flujoDocumento (eid, flujoDocumento_codigo, id_subtipoDocumento_origen, id_subTipoDocumento_destino) values ('01', 'N" & l_str_marca & "', 0, " & l_intV_rq(2) & ")")
        ' T has a transition, so it counts as a valid subtype.
        s_transicion(l_intV_rq(2), 31, 32)
        ' A request in 11 is the OT's parent.
        Dim l_obj_sol As New doc_documento_solicitud(c_int_usuario)
        l_obj_sol.a_int_id_tipodocumento = enu_tipoDocumento.solicitud
        l_obj_sol.a_int_id_subtipoDocumento = enu_subTipoDocumento.solicitudServicio
        l_obj_sol.a_int_id_estadoTipoDocumento = 11
        Assert.Equal("", l_obj_sol.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_obj_doc As New doc_documento(f_int_documento(2, l_int_sub, 21, "OT", 1, l_obj_sol.a_int_id), 1)

        ' Both the rule from 21 and the rule with origin state 0 count, so 2 rows.
        Assert.Equal(2, Documento.f_dtt_estadosDestinoEnFlujoDocumento(l_int_sub, 21, 3, c_str_eid).Rows.Count)
        ' Requisicion can be created; alquiler has no rule.
        Assert.True(Documento.f_bln_puedeCrear(l_obj_doc, enu_tipoDocumento.requisicion, c_str_eid))
        Assert.False(Documento.f_bln_puedeCrear(l_obj_doc, enu_tipoDocumento.alquiler, c_str_eid))
        ' The second argument is a comma-separated list. It succeeds if any entry is an allowed
        ' subtype.
        Assert.True(New Documento().f_bol_puedeCreardocumento(l_int_sub, "x, " & l_intV_rq(0), 21))
        Assert.False(New Documento().f_bol_puedeCreardocumento(l_int_sub, "x", 21))
        ' The list starts with "-1", then subtypes that have transitions. R is excluded because it
        ' has none.
        Dim l_strV_validos() As String = Documento.f_str_subtiposValidos(3).Split(","c)
        Assert.Equal("-1", l_strV_validos(0))
        Assert.Contains(l_intV_rq(2).ToString, l_strV_validos)
        Assert.DoesNotContain(l_intV_rq(0).ToString, l_strV_validos)
        ' Matched by the flow code N plus the marca.
        Assert.True(Documento.f_bol_CreaDocumentoSinEstadoInicial("N" & l_str_marca))
        Assert.False(Documento.f_bol_CreaDocumentoSinEstadoInicial("x" & l_str_marca))
        ' A document of the OT subtype exists; none of R does.
        Assert.True(Documento.f_bln_existeDocumentoXsubtipoDoc(l_int_sub, c_str_eid))
        Assert.False(Documento.f_bln_existeDocumentoXsubtipoDoc(l_intV_rq(0), c_str_eid))

        Assert.True(Documento.f_bln_puedeEditar(l_obj_doc))
        ' Editable in 21, not in 24.
        Assert.False(Documento.f_bln_puedeEditar(f_int_documento(2, l_int_sub, 24, "OT", 2)))

        ' Cancelar: todas las hijas (y sus hijas) canceladas.
        Dim l_int_hija As Integer = f_int_documento(3, l_intV_rq(0), 35, "RQ", 1, l_obj_doc.a_int_id)
        ' A child and a grandchild, both in 35, leave the OT cancelable.
        f_int_documento(3, l_intV_rq(0), 35, "RQ", 2, l_int_hija)
        Assert.True(Documento.f_bln_puedeCancelar(l_obj_doc))
        ' A grandchild in 31 blocks cancelling.
        Dim l_int_nieta As Integer = f_int_documento(3, l_intV_rq(0), 31, "RQ", 3, l_int_hija)
        Assert.False(Documento.f_bln_puedeCancelar(l_obj_doc))
        ' La solicitud padre se puede cancelar si sus demás hijas están canceladas.
        Assert.True(Documento.f_bol_puedeCancelarPadre(l_obj_doc.a_int_id))
        ' Another OT in 21 under the request blocks cancelling the parent.
        f_int_documento(2, l_int_sub, 21, "OT", 3, l_obj_sol.a_int_id)
        Assert.False(Documento.f_bol_puedeCancelarPadre(l_obj_doc.a_int_id))
        ' Also false for the grandchild.
        Assert.False(Documento.f_bol_puedeCancelarPadre(l_int_nieta))

        ' Borrar: un movimiento incluido en una liquidación de alquiler no se borra.
        Assert.Equal("", New Documento().f_str_validarDocumento(l_obj_doc))
        ' Linking the OT to a rental settlement line makes validation return this message.
        f_dtt("insert into alq_detalleLiquidacion (eid, id_documento_movimiento) values ('01', " & l_obj_doc.a_int_id & ")")
        Assert.Equal("val_El documento tiene movimientos incluidos en una liquidación de alquiler y no se puede eliminar", New Documento().f_str_validarDocumento(l_obj_doc))
    End Sub
#End Region

#Region "DOC-28 formulario del documento"
    ''' <summary>
    ''' Datos del padre, solicitante, estado inicial (sin estados lanza), estado por código,
    ''' columnas del tipo, subtipo por prefijo y si el subtipo lee de otros documentos.
    ''' </summary>
    <Fact>
    Public Sub DOC_28_datosDelPadreSolicitanteYEstadoInicial()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_ot As Integer = f_int_ot(l_str_marca)
        ' The parent data include the "documento" description.
        Assert.Equal("OT " & l_str_marca, Documento.f_dtt_datosDocPadre(l_int_ot, c_int_usuario, c_str_eid).Rows(0)("documento"))
        ' Tipo 8 with an extension row in `doc_documento.traslado` sharing its id.
        Dim l_int_traslado As Integer = f_int_documento(8, 11, 81, "TR", 1)
        f_dtt("insert into `doc_documento.traslado` (id, eid, id_bodega_origen) values (" & l_int_traslado & ", '01', 3)")
        Dim l_dtt As DataTable = Documento.f_dtt_datosDocPadre(l_int_traslado, c_int_usuario, c_str_eid)
        ' Bodega 3, with sucursal 0 and an empty name, compared as text.
        Assert.Equal({"3", "0", ""}, {l_dtt.Rows(0)("id_bodega_origen").ToString, l_dtt.Rows(0)("id_sucursal").ToString, l_dtt.Rows(0)("ter_sucursal_sucursal").ToString})
        ' Tipo 11 gives Nothing.
        Assert.Null(Documento.f_dtt_datosDocPadre(f_int_documento(11, 0, 1, "G", 1), c_int_usuario, c_str_eid))

        Dim l_obj_sub As New doc_subtipoDocumento(f_int_subtipo(3, "R" & l_str_marca), c_int_usuario)
        ' This subtype loads the requester.
        l_obj_sub.a_bol_cargarSolicitante = True
        Assert.Equal("", l_obj_sub.f_strActualizar())
        Dim l_int_usuario As Integer = f_int_usuario("u" & l_str_marca)
        ' Returns the user's name.
        l_dtt = Documento.f_str_cargarSolicitante(0, l_obj_sub.a_int_id, l_int_usuario, c_str_eid)
        Assert.Equal("u" & l_str_marca, l_dtt.Rows(0)("nombre"))
        ' User -5 yields an error row.
        Assert.Equal("#ERROR - Usuario No identificado", Documento.f_str_cargarSolicitante(0, l_obj_sub.a_int_id, -5, c_str_eid).Rows(0)("nombre"))
        ' Subtype 3 without the flag gives a table with no columns.
        Assert.Equal(0, Documento.f_str_cargarSolicitante(0, 3, l_int_usuario, c_str_eid).Columns.Count)

        s_transicion(l_obj_sub.a_int_id, 32, 33)
        s_transicion(l_obj_sub.a_int_id, 31, 32)
        ' 31 is returned although the 32 to 33 row was inserted first.
        Assert.Equal(31, Documento.f_int_estadoInicial(l_obj_sub.a_int_id, c_str_eid))
        Dim l_int_sinEstados As Integer = f_int_subtipo(3, "V" & l_str_marca)
        ' No transitions: an Exception with this message.
        Assert.Equal("ERROR: configurar estados de los subtipos de documentos", Assert.Throws(Of Exception)(Function() Documento.f_int_estadoInicial(l_int_sinEstados, c_str_eid)).Message)
        ' The code lookup returns 24 for CER.
        Assert.Equal(24, Documento.f_int_estadoDocumento("CER", enu_tipoDocumento.ot, c_str_eid))
        ' A quote in the code yields 0.
        Assert.Equal(0, Documento.f_int_estadoDocumento("X'Y", enu_tipoDocumento.ot, c_str_eid))

        ' La página ya cargó las columnas de las tablas cuando arma el formulario.
        Aplicacion.f_dtt_columnas("doc_documento.ot")
        ' Tipo 2 has sucursal and equipo; tipo 3 has no equipo.
        Assert.True(Documento.f_bol_tieneSucursal(2))
        Assert.True(Documento.f_bol_tieneEquipo(2))
        Assert.False(Documento.f_bol_tieneEquipo(3))
        ' Found by prefix within tipo 3.
        Assert.Equal(l_int_sinEstados, New Documento().f_int_obtener_subtipoXprefijo("V" & l_str_marca, 3))
        ' Listed among requisicion subtypes.
        Assert.Contains(l_int_sinEstados, New Documento().f_dtt_obtenerSubtipodocumento(enu_tipoDocumento.requisicion).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))))

        Dim l_int_rq As Integer = f_int_documento(3, l_obj_sub.a_int_id, 31, "RQ", 1)
        ' No doc_subtipolectura row: 0.
        Assert.Equal(0.0, Documento.f_dbl_DocHabilitados(l_int_rq, c_str_uid, c_str_eid, c_int_usuario))
        f_dtt("insert into doc_subtipolectura (eid, id_subtipoDocumento, id_subtipoDocumento_origen) values ('01', " & l_obj_sub.a_int_id & ", 8)")
        ' With a reading source: -1.
        Assert.Equal(-1.0, Documento.f_dbl_DocHabilitados(l_int_rq, c_str_uid, c_str_eid, c_int_usuario))
    End Sub

    ''' <summary>
    ''' La fecha límite suma las horas de respuesta de la prioridad dentro del horario de su
    ''' estrategia: 10 horas desde el lunes a las 10:00, de 8:00 a 17:00, vencen el martes a las 11:00.
    ''' </summary>
    <Fact>
    Public Sub DOC_28_fechaLimiteSegunLaEstrategiaDeLaPrioridad()
        Dim l_str_marca As String = f_str_marca()
        ' La fecha límite se calcula con el horario de programación que trae el schema.
        Dim l_obj_estrategia As New doc_estrategiaPrioridad(c_int_usuario)
        For Each l_str_dia As String In {"lunes", "martes", "miercoles", "jueves", "viernes", "sabado", "domingo", "festivo"}
            ' Properties named a_dat_<day>Ini_hh and Fin_hh are set by reflection to 8:00 and
            ' 17:00 for every day and holidays.
            l_obj_estrategia.GetType().GetProperty("a_dat_" & l_str_dia & "Ini_hh").SetValue(l_obj_estrategia, New Date(1900, 1, 1, 8, 0, 0))
            l_obj_estrategia.GetType().GetProperty("a_dat_" & l_str_dia & "Fin_hh").SetValue(l_obj_estrategia, New Date(1900, 1, 1, 17, 0, 0))
        Next
        Assert.Equal("", l_obj_estrategia.f_strInsertar(c_str_uid, c_str_eid))
        ' Priority with 10 hours to respond, tied to this strategy.
        Dim l_int_prioridad As Integer = f_int_id("insert into doc_prioridadDocumento (eid, prioridadDocumento, prioridadDocumento_codigo, tiempoRespuesta, id_estrategiaPrioridad) values ('01', 'P', 'P" & l_str_marca & "', 10, " & l_obj_estrategia.a_int_id & ")")
        Dim l_cul As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The calculation runs under es-CO and the culture is restored in Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        Try
            ' 7 hours from 10:00 to 17:00 on the first day, then 3 more from 8:00 on the next
            ' gives 11:00. An unsaved equipment is passed.
            Assert.Equal(New Date(2026, 3, 10, 11, 0, 0), Documento.f_dat_fechaLimite(l_int_prioridad, New Date(2026, 3, 9, 10, 0, 0), New equ_equipo(c_int_usuario)))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = l_cul
        End Try
    End Sub

    ''' <summary>
    ''' Atributos del subtipo bajo su sección con el último valor del documento; los obligatorios;
    ''' los campos que no están en la lista de la configuración se ocultan.
    ''' </summary>
    <Fact>
    Public Sub DOC_28_atributosDelSubtipoYCamposOcultos()
        Dim l_str_marca As String = f_str_marca()
        ' A section grouping both attributes.
        Dim l_int_seccion As Integer = f_int_id("insert into cat_seccionAtributo (eid, seccionAtributo, orden) values ('01', 'Sección " & l_str_marca & "', 1)")
        Dim l_int_sub As Integer = f_int_subtipo(2, "A" & l_str_marca)
        Dim l_intV_atributos(1) As Integer
        For l_int_i As Integer = 0 To 1
            ' esObligatorio equals i: attribute 1 is mandatory. Order 2 - i places attribute 1
            ' first.
            l_intV_atributos(l_int_i) = f_int_id("insert into cat_atributo (eid, atributo, id_tipoAtributo, id_seccionAtributo, esObligatorio) values ('01', 'Atributo " & l_int_i & "', 1, " & l_int_seccion & ", " & l_int_i & ")")
            f_dtt("insert into doc_subtipoDocumento_atributo (eid, id_subtipoDocumento, id_atributo, orden, subtipoDocumento_atributo) values ('01', " & l_int_sub & ", " & l_intV_atributos(l_int_i) & ", " & (2 - l_int_i) & ", 'def')")
        Next
        Dim l_int_doc As Integer = f_int_documento(2, l_int_sub, 21, "OT", 1)
        For Each l_par In {({"Azul", "1"}), ({"Rojo", "0"})}
            ' Azul dated a day back, Rojo now. The newest is shown.
            f_dtt("insert into doc_documentoAtributo (eid, id_documento, id_atributo, documentoAtributo, fechaModificacion) values ('01', " & l_int_doc & ", " & l_intV_atributos(0) & ", '" & l_par(0) & "', now() - interval " & l_par(1) & " day)")
        Next

        Dim l_dtt As DataTable = Documento.f_dtt_caracteristicas(l_int_doc, c_str_eid)

        ' The section heads the list, followed by the attributes by order.
        Assert.Equal({"Sección " & l_str_marca, "Atributo 1", "Atributo 0"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("cat_atributo_atributo").ToString).ToArray())
        Assert.Equal("Rojo", l_dtt.Rows(2)("valor"))
        ' Attribute 1 has no value, so "".
        Assert.Equal("", l_dtt.Rows(1)("valor"))
        ' By subtype: section plus two attributes.
        Assert.Equal(3, Documento.f_dtt_caracteristicasXSubtipo(l_int_sub, c_str_eid).Rows.Count)
        Datos.s_config("documentos", "crearDocAtributoObligatorio", "1")
        ' With the setting on, the subtype with a mandatory attribute answers True. Subtype 2 has
        ' none.
        Assert.True(Documento.f_bol_documentoConAtributosObligatorios(l_int_sub, c_str_eid))
        Assert.False(Documento.f_bol_documentoConAtributosObligatorios(2, c_str_eid))

        ' Se muestran todos los campos menos el número de la solicitud (2) y, en la OT, el estado (3).
        Datos.s_config("param", "camposSolicitud", "1,3,4,5,6,7,8,9,10,11,12")
        ' camposOT lacks 3, camposSolicitud lacks 2. The result is names joined with ", ".
        Datos.s_config("param", "camposOT", "1,2,4,5,6,7,8,9,10,11,12,13")
        Assert.Equal("doc_documento_solicitud_doc_estadoTipoDocumento_estadoTipoDocumento_codigo, doc_documento_solicitud_documento_codigo, ", Documento.f_str_camposOcultosSolicitud(c_str_eid))
        Assert.Equal("doc_documento_ot_doc_estadoTipoDocumento_estadoTipoDocumento_codigo, ", OT.f_str_camposOcultos(c_str_eid))
        Datos.s_config("param", "camposOT", "")
        ' An empty list hides nothing.
        Assert.Equal("", OT.f_str_camposOcultos(c_str_eid))
    End Sub
#End Region

#Region "DOC-29 paneles de la OT y del proyecto"
    ''' <summary>
    ''' Inserts a traceability row for an equipment and document, with type, hours and date. Tercero
    ''' and sucursal are optional.
    ''' </summary>
    Private Shared Function f_int_traza(ByVal p_int_idEquipo As Integer, ByVal p_int_idDoc As Integer, ByVal p_int_tipo As Integer, ByVal p_dbl_horometro As Double, ByVal p_dat_fecha As Date, Optional ByVal p_int_idTercero As Integer = 0, Optional ByVal p_int_idSucursal As Integer = 0) As Integer
        Dim l_obj As New equ_trazabilidad(c_int_usuario)
        l_obj.a_int_id_equipo = p_int_idEquipo
        l_obj.a_int_id_documento = p_int_idDoc
        l_obj.a_int_id_tipoTrazabilidad = p_int_tipo
        l_obj.a_dbl_horometro = p_dbl_horometro
        l_obj.a_dat_fecha_ff = p_dat_fecha
        l_obj.a_int_id_tercero = p_int_idTercero
        l_obj.a_int_id_sucursal = p_int_idSucursal
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Garantía, último horómetro, soportes (salidas a taller y su entrada), traslados con su
    ''' destino, duración de los temparios y OT y solicitudes en curso del equipo.
    ''' </summary>
    <Fact>
    Public Sub DOC_29_panelesDeLaOT()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_cliente As Integer = f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sede As Integer = f_int_sucursal(l_int_cliente, "Sede " & l_str_marca)
        Dim l_int_equipo As Integer = f_int_equipo(l_int_sede, l_str_marca)
        ' Service type with 30 days guarantee.
        Dim l_int_tipoServicio As Integer = f_int_id("insert into gen_tipoServicio (eid, tipoServicio, diasGarantia) values ('01', 'Correctivo', 30)")
        Dim l_obj_ot As New doc_documento_ot(f_int_ot(l_str_marca, 21, 0, l_int_equipo), c_int_usuario)
        l_obj_ot.a_int_id_tipoServicio = l_int_tipoServicio
        Assert.Equal("", l_obj_ot.f_strActualizar())

        ' The guarantee is today + 30 for an OT of this service.
        Assert.Equal(Today.AddDays(30), OT.f_dat_fechaGarantia(l_obj_ot).Date)
        ' Without a service type: MinValue.
        Assert.Equal(Date.MinValue, OT.f_dat_fechaGarantia(New doc_documento_ot(f_int_ot(l_str_marca & "b"), 1)))
        ' No horómetro trace: Nothing.
        Assert.Null(OT.f_obj_trazaHorometro(l_obj_ot))
        f_int_traza(l_int_equipo, l_obj_ot.a_int_id, 12, 100, Today)
        Dim l_int_ultima As Integer = f_int_traza(l_int_equipo, l_obj_ot.a_int_id, 12, 150, Today)
        ' Two type 12 traces on one day; the later id wins.
        Assert.Equal(l_int_ultima, OT.f_obj_trazaHorometro(l_obj_ot).a_int_id)

        ' Dos salidas a taller y una entrada de vuelta.
        For l_int_i As Integer = 1 To 2
            ' Two salidas of tipo 6 traced as type 11. One tipo 5 entrada follows.
            f_int_traza(l_int_equipo, f_int_documento(6, 15, 61, "ST", l_int_i, l_obj_ot.a_int_id), 11, 0, Today)
        Next
        f_int_documento(5, 14, 51, "ET", 7, l_obj_ot.a_int_id)
        Dim l_dtt As DataTable = OT.f_dtt_soportes(l_obj_ot)
        ' One row per salida.
        Assert.Equal({"ST-1", "ST-2"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("documentosalida").ToString).ToArray())
        Assert.Equal({"ET-7", ""}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("documentoentrada").ToString).ToArray())
        ' The second salida has no entrada, so "" and -1.
        Assert.Equal(-1, CInt(l_dtt.Rows(1)("id_documentoentrada")))

        ' Dos traslados del equipo en una salida de la OT: el destino de cada uno es el origen del siguiente.
        Dim l_obj_salida As New doc_documento_salida(c_int_usuario)
        ' A remision salida under the OT.
        l_obj_salida.a_int_id_tipodocumento = enu_tipoDocumento.salida
        l_obj_salida.a_int_id_subtipoDocumento = enu_subTipoDocumento.remision
        l_obj_salida.a_int_id_documento = l_obj_ot.a_int_id
        Assert.Equal("", l_obj_salida.f_strInsertar(c_str_uid, c_str_eid))
        Dim l_int_taller As Integer = f_int_tercero("Taller " & l_str_marca)
        ' Type 15 today to the workshop's bodega; type 14 yesterday to the client's sede.
        f_int_traza(l_int_equipo, l_obj_salida.a_int_id, 15, 0, Today, l_int_taller, f_int_sucursal(l_int_taller, "Bodega " & l_str_marca))
        f_int_traza(l_int_equipo, l_obj_salida.a_int_id, 14, 0, Today.AddDays(-1), l_int_cliente, l_int_sede)
        l_dtt = OT.f_dtt_trasladosOT(l_obj_ot)
        ' Two rows: client to workshop, then to client.
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal({"Cliente " & l_str_marca, "Taller " & l_str_marca, "Bodega " & l_str_marca}, {l_dtt.Rows(0)("terceroorigen").ToString, l_dtt.Rows(0)("tercerodestino").ToString, l_dtt.Rows(0)("sucursaldestino").ToString})
        Assert.Equal({"Cliente " & l_str_marca, "Sede " & l_str_marca}, {l_dtt.Rows(1)("tercerodestino").ToString, l_dtt.Rows(1)("sucursaldestino").ToString})

        For Each l_dbl_duracion As Double In {1.5, 2}
            ' Root 0 links two temparios, durations 1.5 and 2.
            Assert.Equal("", Documento.f_str_actualizarCatalogoTempario_Documento(l_obj_ot.a_int_id, f_int_tempario("T", 0, l_dbl_duracion), 0, c_str_uid, c_str_eid, c_int_usuario))
        Next
        ' 1.5 + 2 = 3.5.
        Assert.Equal(3.5, OT.f_dbl_duracionOT(l_obj_ot.a_int_id, c_str_eid))

        f_int_ot(l_str_marca & "c", 24, 0, l_int_equipo)
        f_int_ot(l_str_marca & "d", 25, 0, l_int_equipo)
        ' The OTs in 24 and 25 do not count; only the one in 21.
        Assert.Equal(1, Documento.f_str_numeroDocumentosOTCurso(l_int_equipo, c_str_eid))
        For Each l_int_estado As Integer In {11, 13, 14}
            Dim l_obj_sol As New doc_documento_solicitud(c_int_usuario)
            l_obj_sol.a_int_id_tipodocumento = enu_tipoDocumento.solicitud
            l_obj_sol.a_int_id_estadoTipoDocumento = l_int_estado
            l_obj_sol.a_int_id_equipo = l_int_equipo
            Assert.Equal("", l_obj_sol.f_strInsertar(c_str_uid, c_str_eid))
        Next
        ' Of requests in 11, 13 and 14, two count.
        Assert.Equal(2, Documento.f_str_numeroDocumentosSOLCurso(l_int_equipo, c_str_eid))
    End Sub

    ''' <summary>
    ''' Las tareas del proyecto, y lo que ya piden los documentos hermanos (sin los cancelados) de
    ''' lo que planeó el padre.
    ''' </summary>
    <Fact>
    Public Sub DOC_29_tareasDelProyectoYCantidadesSolicitadas()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_ot As Integer = f_int_ot(l_str_marca)
        For Each l_str_tarea As String In {"Diseño", "Montaje"}
            ' Two tasks at 50%.
            f_dtt("insert into doc_tarea (eid, id_documento, tarea, porcentajeAvance) values ('01', " & l_int_ot & ", '" & l_str_tarea & "', 50)")
        Next
        Dim l_dtt As DataTable = New Proyecto(l_int_ot).f_dtt_tareas()
        Assert.Equal({"Diseño", "Montaje"}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) r("tarea").ToString).ToArray())

        Dim l_int_cat As Integer = f_int_catalogo("Tubo " & l_str_marca, 2, 0, 10)
        ' Parent line: 10 units.
        Dim l_int_itemPadre As Integer = f_int_item(l_int_ot, l_int_cat, 10, 10)
        Dim l_intL_items As New List(Of Integer)
        For Each l_par In {({31, 2}), ({32, 3}), ({35, 4})}
            ' Three RQs in 31, 32 and 35, numbered by state, with 2, 3 and 4 units under the
            ' parent line.
            l_intL_items.Add(f_int_item(f_int_documento(3, 3, l_par(0), "RQ", l_par(0), l_int_ot), l_int_cat, l_par(1), 10, 0, l_int_itemPadre))
        Next
        Dim l_int_rq As Integer = New doc_itemDocumento(l_intL_items(0), 1).a_int_id_documento

        ' 2 + 3 = 5 of 10; the RQ in 35 is left out.
        Assert.Equal("5/10", Documento.f_str_calcularCantidadSolicitada(l_int_rq, l_intL_items(0), c_str_eid))
        Assert.Equal(5.0, Documento.f_dbl_cantidadSolicitadaItemsHermanos(l_int_rq, l_int_itemPadre, c_int_usuario, c_str_eid))
        ' The OT has no parent line, so "0/0".
        Assert.Equal("0/0", Documento.f_str_calcularCantidadSolicitada(l_int_ot, l_int_itemPadre, c_str_eid))
    End Sub
#End Region

#Region "DOC-30 y DOC-31 formato de impresión y búsqueda por número"
    ''' <summary>
    ''' El formato de impresión del subtipo de menor orden; un perfil que no es administrador solo
    ''' ve los formatos de sus funcionalidades; un documento inactivo no tiene formato.
    ''' </summary>
    <Fact>
    Public Sub DOC_30_buscaElFormatoDeImpresionDelSubtipo()
        Dim l_str_marca As String = f_str_marca()
        Dim l_int_sub As Integer = f_int_subtipo(2, "F" & l_str_marca)
        Dim l_intL_reportes As New List(Of Integer)
        ' Each row is (esformato, orden, funcionalidad). Two formats and one non-format.
        For Each l_objV As Object() In {New Object() {1, 2, 501}, New Object() {1, 1, 502}, New Object() {0, 0, 503}}
            Dim l_int_reporte As Integer = f_int_id("insert into rep_reporte (eid, reporte, esformato, orden, id_funcionalidad) values ('01', 'Formato', " & l_objV(0) & ", " & l_objV(1) & ", " & l_objV(2) & ")")
            ' The category equals this subtype's prefix, which ties the reports to it.
            f_dtt("insert into rep_reporte_categoria (eid, reporte_categoria, id_reporte) values ('01', 'F" & l_str_marca & "', " & l_int_reporte & ")")
            l_intL_reportes.Add(l_int_reporte)
        Next
        Dim l_int_perfil As Integer = f_int_id("insert into seg_perfil (eid, perfil) values ('01', 'P" & l_str_marca & "')")
        ' The profile holds only 501.
        f_dtt("insert into seg_perfil_funcionalidad (eid, id_perfil, id_funcionalidad) values ('01', " & l_int_perfil & ", 501)")
        Dim l_int_doc As Integer = f_int_documento(2, l_int_sub, 21, "OT", 1)

        ' Profile 1 sees the lowest order: 502's report.
        Assert.Equal(l_intL_reportes(1), Documento.f_int_obtener_idReporte(l_int_doc, f_int_usuario("a" & l_str_marca, 1), c_str_eid))
        ' Limited to 501's format.
        Assert.Equal(l_intL_reportes(0), Documento.f_int_obtener_idReporte(l_int_doc, f_int_usuario("p" & l_str_marca, l_int_perfil), c_str_eid))
        ' No profile: 0.
        Assert.Equal(0, Documento.f_int_obtener_idReporte(l_int_doc, f_int_usuario("q" & l_str_marca), c_str_eid))
        f_dtt("update doc_documento set active=0 where id=" & l_int_doc)
        ' Inactive gives 0 even for profile 1.
        Assert.Equal(0, Documento.f_int_obtener_idReporte(l_int_doc, f_int_usuario("b" & l_str_marca, 1), c_str_eid))
    End Sub

    ''' <summary>"PREFIJO-123" da el documento; repetido, sin número o sin guion da 0.</summary>
    <Fact>
    Public Sub DOC_31_buscaElDocumentoPorPrefijoYNumero()
        Dim l_str_prefijo As String = "N" & f_str_marca()
        ' 123 once, 124 twice.
        Dim l_int_doc As Integer = f_int_documento(2, 2, 21, l_str_prefijo, 123)
        f_int_documento(2, 2, 21, l_str_prefijo, 124)
        f_int_documento(2, 2, 21, l_str_prefijo, 124)

        Assert.Equal(l_int_doc, Documento.f_int_idDocXnumero(l_str_prefijo & "-123", c_str_eid))
        ' Two matches give 0.
        Assert.Equal(0, Documento.f_int_idDocXnumero(l_str_prefijo & "-124", c_str_eid))
        Assert.Equal(0, Documento.f_int_idDocXnumero(l_str_prefijo & "-12x", c_str_eid))
        ' Without a hyphen, 0.
        Assert.Equal(0, Documento.f_int_idDocXnumero(l_str_prefijo & "123", c_str_eid))
    End Sub
#End Region

End Class
