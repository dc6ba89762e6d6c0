Imports System.Data.Common
Imports capadatos
Imports capadatos.samm_datos.tablas
Imports capadatos.samm_datos
Imports System.Web
Imports System.IO
Imports System.Drawing
''' <summary>
''' Shared routines that maintain checklist templates (checklists, sections, attributes, options and
''' the links between them), replicate or duplicate parts of them, load an inventory report and
''' store uploaded images. Each write goes through a samm_datos object whose f_strInsertar,
''' f_strActualizar or f_strActivar returns an empty string on success and error text otherwise.
''' Most public routines turn that into "ok|&lt;id&gt;" or "error|&lt;text&gt;", reading the row id
''' back from a_int_id after the call.
''' </summary>
Public Class PlantillaCheckList
    ''' <summary>
    ''' Stores a base64 image from the dataset against an equipment record and registers it as a
    ''' gen_archivo row. The equipment comes from the first row of the "inventario" table: the
    ''' newest top-level equipment of the branch, or, when a consecutivo is given, the child
    ''' equipment whose attribute value equals it. Returns "OK|&lt;archivo id&gt;|&lt;url&gt;" with
    ''' an uppercase OK, unlike the lowercase ok| of the manipular routines, or the raw error text
    ''' from the insert.
    ''' </summary>
    Public Shared Function f_str_cargarImagenEquipo(ByVal p_dts As DataSet, ByVal p_str_sitioWeb As String, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer) As String
        ' The "inventario" table must have a first row with id_sucursal, consecutivo and
        ' id_atributo. A missing row throws before anything is written, and a DBNull consecutivo
        ' fails the implicit conversion to String.
        Dim l_int_id_sucursal As Integer = p_dts.Tables.Item("inventario").Rows(0)("id_sucursal")
        Dim l_str_consecutivo As String = p_dts.Tables.Item("inventario").Rows(0)("consecutivo")
        Dim l_int_contador As Integer = 0
        Dim l_str_query As String, l_str_where As String = "", l_str_idsEquipos As String = "", l_dtt_consulta As DataTable
        Dim l_dtt_buscarEquipo As DataTable
        Dim l_int_id_atributo As Integer = p_dts.Tables.Item("inventario").Rows(0)("id_atributo")
        ' Takes the highest-id equipment of the branch whose id_equipo is 0, that is, one with no
        ' parent equipment. The Rows(0) accesses below require that such an equipment exists.
        l_dtt_buscarEquipo = samm_datos.equ_equipo.f_dttequ_equipos("id_sucursal = " & l_int_id_sucursal & " and id_equipo = 0", " id desc ", "top 1 * ", p_str_eid)
        ' With no consecutivo, the attribute is searched on the top-level equipment itself. With
        ' one, it is searched on that equipment's children (rows whose id_equipo points at it) and
        ' matched by the stored attribute text.
        If l_str_consecutivo = "" Then
            l_str_where = "id_equipo = " & l_dtt_buscarEquipo.Rows(0)("id") & " and "
        Else
            l_dtt_consulta = samm_datos.equ_equipo.f_dttequ_equipos("id_equipo = " & l_dtt_buscarEquipo.Rows(0)("id"), , , p_str_eid)
            ' Builds the IN list from the id column of the child rows, with "," as separator.
            l_str_idsEquipos = Miscelanea.f_str_campoToComas(l_dtt_consulta, "id", ",")
            l_str_where = " id_equipo in (" & l_str_idsEquipos & ") and "
        End If
        ' Filters equipment-attribute rows by the equipment condition and the attribute id. Only
        ' when a consecutivo was sent does it also require equipoAtributo to equal that value,
        ' with single quotes doubled for the SQL literal. The first match decides both the file
        ' name and the owning equipment, so at least one row must come back.
        Dim l_dtt_atributoEquipo As DataTable = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos(l_str_where & " id_atributo = " & l_int_id_atributo & IIf(l_str_consecutivo = "", "", " and equipoAtributo = '" & l_str_consecutivo.Replace("'", "''") & "'"), , , p_str_eid)
        ' The file name is the attribute's text plus .png, so uploads for the same attribute and
        ' equipment resolve to the same path.
        Dim l_str_nombreImagen As String = l_dtt_atributoEquipo.Rows(0)("cat_atributo_atributo") & ".png"
        Dim l_int_idEquipo As Integer = l_dtt_atributoEquipo.Rows(0)("id_equipo")
        Dim l_str_nombreTabla As String = "equ_equipo"
        ' The folder archivos/equ_equipo/<equipment id>/ is resolved through Server.MapPath two
        ' levels above the current request path, so an active HttpContext is required. The folder
        ' is created on first use.
        Dim l_str_rutaCarpeta As String = HttpContext.Current.Server().MapPath("../../archivos" & "/" & l_str_nombreTabla & "/" & l_int_idEquipo & "/")
        If Not Directory.Exists(l_str_rutaCarpeta) Then
            Directory.CreateDirectory(l_str_rutaCarpeta)
        End If

        ' The third table of the dataset (index 2) carries the base64 image in its first cell. It
        ' is decoded into a memory stream and written to disk through System.Drawing, so invalid
        ' base64 or non-image data throws before any database write.
        Using l_mst_imagen As New MemoryStream(System.Convert.FromBase64String(p_dts.Tables.Item(2).Rows(0).Item(0)))
            Using l_img_nueva As Image = Image.FromStream(l_mst_imagen)
                l_img_nueva.Save(l_str_rutaCarpeta & l_str_nombreImagen)
            End Using
        End Using

        Dim l_fst_imagen As FileStream
        Dim l_bytV_archivo As Byte()


        l_fst_imagen = New FileStream(l_str_rutaCarpeta & l_str_nombreImagen, FileMode.Open)
        ReDim l_bytV_archivo(l_fst_imagen.Length)
        l_fst_imagen.Read(l_bytV_archivo, 0, System.Convert.ToInt32(l_fst_imagen.Length))
        l_fst_imagen.Close()
        ' Registers the file in gen_archivo against the equipment, using table name equ_equipo,
        ' the equipment id, the file name and the fixed description "mob".
        Dim l_obj_archivo As New samm_datos.gen_archivo(p_int_idUsuario)


        l_obj_archivo.a_int_idObjeto = l_int_idEquipo
        l_obj_archivo.a_str_archivo = l_str_nombreImagen
        l_obj_archivo.a_str_descripcion = "mob"
        l_obj_archivo.a_str_tabla = l_str_nombreTabla
        ' The image is already on disk at this point, so an insert error is returned while the
        ' file stays in the folder.
        l_str_query = l_obj_archivo.f_strInsertar(p_str_uid, p_str_eid)
        If l_str_query = "" Then
            ' The public URL is built from the site root passed in and mirrors the folder layout
            ' used for MapPath.
            Dim ruta As String = p_str_sitioWeb & "/archivos" & "/" & l_str_nombreTabla & "/" & l_int_idEquipo & "/" & l_str_nombreImagen
            If l_str_query = "" Then
                Return "OK|" & l_obj_archivo.a_int_id & "|" & ruta
            Else
                Return l_str_query
            End If
        Else
            Return l_str_query
        End If
    End Function
    ''' <summary>
    ''' Creates, updates or deactivates a checklist template. p_bol_active chooses between saving
    ''' (true) and deactivating the record (false). p_bol_activo is a separate value, stored in the
    ''' activo column on save. Returns "ok|&lt;id&gt;" or "error|&lt;text&gt;".
    ''' </summary>
    Public Shared Function f_str_manipularChecklist(ByVal p_int_id As Integer, ByVal p_bol_active As Boolean, ByVal p_str_nombre As String, ByVal p_str_codigo As String, ByVal p_bol_activo As Boolean, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_query As String = ""
        Dim l_obj_pruebaCheckList As New samm_datos.cat_pruebaCheckList(p_int_id, p_int_idUsuario)

        l_obj_pruebaCheckList.a_str_pruebaCheckList = p_str_nombre
        l_obj_pruebaCheckList.a_str_pruebaCheckList_codigo = p_str_codigo
        l_obj_pruebaCheckList.a_bol_activo = p_bol_activo

        ' On save, id 0 means a new record; any other id updates the record loaded by the
        ' constructor.
        If p_bol_active Then
            If p_int_id = 0 Then
                l_str_query = l_obj_pruebaCheckList.f_strInsertar(p_str_uid, p_str_eid)
            Else
                l_str_query = l_obj_pruebaCheckList.f_strActualizar()
            End If
        Else
            ' Deactivation only sets a_bol_active to false and calls f_strActivar on the id given
            ' to the constructor; insert and update are skipped.
            l_obj_pruebaCheckList.a_bol_active = p_bol_active
            l_str_query = l_obj_pruebaCheckList.f_strActivar()
        End If

        Dim l_str_resultadoConsulta As String = ""

        ' An empty string from the data layer means success. The id comes from a_int_id, which on
        ' the insert path is read after f_strInsertar.
        If l_str_query = "" Then
            l_str_resultadoConsulta = "ok|" & l_obj_pruebaCheckList.a_int_id
        Else
            l_str_resultadoConsulta = "error|" & l_str_query
        End If

        Return l_str_resultadoConsulta
    End Function

    ''' <summary>
    ''' Creates, updates or deactivates a checklist section. For prefixed section codes, it also
    ''' asks the database to create equipment-attribute rows for the checklist. Returns
    ''' "ok|&lt;id&gt;|&lt;final code&gt;", so the caller sees the code after any EQU rewrite, or
    ''' "error|&lt;text&gt;".
    ''' </summary>
    Public Shared Function f_str_manipularSeccion(ByVal p_int_id As Integer, ByVal p_bol_active As Boolean, ByVal p_str_nombre As String, ByVal p_str_codigo As String, ByVal p_int_orden As Integer, ByVal p_int_id_pruebaChecklist As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_query As String = ""
        Dim l_obj_seccion As New samm_datos.cat_seccionAtributo(p_int_id, p_int_idUsuario)

        If p_bol_active Then

            ' Case-insensitive check for codes such as "SUC-3", "equ-10" or "Cpt-2": the prefix
            ' followed by at least one more character. "SUC-" alone is four characters and fails
            ' the length test. The check runs on the code as received, before the EQU rewrite
            ' below.
            Dim l_bol_esNumerico As Boolean = False
            If ((p_str_codigo.ToLower.StartsWith("suc-") Or p_str_codigo.ToLower.StartsWith("equ-") Or p_str_codigo.ToLower.StartsWith("cpt-")) And p_str_codigo.Length > 4) Then
                l_bol_esNumerico = True
            End If

            ' A section whose stored or requested code is exactly "EQU" is renumbered after the
            ' checklist's SUC section: the code becomes "EQU-" plus the part after the first
            ' hyphen of the first SUC- section found. Because l_bol_esNumerico was computed from
            ' the bare "EQU", this rewrite does not trigger the equipment-attribute step below.
            If l_obj_seccion.a_str_seccionAtributo_codigo.Equals("EQU") Or p_str_codigo = "EQU" Then
                ' Section ids come from the attributes linked to this checklist in
                ' view_cat_pruebaCheckList_atributo. Only sections whose code starts with SUC- are
                ' kept, and the first returned row is used.
                Dim l_str_query1 As String = "id in (select cat_atributo_id_seccionAtributo from view_cat_pruebaCheckList_atributo where id_pruebaCheckList = " & p_int_id_pruebaChecklist & ") and seccionAtributo_codigo like 'SUC-%'"
                Dim l_dtt_prueba As DataTable = samm_datos.cat_seccionAtributo.f_dttcat_seccionAtributos(l_str_query1)
                If l_dtt_prueba.Rows.Count > 0 Then
                    ' Example: "SUC-12" splits into "SUC" and "12", giving "EQU-12". A code with
                    ' nothing after the hyphen yields "EQU-", and no matching section leaves "EQU"
                    ' unchanged.
                    If l_dtt_prueba.Rows(0).Item("seccionAtributo_codigo").ToString().Split("-").Length > 1 Then
                        p_str_codigo = "EQU-" & l_dtt_prueba.Rows(0).Item("seccionAtributo_codigo").ToString().Split("-")(1)
                    End If
                End If
            End If

            l_obj_seccion.a_str_seccionAtributo = p_int_id
            l_obj_seccion.a_str_seccionAtributo = p_str_nombre
            ' The stored code is p_str_codigo after any rewrite, and the result string returns the
            ' same value.
            l_obj_seccion.a_str_seccionAtributo_codigo = p_str_codigo

            l_obj_seccion.a_int_orden = p_int_orden
            If p_int_id = 0 Then
                l_str_query = l_obj_seccion.f_strInsertar(p_str_uid, p_str_eid)
            Else
                l_str_query = l_obj_seccion.f_strActualizar()
            End If

            ' Runs only when the section save succeeded and the code carried a SUC-, EQU- or CPT-
            ' prefix. The first cell of the routine's first row becomes the result: empty reads as
            ' success, and anything else is returned as error text. The routine receives the
            ' checklist id, user, eid and uid, not the section.
            If l_str_query = "" And l_bol_esNumerico Then
                l_str_query = samm_datos.cat_catalogo_equipo_atributo.f_dtt_insertarEquipoAtributo(p_int_id_pruebaChecklist, p_int_idUsuario, p_str_eid, p_str_uid).Rows(0).Item(0)
            End If
        Else
            ' Deactivation skips the code logic and the equipment-attribute step entirely.
            l_obj_seccion.a_bol_active = p_bol_active
            l_str_query = l_obj_seccion.f_strActivar()
        End If

        Dim l_str_resultadoConsulta As String = ""

        If l_str_query = "" Then
            l_str_resultadoConsulta = "ok|" & l_obj_seccion.a_int_id & "|" & l_obj_seccion.a_str_seccionAtributo_codigo
        Else
            l_str_resultadoConsulta = "error|" & l_str_query
        End If

        Return l_str_resultadoConsulta
    End Function

    ''' <summary>
    ''' Saves one checklist question (attribute) from a DataRow, then its answer options, then its
    ''' link to the checklist; each step runs only if the previous one returned an empty string. The
    ''' row must carry id, active, nombre, codigo, esVariable, valormin, valormax, obligatorio,
    ''' tipo, id_seccionAtributo, id_pruebaChecklist and orden. p_dtt_opcionesAtributo is updated in
    ''' place: new option ids are written back, and when the attribute is inactive every option row
    ''' is marked inactive.
    ''' </summary>
    Public Shared Function f_str_manipularAtributo(ByVal p_dtr_atributo As DataRow, ByRef p_dtt_opcionesAtributo As DataTable, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_query As String = ""
        Dim l_obj_atributo As New samm_datos.cat_atributo(p_dtr_atributo("id"), p_int_idUsuario)

        ' Field values are converted implicitly from the row, so a DBNull in any of them throws
        ' here, before any write.
        If p_dtr_atributo("active") Then
            l_obj_atributo.a_str_atributo = p_dtr_atributo("nombre")
            l_obj_atributo.a_str_atributo_codigo = p_dtr_atributo("codigo")
            l_obj_atributo.a_bol_esVariable = p_dtr_atributo("esVariable")
            l_obj_atributo.a_dbl_valorMinimo = p_dtr_atributo("valormin")
            l_obj_atributo.a_dbl_ValorMaximo = p_dtr_atributo("valormax")
            l_obj_atributo.a_bol_esObligatorio = p_dtr_atributo("obligatorio")
            l_obj_atributo.a_int_id_tipoAtributo = p_dtr_atributo("tipo")
            l_obj_atributo.a_int_id_seccionAtributo = p_dtr_atributo("id_seccionAtributo")
            ' Id 0 inserts a new attribute. The id read from a_int_id afterwards is what the
            ' option and link steps receive.
            If p_dtr_atributo("id") = 0 Then
                l_str_query = l_obj_atributo.f_strInsertar(p_str_uid, p_str_eid)
            Else
                l_str_query = l_obj_atributo.f_strActualizar
            End If
        Else
            ' Inactive rows only toggle the active flag through f_strActivar. The options and the
            ' checklist link are then deactivated by the next two calls as well.
            l_obj_atributo.a_bol_active = p_dtr_atributo("active")
            l_str_query = l_obj_atributo.f_strActivar
        End If

        ' Passes the attribute's id after the save and the row's active flag, which cascades to
        ' the options.
        If l_str_query = "" Then
            l_str_query = f_str_editarOpcionesAtributo(l_obj_atributo.a_int_id, p_dtr_atributo("active"), p_dtt_opcionesAtributo, p_str_uid, p_str_eid, p_int_idUsuario)
        End If

        ' Links or relinks the attribute to the checklist named in the row, at the row's orden.
        If l_str_query = "" Then
            l_str_query = f_str_editarAtributoCheckList(l_obj_atributo.a_int_id, p_dtr_atributo, p_str_uid, p_str_eid, p_int_idUsuario)
        End If

        Dim l_str_resultadoConsulta As String = ""

        If l_str_query = "" Then
            l_str_resultadoConsulta = "ok|" & l_obj_atributo.a_int_id
        Else
            l_str_resultadoConsulta = "error|" & l_str_query
        End If

        Return l_str_resultadoConsulta
    End Function

    ''' <summary>
    ''' Single-option counterpart of f_str_manipularChecklist. It saves (insert when the id is 0,
    ''' otherwise update) or deactivates one answer option of an attribute, and returns
    ''' "ok|&lt;id&gt;" or "error|&lt;text&gt;".
    ''' </summary>
    Public Shared Function f_str_manipularOpcionesAtributo(ByVal p_int_id As Integer, ByVal p_bol_active As Boolean, ByVal p_str_nombre As String, ByVal p_int_orden As Integer, ByVal p_int_idAtributo As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_query As String = ""
        Dim l_obj_opcionAtributo As New samm_datos.equ_opcionAtributo(p_int_id, p_int_idUsuario)

        If p_bol_active Then
            l_obj_opcionAtributo.a_str_opcionAtributo = p_str_nombre
            l_obj_opcionAtributo.a_int_orden = p_int_orden
            l_obj_opcionAtributo.a_int_id_atributo = p_int_idAtributo

            If p_int_id = 0 Then
                l_str_query = l_obj_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)
            Else
                l_str_query = l_obj_opcionAtributo.f_strActualizar()
            End If
        Else
            l_obj_opcionAtributo.a_bol_active = p_bol_active
            l_str_query = l_obj_opcionAtributo.f_strActivar()
        End If

        Dim l_str_resultadoConsulta As String = ""

        If l_str_query = "" Then
            l_str_resultadoConsulta = "ok|" & l_obj_opcionAtributo.a_int_id
        Else
            l_str_resultadoConsulta = "error|" & l_str_query
        End If

        Return l_str_resultadoConsulta
    End Function

    ''' <summary>
    ''' Turns the link between an attribute and an option on or off, reusing an existing link row
    ''' when there is one. With no existing link and p_bol_active false, a new link is still
    ''' inserted, carrying active = false.
    ''' </summary>
    Public Shared Function f_str_manipularAtributoOpcionesAtributo(ByVal p_bol_active As Boolean, ByVal p_int_idAtributo As Integer, ByVal p_int_idOpcionAtributo As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_query As String = ""
        ' Looks up any existing link row for the pair, fetching only the id column. The first
        ' match is reused and any further matches are ignored.
        Dim l_dtt_consultarSiExiste As DataTable = samm_datos.cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_atributo = " & p_int_idAtributo & " and id_opcionAtributo = " & p_int_idOpcionAtributo, , "id", p_str_eid)
        Dim l_int_id As Integer = 0
        If l_dtt_consultarSiExiste.Rows.Count > 0 Then
            l_int_id = l_dtt_consultarSiExiste.Rows(0)("id")
        End If
        Dim l_obj_atributo_opcionAtributo As New samm_datos.cat_atributo_opcionAtributo(l_int_id, p_int_idUsuario)

        l_obj_atributo_opcionAtributo.a_bol_active = p_bol_active

        ' A new link gets both foreign keys and is inserted with the requested flag. An existing
        ' link only has its active state changed through f_strActivar.
        If l_int_id = 0 Then
            l_obj_atributo_opcionAtributo.a_int_id_atributo = p_int_idAtributo
            l_obj_atributo_opcionAtributo.a_int_id_opcionAtributo = p_int_idOpcionAtributo
            l_str_query = l_obj_atributo_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)
        Else
            l_str_query = l_obj_atributo_opcionAtributo.f_strActivar
        End If

        Dim l_str_resultadoConsulta As String = ""

        If l_str_query = "" Then
            l_str_resultadoConsulta = "ok|" & l_obj_atributo_opcionAtributo.a_int_id
        Else
            l_str_resultadoConsulta = "error|" & l_str_query
        End If

        Return l_str_resultadoConsulta
    End Function

    ''' <summary>
    ''' Applies the rows of an option table to one attribute. When the attribute itself is inactive,
    ''' every row is first forced to active = false so the options are deactivated with it. Active
    ''' rows are inserted (id 0) or updated, and inactive rows are deactivated. Stops at the first
    ''' error and returns it, leaving later rows unprocessed; an empty table returns "".
    ''' </summary>
    Private Shared Function f_str_editarOpcionesAtributo(ByVal p_int_idAtributo As Integer, ByVal p_bol_active As Boolean, ByRef p_dtt_opcionesAtributo As DataTable, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_query As String = ""

        For Each l_dtr_fila As DataRow In p_dtt_opcionesAtributo.Rows
            Dim l_obj_opcionAtributo As New samm_datos.equ_opcionAtributo(l_dtr_fila("id"), p_int_idUsuario)
            If Not p_bol_active Then
                l_dtr_fila("active") = p_bol_active
            End If

            If l_dtr_fila("active") Then
                l_obj_opcionAtributo.a_str_opcionAtributo = l_dtr_fila("nombre")
                l_obj_opcionAtributo.a_int_orden = l_dtr_fila("orden")
                l_obj_opcionAtributo.a_int_id_atributo = p_int_idAtributo

                ' After an insert, the new id is written back into the row. The caller's table
                ' (passed ByRef) then holds the database ids, so a second pass would update
                ' instead of inserting again.
                If l_dtr_fila("id") = 0 Then
                    l_str_query = l_obj_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)
                    l_dtr_fila("id") = l_obj_opcionAtributo.a_int_id
                Else
                    l_str_query = l_obj_opcionAtributo.f_strActualizar()
                End If
            Else
                l_obj_opcionAtributo.a_bol_active = l_dtr_fila("active")
                l_str_query = l_obj_opcionAtributo.f_strActivar()
            End If

            ' Any non-empty text ends the loop and becomes the return value.
            If Not l_str_query = "" Then
                Exit For
            End If

        Next

        Return l_str_query
    End Function

    ''' <summary>
    ''' Creates, updates or deactivates the link between an attribute and the checklist in
    ''' p_dtr_atributo("id_pruebaChecklist"), choosing the link's position. Returns "" or the data
    ''' layer's error text.
    ''' </summary>
    Private Shared Function f_str_editarAtributoCheckList(ByVal p_int_idAtributo As Integer, ByVal p_dtr_atributo As DataRow, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_query As String = ""
        ' Finds an active link for this checklist and attribute, fetching only its id.
        Dim l_dtt_Consultar As DataTable = samm_datos.cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos(ControlChars.Tab _
                                        & "active = 1 and id_pruebaCheckList = " & p_dtr_atributo("id_pruebaChecklist") & "and id_atributo = " & p_int_idAtributo, , "id", p_str_eid)

        Dim l_int_idPruebaCheckListAtributo As Integer = 0
        ' The position defaults to 1. For an existing link it becomes the row's orden. For a new
        ' link it becomes one more than the highest active orden in the same section of this
        ' checklist: section orders 1, 2 and 4 give 5, and an empty section gives 1.
        Dim l_int_ordenLocal As Integer = 1

        If l_dtt_Consultar.Rows.Count > 0 Then
            l_int_idPruebaCheckListAtributo = l_dtt_Consultar.Rows(0)("id")
            If Not l_int_ordenLocal = p_dtr_atributo("orden") Then
                l_int_ordenLocal = p_dtr_atributo("orden")
            End If
        Else
            ' Section membership is checked through cat_atributo_id_seccionAtributo, using the
            ' section from the incoming row.
            Dim l_dtt_Ordenar As DataTable = samm_datos.cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("active = 1 and id_pruebaCheckList = " & p_dtr_atributo("id_pruebaChecklist") & " and cat_atributo_id_seccionAtributo = " & p_dtr_atributo("id_seccionAtributo"), "orden desc", " top 1 orden", p_str_eid)
            If l_dtt_Ordenar.Rows.Count > 0 Then
                l_int_ordenLocal += l_dtt_Ordenar.Rows(0)("orden")
            End If
        End If

        Dim l_obj_pruebaCheckListAtributo As New samm_datos.cat_pruebaCheckList_atributo(l_int_idPruebaCheckListAtributo, p_int_idUsuario)
        If p_dtr_atributo("active") Then
            l_obj_pruebaCheckListAtributo.a_int_id_pruebaCheckList = p_dtr_atributo("id_pruebaChecklist")
            l_obj_pruebaCheckListAtributo.a_int_id_atributo = p_int_idAtributo
            l_obj_pruebaCheckListAtributo.a_int_orden = l_int_ordenLocal

            ' When no active link was found, a new one is inserted. Otherwise the found link is
            ' updated with the checklist, attribute, orden and active flag.
            If l_int_idPruebaCheckListAtributo = 0 Then
                l_str_query = l_obj_pruebaCheckListAtributo.f_strInsertar(p_str_uid, p_str_eid)
            Else
                l_obj_pruebaCheckListAtributo.a_bol_active = p_dtr_atributo("active")
                l_str_query = l_obj_pruebaCheckListAtributo.f_strActualizar()
            End If
        Else
            ' Deactivation uses the found link id, or 0 when no active link was found.
            l_obj_pruebaCheckListAtributo.a_bol_active = p_dtr_atributo("active")
            l_str_query = l_obj_pruebaCheckListAtributo.f_strActivar()
        End If

        Return l_str_query
    End Function

    ''' <summary>
    ''' Replicates a set of questions N times under a conditional list. It first creates N options
    ''' named "1" to "N" on the conditional attribute. For each source attribute it then makes N
    ''' numbered copies, links each copy to the checklist and to the options numbered at least the
    ''' copy's number, and copies the source's own options and nested dependents. Finally it
    ''' deactivates the source in the checklist. Returns "" or the first error, at which point it
    ''' stops.
    ''' </summary>
    Public Shared Function f_str_replicarDependientes(ByVal p_int_idCheckList As Integer, ByVal p_str_idsAtributosReplicar As String, ByVal p_int_cantidad As Integer, ByVal p_int_idListaCondicional As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_arr_opciones As New ArrayList
        Dim l_str_query As String = ""
        ' Options are named and ordered by their number, and their ids are kept in l_arr_opciones
        ' in that order, so entry k-1 is option k. A p_int_cantidad of 0 or less creates no
        ' options and no copies, though the sources are still deactivated below.
        For l_int_index As Integer = 1 To p_int_cantidad
            Dim l_obj_opcionAtributo As New equ_opcionAtributo(p_int_idUsuario)
            l_obj_opcionAtributo.a_str_opcionAtributo = l_int_index
            l_obj_opcionAtributo.a_int_orden = l_int_index
            l_obj_opcionAtributo.a_int_id_atributo = p_int_idListaCondicional
            l_str_query = l_obj_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)
            If l_str_query <> "" Then Return l_str_query

            l_arr_opciones.Add(l_obj_opcionAtributo.a_int_id)
        Next
        ' Highest orden of any link in the checklist, active or not; 0 when the checklist has no
        ' links.
        Dim l_dtt_ultimoOrden As DataTable = cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("id_pruebaCheckList = " & p_int_idCheckList, " orden desc", "top 1 * ", p_str_eid)
        Dim l_int_ultimoOrden As Integer = 0
        If l_dtt_ultimoOrden.Rows.Count > 0 Then l_int_ultimoOrden = l_dtt_ultimoOrden.Rows(0)("orden")
        ' Source ids arrive as a comma list and pass through f_str_listaEnteros. Rows come back
        ' ordered by id, which fixes the order in which copies are interleaved.
        Dim l_dtt_atributos As DataTable = cat_atributo.f_dttcat_atributos("id in (" & f_str_listaEnteros(p_str_idsAtributosReplicar) & ")", "id", , p_str_eid)
        For Each l_dtr_atributo As DataRow In l_dtt_atributos.Rows
            l_int_ultimoOrden += 1
            ' Ordering trace: last orden 10, sources A and B, cantidad 3. A takes
            ' l_int_ultimoOrden 11, and its copies get 11, 13 and 15. B takes 12 and gets 12, 14
            ' and 16. Stepping by the number of sources groups the copies by replica number: A-1,
            ' B-1, A-2, B-2, A-3, B-3.
            Dim l_int_ordenPregunta As Integer = l_int_ultimoOrden
            For l_int_index As Integer = 1 To p_int_cantidad
                ' The object is built from the source attribute's id and inserted with only the
                ' name and code changed here: "Q" and "C" become "Q - 2" and "C-2" for replica 2.
                ' Every other field is whatever the object holds for the source.
                Dim l_obj_atributo As New cat_atributo(l_dtr_atributo("id"), p_int_idUsuario)
                l_obj_atributo.a_str_atributo = l_dtr_atributo("atributo") & " - " & l_int_index
                l_obj_atributo.a_str_atributo_codigo = l_dtr_atributo("atributo_codigo") & "-" & l_int_index
                l_str_query = l_obj_atributo.f_strInsertar(p_str_uid, p_str_eid)
                If l_str_query <> "" Then Return l_str_query

                ' The checklist link is inserted first, and its orden is then set by a separate
                ' update on the same object.
                Dim l_obj_atributo_PCL As New cat_pruebaCheckList_atributo(p_int_idUsuario)
                l_obj_atributo_PCL.a_int_id_atributo = l_obj_atributo.a_int_id
                l_obj_atributo_PCL.a_int_id_pruebaCheckList = p_int_idCheckList
                l_str_query = l_obj_atributo_PCL.f_strInsertar(p_str_uid, p_str_eid)
                If l_str_query <> "" Then Return l_str_query
                l_obj_atributo_PCL.a_int_orden = l_int_ordenPregunta
                l_str_query = l_obj_atributo_PCL.f_strActualizar()
                If l_str_query <> "" Then Return l_str_query

                ' Only list-like types (simple, multiple, photo-reference and conditional lists)
                ' own options to copy. The type checked is the one held by the copied object.
                If (l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaSimple Or _
                        l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaMultiple Or _
                        l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaFotorreferencia Or _
                        l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.condicional) Then
                    ' Copies the source's options with the replica number as suffix. For
                    ' conditional sources, their dependent questions are copied too, at this
                    ' copy's orden.
                    l_str_query = f_str_crearOpcionesAtributo(l_dtr_atributo("id"), l_obj_atributo.a_int_id, l_obj_atributo.a_int_id_tipoAtributo, _
                                                l_int_index, l_int_ordenPregunta, p_int_idCheckList, p_str_uid, p_str_eid, p_int_idUsuario)
                    If l_str_query <> "" Then Return l_str_query
                End If
                ' Links copy k to options k through N of the conditional list. With N = 3, copy 1
                ' hangs from options 1, 2 and 3, copy 2 from options 2 and 3, and copy 3 from
                ' option 3 only.
                For l_int_i As Integer = l_int_index To p_int_cantidad
                    Dim l_obj_atributo_opcionAtributo As New cat_atributo_opcionAtributo(p_int_idUsuario)
                    l_obj_atributo_opcionAtributo.a_int_id_atributo = l_obj_atributo.a_int_id
                    l_obj_atributo_opcionAtributo.a_int_id_opcionAtributo = l_arr_opciones(l_int_i - 1)
                    l_str_query = l_obj_atributo_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)
                    If l_str_query <> "" Then Return l_str_query
                Next
                ' Advances by the number of source attributes, so the next replica of this source
                ' lands after one copy of every other source.
                l_int_ordenPregunta += l_dtt_atributos.Rows.Count


            Next
            ' Once all copies exist, deactivates the source attribute, its checklist link and its
            ' catalog-equipment rows, passing 0 as the option link id.
            l_str_query = f_str_inactivarAtributoCheckList(l_dtr_atributo("id"), p_int_idCheckList, 0, p_str_eid, p_int_idUsuario)
            If l_str_query <> "" Then Return l_str_query
            ' Then deactivates every option of the source directly in equ_opcionAtributo, using
            ' the source id from the database row.
            tablas.f_dtt_ejecutarcomando("update [equ_opcionAtributo] set active = 0 where id_atributo = " & l_dtr_atributo("id"))

        Next

        Return ""
    End Function

    ''' <summary>
    ''' Normalises a comma list into integers for an IN clause. Blanks are skipped and each piece is
    ''' trimmed and reparsed, so " 4, ,12 " becomes "4,12". A piece that isn't an integer throws
    ''' FormatException, and an empty or all-blank input returns "".
    ''' </summary>
    Private Shared Function f_str_listaEnteros(ByVal p_str_lista As String) As String
        Dim l_str_resultado As String = ""
        For Each l_str_valor As String In p_str_lista.Split(","c)
            If l_str_valor.Trim() <> "" Then
                If l_str_resultado <> "" Then l_str_resultado &= ","
                l_str_resultado &= Integer.Parse(l_str_valor.Trim()).ToString()
            End If
        Next
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Copies the options of one attribute onto another, suffixing names and codes with the replica
    ''' number. For a conditional attribute, it also copies every question that hangs from each
    ''' option: the copy is named after the new option, linked to that option and to the checklist
    ''' at p_int_ordenInterno, and recursed into when it has options itself. Errors are concatenated
    ''' rather than stopping the loop, so the result is "" only if every call succeeded.
    ''' </summary>
    Private Shared Function f_str_crearOpcionesAtributo(ByVal p_int_idAtributoOrigen As Integer, _
                                                        ByVal p_int_idAtributoNuevo As Integer, _
                                                        ByVal p_int_idTipoAtributo As Integer, _
                                                        ByVal p_int_numReplica As Integer, _
                                                        ByVal p_int_ordenInterno As Integer, _
                                                        ByVal p_int_idCheckList As Integer, _
                                                        ByVal p_str_uid As String, _
                                                        ByVal p_str_eid As String, _
                                                        ByVal p_int_idUsuario As Integer, _
                                                        Optional ByVal p_int_idSeccion As Integer = 0) As String
        ' Reads all options of the source in id order, with no filter on active.
        Dim l_dtt_opciones As DataTable = equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo = " & p_int_idAtributoOrigen, "id", , p_str_eid)
        Dim l_str_error As String = ""
        For Each l_dtr_opcion As DataRow In l_dtt_opciones.Rows
            Dim l_obj_opcion As New equ_opcionAtributo(p_int_idUsuario)
            ' Example for replica 2: option "Opt" with code "O" becomes "Opt - 2" with code "O-2",
            ' keeping the same orden.
            l_obj_opcion.a_str_opcionAtributo = l_dtr_opcion("opcionAtributo") & " - " & p_int_numReplica
            l_obj_opcion.a_str_opcionAtributo_codigo = l_dtr_opcion("opcionAtributo_codigo") & "-" & p_int_numReplica
            l_obj_opcion.a_int_orden = l_dtr_opcion("orden")
            l_obj_opcion.a_int_id_atributo = p_int_idAtributoNuevo
            l_str_error &= l_obj_opcion.f_strInsertar(p_str_uid, p_str_eid)

            ' Dependents are found through active cat_atributo_opcionAtributo rows that point at
            ' the source option.
            If p_int_idTipoAtributo = enu_pcl_listaAtributos.condicional Then
                Dim l_dtt_preguntas As DataTable = cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_opcionAtributo = " & l_dtr_opcion("id") & " and active = 1", "id", , p_str_eid)

                For Each l_dtr_pregunta As DataRow In l_dtt_preguntas.Rows
                    Dim l_obj_pregunta As New cat_atributo(l_dtr_pregunta("id_atributo"), p_int_idUsuario)
                    ' The copied question's name carries the replica number and the new option's
                    ' name: question "Q" under option "Opt - 2" becomes "Q - 2 - Opt - 2". Its
                    ' code gets "-2".
                    l_obj_pregunta.a_str_atributo = l_dtr_pregunta("cat_atributo_atributo") & " - " & p_int_numReplica & " - " & l_obj_opcion.a_str_opcionAtributo
                    l_obj_pregunta.a_str_atributo_codigo = l_dtr_pregunta("cat_atributo_atributo_codigo") & "-" & p_int_numReplica
                    ' A p_int_idSeccion of 0 keeps each dependent in its own section; a nonzero
                    ' value moves every copy into that section.
                    l_obj_pregunta.a_int_id_seccionAtributo = IIf(p_int_idSeccion = 0, l_dtr_pregunta("cat_atributo_id_seccionAtributo"), p_int_idSeccion)
                    l_str_error &= l_obj_pregunta.f_strInsertar(p_str_uid, p_str_eid)

                    If (l_obj_pregunta.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaSimple Or _
                        l_obj_pregunta.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaMultiple Or _
                        l_obj_pregunta.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaFotorreferencia Or _
                        l_obj_pregunta.a_int_id_tipoAtributo = enu_pcl_listaAtributos.condicional) Then
                        ' The recursive call passes the same replica number, orden and checklist.
                        ' Nothing converts to 0 for the Integer parameter, so the section value
                        ' passed down equals p_int_idSeccion in both branches.
                        l_str_error &= f_str_crearOpcionesAtributo(l_dtr_pregunta("id_atributo"), l_obj_pregunta.a_int_id, l_obj_pregunta.a_int_id_tipoAtributo, _
                                                p_int_numReplica, p_int_ordenInterno, p_int_idCheckList, p_str_uid, p_str_eid, p_int_idUsuario, IIf(p_int_idSeccion = 0, Nothing, p_int_idSeccion))
                    End If

                    Dim l_obj_atributo_opcionAtributo As New cat_atributo_opcionAtributo(p_int_idUsuario)
                    l_obj_atributo_opcionAtributo.a_int_id_atributo = l_obj_pregunta.a_int_id
                    l_obj_atributo_opcionAtributo.a_int_id_opcionAtributo = l_obj_opcion.a_int_id
                    l_str_error &= l_obj_atributo_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)

                    ' Adds the copied question to the checklist: insert first, then set orden to
                    ' p_int_ordenInterno and update. Every dependent of this attribute therefore
                    ' shares the orden of the copy it belongs to.
                    Dim l_obj_atributo_pcl As New cat_pruebaCheckList_atributo(p_int_idUsuario)
                    l_obj_atributo_pcl.a_int_id_atributo = l_obj_pregunta.a_int_id
                    l_obj_atributo_pcl.a_int_id_pruebaCheckList = p_int_idCheckList
                    l_str_error &= l_obj_atributo_pcl.f_strInsertar(p_str_uid, p_str_eid)
                    l_obj_atributo_pcl.a_int_orden = p_int_ordenInterno
                    l_str_error &= l_obj_atributo_pcl.f_strActualizar()
                    ' When no target section is given, the original dependent is deactivated in
                    ' the checklist, passing the id of its option link.
                    If p_int_idSeccion = 0 Then l_str_error &= f_str_inactivarAtributoCheckList(l_dtr_pregunta("id_atributo"), p_int_idCheckList, l_dtr_pregunta("id"), p_str_eid, p_int_idUsuario)
                Next

            End If
        Next
        Return l_str_error
    End Function

    ''' <summary>
    ''' Deactivates an attribute, its link to the given checklist and its rows in
    ''' cat_catalogo.equipo_atributo. The link lookup matches regardless of active state and must
    ''' find at least one row; otherwise Rows(0) throws after the attribute has already been
    ''' deactivated. Error text from the two data-layer calls is concatenated.
    ''' </summary>
    Private Shared Function f_str_inactivarAtributoCheckList(ByVal p_int_idAtributo As Integer, ByVal p_int_idCheckList As Integer, ByVal p_int_idAtributoOpcionAtributo As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_obj_atributo As New cat_atributo(p_int_idAtributo, p_int_idUsuario)
        l_obj_atributo.a_bol_active = False
        Dim l_str_error As String = l_obj_atributo.f_strActivar()
        Dim l_dtt_consulta As DataTable = cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("id_atributo = " & p_int_idAtributo & " and id_pruebaCheckList = " & p_int_idCheckList, , "id", p_str_eid)

        Dim l_obj_pruebaChecklist_atributo As New cat_pruebaCheckList_atributo(l_dtt_consulta.Rows(0)("id"), p_int_idUsuario)
        l_obj_pruebaChecklist_atributo.a_bol_active = False
        l_str_error &= l_obj_pruebaChecklist_atributo.f_strActivar()

        ' Direct SQL update by attribute id; it runs whatever the earlier calls returned.
        tablas.f_dtt_ejecutarcomando("update [cat_catalogo.equipo_atributo] set active = 0 where id_atributo = " & p_int_idAtributo)

        Return l_str_error
    End Function

    ''' <summary>
    ''' Duplicates a whole checklist through cat_pruebaCheckList.f_dtt_duplicar_plantilla and
    ''' returns the first cell of its first row as text.
    ''' </summary>
    Public Shared Function f_str_duplicarChecklist(ByVal p_int_idCheckList As Integer, ByVal p_str_nombreCheckList As String, ByVal p_str_codigo As String, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_dtt_checklist As DataTable = cat_pruebaCheckList.f_dtt_duplicar_plantilla(p_int_idCheckList, p_str_nombreCheckList, p_str_codigo)
        Return l_dtt_checklist.Rows(0)(0).ToString
    End Function

    ''' <summary>
    ''' Copies a section of a checklist with all its attributes, their options, their checklist
    ''' links and the option-to-question links among them. The copy's name has " (Duplicada)"
    ''' appended, and every copied row gets a new id. Returns "" or the first error, at which point
    ''' it stops.
    ''' </summary>
    Public Shared Function f_str_duplicarSeccion(ByVal p_int_idCheckList As Integer, ByVal p_int_idSeccion As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_obj_seccion As New cat_seccionAtributo(p_int_idSeccion, p_int_idUsuario)
        ' The object is loaded from the existing section and inserted again. After f_strInsertar,
        ' a_int_id is used as the new section's id for the copied attributes.
        l_obj_seccion.a_str_seccionAtributo = l_obj_seccion.a_str_seccionAtributo & " (Duplicada)"
        Dim l_str_query As String = l_obj_seccion.f_strInsertar(p_str_uid, p_str_eid)
        If l_str_query <> "" Then Return l_str_query
        ' Pairs each original option/dependent-question link with its copy. A row is keyed by the
        ' original option id and original attribute id, and receives the copied attribute id and
        ' copied option id as each appears. numRow records the row's position so it can be updated
        ' by index. The columns are added without a type, so they hold strings.
        Dim l_dtt_relacionAtributosOpciones As New DataTable
        l_dtt_relacionAtributosOpciones.Columns.Add("id_opcionAtributoOriginal")
        l_dtt_relacionAtributosOpciones.Columns.Add("id_atributoOriginal")
        l_dtt_relacionAtributosOpciones.Columns.Add("id_opcionAtributoCopia")
        l_dtt_relacionAtributosOpciones.Columns.Add("id_atributoCopia")
        l_dtt_relacionAtributosOpciones.Columns.Add("numRow")
        Dim l_dtt_atributos As DataTable = cat_atributo.f_dttcat_atributos("id_seccionAtributo = " & p_int_idSeccion, "id", , p_str_eid)
        For Each l_dtr_atributo As DataRow In l_dtt_atributos.Rows
            Dim l_obj_atributo As New cat_atributo(l_dtr_atributo("id"), p_int_idUsuario)
            l_obj_atributo.a_str_atributo = l_dtr_atributo("atributo")
            l_obj_atributo.a_str_atributo_codigo = l_dtr_atributo("atributo_codigo")
            l_obj_atributo.a_int_id_seccionAtributo = l_obj_seccion.a_int_id
            l_str_query = l_obj_atributo.f_strInsertar(p_str_uid, p_str_eid)
            If l_str_query <> "" Then Return l_str_query

            ' Reads the active links in which this attribute hangs from an option, which makes the
            ' attribute the dependent side of the pair.
            Dim l_dtt_atributos_opcionesAtributo As DataTable = cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_atributo = " & l_dtr_atributo("id") & " and active = 1", , , p_str_eid)

            For Each l_dtr_atributo_opcionAtributo As DataRow In l_dtt_atributos_opcionesAtributo.Rows
                ' Looks for an existing pair before adding one, because the parent option may have
                ' been copied earlier in the loop.
                Dim l_dtv_relacion As New DataView(l_dtt_relacionAtributosOpciones, "id_opcionAtributoOriginal = " & l_dtr_atributo_opcionAtributo("id_opcionAtributo") & " and id_atributoOriginal = " & l_dtr_atributo("id"), "", DataViewRowState.CurrentRows)
                If l_dtv_relacion.ToTable.Rows.Count = 0 Then
                    Dim l_dtr_nuevoRegistro As DataRow = l_dtt_relacionAtributosOpciones.NewRow
                    l_dtr_nuevoRegistro("id_opcionAtributoOriginal") = l_dtr_atributo_opcionAtributo("id_opcionAtributo")
                    l_dtr_nuevoRegistro("id_atributoOriginal") = l_dtr_atributo("id")
                    l_dtr_nuevoRegistro("id_atributoCopia") = l_obj_atributo.a_int_id
                    l_dtr_nuevoRegistro("numRow") = l_dtt_relacionAtributosOpciones.Rows.Count
                    l_dtt_relacionAtributosOpciones.Rows.Add(l_dtr_nuevoRegistro)
                Else
                    ' The pair already exists from the option side, so only the copied attribute
                    ' id is filled in, located by numRow.
                    l_dtt_relacionAtributosOpciones.Rows(l_dtv_relacion.ToTable.Rows(0)("numRow"))("id_atributoCopia") = l_obj_atributo.a_int_id
                End If
            Next


            ' List-like attributes get their options copied one by one, in id order, keeping name,
            ' code and orden.
            If l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaSimple Or _
                                l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaMultiple Or _
                                l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.listaFotorreferencia Or _
                                l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.condicional Then
                Dim l_dtt_opciones As DataTable = equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo = " & l_dtr_atributo("id"), "id", , p_str_eid)

                For Each l_dtr_opcion As DataRow In l_dtt_opciones.Rows
                    Dim l_obj_opcionAtributo As New equ_opcionAtributo(p_int_idUsuario)
                    l_obj_opcionAtributo.a_str_opcionAtributo = l_dtr_opcion("opcionAtributo")
                    l_obj_opcionAtributo.a_str_opcionAtributo_codigo = l_dtr_opcion("opcionAtributo_codigo")
                    l_obj_opcionAtributo.a_int_orden = l_dtr_opcion("orden")
                    l_obj_opcionAtributo.a_int_id_atributo = l_obj_atributo.a_int_id
                    l_str_query = l_obj_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)
                    If l_str_query <> "" Then Return l_str_query

                    ' For a conditional attribute, each active question hanging from the original
                    ' option is recorded as a pair with this option's copy.
                    If l_obj_atributo.a_int_id_tipoAtributo = enu_pcl_listaAtributos.condicional Then
                        Dim l_dtt_condicional As DataTable = cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos("id_opcionAtributo = " & l_dtr_opcion("id") & " and active = 1", , , p_str_eid)
                        For Each L_dtr_condicional As DataRow In l_dtt_condicional.Rows
                            ' Trace: conditional P (id 5) has option O (id 30) with dependent D
                            ' (id 9). Processing P adds the pair (30, 9) with O's copy, and
                            ' processing D then fills in D's copy. If D had id 3, its row would
                            ' come first, and O's copy would be filled in here.
                            Dim l_dtv_relacion As New DataView(l_dtt_relacionAtributosOpciones, "id_opcionAtributoOriginal = " & l_dtr_opcion("id") & " and id_atributoOriginal = " & L_dtr_condicional("id_atributo"), "", DataViewRowState.CurrentRows)
                            If l_dtv_relacion.ToTable.Rows.Count = 0 Then
                                Dim l_dtr_nuevoRegistro As DataRow = l_dtt_relacionAtributosOpciones.NewRow
                                l_dtr_nuevoRegistro("id_opcionAtributoOriginal") = l_dtr_opcion("id")
                                l_dtr_nuevoRegistro("id_atributoOriginal") = L_dtr_condicional("id_atributo")
                                l_dtr_nuevoRegistro("id_opcionAtributoCopia") = l_obj_opcionAtributo.a_int_id
                                l_dtr_nuevoRegistro("numRow") = l_dtt_relacionAtributosOpciones.Rows.Count
                                l_dtt_relacionAtributosOpciones.Rows.Add(l_dtr_nuevoRegistro)
                            Else
                                l_dtt_relacionAtributosOpciones.Rows(l_dtv_relacion.ToTable.Rows(0)("numRow"))("id_opcionAtributoCopia") = l_obj_opcionAtributo.a_int_id
                            End If
                        Next
                    End If
                Next

            End If
            ' Each copied attribute is linked to the same checklist at the original's orden. The
            ' original must have a link there, or Rows(0) throws.
            Dim l_obj_pruebaChecklist_atributo As New cat_pruebaCheckList_atributo(p_int_idUsuario)
            l_obj_pruebaChecklist_atributo.a_int_id_atributo = l_obj_atributo.a_int_id
            l_obj_pruebaChecklist_atributo.a_int_id_pruebaCheckList = p_int_idCheckList
            l_obj_pruebaChecklist_atributo.a_int_orden = cat_pruebaCheckList_atributo.f_dttcat_pruebaCheckList_atributos("id_atributo = " & l_dtr_atributo("id") & " and id_pruebaCheckList = " & p_int_idCheckList, , "orden", p_str_eid).Rows(0)("orden")
            l_str_query = l_obj_pruebaChecklist_atributo.f_strInsertar(p_str_uid, p_str_eid)
            If l_str_query <> "" Then Return l_str_query

        Next

        ' With every attribute processed, each pair becomes a link between the copied question and
        ' the copied option. A pair whose parent option or dependent question lies outside this
        ' section has one copy column left empty.
        For Each l_dtr_fila As Object In l_dtt_relacionAtributosOpciones.Rows
            Dim l_obj_atriubto_opcionAtributo As New cat_atributo_opcionAtributo(p_int_idUsuario)
            l_obj_atriubto_opcionAtributo.a_int_id_atributo = l_dtr_fila("id_atributoCopia")
            l_obj_atriubto_opcionAtributo.a_int_id_opcionAtributo = l_dtr_fila("id_opcionAtributoCopia")
            l_str_query = l_obj_atriubto_opcionAtributo.f_strInsertar(p_str_uid, p_str_eid)
            If l_str_query <> "" Then Return l_str_query
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Loads an inventory report from a dataset of per-question tables into the branch's template
    ''' checklist. It finds or creates the branch's top-level equipment, creates components as
    ''' numbered groups appear, writes default (dfl-) answers into branch, equipment or component
    ''' fields, and stores other answers as equipment-attribute rows. Returns "ok|&lt;equipment
    ''' id&gt;|&lt;component ids, each followed by a comma&gt;" (for example "ok|15|16,17,"), the
    ''' first error text, or "No existe lista de chequeo" when the branch has no template.
    ''' </summary>
    Public Shared Function f_str_cargarReporteInventario(ByVal p_dts_xml As DataSet, ByVal p_vstr_nombreTablas() As String, ByVal p_int_idSucursal As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_resultadoConsulta As String = ""
        Dim l_str_codigosEquipos As String = ""
        ' The template is the active checklist whose code is "PLA-" followed by the third-party
        ' code of the active branch in view_ter_sucursal. Only its id is fetched, and the first
        ' match is used.
        Dim l_dtt_checklist As DataTable = cat_pruebaCheckList.f_dttcat_pruebaCheckListes("pruebaCheckList_codigo = concat('PLA-',(SELECT ter_tercero_tercero_codigo from view_ter_sucursal where active =1 and id = " & p_int_idSucursal & ")) and activo = 1 ", "", "id", p_str_eid)

        If l_dtt_checklist.Rows.Count > 0 Then
            Dim l_int_idCheckList As Integer = l_dtt_checklist.Rows(0)(0)
            Dim l_obj_sucursal As New ter_sucursal(p_int_idSucursal, p_int_idUsuario)
            ' Reuses the branch's top-level equipment (id_equipo 0) from the first row returned.
            ' Otherwise it creates one with serial "ss " plus the next equipment id, and the
            ' branch's sucursal, tercero and zona.
            Dim l_dtt_equipo As DataTable = equ_equipo.f_dttequ_equipos("id_sucursal = " & p_int_idSucursal & " and id_equipo = 0", "", "", p_str_eid)
            Dim l_obj_equipo As equ_equipo
            If l_dtt_equipo.Rows.Count > 0 Then
                l_obj_equipo = New equ_equipo(l_dtt_equipo.Rows(0)("id"), p_int_idUsuario)
            Else
                l_obj_equipo = New equ_equipo(p_int_idUsuario)
                l_obj_equipo.a_str_equipo_serial = "ss " & Equipo.f_int_siguienteID(p_str_eid)
                l_obj_equipo.a_int_id_sucursal = l_obj_sucursal.a_int_id
                l_obj_equipo.a_int_id_tercero = l_obj_sucursal.a_int_id_tercero
                l_obj_equipo.a_int_id_zona = l_obj_sucursal.a_int_id_zona
                l_str_resultadoConsulta = l_obj_equipo.f_strInsertar(p_str_uid, p_str_eid)
            End If
            ' If inserting the new equipment fails, the whole load is skipped and that error text
            ' is returned at the end.
            If l_str_resultadoConsulta = "" Then
                l_str_codigosEquipos = "ok|" & l_obj_equipo.a_int_id & "|"
                ' l_int_seccion and l_int_idSeccion remember the last group number and section
                ' that created a component. l_obj_componente is the current component, reused
                ' across groups.
                Dim l_int_seccion As Integer = 0
                Dim l_obj_componente As New equ_equipo(p_int_idUsuario)
                Dim l_int_idSeccion As Integer = 0
                ' Loops over the table count but fetches each table by the name at the same index
                ' in p_vstr_nombreTablas, so that array needs at least as many entries as the
                ' dataset has tables.
                For l_int_index As Integer = 0 To p_dts_xml.Tables.Count - 1
                    For Each l_dtr_fila As DataRow In p_dts_xml.Tables.Item(p_vstr_nombreTablas(l_int_index)).Rows
                        Dim l_str_referenciaAtributo As String = p_dts_xml.Tables.Item(p_vstr_nombreTablas(l_int_index)).ToString
                        ' Only tables whose name contains "id" carry answers. The text after the
                        ' first "d" is the attribute reference: "id25" gives "25", and "id25-2"
                        ' gives "25-2", where 2 numbers the component group.
                        If l_str_referenciaAtributo.Contains("id") Then
                            Dim l_str_idAtributo = l_str_referenciaAtributo.Split("d")(1)
                            Dim l_bol_esTipo As Boolean = False
                            ' A row with a nonblank tipo column sets the equipment catalog type
                            ' instead of answering a question.
                            If l_dtr_fila.Table.Columns.Contains("tipo") Then
                                If l_dtr_fila("tipo") <> "" Then l_bol_esTipo = True
                            End If
                            ' Grouped references create a new component whenever the group number
                            ' rises above the last one seen or the row's id_seccion differs from
                            ' the last section. Trace: tables id40-1, id41-1 and id40-2 in one
                            ' section create a component for id40-1, reuse it for id41-1, and
                            ' create another for id40-2. Each new component id is appended to the
                            ' result list.
                            If l_str_idAtributo.Contains("-") Then
                                If l_int_seccion < CType(l_str_referenciaAtributo.Split("-")(1), Integer) Or l_int_idSeccion <> l_dtr_fila("id_seccion") Then
                                    l_int_idSeccion = l_dtr_fila("id_seccion")
                                    l_int_seccion = l_str_referenciaAtributo.Split("-")(1)
                                    l_str_resultadoConsulta = f_int_crearComponente(l_obj_componente, l_obj_equipo.a_int_id, l_obj_sucursal, p_str_uid, p_str_eid, p_int_idUsuario)
                                    If Not l_str_resultadoConsulta = "" Then Return l_str_resultadoConsulta
                                    l_str_codigosEquipos &= l_obj_componente.a_int_id & ","
                                End If
                                l_str_idAtributo = l_str_idAtributo.Split("-")(0)
                            End If

                            ' Sets the catalog type on the current component for grouped tables,
                            ' and on the main equipment otherwise. The first update stores the
                            ' type before Equipo.f_str_CMM builds the equipment name from the id
                            ' alone, and the second update saves that name.
                            If l_bol_esTipo Then
                                If l_str_referenciaAtributo.Contains("-") Then
                                    l_obj_componente.a_int_id_catalogo_equipo = l_dtr_fila("tipo")
                                    l_obj_componente.f_strActualizar()
                                    l_obj_componente.a_str_equipo = Equipo.f_str_CMM(l_obj_componente.a_int_id, enu_cmm_procedimiento.sel_equ_CMM_general.ToString)
                                    l_obj_componente.f_strActualizar()
                                Else
                                    l_obj_equipo.a_int_id_catalogo_equipo = l_dtr_fila("tipo")
                                    l_obj_equipo.f_strActualizar()
                                    l_obj_equipo.a_str_equipo = Equipo.f_str_CMM(l_obj_equipo.a_int_id, enu_cmm_procedimiento.sel_equ_CMM_general.ToString)
                                    l_obj_equipo.f_strActualizar()
                                End If

                            Else
                                ' The reference must parse as an integer here. An attribute id
                                ' with no matching row leaves the answer unsaved, and the loop
                                ' moves on.
                                Dim l_dtt_atributo As DataTable = cat_atributo.f_dttcat_atributos("id = " & Integer.Parse(l_str_idAtributo), , , p_str_eid)
                                If l_dtt_atributo.Rows.Count > 0 Then
                                    ' The first three letters of the section code pick the target:
                                    ' section "SUC-12" gives "suc". Codes shorter than three
                                    ' characters throw.
                                    Dim l_str_categoria As String = l_dtt_atributo.Rows(0)("cat_seccionAtributo_seccionAtributo_codigo").Substring(0, 3).ToLower
                                    ' Codes containing "dfl-" (case-sensitive) are default fields,
                                    ' written onto the branch, equipment or component object
                                    ' rather than saved as answers. Any other category writes
                                    ' nothing and continues.
                                    If l_dtt_atributo.Rows(0)("atributo_codigo").contains("dfl-") Then
                                        Select Case l_str_categoria
                                            Case "suc"
                                                l_str_resultadoConsulta = f_str_determinarValorSucursal(l_obj_sucursal, l_dtt_atributo, l_dtr_fila, p_str_eid)
                                            Case "equ"
                                                l_str_resultadoConsulta = f_str_determinarValorEquipo(l_obj_equipo, l_dtt_atributo, l_dtr_fila, p_str_eid)
                                            Case "cpt"
                                                l_str_resultadoConsulta = f_str_determinarValorComponente(l_obj_componente, l_dtt_atributo, l_dtr_fila, p_str_eid)
                                        End Select
                                        If Not l_str_resultadoConsulta = "" Then
                                            Return l_str_resultadoConsulta
                                        End If
                                    Else
                                        ' Answers for suc and equ sections are stored against the
                                        ' main equipment, and cpt answers against the current
                                        ' component. Any other category stores them with equipment
                                        ' id 0.
                                        Dim l_int_idEquipo As Integer = 0
                                        Select Case l_str_categoria
                                            Case "suc"
                                                l_int_idEquipo = l_obj_equipo.a_int_id
                                            Case "equ"
                                                l_int_idEquipo = l_obj_equipo.a_int_id
                                            Case "cpt"
                                                l_int_idEquipo = l_obj_componente.a_int_id
                                        End Select
                                        ' Rows with a non-empty seleccionados column save one row
                                        ' per selected option. Otherwise, when a texto column
                                        ' exists, a single row with option 0 saves the text. Rows
                                        ' with neither are skipped.
                                        If l_dtr_fila.Table.Columns.Contains("seleccionados") AndAlso l_dtr_fila("seleccionados") <> "" Then
                                            Dim l_str_opciones As String = ""
                                            ' A list containing a comma loses its first character,
                                            ' so ",4,7" becomes "4,7". A single value such as "4"
                                            ' is used as is.
                                            If l_dtr_fila("seleccionados").contains(",") Then
                                                l_str_opciones = l_dtr_fila("seleccionados").Substring(1, l_dtr_fila("seleccionados").Length - 1)
                                            Else
                                                l_str_opciones = l_dtr_fila("seleccionados")
                                            End If
                                            l_str_resultadoConsulta = f_str_guardarListaChequeo(l_str_idAtributo, l_int_idEquipo, l_str_opciones, l_dtr_fila("texto"), l_int_idCheckList, p_str_uid, p_str_eid, p_int_idUsuario)
                                        ElseIf l_dtr_fila.Table.Columns.Contains("texto") Then
                                            l_str_resultadoConsulta = f_str_guardarListaChequeo(l_str_idAtributo, l_int_idEquipo, "0", l_dtr_fila("texto"), l_int_idCheckList, p_str_uid, p_str_eid, p_int_idUsuario)
                                        End If
                                        If Not l_str_resultadoConsulta = "" Then
                                            Return l_str_resultadoConsulta
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Else
            Return "No existe lista de chequeo"
        End If

        ' The result is still empty here only when every step succeeded, so the id list is
        ' returned.
        If l_str_resultadoConsulta = "" Then
            l_str_resultadoConsulta = l_str_codigosEquipos
        End If

        Return l_str_resultadoConsulta
    End Function

    ''' <summary>
    ''' Fills the shared component object with a new serial ("ss " plus the next equipment id), the
    ''' parent equipment, and the branch's sucursal, zona and tercero, then inserts it. Returns the
    ''' insert's result text, "" on success.
    ''' </summary>
    Private Shared Function f_int_crearComponente(ByRef p_obj_componente As equ_equipo, _
                                                  ByVal p_int_idEquipo As Integer, _
                                                  ByVal p_obj_sucursal As ter_sucursal, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_str_resultado As String = ""
        p_obj_componente.a_str_equipo_serial = "ss " & Equipo.f_int_siguienteID(p_str_eid)
        p_obj_componente.a_int_id_equipo = p_int_idEquipo
        p_obj_componente.a_int_id_sucursal = p_obj_sucursal.a_int_id
        p_obj_componente.a_int_id_zona = p_obj_sucursal.a_int_id_zona
        p_obj_componente.a_int_id_tercero = p_obj_sucursal.a_int_id_tercero
        l_str_resultado = p_obj_componente.f_strInsertar(p_str_uid, p_str_eid)

        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Writes one default field onto the branch and saves it. The field is chosen by the text after
    ''' the first hyphen of the attribute code, so "dfl-telefono" sets the phone from the row's
    ''' texto. An unknown suffix changes nothing but still calls f_strActualizar, whose result text
    ''' is returned.
    ''' </summary>
    Private Shared Function f_str_determinarValorSucursal(ByRef p_obj_sucursal As ter_sucursal, ByVal p_dtt_atributo As DataTable, ByVal p_dtr_infoAtributo As DataRow, ByVal p_str_eid As String) As String
        Select Case p_dtt_atributo.Rows(0)("atributo_codigo").Split("-")(1)
            Case "sucursal"
                p_obj_sucursal.a_str_sucursal = p_dtr_infoAtributo("texto")
            Case "codigo"
                p_obj_sucursal.a_str_sucursal_codigo = p_dtr_infoAtributo("texto")
            Case "telefono"
                p_obj_sucursal.a_str_telefono = p_dtr_infoAtributo("texto")
            Case "contacto"
                p_obj_sucursal.a_str_contacto = p_dtr_infoAtributo("texto")
            Case "direccion"
                p_obj_sucursal.a_str_Direccion = p_dtr_infoAtributo("texto")
            Case "fax"
                p_obj_sucursal.a_str_Fax = p_dtr_infoAtributo("texto")
            Case "email"
                p_obj_sucursal.a_str_Email = p_dtr_infoAtributo("texto")
        End Select

        Return p_obj_sucursal.f_strActualizar()
    End Function

    ''' <summary>
    ''' Equipment counterpart of f_str_determinarValorSucursal. The code suffix picks ubicacion,
    ''' contacto, telefono, fh_marcha or estado; the equipment is then saved and its result text
    ''' returned.
    ''' </summary>
    Private Shared Function f_str_determinarValorEquipo(ByRef p_obj_equipo As equ_equipo, ByVal p_dtt_atributo As DataTable, ByVal p_dtr_infoAtributo As DataRow, ByVal p_str_eid As String) As String
        Select Case p_dtt_atributo.Rows(0)("atributo_codigo").Split("-")(1)
            Case "ubicacion"
                p_obj_equipo.a_str_ubicacion = p_dtr_infoAtributo("texto")
            Case "contacto"
                p_obj_equipo.a_str_nombreContacto = p_dtr_infoAtributo("texto")
            Case "telefono"
                p_obj_equipo.a_str_telefonoContacto = p_dtr_infoAtributo("texto")
            ' The texto value is converted implicitly to a date, so text that doesn't parse as one
            ' throws InvalidCastException.
            Case "fh_marcha"
                p_obj_equipo.a_dat_fechaPuestaMarcha_fh = p_dtr_infoAtributo("texto")
            Case "estado"
                ' estado looks up the equipment state whose code equals id_opciones_seleccionadas,
                ' with single quotes doubled. The lookup must match, or Rows(0) throws.
                Dim l_dtt_estado As DataTable = equ_estadoEquipo.f_dttequ_estadoEquipos("estadoEquipo_codigo = '" & p_dtr_infoAtributo("id_opciones_seleccionadas").ToString().Replace("'", "''") & "'", , , p_str_eid)
                p_obj_equipo.a_int_id_estadoEquipo = l_dtt_estado.Rows(0)("id")
        End Select

        Return p_obj_equipo.f_strActualizar()
    End Function

    ''' <summary>
    ''' Same mapping as f_str_determinarValorEquipo, applied to the current component object instead
    ''' of the main equipment.
    ''' </summary>
    Private Shared Function f_str_determinarValorComponente(ByRef p_obj_componente As equ_equipo, ByVal p_dtt_atributo As DataTable, ByVal p_dtr_infoAtributo As DataRow, ByVal p_str_eid As String) As String
        Select Case p_dtt_atributo.Rows(0)("atributo_codigo").Split("-")(1)
            Case "ubicacion"
                p_obj_componente.a_str_ubicacion = p_dtr_infoAtributo("texto")
            Case "contacto"
                p_obj_componente.a_str_nombreContacto = p_dtr_infoAtributo("texto")
            Case "telefono"
                p_obj_componente.a_str_telefonoContacto = p_dtr_infoAtributo("texto")
            Case "fh_marcha"
                p_obj_componente.a_dat_fechaPuestaMarcha_fh = p_dtr_infoAtributo("texto")
            Case "estado"
                Dim l_dtt_estado As DataTable = equ_estadoEquipo.f_dttequ_estadoEquipos("estadoEquipo_codigo = '" & p_dtr_infoAtributo("id_opciones_seleccionadas").ToString().Replace("'", "''") & "'", , , p_str_eid)
                p_obj_componente.a_int_id_estadoEquipo = l_dtt_estado.Rows(0)("id")
        End Select

        Return p_obj_componente.f_strActualizar()
    End Function

    ''' <summary>
    ''' Saves an answer as one equipment-attribute row per selected option, each carrying the same
    ''' text, attribute, equipment and checklist. The caller passes the attribute id as text, which
    ''' is converted to Integer on the call. Stops at the first failed insert and returns its text,
    ''' or "" when all inserts succeed.
    ''' </summary>
    Private Shared Function f_str_guardarListaChequeo(ByVal p_int_idAtributo As Integer, _
                                                      ByVal p_int_idEquipo As Integer, _
                                                      ByVal p_str_seleccionados As String, _
                                                      ByVal p_str_texto As String, _
                                                      ByVal p_int_idChecklist As Integer, _
                                                      ByVal p_str_uid As String, _
                                                      ByVal p_str_eid As String, _
                                                      ByVal p_int_idUsuario As Integer) As String

        Dim l_str_resultadoConsulta As String = ""

        ' Example: "4,7" gives two rows with options 4 and 7, and "0" gives one row with option 0.
        ' Each piece is converted implicitly to Integer, so a blank or non-numeric piece throws.
        Dim l_vstr_seleccionados() As String = p_str_seleccionados.Split(",")
        For l_int_contador As Integer = 0 To l_vstr_seleccionados.Length - 1
            Dim l_int_opcionAtributo As Integer = l_vstr_seleccionados(l_int_contador)
            Dim l_obj_equipoAtributo As New samm_datos.equ_equipoAtributo(p_int_idUsuario)
            l_obj_equipoAtributo.a_str_equipoAtributo = p_str_texto
            l_obj_equipoAtributo.a_int_id_atributo = p_int_idAtributo
            l_obj_equipoAtributo.a_int_id_equipo = p_int_idEquipo
            l_obj_equipoAtributo.a_int_id_pruebaCheckList = p_int_idChecklist
            l_obj_equipoAtributo.a_int_id_opcionAtributo = l_int_opcionAtributo
            l_str_resultadoConsulta = l_obj_equipoAtributo.f_strInsertar(p_str_uid, p_str_eid)
            If Not l_str_resultadoConsulta = "" Then
                Exit For
            End If
        Next
        Return l_str_resultadoConsulta
    End Function


    ''' <summary>
    ''' Stores a base64 image against one equipment-attribute answer rather than against the
    ''' equipment. The answer row is found exactly as in f_str_cargarImagenEquipo. Here, though, the
    ''' file gets a timestamped name, and the folder, gen_archivo record and URL use
    ''' equ_equipoAtributo and that row's id. Returns "OK|&lt;archivo id&gt;|&lt;url&gt;" or the
    ''' insert's error text.
    ''' </summary>
    Public Shared Function f_str_cargarImagen(ByVal p_dts As DataSet, ByVal p_str_sitioWeb As String, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer) As String
        Dim l_int_id_sucursal As Integer = p_dts.Tables.Item("inventario").Rows(0)("id_sucursal")
        Dim l_int_id_atributo As Integer = p_dts.Tables.Item("inventario").Rows(0)("id_atributo")
        Dim l_str_consecutivo As String = p_dts.Tables.Item("inventario").Rows(0)("consecutivo")
        Dim l_int_contador As Integer = 0
        Dim l_str_query As String, l_str_where As String = "", l_str_idsEquipos As String = "", l_dtt_consulta As DataTable
        Dim l_dtt_buscarEquipo As DataTable
        l_dtt_buscarEquipo = samm_datos.equ_equipo.f_dttequ_equipos("id_sucursal = " & l_int_id_sucursal & " and id_equipo = 0", " id desc ", "top 1 * ", p_str_eid)
        If l_str_consecutivo = "" Then
            l_str_where = "id_equipo = " & l_dtt_buscarEquipo.Rows(0)("id") & " and "
        Else
            l_dtt_consulta = samm_datos.equ_equipo.f_dttequ_equipos("id_equipo = " & l_dtt_buscarEquipo.Rows(0)("id"), , , p_str_eid)
            l_str_idsEquipos = Miscelanea.f_str_campoToComas(l_dtt_consulta, "id", ",")
            l_str_where = " id_equipo in (" & l_str_idsEquipos & ") and "
        End If
        Dim l_dtt_atributoEquipo As DataTable = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos(l_str_where & " id_atributo = " & l_int_id_atributo & IIf(l_str_consecutivo = "", "", " and equipoAtributo = '" & l_str_consecutivo.Replace("'", "''") & "'"), , , p_str_eid)
        ' The name is "mob" plus the current local time to the minute, so two uploads for the same
        ' answer within one minute resolve to the same file path.
        Dim l_str_nombreImagen As String = "mob" & Format(Now, "yyyyMMddHHmm") & ".png"
        ' The first matching answer row owns the file; an empty result throws here, before the
        ' folder is created.
        Dim l_int_idAtributoEquipo As Integer = l_dtt_atributoEquipo.Rows(0)("id")
        Dim l_str_nombreTabla As String = "equ_equipoAtributo"
        Dim l_str_rutaCarpeta As String = HttpContext.Current.Server().MapPath("../../archivos" & "/" & l_str_nombreTabla & "/" & l_int_idAtributoEquipo & "/")
        If Not Directory.Exists(l_str_rutaCarpeta) Then
            Directory.CreateDirectory(l_str_rutaCarpeta)
        End If

        ' Decodes the third table's first cell and writes the image before the gen_archivo insert,
        ' so a failed insert returns its error with the file already saved.
        Using l_mst_imagen As New MemoryStream(System.Convert.FromBase64String(p_dts.Tables.Item(2).Rows(0).Item(0)))
            Using l_img_nueva As Image = Image.FromStream(l_mst_imagen)
                l_img_nueva.Save(l_str_rutaCarpeta & l_str_nombreImagen)
            End Using
        End Using

        Dim l_fst_imagen As FileStream
        Dim l_bytV_archivo As Byte()


        l_fst_imagen = New FileStream(l_str_rutaCarpeta & l_str_nombreImagen, FileMode.Open)
        ReDim l_bytV_archivo(l_fst_imagen.Length)
        l_fst_imagen.Read(l_bytV_archivo, 0, System.Convert.ToInt32(l_fst_imagen.Length))
        l_fst_imagen.Close()
        Dim l_obj_archivo As New samm_datos.gen_archivo(p_int_idUsuario)


        ' Registers the file with the fixed description "mob", the table name, and the answer
        ' row's id as its object.
        l_obj_archivo.a_int_idObjeto = l_int_idAtributoEquipo
        l_obj_archivo.a_str_archivo = l_str_nombreImagen
        l_obj_archivo.a_str_descripcion = "mob"
        l_obj_archivo.a_str_tabla = l_str_nombreTabla
        l_str_query = l_obj_archivo.f_strInsertar(p_str_uid, p_str_eid)
        If l_str_query = "" Then
            Dim ruta As String = p_str_sitioWeb & "/archivos" & "/" & l_str_nombreTabla & "/" & l_int_idAtributoEquipo & "/" & l_str_nombreImagen
            If l_str_query = "" Then
                Return "OK|" & l_obj_archivo.a_int_id & "|" & ruta
            Else
                Return l_str_query
            End If
        Else
            Return l_str_query
        End If

    End Function
End Class
