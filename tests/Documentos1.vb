Imports sellario

''' <summary>
''' Documentos, parte 1: cambios de estado, cotizaciones, órdenes de trabajo, movimientos de
''' inventario e ítems de los documentos (DOC-1, DOC-3 … DOC-16).
''' </summary>
Public Class Documentos1

#Region "Ayudas"
    ''' <summary>
    ''' Every test in the class shares this one user row. It is created once, when the shared fields
    ''' initialise and before the first test runs. The random mark keeps its login distinct from
    ''' rows left by earlier runs against the same database. Its id is passed as the acting user to
    ''' each data object and to each call under test.
    ''' </summary>
    Private Shared ReadOnly c_int_usuario As Integer = Datos.f_int_usuario("documentos1_" & Datos.f_str_marca())

    ''' <summary>Un documento del subtipo dado (el tipo sale del subtipo) en el estado dado, hijo de otro si se da.</summary>
    Private Shared Function f_int_documento(ByVal p_obj As doc_documento, ByVal p_int_subtipo As Integer, ByVal p_int_estado As Integer, Optional ByVal p_int_padre As Integer = 0, Optional ByVal p_str_eid As String = Datos.c_str_eid) As Integer
        ' Loading the subtype first supplies the document type and the prefix. Callers therefore
        ' only pick a subtype, and the inserted row agrees with it; for example, subtype 2 yields
        ' the OT type used throughout this class.
        Dim l_obj_subtipo As New doc_subtipoDocumento(p_int_subtipo, c_int_usuario)
        p_obj.a_int_id_subtipoDocumento = p_int_subtipo
        p_obj.a_int_id_tipodocumento = l_obj_subtipo.a_int_id_tipoDocumento
        p_obj.a_str_prefijo = l_obj_subtipo.a_str_prefijo
        p_obj.a_int_id_estadoTipoDocumento = p_int_estado
        ' Zero leaves the document without a parent. A nonzero id makes it a child, and the flow
        ' rules and the closing logic exercised below find that link through id_documento.
        p_obj.a_int_id_documento = p_int_padre
        ' Random().Next(1, 1000000) returns 1 to 999999 because the upper bound is exclusive.
        ' Callers that need a specific number, such as f_int_cotizacion, overwrite it in the
        ' database after the insert.
        p_obj.a_int_documento_numero = New Random().Next(1, 1000000)
        p_obj.a_dat_fecha_fh = Now
        p_obj.a_int_id_moneda = 1
        ' f_strInsertar returns an empty string on success, and any error text fails the test
        ' here. The insert also fills a_int_id on the object that was passed in. That is why DOC_7
        ' can keep using its own request object, with its id, after this call.
        Assert.Equal("", p_obj.f_strInsertar(Datos.c_str_uid, p_str_eid))
        Return p_obj.a_int_id
    End Function

    ''' <summary>La transición del subtipo de un estado a otro, con su nombre (val_...) y su procedimiento final.</summary>
    Private Shared Sub s_transicion(ByVal p_int_subtipo As Integer, ByVal p_int_origen As Integer, ByVal p_int_destino As Integer, Optional ByVal p_str_nombre As String = "", Optional ByVal p_str_spFinal As String = "")
        ' Each call adds one more active row for company 01 and never removes earlier ones. When
        ' the name contains "val_" followed by a procedure, Documento runs that procedure as a
        ' check before the move, as DOC_1_laValidacionYElProcedimientoFinal expects.
        ' sp_ejecucionfinal names a procedure that runs after the move.
        tablas.f_dtt_ejecutarcomando("insert into doc_estadoTipoDocumento_subtipoDocumento (eid, uid, active, id_subtipoDocumento, id_estadoTipoDocumento, id_estadoTipoDocumento_destino, estadoTipoDocumento_subtipoDocumento, sp_ejecucionfinal) values ('01', 'lic', 1, " &
                                     p_int_subtipo & ", " & p_int_origen & ", " & p_int_destino & ", '" & p_str_nombre & "', '" & p_str_spFinal & "')")
    End Sub


    ''' <summary>Un catálogo del tipo dado (5 productos, que mueven inventario; 3 actividades), con su subtipo.</summary>
    Private Shared Function f_int_catalogo(ByVal p_str_nombre As String, Optional ByVal p_int_tipo As Integer = 5, Optional ByVal p_dbl_precio As Double = 0) As Integer
        ' Each call creates its own catalog subtype, so no subtype has to exist beforehand. The
        ' default type 5 makes an item that moves stock. Type 3 makes an activity, which DOC_3
        ' expects not to be replicated and DOC_15 expects a requisition to refuse.
        Dim l_obj_subtipo As New cat_subtipoCatalogo(c_int_usuario)
        l_obj_subtipo.a_int_id_tipoCatalogo = p_int_tipo
        l_obj_subtipo.a_str_subtipoCatalogo = p_str_nombre
        Assert.Equal("", l_obj_subtipo.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj As New cat_catalogo(c_int_usuario)
        l_obj.a_str_catalogo = p_str_nombre
        ' The inventory code is the same string as the name, which carries the caller's unique
        ' mark. Catalogs from different tests and runs therefore stay apart when queried by name
        ' or code.
        l_obj.a_str_codigoInventario = p_str_nombre
        l_obj.a_int_id_tipoCatalogo = p_int_tipo
        l_obj.a_int_id_subTipoCatalogo = l_obj_subtipo.a_int_id
        l_obj.a_dbl_precioVenta = p_dbl_precio
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una bodega; con existencias de los catálogos dados (catálogo, cantidad, costo).</summary>
    Private Shared Function f_int_bodega(ByVal p_bol_salidasEnRojo As Boolean, ByVal ParamArray p_dblV_existencias() As Double) As Integer
        ' A fresh bodega per call, named with its own mark, so each test's existences start
        ' exactly as seeded.
        Dim l_obj As New gen_bodega(c_int_usuario)
        l_obj.a_str_bodega = "Bodega " & Datos.f_str_marca()
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        ' The red-exit flag is set by a direct update after the insert, with IIf turning the
        ' Boolean into 1 or 0 for the SQL text. At 0, and with manejaAlmacen on, the bodega
        ' refuses to hand out more than it holds, as DOC_1 and DOC_11 exercise.
        tablas.f_dtt_ejecutarcomando("update gen_bodega set permiteSalidasEnRojo=" & IIf(p_bol_salidasEnRojo, 1, 0) & " where id=" & l_obj.a_int_id)
        ' The ParamArray is read in triples of catalog id, quantity and cost, so its length must
        ' be a multiple of three or the inner reads run past the end. For example, (cat1, 10, 5,
        ' cat2, 4, 20) stores 10 units of cat1 at cost 5 and 4 of cat2 at cost 20. An empty array
        ' creates a bodega with no existence rows.
        For i As Integer = 0 To p_dblV_existencias.Length - 1 Step 3
            Dim l_obj_existencia As New cat_catalogo_bodega(c_int_usuario)
            l_obj_existencia.a_int_id_bodega = l_obj.a_int_id
            ' The catalog id travels in the Double array and is turned back into an Integer with
            ' CInt.
            l_obj_existencia.a_int_id_catalogo = CInt(p_dblV_existencias(i))
            l_obj_existencia.a_dbl_existencia = p_dblV_existencias(i + 1)
            l_obj_existencia.a_dbl_costo = p_dblV_existencias(i + 2)
            Assert.Equal("", l_obj_existencia.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Next
        ' Returns the bodega id, which the tests pass as the line bodega and use to read
        ' existences back.
        Return l_obj.a_int_id
    End Function

    ''' <summary>
    ''' Reads the existence of one catalog in one bodega straight from the database, after the code
    ''' under test has moved stock.
    ''' </summary>
    Private Shared Function f_dbl_existencia(ByVal p_int_catalogo As Integer, ByVal p_int_bodega As Integer) As Double
        ' Rows(0) requires the existence row to exist. Tests therefore call this only after
        ' seeding stock, or after the code under test has created the row, as with the second
        ' catalog in DOC_1_actualizarExistencias.
        Return CDbl(cat_catalogo_bodega.f_dttcat_catalogo_bodegas("id_catalogo=" & p_int_catalogo & " and id_bodega=" & p_int_bodega, "", "existencia", "").Rows(0)(0))
    End Function

    ''' <summary>Una línea planeada del documento.</summary>
    Private Shared Function f_int_item(ByVal p_int_documento As Integer, ByVal p_int_catalogo As Integer, ByVal p_dbl_cantidad As Double, ByVal p_dbl_valor As Double, Optional ByVal p_int_bodega As Integer = 0, Optional ByVal p_int_itemPadre As Integer = 0, Optional ByVal p_int_superior As Integer = 0) As Integer
        ' Builds one planned line with default values, so tests state only the catalog,
        ' quantities, bodega and links that matter to them.
        Dim l_obj As New doc_itemDocumento(c_int_usuario)
        l_obj.a_int_id_documento = p_int_documento
        l_obj.a_int_id_catalogo = p_int_catalogo
        ' A catalog id of zero builds a category line named "Categoría" without loading any
        ' catalog. Every other line copies the name of its catalog.
        l_obj.a_str_itemDocumento = If(p_int_catalogo = 0, "Categoría", New cat_catalogo(p_int_catalogo, c_int_usuario).a_str_catalogo)
        ' The superior id nests the line under a category line of the same document. The itemPadre
        ' value goes into id_itemDocumento and points to a line in another document, such as the
        ' purchase order line that an entry receives against.
        l_obj.a_int_id_itemDocumento_superior = p_int_superior
        l_obj.a_int_id_bodega = p_int_bodega
        l_obj.a_int_id_itemDocumento = p_int_itemPadre
        l_obj.a_dbl_cantidadPlaneado = p_dbl_cantidad
        l_obj.a_dbl_valorUnitarioPlaneado = p_dbl_valor
        ' The auxiliary quantity is fixed at 1 and costear is on, so the line takes part in
        ' costing when the code under test computes costs.
        l_obj.a_dbl_cantAuxiliar = 1
        l_obj.a_bol_costear = True
        ' Subtotal and total are both quantity times unit value, with no tax or discount; for
        ' example, 2 × 80 = 160. Tests that need tax or discounts apply them through
        ' f_str_guardarDetalleDocumento instead.
        l_obj.a_dbl_subtotalPlaneado = p_dbl_cantidad * p_dbl_valor
        l_obj.a_dbl_totalPlaneado = p_dbl_cantidad * p_dbl_valor
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Un estado propio del tipo de documento, con su código y sus banderas.</summary>
    Private Shared Function f_int_estadoNuevo(ByVal p_int_tipo As Integer, ByVal p_str_codigo As String, Optional ByVal p_bol_afectaInventario As Boolean = False, Optional ByVal p_bol_observacion As Boolean = False) As Integer
        ' The insert and "select last_insert_id()" are sent as one command, so the returned table
        ' holds the new state's id in column "id". The order is fixed at 9, and both flags are
        ' written as 1 or 0.
        Dim l_dtt As DataTable = tablas.f_dtt_ejecutarcomando("insert into doc_estadoTipoDocumento (eid, uid, active, id_tipoDocumento, estadoTipoDocumento, estadoTipoDocumento_codigo, orden, afectaInventario, observacionesObligatorio) values ('01', 'lic', 1, " &
                                                             p_int_tipo & ", 'Estado " & p_str_codigo & "', '" & p_str_codigo & "', 9, " & IIf(p_bol_afectaInventario, 1, 0) & ", " & IIf(p_bol_observacion, 1, 0) & "); select last_insert_id() as id")
        ' Returns the id so the test can move documents into this state or configure it further.
        Return CInt(l_dtt.Rows(0)("id"))
    End Function

    ''' <summary>Una regla del flujo: del subtipo en un estado se crea el subtipo destino, con lo que se replica y el estado al que pasa el origen.</summary>
    Private Shared Sub s_flujo(ByVal p_int_subtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_int_subtipoDestino As Integer, ByVal p_int_estadoResultado As Integer,
                               Optional ByVal p_int_replicarItems As Integer = 0, Optional ByVal p_int_replicarActividades As Integer = 0, Optional ByVal p_bol_atributos As Boolean = False,
                               Optional ByVal p_int_comentarios As Integer = 0, Optional ByVal p_str_codigo As String = "", Optional ByVal p_str_eid As String = Datos.c_str_eid)
        ' Unlike the other inserts in this class, the company comes from a parameter, so DOC_8 can
        ' place a flow rule inside its own company. The replicate options are enum values written
        ' as integers, and the attribute flag is written as 1 or 0.
        tablas.f_dtt_ejecutarcomando("insert into doc_flujoDocumento (eid, uid, active, id_subtipoDocumento_origen, id_estadoTipoDocumento_origen, id_subTipoDocumento_destino, id_estadoTipoDocumento_resultado, replicarItems, replicarItemsActividades, replicarAtributos, replicarcomentario, flujoDocumento_codigo) values ('" & p_str_eid & "', 'lic', 1, " &
                                     p_int_subtipoOrigen & ", " & p_int_estadoOrigen & ", " & p_int_subtipoDestino & ", " & p_int_estadoResultado & ", " & p_int_replicarItems & ", " & p_int_replicarActividades & ", " & IIf(p_bol_atributos, 1, 0) & ", " & p_int_comentarios & ", '" & p_str_codigo & "')")
    End Sub

    Private Shared Function f_int_comentario(ByVal p_int_documento As Integer, ByVal p_str_texto As String) As Integer
        ' Adds a comment to a document, used by DOC_3 to check that comments are copied to a new
        ' child.
        Dim l_obj As New doc_documentoComentario(c_int_usuario)
        l_obj.a_int_id_documento = p_int_documento
        l_obj.a_str_comentario = p_str_texto
        l_obj.a_str_documentoComentario = p_str_texto
        ' The original date is set to now, so the comment counts as current when a flow copies
        ' comments.
        l_obj.a_dat_fechaOriginal = Now
        Assert.Equal("", l_obj.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Crea una cotización como la página: los campos del formulario como texto, "-1" lo no elegido.</summary>
    Private Shared Function f_str_crearCotizacion(ByVal p_int_padre As Integer, ByVal p_str_version As String, ByVal p_str_numero As String, ByVal p_str_fecha As String, ByVal p_str_contactos As String) As String
        ' The arguments are the form fields, passed by position as text, with "-1" for lists left
        ' unselected. Only the parent, version, number, date and contact list change between
        ' calls. On success the result has the form "OK|id|number", which DOC_4 splits on '|';
        ' otherwise it is an error code.
        Return Documento.f_str_crearDocumentoCotizacion(p_int_padre, "Cotización de prueba", p_str_version, "30", "Ana", "Compras", "ana@cliente.co", "Encabezado", "Condiciones", "Notas", "", "", "", "", "", "", "",
                                                        "-1", "-1", "-1", "", p_str_numero, "", "", "", "", "", "", p_str_fecha, "", "", "", "4", "-1", "-1", "-1", "-1", "1", "-1", "-1", p_str_contactos,
                                                        c_int_usuario, Datos.c_str_eid, Datos.c_str_uid)
    End Function

    ''' <summary>Una cotización (o preliquidación) con su número y versión, hija del documento dado.</summary>
    Private Shared Function f_int_cotizacion(ByVal p_int_padre As Integer, ByVal p_int_numero As Integer, ByVal p_int_version As Integer, Optional ByVal p_int_subtipo As Integer = 4, Optional ByVal p_int_estado As Integer = 41) As Integer
        ' The version and name are set on the object before the shared insert, because
        ' f_int_documento only fills the common document fields.
        Dim l_obj As New doc_documento_cotizacion(c_int_usuario)
        l_obj.a_int_version = p_int_version
        l_obj.a_str_documento_cotizacion = "Cotización " & p_int_numero
        ' f_int_documento gives the quotation a random number, so the update below replaces it
        ' with the chosen one. This lets several versions share one number, as DOC_5 sets up with
        ' three versions.
        Dim l_int_id As Integer = f_int_documento(l_obj, p_int_subtipo, p_int_estado, p_int_padre)
        tablas.f_dtt_ejecutarcomando("update doc_documento set documento_numero = " & p_int_numero & " where id = " & l_int_id)
        Return l_int_id
    End Function

    ''' <summary>Un subtipo propio del tipo dado, para que la configuración de una prueba no alcance a las demás.</summary>
    Private Shared Function f_int_subtipo(ByVal p_int_tipo As Integer, ByVal p_str_prefijo As String, Optional ByVal p_bol_cerrarSol As Boolean = False) As Integer
        ' The subtype is inserted directly, with the prefix reused as its code and in its name,
        ' and cerrarSol is written as 1 or 0. Transitions and flow rules are keyed by subtype, so
        ' a new subtype keeps one test's configuration away from the base subtypes the other tests
        ' use.
        Return CInt(tablas.f_dtt_ejecutarcomando("insert into doc_subtipoDocumento (eid, uid, active, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento, cerrarSol) values ('01', 'lic', 1, 'Subtipo " & p_str_prefijo & "', '" & p_str_prefijo & "', '" & p_str_prefijo & "', " & p_int_tipo & ", " & IIf(p_bol_cerrarSol, 1, 0) & "); select last_insert_id() as id").Rows(0)("id"))
    End Function

    ''' <summary>
    ''' Reads the state as stored, so asserts see what the code under test saved and not a stale
    ''' object in memory.
    ''' </summary>
    Private Shared Function f_int_estado(ByVal p_int_idDocumento As Integer) As Integer
        ' A new doc_documento is loaded from the id each time, so the value reflects the latest
        ' save.
        Return New doc_documento(p_int_idDocumento, c_int_usuario).a_int_id_estadoTipoDocumento
    End Function

    ''' <summary>
    ''' Reads the state history of a document, the rows that each state change is expected to write.
    ''' </summary>
    Private Shared Function f_dtt_historico(ByVal p_int_idDocumento As Integer) As DataTable
        ' History rows are ordered by id, so Rows(0) is the oldest change. Only the id, the state
        ' and the notes are selected.
        Return doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento=" & p_int_idDocumento, "id", "id, id_estadoTipoDocumento, notas", "")
    End Function
#End Region

#Region "DOC-1 cambio de estado"
    <Fact>
    Public Sub DOC_1_cambiaElEstadoYEscribeElHistorico()
        ' An OT of subtype 2 in state 21, with no parent.
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        ' Allows subtype 2 to move from 21 to 23; the change below follows this route.
        s_transicion(2, 21, 23)
        Dim l_obj_ot As doc_documento = New doc_documento_ot(l_int_ot, c_int_usuario)

        ' The last argument is the note "En curso", which the single history row must carry.
        Dim l_str As String = New Documento().f_str_cambiarEstadoDocumento(l_obj_ot, 23, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", "", "En curso")

        Assert.Equal("", l_str)
        Assert.Equal(23, f_int_estado(l_int_ot))
        Dim l_dtt As DataTable = f_dtt_historico(l_int_ot)
        ' One state move writes one history row, holding the target state and the note.
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(23, CInt(l_dtt.Rows(0)("id_estadoTipoDocumento")))
        Assert.Equal("En curso", l_dtt.Rows(0)("notas"))
    End Sub

    <Fact>
    Public Sub DOC_1_unaSalidaQueAfectaInventarioDescuentaExistencias()
        ' One mark shared by both catalog names keeps this test's rows together.
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cat1 As Integer = f_int_catalogo("Filtro " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Aceite " & l_str_marca)
        ' Seeds 10 filters at cost 5 and 4 units of oil at cost 20, with red exits not allowed.
        Dim l_int_bodega As Integer = f_int_bodega(False, l_int_cat1, 10, 5, l_int_cat2, 4, 20)
        ' A new state for type 6 with afectaInventario set. Moving the exit document into it is
        ' what triggers the stock movement.
        Dim l_int_cerrado As Integer = f_int_estadoNuevo(6, "CER", True)
        ' Exit documents are created with subtype 7 in state 61 and given two lines from this
        ' bodega.
        Dim l_int_salida As Integer = f_int_documento(New doc_documento_salida(c_int_usuario), 7, 61)
        f_int_item(l_int_salida, l_int_cat1, 3, 5, l_int_bodega)
        f_int_item(l_int_salida, l_int_cat2, 1.5, 20, l_int_bodega)
        ' The typed exit object is what the change reads its lines and type from.
        Dim l_obj_salida As doc_documento = New doc_documento_salida(l_int_salida, c_int_usuario)

        ' No observation, no reason and no note are passed, and the change is expected to succeed.
        Assert.Equal("", New Documento().f_str_cambiarEstadoDocumento(l_obj_salida, l_int_cerrado, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))

        Assert.Equal(l_int_cerrado, f_int_estado(l_int_salida))
        ' 10 − 3 = 7 filters and 4 − 1.5 = 2.5 units of oil remain.
        Assert.Equal(7, f_dbl_existencia(l_int_cat1, l_int_bodega))
        Assert.Equal(2.5, f_dbl_existencia(l_int_cat2, l_int_bodega))
        ' Lines are ordered by id, which matches insert order. Each line's executed quantity must
        ' equal its planned one: 3 and 1.5.
        Dim l_dtt As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_int_salida, "id", "cantidadEjecutado", "")
        Assert.Equal(3, CDbl(l_dtt.Rows(0)(0)))
        Assert.Equal(1.5, CDbl(l_dtt.Rows(1)(0)))
        ' The close date must be written during the change, checked here as falling within the
        ' last five minutes.
        Assert.True(New doc_documento(l_int_salida, c_int_usuario).a_dat_fechaCierre_ff > Now.AddMinutes(-5))
    End Sub

    <Fact>
    Public Sub DOC_1_laValidacionYElProcedimientoFinalDeLaTransicion()
        ' "create procedure if not exists" lets several tests issue the same definition in any
        ' order. val_docConItems returns 'sinItems' when the document has no active lines and an
        ' empty message otherwise.
        tablas.f_dtt_ejecutarcomando("create procedure if not exists val_docConItems(p_id INT, p_eid VARCHAR(20), p_usuario INT) select case when (select count(*) from doc_itemDocumento where id_documento = p_id and active = 1) = 0 then 'sinItems' else '' end as mensaje")
        ' The final procedure writes "ejf" followed by the user id into documento_codigo. The last
        ' assertion reads that value to prove the procedure ran with the caller's user.
        tablas.f_dtt_ejecutarcomando("create procedure if not exists ejf_docMarcarCodigo(p_id INT, p_eid VARCHAR(20), p_usuario INT, p_tiempo INT) begin update doc_documento set documento_codigo = concat('ejf', p_usuario) where id = p_id; select '' as mensaje; end")
        ' A fresh OT subtype, so the validation and the final procedure apply only to this test.
        Dim l_int_subtipo As Integer = f_int_subtipo(2, "OTV")
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), l_int_subtipo, 21)
        ' The transition from 21 to 22 carries the validation in its name and the final procedure
        ' in its own column.
        s_transicion(l_int_subtipo, 21, 22, "Aprobar val_docConItems", "ejf_docMarcarCodigo")
        ' The same object is passed to both change attempts below.
        Dim l_obj_ot As doc_documento = New doc_documento_ot(l_int_ot, c_int_usuario)

        ' Sin ítems la validación configurada no deja pasar.
        Assert.Equal("val_sinItems", New Documento().f_str_cambiarEstadoDocumento(l_obj_ot, 22, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))
        ' A refused change leaves the state at 21 and writes no history row.
        Assert.Equal(21, f_int_estado(l_int_ot))
        Assert.Equal(0, f_dtt_historico(l_int_ot).Rows.Count)

        ' One active activity line, at 1 × 100, is enough to make the validation's count nonzero.
        f_int_item(l_int_ot, f_int_catalogo("Revisión " & Datos.f_str_marca(), 3), 1, 100)
        Assert.Equal("", New Documento().f_str_cambiarEstadoDocumento(l_obj_ot, 22, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))
        ' The second attempt succeeds once the line exists.
        Assert.Equal(22, f_int_estado(l_int_ot))
        ' documento_codigo now holds "ejf" followed by this user's id, so the final procedure ran
        ' after the move.
        Assert.Equal("ejf" & c_int_usuario, New doc_documento(l_int_ot, c_int_usuario).a_str_documento_codigo)
    End Sub

    <Fact>
    Public Sub DOC_1_observacionObligatoriaYSalidaSinExistencias()
        ' A state of type 2 that requires observations and has no inventory effect.
        Dim l_int_revisado As Integer = f_int_estadoNuevo(2, "REV", False, True)
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        Dim l_obj_ot As doc_documento = New doc_documento_ot(l_int_ot, c_int_usuario)
        ' The observation text is empty, so the change is refused with observacionObligatorio.
        Assert.Equal("observacionObligatorio", New Documento().f_str_cambiarEstadoDocumento(l_obj_ot, l_int_revisado, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))
        Assert.Equal(21, f_int_estado(l_int_ot))

        ' Un estado con motivo obligatorio y motivos configurados no se alcanza sin motivo.
        Dim l_int_conMotivo As Integer = f_int_estadoNuevo(2, "MOT")
        ' motivoObligatorio is set by an update because f_int_estadoNuevo does not write that
        ' column. The following insert gives the state one configured reason, which makes the
        ' requirement apply.
        tablas.f_dtt_ejecutarcomando("update doc_estadoTipoDocumento set motivoObligatorio=1 where id=" & l_int_conMotivo)
        tablas.f_dtt_ejecutarcomando("insert into doc_motivoestado (eid, motivoestado, id_estadoTipoDocumento) values ('01', 'Motivo " & Datos.f_str_marca() & "', " & l_int_conMotivo & ")")
        ' No reason is passed, so the change is refused with motivoObligatorio and the OT stays in
        ' 21.
        Assert.Equal("motivoObligatorio", New Documento().f_str_cambiarEstadoDocumento(l_obj_ot, l_int_conMotivo, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))
        Assert.Equal(21, f_int_estado(l_int_ot))

        ' Con manejo de almacén, una bodega sin salidas en rojo no entrega más de lo que tiene.
        Datos.s_config("catalogo", "manejaAlmacen", "1")
        ' A fresh mark, so these catalogs do not mix with other tests' rows.
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cat1 As Integer = f_int_catalogo("Correa " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Polea " & l_str_marca)
        ' Seeds 10 belts at cost 5 but only 2 pulleys at cost 8, while the exit asks for 3 belts
        ' and 5 pulleys.
        Dim l_int_bodega As Integer = f_int_bodega(False, l_int_cat1, 10, 5, l_int_cat2, 2, 8)
        Dim l_int_salida As Integer = f_int_documento(New doc_documento_salida(c_int_usuario), 7, 61)
        f_int_item(l_int_salida, l_int_cat1, 3, 5, l_int_bodega)
        f_int_item(l_int_salida, l_int_cat2, 5, 8, l_int_bodega)
        Dim l_obj_salida As doc_documento = New doc_documento_salida(l_int_salida, c_int_usuario)
        ' With red exits disallowed, the whole change is refused. Neither existence moves, not
        ' even the belts that were available, and the exit stays in 61. The manejaAlmacen row
        ' written just before stays in place for later tests.
        Assert.Equal("noPermiteSalidasRojo", New Documento().f_str_cambiarEstadoDocumento(l_obj_salida, f_int_estadoNuevo(6, "CER", True), Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))
        Assert.Equal(10, f_dbl_existencia(l_int_cat1, l_int_bodega))
        Assert.Equal(2, f_dbl_existencia(l_int_cat2, l_int_bodega))
        Assert.Equal(61, f_int_estado(l_int_salida))
    End Sub

    <Fact>
    Public Sub DOC_1_unaEntradaSueltaSumaExistenciasYLuegoLoRecibidoEnLaOrdenDeCompra()
        ' One mark for both catalogs of this test.
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cat1 As Integer = f_int_catalogo("Rodamiento " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Sello " & l_str_marca)
        ' Only the first catalog has stock, 1 unit at cost 10; the second has no existence row
        ' yet.
        Dim l_int_bodega As Integer = f_int_bodega(False, l_int_cat1, 1, 10)
        ' A purchase order of subtype 8 in state 72, with planned lines of 4 × 10 and 2 × 30.
        Dim l_int_oc As Integer = f_int_documento(New doc_documento_ordenCompra(c_int_usuario), 8, 72)
        Dim l_int_itemOC1 As Integer = f_int_item(l_int_oc, l_int_cat1, 4, 10)
        Dim l_int_itemOC2 As Integer = f_int_item(l_int_oc, l_int_cat2, 2, 30)
        ' La entrada no cuelga de la orden de compra, pero sus líneas apuntan a las de ella.
        Dim l_int_entrada As Integer = f_int_documento(New doc_documento_entrada(c_int_usuario), 6, 51)
        ' The entry lines point to the order lines through the itemPadre argument, while the entry
        ' document itself has no parent.
        f_int_item(l_int_entrada, l_int_cat1, 4, 10, l_int_bodega, l_int_itemOC1)
        f_int_item(l_int_entrada, l_int_cat2, 2, 30, l_int_bodega, l_int_itemOC2)
        Dim l_obj_entrada As doc_documento = New doc_documento_entrada(l_int_entrada, c_int_usuario)
        ' One Documento instance serves both calls below.
        Dim l_obj_documento As New Documento()

        ' Closing the entry moves stock to 1 + 4 = 5 for the first catalog and creates a row of 2
        ' for the second.
        Assert.Equal("", l_obj_documento.f_str_cambiarEstadoDocumento(l_obj_entrada, f_int_estadoNuevo(5, "CER", True), Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))
        Assert.Equal(5, f_dbl_existencia(l_int_cat1, l_int_bodega))
        Assert.Equal(2, f_dbl_existencia(l_int_cat2, l_int_bodega))
        ' The order line's executed quantity stays 0 until the follow-up call after the page's
        ' question.
        Assert.Equal(0, New doc_itemDocumento(l_int_itemOC1, c_int_usuario).a_dbl_cantidadEjecutado)

        ' La página pregunta si se actualizan los documentos de las líneas y responde que sí.
        Assert.Equal("", l_obj_documento.f_str_actualizarDocumentosDespuesDePreguntar(l_int_entrada, Datos.c_str_uid, Datos.c_str_eid, c_int_usuario, "", "", enu_actualizaDocumentosPadre.si))
        ' After the yes answer, the order lines record 4 and 2 executed, the quantities received
        ' on the linked entry lines.
        Assert.Equal(4, New doc_itemDocumento(l_int_itemOC1, c_int_usuario).a_dbl_cantidadEjecutado)
        Assert.Equal(2, New doc_itemDocumento(l_int_itemOC2, c_int_usuario).a_dbl_cantidadEjecutado)
    End Sub

    <Fact>
    Public Sub DOC_1_actualizarExistenciasCreaLaQueFaltaYDevuelveLasLineas()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cat1 As Integer = f_int_catalogo("Tornillo " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Tuerca " & l_str_marca)
        ' The first catalog holds 2 at cost 10; the second has no existence row.
        Dim l_int_bodega As Integer = f_int_bodega(False, l_int_cat1, 2, 10)
        Dim l_int_entrada As Integer = f_int_documento(New doc_documento_entrada(c_int_usuario), 6, 51)
        Dim l_int_item1 As Integer = f_int_item(l_int_entrada, l_int_cat1, 2, 10, l_int_bodega)
        f_int_item(l_int_entrada, l_int_cat2, 6, 3, l_int_bodega)
        ' Starts as Nothing. The call must fill it, which only works if the parameter is ByRef,
        ' since its rows are read afterwards.
        Dim l_dtt_afectados As DataTable = Nothing

        ' The existences are updated directly for the entry's id, with no state change involved.
        Assert.Equal("", Documento.f_str_actualizar_Existencias(l_int_entrada, False, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, Datos.c_str_eid, l_dtt_afectados))

        ' 2 + 2 = 4 for the first catalog. The second gets a new existence row holding 6.
        Assert.Equal(4, f_dbl_existencia(l_int_cat1, l_int_bodega))
        Assert.Equal(6, f_dbl_existencia(l_int_cat2, l_int_bodega))
        ' Both lines come back in insert order with their executed quantities: 2 on the first row,
        ' and 6 read back from the database for the second.
        Assert.Equal(2, l_dtt_afectados.Rows.Count)
        Assert.Equal(l_int_item1, CInt(l_dtt_afectados.Rows(0)("id")))
        Assert.Equal(2, CDbl(l_dtt_afectados.Rows(0)("cantidadEjecutado")))
        Assert.Equal(6, New doc_itemDocumento(CInt(l_dtt_afectados.Rows(1)("id")), c_int_usuario).a_dbl_cantidadEjecutado)
    End Sub

    <Fact>
    Public Sub DOC_1_alCerrarLaUltimaOTSeCierraLaSolicitud()
        ' Un subtipo de solicitud que se cierra con sus hijos.
        Dim l_int_subtipo As Integer = f_int_subtipo(1, "SOLC", True)
        ' A request of the cerrarSol subtype in state 12, which becomes the parent of two OTs in
        ' state 23.
        Dim l_int_sol As Integer = f_int_documento(New doc_documento_solicitud(c_int_usuario), l_int_subtipo, 12)
        Dim l_int_ot1 As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 23, l_int_sol)
        Dim l_int_ot2 As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 23, l_int_sol)
        ' A fixed close time is passed to the first change, to check that an explicit close date
        ' is stored exactly as given.
        Dim l_dat_cierre As New Date(2024, 3, 5, 10, 0, 0)

        Dim l_obj_ot As doc_documento = New doc_documento_ot(l_int_ot1, c_int_usuario)
        ' The trailing arguments are an empty note and the explicit close date.
        Assert.Equal("", New Documento().f_str_cambiarEstadoDocumento(l_obj_ot, 24, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", "", "", l_dat_cierre))
        Assert.Equal(24, f_int_estado(l_int_ot1))
        Assert.Equal(l_dat_cierre, New doc_documento(l_int_ot1, c_int_usuario).a_dat_fechaCierre_ff)
        ' With one child OT still open, the request stays in 12.
        Assert.Equal(12, f_int_estado(l_int_sol))

        l_obj_ot = New doc_documento_ot(l_int_ot2, c_int_usuario)
        Assert.Equal("", New Documento().f_str_cambiarEstadoDocumento(l_obj_ot, 24, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))
        ' Closing the last child OT moves the request to 14 and writes exactly one history row for
        ' it.
        Assert.Equal(14, f_int_estado(l_int_sol))
        Assert.Equal(1, f_dtt_historico(l_int_sol).Rows.Count)
    End Sub

    <Fact>
    Public Sub DOC_1_despacharDeUnAlquilerLoPoneEnCurso()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cat As Integer = f_int_catalogo("Andamio " & l_str_marca)
        ' A bodega that allows red exits, with 20 units at cost 10.
        Dim l_int_bodega As Integer = f_int_bodega(True, l_int_cat, 20, 10)
        ' El usuario mueve la bodega, que está en una sucursal para alquiler.
        Dim l_int_patio As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Patio " & l_str_marca), "Patio " & l_str_marca)
        ' Marks the sucursal for rental, moves the bodega into it, and grants this user access to
        ' the bodega.
        tablas.f_dtt_ejecutarcomando("update ter_sucursal set paraAlquiler=1 where id=" & l_int_patio)
        tablas.f_dtt_ejecutarcomando("update gen_bodega set id_sucursal=" & l_int_patio & " where id=" & l_int_bodega)
        tablas.f_dtt_ejecutarcomando("insert into gen_bodega_usuario (eid, uid, active, id_bodega, id_usuario) values ('01', 'lic', 1, " & l_int_bodega & ", " & c_int_usuario & ")")
        ' A rental of subtype 16 in state 91. The exit below hangs from it and takes 5 units.
        Dim l_int_alquiler As Integer = f_int_documento(New doc_documento_alquiler(c_int_usuario), 16, 91)
        Dim l_int_salida As Integer = f_int_documento(New doc_documento_salida(c_int_usuario), 7, 61, l_int_alquiler)
        f_int_item(l_int_salida, l_int_cat, 5, 10, l_int_bodega)
        Dim l_obj_salida As doc_documento = New doc_documento_salida(l_int_salida, c_int_usuario)

        ' Moving the exit to 64 takes the 5 units out, leaving 20 − 5 = 15. It also advances the
        ' parent rental to 93.
        Assert.Equal("", New Documento().f_str_cambiarEstadoDocumento(l_obj_salida, 64, Datos.c_str_eid, Datos.c_str_uid, c_int_usuario, "", ""))

        Assert.Equal(64, f_int_estado(l_int_salida))
        Assert.Equal(15, f_dbl_existencia(l_int_cat, l_int_bodega))
        Assert.Equal(93, f_int_estado(l_int_alquiler))
        ' The rental's first history row carries the "alquilerdespacho" resource text as its note.
        Assert.Equal(Aplicacion.f_str_textoRecurso("res_mensajes", "alquilerdespacho"), f_dtt_historico(l_int_alquiler).Rows(0)("notas"))
    End Sub
#End Region

#Region "DOC-3 acciones al crear"
    <Fact>
    Public Sub DOC_3_elNuevoDocumentoTomaLineasAtributosYComentariosYElPadreAvanza()
        ' Un subtipo de salida propio para que la regla del flujo sea solo de esta prueba.
        Dim l_int_subtipo As Integer = f_int_subtipo(6, "RSP")
        ' One mark for the three catalogs and the comment.
        Dim l_str_marca As String = Datos.f_str_marca()
        ' An OT of subtype 2 in state 22, the origin state of the rule below.
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 22)
        ' Planned lines are copied as planned and activities are not copied. Attributes are
        ' copied, and comments follow origenSinRecordatoriosAprobado. The rule leaves the OT in
        ' 23.
        s_flujo(2, 22, l_int_subtipo, 23, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica, True, enu_replicarComentario.origenSinRecordatoriosAprobado)
        Dim l_int_item1 As Integer = f_int_item(l_int_ot, f_int_catalogo("Batería " & l_str_marca), 2, 80)
        Dim l_int_item2 As Integer = f_int_item(l_int_ot, f_int_catalogo("Borne " & l_str_marca), 4, 3)
        ' An activity line worth 50, which should not reach the exit because activities are not
        ' replicated.
        f_int_item(l_int_ot, f_int_catalogo("Instalación " & l_str_marca, 3), 1, 50)
        Dim l_obj_atributo As New doc_documentoAtributo(c_int_usuario)
        l_obj_atributo.a_int_id_documento = l_int_ot
        Assert.Equal("", l_obj_atributo.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        ' The text ends with the mark, so the copy can be found with a like '%mark' filter.
        f_int_comentario(l_int_ot, "Cliente pide entrega en la mañana " & l_str_marca)
        ' La página guarda la salida hija de la OT en su estado inicial y llama a las acciones al crear.
        Dim l_int_salida As Integer = f_int_documento(New doc_documento_salida(c_int_usuario), l_int_subtipo, 61, l_int_ot)

        ' Runs every creation action on the saved exit: copying lines, attributes and comments,
        ' and moving the parent.
        Assert.Equal("", Documento.f_str_accionesAlCrearDocumento1(l_int_salida, 0, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))

        ' Rows are ordered by id_itemDocumento, so they line up with the two source lines.
        Dim l_dtt As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_int_salida, "id_itemDocumento", "id_itemDocumento, cantidadPlaneado, totalPlaneado", "")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(l_int_item1, CInt(l_dtt.Rows(0)("id_itemDocumento")))
        Assert.Equal(l_int_item2, CInt(l_dtt.Rows(1)("id_itemDocumento")))
        ' The battery line totals 2 × 80 = 160. The document totals 160 + 4 × 3 = 172, without the
        ' 50 activity.
        Assert.Equal(160, CDbl(l_dtt.Rows(0)("totalPlaneado")))
        Assert.Equal(172, New doc_documento(l_int_salida, c_int_usuario).a_dbl_totalPlaneado)
        ' Los atributos se copian al replicar las líneas y otra vez al pasar el padre de estado.
        Assert.NotEqual(0, doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento=" & l_int_salida, "", "id", "").Rows.Count)
        Assert.Equal(1, doc_documentoComentario.f_dttdoc_documentoComentarios("id_documento=" & l_int_salida & " and comentario like '%" & l_str_marca & "'", "", "id", "").Rows.Count)
        ' The OT moved from 22 to 23, and each of the two documents got one history row.
        Assert.Equal(23, f_int_estado(l_int_ot))
        Assert.Equal(1, f_dtt_historico(l_int_salida).Rows.Count)
        Assert.Equal(1, f_dtt_historico(l_int_ot).Rows.Count)
    End Sub

    ''' <summary>Al duplicar, el nuevo documento toma los atributos que su subtipo lista activos, no los retirados.</summary>
    <Fact>
    Public Sub DOC_3_alDuplicarCopiaSoloLosAtributosActivosDelSubtipo()
        ' A fresh subtype whose attribute list is set up below.
        Dim l_int_subtipo As Integer = f_int_subtipo(2, "DUP")
        ' The source OT keeps the standard subtype, while the copy uses the new one.
        Dim l_obj_origen As New doc_documento_ot(f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21), c_int_usuario)
        ' A two-element array, indices 0 and 1, for the new attribute ids.
        Dim l_intV_atributos(1) As Integer
        For i As Integer = 0 To 1
            ' Each attribute is inserted directly and its id is read back with last_insert_id in
            ' the same command.
            l_intV_atributos(i) = CInt(tablas.f_dtt_ejecutarcomando("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Atributo " & i & "', 0); select last_insert_id()").Rows(0)(0))
            ' The subtype link is written with active = i. Attribute 0 is therefore retired on the
            ' subtype and attribute 1 is active, while the source document carries both.
            tablas.f_dtt_ejecutarcomando("insert into doc_subtipoDocumento_atributo (eid, active, id_subtipoDocumento, id_atributo) values ('01', " & i & ", " & l_int_subtipo & ", " & l_intV_atributos(i) & ")")
            tablas.f_dtt_ejecutarcomando("insert into doc_documentoAtributo (eid, active, id_documento, id_atributo) values ('01', 1, " & l_obj_origen.a_int_id & ", " & l_intV_atributos(i) & ")")
        Next
        ' The copy is of the new subtype, which decides which attributes it accepts.
        Dim l_int_copia As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), l_int_subtipo, 21)

        Assert.Equal("", Documento.f_str_replicarAtributos(New doc_documento(l_int_copia, c_int_usuario), l_obj_origen, Datos.c_str_uid, Datos.c_str_eid, c_int_usuario))
        ' Only attribute 1 arrives; the attribute the subtype lists as inactive is left out.
        Assert.Equal({l_intV_atributos(1)}, doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento=" & l_int_copia, "", "id_atributo", "").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub DOC_3_sinReglaDeFlujoElPadreNoCambia()
        ' The parent OT starts in 21.
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        ' An entry of subtype 12 under that OT, with no flow rule for this pair.
        Dim l_int_entrada As Integer = f_int_documento(New doc_documento_entrada(c_int_usuario), 12, 51, l_int_ot)
        ' Without a rule the creation actions return errorFlujoDocumento and the parent keeps
        ' state 21.
        Assert.Equal("errorFlujoDocumento", Documento.f_str_accionesAlCrearDocumento1(l_int_entrada, 0, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))
        Assert.Equal(21, f_int_estado(l_int_ot))
    End Sub
#End Region

#Region "DOC-4 a DOC-6 cotizaciones"
    <Fact>
    Public Sub DOC_4_creaLaCotizacionDeUnaOTYUnaNuevaVersion()
        ' One mark for the client, the contacts and the catalogs.
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_tercero As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        ' Two contacts of the client. Their ids are joined with commas, as the form sends them.
        Dim l_strV_contactos(1) As String
        For i As Integer = 0 To 1
            Dim l_obj_contacto As New ter_contacto(c_int_usuario)
            l_obj_contacto.a_str_contacto = "Contacto " & i & " " & l_str_marca
            l_obj_contacto.a_int_id_tercero = l_int_tercero
            Assert.Equal("", l_obj_contacto.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
            l_strV_contactos(i) = l_obj_contacto.a_int_id.ToString
        Next
        ' La OT aprobada genera cotizaciones que toman sus líneas; la cotización nueva puede versionarse.
        Dim l_int_estadoOT As Integer = f_int_estadoNuevo(2, "APR")
        ' The OT sits in a fresh state, so the flow rule from that state exists only in this test.
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, l_int_estadoOT)
        ' Creating a subtype-4 document from this OT copies planned lines and activities and moves
        ' the OT to 23.
        s_flujo(2, l_int_estadoOT, 4, 23, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado)
        ' Allows subtype 4 to move from 41 to 42.
        s_transicion(4, 41, 42)
        f_int_item(l_int_ot, f_int_catalogo("Motor " & l_str_marca), 1, 500)
        f_int_item(l_int_ot, f_int_catalogo("Montaje " & l_str_marca, 3), 2, 60)
        ' A random six-digit number, 100000 to 999998, so the quotation number is unlikely to
        ' clash with earlier runs.
        Dim l_int_numero As Integer = New Random().Next(100000, 999999)

        ' The date is one hour ago in yyyy-MM-dd HH:mm format, so it passes the future-date check.
        Dim l_strV As String() = f_str_crearCotizacion(l_int_ot, "", l_int_numero.ToString, Now.AddHours(-1).ToString("yyyy-MM-dd HH:mm"), String.Join(",", l_strV_contactos)).Split("|"c)

        Assert.Equal("OK", l_strV(0))
        Assert.Equal(l_int_numero.ToString, l_strV(2))
        Dim l_obj_cot As New doc_documento_cotizacion(CInt(l_strV(1)), c_int_usuario)
        Assert.Equal(l_int_ot, l_obj_cot.a_int_id_documento)
        Assert.Equal(41, l_obj_cot.a_int_id_estadoTipoDocumento)
        Assert.Equal(1, l_obj_cot.a_int_version)
        Assert.Equal("COT", l_obj_cot.a_str_prefijo)
        Assert.Equal(2, doc_documento_contacto.f_dttdoc_documento_contactos("active=1 and id_documento=" & l_obj_cot.a_int_id, "", "id", "").Rows.Count)
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_obj_cot.a_int_id, "", "id", "").Rows.Count)
        ' Both lines are copied: 1 × 500 + 2 × 60 = 620. The quotation also has version 1, prefix
        ' COT and two contacts.
        Assert.Equal(620, l_obj_cot.a_dbl_totalPlaneado)
        Assert.Equal(23, f_int_estado(l_int_ot))

        ' La versión 2 cuelga de la versión 1 al crearse y queda con su número bajo la OT.
        s_flujo(4, 41, 4, 43, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado)
        ' Asks for the next version of this quotation; version 1 exists, so it returns 2.
        Dim l_str_version As String = Documento.f_int_versionCotizacion(l_obj_cot, Datos.c_str_eid).ToString
        Assert.Equal("2", l_str_version)
        ' The new version is created with the quotation as parent, and with no date and no
        ' contacts.
        l_strV = f_str_crearCotizacion(l_obj_cot.a_int_id, l_str_version, l_int_numero.ToString, "", "").Split("|"c)
        Assert.Equal("OK", l_strV(0))
        Dim l_obj_version As New doc_documento_cotizacion(CInt(l_strV(1)), c_int_usuario)
        Assert.Equal(2, l_obj_version.a_int_version)
        ' Although it was created from the quotation, the version hangs from the OT and keeps the
        ' shared number. The source quotation moves to 43 by the rule added above.
        Assert.Equal(l_int_ot, l_obj_version.a_int_id_documento)
        Assert.Equal(l_int_numero, l_obj_version.a_int_documento_numero)
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_obj_version.a_int_id, "", "id", "").Rows.Count)
        Assert.Equal(43, f_int_estado(l_obj_cot.a_int_id))
        ' El formulario copia los porcentajes AIU de la cotización de la que cuelga.
        tablas.f_dtt_ejecutarcomando("update `doc_documento.cotizacion` set procentajeA = 10, procentajeU = 5 where id = " & l_obj_cot.a_int_id)
        ' Only the in-memory parent is pointed back at the quotation. f_str_buscarPadreCotizacion
        ' then reads the 10 and 5 percentages from it and saves them on the version, as the
        ' reloads show.
        l_obj_version.a_int_id_documento = l_obj_cot.a_int_id
        Assert.Equal("", Documento.f_str_buscarPadreCotizacion(l_obj_version, c_int_usuario))
        Assert.Equal(10, New doc_documento_cotizacion(l_obj_version.a_int_id, c_int_usuario).a_dbl_procentajeA)
        Assert.Equal(5, New doc_documento_cotizacion(l_obj_version.a_int_id, c_int_usuario).a_dbl_procentajeU)
    End Sub

    <Fact>
    Public Sub DOC_4_unaFechaFuturaOUnPadreSinFlujoNoCreanLaCotizacion()
        ' An OT in a fresh state, with no flow rule towards subtype 4.
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, f_int_estadoNuevo(2, "REV"))
        s_transicion(4, 41, 42)
        ' A date two days ahead is refused with fechaInvalida.
        Assert.Equal("fechaInvalida", f_str_crearCotizacion(l_int_ot, "", "1", Now.AddDays(2).ToString("yyyy-MM-dd"), ""))
        ' An empty date gets past the date check. The missing flow rule then comes back as
        ' "errorGuardar: errorFlujoDocumento", and nothing is created under the OT.
        Assert.Equal("errorGuardar: errorFlujoDocumento", f_str_crearCotizacion(l_int_ot, "", "1", "", ""))
        Assert.Equal(0, doc_documento.f_dttdoc_documentos("id_documento=" & l_int_ot, "", "id", "").Rows.Count)
    End Sub

    <Fact>
    Public Sub DOC_5_apruebaLaCotizacionYCancelaLasVersionesAnteriores()
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        Dim l_int_numero As Integer = New Random().Next(100000, 999999)
        ' Three versions under one OT share one number; each starts in state 41 through the
        ' defaults of f_int_cotizacion.
        Dim l_int_version1 As Integer = f_int_cotizacion(l_int_ot, l_int_numero, 1)
        Dim l_int_version2 As Integer = f_int_cotizacion(l_int_ot, l_int_numero, 2)
        Dim l_int_version3 As Integer = f_int_cotizacion(l_int_ot, l_int_numero, 3)
        ' Passed by reference to the approval, which writes its error text here.
        Dim l_str_error As String = ""

        ' The check passes for version 3 in mode "2".
        Assert.Equal("", Documento.s_verificarAprobarCotizacion(l_int_version3, "2", "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))
        ' Approving the newest version moves it to 42 with the note. It also cancels the earlier
        ' versions to 45, each with one history row.
        Assert.Equal("", Documento.s_soloaprobarCotizacion(l_int_version3, "", "Aprobada por el cliente", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, False, l_str_error, Nothing))

        Assert.Equal("", l_str_error)
        Assert.Equal(42, f_int_estado(l_int_version3))
        Assert.Equal(45, f_int_estado(l_int_version1))
        Assert.Equal(45, f_int_estado(l_int_version2))
        Assert.Equal("Aprobada por el cliente", f_dtt_historico(l_int_version3).Rows(0)("notas"))
        Assert.Equal(1, f_dtt_historico(l_int_version1).Rows.Count)
        ' Una cotización ya aprobada no se aprueba otra vez.
        Assert.Equal(Aplicacion.f_str_textoRecurso("res_etiquetas_doc", "cotizacionAprobada"), Documento.s_soloaprobarCotizacion(l_int_version3, "", "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, False, l_str_error, Nothing))
        ' A second approval returns the cotizacionAprobada resource text, fills l_str_error and
        ' adds no history row.
        Assert.NotEqual("", l_str_error)
        Assert.Equal(1, f_dtt_historico(l_int_version3).Rows.Count)
    End Sub

    <Fact>
    Public Sub DOC_5_laValidacionDeLaAprobacionDevuelveSuMensaje()
        ' The same idempotent procedure definition as in DOC_1, so the order of tests does not
        ' matter.
        tablas.f_dtt_ejecutarcomando("create procedure if not exists val_docConItems(p_id INT, p_eid VARCHAR(20), p_usuario INT) select case when (select count(*) from doc_itemDocumento where id_documento = p_id and active = 1) = 0 then 'sinItems' else '' end as mensaje")
        Dim l_int_subtipo As Integer = f_int_subtipo(4, "COTV")
        ' The transition carries only the validation in its name, with no final procedure.
        s_transicion(l_int_subtipo, 41, 42, "Aprobar val_docConItems")
        ' A quotation with no parent, on the new subtype.
        Dim l_int_cot As Integer = f_int_cotizacion(0, New Random().Next(100000, 999999), 1, l_int_subtipo)
        ' The validation message comes back here as "sinItems", without the val_ prefix that the
        ' state change returned in DOC_1.
        Assert.Equal("sinItems", Documento.s_verificarAprobarCotizacion(l_int_cot, "2", "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))
        f_int_item(l_int_cot, f_int_catalogo("Visita " & Datos.f_str_marca(), 3), 1, 90)
        ' With one activity line, 1 × 90, the check passes.
        Assert.Equal("", Documento.s_verificarAprobarCotizacion(l_int_cot, "2", "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))
    End Sub

    <Fact>
    Public Sub DOC_6_generaLaOTConSuRequisicionDesdeLaCotizacion()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' The client's sucursal and equipment, which the quotation carries and the OT must
        ' inherit.
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Cliente " & l_str_marca), "Sede " & l_str_marca)
        Dim l_int_equipo As Integer = Datos.f_int_equipo(l_int_sucursal, "S" & l_str_marca)
        ' Transitions for subtypes 2, 3 and 4, and two flow rules. An OT in 21 creates a
        ' requisition, copying planned lines without activities and staying in 21. A quotation in
        ' 41 creates an OT, copying both and moving to 42.
        s_transicion(2, 21, 22)
        s_transicion(3, 31, 32)
        s_transicion(4, 41, 42)
        s_flujo(2, 21, 3, 21, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.noReplica)
        s_flujo(4, 41, 2, 42, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado)
        Dim l_obj_cot As New doc_documento_cotizacion(c_int_usuario)
        l_obj_cot.a_int_id_equipo = l_int_equipo
        l_obj_cot.a_int_id_sucursal = l_int_sucursal
        l_obj_cot.a_str_documento_cotizacion = "Cambio de motor " & l_str_marca
        ' The quotation is saved in 41 with the equipment and the sucursal set.
        Dim l_int_cot As Integer = f_int_documento(l_obj_cot, 4, 41)
        f_int_item(l_int_cot, f_int_catalogo("Motor " & l_str_marca), 1, 700)
        f_int_item(l_int_cot, f_int_catalogo("Cambio " & l_str_marca, 3), 3, 50)
        Dim l_str_error As String = ""

        ' Mode "2" generates an OT from the quotation. Errors come back through l_str_error rather
        ' than a return value.
        Documento.s_aprobarCotizacion(l_int_cot, "2", True, 0, 0, True, 0, 0, "Aprobada", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_str_error)

        Assert.Equal("", l_str_error)
        Assert.Equal(42, f_int_estado(l_int_cot))
        ' The OT is found as a child of the quotation; its equipment, workshop flag and state are
        ' read.
        Dim l_dtt_ot As DataTable = doc_documento_ot.f_dttdoc_documento_otes("id_documento=" & l_int_cot, "", "id, id_equipo, id_sucursal, enTaller, motivoServicio, id_estadoTipoDocumento", "")
        Assert.Equal(1, l_dtt_ot.Rows.Count)
        Dim l_int_ot As Integer = CInt(l_dtt_ot.Rows(0)("id"))
        Assert.Equal(l_int_equipo, CInt(l_dtt_ot.Rows(0)("id_equipo")))
        Assert.True(CBool(l_dtt_ot.Rows(0)("enTaller")))
        Assert.Equal(21, CInt(l_dtt_ot.Rows(0)("id_estadoTipoDocumento")))
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_int_ot, "", "id", "").Rows.Count)
        ' Both lines are copied: 700 + 3 × 50 = 850.
        Assert.Equal(850, New doc_documento(l_int_ot, c_int_usuario).a_dbl_totalPlaneado)
        ' La requisición cuelga de la OT y pide solo el elemento de inventario.
        Dim l_dtt_rq As DataTable = doc_documento.f_dttdoc_documentos("id_documento=" & l_int_ot & " and id_tipodocumento=3", "", "id", "")
        ' A requisition of type 3 hangs from the new OT.
        Assert.Equal(1, l_dtt_rq.Rows.Count)
        Dim l_dtt_itemsRQ As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & CInt(l_dtt_rq.Rows(0)("id")), "", "id, id_itemDocumento, cantidadPlaneado", "")
        ' The requisition has one line, only the stock item. Its id_itemDocumento points to the
        ' matching OT line.
        Assert.Equal(1, l_dtt_itemsRQ.Rows.Count)
        Assert.Equal(l_int_ot, New doc_itemDocumento(CInt(l_dtt_itemsRQ.Rows(0)("id_itemDocumento")), c_int_usuario).a_int_id_documento)
    End Sub

    <Fact>
    Public Sub DOC_6_copiaLaCotizacionEnSuPadreOCreaElAlquiler()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' Two flow rules from a quotation in 41: one to an OT (subtype 2) and one to a rental
        ' (subtype 16).
        s_transicion(4, 41, 42)
        s_flujo(4, 41, 2, 42, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado)
        s_flujo(4, 41, 16, 42, enu_replicarItems.planeadoAPlaneado, enu_replicarItems.planeadoAPlaneado)
        ' Modo 1: las líneas de la cotización pasan a la OT de la que cuelga.
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        ' A quotation under the OT, with a stock line of 2 × 15 and an activity of 40.
        Dim l_int_cot As Integer = f_int_cotizacion(l_int_ot, New Random().Next(100000, 999999), 1)
        f_int_item(l_int_cot, f_int_catalogo("Filtro " & l_str_marca), 2, 15)
        f_int_item(l_int_cot, f_int_catalogo("Ajuste " & l_str_marca, 3), 1, 40)
        Dim l_str_error As String = ""
        ' Mode "1" copies the quotation's lines into the OT it hangs from, instead of creating a
        ' new document.
        Documento.s_aprobarCotizacion(l_int_cot, "1", False, 0, 0, False, 0, 0, "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_str_error)
        Assert.Equal("", l_str_error)
        Assert.Equal(42, f_int_estado(l_int_cot))
        ' The OT now holds the two copied lines.
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_int_ot, "", "id", "").Rows.Count)

        ' Modo 3: la cotización aprobada crea un alquiler nuevo con sus líneas.
        Dim l_int_cotAlquiler As Integer = f_int_cotizacion(0, New Random().Next(100000, 999999), 1)
        ' The rental quotation has no parent; its lines are 10 × 3 and 2 × 5.
        f_int_item(l_int_cotAlquiler, f_int_catalogo("Andamio " & l_str_marca), 10, 3)
        f_int_item(l_int_cotAlquiler, f_int_catalogo("Escalera " & l_str_marca), 2, 5)
        ' Mode "3" creates a rental under the quotation, in state 91, with both lines.
        Documento.s_aprobarCotizacion(l_int_cotAlquiler, "3", False, 0, 0, False, 0, 0, "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_str_error)
        Assert.Equal("", l_str_error)
        Assert.Equal(42, f_int_estado(l_int_cotAlquiler))
        Dim l_dtt As DataTable = doc_documento_alquiler.f_dttdoc_documento_alquileres("id_documento=" & l_int_cotAlquiler, "", "id, id_estadoTipoDocumento, mesVencido", "")
        Assert.Equal(1, l_dtt.Rows.Count)
        Assert.Equal(91, CInt(l_dtt.Rows(0)("id_estadoTipoDocumento")))
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & CInt(l_dtt.Rows(0)("id")), "", "id", "").Rows.Count)
    End Sub
#End Region

#Region "DOC-7 crear OT"
    ''' <summary>
    ''' Finds a priority id by code and document type, so the same code can be compared across
    ''' request and OT types.
    ''' </summary>
    Private Shared Function f_int_prioridad(ByVal p_str_codigo As String, ByVal p_int_tipo As Integer) As Integer
        ' Rows are ordered by id and the first match is used. Rows(0) requires such a priority to
        ' exist.
        Return CInt(doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & p_str_codigo & "' and id_tipoDocumento=" & p_int_tipo, "id", "id", "").Rows(0)("id"))
    End Function

    <Fact>
    Public Sub DOC_7_creaLaOTQueAtiendeUnaSolicitud()
        ' La fecha límite lee las horas de programación con la cultura del sitio.
        Using Datos.f_obj_culturaSitio()
            ' One mark for every row this test creates.
            Dim l_str_marca As String = Datos.f_str_marca()
            Dim l_int_tercero As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
            Dim l_obj_sucursal As New ter_sucursal(c_int_usuario)
            l_obj_sucursal.a_int_id_tercero = l_int_tercero
            l_obj_sucursal.a_str_sucursal = "Planta " & l_str_marca
            ' The address saved on the sucursal is the value the new OT is expected to copy as its
            ' location.
            l_obj_sucursal.a_str_Direccion = "Calle 1 # 2-3"
            l_obj_sucursal.a_str_Telefono = "6041234"
            Assert.Equal("", l_obj_sucursal.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
            ' The equipment's name comes out as "Equipo " followed by the serial, which is part of
            ' the OT name checked below.
            Dim l_int_equipo As Integer = Datos.f_int_equipo(l_obj_sucursal.a_int_id, "E" & l_str_marca)
            s_transicion(2, 21, 22)
            Dim l_obj_sol As New doc_documento_solicitud(c_int_usuario)
            l_obj_sol.a_int_id_equipo = l_int_equipo
            l_obj_sol.a_int_id_sucursal = l_obj_sucursal.a_int_id
            l_obj_sol.a_int_id_tercero_cliente = l_int_tercero
            ' The request gets the ALTA priority of type 1.
            l_obj_sol.a_int_id_prioridadDocumento = f_int_prioridad("ALTA", 1)
            l_obj_sol.a_str_motivoServicio = "No arranca"
            l_obj_sol.a_str_solicitante = "Luis"
            ' A request of subtype 1 in state 11. The insert fills l_obj_sol.a_int_id, which the
            ' OT calls use below.
            f_int_documento(l_obj_sol, 1, 11)
            Dim l_str_error As String = ""

            ' The OT class path creates the OT that attends the request.
            Dim l_int_ot As Integer = New OT().f_int_creaOTatencionSOL(l_obj_sol, 2, 0, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_str_error)

            Assert.Equal("", l_str_error)
            Dim l_obj_ot As New doc_documento_ot(l_int_ot, c_int_usuario)
            Assert.Equal(l_obj_sol.a_int_id, l_obj_ot.a_int_id_documento)
            Assert.Equal(2, l_obj_ot.a_int_id_tipodocumento)
            Assert.Equal(21, l_obj_ot.a_int_id_estadoTipoDocumento)
            Assert.Equal(l_int_equipo, l_obj_ot.a_int_id_equipo)
            ' Priority is mapped by code: ALTA of type 1 on the request becomes ALTA of type 2 on
            ' the OT.
            Assert.Equal(f_int_prioridad("ALTA", 2), l_obj_ot.a_int_id_prioridadDocumento)
            Assert.Equal("No arranca", l_obj_ot.a_str_motivoServicio)
            ' The requester becomes the OT contact, and the sucursal's address becomes the
            ' location.
            Assert.Equal("Luis", l_obj_ot.a_str_contacto)
            Assert.Equal("Calle 1 # 2-3", l_obj_ot.a_str_direccionUbicacion)
            ' The OT name joins, with spaces, the serial, the equipment name, the sucursal and the
            ' client.
            Assert.Equal("E" & l_str_marca & " Equipo E" & l_str_marca & " Planta " & l_str_marca & " Cliente " & l_str_marca, l_obj_ot.a_str_documento_ot)

            ' La versión anterior toma la prioridad de la solicitud y vence a las horas de respuesta de esa prioridad.
            Dim l_int_ot2 As Integer = Documento.f_int_crearOT(l_obj_sol, 2, 0, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_str_error)
            ' The same request object is reused, so the second OT is also its child.
            Assert.Equal("", l_str_error)
            Dim l_obj_ot2 As New doc_documento_ot(l_int_ot2, c_int_usuario)
            Assert.Equal(l_obj_sol.a_int_id, l_obj_ot2.a_int_id_documento)
            ' The deadline lands about eight hours from now, within 0.1 hour either side.
            Assert.InRange(l_obj_ot2.a_dat_fechaLimite_fh, Now.AddHours(7.9), Now.AddHours(8.1))

            ' Un subtipo sin estados configurados no crea la OT.
            Dim l_int_subtipo As Integer = f_int_subtipo(2, "OTX")
            ' Assert.Throws(Of Exception) requires exactly the base Exception type to be thrown,
            ' not a subclass.
            Assert.Throws(Of Exception)(Function() Documento.f_int_crearOT(l_obj_sol, l_int_subtipo, 0, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_str_error))
        End Using
    End Sub

    <Fact>
    Public Sub DOC_7_creaUnaOTPorEquipoConLosDatosDeOtra()
        ' One mark for the client, the sucursal and both serials.
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Cliente " & l_str_marca), "Sede " & l_str_marca)
        s_transicion(2, 21, 22)
        ' A template OT that is never saved. Its sucursal, client, priority, reason and workshop
        ' flag are copied to each new OT.
        Dim l_obj_datos As New doc_documento_ot(c_int_usuario)
        l_obj_datos.a_int_id_sucursal = l_int_sucursal
        ' The client is read from the sucursal, so the two stay consistent.
        l_obj_datos.a_int_id_tercero_cliente = New ter_sucursal(l_int_sucursal, c_int_usuario).a_int_id_tercero
        l_obj_datos.a_int_id_prioridadDocumento = f_int_prioridad("MEDIA", 2)
        l_obj_datos.a_str_motivoServicio = "Mantenimiento preventivo"
        l_obj_datos.a_bol_enTaller = True
        Dim l_str_error As String = ""
        Dim l_intL_ots As New List(Of Integer)
        For Each l_str_serial As String In {"A" & l_str_marca, "B" & l_str_marca}
            ' This overload also takes an equipment id, and each iteration creates a new
            ' equipment.
            l_intL_ots.Add(Documento.f_int_crearOT(l_obj_datos, 2, Datos.f_int_equipo(l_int_sucursal, l_str_serial), 0, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_str_error))
        Next

        Assert.Equal("", l_str_error)
        ' The name column has a dot, so it is quoted with backticks and aliased to documento_ot.
        Dim l_dtt As DataTable = doc_documento_ot.f_dttdoc_documento_otes("id in (" & String.Join(",", l_intL_ots) & ")", "id", "id_equipo, id_sucursal, motivoServicio, enTaller, `documento.ot` as documento_ot, id_estadoTipoDocumento", "")
        Assert.Equal(2, l_dtt.Rows.Count)
        ' One OT per equipment, ordered by id. The first one's name starts with serial A.
        Assert.NotEqual(CInt(l_dtt.Rows(0)("id_equipo")), CInt(l_dtt.Rows(1)("id_equipo")))
        Assert.StartsWith("A" & l_str_marca, l_dtt.Rows(0)("documento_ot").ToString)
        ' Both OTs take the reason, the workshop flag and state 21 from the template.
        Assert.Equal("Mantenimiento preventivo", l_dtt.Rows(1)("motivoServicio"))
        Assert.True(CBool(l_dtt.Rows(1)("enTaller")))
        Assert.Equal(21, CInt(l_dtt.Rows(1)("id_estadoTipoDocumento")))
    End Sub
#End Region

#Region "DOC-8 a DOC-10 cierre de OT"
    ''' <summary>Un parámetro de las OT para una empresa hija propia, que no alcanza a las demás pruebas.</summary>
    Private Shared Sub s_configEmpresa(ByVal p_str_eid As String, ByVal p_str_config As String, ByVal p_str_valor As String)
        ' Writes a parameter directly for the given company under module 'ots'. Unlike
        ' Datos.s_config, it deletes nothing first.
        tablas.f_dtt_ejecutarcomando("insert into gen_config (eid, modulo, config, valor, active) values ('" & p_str_eid & "', 'ots', '" & p_str_config & "', '" & p_str_valor & "', 1)")
    End Sub

    <Fact>
    Public Sub DOC_8_lasValidacionesDeCierreBloqueanOAvisan()
        ' A company id of its own, for example "01" & 482913 gives "01482913", so the cierreOT
        ' parameters here do not reach other tests.
        Dim l_str_eid As String = "01" & New Random().Next(100000, 999999)
        ' Sets the closing validations and the preliquidation subtype for that company.
        s_configEmpresa(l_str_eid, "cierreOT", "5,6,9")
        s_configEmpresa(l_str_eid, "subtipoPreliquidacionCliente", "5")
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_dbl_porcentajeCliente = 100
        ' The OT belongs to the test's company, and the client pays 100.
        Dim l_int_ot As Integer = f_int_documento(l_obj_ot, 2, 21, 0, l_str_eid)
        f_int_item(l_int_ot, f_int_catalogo("Bujía " & Datos.f_str_marca()), 4, 9)
        ' f_int_item saves lines under company 01, so they are moved to this company for checks
        ' that filter by it.
        tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set eid = '" & l_str_eid & "' where id_documento = " & l_int_ot)
        ' An exit in 61, open, hanging from the OT.
        f_int_documento(New doc_documento_salida(c_int_usuario), 7, 61, l_int_ot, l_str_eid)
        l_obj_ot = New doc_documento_ot(l_int_ot, c_int_usuario)

        ' Las validaciones configuradas en cierreOT bloquean el cierre.
        Assert.Equal("faltaequipo|faltaReporte|documentosHijosAbiertos|", OT.f_str_permitirCierreOT(l_obj_ot, "", l_str_eid, l_str_eid, True))
        ' Las demás solo avisan: líneas sin ejecutar, sin evaluación y sin flujo a la preliquidación del cliente.
        Assert.Equal("evaluacionPendientes|itemsNoValidos|errorFlujoDocumento|", OT.f_str_permitirCierreOT(l_obj_ot, "", l_str_eid, l_str_eid, False))
        ' The informational call lists what is missing in its own order, each entry ending in '|'.
        Assert.Equal("faltaReporte|evaluacionPendientes|itemsNoValidos|faltaequipo|", OT.f_str_informacionCierreOT(l_obj_ot, l_str_eid, l_str_eid))
        ' The one planned line counts as a valid item.
        Assert.Equal(1, OT.f_dtt_itemsOTValidos(l_obj_ot).Rows.Count)
        ' Cada número de cierreOT es una validación: la 10 sola no activa la 1, la del flujo.
        tablas.f_dtt_ejecutarcomando("update gen_config set valor = '10' where eid = '" & l_str_eid & "' and config = 'cierreOT'")
        ' With only 10 configured, the blocking call finds nothing to block.
        Assert.Equal("", OT.f_str_permitirCierreOT(l_obj_ot, "", l_str_eid, l_str_eid, True))
        tablas.f_dtt_ejecutarcomando("update gen_config set valor = '5,6,9' where eid = '" & l_str_eid & "' and config = 'cierreOT'")

        ' Con equipo, reporte técnico, la salida cerrada, evaluación, lo planeado ejecutado y el flujo, nada la detiene.
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Cliente " & Datos.f_str_marca()), "Sede")
        ' Adds an equipment to the OT directly in its table.
        tablas.f_dtt_ejecutarcomando("update `doc_documento.ot` set id_equipo = " & Datos.f_int_equipo(l_int_sucursal, Datos.f_str_marca()) & " where id = " & l_int_ot)
        Dim l_obj_reporte As New ort_reporteTecnico(c_int_usuario)
        Assert.Equal("", l_obj_reporte.f_strInsertar(Datos.c_str_uid, l_str_eid))
        ' A scheduling row of the report type, from one day ago, linking the technical report to
        ' the OT.
        tablas.f_dtt_ejecutarcomando("insert into ort_programacion (eid, uid, active, `id_documento.ot`, id_tipoProgramacion, id_reporteTecnico, desde_fh) values ('" & l_str_eid & "', 'lic', 1, " & l_int_ot & ", " & CInt(enu_ort_tipoProgramacion.reporte) & ", " & l_obj_reporte.a_int_id & ", now() - interval 1 day)")
        ' Moves every child of the OT to 64, which closes the exit.
        tablas.f_dtt_ejecutarcomando("update doc_documento set id_estadoTipoDocumento = 64 where id_documento = " & l_int_ot)
        tablas.f_dtt_ejecutarcomando("insert into doc_documento_evaluacion (eid, uid, active, id_documento) values ('" & l_str_eid & "', 'lic', 1, " & l_int_ot & ")")
        ' The line is fully executed: 4 of 4.
        tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set cantidadEjecutado = 4 where id_documento = " & l_int_ot)
        ' The flow rule to the preliquidation exists only in the test's company.
        s_flujo(2, 21, 5, 24, enu_replicarItems.ejecutadoAPlaneado, enu_replicarItems.ejecutadoAPlaneado, False, 0, "", l_str_eid)
        l_obj_ot = New doc_documento_ot(l_int_ot, c_int_usuario)
        ' With all conditions met, both the blocking and the warning calls return empty.
        Assert.Equal("", OT.f_str_permitirCierreOT(l_obj_ot, "", l_str_eid, l_str_eid, True))
        Assert.Equal("", OT.f_str_permitirCierreOT(l_obj_ot, "", l_str_eid, l_str_eid, False))

        ' En la empresa 01, con los parámetros de una instalación nueva: una OT que pagan cliente y
        ' distribuidor avisa por cada uno que falta el flujo a su preliquidación, hasta que existe.
        Dim l_int_subtipo As Integer = f_int_subtipo(2, "OTP")
        ' An OT in company 01 on a fresh subtype, paid 60 by the client and 40 by the distributor.
        Dim l_obj_otPagos As New doc_documento_ot(c_int_usuario)
        l_obj_otPagos.a_dbl_porcentajeCliente = 60
        l_obj_otPagos.a_dbl_porcentajeDistribuidor = 40
        l_obj_otPagos = New doc_documento_ot(f_int_documento(l_obj_otPagos, l_int_subtipo, 21), c_int_usuario)
        ' Each paying party without a flow rule adds "errorFlujoDocumento" with no separator, so
        ' the 60/40 split yields it twice back to back.
        Assert.Equal("evaluacionPendientes|faltaequipo|faltaReporte|errorFlujoDocumentoerrorFlujoDocumento|", OT.f_str_permitirCierreOT(l_obj_otPagos, "", Datos.c_str_eid, Datos.c_str_eid, False))
        ' One flow rule for the subtype clears both warnings.
        s_flujo(l_int_subtipo, 21, 5, 24, enu_replicarItems.ejecutadoAPlaneado)
        Assert.Equal("evaluacionPendientes|faltaequipo|faltaReporte|", OT.f_str_permitirCierreOT(l_obj_otPagos, "", Datos.c_str_eid, Datos.c_str_eid, False))
    End Sub

    ''' <summary>Una OT de un subtipo propio que al cerrarse crea la preliquidación (subtipo 5), del cliente con su sede y equipo, y lo que paga cada parte.</summary>
    Private Shared Function f_int_otPreliquidable(ByVal p_str_prefijo As String, ByVal p_str_marca As String, ByVal p_int_cliente As Integer, ByVal p_dbl_cliente As Double, ByVal p_dbl_distribuidor As Double) As Integer
        ' Each call makes its own OT subtype, so its flow rule to the preliquidation stays
        ' private.
        Dim l_int_subtipo As Integer = f_int_subtipo(2, p_str_prefijo)
        ' Allows subtype 5 to move from 41 to 42.
        s_transicion(5, 41, 42)
        ' Closing from 23 creates subtype 5 and moves the OT to 24, copying executed lines as
        ' planned.
        s_flujo(l_int_subtipo, 23, 5, 24, enu_replicarItems.ejecutadoAPlaneado, enu_replicarItems.ejecutadoAPlaneado)
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(p_int_cliente, "Sede " & p_str_marca)
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_tercero_cliente = p_int_cliente
        l_obj_ot.a_int_id_sucursal = l_int_sucursal
        l_obj_ot.a_int_id_equipo = Datos.f_int_equipo(l_int_sucursal, p_str_prefijo & p_str_marca)
        l_obj_ot.a_dbl_porcentajeCliente = p_dbl_cliente
        l_obj_ot.a_dbl_porcentajeDistribuidor = p_dbl_distribuidor
        ' Returns an OT in 23 with the client, sucursal, equipment and payment split already set.
        Return f_int_documento(l_obj_ot, l_int_subtipo, 23)
    End Function

    <Fact>
    Public Sub DOC_9_cierraLaOTConLasPreliquidacionesDeQuienesPagan()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_propia As Integer = Datos.f_int_tercero("Distribuidor " & l_str_marca)
        ' The client pays 70 and the distributor 30.
        Dim l_int_ot As Integer = f_int_otPreliquidable("OTC", l_str_marca, l_int_cliente, 70, 30)
        For Each l_int_item As Integer In {f_int_item(l_int_ot, f_int_catalogo("Pieza " & l_str_marca), 2, 100), f_int_item(l_int_ot, f_int_catalogo("Labor " & l_str_marca, 3), 1, 50)}
            ' Each line is made fully executed at its planned value: 2 × 100 = 200 and 1 × 50 =
            ' 50, 250 in all.
            tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set cantidadEjecutado = cantidadPlaneado, valorUnitarioEjecutado = valorUnitarioPlaneado, subtotalEjecutado = totalPlaneado, totalEjecutado = totalPlaneado where id = " & l_int_item)
        Next
        Dim l_obj_ot As New doc_documento_ot(l_int_ot, c_int_usuario)

        ' Closes the OT, passing the client and the distributor terceros that the preliquidations
        ' are made for.
        Assert.Equal("", OT.f_str_cerrarOT(l_obj_ot, -1, False, l_int_cliente, l_int_propia, c_int_usuario, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_uid, True))

        Assert.Equal(24, f_int_estado(l_int_ot))
        ' Preliquidations under the OT are ordered by id, so the client's comes first.
        Dim l_dtt_pre As DataTable = doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("id_documento=" & l_int_ot, "id", "id, id_tercero_cliente, id_subtipoDocumento, totalPlaneado", "")
        Assert.Equal(2, l_dtt_pre.Rows.Count)
        Assert.Equal(l_int_cliente, CInt(l_dtt_pre.Rows(0)("id_tercero_cliente")))
        Assert.Equal(l_int_propia, CInt(l_dtt_pre.Rows(1)("id_tercero_cliente")))
        Assert.Equal(5, CInt(l_dtt_pre.Rows(0)("id_subtipoDocumento")))
        ' 250 × 0.70 = 175 for the client and 250 × 0.30 = 75 for the distributor, compared to six
        ' decimals.
        Assert.Equal(175, CDbl(l_dtt_pre.Rows(0)("totalPlaneado")), 6)
        Assert.Equal(75, CDbl(l_dtt_pre.Rows(1)("totalPlaneado")), 6)
        ' Closing writes one trace row, with code cierreOT, for the OT's equipment.
        Dim l_dtt_traza As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_documento=" & l_int_ot & " and trazabilidad_codigo='cierreOT'", "", "id_equipo", "")
        Assert.Equal(1, l_dtt_traza.Rows.Count)
        Assert.Equal(l_obj_ot.a_int_id_equipo, CInt(l_dtt_traza.Rows(0)("id_equipo")))
    End Sub

    ''' <summary>Un tempario que factura todo, aunque el último de la OT no lo haga, deja en la preliquidación solo las líneas con catálogo.</summary>
    <Fact>
    Public Sub DOC_9_conUnTemparioQueFacturaTodoQuitaLasLineasSinCatalogo()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cliente As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_ot As Integer = f_int_otPreliquidable("OTT", l_str_marca, l_int_cliente, 100, 0)
        ' The inner call runs first and makes a category; the screw line is then created under it.
        f_int_item(l_int_ot, f_int_catalogo("Tornillo " & l_str_marca), 1, 5, 0, 0, f_int_item(l_int_ot, 0, 1, 0))
        ' Two temparios, one for each facturaTodo value, each with its own root category and one
        ' part under it.
        For Each l_bol_facturaTodo As Boolean In {True, False}
            Dim l_obj_tempario As New cat_catalogo_tempario(c_int_usuario)
            l_obj_tempario.a_str_catalogo = "Tempario " & l_bol_facturaTodo & " " & l_str_marca
            l_obj_tempario.a_int_id_tipoCatalogo = enu_tipoCatalogo.Temparios
            l_obj_tempario.a_dbl_precioVenta = 100
            l_obj_tempario.a_bol_facturaTodo = l_bol_facturaTodo
            Assert.Equal("", l_obj_tempario.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
            Dim l_int_raiz As Integer = f_int_item(l_int_ot, 0, 1, 0)
            f_int_item(l_int_ot, f_int_catalogo("Pieza " & l_bol_facturaTodo & " " & l_str_marca), 1, 10, 0, 0, l_int_raiz)
            ' The tempario is attached to its root category line by a direct insert into the
            ' backtick-quoted table.
            tablas.f_dtt_ejecutarcomando("insert into `doc_documento_catalogo.tempario` (eid, active, id_documento, id_itemDocumento, `id_catalogo.tempario`) values ('01', 1, " & l_int_ot & ", " & l_int_raiz & ", " & l_obj_tempario.a_int_id & ")")
        Next
        ' Every line of the OT is made fully executed at its planned value.
        tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set cantidadEjecutado = cantidadPlaneado, valorUnitarioEjecutado = valorUnitarioPlaneado, subtotalEjecutado = totalPlaneado, totalEjecutado = totalPlaneado where id_documento = " & l_int_ot)

        Assert.Equal("", OT.f_str_cerrarOT(New doc_documento_ot(l_int_ot, c_int_usuario), -1, False, l_int_cliente, l_int_cliente, c_int_usuario, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_uid, True))

        ' The first preliquidation under the OT, by id.
        Dim l_int_pre As Integer = CInt(doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("id_documento=" & l_int_ot, "id", "id", "").Rows(0)(0))
        Dim l_dtt As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_int_pre, "id", "id_catalogo", "")
        Assert.NotEqual(0, l_dtt.Rows.Count)
        ' Every active line has a nonzero catalog, so no category lines reach the preliquidation.
        Assert.All(l_dtt.Rows.Cast(Of DataRow), Sub(r) Assert.NotEqual(0, CInt(r(0))))
    End Sub

    <Fact>
    Public Sub DOC_10_cierraVariasOTsEnUnaSolaPreliquidacion()
        ' The same idempotent validation procedure as in DOC_1.
        tablas.f_dtt_ejecutarcomando("create procedure if not exists val_docConItems(p_id INT, p_eid VARCHAR(20), p_usuario INT) select case when (select count(*) from doc_itemDocumento where id_documento = p_id and active = 1) = 0 then 'sinItems' else '' end as mensaje")
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_subtipo As Integer = f_int_subtipo(2, "OTM")
        ' A flow rule from 23 to subtype 5 moving to 24, and a transition whose name carries the
        ' validation.
        s_flujo(l_int_subtipo, 23, 5, 24, enu_replicarItems.ejecutadoAPlaneado, enu_replicarItems.ejecutadoAPlaneado)
        s_transicion(l_int_subtipo, 23, 24, "Cerrar val_docConItems")
        ' The target preliquidation: subtype 5 in state 41, with no parent.
        Dim l_int_pre As Integer = f_int_cotizacion(0, New Random().Next(100000, 999999), 1, 5, 41)
        Dim l_intL_ots As New List(Of Integer)
        For i As Integer = 1 To 3
            Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
            l_obj_ot.a_dbl_porcentajeCliente = 100
            Dim l_int_ot As Integer = f_int_documento(l_obj_ot, l_int_subtipo, 23)
            ' La última no tiene líneas: la validación de su cierre la rechaza.
            If i < 3 Then
                ' Lines of quantity i at 100: 1 × 100 for the first OT and 2 × 100 for the second.
                Dim l_int_item As Integer = f_int_item(l_int_ot, f_int_catalogo("Revisión " & i & " " & l_str_marca, 3), i, 100)
                ' Only the executed quantity and unit value are set, not the executed totals.
                tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set cantidadEjecutado = cantidadPlaneado, valorUnitarioEjecutado = valorUnitarioPlaneado where id = " & l_int_item)
            End If
            l_intL_ots.Add(l_int_ot)
        Next
        ' A table of report links with the two columns the call expects. This test only supplies
        ' it.
        Dim l_dtt_reportes As New DataTable
        l_dtt_reportes.Columns.Add("idOT", GetType(Integer))
        l_dtt_reportes.Columns.Add("URL_reporte", GetType(String))

        ' The first two OTs close. The third OT's validation error comes back as the result,
        ' without undoing the other two.
        Assert.Equal("val_sinItems", Documento.f_str_replicarItemsCierreMasivoOTS(l_int_pre, String.Join(",", l_intL_ots), "Cierre del mes", c_int_usuario, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_eid, Datos.c_str_uid, l_dtt_reportes))

        ' The OT without lines stays in 23.
        Assert.Equal(23, f_int_estado(l_intL_ots(2)))
        For Each l_int_ot As Integer In l_intL_ots.Take(2)
            Assert.Equal(24, f_int_estado(l_int_ot))
            Assert.Equal("Cierre del mes", f_dtt_historico(l_int_ot).Rows(0)("notas"))
            ' Cada OT queda como una cabecera con sus líneas debajo.
            Dim l_dtt_cabecera As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_int_pre & " and itemDocumento='OTM - " & New doc_documento(l_int_ot, c_int_usuario).a_int_documento_numero & "'", "", "id", "")
            ' Each closed OT becomes one header line named with the subtype prefix and its number,
            ' with one line under it.
            Assert.Equal(1, l_dtt_cabecera.Rows.Count)
            Assert.Equal(1, doc_itemDocumento.f_dttdoc_itemDocumentos("id_itemDocumento_superior=" & CInt(l_dtt_cabecera.Rows(0)("id")), "", "id", "").Rows.Count)
        Next
        ' 1 × 100 + 2 × 100 = 300 on the preliquidation.
        Assert.Equal(300, New doc_documento(l_int_pre, c_int_usuario).a_dbl_totalPlaneado)
    End Sub
#End Region

#Region "DOC-11 a DOC-14 inventario"
    <Fact>
    Public Sub DOC_11_entregaUnaRequisicionDesdeUnaBodega()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' A fresh exit subtype that moves from 61 to 64.
        Dim l_int_subtipoSalida As Integer = f_int_subtipo(6, "RSE")
        s_transicion(l_int_subtipoSalida, 61, 64)
        ' Creating that exit from a requisition in 31 copies planned lines and moves the
        ' requisition to 33.
        s_flujo(3, 31, l_int_subtipoSalida, 33, enu_replicarItems.planeadoAPlaneado)
        Dim l_int_cat1 As Integer = f_int_catalogo("Aceite " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Grasa " & l_str_marca)
        ' Con manejo de almacén, la línea de un ítem sin existencias que no se entrega no impide entregar las demás.
        Datos.s_config("catalogo", "manejaAlmacen", "1")
        Dim l_int_cat3 As Integer = f_int_catalogo("Filtro " & l_str_marca)
        ' Seeds 10 units at cost 5, 10 at cost 8, and 0 of the filter at cost 6.
        Dim l_int_bodega As Integer = f_int_bodega(False, l_int_cat1, 10, 5, l_int_cat2, 10, 8, l_int_cat3, 0, 6)
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 23)
        Dim l_int_itemOT1 As Integer = f_int_item(l_int_ot, l_int_cat1, 2, 12)
        Dim l_int_itemOT2 As Integer = f_int_item(l_int_ot, l_int_cat2, 3, 15)
        Dim l_obj_rq As New doc_documento_requisicion(c_int_usuario)
        ' The requisition is inserted directly, in 31, under the OT.
        l_obj_rq.a_int_id_subtipoDocumento = enu_subTipoDocumento.requisicion
        l_obj_rq.a_int_id_estadoTipoDocumento = 31
        l_obj_rq.a_int_id_documento = l_int_ot
        l_obj_rq.a_str_documento_requisicion = "Repuestos " & l_str_marca
        Assert.Equal("", l_obj_rq.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id", GetType(Integer))
        l_dtt.Columns.Add("entregar", GetType(Double))
        ' The delivery table holds each requisition line's id and the amount to deliver: 2 of 2
        ' and 1 of 3. These lines point to the OT lines.
        l_dtt.Rows.Add(f_int_item(l_obj_rq.a_int_id, l_int_cat1, 2, 12, 0, l_int_itemOT1), 2)
        l_dtt.Rows.Add(f_int_item(l_obj_rq.a_int_id, l_int_cat2, 3, 15, 0, l_int_itemOT2), 1)
        ' A third line, from the bodega with no stock, that is left out of the delivery table.
        f_int_item(l_obj_rq.a_int_id, l_int_cat3, 1, 6, l_int_bodega)
        ' A second user who receives the goods.
        Dim l_int_recibe As Integer = Datos.f_int_usuario("recibe_" & l_str_marca)

        ' Delivers from the bodega, with observations and a code.
        Assert.Equal("", Documento.f_str_entregarRQ(l_obj_rq.a_int_id, l_int_subtipoSalida, l_dtt, l_int_bodega, "Entrega parcial", "E-1", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_int_recibe))

        Dim l_dtt_salida As DataTable = doc_documento_salida.f_dttdoc_documento_salidas("id_documento=" & l_obj_rq.a_int_id, "", "id, id_estadoTipoDocumento, id_usuario_recibe, observaciones", "")
        Assert.Equal(1, l_dtt_salida.Rows.Count)
        Dim l_int_salida As Integer = CInt(l_dtt_salida.Rows(0)("id"))
        Assert.Equal(64, CInt(l_dtt_salida.Rows(0)("id_estadoTipoDocumento")))
        Assert.Equal(l_int_recibe, CInt(l_dtt_salida.Rows(0)("id_usuario_recibe")))
        Assert.Equal("Entrega parcial", l_dtt_salida.Rows(0)("observaciones"))
        Dim l_dtt_items As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_int_salida, "id", "cantidadPlaneado, cantidadEjecutado, id_bodega", "")
        ' The exit has only the two delivered lines.
        Assert.Equal(2, l_dtt_items.Rows.Count)
        ' The second line records 1 executed, a partial delivery. The first line takes the bodega
        ' passed to the call.
        Assert.Equal(1, CDbl(l_dtt_items.Rows(1)("cantidadEjecutado")))
        Assert.Equal(l_int_bodega, CInt(l_dtt_items.Rows(0)("id_bodega")))
        ' 10 − 2 = 8 and 10 − 1 = 9.
        Assert.Equal(8, f_dbl_existencia(l_int_cat1, l_int_bodega))
        Assert.Equal(9, f_dbl_existencia(l_int_cat2, l_int_bodega))
        ' Two state changes are recorded on the exit.
        Assert.Equal(2, f_dtt_historico(l_int_salida).Rows.Count)
    End Sub

    <Fact>
    Public Sub DOC_11_sinFlujoHaciaLaSalidaNoSeEntrega()
        Dim l_obj_rq As New doc_documento_requisicion(c_int_usuario)
        l_obj_rq.a_int_id_subtipoDocumento = enu_subTipoDocumento.requisicion
        ' A requisition in 32 with no parent.
        l_obj_rq.a_int_id_estadoTipoDocumento = 32
        Assert.Equal("", l_obj_rq.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id", GetType(Integer))
        l_dtt.Columns.Add("entregar", GetType(Double))
        Dim l_int_subtipoSalida As Integer = f_int_subtipo(6, "RSN")
        ' The shorter overload. The error starts with errorFlujoDocumento, hence StartsWith, and
        ' no child is created.
        Assert.StartsWith("errorFlujoDocumento", Documento.f_str_entregarRQ(l_obj_rq.a_int_id, l_int_subtipoSalida, l_dtt, 0, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))
        Assert.Equal(0, doc_documento.f_dttdoc_documentos("id_documento=" & l_obj_rq.a_int_id, "", "id", "").Rows.Count)
    End Sub

    <Fact>
    Public Sub DOC_12_recibeUnaOrdenDeCompraEnUnaBodega()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' A fresh entry subtype that moves from 51 to 54.
        Dim l_int_subtipoEntrada As Integer = f_int_subtipo(5, "ENR")
        s_transicion(l_int_subtipoEntrada, 51, 54)
        ' Creating it from an order in 72 copies planned lines and leaves the order in 72.
        s_flujo(8, 72, l_int_subtipoEntrada, 72, enu_replicarItems.planeadoAPlaneado)
        Dim l_int_cat1 As Integer = f_int_catalogo("Cable " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Tubo " & l_str_marca)
        ' Only the cable has stock: 1 unit at cost 20.
        Dim l_int_bodega As Integer = f_int_bodega(False, l_int_cat1, 1, 20)
        Dim l_obj_oc As New doc_documento_ordenCompra(c_int_usuario)
        l_obj_oc.a_str_documento_ordenCompra = "Compra " & l_str_marca
        l_obj_oc.a_str_asunto = "Reposición"
        Dim l_int_oc As Integer = f_int_documento(l_obj_oc, 8, 72)
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id", GetType(Integer))
        ' Columns for the amount to receive and the storage location of each line.
        l_dtt.Columns.Add("recibir", GetType(Double))
        l_dtt.Columns.Add("localizacion", GetType(String))
        l_dtt.Rows.Add(f_int_item(l_int_oc, l_int_cat1, 5, 20), 5, "Estante A")
        l_dtt.Rows.Add(f_int_item(l_int_oc, l_int_cat2, 2, 30), 2, "Estante B")

        ' Receives the order into the bodega, with observations and a code.
        Assert.Equal("", Documento.f_str_recibirOC(l_int_oc, l_int_subtipoEntrada, l_dtt, l_int_bodega, "Llegó completo", "F-77", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))

        Dim l_dtt_entrada As DataTable = doc_documento_entrada.f_dttdoc_documento_entradas("id_documento=" & l_int_oc, "", "id, id_estadoTipoDocumento, asunto, observaciones, documento_codigo", "")
        Assert.Equal(1, l_dtt_entrada.Rows.Count)
        Assert.Equal(54, CInt(l_dtt_entrada.Rows(0)("id_estadoTipoDocumento")))
        ' The entry takes the order's subject and stores the given code.
        Assert.Equal("Reposición", l_dtt_entrada.Rows(0)("asunto"))
        Assert.Equal("F-77", l_dtt_entrada.Rows(0)("documento_codigo"))
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & CInt(l_dtt_entrada.Rows(0)("id")), "", "id", "").Rows.Count)
        ' 1 + 5 = 6 cables. The tubes get a new row of 2, and the location is saved on the
        ' existence.
        Assert.Equal(6, f_dbl_existencia(l_int_cat1, l_int_bodega))
        Assert.Equal(2, f_dbl_existencia(l_int_cat2, l_int_bodega))
        Assert.Equal("Estante A", cat_catalogo_bodega.f_dttcat_catalogo_bodegas("id_catalogo=" & l_int_cat1 & " and id_bodega=" & l_int_bodega, "", "localizacion", "").Rows(0)(0))
        ' Recibida toda, la orden de compra queda cerrada.
        Assert.Equal(5, New doc_itemDocumento(CInt(l_dtt.Rows(0)("id")), c_int_usuario).a_dbl_cantidadEjecutado)
        ' Once every line is fully received, the order moves to 74.
        Assert.Equal(74, f_int_estado(l_int_oc))
    End Sub

    <Fact>
    Public Sub DOC_13_creaLaEntradaATallerDeUnaOTConSuTraza()
        Dim l_str_marca As String = Datos.f_str_marca()
        ' A fresh OT subtype.
        Dim l_int_subtipoOT As Integer = f_int_subtipo(2, "OTE")
        ' Allows subtype 14 to move from 51 to 54.
        s_transicion(14, 51, 54)
        ' Creating subtype 14 from that OT in 22 moves the OT to 23, without copying lines or
        ' activities.
        s_flujo(l_int_subtipoOT, 22, 14, 23, enu_replicarItems.noReplica, enu_replicarItems.noReplica)
        Dim l_int_tercero As Integer = Datos.f_int_tercero("Cliente " & l_str_marca)
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(l_int_tercero, "Sede " & l_str_marca)
        ' The equipment starts with an hour-meter reading of 120.
        Dim l_int_equipo As Integer = Datos.f_int_equipo(l_int_sucursal, "T" & l_str_marca, 120)
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_int_id_equipo = l_int_equipo
        Dim l_int_ot As Integer = f_int_documento(l_obj_ot, l_int_subtipoOT, 22)
        Dim l_strL_contactos As New List(Of String)
        For i As Integer = 1 To 2
            Dim l_obj_contacto As New ter_contacto(c_int_usuario)
            l_obj_contacto.a_str_contacto = "Contacto " & i
            l_obj_contacto.a_int_id_tercero = l_int_tercero
            Assert.Equal("", l_obj_contacto.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
            l_strL_contactos.Add(l_obj_contacto.a_int_id.ToString)
        Next

        ' Form fields passed by position: "321" is the number, "14" the subtype, and the date five
        ' minutes ago. The contacts are joined with commas.
        Dim l_strV As String() = Documento.f_str_crearDocumentoEntrada(l_int_ot, "Ingreso a taller", "604", "Calle 9", "Reparación", "Golpe en el chasís", "Ana", "-1", "-1", l_int_sucursal.ToString,
                                                                       "", "321", "", "", "", "", "", "", "", Now.AddMinutes(-5).ToString("yyyy-MM-dd HH:mm"), "", "", "", "14", l_int_tercero.ToString, "-1", "-1", "-1", "1", "-1", "-1",
                                                                       "False", 0, String.Join(",", l_strL_contactos), c_int_usuario, Datos.c_str_eid, Datos.c_str_uid).Split("|"c)

        Assert.Equal("OK", l_strV(0))
        ' The returned code is the prefix joined to the number given.
        Assert.Equal("ET-321", l_strV(2))
        Dim l_obj_entrada As New doc_documento_entrada(CInt(l_strV(1)), c_int_usuario)
        Assert.Equal(l_int_ot, l_obj_entrada.a_int_id_documento)
        Assert.Equal(51, l_obj_entrada.a_int_id_estadoTipoDocumento)
        Assert.Equal("Golpe en el chasís", l_obj_entrada.a_str_observaciones)
        Assert.Equal(2, doc_documento_contacto.f_dttdoc_documento_contactos("active=1 and id_documento=" & l_obj_entrada.a_int_id, "", "id", "").Rows.Count)
        ' One trace row for the entry, with the equipment.
        Dim l_dtt_traza As DataTable = equ_trazabilidad.f_dttequ_trazabilidades("id_documento=" & l_obj_entrada.a_int_id, "", "id_equipo, horometro, id_sucursal", "")
        Assert.Equal(1, l_dtt_traza.Rows.Count)
        Assert.Equal(l_int_equipo, CInt(l_dtt_traza.Rows(0)("id_equipo")))
        Assert.Equal(1, f_dtt_historico(l_obj_entrada.a_int_id).Rows.Count)
        ' The parent OT moved from 22 to 23.
        Assert.Equal(23, f_int_estado(l_int_ot))

        ' Una fecha futura no se acepta.
        Assert.Equal("fechaInvalida", Documento.f_str_crearDocumentoEntrada(l_int_ot, "Ingreso", "", "", "", "", "", "-1", "-1", "-1", "", "", "", "", "", "", "", "", "", Now.AddDays(1).ToString("yyyy-MM-dd"), "", "", "", "14", "-1", "-1", "-1", "-1", "1", "-1", "-1",
                                                                            "False", 0, "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))
    End Sub

    <Fact>
    Public Sub DOC_13_alRecibirEnOtraMonedaConvierteElTotalDeLaOrden()
        ' A fresh entry subtype with the same transition and flow rule as DOC_12.
        Dim l_int_subtipoEntrada As Integer = f_int_subtipo(5, "ENM")
        s_transicion(l_int_subtipoEntrada, 51, 54)
        s_flujo(8, 72, l_int_subtipoEntrada, 72, enu_replicarItems.planeadoAPlaneado)
        ' A currency with exchange rate 4000.
        Dim l_obj_moneda As New gen_moneda(c_int_usuario)
        l_obj_moneda.a_str_abreviatura = "USD"
        l_obj_moneda.a_dbl_cambio = 4000
        Assert.Equal("", l_obj_moneda.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_obj_oc As New doc_documento_ordenCompra(c_int_usuario)
        Dim l_int_oc As Integer = f_int_documento(l_obj_oc, 8, 72)
        f_int_item(l_int_oc, f_int_catalogo("Válvula " & Datos.f_str_marca()), 2, 100)
        f_int_item(l_int_oc, f_int_catalogo("Empaque " & Datos.f_str_marca()), 1, 50)
        ' Totals the order: 2 × 100 + 1 × 50 = 250.
        Documento.f_str_totalizarDocumento(l_int_oc, True, Datos.c_str_eid, c_int_usuario)
        Dim l_obj_entrada As doc_documento_entrada = Nothing

        ' Passes the order, the subtype, the currency and state 51. l_obj_entrada is returned by
        ' reference.
        Dim l_str As String = Documento.f_str_crearDocumentoEntradaRecibir(l_int_oc, "Recibo", "", "", "", "", "", c_int_usuario, 0, 0, "", "12", "", "", "", "", "", "", "", Now.ToString("yyyy-MM-dd HH:mm:ss"), "", "", "",
                                                                          l_int_subtipoEntrada, 0, l_int_oc, 0, 0, l_obj_moneda.a_int_id, 51, 0, "False", 0, "", c_int_usuario, Datos.c_str_eid, Datos.c_str_uid, l_obj_entrada)

        ' The result is "OK|id|prefix-number", with number 12.
        Assert.Equal("OK|" & l_obj_entrada.a_int_id & "|ENM-12", l_str)
        Dim l_obj_guardada As New doc_documento_entrada(l_obj_entrada.a_int_id, c_int_usuario)
        Assert.Equal(1, l_obj_guardada.a_int_id_moneda)
        ' 250 × 4000 = 1,000,000, stored with currency 1.
        Assert.Equal(1000000, l_obj_guardada.a_dbl_subtotal)
        Assert.Equal(1000000, l_obj_guardada.a_dbl_total)
        ' This creation moves no state, so there is no history row.
        Assert.Equal(0, f_dtt_historico(l_obj_entrada.a_int_id).Rows.Count)
    End Sub

    <Fact>
    Public Sub DOC_14_entregaRepuestosAUnaOTDesdeLaBodega()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_subtipoOT As Integer = f_int_subtipo(2, "OTR")
        ' Exits of subtype 7 can move from 61 to 64.
        s_transicion(7, 61, 64)
        ' Creating an exit from an OT in 22 keeps the OT in 22.
        s_flujo(l_int_subtipoOT, 22, 7, 22, enu_replicarItems.planeadoAPlaneado)
        Dim l_int_cat1 As Integer = f_int_catalogo("Pastilla " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Disco " & l_str_marca)
        ' Seeds 6 pads at cost 30 and 3 discs at cost 90.
        Dim l_int_bodega As Integer = f_int_bodega(False, l_int_cat1, 6, 30, l_int_cat2, 3, 90)
        Dim l_obj_ot As New doc_documento_ot(c_int_usuario)
        l_obj_ot.a_str_motivoServicio = "Frenos"
        Dim l_int_ot As Integer = f_int_documento(l_obj_ot, l_int_subtipoOT, 22)
        Dim l_dtt As New DataTable
        ' All four columns are typed Double, the ids included.
        For Each l_str_columna As String In {"id_bodega", "id_catalogo", "id_centroCosto", "cantidad"}
            l_dtt.Columns.Add(l_str_columna, GetType(Double))
        Next
        ' One row per part: bodega, catalog, cost centre 0 and quantity.
        l_dtt.Rows.Add(l_int_bodega, l_int_cat1, 0, 4)
        l_dtt.Rows.Add(l_int_bodega, l_int_cat2, 0, 2)

        ' Creates the exit with these lines and delivers it.
        Assert.Equal("", New Documento().f_str_ejecutarRepuestos(l_int_ot, l_dtt, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))

        Dim l_dtt_salida As DataTable = doc_documento_salida.f_dttdoc_documento_salidas("id_documento=" & l_int_ot, "", "id, id_estadoTipoDocumento, asunto, observaciones", "")
        Assert.Equal(1, l_dtt_salida.Rows.Count)
        Dim l_int_salida As Integer = CInt(l_dtt_salida.Rows(0)("id"))
        Assert.Equal(64, CInt(l_dtt_salida.Rows(0)("id_estadoTipoDocumento")))
        ' The OT's reason becomes the exit's observations.
        Assert.Equal("Frenos", l_dtt_salida.Rows(0)("observaciones"))
        Assert.Equal(2, doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and id_documento=" & l_int_salida, "", "id", "").Rows.Count)
        ' 6 − 4 = 2 and 3 − 2 = 1.
        Assert.Equal(2, f_dbl_existencia(l_int_cat1, l_int_bodega))
        Assert.Equal(1, f_dbl_existencia(l_int_cat2, l_int_bodega))
        Assert.Equal(2, f_dtt_historico(l_int_salida).Rows.Count)

        ' Sin flujo de la OT hacia la salida no se entrega nada.
        Dim l_int_ot2 As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), l_int_subtipoOT, 21)
        ' The OT in 21 has no flow rule, so the call returns errorFlujoDocumento and stock stays
        ' at 2.
        Assert.Equal("errorFlujoDocumento", New Documento().f_str_ejecutarRepuestos(l_int_ot2, l_dtt, c_int_usuario, Datos.c_str_eid, Datos.c_str_uid))
        Assert.Equal(2, f_dbl_existencia(l_int_cat1, l_int_bodega))
    End Sub
#End Region

#Region "DOC-15 y DOC-16 ítems"
    <Fact>
    Public Sub DOC_15_guardaLasLineasConPreciosDescuentosYTotales()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_repuesto As Integer = f_int_catalogo("Repuesto " & l_str_marca)
        ' 10 units at cost 40, with red exits allowed.
        Dim l_int_bodega As Integer = f_int_bodega(True, l_int_repuesto, 10, 40)
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        ' Una categoría (sin catálogo) agrupa las dos líneas.
        Dim l_int_categoria As Integer = f_int_item(l_int_ot, 0, 1, 0)
        ' A stock line of 2 × 100 and a service line of 1 × 50, both under the category.
        Dim l_int_item1 As Integer = f_int_item(l_int_ot, l_int_repuesto, 2, 100, l_int_bodega, 0, l_int_categoria)
        Dim l_int_item2 As Integer = f_int_item(l_int_ot, f_int_catalogo("Servicio " & l_str_marca, 3), 1, 50, 0, 0, l_int_categoria)
        ' La página carga la grilla del documento, el usuario la edita y la guarda.
        Dim l_dtt As DataTable = Documento.f_dtt_validarDatos(New doc_documento(l_int_ot, c_int_usuario), c_int_usuario, Nothing, Datos.c_str_eid, Datos.c_str_uid, False)
        ' The grid has three rows: the category and its two lines.
        Assert.Equal(3, l_dtt.Rows.Count)
        ' Sets 19% tax and quantity 3 on the stock line, and a 10 discount on the service line.
        Dim l_dtr1 As DataRow = l_dtt.Select("id=" & l_int_item1)(0)
        l_dtr1("porciva") = 19
        l_dtr1("cantidad") = 3
        Dim l_dtr2 As DataRow = l_dtt.Select("id=" & l_int_item2)(0)
        l_dtr2("descuento") = 10

        ' Saves the edited grid for an OT.
        Assert.Equal("", Documento.f_str_guardarDetalleDocumento(l_dtt, l_int_ot, Datos.c_str_uid, Datos.c_str_eid, c_int_usuario, Global.capadatos.Enumerados.enu_tipoDocumento.ot))

        Dim l_obj_item1 As New doc_itemDocumento(l_int_item1, c_int_usuario)
        Assert.Equal(3, l_obj_item1.a_dbl_cantidadPlaneado)
        ' 3 × 100 = 300 plus 19% tax, 57, gives 357. The cost is 3 × 40 = 120 from the bodega.
        Assert.Equal(300, l_obj_item1.a_dbl_subtotalPlaneado)
        Assert.Equal(19, l_obj_item1.a_dbl_porciva)
        Assert.Equal(57, l_obj_item1.a_dbl_ivaPlaneado)
        Assert.Equal(357, l_obj_item1.a_dbl_totalPlaneado)
        Assert.Equal(120, l_obj_item1.a_dbl_costoPlaneado)
        Dim l_obj_item2 As New doc_itemDocumento(l_int_item2, c_int_usuario)
        ' 10% of 50 is 5, leaving 45.
        Assert.Equal(5, l_obj_item2.a_dbl_dtoPlaneado)
        Assert.Equal(45, l_obj_item2.a_dbl_totalPlaneado)
        ' The category sums its lines: 357 + 45 = 402. The document carries 57 tax, 120 cost and
        ' 402 total.
        Assert.Equal(402, New doc_itemDocumento(l_int_categoria, c_int_usuario).a_dbl_totalPlaneado)
        Dim l_obj_ot As New doc_documento(l_int_ot, c_int_usuario)
        Assert.Equal(57, l_obj_ot.a_dbl_ivaPlaneado)
        Assert.Equal(120, l_obj_ot.a_dbl_costoPlaneado)
        Assert.Equal(402, l_obj_ot.a_dbl_totalPlaneado)
    End Sub

    <Fact>
    Public Sub DOC_15_copiaLineasDelPadreYUnaRequisicionNoLlevaServicios()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_cat1 As Integer = f_int_catalogo("Manguera " & l_str_marca)
        Dim l_int_cat2 As Integer = f_int_catalogo("Abrazadera " & l_str_marca)
        ' 5 hoses at cost 7 and 5 clamps at cost 2.
        Dim l_int_bodega As Integer = f_int_bodega(True, l_int_cat1, 5, 7, l_int_cat2, 5, 2)
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        Dim l_int_itemOT1 As Integer = f_int_item(l_int_ot, l_int_cat1, 2, 30, l_int_bodega)
        Dim l_int_itemOT2 As Integer = f_int_item(l_int_ot, l_int_cat2, 4, 5, l_int_bodega)
        ' An exit in 61 under the OT.
        Dim l_int_salida As Integer = f_int_documento(New doc_documento_salida(c_int_usuario), 7, 61, l_int_ot)

        ' Copies each OT line into the exit, pointing back to it.
        Dim l_int_nuevo1 As Integer = Documento.f_int_crearItemDocumento(l_int_itemOT1, 0, l_int_salida, Datos.c_str_uid, Datos.c_str_eid, c_int_usuario)
        Dim l_int_nuevo2 As Integer = Documento.f_int_crearItemDocumento(l_int_itemOT2, 0, l_int_salida, Datos.c_str_uid, Datos.c_str_eid, c_int_usuario)

        Dim l_obj_nuevo As New doc_itemDocumento(l_int_nuevo1, c_int_usuario)
        Assert.Equal(l_int_salida, l_obj_nuevo.a_int_id_documento)
        Assert.Equal(l_int_itemOT1, l_obj_nuevo.a_int_id_itemDocumento)
        ' 2 × 30 = 60, with cost 2 × 7 = 14. The exit totals 60 + 4 × 5 = 80.
        Assert.Equal(60, l_obj_nuevo.a_dbl_totalPlaneado)
        Assert.Equal(14, l_obj_nuevo.a_dbl_costoPlaneado)
        Assert.Equal(l_int_itemOT2, New doc_itemDocumento(l_int_nuevo2, c_int_usuario).a_int_id_itemDocumento)
        Assert.Equal(80, New doc_documento(l_int_salida, c_int_usuario).a_dbl_totalPlaneado)

        ' Una requisición solo pide elementos de inventario.
        Dim l_obj_rq As New doc_documento_requisicion(c_int_usuario)
        ' The requisition is inserted directly under the OT.
        l_obj_rq.a_int_id_subtipoDocumento = enu_subTipoDocumento.requisicion
        l_obj_rq.a_int_id_estadoTipoDocumento = 31
        l_obj_rq.a_int_id_documento = l_int_ot
        Assert.Equal("", l_obj_rq.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_int_rq As Integer = l_obj_rq.a_int_id
        Dim l_obj_item As New doc_itemDocumento(c_int_usuario)
        l_obj_item.a_int_id_documento = l_int_rq
        ' The line uses an activity (type 3) catalog.
        l_obj_item.a_int_id_catalogo = f_int_catalogo("Mano de obra " & l_str_marca, 3)
        l_obj_item.a_dbl_cantidadPlaneado = 1
        ' Saving the activity line into a requisition is refused, and nothing is stored.
        Assert.Equal("elementoNoAfectaInventario", Documento.f_str_guardarItemDocumento(l_obj_item, True, Datos.c_str_uid, Datos.c_str_eid, c_int_usuario))
        Assert.Equal(0, doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & l_int_rq, "", "id", "").Rows.Count)
    End Sub

    <Fact>
    Public Sub DOC_16_eliminaUnaCategoriaConSusLineasYRecalculaElTotal()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        ' A category holding 2 × 10 and 1 × 5, plus a standalone line of 3 × 4.
        Dim l_int_categoria As Integer = f_int_item(l_int_ot, 0, 1, 0)
        Dim l_int_item1 As Integer = f_int_item(l_int_ot, f_int_catalogo("Cable " & l_str_marca), 2, 10, 0, 0, l_int_categoria)
        Dim l_int_item2 As Integer = f_int_item(l_int_ot, f_int_catalogo("Conector " & l_str_marca), 1, 5, 0, 0, l_int_categoria)
        Dim l_int_ejecutado As Integer = f_int_item(l_int_ot, f_int_catalogo("Fusible " & l_str_marca), 3, 4)
        ' Marks one unit of the standalone line as executed.
        tablas.f_dtt_ejecutarcomando("update doc_itemDocumento set cantidadEjecutado = 1 where id = " & l_int_ejecutado)

        ' Deleting the category also deactivates both lines under it.
        Assert.Equal("", Documento.f_str_eliminarItemDocumento(New doc_itemDocumento(l_int_categoria, c_int_usuario), c_int_usuario))

        For Each l_int_id As Integer In {l_int_categoria, l_int_item1, l_int_item2}
            Assert.False(New doc_itemDocumento(l_int_id, c_int_usuario).a_bol_active)
        Next
        ' Only the fuse remains: 3 × 4 = 12. The category's 25 is gone.
        Assert.Equal(12, New doc_documento(l_int_ot, c_int_usuario).a_dbl_totalPlaneado)
        ' Una línea con algo ejecutado no se elimina, ni una que no existe.
        Assert.Equal("noEliminaXelementoEjecutado", Documento.f_str_eliminarItemDocumento(New doc_itemDocumento(l_int_ejecutado, c_int_usuario), c_int_usuario))
        ' The line with executed quantity stays active.
        Assert.True(New doc_itemDocumento(l_int_ejecutado, c_int_usuario).a_bol_active)
        ' An unsaved item has id 0 and gets this message.
        Assert.Equal("no se puede eliminar el item 0", Documento.f_str_eliminarItemDocumento(New doc_itemDocumento(c_int_usuario), c_int_usuario))
    End Sub

    <Fact>
    Public Sub DOC_16_desactivaLasFilasDeLaGrillaYLasCategoriasQueQuedanVacias()
        Dim l_str_marca As String = Datos.f_str_marca()
        Dim l_int_ot As Integer = f_int_documento(New doc_documento_ot(c_int_usuario), 2, 21)
        ' A category with two lines under it.
        Dim l_int_categoria As Integer = f_int_item(l_int_ot, 0, 1, 0)
        Dim l_int_item1 As Integer = f_int_item(l_int_ot, f_int_catalogo("Lámpara " & l_str_marca), 2, 10, 0, 0, l_int_categoria)
        Dim l_int_item2 As Integer = f_int_item(l_int_ot, f_int_catalogo("Balasto " & l_str_marca), 1, 5, 0, 0, l_int_categoria)
        ' A location linked to the first line, which must be deactivated with it.
        Dim l_obj_localizacion As New gen_localizacion_itemDocumento(c_int_usuario)
        l_obj_localizacion.a_int_id_itemDocumento = l_int_item1
        Assert.Equal("", l_obj_localizacion.f_strInsertar(Datos.c_str_uid, Datos.c_str_eid))
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id", GetType(Integer))
        l_dtt.Rows.Add(l_int_item1)
        l_dtt.Rows.Add(l_int_item2)

        ' Deactivates the listed rows and their location, leaving the category.
        Assert.Equal("", Documento.f_str_validarCategoriasSinHijos(l_int_ot, l_dtt, Datos.c_str_eid, c_int_usuario))
        Assert.False(New doc_itemDocumento(l_int_item1, c_int_usuario).a_bol_active)
        Assert.False(New doc_itemDocumento(l_int_item2, c_int_usuario).a_bol_active)
        Assert.False(New gen_localizacion_itemDocumento(l_obj_localizacion.a_int_id, c_int_usuario).a_bol_active)

        ' La categoría sin líneas activas también se quita.
        Assert.Equal("", Documento.f_str_validarCategoriasSinHijos(l_int_categoria, l_int_ot, Datos.c_str_eid, c_int_usuario))
        ' The overload that takes a category id deactivates that category once it has no active
        ' lines left.
        Assert.False(New doc_itemDocumento(l_int_categoria, c_int_usuario).a_bol_active)
    End Sub
#End Region

End Class
