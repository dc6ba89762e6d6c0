Imports sellario

''' <summary>
''' Alquileres y préstamos (ALQ-1 … ALQ-13, PRE-1, PRE-2): cada trabajo por las entradas de
''' Alquiler y de doc_Alquiler cuando las dos existen. Cada prueba tiene su marca, un cliente con
''' una sucursal y un alquiler (subtipo ALQ, estado NUE) de ese cliente.
''' </summary>
Public Class Alquileres
    Implements IDisposable

    ''' <summary>
    ''' The working user is Shared and Lazy, so it is created on the first read of c_int_u and then
    ''' reused by every test instance in the run. Lazy's default thread-safe mode means that
    ''' concurrent first reads still create only one user. Its name carries a marca that is taken
    ''' once, at that first read.
    ''' </summary>
    Private Shared ReadOnly s_lzy_usuario As New Lazy(Of Integer)(Function() Datos.f_int_usuario("alquileres" & Datos.f_str_marca()))
    ''' <summary>
    ''' Both identifiers are passed on every call to the classes under test, in the positions their
    ''' signatures name uid and eid. Raw SQL in this class writes the eid '01' literally instead.
    ''' </summary>
    Private Const c_str_uid As String = Datos.c_str_uid
    Private Const c_str_eid As String = Datos.c_str_eid

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own marca.
    ''' The marca is appended to names, serials and document titles so that assertions can pick out
    ''' the rows that test made, for example the serial "V1" &amp; m_str.
    ''' </summary>
    Private ReadOnly m_str As String = Datos.f_str_marca()
    ''' <summary>
    ''' The constructor fills these. f_int_lineaAlq, f_int_ot and f_int_movimiento all read
    ''' m_int_alq. ALQ_13_noCierraConMovimientosFacturadosDespuesDeLaFechaDeCorte reassigns it to
    ''' move their output under a second alquiler, while m_int_ter and m_int_suc stay those of the
    ''' test's client.
    ''' </summary>
    Private m_int_ter, m_int_suc, m_int_alq As Integer
    ''' <summary>
    ''' This is the inserted object, handed to the doc_Alquiler methods that take the ALQ document.
    ''' Reassigning m_int_alq does not change it.
    ''' </summary>
    Private m_obj_alq As doc_documento_alquiler

    ''' <summary>
    ''' This is a field initializer, so it runs before the constructor body and the fixture rows are
    ''' made under the site culture. Expected strings built with CStr or FormatDateTime on dates, as
    ''' in ALQ_9 and ALQ_12, depend on it. Dispose disposes it after each test.
    ''' </summary>
    Private ReadOnly m_obj_cultura As IDisposable = Datos.f_obj_culturaSitio()

    ''' <summary>Las páginas corren en español de Colombia (fechas dd/MM/yyyy).</summary>
    Public Sub New()
        ' f_int_cliente fills m_int_ter through its ByRef argument. It must therefore run before
        ' f_obj_alquiler, which needs the client.
        m_int_suc = f_int_cliente(m_str, m_int_ter)
        m_obj_alq = f_obj_alquiler(m_int_ter, m_str)
        ' The id is read back from the object, so s_insertar is relied on to leave the new row's
        ' id in a_int_id. Every helper here that returns l_obj.a_int_id depends on the same thing.
        m_int_alq = m_obj_alq.a_int_id
    End Sub

    ''' <summary>El usuario que trabaja (perfil 2), uno para todas las pruebas.</summary>
    Private Shared ReadOnly Property c_int_u As Integer
        Get
            ' The first read creates the shared user; later reads return the same id.
            Return s_lzy_usuario.Value
        End Get
    End Property

    Private Shared ReadOnly Property c_str_u As String
        Get
            ' This is the same user id as text, for the parameters that take the user as a string.
            Return c_int_u.ToString
        End Get
    End Property

    Private Shared ReadOnly Property c_str_cnx As String
        Get
            ' A new conexion is built on every read. Its string goes only to the despacho and
            ' devolución calls that ask for a connection string.
            Return New conexion().f_str_cadenaConexion()
        End Get
    End Property

#Region "Datos"
    ''' <summary>Un cliente con una sucursal (dirección, teléfono y contacto); devuelve la sucursal.</summary>
    Private Shared Function f_int_cliente(ByVal p_str_marca As String, ByRef p_int_tercero As Integer) As Integer
        p_int_tercero = Datos.f_int_tercero("Cliente " & p_str_marca)
        Dim l_int_sucursal As Integer = Datos.f_int_sucursal(p_int_tercero, "Sucursal " & p_str_marca)
        ' Later tests expect this address, phone and contact to be copied onto equipment. ALQ_6
        ' and PRE_1 check the ubicación "Calle " & marca. ALQ_7 and PRE_2 check the contact and
        ' phone when equipment goes to such a sucursal.
        s_sql("update ter_sucursal set direccion='Calle " & p_str_marca & "', telefono='555', contacto='Ana' where id=" & l_int_sucursal)
        Return l_int_sucursal
    End Function

    Private Shared Function f_obj_alquiler(ByVal p_int_tercero As Integer, ByVal p_str_marca As String, Optional ByVal p_bol_mesVencido As Boolean = False) As doc_documento_alquiler
        ' Subtype 16 with state 91 is the ALQ / NUE pair the class summary names. Both dates are
        ' f_dat(1, 10), the same day that ALQ_5_validaReservaYQuitaLaReservaDelAlquiler expects as
        ' fechaInicioFactura on reserved lines. Only ALQ_13_noCierra… asks for mesVencido.
        Dim l_obj As New doc_documento_alquiler(c_int_u) With {.a_int_id_subtipoDocumento = 16, .a_int_id_estadoTipoDocumento = 91, .a_int_id_tercero_cliente = p_int_tercero, .a_int_id_moneda = 1,
            .a_str_prefijo = "ALQ", .a_str_documento = "Alquiler " & p_str_marca, .a_str_documento_alquiler = "Alquiler " & p_str_marca, .a_dat_fecha_fh = f_dat(1, 10), .a_dat_fechaSugerida_fh = f_dat(1, 10), .a_bol_mesVencido = p_bol_mesVencido}
        ' The object is returned after insertion so callers can read its new id.
        s_insertar(l_obj)
        Return l_obj
    End Function

    ''' <summary>Una línea del alquiler para el equipo, despachada en la fecha dada (1900: sin despachar).</summary>
    Private Shared Function f_int_linea(ByVal p_int_alquiler As Integer, ByVal p_int_equipo As Integer, ByVal p_dbl_valor As Double, ByVal p_dat_despacho As Date,
                                        Optional ByVal p_int_estado As Integer = 2, Optional ByVal p_int_sucursal As Integer = 0) As Integer
        ' The line's tercero is read from the sucursal row, so with the default sucursal 0 it is
        ' whatever New ter_sucursal(0, …) loads. The código is the enum member name of the state:
        ' the tests pair state 2 with "ALQ" and state 1 with "RES". A number that is not a member
        ' would give its digits, as Enum.ToString does.
        Dim l_obj As New equ_detalleAlquiler(c_int_u) With {.a_int_id_documento_alquiler = p_int_alquiler, .a_int_id_equipo = p_int_equipo, .a_int_id_sucursal = p_int_sucursal,
            .a_int_id_tercero = New ter_sucursal(p_int_sucursal, c_int_u).a_int_id_tercero, .a_dbl_valorPeriodo = p_dbl_valor, .a_dat_fechaDespacho_ff = p_dat_despacho,
            .a_int_estadoalquiler = p_int_estado, .a_str_detalleAlquiler_codigo = CType(p_int_estado, enu_estadosAlquiler).ToString}
        s_insertar(l_obj)
        Return l_obj.a_int_id
    End Function

    ''' <summary>Una línea alquilada (ALQ) del equipo en el alquiler de la prueba, con el equipo en la sucursal del cliente.</summary>
    Private Function f_int_lineaAlq(ByVal p_int_equipo As Integer, ByVal p_dat_despacho As Date) As Integer
        ' The equipment is first moved into the client's sucursal, so it sits where the line says.
        ' The line is always worth 100, with state 2 and that sucursal.
        s_sql("update equ_equipo set id_sucursal=" & m_int_suc & " where id=" & p_int_equipo)
        Return f_int_linea(m_int_alq, p_int_equipo, 100, p_dat_despacho, 2, m_int_suc)
    End Function

    ''' <summary>Un equipo (serial & marca) de un modelo con o sin horómetro, en la sucursal dada o la del cliente.</summary>
    Private Function f_int_eq(ByVal p_str_serial As String, ByVal p_dbl_horometro As Double, Optional ByVal p_bol_horometro As Boolean = True, Optional ByVal p_int_padre As Integer = 0, Optional ByVal p_int_sucursal As Integer = 0) As Integer
        ' Each equipment gets its own catalog model, so the manejaHorometro flag can differ per
        ' equipment. Tests pass False for equipment without a horómetro and give it reading 0.
        Dim l_obj_modelo As New cat_catalogo_equipo(c_int_u) With {.a_bol_manejaHorometro = p_bol_horometro, .a_str_catalogo_equipo = "Modelo " & p_str_serial}
        s_insertar(l_obj_modelo)
        ' Sucursal 0 means the client's sucursal. The serial is p_str_serial & m_str, which is
        ' also how tests rebuild expected serials and error texts, e.g. "O2" & m_str.
        Dim l_int_equipo As Integer = Datos.f_int_equipo(If(p_int_sucursal = 0, m_int_suc, p_int_sucursal), p_str_serial & m_str, p_dbl_horometro)
        ' The dotted column name needs MySQL backticks. ultimaLectura is set to a fixed past date,
        ' earlier than any reading date the tests use. A non-zero p_int_padre makes the new
        ' equipment a component of that parent, which ALQ_6 and ALQ_7 rely on when components move
        ' with their equipment.
        s_sql("update equ_equipo set `id_catalogo.equipo`=" & l_obj_modelo.a_int_id & ", id_equipo=" & p_int_padre & ", ultimaLectura_fh='2024-01-01' where id=" & l_int_equipo)
        Return l_int_equipo
    End Function

    ''' <summary>Una OT (NUE) del equipo, del cliente, bajo el alquiler de la prueba o el documento dado.</summary>
    Private Function f_int_ot(ByVal p_int_equipo As Integer, Optional ByVal p_int_padre As Integer = -1) As Integer
        ' The default is -1 because 0 is a real choice meaning "no parent document".
        ' ALQ_9_cuentaLosDiasDeStandByDelEquipo passes 0, while the default hangs the OT under
        ' m_int_alq. The OT's date is Now.
        Dim l_obj As New doc_documento_ot(c_int_u) With {.a_int_id_subtipoDocumento = enu_subTipoDocumento.ordenTrabajo, .a_int_id_estadoTipoDocumento = 21, .a_int_id_documento = If(p_int_padre = -1, m_int_alq, p_int_padre),
            .a_int_id_equipo = p_int_equipo, .a_int_id_tercero_cliente = m_int_ter, .a_str_prefijo = "OT", .a_dat_fecha_fh = Now}
        s_insertar(l_obj)
        Return l_obj.a_int_id
    End Function

    ''' <summary>La tabla de equipos de las páginas de despacho y devolución: pares (id_equipo, horómetro).</summary>
    Private Shared Function f_dtt_equipos(ByVal p_int_sucursal As Integer, ByVal p_dat_fecha As Date, ByVal ParamArray p_objV_equipos() As Object) As DataTable
        Dim l_dtt As New DataTable
        For Each l_str As String In {"id_equipo", "id_sucursal", "ot", "id_equipoDes", "id"}
            l_dtt.Columns.Add(l_str, GetType(Integer))
        Next
        l_dtt.Columns.Add("horometro", GetType(Double))
        For Each l_str As String In {"ultimaLectura", "fechaDespacho", "fechaDev"}
            l_dtt.Columns.Add(l_str, GetType(Date))
        Next
        l_dtt.Columns.Add("chkcomp", GetType(Boolean))
        l_dtt.Columns.Add("id_itemdocumento", GetType(String))
        ' Arguments are read in pairs, so an odd count throws IndexOutOfRangeException at i + 1.
        ' Example: (suc, d, 5, 150.0, 6, 0.0) gives two rows, equipment 5 with reading 150 and
        ' equipment 6 with reading 0.
        For i As Integer = 0 To p_objV_equipos.Length - 1 Step 2
            ' Rows.Add fills columns by position. Each row gets 0 for ot, id_equipoDes and id, and
            ' the one date for ultimaLectura, fechaDespacho and fechaDev. chkcomp is False and
            ' id_itemdocumento is empty. Tests overwrite ot, id, chkcomp, ultimaLectura or
            ' id_itemdocumento afterwards to choose a path.
            l_dtt.Rows.Add(p_objV_equipos(i), p_int_sucursal, 0, 0, 0, p_objV_equipos(i + 1), p_dat_fecha, p_dat_fecha, p_dat_fecha, False, "")
        Next
        Return l_dtt
    End Function

    ''' <summary>El estado inicial de un subtipo (doc_estadoTipoDocumento_subtipoDocumento), si no lo tiene ya.</summary>
    Private Shared Sub s_estadoInicial(ByVal p_int_subtipo As Integer, ByVal p_int_estado As Integer)
        ' The not-exists guard matches any active row of the subtype, whatever its state. Repeated
        ' calls therefore add nothing, and an initial state already configured is left as it is.
        s_sql("insert into doc_estadoTipoDocumento_subtipoDocumento (eid, id_subtipoDocumento, id_estadoTipoDocumento, active) select '01', " & p_int_subtipo & ", " & p_int_estado &
              ", 1 from dual where not exists (select 1 from doc_estadoTipoDocumento_subtipoDocumento where active=1 and id_subtipoDocumento=" & p_int_subtipo & ")")
    End Sub

    ''' <summary>Un flujo de documentos que copia ítems, atributos y comentarios.</summary>
    Private Shared Sub s_flujo(ByVal p_int_subtipoOrigen As Integer, ByVal p_int_estadoOrigen As Integer, ByVal p_int_subtipoDestino As Integer)
        ' This uses the same guard, keyed on origin subtype, origin state and destination, but
        ' without an active filter. All four replicar flags are 1; the ALQ_1 tests then expect
        ' items, the attribute and the comment to be copied along the flow.
        s_sql("insert into doc_flujoDocumento (eid, active, id_subtipoDocumento_origen, id_estadoTipoDocumento_origen, id_subTipoDocumento_destino, replicarItems, replicarItemsActividades, replicarAtributos, replicarcomentario) " &
              "select '01', 1, " & p_int_subtipoOrigen & ", " & p_int_estadoOrigen & ", " & p_int_subtipoDestino & ", 1, 1, 1, 1 from dual where not exists (select 1 from doc_flujoDocumento where id_subtipoDocumento_origen=" &
              p_int_subtipoOrigen & " and id_estadoTipoDocumento_origen=" & p_int_estadoOrigen & " and id_subTipoDocumento_destino=" & p_int_subtipoDestino & ")")
    End Sub

    ''' <summary>Un ítem de catálogo (otro) de un tipo que mueve inventario.</summary>
    Private Shared Function f_int_catalogo(ByVal p_str_nombre As String, ByVal p_dbl_precio As Double, Optional ByVal p_int_periodoAlquiler As Integer = 0) As Integer
        ' Each catalog gets a fresh tipoCatalogo. ALQ_10 puts a 15% list discount on the tipo of
        ' one catalog, and because no other catalog shares that tipo, the discount reaches that
        ' catalog alone.
        Dim l_obj_tipo As New cat_tipoCatalogo(c_int_u) With {.a_bol_afectaInventario = True}
        s_insertar(l_obj_tipo)
        ' periodoAlquiler 1 is passed only for the hourly items of
        ' ALQ_9_cobraLasHorasIncluidasYLasExtraDelHorometro; every other catalog keeps 0.
        Dim l_obj As New cat_catalogo_otro(c_int_u) With {.a_str_catalogo = p_str_nombre, .a_dbl_precioVenta = p_dbl_precio, .a_int_id_tipoCatalogo = l_obj_tipo.a_int_id, .a_int_periodoAlquiler = p_int_periodoAlquiler}
        s_insertar(l_obj)
        Return l_obj.a_int_id
    End Function

    Private Shared Function f_int_item(ByVal p_int_documento As Integer, ByVal p_int_catalogo As Integer, ByVal p_dbl_cantidad As Double, ByVal p_dbl_valor As Double) As Integer
        ' The item name "Item " & catalog id is what alq_tarifa.tarifa is expected to copy in
        ' ALQ_6 and ALQ_10. Subtotal and total are cantidad × valor with no discount, e.g. 2 × 100
        ' = 200.
        Dim l_obj As New doc_itemDocumento(c_int_u) With {.a_int_id_documento = p_int_documento, .a_int_id_catalogo = p_int_catalogo, .a_str_itemDocumento = "Item " & p_int_catalogo, .a_dbl_cantidadPlaneado = p_dbl_cantidad,
            .a_dbl_valorUnitarioPlaneado = p_dbl_valor, .a_dbl_subtotalPlaneado = p_dbl_cantidad * p_dbl_valor, .a_dbl_totalPlaneado = p_dbl_cantidad * p_dbl_valor, .a_bol_afectoInventario = True, .a_bol_costear = True}
        s_insertar(l_obj)
        Return l_obj.a_int_id
    End Function

    ''' <summary>El trabajo terminó bien: devolvió "".</summary>
    Private Shared Sub s_ok(ByVal p_str_resultado As String)
        ' The methods under test return an empty string on success and a code or message
        ' otherwise, so a failure shows the returned text in the assertion.
        Assert.Equal("", p_str_resultado)
    End Sub

    Private Shared Sub s_insertar(ByVal p_obj As registro)
        ' This fails the test with the returned text when the insert reports anything but "".
        Assert.Equal("", p_obj.f_strInsertar(c_str_uid, c_str_eid))
    End Sub

    Private Shared Sub s_sql(ByVal p_str_sql As String)
        ' The result table is discarded; the same call runs inserts, updates and selects.
        tablas.f_dtt_ejecutarcomando(p_str_sql)
    End Sub

    Private Shared Function f_dtt(ByVal p_str_sql As String) As DataTable
        Return tablas.f_dtt_ejecutarcomando(p_str_sql)
    End Function

    Private Shared Function f_obj_valor(ByVal p_str_sql As String) As Object
        ' This reads the first column of the first row. A query with no rows throws, which fails
        ' the test.
        Return tablas.f_dtt_ejecutarcomando(p_str_sql).Rows(0)(0)
    End Function

    Private Shared Function f_int_id(ByVal p_str_insercion As String) As Integer
        ' Both statements go in one command, so last_insert_id() runs in the same MySQL session as
        ' the insert and returns its id. It is used for tables that are filled with raw SQL.
        Return CInt(f_obj_valor(p_str_insercion & "; select last_insert_id()"))
    End Function

    ''' <summary>Cuántas filas cumplen "tabla where filtro".</summary>
    Private Shared Sub s_cuenta(ByVal p_int_esperado As Integer, ByVal p_str_tablaYFiltro As String)
        ' p_str_tablaYFiltro is spliced in after "from", so it may hold joins and aliases, as in
        ' the alq_tarifa join of ALQ_6.
        Assert.Equal(p_int_esperado, CInt(f_obj_valor("select count(*) from " & p_str_tablaYFiltro)))
    End Sub

    Private Shared Function f_dat(ByVal p_int_mes As Integer, ByVal p_int_dia As Integer) As Date
        ' All fixture dates share one fixed year, so literal dates in SQL filters and updates line
        ' up with f_dat(month, day).
        Return New Date(2025, p_int_mes, p_int_dia)
    End Function

    Private Shared Function f_intV_ids(ByVal p_str_tabla As String, ByVal p_int_desde As Integer, ByVal p_str_filtro As String) As Integer()
        ' Only ids above p_int_desde are returned, in ascending order. A snapshot taken with
        ' f_int_ultimo before a call therefore isolates the rows that call created.
        Return f_dtt("select id from " & p_str_tabla & " where id>" & p_int_desde & " and " & p_str_filtro & " order by id").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
    End Function

    Private Shared Function f_int_ultimo(ByVal p_str_tabla As String) As Integer
        ' It returns 0 on an empty table, so a snapshot still works before any row exists.
        Return CInt(f_obj_valor("select ifnull(max(id),0) from " & p_str_tabla))
    End Function
#End Region

#Region "ALQ-2 a ALQ-4: pagos"
    ''' <summary>Al alquiler, dos líneas despachadas (100 y 250) y una sin despachar (50); Alquiler las busca por id_Alquiler.</summary>
    Private Sub s_lineasDePago()
        ' There are two dispatched lines (state 2) and one undispatched line (1900 date, state 1).
        ' The payment tests expect only the first two: 100 + 250 = 350.
        f_int_linea(m_int_alq, Datos.f_int_equipo(m_int_suc, "A" & m_str), 100, f_dat(1, 5))
        f_int_linea(m_int_alq, Datos.f_int_equipo(m_int_suc, "B" & m_str), 250, f_dat(1, 6))
        f_int_linea(m_int_alq, Datos.f_int_equipo(m_int_suc, "C" & m_str), 50, New Date(1900, 1, 1), 1)
        s_sql("update equ_detalleAlquiler set id_Alquiler=" & m_int_alq & " where `id_documento.alquiler`=" & m_int_alq)
    End Sub

    ''' <summary>Genera con doc_Alquiler los pagos dados, un mes aparte desde el 31 de enero, y devuelve sus ids.</summary>
    Private Function f_intV_pagos(ByVal p_int_pagos As Integer) As Integer()
        ' The snapshot is taken before generating, so only this call's payments come back.
        Dim l_int_desde As Integer = f_int_ultimo("equ_pagoAlquiler")
        ' The 1 after the start date is the spacing behind the summary's "un mes aparte". ALQ_2
        ' passes 2 and gets payments two months apart.
        s_ok(doc_Alquiler.f_str_generarPagos(New equ_alquiler(c_int_u) With {.a_int_id = m_int_alq}, p_int_pagos, f_dat(1, 31), 1, c_str_eid, c_str_uid, c_int_u))
        Return f_intV_ids("equ_pagoAlquiler", l_int_desde, "`id_documento.alquiler`=" & m_int_alq)
    End Function

    Private Shared Function f_dbl_totalPago(ByVal p_int_pago As Integer) As Double
        Return CDbl(f_obj_valor("select valorPorCobrar from equ_pagoAlquiler where id=" & p_int_pago))
    End Function

    Private Shared Function f_dblV_lineas(ByVal p_int_pago As Integer) As Double()
        ' Lines are ordered by id, i.e. creation order, which gives the 100, 250 order of
        ' s_lineasDePago.
        Return f_dtt("select valor from equ_detallePagoAlquiler where id_pagoAlquiler=" & p_int_pago & " order by id").Rows.Cast(Of DataRow).Select(Function(r) CDbl(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub ALQ_2_generaLosPagosConUnaLineaPorEquipoDespachado()
        s_lineasDePago()
        Dim l_int_desde As Integer = f_int_ultimo("equ_pagoAlquiler")
        ' Three payments two months apart from f_dat(1, 31) are expected on f_dat(1, 31), f_dat(3,
        ' 31) and f_dat(5, 31). Each totals 350 with one line per dispatched equipment; the
        ' undispatched 50 is left out.
        s_ok(doc_Alquiler.f_str_generarPagos(New equ_alquiler(c_int_u) With {.a_int_id = m_int_alq}, 3, f_dat(1, 31), 2, c_str_eid, c_str_uid, c_int_u))

        Dim l_dtt As DataTable = f_dtt("select id, fechaEsperadaPago_ff, valorPorCobrar from equ_pagoAlquiler where id>" & l_int_desde & " and `id_documento.alquiler`=" & m_int_alq & " order by fechaEsperadaPago_ff")
        Assert.Equal({f_dat(1, 31), f_dat(3, 31), f_dat(5, 31)}, l_dtt.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("fechaEsperadaPago_ff"))).ToArray())
        For Each l_dtr As DataRow In l_dtt.Rows
            Assert.Equal(350.0, CDbl(l_dtr("valorPorCobrar")))
            Assert.Equal({100.0, 250.0}, f_dblV_lineas(CInt(l_dtr("id"))))
        Next

        ' Sin líneas con valor no hay pagos.
        Dim l_obj_vacio As New equ_alquiler(c_int_u) With {.a_int_id = f_obj_alquiler(m_int_ter, "vacio").a_int_id}
        ' A single line with equipment 0 and value 0 leaves nothing to charge. The expected result
        ' is "errorGuardar" with no payment rows; l_int_desde, taken before the first call, still
        ' bounds the search.
        f_int_linea(l_obj_vacio.a_int_id, 0, 0, f_dat(1, 5))
        Assert.Equal("errorGuardar", doc_Alquiler.f_str_generarPagos(l_obj_vacio, 2, Now, 1, c_str_eid, c_str_uid, c_int_u))
        Assert.Empty(f_intV_ids("equ_pagoAlquiler", l_int_desde, "`id_documento.alquiler`=" & l_obj_vacio.a_int_id))
    End Sub

    <Fact>
    Public Sub ALQ_2_generaLosPagosDelAlquilerDeEquipos()
        ' This test uses the equ_alquiler record, not the ALQ document. The lines are tied to it
        ' only through id_Alquiler, with id_documento.alquiler 0, and each line gets horómetro 10.
        Dim l_obj_alquiler As New equ_alquiler(c_int_u) With {.a_int_id_tercero = m_int_ter, .a_int_id_sucursal = m_int_suc, .a_str_alquiler = m_str}
        s_insertar(l_obj_alquiler)
        Dim l_int_desde As Integer = f_int_ultimo("equ_pagoAlquiler")
        For Each l_dbl_valor As Double In {120.0, 80.0}
            ' The serial begins with the value as text ("120" or "80" under the site culture), so
            ' the two equipment differ.
            Dim l_int_linea As Integer = f_int_linea(0, Datos.f_int_equipo(m_int_suc, l_dbl_valor & m_str), l_dbl_valor, f_dat(2, 1))
            s_sql("update equ_detalleAlquiler set id_Alquiler=" & l_obj_alquiler.a_int_id & ", horometro=10 where id=" & l_int_linea)
        Next

        ' Two payments one month apart from f_dat(2, 15) are expected, on f_dat(2, 15) and
        ' f_dat(3, 15). Each totals 120 + 80 = 200, and each payment's lines carry 10 + 10 = 20
        ' hours. "order by 1" sorts on the date.
        s_ok(Alquiler.f_str_generarPagos(l_obj_alquiler, 2, f_dat(2, 15), 1, c_str_eid, c_str_uid, c_int_u))

        Dim l_dtt As DataTable = f_dtt("select p.fechaEsperadaPago_ff, p.valorPorCobrar, (select sum(d.horometro) from equ_detallePagoAlquiler d where d.id_pagoAlquiler=p.id) as horas from equ_pagoAlquiler p where p.id>" & l_int_desde & " and p.`id_documento.alquiler`=" & l_obj_alquiler.a_int_id & " order by 1")
        Assert.Equal(2, l_dtt.Rows.Count)
        Assert.Equal(f_dat(3, 15), CDate(l_dtt.Rows(1)("fechaEsperadaPago_ff")))
        Assert.Equal(200.0, CDbl(l_dtt.Rows(1)("valorPorCobrar")))
        Assert.Equal(20.0, CDbl(l_dtt.Rows(0)("horas")))
    End Sub

    <Fact>
    Public Sub ALQ_3_ajustaLasLineasDeUnPagoEnLasDosClases()
        s_lineasDePago()
        ' The loop runs once per class on the same alquiler. Each pass inserts its own payment, so
        ' the results of the two classes do not mix.
        For Each l_bol_doc As Boolean In {True, False}
            ' Rehacer las líneas de un pago vacío desde las líneas despachadas.
            Dim l_obj_pago As New equ_pagoAlquiler(c_int_u) With {.a_int_id_documento_alquiler = m_int_alq, .a_dbl_valorPorCobrar = 999}
            ' 999 is a placeholder total. crearDetalles is expected to rebuild the lines from the
            ' dispatched ones and replace it with their sum, 350.
            s_insertar(l_obj_pago)
            s_ok(If(l_bol_doc, doc_Alquiler.f_str_crearDetalles(l_obj_pago, c_str_eid, c_str_uid, c_int_u), Alquiler.f_str_crearDetalles(l_obj_pago, c_str_eid, c_str_uid, c_int_u)))
            Assert.Equal({100.0, 250.0}, f_dblV_lineas(l_obj_pago.a_int_id))
            Assert.Equal(350.0, f_dbl_totalPago(l_obj_pago.a_int_id))

            ' Editar las líneas: el pago toma su suma.
            Dim l_dtt As DataTable = equ_detallePagoAlquiler.f_dttequ_detallePagoAlquileres("id_pagoalquiler=" & l_obj_pago.a_int_id, "id", "id,valor,horometro", c_str_eid)
            ' Raising the first line from 100 to 300 makes the payment's new total 300 + 250 =
            ' 550.
            l_dtt.Rows(0)("valor") = 300 : l_dtt.Rows(0)("horometro") = 45
            s_ok(If(l_bol_doc, doc_Alquiler.f_str_actualizarDetallePagoAlquiler(l_dtt, c_str_eid, c_str_uid, c_int_u), Alquiler.f_str_actualizarDetallePagoAlquiler(l_dtt, c_str_eid, c_str_uid, c_int_u)))
            Assert.Equal(550.0, f_dbl_totalPago(l_obj_pago.a_int_id))
            Assert.Equal(45.0, New equ_detallePagoAlquiler(CInt(l_dtt.Rows(0)("id")), c_int_u).a_dbl_horometro)

            ' Repartir un total nuevo en proporción al anterior, y por partes iguales sin anterior.
            l_obj_pago = New equ_pagoAlquiler(l_obj_pago.a_int_id, c_int_u) With {.a_dbl_valorPorCobrar = 1100}
            ' The payment is reloaded and given the new total 1100. With the old total 550, each
            ' line scales by 1100 / 550 = 2: 300 becomes 600 and 250 becomes 500.
            s_ok(If(l_bol_doc, doc_Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 550, c_str_eid, c_str_uid, c_int_u), Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 550, c_str_eid, c_str_uid, c_int_u)))
            Assert.Equal({600.0, 500.0}, f_dblV_lineas(l_obj_pago.a_int_id))
            ' With an old total of 0 there is no ratio, so 90 is split equally over the two lines,
            ' 45 each.
            l_obj_pago.a_dbl_valorPorCobrar = 90
            s_ok(If(l_bol_doc, doc_Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 0, c_str_eid, c_str_uid, c_int_u), Alquiler.f_str_recalcularDetallePagos(l_obj_pago, 0, c_str_eid, c_str_uid, c_int_u)))
            Assert.Equal({45.0, 45.0}, f_dblV_lineas(l_obj_pago.a_int_id))
            Assert.Equal(90.0, f_dbl_totalPago(l_obj_pago.a_int_id))
        Next
    End Sub

    <Fact>
    Public Sub ALQ_3_refrescaLosTotalesDeLosPagosSinFacturar()
        s_lineasDePago()
        ' This creates two payments, each with lines of 100 and 250.
        Dim l_intV_pagos As Integer() = f_intV_pagos(2)
        ' Las líneas cambian por fuera; el primer pago ya está facturado.
        s_sql("update equ_detallePagoAlquiler set valor=valor+10 where id_pagoAlquiler in (" & String.Join(",", l_intV_pagos) & ")")
        ' Every line has just gained 10, so each payment's lines now sum to 110 + 260 = 370. The
        ' first payment is marked invoiced and also given id_alquiler, the field Alquiler filters
        ' on.
        s_sql("update equ_pagoAlquiler set fecha_factura_ff='2025-02-01', id_alquiler=" & m_int_alq & " where id=" & l_intV_pagos(0))

        ' Only the uninvoiced payment is expected to take the new 370; the invoiced one keeps 350.
        s_ok(doc_Alquiler.f_str_actualizarGeneracionPagos(m_int_alq, c_str_eid, c_str_uid, c_int_u))
        Assert.Equal(350.0, f_dbl_totalPago(l_intV_pagos(0)))
        Assert.Equal(370.0, f_dbl_totalPago(l_intV_pagos(1)))

        ' Alquiler filtra los pagos por id_alquiler.
        s_sql("update equ_pagoAlquiler set fecha_factura_ff='1900-01-01' where id=" & l_intV_pagos(0))
        ' A 1900 invoice date counts as not invoiced, so Alquiler now refreshes the first payment
        ' too. The second payment is not checked, since only the first has id_alquiler set.
        s_ok(Alquiler.f_str_actualizarGeneracionPagos(m_int_alq, c_str_eid, c_str_uid, c_int_u))
        Assert.Equal(370.0, f_dbl_totalPago(l_intV_pagos(0)))
    End Sub

    <Fact>
    Public Sub ALQ_4_eliminaUnPagoYSusLineas()
        s_lineasDePago()
        ' Two payments with two lines each give four detail rows.
        Dim l_intV_pagos As Integer() = f_intV_pagos(2)

        ' Each class removes one payment. The counts that follow expect soft deletion: no active
        ' payment left, and all four lines kept with active=0.
        s_ok(Alquiler.f_str_eliminarPago(l_intV_pagos(0), c_str_eid, c_str_uid, c_int_u))
        s_ok(doc_Alquiler.f_str_eliminarPago(l_intV_pagos(1), c_str_eid, c_str_uid, c_int_u))

        s_cuenta(0, "equ_pagoAlquiler where active=1 and `id_documento.alquiler`=" & m_int_alq)
        s_cuenta(4, "equ_detallePagoAlquiler where active=0 and id_pagoAlquiler in (" & String.Join(",", l_intV_pagos) & ")")
        s_cuenta(0, "equ_detallePagoAlquiler where active=1 and id_pagoAlquiler in (" & String.Join(",", l_intV_pagos) & ")")
    End Sub
#End Region

#Region "ALQ-1: alquiler desde una cotización aprobada"
    ''' <summary>Una cotización aprobada del cliente con dos líneas (2 x 100 y 1 x 300), un atributo que llevan los subtipos dados y un comentario.</summary>
    Private Function f_obj_cotizacion(ByVal ParamArray p_intV_subtipos() As Integer) As doc_documento_cotizacion
        ' The total is 500 with a discount of 50, and ALQ_1 expects the cotización to end at 450.
        ' The asesor id 7 is expected to reappear on the preliquidación. The MEDIA priority must
        ' exist, or f_obj_valor throws.
        Dim l_obj As New doc_documento_cotizacion(c_int_u) With {.a_int_id_subtipoDocumento = enu_subTipoDocumento.cotizacion, .a_int_id_estadoTipoDocumento = 42, .a_int_id_tercero_cliente = m_int_ter, .a_int_id_sucursal = m_int_suc,
            .a_int_id_moneda = 1, .a_int_id_usuario_asesor = 7, .a_str_prefijo = "COT", .a_str_documento = "Cot " & m_str, .a_str_notas = "Notas " & m_str, .a_dat_fecha_fh = Now,
            .a_dbl_totalPlaneado = 500, .a_dbl_descuentoPlaneado = 50, .a_int_id_prioridadDocumento = CInt(f_obj_valor("select id from doc_prioridadDocumento where prioridadDocumento_codigo='MEDIA'"))}
        s_insertar(l_obj)
        ' 2 × 100 + 1 × 300 = 500, which matches totalPlaneado.
        f_int_item(l_obj.a_int_id, f_int_catalogo("Andamio " & m_str, 100), 2, 100)
        f_int_item(l_obj.a_int_id, f_int_catalogo("Grua " & m_str, 300), 1, 300)
        ' Each call creates a new 'Obra' attribute. It is enabled only for the subtypes passed in,
        ' which is how each ALQ_1 test chooses the documents that should receive the copied value.
        Dim l_int_atributo As Integer = f_int_id("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Obra', 0)")
        For Each l_int_subtipo As Integer In p_intV_subtipos
            s_sql("insert into doc_subtipoDocumento_atributo (eid, active, id_subtipoDocumento, id_atributo) values ('01', 1, " & l_int_subtipo & ", " & l_int_atributo & ")")
        Next
        s_sql("insert into doc_documentoAtributo (eid, active, id_documento, id_atributo, documentoAtributo) values ('01', 1, " & l_obj.a_int_id & ", " & l_int_atributo & ", 'obra " & m_str & "')")
        s_insertar(New doc_documentoComentario(c_int_u) With {.a_int_id_documento = l_obj.a_int_id, .a_str_comentario = "Entregar en obra", .a_dat_fechaOriginal = Now})
        Return l_obj
    End Function

    <Fact>
    Public Sub ALQ_1_creaElAlquilerDesdeLaCotizacionAprobada()
        ' La regla del flujo se busca por los subtipos (no por el estado): la cotización lleva un
        ' subtipo propio para que la regla leída sea la de esta prueba.
        Dim l_int_subtipoCot As Integer = f_int_id("insert into doc_subtipoDocumento (eid, active, subtipoDocumento, prefijo, id_tipoDocumento) values ('01', 1, 'Cotización " & m_str & "', 'COT', 4)")
        ' The flow goes from the test's own subtype, in state 42, to the alquiler subtype 16.
        s_flujo(l_int_subtipoCot, 42, 16)
        ' The cotización is built with subtype 16 enabled for the attribute, then moved to the
        ' test's own subtype and saved. This is needed because f_obj_cotizacion inserts it with
        ' the standard cotización subtype.
        Dim l_obj_cot As doc_documento_cotizacion = f_obj_cotizacion(16)
        l_obj_cot.a_int_id_subtipoDocumento = l_int_subtipoCot
        s_ok(l_obj_cot.f_strActualizar())
        Dim l_int_prioridad As Integer = CInt(f_obj_valor("select id from doc_prioridadDocumento where prioridadDocumento_codigo='ALTA'"))

        ' This call passes "0" and expects mesVencido True;
        ' ALQ_1_creaElAlquilerConSuPreliquidacion… passes "1" and expects False. The returned text
        ' is the new alquiler's id.
        Dim l_str_id As String = Alquiler.f_str_crearAlquiler("0", "5", 42, f_dat(3, 1), 16, 1, l_obj_cot.a_int_id, c_int_u, c_str_eid, c_str_uid, l_obj_cot, l_int_prioridad, True, True, "Aprobada por el cliente")

        Dim l_obj As New doc_documento_alquiler(CInt(l_str_id), c_int_u)
        ' The expected values are the ALQ / NUE subtype and state, the cotización as parent
        ' document, and its client.
        Assert.Equal({16, 91, l_obj_cot.a_int_id, m_int_ter}, {l_obj.a_int_id_subtipoDocumento, l_obj.a_int_id_estadoTipoDocumento, l_obj.a_int_id_documento, l_obj.a_int_id_tercero_cliente})
        ' The alquiler is expected to take its name from the cotización's documento and its
        ' observaciones from the cotización's notas.
        Assert.Equal({"Cot " & m_str, "Notas " & m_str}, {l_obj.a_str_documento_alquiler, l_obj.a_str_observaciones})
        Assert.True(l_obj.a_bol_mesVencido)
        Assert.Equal(f_dat(3, 1), l_obj.a_dat_fechaSugerida_fh)
        s_cuenta(1, "doc_documento_estadoTipoDocumento where id_estadoTipoDocumento=91 and id_documento=" & l_str_id)
        ' Las líneas, el atributo y el comentario de la cotización; el comentario de aprobación.
        Assert.Equal(500.0, l_obj.a_dbl_totalPlaneado)
        ' id_itemDocumento > 0 keeps only items copied from another item, so both cotización lines
        ' must have been replicated. 500 is the gross planned total, while the cotización itself
        ' is then expected at 450, net of its 50 discount.
        s_cuenta(2, "doc_itemDocumento where active=1 and id_itemDocumento>0 and id_documento=" & l_str_id)
        Assert.Equal("obra " & m_str, f_obj_valor("select min(documentoAtributo) from doc_documentoAtributo where id_documento=" & l_str_id))
        s_cuenta(1, "doc_documentoComentario where comentario='Aprobada por el cliente' and id_documento=" & l_str_id)
        ' La cotización queda en el estado dado con su total neto de descuento; no hay preliquidación.
        s_cuenta(1, "doc_documento where id_estadoTipoDocumento=42 and totalPlaneado=450 and id=" & l_obj_cot.a_int_id)
        ' No document should have the alquiler as parent, i.e. no preliquidación was made.
        s_cuenta(0, "doc_documento where id_documento=" & l_str_id)

        ' Un subtipo de alquiler que no existe no crea nada.
        s_ok(Alquiler.f_str_crearAlquiler("0", "5", 42, Now, 99999, 1, l_obj_cot.a_int_id, c_int_u, c_str_eid, c_str_uid, l_obj_cot, l_int_prioridad, False))
        ' The 99999 call above names no real subtype. It still returns "", yet the cotización
        ' keeps only the one child alquiler from the first call.
        s_cuenta(1, "doc_documento where id_documento=" & l_obj_cot.a_int_id)
    End Sub

    <Fact>
    Public Sub ALQ_1_creaElAlquilerConSuPreliquidacionDeMesAnticipado()
        ' Two flows are chained: cotización in state 42 to alquiler, then alquiler in state 91 to
        ' subtype 5, whose initial state is set to 41. This chain is the setting under which a
        ' preliquidación is expected.
        s_flujo(4, 42, 16)
        s_flujo(16, 91, 5)
        s_estadoInicial(5, 41)
        ' The attribute is enabled for the alquiler and for subtype 5, so its value can pass from
        ' the cotización to the alquiler and on to the preliquidación.
        Dim l_obj_cot As doc_documento_cotizacion = f_obj_cotizacion(16, 5)

        ' Passing "1" is expected to leave mesVencido False and to create the preliquidación; the
        ' priority passed is 0.
        Dim l_str_id As String = Alquiler.f_str_crearAlquiler("1", "5", 42, f_dat(3, 1), 16, 2, l_obj_cot.a_int_id, c_int_u, c_str_eid, c_str_uid, l_obj_cot, 0, False)

        Assert.False(New doc_documento_alquiler(CInt(l_str_id), c_int_u).a_bol_mesVencido)
        ' The preliquidación is found as the cotización-type document whose parent is the new
        ' alquiler, and exactly one is expected.
        Dim l_dtt As DataTable = doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("id_documento=" & l_str_id, "", "id", c_str_eid)
        Assert.Equal(1, l_dtt.Rows.Count)
        Dim l_obj_pre As New doc_documento_cotizacion(CInt(l_dtt.Rows(0)("id")), c_int_u)
        Assert.Equal({5, 41, m_int_suc, 7}, {l_obj_pre.a_int_id_subtipoDocumento, l_obj_pre.a_int_id_estadoTipoDocumento, l_obj_pre.a_int_id_sucursal, l_obj_pre.a_int_id_usuario_asesor})
        Assert.Equal("Cot " & m_str, l_obj_pre.a_str_documento_cotizacion)
        s_cuenta(1, "doc_documento_estadoTipoDocumento where id_estadoTipoDocumento=41 and id_documento=" & l_obj_pre.a_int_id)
        ' Las líneas y el atributo vienen del alquiler.
        s_cuenta(2, "doc_itemDocumento i join doc_itemDocumento a on a.id=i.id_itemDocumento where i.active=1 and i.id_documento=" & l_obj_pre.a_int_id & " and a.id_documento=" & l_str_id)
        ' Each preliquidación item must point back through id_itemDocumento to an item of the
        ' alquiler, so its lines are copied from the alquiler, not straight from the cotización.
        Assert.Equal("obra " & m_str, f_obj_valor("select min(documentoAtributo) from doc_documentoAtributo where id_documento=" & l_obj_pre.a_int_id))
        ' ejf_creaPreliDeAlquiler: la preliquidación cobra ya lo planeado del primer periodo.
        Assert.Equal({500.0, 500.0}, {l_obj_pre.a_dbl_totalPlaneado, l_obj_pre.a_dbl_total})
        ' Both planned and actual totals are 500, and cantidadEjecutado sums to 2 + 1 = 3, the
        ' quantities of the two cotización lines.
        Assert.Equal(3.0, CDbl(f_obj_valor("select sum(cantidadEjecutado) from doc_itemDocumento where active=1 and id_documento=" & l_obj_pre.a_int_id)))
    End Sub
#End Region

#Region "ALQ-5: reservar y quitar la reserva"
    <Fact>
    Public Sub ALQ_5_reservaLosEquiposDeLasOTsEnLasDosClases()
        ' Alquiler runs first, then doc_Alquiler. Serials include the Boolean as text, so the
        ' second pass does not reuse the first pass's equipment.
        For Each l_bol_doc As Boolean In {False, True}
            Dim l_int_eq1 As Integer = f_int_eq("R1" & l_bol_doc, 100)
            ' The second equipment has no horómetro and reading 0.
            Dim l_int_eq2 As Integer = f_int_eq("R2" & l_bol_doc, 0, False)
            Dim l_intV_ots As Integer() = {f_int_ot(l_int_eq1), f_int_ot(l_int_eq2)}
            ' The readings are 150 and 0, dated f_dat(5, 2). fechaCompromiso f_dat(5, 1) is
            ' expected as fechaInicioFactura on each line.
            Dim l_dtt As DataTable = f_dtt_equipos(m_int_suc, f_dat(5, 2), l_int_eq1, 150.0, l_int_eq2, 0.0)
            Dim l_obj_alquiler As New equ_alquiler(c_int_u) With {.a_int_id = m_int_alq, .a_dat_fechaCompromiso_ff = f_dat(5, 1)}
            If l_bol_doc Then
                ' The OT ids go as a comma list. Only Alquiler takes a rental period, which here
                ' is monthly.
                s_ok(doc_Alquiler.f_str_reservarEquipos(l_dtt, l_obj_alquiler, c_int_u, c_str_eid, c_str_uid, String.Join(",", l_intV_ots), c_str_eid, c_str_u, ""))
            Else
                s_ok(Alquiler.f_str_reservarEquipos(l_dtt, l_obj_alquiler, enu_periodoAlquiler.mes, c_int_u, c_str_eid, c_str_uid, String.Join(",", l_intV_ots), c_str_eid, c_str_u, ""))
            End If

            For i As Integer = 0 To 1
                ' La traza de salida para alquiler hacia la OT, el serial en la OT y la línea reservada.
                Dim l_int_equipo As Integer = CInt(l_dtt.Rows(i)("id_equipo"))
                ' Each equipment is new in this pass, so Rows(0) is its only traza, and later its
                ' only line. doc_Alquiler is expected to record the alquiler on both; Alquiler
                ' leaves 0.
                Dim l_dtr As DataRow = f_dtt("select id_tipoTrazabilidad, id_documento, `id_documento.alquiler` as alq, fecha_ff, horometro from equ_trazabilidad where id_equipo=" & l_int_equipo).Rows(0)
                Assert.Equal({16, l_intV_ots(i), If(l_bol_doc, m_int_alq, 0)}, {CInt(l_dtr("id_tipoTrazabilidad")), CInt(l_dtr("id_documento")), CInt(l_dtr("alq"))})
                Assert.Equal(f_dat(5, 2), CDate(l_dtr("fecha_ff")))
                Assert.Equal(If(i = 0, 150.0, 0.0), CDbl(l_dtr("horometro")))
                s_cuenta(1, "doc_itemDocumento where id_documento=" & l_intV_ots(i) & " and itemDocumento_codigo='" & New equ_equipo(l_int_equipo, c_int_u).a_str_equipo_serial & "'")
                l_dtr = f_dtt("select `id_documento.alquiler` as alq, fechaInicioFactura_fh, id_tercero, valorPeriodo from equ_detalleAlquiler where id_equipo=" & l_int_equipo).Rows(0)
                Assert.Equal({If(l_bol_doc, m_int_alq, 0), m_int_ter}, {CInt(l_dtr("alq")), CInt(l_dtr("id_tercero"))})
                Assert.Equal(f_dat(5, 1), CDate(l_dtr("fechaInicioFactura_fh")))
                ' valorPeriodo is expected to be 0 from doc_Alquiler and 3 from Alquiler with the
                ' monthly period.
                Assert.Equal(If(l_bol_doc, 0.0, 3.0), CDbl(l_dtr("valorPeriodo")))
            Next
        Next
        ' Alquiler: un equipo sin horómetro cuya fila no trae última lectura (vacía) también se reserva.
        Dim l_int_eq3 As Integer = f_int_eq("R3", 0, False)
        ' This equipment is not in the loop, so its traza and line are checked by filter rather
        ' than by Rows(0).
        Dim l_int_ot3 As Integer = f_int_ot(l_int_eq3)
        Dim l_dtt3 As DataTable = f_dtt_equipos(m_int_suc, f_dat(5, 2), l_int_eq3, 0.0)
        ' A DBNull última lectura must not stop the reservation; fechaInicioFactura still comes
        ' from fechaCompromiso.
        l_dtt3.Rows(0)("ultimaLectura") = DBNull.Value
        s_ok(Alquiler.f_str_reservarEquipos(l_dtt3, New equ_alquiler(c_int_u) With {.a_int_id = m_int_alq, .a_dat_fechaCompromiso_ff = f_dat(5, 1)}, enu_periodoAlquiler.mes, c_int_u, c_str_eid, c_str_uid, l_int_ot3.ToString, c_str_eid, c_str_u, ""))
        s_cuenta(1, "equ_trazabilidad where id_tipoTrazabilidad=16 and id_equipo=" & l_int_eq3 & " and id_documento=" & l_int_ot3)
        s_cuenta(1, "equ_detalleAlquiler where fechaInicioFactura_fh='2025-05-01' and id_equipo=" & l_int_eq3)
        ' Sin OTs no se reserva nada.
        s_ok(doc_Alquiler.f_str_reservarEquipos(New DataTable, New equ_alquiler(c_int_u), c_int_u, c_str_eid, c_str_uid, "0", c_str_eid, "1", ""))
    End Sub

    <Fact>
    Public Sub ALQ_5_validaReservaYQuitaLaReservaDelAlquiler()
        Dim l_int_eq1 As Integer = f_int_eq("V1", 100)
        Dim l_int_eq2 As Integer = f_int_eq("V2", 200)
        Dim l_int_ot1 As Integer = f_int_ot(l_int_eq1)
        ' The readings 120 and 210 are above the starting 100 and 200, dated f_dat(6, 1), and only
        ' the first row names an OT.
        Dim l_dtt As DataTable = f_dtt_equipos(m_int_suc, f_dat(6, 1), l_int_eq1, 120.0, l_int_eq2, 210.0)
        l_dtt.Rows(0)("ot") = l_int_ot1

        ' Lecturas válidas y equipos libres: las dos líneas quedan reservadas.
        s_ok(doc_Alquiler.f_str_validaralquileres(l_dtt, m_int_alq, c_str_eid))
        ' The _alq variant takes the ALQ document itself. Both lines are expected as reservations
        ' (state 1, RES) dated f_dat(6, 1), with fechaInicioFactura taken from the alquiler's own
        ' date, f_dat(1, 10).
        s_ok(doc_Alquiler.f_str_reservarEquipos_alq(l_dtt, m_obj_alq, c_int_u, c_str_eid, c_str_uid, "", c_str_eid, c_str_u, ""))
        s_cuenta(2, "equ_detalleAlquiler where active=1 and estadoalquiler=1 and detalleAlquiler_codigo='RES' and fechaDespacho_ff='2025-06-01' and fechaInicioFactura_fh='2025-01-10' and `id_documento.alquiler`=" & m_int_alq)

        ' El segundo equipo está alquilado en otro alquiler; una lectura futura no vale.
        f_int_linea(f_obj_alquiler(m_int_ter, "otro" & m_str).a_int_id, l_int_eq2, 10, f_dat(1, 1))
        ' V2 now has a dispatched, unreturned line in another alquiler, and V1's reading is dated
        ' in the future.
        l_dtt.Rows(0)("ultimaLectura") = Now.AddDays(2)
        ' The expected errors are concatenated, each ending in "</br>": first the future reading
        ' of V1, then V2's open alquiler named as prefijo-documento, "ALQ-Alquiler otro" & marca.
        Assert.Equal("fechaInvalidaParaHorometro equipo: V1" & m_str & "</br> Tiene alquileres sin devolver ALQ-Alquiler otro" & m_str & " equipo: V2" & m_str & "</br>",
                     doc_Alquiler.f_str_validaralquileres(l_dtt, m_int_alq, c_str_eid))

        ' Quitar la reserva cancela la OT del equipo y desactiva sus líneas.
        s_ok(doc_Alquiler.f_str_eliminarEquipoReservado(l_int_eq1, m_int_alq, True, c_str_eid, c_int_u, c_str_uid))
        ' The OT is read back by id to check the state the removal gave it.
        Assert.Equal(25, New doc_documento(l_int_ot1, c_int_u).a_int_id_estadoTipoDocumento)
        ' Every line of V1 is expected to be inactive afterwards, including its reservation in
        ' this alquiler.
        s_cuenta(0, "equ_detalleAlquiler where active=1 and id_equipo=" & l_int_eq1)
        ' Un equipo con movimientos en el alquiler ya no se quita.
        s_sql("insert into equ_trazabilidad (eid, active, id_equipo, `id_documento.alquiler`) values ('01', 1, " & l_int_eq2 & ", " & m_int_alq & ")")
        ' Any traza of the equipment under this alquiler counts as movement. The call is expected
        ' to return "equipoalquilado" and leave the reservation active.
        Assert.Equal("equipoalquilado", doc_Alquiler.f_str_eliminarEquipoReservado(l_int_eq2, m_int_alq, True, c_str_eid, c_int_u, c_str_uid))
        s_cuenta(1, "equ_detalleAlquiler where active=1 and id_equipo=" & l_int_eq2 & " and `id_documento.alquiler`=" & m_int_alq)
    End Sub
#End Region

#Region "ALQ-6: despachar equipos"
    ''' <summary>La línea del alquiler del equipo con el serial enlazado en el documento dado.</summary>
    Private Shared Function f_dtr_lineaEnlazada(ByVal p_int_equipo As Integer, ByVal p_str_documento As String) As DataRow
        ' p_str_documento is a SQL fragment such as "=<id>" or "in (…)". Rows(0) throws when no
        ' line is linked, so a missing link fails with an exception rather than an assertion. The
        ' extra column documento is the id of the linked document.
        Return f_dtt("select d.*, i.itemDocumento_codigo, i.id_documento as documento from equ_detalleAlquiler d join alq_detallealquiler_itemdocumento x on x.id_detallealquiler=d.id " &
                     "join doc_itemDocumento i on i.id=x.id_itemdocumento where d.id_equipo=" & p_int_equipo & " and i.id_documento " & p_str_documento).Rows(0)
    End Function

    <Fact>
    Public Sub ALQ_6_despachaConRemisionComponentesYTarifas()
        ' A separate tercero and sucursal act as the warehouse, so the move into the client's
        ' sucursal can be seen.
        Dim l_int_bodega As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Bodega " & m_str), "Patio " & m_str)
        s_estadoInicial(15, 61)
        Dim l_int_eq1 As Integer = f_int_eq("D1", 100, True, 0, l_int_bodega)
        ' This component hangs from D1. Setting chkcomp on D1's row asks for its components to
        ' move too.
        Dim l_int_componente As Integer = f_int_eq("D1C", 40, True, l_int_eq1, l_int_bodega)
        Dim l_int_eq2 As Integer = f_int_eq("D2", 0, False, 0, l_int_bodega)
        Dim l_int_item As Integer = f_int_item(m_int_alq, f_int_catalogo("Tarifa mes " & m_str, 900), 1, 900)
        Dim l_dtt As DataTable = f_dtt_equipos(m_int_suc, Today.AddDays(-3), l_int_eq1, 150.0, l_int_eq2, 0.0)
        l_dtt.Rows(0)("chkcomp") = True
        ' id_itemdocumento packs item|tipoTarifa|included hours. The assertions below expect an
        ' alq_tarifa on D1's line with horasIncluidas 8 and the item's name as tarifa.
        l_dtt.Rows(0)("id_itemdocumento") = l_int_item & "|" & CInt(enu_tipoTarifa.ElementoAlquilado) & "|8"

        ' Every ot is 0, so despacho goes through remisiones.
        s_ok(doc_Alquiler.f_afiliarEquipo_alq(l_dtt, m_obj_alq, c_int_u, c_str_eid, c_str_uid, c_str_cnx, c_str_eid, c_str_u, c_str_uid))

        ' Una remisión (RS, NUE) por equipo a la primera sucursal del cliente, con el serial enlazado a la línea alquilada.
        Dim l_intV_rs As Integer() = f_intV_ids("doc_documento", 0, "id_subtipoDocumento=15 and id_estadoTipoDocumento=61 and id in (select id from `doc_documento.salida` where id_sucursal=" & m_int_suc & ") and id_documento=" & m_int_alq)
        ' Remisiones are filtered by subtype, state, the client's sucursal and the alquiler as
        ' parent, in ascending id. The loop pairs remisión i with row i, so it relies on one
        ' remisión per equipment created in row order.
        Assert.Equal(2, l_intV_rs.Length)
        For i As Integer = 0 To 1
            Dim l_int_equipo As Integer = CInt(l_dtt.Rows(i)("id_equipo"))
            Dim l_dtr As DataRow = f_dtr_lineaEnlazada(l_int_equipo, "=" & l_intV_rs(i))
            Assert.Equal({2, m_int_ter}, {CInt(l_dtr("estadoalquiler")), CInt(l_dtr("id_tercero"))})
            Assert.Equal("ALQ", l_dtr("detalleAlquiler_codigo"))
            Assert.Equal(Today.AddDays(-3), CDate(l_dtr("fechaDespacho_ff")))
            Dim l_obj_equipo As New equ_equipo(l_int_equipo, c_int_u)
            Assert.Equal(l_obj_equipo.a_str_equipo_serial, l_dtr("itemDocumento_codigo"))
            ' El equipo queda en la sucursal del cliente, con su traza hacia la remisión.
            Assert.Equal(m_int_suc, l_obj_equipo.a_int_id_sucursal)
            Assert.Equal("Calle " & m_str, l_obj_equipo.a_str_ubicacion)
            ' The ubicación checked above is the sucursal address set by f_int_cliente.
            s_cuenta(1, "equ_trazabilidad where id_equipo=" & l_int_equipo & " and id_documento=" & l_intV_rs(i) & " and `id_documento.alquiler`=" & m_int_alq & " and id_sucursal=" & m_int_suc)
        Next
        ' D1's reading moves from 100 to the table's 150.
        Assert.Equal(150.0, New equ_equipo(l_int_eq1, c_int_u).a_dbl_horometroActual)
        ' El componente se mueve con su equipo; la tarifa queda en la línea del equipo.
        Assert.Equal(m_int_suc, New equ_equipo(l_int_componente, c_int_u).a_int_id_sucursal)
        ' The component's traza points at D1's remisión, the first one.
        s_cuenta(1, "equ_trazabilidad where id_equipo=" & l_int_componente & " and id_documento=" & l_intV_rs(0) & " and id_sucursal=" & m_int_suc)
        s_cuenta(1, "alq_tarifa t join equ_detalleAlquiler d on d.id=t.id_detalleAlquiler where t.horasIncluidas=8 and t.id_tipoTarifa=1 and t.tarifa='Item " &
                 New doc_itemDocumento(l_int_item, c_int_u).a_int_id_catalogo & "' and t.id_itemDocumento=" & l_int_item & " and d.id_equipo=" & l_int_eq1)
    End Sub

    <Fact>
    Public Sub ALQ_6_despachaPorOTYValidaLasLecturasAntes()
        Dim l_int_eq1 As Integer = f_int_eq("O1", 100)
        Dim l_int_eq2 As Integer = f_int_eq("O2", 300)
        Dim l_intV_ots As Integer() = {f_int_ot(l_int_eq1), f_int_ot(l_int_eq2)}
        ' The readings are above the starting values and dated yesterday. Each row names its OT,
        ' so despacho goes through the OTs.
        Dim l_dtt As DataTable = f_dtt_equipos(m_int_suc, Today.AddDays(-1), l_int_eq1, 120.0, l_int_eq2, 310.0)
        l_dtt.Rows(0)("ot") = l_intV_ots(0)
        l_dtt.Rows(1)("ot") = l_intV_ots(1)
        ' Una lectura con fecha futura detiene todo el despacho.
        l_dtt.Rows(1)("ultimaLectura") = Today.AddDays(3)
        ' Only O2 is reported. The error stops the whole call, and no line exists afterwards.
        Assert.Equal("fechaInvalidaParaHorometro equipo: O2" & m_str & "</br>", doc_Alquiler.f_afiliarEquipo_alq(l_dtt, m_obj_alq, c_int_u, c_str_eid, c_str_uid, c_str_cnx, c_str_eid, c_str_u, c_str_uid))
        s_cuenta(0, "equ_detalleAlquiler where `id_documento.alquiler`=" & m_int_alq)

        l_dtt.Rows(1)("ultimaLectura") = Today.AddDays(-1)
        s_ok(doc_Alquiler.f_afiliarEquipo_alq(l_dtt, m_obj_alq, c_int_u, c_str_eid, c_str_uid, c_str_cnx, c_str_eid, c_str_u, c_str_uid))
        ' Las OT pasan a aprobadas; sin remisiones, cada serial va en su OT enlazado a la línea alquilada, con la traza.
        For i As Integer = 0 To 1
            ' Both OTs are expected in state 22.
            Assert.Equal(22, New doc_documento(l_intV_ots(i), c_int_u).a_int_id_estadoTipoDocumento)
            Assert.Equal(2, CInt(f_dtr_lineaEnlazada(CInt(l_dtt.Rows(i)("id_equipo")), "=" & l_intV_ots(i))("estadoalquiler")))
            s_cuenta(1, "equ_trazabilidad where id_equipo=" & l_dtt.Rows(i)("id_equipo") & " and id_documento=" & l_intV_ots(i) & " and `id_documento.alquiler`=" & m_int_alq)
        Next
        ' The OT path must not create any remisión under the alquiler.
        s_cuenta(0, "doc_documento where id_subtipoDocumento=15 and id_documento=" & m_int_alq)
        Assert.Equal(310.0, New equ_equipo(l_int_eq2, c_int_u).a_dbl_horometroActual)
    End Sub

    <Fact>
    Public Sub ALQ_6_despachaPorRemisionOPorOTEnLasDosClases()
        Dim l_int_bodega As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Bodega " & m_str), "Patio " & m_str)
        s_estadoInicial(15, 61)
        For Each l_int_caso As Integer In {0, 1, 2, 3}
            ' 0 y 1: una remisión por equipo (Alquiler, doc_Alquiler); 2 y 3: por las OT de los equipos.
            Dim l_bol_doc As Boolean = (l_int_caso Mod 2 = 1)
            ' Serials carry the case number, so each case moves fresh equipment out of the
            ' warehouse.
            Dim l_int_eq1 As Integer = f_int_eq("S1" & l_int_caso, 100, True, 0, l_int_bodega)
            Dim l_int_eq2 As Integer = f_int_eq("S2" & l_int_caso, 0, False, 0, l_int_bodega)
            ' This snapshots doc_documento before the call. In the OT cases the OTs are created
            ' after it, so the filter id_documento > l_int_desde also accepts them.
            Dim l_int_desde As Integer = f_int_ultimo("doc_documento")
            Dim l_str_ots As String = If(l_int_caso < 2, "0", f_int_ot(l_int_eq1) & "," & f_int_ot(l_int_eq2))
            Dim l_dtt As DataTable = f_dtt_equipos(m_int_suc, Today.AddDays(-2), l_int_eq1, 160.0, l_int_eq2, 0.0)
            ' In the remisión cases the equ_alquiler id is 0. doc_Alquiler does not receive this
            ' object; it gets m_obj_alq.
            Dim l_obj_alquiler As New equ_alquiler(c_int_u) With {.a_int_id = If(l_int_caso < 2, 0, m_int_alq), .a_str_alquiler = "Alq " & m_str, .a_dat_fechaCompromiso_ff = f_dat(7, 1)}
            If l_bol_doc Then
                s_ok(doc_Alquiler.f_afiliarEquipo(l_dtt, m_obj_alq, c_int_u, c_str_eid, c_str_uid, l_str_ots, c_str_eid, c_str_u, c_str_uid))
            Else
                s_ok(Alquiler.f_afiliarEquipo(l_dtt, l_obj_alquiler, enu_periodoAlquiler.dia, c_int_u, c_str_eid, c_str_uid, l_str_ots, c_str_eid, c_str_u, c_str_uid))
            End If
            For i As Integer = 0 To 1
                Dim l_int_equipo As Integer = CInt(l_dtt.Rows(i)("id_equipo"))
                Assert.Equal(m_int_suc, New equ_equipo(l_int_equipo, c_int_u).a_int_id_sucursal)
                s_cuenta(1, "equ_trazabilidad where id_documento>" & l_int_desde & " and id_equipo=" & l_int_equipo & " and id_sucursal=" & m_int_suc)
                Dim l_dtr As DataRow
                If l_int_caso < 2 Then
                    ' La remisión nueva del equipo (bajo el alquiler en doc_Alquiler), su serial enlazado a la línea.
                    l_dtr = f_dtr_lineaEnlazada(l_int_equipo, "in (select d.id from doc_documento d join `doc_documento.salida` s on s.id=d.id where d.id_subtipoDocumento=15 and s.id_sucursal=" & m_int_suc & " and d.id>" & l_int_desde & " and d.id_documento=" & If(l_bol_doc, m_int_alq, 0) & ")")
                Else
                    ' El serial en la OT y la traza de salida para alquiler.
                    s_cuenta(1, "doc_itemDocumento where id_documento=" & l_str_ots.Split(","c)(i) & " and itemDocumento_codigo='" & New equ_equipo(l_int_equipo, c_int_u).a_str_equipo_serial & "'")
                    ' The remisión cases are checked through the link instead of this OT traza.
                    s_cuenta(1, "equ_trazabilidad where id_tipoTrazabilidad=16 and id_equipo=" & l_int_equipo & " and id_documento=" & l_str_ots.Split(","c)(i))
                    ' On the OT path fechaInicioFactura is the despacho date, Today - 2, not the
                    ' fechaCompromiso f_dat(7, 1).
                    l_dtr = f_dtt("select * from equ_detalleAlquiler where id_equipo=" & l_int_equipo).Rows(0)
                    Assert.Equal(Today.AddDays(-2), CDate(l_dtr("fechaInicioFactura_fh")))
                End If
                ' Only doc_Alquiler writes the alquiler on the line. Alquiler leaves 0, even in
                ' case 2, where its object carries m_int_alq. valorPeriodo 2 comes with Alquiler's
                ' daily period.
                Assert.Equal(If(l_bol_doc, m_int_alq, 0), CInt(l_dtr("id_documento.alquiler")))
                Assert.Equal(Today.AddDays(-2), CDate(l_dtr("fechaDespacho_ff")))
                Assert.Equal(If(l_bol_doc, 0.0, 2.0), CDbl(l_dtr("valorPeriodo")))
            Next
            Assert.Equal(160.0, New equ_equipo(l_int_eq1, c_int_u).a_dbl_horometroActual)
        Next
    End Sub
#End Region

#Region "ALQ-7: devolver equipos"
    <Fact>
    Public Sub ALQ_7_devuelveConEntradaPorEquipoYSusComponentes()
        Dim l_int_ter2 As Integer
        ' A second client's sucursal serves as the patio; its address, phone and contact come from
        ' f_int_cliente.
        Dim l_int_patio As Integer = f_int_cliente("P" & m_str, l_int_ter2)
        ' This sets the initial state for entradas, subtype 6, state 51.
        s_estadoInicial(6, 51)
        Dim l_int_eq1 As Integer = f_int_eq("E1", 100)
        Dim l_int_componente As Integer = f_int_eq("E1C", 10, True, l_int_eq1)
        Dim l_int_eq2 As Integer = f_int_eq("E2", 0, False)
        Dim l_dtt As DataTable = f_dtt_equipos(l_int_patio, Today.AddDays(-1), l_int_eq1, 180.0, l_int_eq2, 0.0)
        ' The "id" column must carry the rental line being returned. f_int_lineaAlq has already
        ' moved the equipment to the client's sucursal.
        l_dtt.Rows(0)("id") = f_int_lineaAlq(l_int_eq1, f_dat(1, 5))
        l_dtt.Rows(1)("id") = f_int_lineaAlq(l_int_eq2, f_dat(1, 5))
        ' Only E1's row asks for components, so E1C is expected to move with it.
        l_dtt.Rows(0)("chkcomp") = True

        s_ok(doc_Alquiler.f_str_devolverEquipos(l_dtt, m_obj_alq, c_str_eid, c_str_uid, c_int_u, c_str_cnx, c_str_eid, c_str_u, c_str_uid))

        For Each l_dtr_fila As DataRow In l_dtt.Rows
            ' Una entrada (EN, NUE) al patio con el serial enlazado a la línea, que queda devuelta; el equipo va al patio.
            Dim l_dtr As DataRow = f_dtr_lineaEnlazada(CInt(l_dtr_fila("id_equipo")), "in (select d.id from doc_documento d join `doc_documento.entrada` e on e.id=d.id where d.id_subtipoDocumento=6 and d.id_estadoTipoDocumento=51 and e.id_sucursal=" & l_int_patio & ")")
            ' The linked line must be the one named in the row, now in state 3 with código DEV.
            Assert.Equal({CInt(l_dtr_fila("id")), 3}, {CInt(l_dtr("id")), CInt(l_dtr("estadoalquiler"))})
            Assert.Equal("DEV", l_dtr("detalleAlquiler_codigo"))
            Assert.Equal(Today.AddDays(-1), CDate(l_dtr("fechaDevolucion_ff")))
            Assert.Equal(l_int_patio, New equ_equipo(CInt(l_dtr_fila("id_equipo")), c_int_u).a_int_id_sucursal)
            ' The traza must point at the entrada found through the link.
            s_cuenta(1, "equ_trazabilidad where id_equipo=" & l_dtr_fila("id_equipo") & " and id_documento=" & l_dtr("documento") & " and id_sucursal=" & l_int_patio)
        Next
        ' The table's 180 replaces the starting 100.
        Assert.Equal(180.0, New equ_equipo(l_int_eq1, c_int_u).a_dbl_horometroActual)
        ' El componente vuelve con su equipo.
        Assert.Equal(l_int_patio, New equ_equipo(l_int_componente, c_int_u).a_int_id_sucursal)

        ' Las fechas de devolución antes del despacho o futuras se señalan.
        Dim l_dtt_fechas As New DataTable
        l_dtt_fechas.Columns.Add("id", GetType(Integer))
        l_dtt_fechas.Columns.Add("fechaDev", GetType(Date))
        ' The lines were dispatched on f_dat(1, 5). f_dat(1, 1) is before that, giving
        ' "fechaMenorDespacho"; Today + 5 gives "fechaMayorActual"; f_dat(2, 1) falls between,
        ' giving "". The same line id appears twice, so each row is judged on its own.
        l_dtt_fechas.Rows.Add(l_dtt.Rows(0)("id"), f_dat(1, 1))
        l_dtt_fechas.Rows.Add(l_dtt.Rows(1)("id"), Today.AddDays(5))
        l_dtt_fechas.Rows.Add(l_dtt.Rows(1)("id"), f_dat(2, 1))
        Assert.Equal({"fechaMenorDespacho", "fechaMayorActual", ""}, doc_Alquiler.f_dtt_evaluarfechasNOserializados(l_dtt_fechas).Rows.Cast(Of DataRow).Select(Function(r) r("error").ToString).ToArray())
    End Sub

    <Fact>
    Public Sub ALQ_7_devuelveLosEquiposDeUnaEntradaDelAlquiler()
        Dim l_int_ter2 As Integer
        Dim l_int_patio As Integer = f_int_cliente("P" & m_str, l_int_ter2)
        ' A bodega at the patio, referred to by each entrada item.
        Dim l_obj_bodega As New gen_bodega(c_int_u) With {.a_int_id_sucursal = l_int_patio, .a_str_bodega = "Patio " & m_str}
        s_insertar(l_obj_bodega)
        ' The entrada's fechaCierre, yesterday, is what the trazas are expected to carry, not the
        ' date passed to the devolución call.
        Dim l_obj_entrada As New doc_documento_entrada(c_int_u) With {.a_int_id_documento = m_int_alq, .a_int_id_subtipoDocumento = enu_subTipoDocumento.entrada, .a_int_id_sucursal = l_int_patio, .a_dat_fechaCierre_ff = Today.AddDays(-1)}
        s_insertar(l_obj_entrada)
        Dim l_intV_equipos As Integer() = {f_int_eq("N1", 100), f_int_eq("N2", 0, False)}
        Dim l_intV_lineas As Integer() = l_intV_equipos.Select(Function(e) f_int_lineaAlq(e, f_dat(1, 5))).ToArray()
        ' Each line gets one entrada item, linked through alq_detallealquiler_itemdocumento. The
        ' call receives only the alquiler, the entrada id and a date, so these links are what tie
        ' the entrada to the lines.
        For Each l_int_linea As Integer In l_intV_lineas
            Dim l_obj_item As New doc_itemDocumento(c_int_u) With {.a_int_id_documento = l_obj_entrada.a_int_id, .a_int_id_bodega = l_obj_bodega.a_int_id, .a_dbl_cantidadPlaneado = 1}
            s_insertar(l_obj_item)
            s_insertar(New alq_detallealquiler_itemdocumento(c_int_u) With {.a_int_id_detallealquiler = l_int_linea, .a_int_id_itemdocumento = l_obj_item.a_int_id})
        Next

        ' f_dat(9, 1) is expected as fechaDevolucion on both lines.
        s_ok(Alquiler.f_str_devolverEquipos(m_obj_alq, l_obj_entrada.a_int_id, f_dat(9, 1), c_str_eid, c_str_uid, c_int_u))

        For i As Integer = 0 To 1
            Dim l_obj_linea As New equ_detalleAlquiler(l_intV_lineas(i), c_int_u)
            Assert.Equal("DEV", l_obj_linea.a_str_detalleAlquiler_codigo)
            Assert.Equal(f_dat(9, 1), l_obj_linea.a_dat_fechaDevolucion_ff)
            Dim l_obj_equipo As New equ_equipo(l_intV_equipos(i), c_int_u)
            Assert.Equal(l_int_patio, l_obj_equipo.a_int_id_sucursal)
            ' The contact name is the one f_int_cliente set on the patio's sucursal.
            Assert.Equal("Ana", l_obj_equipo.a_str_nombreContacto)
            ' El movimiento va fechado al cierre de la entrada.
            Assert.Equal(Today.AddDays(-1), CDate(f_obj_valor("select fecha_ff from equ_trazabilidad where id_equipo=" & l_intV_equipos(i) & " and `id_documento.alquiler`=" & m_int_alq & " and id_sucursal=" & l_int_patio)))
        Next
    End Sub

    <Fact>
    Public Sub ALQ_7_fechaLaDevolucionDeLosEquiposDeLasOTsEnLasDosClases()
        For Each l_bol_doc As Boolean In {False, True}
            Dim l_int_eq1 As Integer = f_int_eq("F1" & l_bol_doc, 100)
            Dim l_int_eq2 As Integer = f_int_eq("F2" & l_bol_doc, 0, False)
            Dim l_intV_ots As Integer() = {f_int_ot(l_int_eq1), f_int_ot(l_int_eq2)}
            Dim l_dtt As DataTable = f_dtt_equipos(m_int_suc, f_dat(10, 1), l_int_eq1, 140.0, l_int_eq2, 0.0)
            For i As Integer = 0 To 1
                ' Each row needs its line id and its OT. The lines are dispatched on f_dat(1, 5),
                ' and the table date f_dat(10, 1) is expected as fechaDevolucion.
                l_dtt.Rows(i)("id") = f_int_lineaAlq(CInt(l_dtt.Rows(i)("id_equipo")), f_dat(1, 5))
                l_dtt.Rows(i)("ot") = l_intV_ots(i)
            Next
            If l_bol_doc Then
                ' doc_Alquiler gets the ALQ document and an empty OT list, while Alquiler gets a
                ' blank equ_alquiler and the OT ids.
                s_ok(doc_Alquiler.f_str_reservaDevolverEquipos(l_dtt, m_obj_alq, c_str_eid, c_str_uid, c_int_u, "", c_str_eid, c_str_u, c_str_uid))
            Else
                s_ok(Alquiler.f_str_reservaDevolverEquipos(l_dtt, New equ_alquiler(c_int_u), c_str_eid, c_str_uid, c_int_u, String.Join(",", l_intV_ots), c_str_eid, c_str_u, c_str_uid))
                ' Alquiler registra además el movimiento hacia cada OT.
                s_cuenta(1, "equ_trazabilidad where id_tipoTrazabilidad=16 and horometro=140 and id_equipo=" & l_int_eq1 & " and id_documento=" & l_intV_ots(0))
                ' The table's 140 replaces the starting 100 only in the Alquiler pass.
                Assert.Equal(140.0, New equ_equipo(l_int_eq1, c_int_u).a_dbl_horometroActual)
            End If
            For Each l_dtr As DataRow In l_dtt.Rows
                Assert.Equal(f_dat(10, 1), New equ_detalleAlquiler(CInt(l_dtr("id")), c_int_u).a_dat_fechaDevolucion_ff)
            Next
        Next
    End Sub
#End Region

#Region "ALQ-8: OT de un equipo alquilado"
    <Fact>
    Public Sub ALQ_8_creaLaOTDeServicioBajoElAlquilerSegunElFlujo()
        ' The flow runs from the alquiler subtype, with origin state 0, to OT subtype 2, whose
        ' initial state 21 is set next.
        s_flujo(16, 0, 2)
        s_estadoInicial(2, 21)
        For Each l_str_serial As String In {"M1", "M2"}
            Dim l_int_equipo As Integer = f_int_eq(l_str_serial, 0)
            ' The contact, phone and ubicación set on the equipment are expected to be copied into
            ' the OT.
            s_sql("update equ_equipo set nombreContacto='Luis', telefonoContacto='321', ubicacion='Bodega 2' where id=" & l_int_equipo)
            Dim l_obj_ot As New doc_documento_ot(c_int_u)

            ' The new OT is read back through l_obj_ot.a_int_id, so the call fills the object
            ' passed in. The OT's documento is expected to be the alquiler's name.
            s_ok(doc_Alquiler.f_str_crearOT_alquiler(l_obj_ot, m_obj_alq, f_dat(11, 3), "Revisión " & l_str_serial, c_str_eid, c_str_uid, l_int_equipo, m_int_suc, True))

            Dim l_obj As New doc_documento_ot(l_obj_ot.a_int_id, c_int_u)
            Assert.Equal({m_int_alq, 2, 21, m_int_suc, m_int_ter, l_int_equipo}, {l_obj.a_int_id_documento, l_obj.a_int_id_subtipoDocumento, l_obj.a_int_id_estadoTipoDocumento, l_obj.a_int_id_sucursal, l_obj.a_int_id_tercero_cliente, l_obj.a_int_id_equipo})
            Assert.Equal({"Revisión " & l_str_serial, "Luis", "321", "Bodega 2", "Alquiler " & m_str}, {l_obj.a_str_motivoServicio, l_obj.a_str_contacto, l_obj.a_str_telefono, l_obj.a_str_direccionUbicacion, l_obj.a_str_documento})
            Assert.Equal(f_dat(11, 3), l_obj.a_dat_fechaCompromiso_fh)
        Next
    End Sub

    <Fact>
    Public Sub ALQ_8_creaLaOTDelEquipoDesdeElAlquilerEnLasDosClases()
        Dim l_int_ter2 As Integer
        ' The equipment sits in a second client's sucursal, so the test can tell whether the OT
        ' took the equipment's client or the alquiler's.
        Dim l_int_suc2 As Integer = f_int_cliente("Z" & m_str, l_int_ter2)
        s_estadoInicial(16, 91)
        s_estadoInicial(2, 21)
        Dim l_int_equipo As Integer = f_int_eq("Q1", 0, True, 0, l_int_suc2)
        For Each l_bol_ejecutar As Boolean In {True, False}
            ' doc_Alquiler: la OT toma el subtipo del alquiler y, al ejecutar el alquiler, su cliente.
            Dim l_obj_ot As New doc_documento_ot(c_int_u)
            ' With ejecutar True the client is the alquiler's and the sucursal is 0; with False
            ' both come from the equipment. The OT is not hung under the alquiler (id_documento 0)
            ' and keeps the alquiler's subtype 16 with state 91.
            s_ok(doc_Alquiler.f_str_crearOT(l_obj_ot, m_obj_alq, f_dat(12, 1), "Cambio de aceite", c_str_eid, c_str_uid, l_int_equipo, l_bol_ejecutar))
            Dim l_obj As New doc_documento_ot(l_obj_ot.a_int_id, c_int_u)
            Assert.Equal({0, 16, 91, l_int_equipo}, {l_obj.a_int_id_documento, l_obj.a_int_id_subtipoDocumento, l_obj.a_int_id_estadoTipoDocumento, l_obj.a_int_id_equipo})
            Assert.Equal({If(l_bol_ejecutar, m_int_ter, l_int_ter2), If(l_bol_ejecutar, 0, l_int_suc2)}, {l_obj.a_int_id_tercero_cliente, l_obj.a_int_id_sucursal})

            ' Alquiler: el subtipo y, al ejecutar el alquiler, la sucursal y el cliente del alquiler.
            l_obj_ot = New doc_documento_ot(c_int_u)
            ' Alquiler takes the subtype from equ_alquiler, here the OT subtype, with the initial
            ' state 21. With ejecutar True, sucursal and client come from equ_alquiler; otherwise
            ' they come from the equipment.
            s_ok(Alquiler.f_str_crearOT(l_obj_ot, New equ_alquiler(c_int_u) With {.a_int_id_subtipoDocumento = enu_subTipoDocumento.ordenTrabajo, .a_int_id_sucursal = m_int_suc, .a_int_id_tercero = m_int_ter, .a_str_alquiler = "Alq " & m_str},
                                                    f_dat(12, 2), "Cambio de llantas", c_str_eid, c_str_uid, l_int_equipo, l_bol_ejecutar))
            l_obj = New doc_documento_ot(l_obj_ot.a_int_id, c_int_u)
            Assert.Equal({2, 21, If(l_bol_ejecutar, m_int_suc, l_int_suc2), If(l_bol_ejecutar, m_int_ter, l_int_ter2)}, {l_obj.a_int_id_subtipoDocumento, l_obj.a_int_id_estadoTipoDocumento, l_obj.a_int_id_sucursal, l_obj.a_int_id_tercero_cliente})
            Assert.Equal({"Cambio de llantas", "Alq " & m_str}, {l_obj.a_str_motivoServicio, l_obj.a_str_documento})
        Next
    End Sub
#End Region

#Region "ALQ-9: facturar un periodo"
    ''' <summary>Una línea de pago de marzo para el equipo.</summary>
    Private Shared Function f_obj_lineaPago(ByVal p_int_equipo As Integer) As equ_detallePagoAlquiler
        ' The value is 500 over month 3, days 1 to 31. These dates reappear in the item text
        ' asserted in ALQ_9_cobraLasHoras….
        Dim l_obj As New equ_detallePagoAlquiler(c_int_u) With {.a_int_id_equipo = p_int_equipo, .a_dat_fechaInicial_ff = f_dat(3, 1), .a_dat_fechaFin_ff = f_dat(3, 31), .a_dbl_valor = 500}
        s_insertar(l_obj)
        Return l_obj
    End Function

    ''' <summary>El ítem de documento al que quedó ligada la línea de pago.</summary>
    Private Shared Function f_obj_itemDelPago(ByVal p_obj_pago As equ_detallePagoAlquiler) As doc_itemDocumento
        ' The payment line is reloaded, so the id_itemDocumento written by the method under test
        ' is read from the database rather than from the in-memory object.
        Return New doc_itemDocumento(New equ_detallePagoAlquiler(p_obj_pago.a_int_id, c_int_u).a_int_id_itemDocumento, c_int_u)
    End Function

    <Fact>
    Public Sub ALQ_9_facturaElPeriodoPorEquipoYPorElemento()
        s_estadoInicial(5, 41)

        ' The preliquidación is created from the ALQ document; its fields are then expected to
        ' come from the alquiler, the given sucursal and the working user.
        Dim l_int_pre As Integer = doc_Alquiler.f_int_crearPRE(m_obj_alq, c_int_u, m_int_suc, c_str_eid, c_str_uid)

        Dim l_obj_pre As New doc_documento_cotizacion(l_int_pre, c_int_u)
        Assert.Equal({m_int_alq, 5, 41, m_int_suc, m_int_ter, c_int_u}, {l_obj_pre.a_int_id_documento, l_obj_pre.a_int_id_subtipoDocumento, l_obj_pre.a_int_id_estadoTipoDocumento,
                     l_obj_pre.a_int_id_sucursal, l_obj_pre.a_int_id_tercero_cliente, l_obj_pre.a_int_id_usuario_asesor})
        ' Una línea por equipo con el precio del periodo y el descuento de lo cotizado.
        Dim l_int_catalogo As Integer = f_int_catalogo("Montacargas " & m_str, 500)
        Dim l_int_cotizado As Integer = f_int_item(m_int_alq, l_int_catalogo, 1, 500)
        ' The quoted item carries a 10% discount, so each equipment's item is expected at 500 −
        ' 10% = 450.
        s_sql("update doc_itemDocumento set porcdto=10 where id=" & l_int_cotizado)
        For Each l_str_serial As String In {"P1", "P2"}
            Dim l_int_equipo As Integer = f_int_eq(l_str_serial, 0)
            s_sql("update equ_equipo set `id_catalogo.equipo`=" & l_int_catalogo & " where id=" & l_int_equipo)
            Dim l_obj_pago As equ_detallePagoAlquiler = f_obj_lineaPago(l_int_equipo)
            ' The last item id ties the equipment to the quoted item. Its text must begin
            ' "Alquiler - ", then the catalog name and the serial, then " desde ".
            s_ok(doc_Alquiler.f_str_insertarSerialADocumento(New equ_equipo(l_int_equipo, c_int_u), l_int_pre, 500, l_obj_pago, "", l_int_cotizado, c_int_u, c_str_eid, c_str_uid))
            Dim l_obj_item As doc_itemDocumento = f_obj_itemDelPago(l_obj_pago)
            Assert.Equal(l_int_pre, l_obj_item.a_int_id_documento)
            Assert.Equal(450.0, l_obj_item.a_dbl_totalPlaneado)
            Assert.StartsWith("Alquiler - Montacargas " & m_str & " " & l_str_serial & m_str & " desde ", l_obj_item.a_str_itemDocumento)
        Next
        ' Un elemento no serializado con su cantidad, y la copia de un elemento con lo ejecutado.
        Dim l_obj_noSerial As New doc_itemDocumento(f_int_item(m_int_alq, f_int_catalogo("Andamio " & m_str, 40), 5, 40), c_int_u)
        ' 5 units at 40 are expected to give a total of 200, under the name given.
        s_ok(doc_Alquiler.f_str_insertarNOSerialADocumento(l_obj_noSerial, l_int_pre, 40, "Andamios de marzo", 0, c_int_u, c_str_eid, c_str_uid))
        s_cuenta(1, "doc_itemDocumento where totalPlaneado=200 and itemDocumento='Andamios de marzo' and id_documento=" & l_int_pre)
        ' cantidadEjecutado 2 is set only on the in-memory object, and the copies are expected to
        ' carry it, with a planned total of 3 × 30 = 90. Both classes insert one copy each, hence
        ' the count of 2.
        Dim l_obj_elemento As New doc_itemDocumento(f_int_item(m_int_alq, f_int_catalogo("Operador " & m_str, 30), 3, 30), c_int_u) With {.a_dbl_cantidadEjecutado = 2}
        s_ok(doc_Alquiler.f_str_insertarElementoADocumento(l_obj_elemento, l_int_pre, c_int_u, c_str_eid, c_str_uid))
        s_ok(Alquiler.f_str_insertarElementoADocumento(l_obj_elemento, l_int_pre, c_int_u, c_str_eid, c_str_uid))
        s_cuenta(2, "doc_itemDocumento where totalPlaneado=90 and cantidadEjecutado=2 and id_itemDocumento=" & l_obj_elemento.a_int_id & " and id_documento=" & l_int_pre)
    End Sub

    <Fact>
    Public Sub ALQ_9_cobraLasHorasIncluidasYLasExtraDelHorometro()
        s_estadoInicial(5, 41)
        ' Alquiler's f_int_crearPRE takes the client, sucursal and name directly instead of a
        ' document.
        Dim l_int_pre As Integer = Alquiler.f_int_crearPRE(m_int_ter, m_int_suc, "Pre " & m_str, c_int_u, c_str_eid, c_str_uid)
        Dim l_obj_pre As New doc_documento_cotizacion(l_int_pre, c_int_u)
        Assert.Equal({5, 41, m_int_suc}, {l_obj_pre.a_int_id_subtipoDocumento, l_obj_pre.a_int_id_estadoTipoDocumento, l_obj_pre.a_int_id_sucursal})
        Assert.Equal("Pre " & m_str, l_obj_pre.a_str_documento)

        ' Tarifa por horas: 100 incluidas a 50 y la hora extra a 70.
        Dim l_int_horas As Integer = f_int_item(m_int_alq, f_int_catalogo("Hora grua " & m_str, 50, 1), 1, 50)
        ' Both hourly items use periodoAlquiler 1. The line's tarifas give 100 included hours on
        ' the item at 50 and treat the item at 70 as the extra period.
        Dim l_int_extra As Integer = f_int_item(m_int_alq, f_int_catalogo("Hora extra " & m_str, 70, 1), 1, 70)
        Dim l_obj_equipo As New equ_equipo(f_int_eq("H1", 1150), c_int_u)
        Dim l_int_linea As Integer = f_int_lineaAlq(l_obj_equipo.a_int_id, f_dat(3, 1))
        s_insertar(New alq_tarifa(c_int_u) With {.a_int_id_detalleAlquiler = l_int_linea, .a_int_id_itemDocumento = l_int_horas, .a_int_id_tipoTarifa = enu_tipoTarifa.ElementoAlquilado, .a_dbl_horasIncluidas = 100})
        s_insertar(New alq_tarifa(c_int_u) With {.a_int_id_detalleAlquiler = l_int_linea, .a_int_id_itemDocumento = l_int_extra, .a_int_id_tipoTarifa = CInt(enu_tipoTarifa.PeriodoExtra)})
        ' The earlier reading of 1000 is dated before the period and is the starting point for
        ' counting hours.
        s_sql("insert into equ_trazabilidad (eid, active, id_equipo, fecha_ff, horometro, id_tipoTrazabilidad) values ('01', 1, " & l_obj_equipo.a_int_id & ", '2025-02-28', 1000, 7)")

        ' 1150 - 1000 - 10 de standby = 140 horas: 100 incluidas y 40 extra.
        s_ok(Alquiler.f_str_insertarSerialADocumento(l_obj_equipo, l_int_pre, 0, f_obj_lineaPago(l_obj_equipo.a_int_id), "Marzo ", l_int_horas, l_int_linea, 10, 1150, 50, f_dat(3, 1), c_int_u, c_str_eid, c_str_uid))

        ' The included item line is expected at 100 × 50 = 5000 and the extra line at 40 × 70 =
        ' 2800. Lines are read in payment-line order, and the extra line carries the serial as its
        ' code.
        Dim l_dtt As DataTable = f_dtt("select i.cantidadPlaneado, i.totalPlaneado, i.itemDocumento_codigo from equ_detallePagoAlquiler p join doc_itemDocumento i on i.id=p.id_itemDocumento where p.id_equipo=" & l_obj_equipo.a_int_id & " order by p.id")
        Assert.Equal({100.0, 5000.0, 40.0, 2800.0}, {CDbl(l_dtt.Rows(0)(0)), CDbl(l_dtt.Rows(0)(1)), CDbl(l_dtt.Rows(1)(0)), CDbl(l_dtt.Rows(1)(1))})
        Assert.Equal("H1" & m_str, l_dtt.Rows(1)("itemDocumento_codigo"))

        ' Un elemento que no es por horas se cobra por unidad.
        Dim l_obj_pagoUnidad As equ_detallePagoAlquiler = f_obj_lineaPago(l_obj_equipo.a_int_id)
        ' An item without an hourly period is charged per unit, so the total is the 650 passed;
        ' reading, standby hours and hourly price are 0.
        s_ok(Alquiler.f_str_insertarSerialADocumento(l_obj_equipo, l_int_pre, 650, l_obj_pagoUnidad, "Marzo ", f_int_item(m_int_alq, f_int_catalogo("Mes " & m_str, 650), 1, 650), l_int_linea, 0, 0, 0, Now, c_int_u, c_str_eid, c_str_uid))
        Dim l_obj_item As doc_itemDocumento = f_obj_itemDelPago(l_obj_pagoUnidad)
        Assert.Equal(650.0, l_obj_item.a_dbl_totalPlaneado)
        ' CStr of the dates follows the culture set by m_obj_cultura, so the expected text only
        ' matches under it.
        Assert.Equal("Marzo H1" & m_str & " entre " & CStr(f_dat(3, 1)) & " y " & CStr(f_dat(3, 31)), l_obj_item.a_str_itemDocumento)
    End Sub

    <Fact>
    Public Sub ALQ_9_cuentaLosDiasDeStandByDelEquipo()
        Dim l_int_equipo As Integer = f_int_eq("B1", 0)
        ' Half of the 8-hour average is 4 hours, the threshold for a standby day.
        s_sql("update equ_equipo set promedioHoras=8 where id=" & l_int_equipo)
        Dim l_int_ot As Integer = f_int_ot(l_int_equipo, 0)
        ' Más de la mitad del promedio (4 h) el 2 y el 6 de marzo; menos el 3.
        For Each l_objV As Object() In {New Object() {New Date(2025, 3, 2, 8, 0, 0), 5}, New Object() {New Date(2025, 3, 3, 8, 0, 0), 2}, New Object() {New Date(2025, 3, 6, 9, 0, 0), 6}}
            ' Each programación is an assigned OT block with its start and duration in hours.
            s_insertar(New ort_programacion(c_int_u) With {.a_int_id_documento_ot = l_int_ot, .a_dat_desde_fh = CDate(l_objV(0)), .a_dbl_duracion = CDbl(l_objV(1)), .a_int_id_tipoProgramacion = enu_tipoProgramacion.ot_asignada})
        Next
        ' From f_dat(3, 1) 15:00 to f_dat(3, 6) 09:00 only the 5-hour day is expected to count,
        ' giving 1; the 6-hour block starting at the end instant does not. From f_dat(3, 1) to
        ' f_dat(3, 7) it counts too, giving 2. The 2-hour day counts in neither call.
        Assert.Equal(1, doc_Alquiler.f_int_diasStandByXEquipo(l_int_equipo, New Date(2025, 3, 1, 15, 0, 0), New Date(2025, 3, 6, 9, 0, 0), c_str_eid))
        Assert.Equal(2, Alquiler.f_int_diasStandByXEquipo(l_int_equipo, f_dat(3, 1), f_dat(3, 7), c_str_eid))
    End Sub
#End Region

#Region "ALQ-10: tarifas de las líneas del alquiler"
    <Fact>
    Public Sub ALQ_10_tarificaLasLineasConLasListasDePrecioDelAlquiler()
        ' Two lines of new equipment are dispatched on f_dat(4, 1).
        Dim l_int_linea1 As Integer = f_int_lineaAlq(f_int_eq("K1", 0), f_dat(4, 1))
        Dim l_int_linea2 As Integer = f_int_lineaAlq(f_int_eq("K2", 0), f_dat(4, 1))
        ' La lista de la sucursal: precio propio para un catálogo y 15% de descuento para un tipo.
        Dim l_int_conPrecio As Integer = f_int_catalogo("Grua " & m_str, 1000)
        Dim l_int_conDescuento As Integer = f_int_catalogo("Andamio " & m_str, 300)
        ' This creates a price list and links it to the client's sucursal.
        Dim l_int_lista As Integer = f_int_id("insert into cat_listaPrecio (eid, active, listaPrecio) values ('01', 1, 'Lista " & m_str & "')")
        s_sql("insert into ter_sucursal_listaprecio (eid, active, id_sucursal, id_listaprecio) values ('01', 1, " & m_int_suc & ", " & l_int_lista & ")")
        ' The list price is 800 instead of the catalog's 1000.
        s_sql("insert into cat_catalogo_listaPrecio (eid, active, id_listaPrecio, id_catalogo, precioventa) values ('01', 1, " & l_int_lista & ", " & l_int_conPrecio & ", 800)")
        ' The 15% is keyed on tipoCatalogo; only the descuento catalog has that tipo.
        s_sql("insert into cat_tipoCatalogo_listaPrecio (eid, active, id_listaprecio, id_tipocatalogo, porcentaje) values ('01', 1, " & l_int_lista & ", " & New cat_catalogo(l_int_conDescuento, c_int_u).a_int_id_tipoCatalogo & ", 15)")
        Dim l_int_item As Integer = f_int_item(m_int_alq, l_int_conDescuento, 1, 300)
        ' An existing tarifa with 4 hours on the second line, which the third row below updates.
        Dim l_obj_tarifa As New alq_tarifa(c_int_u) With {.a_int_id_detalleAlquiler = l_int_linea2, .a_int_id_itemDocumento = l_int_item, .a_int_id_tipoTarifa = enu_tipoTarifa.ElementoAlquilado, .a_dbl_horasIncluidas = 4}
        s_insertar(l_obj_tarifa)
        Dim l_dtt As New DataTable
        For Each l_str As String In {"id", "id_itemdocumento", "id_catalogo", "id_detalle", "id_tipotarifa", "cantidadincluida", "horasincluida"}
            l_dtt.Columns.Add(l_str, GetType(Integer))
        Next
        l_dtt.Rows.Add(0, 0, l_int_conPrecio, l_int_linea1, 1, 2, 8)
        l_dtt.Rows.Add(0, l_int_item, l_int_conDescuento, l_int_linea1, 2, 1, 0)
        l_dtt.Rows.Add(l_obj_tarifa.a_int_id, l_int_item, l_int_conDescuento, l_int_linea2, 1, 3, 6)

        ' Each returned row has an error column that must be empty.
        Assert.All(doc_Alquiler.f_dtt_crearTarifas(l_dtt, m_int_alq, c_int_u, c_str_eid, c_str_uid).Rows.Cast(Of DataRow), Sub(r) s_ok(r("error").ToString))

        ' La línea nueva con el precio de la lista, y su tarifa.
        s_cuenta(1, "alq_tarifa t join doc_itemDocumento i on i.id=t.id_itemDocumento where i.valorUnitarioPlaneado=800 and t.horasIncluidas=8 and t.cantidadIncluida=2 and t.tarifa='Grua " & m_str &
                 "' and i.id_documento=" & m_int_alq & " and i.id_catalogo=" & l_int_conPrecio & " and t.id_detalleAlquiler=" & l_int_linea1)
        ' La línea existente toma el descuento del tipo; su tarifa se agrega a una línea y se actualiza en la otra.
        Assert.Equal(15.0, New doc_itemDocumento(l_int_item, c_int_u).a_dbl_porcdto)
        s_cuenta(1, "alq_tarifa where id_tipoTarifa=2 and id_itemDocumento=" & l_int_item & " and id_detalleAlquiler=" & l_int_linea1)
        l_obj_tarifa = New alq_tarifa(l_obj_tarifa.a_int_id, c_int_u)
        Assert.Equal({6.0, 3.0}, {l_obj_tarifa.a_dbl_horasIncluidas, CDbl(l_obj_tarifa.a_int_cantidadIncluida)})
    End Sub

    <Fact>
    Public Sub ALQ_10_registraLasTarifasDeLasLineasDespachadas()
        Dim l_int_linea As Integer = f_int_lineaAlq(f_int_eq("G1", 0), f_dat(4, 1))
        Dim l_int_item As Integer = f_int_item(m_int_alq, f_int_catalogo("Mes " & m_str, 900), 1, 900)
        Dim l_int_catalogo As Integer = f_int_catalogo("Operador " & m_str, 120)
        ' This item belongs to another alquiler; its row below tests how a foreign item is
        ' handled.
        Dim l_int_ajeno As Integer = f_int_item(f_obj_alquiler(m_int_ter, "otro" & m_str).a_int_id, l_int_catalogo, 1, 120)
        Dim l_dtt As New DataTable
        ' The columns are untyped strings; Rows.Add converts the values.
        For Each l_str As String In {"id_itemdocumento", "id_detallealquiler", "id_tipotarifa", "horasincluida", "id_catalogo", "error"}
            l_dtt.Columns.Add(l_str)
        Next
        l_dtt.Rows.Add(l_int_item, l_int_linea, 1, 8, 0)
        l_dtt.Rows.Add(l_int_ajeno, l_int_linea, 2, 0, l_int_catalogo)
        ' Con una fila sin ítem no se registra ninguna.
        l_dtt.Rows.Add(0, l_int_linea, 3, 0, 0)
        ' The return value is ignored here; only the count of zero registered tarifas matters.
        doc_Alquiler.f_dtt_registrartarifas(l_dtt, m_int_alq, c_int_u, c_str_eid, c_str_uid)
        s_cuenta(0, "alq_tarifa where id_detalleAlquiler=" & l_int_linea)

        ' With the bad row removed, both rows should register. Row 1 is on the alquiler's own item
        ' and named after it ("Item " & catalog id); row 2 is named after the catalog.
        l_dtt.Rows.RemoveAt(2)
        Assert.All(doc_Alquiler.f_dtt_registrartarifas(l_dtt, m_int_alq, c_int_u, c_str_eid, c_str_uid).Rows.Cast(Of DataRow), Sub(r) s_ok(r("error").ToString))
        s_cuenta(1, "alq_tarifa where id_tipoTarifa=1 and horasIncluidas=8 and tarifa='Item " & New doc_itemDocumento(l_int_item, c_int_u).a_int_id_catalogo & "' and id_itemDocumento=" & l_int_item & " and id_detalleAlquiler=" & l_int_linea)
        ' Un ítem que no es del alquiler se agrega al alquiler con el precio del catálogo.
        s_cuenta(1, "alq_tarifa where id_tipoTarifa=2 and tarifa='Operador " & m_str & "' and id_detalleAlquiler=" & l_int_linea)
        s_cuenta(1, "doc_itemDocumento where valorUnitarioPlaneado=120 and id_catalogo=" & l_int_catalogo & " and id_documento=" & m_int_alq)
    End Sub
#End Region

#Region "ALQ-11: consultas de documentos del alquiler"
    ''' <summary>Una remisión (RS) o una entrada (EN) del alquiler en la sucursal del cliente, cerrada en la fecha, con una línea del catálogo ejecutada.</summary>
    Private Function f_int_movimiento(ByVal p_bol_salida As Boolean, ByVal p_dat_cierre As Date, Optional ByVal p_int_catalogo As Integer = 0, Optional ByVal p_dbl_cantidad As Double = 0, Optional ByVal p_int_sucursal As Integer = 0) As Integer
        ' p_bol_salida chooses a salida for RS (subtype 7, state 64) or an entrada for EN (subtype
        ' 6, state 54). Both are under m_int_alq and closed on p_dat_cierre.
        Dim l_obj As doc_documento = If(p_bol_salida, CType(New doc_documento_salida(c_int_u) With {.a_int_id_sucursal = If(p_int_sucursal = 0, m_int_suc, p_int_sucursal)}, doc_documento),
                                        New doc_documento_entrada(c_int_u) With {.a_int_id_sucursal = If(p_int_sucursal = 0, m_int_suc, p_int_sucursal)})
        With l_obj
            .a_int_id_subtipoDocumento = If(p_bol_salida, 7, 6)
            .a_int_id_estadoTipoDocumento = If(p_bol_salida, 64, 54)
            .a_str_prefijo = If(p_bol_salida, "RS", "EN")
            .a_int_id_documento = m_int_alq
            .a_dat_fechaCierre_ff = p_dat_cierre
        End With
        s_insertar(l_obj)
        ' The item is added only when a catalog is given, with equal planned and executed
        ' quantities at price 10.
        If p_int_catalogo > 0 Then s_sql("update doc_itemDocumento set cantidadEjecutado=" & p_dbl_cantidad & " where id=" & f_int_item(l_obj.a_int_id, p_int_catalogo, p_dbl_cantidad, 10))
        Return l_obj.a_int_id
    End Function

    <Fact>
    Public Sub ALQ_11_consultaLoFacturadoYLosDocumentosDelAlquiler()
        Dim l_int_catalogo As Integer = f_int_catalogo("Andamio " & m_str, 10)
        ' Dos equipos facturados, uno sin facturar y un elemento no serializado facturado.
        Dim l_intV_lineas As Integer() = {f_int_lineaAlq(f_int_eq("I1", 0), f_dat(1, 2)), f_int_lineaAlq(f_int_eq("I2", 0), f_dat(1, 2)), f_int_lineaAlq(f_int_eq("I3", 0), f_dat(1, 2)), f_int_linea(m_int_alq, 0, 5, f_dat(1, 2))}
        ' I1 and the element line were last invoiced on f_dat(2, 1), I2 on f_dat(3, 1), and I3
        ' never.
        s_sql("update equ_detalleAlquiler set fechaUltimaFactura_fh='2025-02-01' where id in (" & l_intV_lineas(0) & "," & l_intV_lineas(3) & ")")
        s_sql("update equ_detalleAlquiler set fechaUltimaFactura_fh='2025-03-01' where id=" & l_intV_lineas(1))
        s_sql("update equ_detalleAlquiler set id_catalogo=" & l_int_catalogo & " where id=" & l_intV_lineas(3))

        ' The expected order is I2 then I1, the later invoice first. I3 and the element line are
        ' left out; the element line is what the non-serialized query returns.
        Assert.Equal({l_intV_lineas(1), l_intV_lineas(0)}, doc_Alquiler.f_dtt_facturasAlquilerEquipo(m_int_alq, c_str_eid).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())
        Assert.Equal({l_intV_lineas(3)}, doc_Alquiler.f_dtt_facturasAlquilerNoSerializado(m_int_alq, c_str_eid).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())

        ' Los documentos que cuelgan del alquiler.
        Dim l_int_rs As Integer = f_int_movimiento(True, f_dat(2, 1), l_int_catalogo, 10)
        ' The remisión moves 10 andamios, closed f_dat(2, 1); this entrada returns 4, closed
        ' f_dat(2, 10).
        Dim l_int_en As Integer = f_int_movimiento(False, f_dat(2, 10), l_int_catalogo, 4)
        Dim l_int_ot As Integer = f_int_ot(0)
        Assert.Equal(4, doc_Alquiler.f_dtt_docsEnAlquiler(l_int_rs, c_str_eid).Rows.Count)
        Assert.Equal(0, doc_Alquiler.f_dtt_docsEnAlquiler(l_int_ot, c_str_eid).Rows.Count)
        ' The variable starts at -1 so the ByRef result is seen to be overwritten: m_int_alq for
        ' the remisión, then 0 for the OT.
        Dim l_int_alquiler As Integer = -1
        Assert.True(doc_Alquiler.f_bol_perteneceAUnAlquiler(l_int_rs, l_int_alquiler))
        Assert.Equal(m_int_alq, l_int_alquiler)
        Assert.False(doc_Alquiler.f_bol_perteneceAUnAlquiler(l_int_ot, l_int_alquiler))
        Assert.Equal(0, l_int_alquiler)
        Assert.True(doc_Alquiler.f_bol_docHijoALQ(New doc_documento(l_int_en, c_int_u)))
        Assert.False(doc_Alquiler.f_bol_docHijoALQ(New doc_documento(m_int_alq, c_int_u)))
        ' Solo la remisión tiene movimiento de equipos en el alquiler.
        s_sql("insert into equ_trazabilidad (eid, active, id_equipo, id_documento, `id_documento.alquiler`) values ('01', 1, 1, " & l_int_rs & ", " & m_int_alq & ")")
        Assert.True(New doc_Alquiler().f_bol_registroTraza(l_int_rs))
        Assert.False(New doc_Alquiler().f_bol_registroTraza(l_int_en))

        ' Saldo de un elemento no serializado en la sucursal: lo despachado menos lo devuelto a la fecha.
        Assert.Equal(10.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(f_dat(2, 5), m_int_alq, l_int_catalogo, m_int_suc, 0))
        ' At f_dat(2, 5) only the remisión counts, giving 10. At f_dat(3, 1) the entrada counts
        ' too, giving 10 − 4 = 6. Passing the entrada id as the last argument leaves it out,
        ' giving 10. Another sucursal id has nothing, giving 0.
        Assert.Equal(6.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(f_dat(3, 1), m_int_alq, l_int_catalogo, m_int_suc, 0))
        Assert.Equal(10.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(f_dat(3, 1), m_int_alq, l_int_catalogo, m_int_suc, l_int_en))
        Assert.Equal(0.0, New doc_Alquiler().f_dbl_obtenerSaldohistorico(f_dat(3, 1), m_int_alq, l_int_catalogo, m_int_suc + 1, 0))

        ' Sucursales para alquiler y subtipo de alquiler.
        Assert.False(doc_Alquiler.f_bol_sucursalParaAlquiler(m_int_suc, c_str_eid))
        ' Setting paraAlquiler is what turns the answer from False to True.
        s_sql("update ter_sucursal set paraAlquiler=1 where id=" & m_int_suc)
        Assert.True(doc_Alquiler.f_bol_sucursalParaAlquiler(m_int_suc, c_str_eid))
        ' The alquiler subtype is expected to be 16 for the test eid in both classes and 0 for the
        ' eid "99".
        Assert.Equal({16, 16, 0}, {doc_Alquiler.f_int_subtipoAlquiler(c_str_eid), Alquiler.f_int_subtipoAlquiler(c_str_eid), Alquiler.f_int_subtipoAlquiler("99")})
    End Sub

#End Region

#Region "ALQ-12: estado de alquiler y reserva de los equipos"
    <Fact>
    Public Sub ALQ_12_diceEnQueAlquilerEstaOQuienReservaCadaEquipo()
        ' This is a second sucursal of the same client, marked paraAlquiler, where the reserved
        ' equipment sits.
        Dim l_int_patio As Integer = Datos.f_int_sucursal(m_int_ter, "Patio " & m_str)
        s_sql("update ter_sucursal set paraAlquiler=1 where id=" & l_int_patio)
        Dim l_int_alq2 As Integer = f_obj_alquiler(m_int_ter, "2" & m_str).a_int_id
        Dim l_int_alquilado As Integer = f_int_eq("A1", 0)
        Dim l_int_doble As Integer = f_int_eq("A2", 0)
        Dim l_int_libre As Integer = f_int_eq("A3", 0)
        Dim l_int_reservado As Integer = f_int_eq("A4", 0, True, 0, l_int_patio)
        ' A1 has a line in this alquiler. A2 has lines in both alquileres. A3 has a line in the
        ' second alquiler that is already returned. A4 is reserved (state 1) in the second
        ' alquiler, with despacho in 10 days.
        f_int_lineaAlq(l_int_alquilado, f_dat(1, 5))
        f_int_lineaAlq(l_int_doble, f_dat(1, 5))
        f_int_linea(l_int_alq2, l_int_doble, 10, f_dat(1, 6), 2, m_int_suc)
        f_int_linea(l_int_alq2, l_int_reservado, 10, Today.AddDays(10), 1, l_int_patio)
        ' Una línea ya devuelta no cuenta.
        s_sql("update equ_detalleAlquiler set fechaDevolucion_ff='2025-02-01' where id=" & f_int_linea(l_int_alq2, l_int_libre, 10, f_dat(1, 5), 2, m_int_suc))
        Dim l_str_equipos As String = l_int_alquilado & "," & l_int_doble & "," & l_int_libre & "," & l_int_reservado

        ' The result has one entry per equipment, in input order. It holds the alquiler id, −1 for
        ' equipment in two open alquileres, and 0 when the equipment is free or only reserved.
        Assert.Equal(m_int_alq & ",-1,0,0", Equipo.f_str_alquilerDeEquipos(l_str_equipos, c_str_eid))
        Assert.Equal(m_int_alq.ToString, Equipo.f_int_alquilerDelEquipo(l_int_alquilado, c_str_eid))
        ' Reservations are reported separately, and only A4 shows the second alquiler.
        Assert.Equal("0,0,0," & l_int_alq2, Equipo.f_str_EquiposReservados(l_str_equipos, c_str_eid))
        Assert.Equal(l_int_alq2, Equipo.f_int_equipoReservado(l_int_reservado, c_str_eid))
        Assert.Equal(doc_Alquiler.enu_estadoEquipo.alquilado, Equipo.f_enu_estadoAlquilerEquipo(l_int_alquilado, m_int_alq))
        Assert.Equal(doc_Alquiler.enu_estadoEquipo.reservado, Equipo.f_enu_estadoAlquilerEquipo(l_int_reservado, l_int_alq2))
        ' A3, asked about this alquiler, where it has no line, is expected as duplicado.
        Assert.Equal(doc_Alquiler.enu_estadoEquipo.duplicado, Equipo.f_enu_estadoAlquilerEquipo(l_int_libre, m_int_alq))
    End Sub

    <Fact>
    Public Sub ALQ_12_detallaLosAlquileresAbiertosYElAlquilerActualDelEquipo()
        ' The short name set here appears in the detail text.
        s_sql("update ter_tercero set tercero_nombreCorto='Cli" & m_str & "' where id=" & m_int_ter)
        Dim l_int_alquilado As Integer = f_int_eq("W1", 0)
        Dim l_int_reservado As Integer = f_int_eq("W2", 0)
        Dim l_int_libre As Integer = f_int_eq("W3", 0)
        Dim l_int_linea1 As Integer = f_int_lineaAlq(l_int_alquilado, f_dat(1, 5))
        Dim l_int_linea2 As Integer = f_int_linea(m_int_alq, l_int_reservado, 10, Today.AddDays(10), 1, m_int_suc)
        ' The detail text is "al", then the short name, then the despacho date in the culture's
        ' short format.
        Dim l_str_alquilado As String = "al Cli" & m_str & " " & FormatDateTime(f_dat(1, 5), DateFormat.ShortDate)

        ' Entries come in input order. Rented and reserved equipment give "<line id>$<text>" and
        ' free equipment gives "0". Reserved equipment uses "re" and its planned despacho date.
        Assert.Equal(l_int_linea1 & "$" & l_str_alquilado & ",0," & l_int_linea2 & "$re Cli" & m_str & " " & FormatDateTime(Today.AddDays(10), DateFormat.ShortDate),
                     Equipo.f_str_alquilerDeEquiposDetalle(l_int_alquilado & "," & l_int_libre & "," & l_int_reservado, c_str_eid))
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id_equipo", GetType(Integer))
        l_dtt.Columns.Add("equipo_serial", GetType(String))
        l_dtt.Rows.Add(l_int_alquilado, "W1" & m_str)
        l_dtt.Rows.Add(l_int_libre, "W3" & m_str)
        ' The method returns the table with id_alquilerEquipo and detalleAlquilerEquipo filled in;
        ' free equipment gets "0" and "".
        l_dtt = Equipo.f_dtt_alquilerDeEquipos(l_dtt, c_str_eid)
        Assert.Equal({l_int_linea1.ToString, l_str_alquilado, "0", ""}, {l_dtt.Rows(0)("id_alquilerEquipo"), l_dtt.Rows(0)("detalleAlquilerEquipo"), l_dtt.Rows(1)("id_alquilerEquipo"), l_dtt.Rows(1)("detalleAlquilerEquipo")})

        ' El alquiler actual es aquel con un número impar de movimientos del equipo.
        Dim l_int_rs As Integer = f_int_movimiento(True, f_dat(1, 5))
        ' One traza under the alquiler is an odd count, so this alquiler is the current one.
        s_sql("insert into equ_trazabilidad (eid, active, id_equipo, id_documento, `id_documento.alquiler`) values ('01', 1, " & l_int_alquilado & ", " & l_int_rs & ", " & m_int_alq & ")")
        Assert.Equal(m_int_alq, New doc_Alquiler().f_int_obtenerAlquilerActualEquipo(l_int_alquilado))
        ' A second traza makes the count even, so no current alquiler: 0.
        s_sql("insert into equ_trazabilidad (eid, active, id_equipo, `id_documento.alquiler`) values ('01', 1, " & l_int_alquilado & ", " & m_int_alq & ")")
        Assert.Equal(0, New doc_Alquiler().f_int_obtenerAlquilerActualEquipo(l_int_alquilado))
        ' Un equipo del cliente del alquiler del documento.
        Assert.True(New doc_Alquiler().f_bol_equipoEstaAlquiler(l_int_alquilado, l_int_rs))
        ' An equipment belonging to another tercero is not in the alquiler of the remisión.
        Assert.False(New doc_Alquiler().f_bol_equipoEstaAlquiler(Datos.f_int_equipo(Datos.f_int_sucursal(Datos.f_int_tercero("Otro " & m_str), "Otra"), "W4" & m_str), l_int_rs))
    End Sub
#End Region

#Region "ALQ-13: el alquiler al cerrar o cancelar despachos y devoluciones"
    ''' <summary>Enlaza la línea del alquiler con un ítem nuevo del documento (el serial o el elemento movido).</summary>
    Private Shared Sub s_enlace(ByVal p_int_documento As Integer, ByVal p_int_linea As Integer, ByVal p_int_catalogo As Integer, ByVal p_dbl_cantidad As Double)
        ' The item is priced at 10, with executed quantity equal to the planned one.
        Dim l_int_item As Integer = f_int_item(p_int_documento, p_int_catalogo, p_dbl_cantidad, 10)
        s_sql("update doc_itemDocumento set cantidadEjecutado=" & p_dbl_cantidad & " where id=" & l_int_item)
        s_insertar(New alq_detallealquiler_itemdocumento(c_int_u) With {.a_int_id_detallealquiler = p_int_linea, .a_int_id_itemdocumento = l_int_item})
    End Sub

    Private Sub s_traza(ByVal p_int_equipo As Integer, ByVal p_int_documento As Integer)
        ' The traza gets a fixed early date; ALQ_13 expects the cierre date to replace it.
        s_sql("insert into equ_trazabilidad (eid, active, id_equipo, id_documento, `id_documento.alquiler`, fecha_ff) values ('01', 1, " & p_int_equipo & ", " & p_int_documento & ", " & m_int_alq & ", '2025-01-01')")
    End Sub

    ''' <summary>Una línea no serializada del catálogo en la sucursal del cliente, en el estado y con la cantidad dados.</summary>
    Private Function f_int_lineaElemento(ByVal p_int_catalogo As Integer, ByVal p_int_estado As Integer, ByVal p_dat_despacho As Date, ByVal p_int_cantidad As Integer) As Integer
        ' The line has equipment 0 and value 5; the catalog and quantity set next make it a
        ' non-serialized line.
        Dim l_int_linea As Integer = f_int_linea(m_int_alq, 0, 5, p_dat_despacho, p_int_estado, m_int_suc)
        s_sql("update equ_detalleAlquiler set id_catalogo=" & p_int_catalogo & ", cantidadAlquilada=" & p_int_cantidad & " where id=" & l_int_linea)
        Return l_int_linea
    End Function

    <Fact>
    Public Sub ALQ_13_alCerrarLaRemisionLasLineasQuedanAlquiladas()
        Dim l_int_otro As Integer = f_obj_alquiler(m_int_ter, "otro" & m_str).a_int_id
        Dim l_int_catalogo As Integer = f_int_catalogo("Andamio " & m_str, 10)
        Dim l_int_rs As Integer = f_int_movimiento(True, f_dat(5, 20))
        ' Dos equipos reservados en este alquiler, uno de ellos también en otro; y 10 andamios reservados.
        Dim l_intV_equipos As Integer() = {f_int_eq("C1", 0), f_int_eq("C2", 0)}
        Dim l_intL_lineas As New List(Of Integer)
        For Each l_int_equipo As Integer In l_intV_equipos
            l_intL_lineas.Add(f_int_linea(m_int_alq, l_int_equipo, 100, New Date(1900, 1, 1), 1, m_int_suc))
            ' Equipment links use l_int_catalogo + 1000000 as their catalog id, so those items do
            ' not carry the andamio catalog.
            s_enlace(l_int_rs, l_intL_lineas.Last, l_int_catalogo + 1000000, 1)
            s_traza(l_int_equipo, l_int_rs)
        Next
        Dim l_int_reservaOtro As Integer = f_int_linea(l_int_otro, l_intV_equipos(0), 100, New Date(1900, 1, 1), 1, m_int_suc)
        ' The reserved andamio line starts with quantity 0, and its linked item moves 10.
        Dim l_int_lineaElemento As Integer = f_int_lineaElemento(l_int_catalogo, 1, New Date(1900, 1, 1), 0)
        s_enlace(l_int_rs, l_int_lineaElemento, l_int_catalogo, 10)

        ' Both equipment lines are expected to become state 2 ALQ dispatched on the cierre date,
        ' and the andamio line to take the 10 moved.
        s_ok(doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_rs, c_int_u), m_int_alq, c_str_uid, f_dat(5, 20), c_str_eid, c_int_u))

        s_cuenta(2, "equ_detalleAlquiler where estadoalquiler=2 and detalleAlquiler_codigo='ALQ' and fechaDespacho_ff='2025-05-20' and id in (" & String.Join(",", l_intL_lineas) & ")")
        s_cuenta(1, "equ_detalleAlquiler where estadoalquiler=2 and cantidadAlquilada=10 and fechaDespacho_ff='2025-05-20' and id=" & l_int_lineaElemento)
        ' La reserva del mismo equipo en el otro alquiler queda perdida.
        Dim l_obj_perdida As New equ_detalleAlquiler(l_int_reservaOtro, c_int_u)
        ' C1's reservation in the other alquiler is expected in state 4, PER, with a text naming
        ' the remisión.
        Assert.Equal(4, l_obj_perdida.a_int_estadoalquiler)
        Assert.Equal("PER", l_obj_perdida.a_str_detalleAlquiler_codigo)
        Assert.Contains("Reserva perdida por: RS-", l_obj_perdida.a_str_detalleAlquiler)
        ' Las trazas del despacho toman la fecha de cierre.
        s_ok(Equipo.f_str_actualizarTrazasEquipoAlquiler(New doc_documento(l_int_rs, c_int_u), f_dat(5, 20), c_int_u))
        ' Both trazas of the remisión are expected to carry the cierre date.
        s_cuenta(2, "equ_trazabilidad where fecha_ff='2025-05-20' and id_documento=" & l_int_rs)

        ' Un despacho no serializado a una sucursal sin línea propia es un error de lógica.
        Dim l_int_rs2 As Integer = f_int_movimiento(True, f_dat(5, 20), 0, 0, Datos.f_int_sucursal(m_int_ter, "Otra " & m_str))
        ' The remisión goes to a second sucursal of the client, while the andamio line sits in the
        ' first. The call is expected to throw with the message prefix below.
        s_enlace(l_int_rs2, l_int_lineaElemento, l_int_catalogo, 3)
        Assert.StartsWith("Error de LOGICA en SAMM", Assert.ThrowsAny(Of Exception)(Function() doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_rs2, c_int_u), m_int_alq, c_str_uid, f_dat(5, 20), c_str_eid, c_int_u)).Message)
    End Sub

    <Fact>
    Public Sub ALQ_13_alCerrarLasEntradasLasLineasQuedanDevueltas()
        Dim l_int_catalogo As Integer = f_int_catalogo("Andamio " & m_str, 10)
        ' Despachados: un equipo (ya devuelto por la página) y 10 andamios.
        f_int_movimiento(True, f_dat(5, 1), l_int_catalogo, 10)
        ' The remisión's return value is ignored; it dispatches 10 andamios, closed on f_dat(5,
        ' 1).
        Dim l_int_equipo As Integer = f_int_eq("U1", 0)
        Dim l_int_linea As Integer = f_int_lineaAlq(l_int_equipo, f_dat(5, 1))
        ' The equipment line is already DEV with an earlier fechaDevolucion, and the entrada's
        ' cierre is expected to replace that date.
        s_sql("update equ_detalleAlquiler set estadoalquiler=3, detalleAlquiler_codigo='DEV', fechaDevolucion_ff='2025-05-30' where id=" & l_int_linea)
        Dim l_int_lineaElemento As Integer = f_int_lineaElemento(l_int_catalogo, 2, f_dat(5, 1), 10)

        ' Primera entrada: el equipo y 4 andamios.
        Dim l_int_en1 As Integer = f_int_movimiento(False, f_dat(6, 1))
        s_enlace(l_int_en1, l_int_linea, l_int_catalogo + 1000000, 1)
        s_traza(l_int_equipo, l_int_en1)
        ' After 10 − 4 = 6 remain, the line stays in state 2 yet takes the entrada date as
        ' fechaDevolucion.
        s_enlace(l_int_en1, l_int_lineaElemento, l_int_catalogo, 4)
        s_ok(doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_en1, c_int_u), m_int_alq, c_str_uid, f_dat(6, 1), c_str_eid, c_int_u))
        s_cuenta(1, "equ_detalleAlquiler where estadoalquiler=3 and detalleAlquiler_codigo='DEV' and fechaDevolucion_ff='2025-06-01' and id=" & l_int_linea)
        s_cuenta(1, "equ_detalleAlquiler where estadoalquiler=2 and cantidadAlquilada=6 and fechaDevolucion_ff='2025-06-01' and id=" & l_int_lineaElemento)

        ' Segunda entrada con los 6 restantes: el elemento queda devuelto.
        Dim l_int_en2 As Integer = f_int_movimiento(False, f_dat(6, 15))
        ' 6 − 6 = 0 remain, so the line is expected in state 3.
        s_enlace(l_int_en2, l_int_lineaElemento, l_int_catalogo, 6)
        s_ok(doc_Alquiler.f_str_EjecReservarNoserializados(New doc_documento(l_int_en2, c_int_u), m_int_alq, c_str_uid, f_dat(6, 15), c_str_eid, c_int_u))
        s_cuenta(1, "equ_detalleAlquiler where estadoalquiler=3 and cantidadAlquilada=0 and fechaDevolucion_ff='2025-06-15' and id=" & l_int_lineaElemento)

        ' Si se cancela la primera entrada, la cantidad se rehace con los documentos cerrados restantes.
        s_sql("update doc_documento set id_estadoTipoDocumento=55 where id=" & l_int_en1)
        ' The remaining closed documents are the remisión with 10 and the second entrada with 6,
        ' giving 10 − 6 = 4, and the código goes back to ALQ.
        s_ok(doc_Alquiler.f_str_ajustarItemscancelados(New doc_documento(l_int_en1, c_int_u), c_int_u))
        s_cuenta(1, "equ_detalleAlquiler where cantidadAlquilada=4 and detalleAlquiler_codigo='ALQ' and id=" & l_int_lineaElemento)
    End Sub

    <Fact>
    Public Sub ALQ_13_noCierraConMovimientosFacturadosDespuesDeLaFechaDeCorte()
        ' This alquiler has mesVencido set.
        Dim l_int_alq As Integer = f_obj_alquiler(m_int_ter, m_str, True).a_int_id
        ' From here on f_int_movimiento and f_int_lineaAlq place their rows under this alquiler.
        m_int_alq = l_int_alq
        ' Número 77 appears as "ALQ-77" in the expected comment text.
        s_sql("update doc_documento set documento_numero=77 where id=" & l_int_alq)
        ' The remisión's cierre is the 1900 date.
        Dim l_int_rs As Integer = f_int_movimiento(True, New Date(1900, 1, 1))
        For Each l_str_serial As String In {"Y1", "Y2"}
            Dim l_int_linea As Integer = f_int_lineaAlq(f_int_eq(l_str_serial, 0), f_dat(5, 1))
            ' Both lines are invoiced up to f_dat(6, 30), which is the cutoff.
            s_sql("update equ_detalleAlquiler set fechaUltimaFactura_fh='2025-06-30' where id=" & l_int_linea)
            s_enlace(l_int_rs, l_int_linea, f_int_catalogo("Serial " & l_str_serial, 0), 1)
        Next
        Dim l_str_nomovalq As String = "No se puede cerrar el documento: existen movimientos del alquiler posteriores a la fecha de cierre"

        ' Antes del último corte facturado no se cierra y queda el comentario; después del corte sí.
        Assert.Equal(l_str_nomovalq, doc_Alquiler.f_str_puedecerrarDOCALQ(l_int_rs, l_int_alq, f_dat(6, 10), c_int_u, c_str_eid, c_str_uid))
        ' f_dat(6, 10) is before the cutoff, so closing is refused and a comment flagged cerrada
        ' is stored on the remisión.
        Dim l_dtr As DataRow = f_dtt("select documentoComentario, comentario, cerrada from doc_documentoComentario where id_documento=" & l_int_rs).Rows(0)
        Assert.Equal("Cierre con movimientos de alquiler posteriores", l_dtr("documentoComentario"))
        Assert.StartsWith("Existen movimientos con fecha posterior a la fecha de corte: ALQ-77 (", l_dtr("comentario").ToString)
        Assert.True(CBool(l_dtr("cerrada")))
        ' f_dat(7, 1) is after the cutoff, so closing passes.
        s_ok(doc_Alquiler.f_str_puedecerrarDOCALQ(l_int_rs, l_int_alq, f_dat(7, 1), c_int_u, c_str_eid, c_str_uid))

        ' Con preliquidaciones del alquiler fechadas después del corte tampoco.
        s_insertar(New doc_documento_cotizacion(c_int_u) With {.a_int_id_subtipoDocumento = 5, .a_int_id_documento = l_int_alq, .a_dat_fecha_fh = f_dat(6, 20)})
        ' The preliquidación (subtype 5) is dated f_dat(6, 20). The expected text carries a "val_"
        ' prefix, and a second cerrada comment is stored.
        Assert.Equal("val_" & l_str_nomovalq, doc_Alquiler.f_str_puedecerrarDOCOCALQ(l_int_rs, l_int_alq, f_dat(6, 10), c_int_u, c_str_eid, c_str_uid))
        s_cuenta(2, "doc_documentoComentario where cerrada=1 and id_documento=" & l_int_rs)
        ' f_dat(6, 25) passes: it is after the preliquidación, though still before the lines'
        ' f_dat(6, 30) invoice date.
        s_ok(doc_Alquiler.f_str_puedecerrarDOCOCALQ(l_int_rs, l_int_alq, f_dat(6, 25), c_int_u, c_str_eid, c_str_uid))
    End Sub

    <Fact>
    Public Sub ALQ_13_alCerrarLaOTDeEntregaLasLineasTomanLaFecha()
        ' The OT hangs under the alquiler.
        Dim l_int_ot As Integer = f_int_ot(0)
        Dim l_int_alquilada As Integer = f_int_lineaAlq(f_int_eq("J1", 0), f_dat(5, 1))
        ' This line is already returned, in state 3.
        Dim l_int_devuelta As Integer = f_int_linea(m_int_alq, f_int_eq("J2", 0), 10, f_dat(5, 1), 3, m_int_suc)
        s_enlace(l_int_ot, l_int_alquilada, f_int_catalogo("J1", 0), 1)
        s_enlace(l_int_ot, l_int_devuelta, f_int_catalogo("J2", 0), 1)

        ' The rented line's despacho is expected to become f_dat(7, 2). The returned line keeps
        ' its despacho and gets f_dat(7, 2) as fechaDevolucion.
        s_ok(doc_Alquiler.f_str_actualizarFechasDetalleAlquiler(New doc_documento(l_int_ot, c_int_u), m_int_alq, c_str_uid, f_dat(7, 2), c_str_eid, c_int_u))

        Assert.Equal(f_dat(7, 2), New equ_detalleAlquiler(l_int_alquilada, c_int_u).a_dat_fechaDespacho_ff)
        Assert.Equal({f_dat(5, 1), f_dat(7, 2)}, {New equ_detalleAlquiler(l_int_devuelta, c_int_u).a_dat_fechaDespacho_ff, New equ_detalleAlquiler(l_int_devuelta, c_int_u).a_dat_fechaDevolucion_ff})
    End Sub
#End Region

#Region "PRE-1 y PRE-2: préstamos"
    ''' <summary>Un préstamo hecho en la fecha dada por un usuario que entrega (con teléfono), con los equipos dados.</summary>
    Private Function f_obj_prestamo(ByVal p_dat_fecha As Date, ByVal ParamArray p_intV_equipos() As Integer) As equ_prestamo
        ' Each call creates a new delivering user.
        Dim l_int_entrega As Integer = Datos.f_int_usuario("Entrega " & m_str)
        ' The phone is "300" plus the first four characters of the marca; Substring throws if the
        ' marca is shorter.
        s_sql("update seg_usuario set telefono='300" & m_str.Substring(0, 4) & "' where id=" & l_int_entrega)
        Dim l_obj As New equ_prestamo(c_int_u) With {.a_dat_fechaPrestamo_ff = p_dat_fecha, .a_int_id_usuario_entrego = l_int_entrega, .a_int_id_estadoPrestamo = 1}
        s_insertar(l_obj)
        For Each l_int_equipo As Integer In p_intV_equipos
            s_sql("insert into equ_prestamo_equipo (eid, active, id_prestamo, id_equipo) values ('01', 1, " & l_obj.a_int_id & ", " & l_int_equipo & ")")
        Next
        Return l_obj
    End Function

    ''' <summary>La tabla de lecturas de las páginas de préstamo: tríos (id del equipo, horómetro, fecha).</summary>
    Private Shared Function f_dtt_lecturas(ByVal ParamArray p_objV() As Object) As DataTable
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("id", GetType(Integer))
        l_dtt.Columns.Add("horometro", GetType(Double))
        l_dtt.Columns.Add("fecha", GetType(Date))
        ' Arguments are read in triples, so a count that is not a multiple of 3 throws at i + 1 or
        ' i + 2.
        For i As Integer = 0 To p_objV.Length - 1 Step 3
            l_dtt.Rows.Add(p_objV(i), p_objV(i + 1), p_objV(i + 2))
        Next
        Return l_dtt
    End Function

    <Fact>
    Public Sub PRE_1_prestaLosEquiposALaSucursalDelCliente()
        Dim l_int_taller As Integer = Datos.f_int_sucursal(Datos.f_int_tercero("Taller " & m_str), "Taller " & m_str)
        Dim l_int_conHorometro As Integer = f_int_eq("L1", 100, True, 0, l_int_taller)
        Dim l_int_sinHorometro As Integer = f_int_eq("L2", 0, False, 0, l_int_taller)
        Dim l_int_movido As Integer = f_int_eq("L3", 0, False, 0, l_int_taller)
        ' Este equipo ya tiene un movimiento posterior al préstamo.
        s_sql("insert into equ_trazabilidad (eid, active, id_equipo, fecha_ff, id_sucursal) values ('01', 1, " & l_int_movido & ", '2025-04-10', " & l_int_taller & ")")
        ' The préstamo is dated f_dat(4, 1), so L3's traza on f_dat(4, 10) is later.
        Dim l_obj_prestamo As equ_prestamo = f_obj_prestamo(f_dat(4, 1), l_int_conHorometro, l_int_sinHorometro, l_int_movido)
        Dim l_obj_entrega As New seg_usuario(l_obj_prestamo.a_int_id_usuario_entrego, c_int_u)

        ' The readings are dated Now. All three equipment are expected to get a type 4 traza at
        ' the préstamo date. L1 takes 120 with the préstamo date as última lectura, L2 stays at 0
        ' despite 7.0, and L3 stays in the taller.
        s_ok(prestamo.f_str_prestar(l_obj_prestamo, m_int_ter, m_int_suc, f_dtt_lecturas(l_int_conHorometro, 120.0, Now, l_int_sinHorometro, 7.0, Now, l_int_movido, 0.0, Now), c_str_eid, c_str_uid, c_int_u))

        s_cuenta(3, "equ_trazabilidad where id_tipoTrazabilidad=4 and fecha_ff='2025-04-01' and id_sucursal=" & m_int_suc & " and id_tercero=" & m_int_ter & " and id_prestamo=" & l_obj_prestamo.a_int_id)
        ' El equipo queda en la sucursal con el contacto de quien lo entregó; la lectura solo en el que lleva horómetro.
        Dim l_obj_equipo As New equ_equipo(l_int_conHorometro, c_int_u)
        Assert.Equal({m_int_suc, m_int_ter}, {l_obj_equipo.a_int_id_sucursal, l_obj_equipo.a_int_id_tercero})
        Assert.Equal({"Calle " & m_str, l_obj_entrega.a_str_nombre, l_obj_entrega.a_str_telefono}, {l_obj_equipo.a_str_ubicacion, l_obj_equipo.a_str_nombreContacto, l_obj_equipo.a_str_telefonoContacto})
        Assert.Equal(120.0, l_obj_equipo.a_dbl_horometroActual)
        Assert.Equal(f_dat(4, 1), l_obj_equipo.a_dat_ultimaLectura_fh)
        Assert.Equal(0.0, New equ_equipo(l_int_sinHorometro, c_int_u).a_dbl_horometroActual)
        Assert.Equal(l_int_taller, New equ_equipo(l_int_movido, c_int_u).a_int_id_sucursal)
        ' El horómetro no retrocede.
        s_ok(prestamo.f_str_prestar(l_obj_prestamo, m_int_ter, m_int_suc, f_dtt_lecturas(l_int_conHorometro, 90.0, Now), c_str_eid, c_str_uid, c_int_u))
        ' 90 is below the 120 already recorded.
        Assert.Equal(120.0, New equ_equipo(l_int_conHorometro, c_int_u).a_dbl_horometroActual)

        ' A table of Nothing is expected to give "errorGuardar".
        Assert.Equal("errorGuardar", prestamo.f_str_prestar(l_obj_prestamo, m_int_ter, m_int_suc, Nothing, c_str_eid, c_str_uid, c_int_u))
    End Sub

    <Fact>
    Public Sub PRE_2_recibeElPrestamoYListaSusHerramientas()
        Dim l_int_ter2 As Integer
        Dim l_int_taller As Integer = f_int_cliente("T" & m_str, l_int_ter2)
        Dim l_int_eq1 As Integer = f_int_eq("H1", 500)
        Dim l_int_eq2 As Integer = f_int_eq("H2", 0, False)
        Dim l_obj_prestamo As equ_prestamo = f_obj_prestamo(f_dat(4, 1), l_int_eq1, l_int_eq2)
        ' Características del primer equipo: color (cambió después del préstamo) y estado (de lista); una variable no cuenta.
        Dim l_int_color As Integer = f_int_id("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Color', 0)")
        ' Estado gets one option, Bueno; its value is stored by option id rather than as text.
        Dim l_int_estado As Integer = f_int_id("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Estado', 0)")
        Dim l_int_presion As Integer = f_int_id("insert into cat_atributo (eid, active, atributo, esVariable) values ('01', 1, 'Presion', 1)")
        Dim l_int_opcion As Integer = f_int_id("insert into equ_opcionAtributo (eid, active, id_atributo, opcionAtributo) values ('01', 1, " & l_int_estado & ", 'Bueno')")
        ' Rojo is dated f_dat(3, 1) and Azul f_dat(5, 1), after the préstamo of f_dat(4, 1).
        ' Estado is set through its option, and Presion is a variable attribute.
        For Each l_objV As Object() In {New Object() {l_int_color, "Rojo", 0, f_dat(3, 1)}, New Object() {l_int_color, "Azul", 0, f_dat(5, 1)}, New Object() {l_int_estado, "", l_int_opcion, f_dat(3, 2)}, New Object() {l_int_presion, "30", 0, f_dat(3, 3)}}
            s_insertar(New equ_equipoAtributo(c_int_u) With {.a_int_id_equipo = l_int_eq1, .a_int_id_atributo = CInt(l_objV(0)), .a_str_equipoAtributo = l_objV(1).ToString, .a_int_id_opcionAtributo = CInt(l_objV(2)), .a_dat_fecha_ff = CDate(l_objV(3))})
        Next

        ' Sin sucursal de destino o sin equipos no se recibe.
        Assert.Equal("sucursalVacia", prestamo.f_str_devolver(l_obj_prestamo, 0, f_dtt_lecturas(l_int_eq1, 450.0, f_dat(5, 2)), c_str_eid, c_str_uid, c_int_u))
        ' Nothing as the table is expected to give "noEquipos".
        Assert.Equal("noEquipos", prestamo.f_str_devolver(l_obj_prestamo, l_int_taller, Nothing, c_str_eid, c_str_uid, c_int_u))
        ' Vuelve el primero, con una lectura menor: el préstamo sigue abierto.
        s_ok(prestamo.f_str_devolver(l_obj_prestamo, l_int_taller, f_dtt_lecturas(l_int_eq1, 450.0, f_dat(5, 2)), c_str_eid, c_str_uid, c_int_u))
        ' 450 is below 500, yet the devolución takes it, unlike prestar. The préstamo stays open
        ' (state 1) while H2 is still out.
        Assert.Equal(1, New equ_prestamo(l_obj_prestamo.a_int_id, c_int_u).a_int_id_estadoPrestamo)
        Dim l_obj_equipo As New equ_equipo(l_int_eq1, c_int_u)
        Assert.Equal(450.0, l_obj_equipo.a_dbl_horometroActual)
        ' The tercero is the taller's client, and the contact and phone come from the taller
        ' sucursal.
        Assert.Equal({l_int_taller, l_int_ter2}, {l_obj_equipo.a_int_id_sucursal, l_obj_equipo.a_int_id_tercero})
        Assert.Equal({"Ana", "555"}, {l_obj_equipo.a_str_nombreContacto, l_obj_equipo.a_str_telefonoContacto})
        s_cuenta(1, "equ_trazabilidad where trazabilidad='Devuelto por préstamo' and id_tipoTrazabilidad=5 and fecha_ff='2025-05-02' and id_sucursal=" & l_int_taller & " and id_equipo=" & l_int_eq1)
        ' Vuelve el segundo: el préstamo queda devuelto.
        s_ok(prestamo.f_str_devolver(l_obj_prestamo, l_int_taller, f_dtt_lecturas(l_int_eq2, 0.0, f_dat(5, 3)), c_str_eid, c_str_uid, c_int_u))
        ' With both equipment back, the préstamo is expected in state 3.
        Assert.Equal(3, New equ_prestamo(l_obj_prestamo.a_int_id, c_int_u).a_int_id_estadoPrestamo)

        ' Las herramientas del préstamo, con su sucursal actual y sus características al prestarlas.
        Dim l_dtt As DataTable = New prestamo(l_obj_prestamo.a_int_id).f_dttHerramientas(c_str_eid)
        Assert.Equal(2, l_dtt.Rows.Count)
        Dim l_dtr As DataRow = l_dtt.Select("id_equipo=" & l_int_eq1)(0)
        ' The observaciones list the non-variable attributes as they stood at the préstamo date:
        ' Rojo (Azul is later), the Estado option's text, and no Presion.
        Assert.Equal({"H1" & m_str, "Sucursal T" & m_str, "Color: Rojo, Estado: Bueno"}, {l_dtr("equ_equipo_equipo_serial"), l_dtr("ter_sucursal_sucursal"), l_dtr("equ_equipo_observaciones")})
        Assert.Equal(450.0, CDbl(l_dtr("equ_equipo_horometroActual")))
        Assert.Equal(f_dat(5, 2), CDate(l_dtr("equ_prestamo_equipo_fechadevolucion_fh")))
        ' s_ok asserts an empty text; H2 has no attributes.
        s_ok(l_dtt.Select("id_equipo=" & l_int_eq2)(0)("equ_equipo_observaciones"))
        ' Préstamo 0 has no herramientas.
        Assert.Equal(0, New prestamo(0).f_dttHerramientas(c_str_eid).Rows.Count)
    End Sub
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test, which ends the culture object made for that test.
        m_obj_cultura.Dispose()
    End Sub

End Class
