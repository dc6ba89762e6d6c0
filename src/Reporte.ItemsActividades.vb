' Records executed work from a set of scheduling objects (ort_programacion) against work-order
' document items, and optionally against per-user monthly support records.
' f_str_agregaItemDocumentoActividad loads all items of the involved work orders in one query and
' adds each scheduling's duration, or its duration difference, to the matching item. It saves the
' item, then pushes totals up the parent chain through f_str_actualizarCategorias. If that
' produced no messages and the general parameter "usarSoporteItem" is "1", f_str_agregaSoporteItem
' inserts or updates one support record per scheduling and writes the support id back onto the
' schedulings in the shared ArrayList. f_dtt_reorganizarFechas recomputes consecutive start times
' and hour counts for a grid table.
Imports capadatos

Partial Public Class Reporte

    Private Shared Function f_str_agregaSoporteItem(ByRef p_objV_programaciones As ArrayList, ByVal p_dblV_difDuraciones As Dictionary(Of Integer, Double), ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        ' l_str_respuesta holds the message of the last save; an empty string means success, and
        ' anything else ends the main loop. l_bol_ot_repetidos is a per-scheduling flag that is
        ' reset after each duplicate is found.
        Dim l_str_respuesta As String = "", l_str_idDocumentos As String = "", l_bol_ot_repetidos As Boolean = False
        Dim l_obj_soporteItem As samm_datos.doc_soporteItemDocumento
        Dim l_dtv_programaciones As DataView
        Dim l_int_idUsuarioAnterior As Integer = -1, l_int_IdActividadAnterior As Integer = -1
        Dim l_dbl_Festivas As Double = 0, l_dbl_nocturnas As Double = 0
        Dim l_str_periodoAnterior As String = ""
        Dim l_dtt_soportes As DataTable = Nothing
        
        ' The schedulings are copied into a DataTable so they can be sorted. Because "id" leads
        ' the sort key, rows come out in ascending scheduling id, and the later keys only order
        ' rows that share an id.
        l_dtv_programaciones = New DataView(f_dtt_tablaProgramaciones(p_objV_programaciones), "", "id,id_reporte,id_usuario,fechaIni,id_soporte", DataViewRowState.CurrentRows)

        ' se arma una sola consulta para traer los soportes de las ots involucradas
        ' solucion a la lentitud que se encontró en el servidor
        For Each l_obj_programacion As samm_datos.ort_programacion In p_objV_programaciones
            ' This builds a comma-separated list of distinct work-order ids for an IN clause, so
            ' supports are fetched once instead of once per row. For example, schedulings on work
            ' orders 5, 7 and 5 give "5,7,".
            If l_str_idDocumentos = "" Then
                l_str_idDocumentos = l_str_idDocumentos & l_obj_programacion.a_int_id_documento_ot & ","
            Else
                ' Splitting on the trailing comma yields a final empty piece, which the <> "" test
                ' skips before CInt.
                For Each l_str_id As String In l_str_idDocumentos.Split(",")
                    If l_str_id <> "" AndAlso CInt(l_str_id) = l_obj_programacion.a_int_id_documento_ot Then
                        l_bol_ot_repetidos = True
                    End If
                Next
                If l_bol_ot_repetidos = True Then
                    l_bol_ot_repetidos = False
                Else
                    l_str_idDocumentos = l_str_idDocumentos & l_obj_programacion.a_int_id_documento_ot & ","
                End If
            End If
        Next
        If l_str_idDocumentos <> "" Then
            ' This drops the trailing comma, so "5,7," becomes "5,7" and the IN list stays valid.
            ' When there are no schedulings, l_dtt_soportes stays Nothing, but the loop below then
            ' has no rows to read it.
            l_str_idDocumentos = l_str_idDocumentos.Remove(l_str_idDocumentos.LastIndexOf(","), 1)
            ' Only the columns used by the row filter below, plus the support id, are requested.
            l_dtt_soportes = samm_datos.doc_soporteItemDocumento.f_dttdoc_soporteItemDocumentos("doc_itemdocumento_id_documento in(" & l_str_idDocumentos & ")", "", "id,id_usuario,periodo,doc_itemdocumento_id_catalogo,doc_itemdocumento_id_documento", p_str_eid)
        End If

        Dim l_int_fila As Integer = 0
        Dim l_dbl_dura As Double

        For l_int_fila = 0 To l_dtv_programaciones.Count - 1
            l_dbl_Festivas = 0
            l_dbl_nocturnas = 0

            ' The period key is the start date's year followed by its two-digit month, six digits
            ' in all, which is the same format s_asignaSoporteAprogramaciones compares against.
            If l_str_periodoAnterior <> Format(l_dtv_programaciones(l_int_fila).Item("fechaIni"), "yyyyMM") Then
                l_str_periodoAnterior = Format(l_dtv_programaciones(l_int_fila).Item("fechaIni"), "yyyyMM")
            End If
            ' These "anterior" variables always end up holding the current row's user and
            ' activity. The If tests only skip assigning a value that is already equal.
            If l_int_idUsuarioAnterior <> l_dtv_programaciones(l_int_fila).Item("id_usuario") Then
                l_int_idUsuarioAnterior = l_dtv_programaciones(l_int_fila).Item("id_usuario")
            End If
            If l_int_IdActividadAnterior <> l_dtv_programaciones(l_int_fila).Item("id_actividad") Then
                l_int_IdActividadAnterior = l_dtv_programaciones(l_int_fila).Item("id_actividad")
            End If


            ' An id_soporte of 0 means the scheduling is not yet linked to a support record. Such
            ' a row either joins an existing support for the same user, period, activity and work
            ' order, or creates a new one.
            If l_dtv_programaciones(l_int_fila).Item("id_soporte") = 0 Then
                ' The filter runs against the single preloaded support table. All four keys are
                ' numeric except periodo, which is quoted as text.
                Dim l_dtv_soportes As New DataView(l_dtt_soportes, "id_usuario=" & l_int_idUsuarioAnterior & " and periodo='" & l_str_periodoAnterior & "'" & " and doc_itemdocumento_id_catalogo=" & l_int_IdActividadAnterior & " and doc_itemdocumento_id_documento= " & l_dtv_programaciones(l_int_fila).Item("id_ot"), "", DataViewRowState.CurrentRows)
                If l_dtv_soportes.Count > 0 Then
                    l_obj_soporteItem = New samm_datos.doc_soporteItemDocumento(l_dtv_soportes(0).Item("id"), p_int_idUsuario)
                    ' An existing support accumulates. The cost, executed duration, festive,
                    ' nocturnal and ordinary hours of this scheduling are added to what is already
                    ' stored.
                    l_obj_soporteItem.a_dbl_Costo += f_dbl_costoProgramacion(New samm_datos.ort_programacion(l_dtv_programaciones(l_int_fila).Item("id"), -1))
                    l_obj_soporteItem.a_dbl_duracionEjecutada += l_dtv_programaciones(l_int_fila).Item("duracion")
                    l_dbl_Festivas = Aplicacion.f_dbl_horasFestivas(l_dtv_programaciones(l_int_fila).Item("duracion"), l_dtv_programaciones(l_int_fila).Item("fechaIni"), p_str_eid)
                    l_dbl_nocturnas = Aplicacion.f_dbl_horasNocturnas(l_dtv_programaciones(l_int_fila).Item("duracion"), l_dtv_programaciones(l_int_fila).Item("fechaIni"), p_str_eid)
                    l_obj_soporteItem.a_dbl_horasFestivas += l_dbl_Festivas
                    l_obj_soporteItem.a_dbl_horasNocturnas += l_dbl_nocturnas
                    ' Ordinary hours are the remainder of the duration. With a duration of 8, 2
                    ' nocturnal and 0 festive hours, 6 ordinary hours are added.
                    l_obj_soporteItem.a_dbl_horasOrdinales += l_dtv_programaciones(l_int_fila).Item("duracion") - l_dbl_nocturnas - l_dbl_Festivas
                    ' Each accumulated total is floored at zero before saving, so the record never
                    ' stores a negative figure.
                    If l_obj_soporteItem.a_dbl_duracionEjecutada < 0 Then
                        l_obj_soporteItem.a_dbl_duracionEjecutada = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasFestivas < 0 Then
                        l_obj_soporteItem.a_dbl_horasFestivas = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasNocturnas < 0 Then
                        l_obj_soporteItem.a_dbl_horasNocturnas = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasOrdinales < 0 Then
                        l_obj_soporteItem.a_dbl_horasOrdinales = 0
                    End If
                    l_str_respuesta = l_obj_soporteItem.f_strActualizar(Nothing)
                Else
                    l_obj_soporteItem = New samm_datos.doc_soporteItemDocumento(p_int_idUsuario)
                    With l_obj_soporteItem
                        ' The view row's position in its underlying table is used as the ArrayList
                        ' index. This works because f_dtt_tablaProgramaciones adds rows in the
                        ' ArrayList's enumeration order, so the sorted view still maps back to the
                        ' right scheduling object.
                        .a_dbl_Costo = Documento.f_dbl_costearActividad(p_objV_programaciones.Item(l_dtv_programaciones.Table.Rows.IndexOf(l_dtv_programaciones(l_int_fila).Row)), False)
                        .a_dbl_duracionEjecutada = l_dtv_programaciones(l_int_fila).Item("duracion")
                        l_dbl_Festivas = Aplicacion.f_dbl_horasFestivas(.a_dbl_duracionEjecutada, l_dtv_programaciones(l_int_fila).Item("fechaIni"), p_str_eid)
                        l_dbl_nocturnas = Aplicacion.f_dbl_horasNocturnas(.a_dbl_duracionEjecutada, l_dtv_programaciones(l_int_fila).Item("fechaIni"), p_str_eid)
                        .a_dbl_horasFestivas = l_dbl_Festivas
                        .a_dbl_horasNocturnas = l_dbl_nocturnas
                        .a_dbl_horasOrdinales = l_dtv_programaciones(l_int_fila).Item("duracion") - l_dbl_nocturnas - l_dbl_Festivas
                        ' The new support is attached to the item whose document is this work
                        ' order and whose catalog is this activity. This is found by a separate
                        ' query per row.
                        .a_int_id_itemDocumento = f_int_calculaItem(l_dtv_programaciones(l_int_fila).Item("id_ot"), l_dtv_programaciones(l_int_fila).Item("id_actividad"))
                        .a_int_id_usuario = l_dtv_programaciones(l_int_fila).Item("id_usuario")
                        .a_str_periodo = l_str_periodoAnterior
                    End With
                    If l_obj_soporteItem.a_dbl_duracionEjecutada < 0 Then
                        l_obj_soporteItem.a_dbl_duracionEjecutada = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasFestivas < 0 Then
                        l_obj_soporteItem.a_dbl_horasFestivas = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasNocturnas < 0 Then
                        l_obj_soporteItem.a_dbl_horasNocturnas = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasOrdinales < 0 Then
                        l_obj_soporteItem.a_dbl_horasOrdinales = 0
                    End If
                    ' An insert uses uid and eid, while the update paths call f_strActualizar with
                    ' Nothing. On success, a_int_id of the object is what gets written back to the
                    ' schedulings.
                    l_str_respuesta = l_obj_soporteItem.f_strInsertar(p_str_uid, p_str_eid, Nothing)
                End If
            Else
                ' A scheduling already linked to a support is only changed when a duration
                ' difference exists for its id. Otherwise a message is returned, and the loop
                ' stops at that row.
                If p_dblV_difDuraciones.ContainsKey(l_dtv_programaciones(l_int_fila).Item("id")) Then
                    l_obj_soporteItem = New samm_datos.doc_soporteItemDocumento(l_dtv_programaciones(l_int_fila).Item("id_soporte"), p_int_idUsuario)
                    l_dbl_dura = p_dblV_difDuraciones(l_dtv_programaciones(l_int_fila).Item("id"))
                    ' The cost change is the user's hourly cost times the difference. For example,
                    ' with 20000 per hour and a difference of -1.5, cost drops by 30000 and
                    ' executed duration drops by 1.5 before the zero floor is applied.
                    l_obj_soporteItem.a_dbl_Costo += New samm_datos.seg_usuario(l_dtv_programaciones(l_int_fila).Item("id_usuario"), p_int_idUsuario).a_dbl_costoHora * l_dbl_dura
                    l_obj_soporteItem.a_dbl_duracionEjecutada += l_dbl_dura
                    ' Festive and nocturnal hours are computed on the difference only, using the
                    ' original start date of the scheduling.
                    l_dbl_nocturnas = Aplicacion.f_dbl_horasNocturnas(l_dbl_dura, l_dtv_programaciones(l_int_fila).Item("fechaIni"), p_str_eid)
                    l_dbl_Festivas = Aplicacion.f_dbl_horasFestivas(l_dbl_dura, l_dtv_programaciones(l_int_fila).Item("fechaIni"), p_str_eid)
                    l_obj_soporteItem.a_dbl_horasFestivas += l_dbl_Festivas
                    l_obj_soporteItem.a_dbl_horasNocturnas += l_dbl_nocturnas
                    l_obj_soporteItem.a_dbl_horasOrdinales += l_dbl_dura - l_dbl_nocturnas - l_dbl_Festivas
                    If l_obj_soporteItem.a_dbl_duracionEjecutada < 0 Then
                        l_obj_soporteItem.a_dbl_duracionEjecutada = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasFestivas < 0 Then
                        l_obj_soporteItem.a_dbl_horasFestivas = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasNocturnas < 0 Then
                        l_obj_soporteItem.a_dbl_horasNocturnas = 0
                    End If
                    If l_obj_soporteItem.a_dbl_horasOrdinales < 0 Then
                        l_obj_soporteItem.a_dbl_horasOrdinales = 0
                    End If
                    l_str_respuesta = l_obj_soporteItem.f_strActualizar(Nothing)
                Else
                    l_obj_soporteItem = Nothing
                    l_str_respuesta = "no existe la programacion desde la que se intenta actualizar el soporte"
                End If

            End If
            ' Both conditions are evaluated, since And does not short-circuit. A Nothing support
            ' object only occurs together with the error message set above.
            If l_str_respuesta = "" And Not IsNothing(l_obj_soporteItem) Then
                ' cada item debe referenciar a la programacion que lo creo para saber si se debe borrar cuando se borre la programacion
                s_asignaSoporteAprogramaciones(l_obj_soporteItem, p_objV_programaciones)

            Else

                ' Exiting stops at the first failure and returns its message. Supports already
                ' saved for earlier rows are kept.
                Exit For
            End If
        Next
        Return l_str_respuesta
    End Function
    ''' <summary>
    ''' Stamps a support's id onto every scheduling in the list that has the same start period, the
    ''' same user and the same activity catalog as the support's item. The work order is not part of
    ''' the match. The catalog id comes from loading the support's item, because the support itself
    ''' only stores the item id. The schedulings are changed in place, so the caller's ArrayList
    ''' carries the new ids.
    ''' </summary>
    Private Shared Sub s_asignaSoporteAprogramaciones(ByVal p_obj_soporte As samm_datos.doc_soporteItemDocumento, ByVal p_objV_progs As ArrayList)
        Dim l_int_idCatalogo As Integer = New samm_datos.doc_itemDocumento(p_obj_soporte.a_int_id_itemDocumento, -1).a_int_id_catalogo
        For Each l_obj_programacion As samm_datos.ort_programacion In p_objV_progs
            If Format(l_obj_programacion.a_dat_desde_fh, "yyyyMM") = p_obj_soporte.a_str_periodo And _
                l_obj_programacion.a_int_id_usuario = p_obj_soporte.a_int_id_usuario And _
                l_obj_programacion.a_int_id_catalogo_actividad = l_int_idCatalogo Then
                l_obj_programacion.a_int_id_soporteItemDocumento = p_obj_soporte.a_int_id
            End If
        Next
    End Sub
    ''' <summary>
    ''' Linear scan that returns the zero-based position of the scheduling with the given id, or 0
    ''' when none matches.
    ''' </summary>
    Private Shared Function f_int_indiceEnArreglo(ByVal p_objV_progs As ArrayList, ByVal p_int_idProg As Integer) As Integer
        Dim l_int_i As Integer = -1
        For Each programa As samm_datos.ort_programacion In p_objV_progs
            l_int_i += 1
            If programa.a_int_id = p_int_idProg Then
                Return l_int_i
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Looks up the document item for a work order and activity catalog and returns the id of the
    ''' first match. When nothing matches, the function falls through and returns Integer's default
    ''' of 0.
    ''' </summary>
    Private Shared Function f_int_calculaItem(ByVal p_int_idOt As Integer, ByVal p_int_actividad As Integer) As Integer
        Dim l_dtt_itemEncontrado As DataTable = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idOt & " and id_catalogo=" & p_int_actividad, "", "id", "")
        If l_dtt_itemEncontrado.Rows.Count > 0 Then Return l_dtt_itemEncontrado.Rows(0).Item(0)

    End Function
    ''' <summary>
    ''' Builds a typed table with one row per scheduling, in the ArrayList's order, so that a
    ''' DataView can sort and filter them. f_str_agregaSoporteItem depends on that row order to map
    ''' view rows back to list positions. The "id_soporte" column is a snapshot taken at build time.
    ''' </summary>
    Private Shared Function f_dtt_tablaProgramaciones(ByVal p_objV_programaciones As ArrayList) As DataTable
        ' 2014-08-27
        ' CREO UNA TABLA CON LAS PROGRAMACIONES PARA DESPUES HACER UNA VISTA Y ORDENARLAS
        Dim l_dtt_programaciones As New DataTable
        l_dtt_programaciones.Columns.Add("id", GetType(Integer))
        l_dtt_programaciones.Columns.Add("id_usuario", GetType(Integer))
        l_dtt_programaciones.Columns.Add("id_reporte", GetType(Integer))
        l_dtt_programaciones.Columns.Add("id_actividad", GetType(Integer))
        l_dtt_programaciones.Columns.Add("id_ot", GetType(Integer))
        l_dtt_programaciones.Columns.Add("id_soporte", GetType(Integer))
        l_dtt_programaciones.Columns.Add("duracion", GetType(Double))
        l_dtt_programaciones.Columns.Add("fechaIni", GetType(Date))

        Dim l_row_New As DataRow

        For Each prog As samm_datos.ort_programacion In p_objV_programaciones
            l_row_New = l_dtt_programaciones.NewRow
            l_row_New.Item("id") = prog.a_int_id
            l_row_New.Item("id_usuario") = prog.a_int_id_usuario
            l_row_New.Item("id_reporte") = prog.a_int_id_reporteTecnico
            l_row_New.Item("id_actividad") = prog.a_int_id_catalogo_actividad
            l_row_New.Item("id_soporte") = prog.a_int_id_soporteItemDocumento
            l_row_New.Item("id_ot") = prog.a_int_id_documento_ot
            l_row_New.Item("duracion") = prog.a_dbl_duracion
            l_row_New.Item("fechaIni") = prog.a_dat_desde_fh
            l_dtt_programaciones.Rows.Add(l_row_New)
        Next
        Return l_dtt_programaciones
    End Function

    ''' <summary>
    ''' Adds each scheduling's executed hours to its work-order item, creating the item when the
    ''' order has none for that activity. It then rolls totals up to parent items and finally hands
    ''' off to the support step. Messages from every save are concatenated, so the support step runs
    ''' only when all of them were empty. A Nothing p_dblV_difDuraciones means full durations are
    ''' added; otherwise only the listed differences are added.
    ''' </summary>
    Private Shared Function f_str_agregaItemDocumentoActividad(ByVal p_objV_programaciones As ArrayList, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_dblV_difDuraciones As Dictionary(Of Integer, Double)) As String
        Dim l_str_respuesta As String = ""
        Dim l_bol_ot_repetidos As Boolean = False
        Dim l_row_itemDocumento As DataRow ' modificado para evitar pedir la lista de itemDocumento cada vez que se agrega una actividad
        Dim l_str_idDocumentos As String = ""
        Dim l_dtt_itemsDoc As DataTable = Nothing
        Dim l_dtv_itemsDoc As DataView
        Dim l_arr_idItems As New ArrayList
        ' This is the same distinct work-order id collection as in f_str_agregaSoporteItem, and it
        ' produces one IN query for all items.
        For Each l_obj_programacion As samm_datos.ort_programacion In p_objV_programaciones
            If l_str_idDocumentos = "" Then
                l_str_idDocumentos = l_str_idDocumentos & l_obj_programacion.a_int_id_documento_ot & ","
            Else
                For Each l_str_id As String In l_str_idDocumentos.Split(",")
                    If l_str_id <> "" AndAlso CInt(l_str_id) = l_obj_programacion.a_int_id_documento_ot Then
                        l_bol_ot_repetidos = True
                    End If
                Next
                If l_bol_ot_repetidos = True Then
                    l_bol_ot_repetidos = False
                Else
                    l_str_idDocumentos = l_str_idDocumentos & l_obj_programacion.a_int_id_documento_ot & ","
                End If
            End If
        Next
        If l_str_idDocumentos <> "" Then
            l_str_idDocumentos = l_str_idDocumentos.Remove(l_str_idDocumentos.LastIndexOf(","), 1)
            l_dtt_itemsDoc = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento in(" & l_str_idDocumentos & ")", "", "id,id_catalogo,id_documento", p_str_eid)
        End If
        For Each l_obj_programacion As samm_datos.ort_programacion In p_objV_programaciones
            ' procesar el consecutivo del documento de la ot
            Dim l_obj_itemDocumento As samm_datos.doc_itemDocumento = Nothing
            ' ajuste para no generar errores con los id de I.D. que no son únicos
            ' Se debe buscar por el I.D. del ITEM, el I.D. documento y el I.D. catálogo

            l_dtv_itemsDoc = New DataView(l_dtt_itemsDoc, "id_catalogo=" & l_obj_programacion.a_int_id_catalogo_actividad & " and id_documento='" & l_obj_programacion.a_int_id_documento_ot.ToString & "'", "", DataViewRowState.CurrentRows)
            ' A found id of 0 later means "create a new item". A duration of 0 is what gets added
            ' when a difference dictionary is given but has no entry for this scheduling.
            Dim l_dbl_duracion As Double = 0, l_int_idItemDocumentoEncontrado As Integer = 0

            ' se corrige que las programaciones pequeñas generan un i.d. item diferente 
            If l_dtv_itemsDoc.ToTable.Rows.Count > 0 Then
                    ' Only the first matching item is used when several share the same work order
                    ' and catalog.
                    l_int_idItemDocumentoEncontrado = l_dtv_itemsDoc.ToTable.Rows(0).Item("id")
                    If p_dblV_difDuraciones IsNot Nothing AndAlso p_dblV_difDuraciones.ContainsKey(l_obj_programacion.a_int_id) Then
                        l_dbl_duracion = p_dblV_difDuraciones.Item(l_obj_programacion.a_int_id)
                    End If
            Else
                If p_dblV_difDuraciones IsNot Nothing AndAlso p_dblV_difDuraciones.ContainsKey(l_obj_programacion.a_int_id) Then l_dbl_duracion = p_dblV_difDuraciones.Item(l_obj_programacion.a_int_id)
            End If

            ' The item is loaded with the found id, or with 0 for a new one. The executed quantity
            ' then builds on whatever that object already holds.
            l_obj_itemDocumento = New samm_datos.doc_itemDocumento(l_int_idItemDocumentoEncontrado, p_int_idUsuario)
            With l_obj_itemDocumento
                If p_dblV_difDuraciones Is Nothing Then
                    ' The sum is rounded to 6 decimals, so 3.3333333 plus 1.25 is stored as
                    ' 4.583333.
                    .a_dbl_cantidadEjecutado = Math.Round(.a_dbl_cantidadEjecutado + l_obj_programacion.a_dbl_duracion, 6)
                Else
                    .a_dbl_cantidadEjecutado = Math.Round(.a_dbl_cantidadEjecutado + l_dbl_duracion, 6)
                End If
                ' Negative differences can push the quantity below zero. It is floored at 0, as
                ' are the hour totals.
                If .a_dbl_cantidadEjecutado < 0 Then
                    .a_dbl_cantidadEjecutado = 0
                End If
                If .a_dbl_horasFestivas < 0 Then
                    .a_dbl_horasFestivas = 0
                End If
                If .a_dbl_horasNocturnas < 0 Then
                    .a_dbl_horasNocturnas = 0
                End If
                If .a_dbl_horasOrdinales < 0 Then
                    .a_dbl_horasOrdinales = 0
                End If
                ' si el ID del item documento viene en cero se trata de crear un nuevo item para la OT que viene en la programacion
                If l_int_idItemDocumentoEncontrado = 0 Then
                    .a_int_id_catalogo = l_obj_programacion.a_int_id_catalogo_actividad
                    ' A new item keeps any name it already has. Otherwise it takes the activity
                    ' catalog's name.
                    .a_str_itemDocumento = IIf(.a_str_itemDocumento <> "", .a_str_itemDocumento, New samm_datos.cat_catalogo_actividad(l_obj_programacion.a_int_id_catalogo_actividad, -1).a_str_catalogo_actividad)
                    .a_int_id_documento = l_obj_programacion.a_int_id_documento_ot
                End If
                l_str_respuesta &= Documento.f_str_guardarItemDocumento(l_obj_itemDocumento, False, l_obj_programacion, p_str_uid, p_str_eid, p_int_idUsuario)
                ' A newly created item is added to the cached table, so a later scheduling with
                ' the same work order and activity finds it and adds to it instead of creating
                ' another.
                If l_int_idItemDocumentoEncontrado = 0 Then
                    l_row_itemDocumento = l_dtt_itemsDoc.NewRow
                    l_row_itemDocumento.Item("id") = l_obj_itemDocumento.a_int_id
                    l_row_itemDocumento.Item("id_catalogo") = l_obj_itemDocumento.a_int_id_catalogo
                    l_row_itemDocumento.Item("id_documento") = l_obj_itemDocumento.a_int_id_documento
                    l_dtt_itemsDoc.Rows.Add(l_row_itemDocumento)
                End If
                ' Each item is collected once, so each parent chain is updated once per item
                ' rather than once per scheduling.
                If Not l_arr_idItems.Contains(l_obj_itemDocumento.a_int_id) Then
                    l_arr_idItems.Add(l_obj_itemDocumento.a_int_id)
                End If

            End With
        Next
        ' Only the first id in the list is processed with l_bol_inicio True, so it replaces the
        ' parent's totals while later ones add to them. The flag is cleared after the first id
        ' whether or not that item had a parent.
        Dim l_bol_inicio As Boolean = True
        For Each l_int_idItemDocumento As Integer In l_arr_idItems
            Dim l_obj_itemDoc As New samm_datos.doc_itemDocumento(l_int_idItemDocumento, p_int_idUsuario)
            If l_obj_itemDoc.a_int_id_itemDocumento_superior > 0 Then
                l_str_respuesta &= f_str_actualizarCategorias(l_bol_inicio, New samm_datos.doc_itemDocumento(l_int_idItemDocumento, p_int_idUsuario), l_obj_itemDoc.a_int_id_itemDocumento_superior, p_int_idUsuario, p_str_uid, p_str_eid)
            End If
            l_bol_inicio = False
        Next
        ' Supports are created only when every item save returned an empty message and the
        ' "usarSoporteItem" parameter of "documentos" is "1". Their result then replaces the empty
        ' response.
        If l_str_respuesta = "" And Aplicacion.f_str_parametroGeneral("usarSoporteItem", "documentos", p_str_eid) = "1" Then
            l_str_respuesta = f_str_agregaSoporteItem(p_objV_programaciones, p_dblV_difDuraciones, p_int_idUsuario, p_str_eid, p_str_uid)
        End If
        Return l_str_respuesta
    End Function

    ''' <summary>
    ''' Copies or adds a child item's executed quantity and cost into its parent, saves the parent,
    ''' and repeats for the parent's own parent until an item has no parent id above 0. A child with
    ''' a catalog under a parent without one replaces the parent's totals when p_bol_inico is True
    ''' and adds to them otherwise. A child without a catalog always replaces the parent's totals. A
    ''' parent that has a catalog is saved with its totals unchanged. For example, an activity item
    ''' with quantity 4 under category B under category C sets B to 4 on the first call, and then C
    ''' takes B's totals.
    ''' </summary>
    Public Shared Function f_str_actualizarCategorias(ByVal p_bol_inico As Boolean, ByVal p_obj_itemDocumento As samm_datos.doc_itemDocumento, ByVal p_int_idItemSuperior As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String) As String
        Dim l_str_respuesta As String = ""
        Dim l_obj_itemDocumento As New samm_datos.doc_itemDocumento(p_int_idItemSuperior, p_int_idUsuario)
        With l_obj_itemDocumento
            If p_obj_itemDocumento.a_int_id_catalogo > 0 And l_obj_itemDocumento.a_int_id_catalogo = 0 Then
                If p_bol_inico Then
                    .a_dbl_cantidadEjecutado = p_obj_itemDocumento.a_dbl_cantidadEjecutado
                    .a_dbl_costoEjecutado = p_obj_itemDocumento.a_dbl_costoEjecutado
                Else
                    .a_dbl_cantidadEjecutado += p_obj_itemDocumento.a_dbl_cantidadEjecutado
                    .a_dbl_costoEjecutado += p_obj_itemDocumento.a_dbl_costoEjecutado
                End If
            ElseIf p_obj_itemDocumento.a_int_id_catalogo = 0 And l_obj_itemDocumento.a_int_id_catalogo = 0 Then
                .a_dbl_cantidadEjecutado = p_obj_itemDocumento.a_dbl_cantidadEjecutado
                .a_dbl_costoEjecutado = p_obj_itemDocumento.a_dbl_costoEjecutado
            End If
        End With
        ' The parent is saved twice, first with the flag True and then with it False. Messages
        ' from both saves and from the recursion are concatenated.
        l_str_respuesta &= Documento.f_str_guardarItemDocumento(l_obj_itemDocumento, True, p_str_uid, p_str_eid, p_int_idUsuario, True, 0, "")
        l_str_respuesta &= Documento.f_str_guardarItemDocumento(l_obj_itemDocumento, False, p_str_uid, p_str_eid, p_int_idUsuario, True, 0, "")
        If l_obj_itemDocumento.a_int_id_itemDocumento_superior > 0 Then
            ' Higher levels are always reached with False. Because the parent has no catalog
            ' there, they fall into the copy branch.
            l_str_respuesta &= f_str_actualizarCategorias(False, l_obj_itemDocumento, l_obj_itemDocumento.a_int_id_itemDocumento_superior, p_int_idUsuario, p_str_uid, p_str_eid)
        End If
        Return l_str_respuesta
    End Function


    ''' <summary>
    ''' Chains the rows of a grid table in time: row 0 starts at p_dat_fechaInicio, and each later
    ''' row starts where the previous one ended. Each row's "cantidad" is recomputed as the hours
    ''' from its start to its "hasta_h" clock time. The table passed in is modified directly and
    ''' returned, and it must have at least one row plus "hasta_h" and "cantidad" columns. Adding
    ''' "desde_fh" fails if the column already exists.
    ''' </summary>
    Private Shared Function f_dtt_reorganizarFechas(ByVal p_dtt_GrillaATabla As DataTable, ByVal p_dat_fechaInicio As Date) As DataTable
        Dim l_dtt_RTabla As DataTable = p_dtt_GrillaATabla
        l_dtt_RTabla.Columns.Add("desde_fh", GetType(Date))
        Dim l_int_Contador As Integer = 0
        l_dtt_RTabla.Rows(0).Item("desde_fh") = p_dat_fechaInicio
        ' When the end hour is earlier than the start hour, the end is placed on the next day. For
        ' example, a start at 22:00 with hasta_h 06:30 ends at 06:30 the following day, giving 8.5
        ' hours.
        If CDate(l_dtt_RTabla.Rows(0).Item("hasta_h")).Hour < CDate(l_dtt_RTabla.Rows(0).Item("desde_fh")).Hour Then
            Dim l_dat_fecha As Date
            l_dat_fecha = CDate(l_dtt_RTabla.Rows(0).Item("desde_fh")).Date
            ' The end time is the start's date at midnight plus the end's hour and minutes as
            ' fractional hours, so 06:30 adds 6.5 hours.
            l_dat_fecha = l_dat_fecha.AddHours(CDate(l_dtt_RTabla.Rows(0).Item("hasta_h")).Hour + CDate(l_dtt_RTabla.Rows(0).Item("hasta_h")).Minute / 60)

            l_dat_fecha = l_dat_fecha.AddDays(1)
            l_dtt_RTabla.Rows(0).Item("cantidad") = f_dbl_calcularDuracion(l_dat_fecha, CDate(l_dtt_RTabla.Rows(0).Item("desde_fh")))
        Else
            Dim l_dat_fecha As Date
            l_dat_fecha = CDate(l_dtt_RTabla.Rows(0).Item("desde_fh")).Date
            l_dat_fecha = l_dat_fecha.AddHours(CDate(l_dtt_RTabla.Rows(0).Item("hasta_h")).Hour + CDate(l_dtt_RTabla.Rows(0).Item("hasta_h")).Minute / 60)
            l_dtt_RTabla.Rows(0).Item("cantidad") = f_dbl_calcularDuracion(l_dat_fecha, CDate(l_dtt_RTabla.Rows(0).Item("desde_fh")))
        End If
        For l_int_Contador = 1 To l_dtt_RTabla.Rows.Count - 1
            Dim l_dat_fecha_desde As New Date
            l_dat_fecha_desde = CDate(l_dtt_RTabla.Rows(l_int_Contador - 1).Item("desde_fh"))
            ' The next start is the previous start plus the previous row's hours. A row starting
            ' at 14:00 with cantidad 2.5 makes the next row start at 16:30.
            l_dat_fecha_desde = l_dat_fecha_desde.AddHours(CDbl(l_dtt_RTabla.Rows(l_int_Contador - 1).Item("cantidad")))
            l_dtt_RTabla.Rows(l_int_Contador).Item("desde_fh") = l_dat_fecha_desde
            ' Only hours are compared, so an end in the same clock hour as the start stays on the
            ' same day.
            If CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("desde_fh")).Hour > CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("hasta_h")).Hour Then
                Dim l_dat_fecha As Date
                l_dat_fecha = CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("desde_fh")).Date
                l_dat_fecha = l_dat_fecha.AddHours(CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("hasta_h")).Hour + CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("hasta_h")).Minute / 60)
                l_dat_fecha = l_dat_fecha.AddDays(1)
                l_dtt_RTabla.Rows(l_int_Contador).Item("cantidad") = f_dbl_calcularDuracion(l_dat_fecha, CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("desde_fh")))
            Else
                Dim l_dat_fecha As Date
                l_dat_fecha = CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("desde_fh")).Date
                l_dat_fecha = l_dat_fecha.AddHours(CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("hasta_h")).Hour + CDate(l_dtt_RTabla.Rows(l_int_Contador).Item("hasta_h")).Minute / 60)
                l_dtt_RTabla.Rows(l_int_Contador).Item("cantidad") = f_dbl_calcularDuracion(l_dat_fecha, l_dat_fecha_desde)
            End If
        Next
        Return l_dtt_RTabla
    End Function
    ''' <summary>
    ''' Counts whole minutes between the two dates with DateDiff and converts them to hours. For
    ''' example, 510 minutes gives 8.5, and the result is negative when hasta is before desde.
    ''' </summary>
    Private Shared Function f_dbl_calcularDuracion(ByVal hasta As Date, ByVal desde As Date) As Double
        Dim l_dbl_duracion As Double = DateDiff(DateInterval.Minute, desde, hasta)
        Return CInt(l_dbl_duracion) / 60
    End Function

End Class
