' Manages a hierarchy of taxonomy levels, read through samm_datos.tax_nivelTax, and the taxonomy
' values assigned to objects, stored through samm_datos.tax_objetoTax. Values travel as strings of
' "level,value" pairs joined by "|", usually led by "0,0". Level chains are built recursively,
' either downward from the root by f_dtt_niveles or upward from the equipment level by
' f_dtt_nivelesDesdeEquipo, and chain order decides how values are serialised, saved and
' suggested. A level's filter may hold [nK] placeholders, which are replaced by the value chosen
' at level K before the level's table is queried. Saving deactivates the object's existing
' assignments before inserting one row per level present, while suggestion derives a whole path
' from an equipment id and then checks it against every level's filter.
Imports System.Text.RegularExpressions
Imports capadatos
Public Class Taxonomia
    ''' <summary>
    ''' Returns the level chain from the root downward as rows of id and nivelTax. The columns are
    ''' added without a type, so they hold strings, and callers convert the ids wherever they are
    ''' used as Integer keys.
    ''' </summary>
    Public Function f_dtt_nivelesTaxonomia(ByVal p_str_eid As String) As DataTable
        Try
            Dim l_dtt_nivelesTaxonomia As New DataTable
            l_dtt_nivelesTaxonomia.Columns.Add("id")
            l_dtt_nivelesTaxonomia.Columns.Add("nivelTax")
            ' Parent 0 selects the level whose id_nivelTax is 0, which is the root.
            l_dtt_nivelesTaxonomia = f_dtt_niveles(l_dtt_nivelesTaxonomia, 0, p_str_eid)
            Return l_dtt_nivelesTaxonomia
        Catch ex As Exception
            Throw New Exception("f_dtt_nivelesTaxonomia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recursive step that finds the level whose parent is p_int_idNivelPadre, appends it and
    ''' recurses with its id, so the table ends up ordered from root to leaf. When several levels
    ''' share a parent, only the first returned row is followed, and recursion stops at the first
    ''' parent that has no child.
    ''' </summary>
    Public Function f_dtt_niveles(ByVal p_dtt_nivelesTaxonomia As DataTable, ByVal p_int_idNivelPadre As Integer, ByVal p_str_eid As String) As DataTable
        Try
            Dim l_dtt_restultado As DataTable = samm_datos.tax_nivelTax.f_dtttax_nivelTaxes("id_nivelTax=" & p_int_idNivelPadre, , "id,nivelTax", p_str_eid)
            Dim l_drw_nuevaFila As DataRow
            If l_dtt_restultado.Rows.Count > 0 Then
                l_drw_nuevaFila = p_dtt_nivelesTaxonomia.NewRow
                l_drw_nuevaFila("id") = l_dtt_restultado.Rows(0).Item("id")
                l_drw_nuevaFila("nivelTax") = l_dtt_restultado.Rows(0).Item("nivelTax")
                p_dtt_nivelesTaxonomia.Rows.Add(l_drw_nuevaFila)
                ' Example: a root with id 1 (parent 0) and a child with id 2 (parent 1) give calls
                ' with 0, 1 and 2, which add rows 1 and 2; the call with 2 finds nothing and
                ' returns.
                p_dtt_nivelesTaxonomia = f_dtt_niveles(p_dtt_nivelesTaxonomia, l_dtt_restultado.Rows(0).Item("id"), p_str_eid)
            End If
            Return p_dtt_nivelesTaxonomia

        Catch ex As Exception
            Throw New Exception("f_dtt_niveles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the selectable items of the level that follows the last level in
    ''' p_str_valorAnteriorTaxonomia, with columns id, nombre and nivelTaxonomia. An empty input
    ''' asks for the root level's items, and the DataTable comes back empty when no following level
    ''' exists.
    ''' </summary>
    Public Function f_dtt_retornarDatosNivel(ByVal p_str_valorAnteriorTaxonomia As String, ByVal p_str_eid As String) As DataTable
        Try


            Dim l_arr_valoresTaxonomia As Array = p_str_valorAnteriorTaxonomia.Split("|")
            Dim l_dtt_datos As New DataTable
            Dim l_dtt_filtroAnterior As New DataTable
            Dim l_int_ultimoNivelAnterior As Integer = 0
            Dim l_dic_taxonomia As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
            ' Example: "0,0|1,5|2,7" gives last level 2 and the dictionary {0:"5"... no,
            ' {0:"0",1:"5",2:"7"}. Values pass through CInt, so " 07" becomes "7", and a
            ' non-numeric value or a repeated level throws.
            If p_str_valorAnteriorTaxonomia.Trim <> "" Then
                l_arr_valoresTaxonomia = p_str_valorAnteriorTaxonomia.Split("|")
                l_int_ultimoNivelAnterior = l_arr_valoresTaxonomia(l_arr_valoresTaxonomia.Length - 1).ToString.Split(",")(0)
                For Each l_stg_itemTaxonomia As String In l_arr_valoresTaxonomia
                    l_dic_taxonomia.Add(l_stg_itemTaxonomia.Split(",")(0), CInt(l_stg_itemTaxonomia.Split(",")(1)).ToString)
                Next
            Else
                l_int_ultimoNivelAnterior = 0
                ' With no previous selection only level 0 is known, so a root filter can refer to
                ' [n0], which resolves to "0".
                l_dic_taxonomia.Add("0", "0")
            End If
            ' The next level is the one whose id_nivelTax equals the last chosen level.
            l_dtt_filtroAnterior = samm_datos.tax_nivelTax.f_dtttax_nivelTaxes("id_nivelTax=" & l_int_ultimoNivelAnterior, , "id,tabla,filtro,columnaPrincipal", p_str_eid)
            If l_dtt_filtroAnterior.Rows.Count > 0 Then
                Dim l_str_filtroNivel As String = l_dtt_filtroAnterior.Rows(0).Item("filtro")
                If l_str_filtroNivel.Trim <> "" Then
                    Dim l_str_item As String
                    ' Each [nK] in the filter is replaced by the value chosen at level K; for
                    ' example, "id_marca=[n1]" with level 1 = "5" becomes "id_marca=5". A
                    ' placeholder for a level missing from the input aborts the call, and the
                    ' message carries this level's id.
                    Dim l_rgx_filtro As New Regex("\[n[0-9]+\]")
                    Dim l_mch_coincidencias As MatchCollection = l_rgx_filtro.Matches(l_str_filtroNivel)
                    For Each l_mch_coincendia As Match In l_mch_coincidencias
                        l_str_item = CInt(l_mch_coincendia.Value.Replace("[", "").Replace("n", "").Replace("]", ""))
                        If l_dic_taxonomia.ContainsKey(l_str_item) Then
                            l_str_filtroNivel = Replace(l_str_filtroNivel, l_mch_coincendia.Value, l_dic_taxonomia(l_str_item))
                        Else
                            Throw New Exception("Filtro mal formado en el nivel de Taxonomia con id= " & l_dtt_filtroAnterior.Rows(0).Item("id"))
                        End If
                    Next
                End If
                ' The level's columnaPrincipal is aliased as nombre, and the level's own id is
                ' returned as a constant column so the caller knows which level each item belongs
                ' to.
                l_dtt_datos = samm_datos.tax_nivelTax.f_dtt_datosNivel(l_dtt_filtroAnterior.Rows(0).Item("tabla"), l_str_filtroNivel, , "id," & l_dtt_filtroAnterior.Rows(0).Item("columnaPrincipal") & " as nombre," & l_dtt_filtroAnterior.Rows(0).Item("id") & " as nivelTaxonomia", p_str_eid)
            End If
            Return l_dtt_datos
        Catch ex As Exception
            Throw New Exception("f_dtt_retornarDatosNivel : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds a display label from each "level,id" pair by reading the level's principal column for
    ''' that id in its table, then joining the names with "_". Level 0 is skipped, and so is any
    ''' pair whose row is not found.
    ''' </summary>
    Public Function f_str_retornarEtiquetaNivel(ByVal p_str_valorTaxonomia As String, ByVal p_int_idUsuarioModifico As Integer, ByVal p_str_eid As String) As String
        Try
            Dim l_arr_valoresTaxonomia As Array = p_str_valorTaxonomia.Split("|")
            Dim l_str_nombreTaxonomia As String = ""
            Dim l_dtt_nivelTax As New DataTable
            Dim l_int_idNivelTax As Integer = 0
            Dim l_int_idIndividuoTax As Integer = 0
            For Each l_str_valorTaxonomia As Object In l_arr_valoresTaxonomia
                l_int_idNivelTax = l_str_valorTaxonomia.ToString.Split(",")(0)
                l_int_idIndividuoTax = l_str_valorTaxonomia.ToString.Split(",")(1)

                If l_int_idNivelTax > 0 Then
                    Dim l_obj_nivelTax As New samm_datos.tax_nivelTax(l_int_idNivelTax, p_int_idUsuarioModifico)
                    l_dtt_nivelTax = samm_datos.tax_nivelTax.f_dtt_datosNivel(l_obj_nivelTax.a_str_tabla, "id=" & l_int_idIndividuoTax, , "id," & l_obj_nivelTax.a_str_columnaPrincipal & " as nombre", p_str_eid)
                    If l_dtt_nivelTax.Rows.Count > 0 Then
                        l_str_nombreTaxonomia = l_str_nombreTaxonomia & "_" & l_dtt_nivelTax.Rows(0).Item("nombre")
                    End If
                End If

            Next
            ' Drops the leading "_", so the names Marca and Modelo give "Marca_Modelo". If no name
            ' was found the string is empty, Substring(1) throws, and the error surfaces as the
            ' wrapped exception.
            Return l_str_nombreTaxonomia.Substring(1)
        Catch ex As Exception
            Throw New Exception("f_str_retornarEtiquetaNivel : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Saves a taxonomy string for an object identified by table name and id. Errors come back as
    ''' text prefixed with the method name instead of being thrown.
    ''' </summary>
    Public Function f_str_guardarTaxonomia(ByVal p_str_valorTaxonomia As String, ByVal p_str_tabla As String, ByVal p_int_idObjeto As Integer, ByVal p_int_idUsuarioModifico As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String) As String
        Dim l_str_insert As String = ""
        Dim l_str_taxonomiaActual As String = ""
        Dim l_dtt_taxonomiaActual As New DataTable
        Dim l_arr_valoresTaxonomia As Array = p_str_valorTaxonomia.Split("|")
        Dim l_dic_taxonomia As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
        Dim l_int_orden As Integer = 0
        Try
            ' The stored taxonomy is rebuilt in the same "0,0|level,value" form. An incoming
            ' string that is identical apart from outer spaces skips all writes, but one listing
            ' the same pairs in a different order counts as changed.
            l_str_taxonomiaActual = f_str_devolverTaxonomia(p_str_tabla, p_int_idObjeto, p_str_eid)
            For Each l_stg_itemTaxonomia As String In l_arr_valoresTaxonomia
                ' A repeated level id in the input throws here and falls to the Catch.
                l_dic_taxonomia.Add(l_stg_itemTaxonomia.Split(",")(0), l_stg_itemTaxonomia.Split(",")(1))
            Next

            If l_str_taxonomiaActual.Trim <> p_str_valorTaxonomia.Trim Then
                ' Existing assignments are deactivated before any insert, and a non-empty return
                ' from that step aborts the save.
                l_str_insert = f_str_borrarTaxonomiaActual(p_str_tabla, p_int_idObjeto, p_int_idUsuarioModifico, p_str_eid)
                If l_str_insert <> "" Then Throw New Exception(l_str_insert)
                Dim l_obj_objetoTax As samm_datos.tax_objetoTax
                ' Levels are visited in chain order, so orden numbers the saved levels 1, 2 and so
                ' on from the root downward, counting only levels present in the input. For
                ' example, an input with levels 1 and 3 saves them with orden 1 and 2.
                For Each l_drw_nivel As DataRow In f_dtt_nivelesTaxonomia(p_str_eid).Rows
                    If l_dic_taxonomia.ContainsKey(l_drw_nivel("id")) Then
                        l_int_orden += 1
                        l_obj_objetoTax = New samm_datos.tax_objetoTax(p_int_idUsuarioModifico)
                        l_obj_objetoTax.a_str_tabla = p_str_tabla
                        l_obj_objetoTax.a_int_idTablaTax = p_int_idObjeto
                        l_obj_objetoTax.a_int_idObjTax = l_dic_taxonomia(l_drw_nivel("id"))
                        l_obj_objetoTax.a_int_id_nivelTax = l_drw_nivel("id")
                        l_obj_objetoTax.a_int_orden = l_int_orden
                        ' l_str_insert keeps only the result of the latest insert, and that result
                        ' becomes the return value.
                        l_str_insert = l_obj_objetoTax.f_strInsertar(p_str_uid, p_str_eid)
                    End If

                Next
            End If
        Catch ex As Exception
            ' On any failure every assignment of the object is deactivated again, so a partly
            ' inserted taxonomy does not stay active; the result of this cleanup call is not
            ' checked.
            f_str_borrarTaxonomiaActual(p_str_tabla, p_int_idObjeto, p_int_idUsuarioModifico, p_str_eid)
            l_str_insert = "f_str_guardarTaxonomia : " & ex.Message
        End Try
        Return l_str_insert
    End Function
    ''' <summary>
    ''' Returns the object's active assignments as "0,0|level,idObjTax|..." in chain order, or just
    ''' "0,0" when it has none. This is the form f_str_guardarTaxonomia compares against.
    ''' </summary>
    Public Function f_str_devolverTaxonomia(ByVal p_str_tabla As String, ByVal p_int_idObjeto As Integer, ByVal p_str_eid As String) As String
        Try
            Dim l_str_taxonomiaActual As String = "0,0"
            ' Quotes in the table name are doubled before the name is embedded in the filter.
            Dim l_dtt_taxonomiaActual As DataTable = samm_datos.tax_objetoTax.f_dtttax_objetoTaxes("active=1 and tabla='" & Replace(p_str_tabla, "'", "''") & "' and idTablaTax=" & p_int_idObjeto, , "id,idObjTax,id_nivelTax", p_str_eid)
            Dim l_dtv_taxonomia As DataView = New DataView(l_dtt_taxonomiaActual)
            If l_dtt_taxonomiaActual.Rows.Count > 0 Then
                For Each drw_nivel As DataRow In f_dtt_nivelesTaxonomia(p_str_eid).Rows
                    ' Only the first active row for each level is used, and assignments for levels
                    ' outside the chain are ignored.
                    l_dtv_taxonomia.RowFilter = "id_nivelTax=" & drw_nivel("id")
                    If l_dtv_taxonomia.ToTable.Rows.Count > 0 Then
                        l_str_taxonomiaActual = l_str_taxonomiaActual & "|" & l_dtv_taxonomia.ToTable.Rows(0).Item("id_nivelTax") & "," & l_dtv_taxonomia.ToTable.Rows(0).Item("idObjTax")
                    End If
                Next
            End If
            Return l_str_taxonomiaActual
        Catch ex As Exception
            Throw New Exception("f_str_devolverTaxonomia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deactivates every assignment row of the object, whether active or not, and concatenates the
    ''' messages returned by each f_strActivar call. An exception is turned into a prefixed message
    ''' instead of propagating.
    ''' </summary>
    Public Function f_str_borrarTaxonomiaActual(ByVal p_str_tabla As String, ByVal p_int_idObjeto As Integer, ByVal p_int_idUsuarioModifico As Integer, ByVal p_str_eid As String) As String
        Dim l_str_error As String = ""
        Dim l_dtt_taxonomia As New DataTable
        Dim l_obj_objetoTax As samm_datos.tax_objetoTax
        Try
            l_dtt_taxonomia = samm_datos.tax_objetoTax.f_dtttax_objetoTaxes("tabla='" & Replace(p_str_tabla, "'", "''") & "' and idTablaTax=" & p_int_idObjeto, , "id,idObjTax,id_nivelTax", p_str_eid)
            For Each l_drw_nivel As DataRow In l_dtt_taxonomia.Rows
                l_obj_objetoTax = New samm_datos.tax_objetoTax(l_drw_nivel("id"), p_int_idUsuarioModifico)
                l_obj_objetoTax.a_bol_active = False
                l_str_error &= l_obj_objetoTax.f_strActivar()
            Next
        Catch ex As Exception
            l_str_error = "f_str_borrarTaxonomiaActual : " & ex.Message
        End Try
        Return l_str_error
    End Function

    ''' <summary>
    ''' Derives a full taxonomy path from an equipment id. It starts at the equipment level and
    ''' reads, from each level's row, the foreign-key columns named in that level's filter to fill
    ''' in the parent levels. Returns "" when no equipment level exists, when any level stays
    ''' unfilled, or when the derived path fails validation.
    ''' </summary>
    Public Function f_str_retornarTaxonomiaSugerida(ByVal p_int_idEquipo As Integer, ByVal p_int_idUsuarioModifico As Integer, ByVal p_str_eid As String) As String
        Dim l_str_taxonomiaSugerida As String = ""
        Dim l_dtt_datosNivel As New DataTable
        Dim l_dtt_paramsDesdeEquipo As New DataTable
        Dim l_dic_taxonomiaSugerida As New Dictionary(Of String, String)
        ' Queried before the Try, so a failure here is not wrapped with the method name.
        Dim l_dtt_nivelTax As DataTable = samm_datos.tax_nivelTax.f_dtttax_nivelTaxes("esEquipo=1", , "id,id_nivelTax,nivelTax", p_str_eid)
        Dim l_obj_paramTax As samm_datos.tax_nivelTax
        Dim l_str_campos As String = ""
        Dim l_dic_valoresCampos As New Dictionary(Of String, String)
        Dim l_str_idValorDependencia As String = ""
        Try
            l_dtt_paramsDesdeEquipo = f_dtt_nivelesTaxonomiaDesdeEquipo(p_str_eid)
            ' Keys are level ids held as strings, and every value starts empty; "0" is preset to
            ' "0" to match the leading "0,0" pair.
            l_dic_taxonomiaSugerida.Add("0", "0")
            For Each l_drw_nivelTaxDesdeEquipo As DataRow In l_dtt_paramsDesdeEquipo.Rows
                l_dic_taxonomiaSugerida.Add(l_drw_nivelTaxDesdeEquipo("id"), "")
            Next

            If l_dtt_nivelTax.Rows.Count > 0 Then
                If l_dic_taxonomiaSugerida.ContainsKey(l_dtt_nivelTax.Rows(0).Item("id")) Then
                    l_dic_taxonomiaSugerida(l_dtt_nivelTax.Rows(0).Item("id")) = p_int_idEquipo.ToString
                    ' Walks from the equipment level (the last row) up to the root, so each
                    ' level's value is known before its filter is used to find its parent's value.
                    For l_int_Ctnivel As Integer = l_dtt_paramsDesdeEquipo.Rows.Count - 1 To 0 Step -1
                        l_obj_paramTax = New samm_datos.tax_nivelTax(l_dtt_paramsDesdeEquipo.Rows(l_int_Ctnivel)("id"), p_int_idUsuarioModifico)
                        ' Matches filter terms such as "id_modelo=[n2]" or "[id_modelo] = [n2]":
                        ' the part before "=" is a column, and the [nK] after it names the level
                        ' to fill.
                        Dim l_rgx_filtroCampos As New Regex("\[*(id_)(([a-zA-Z])+\.?_?)+\]*( )*=( )*(\[n[0-9]+\])")
                        If l_obj_paramTax.a_str_filtro.Trim <> "" And l_dic_taxonomiaSugerida.ContainsKey(l_obj_paramTax.a_int_id) And l_dic_taxonomiaSugerida(l_obj_paramTax.a_int_id).Trim <> "" Then
                            Dim l_mch_coincidenciasCampos As MatchCollection = l_rgx_filtroCampos.Matches(l_obj_paramTax.a_str_filtro)
                            l_str_campos = ""
                            l_dic_valoresCampos = New Dictionary(Of String, String)
                            For Each l_mch_campo As Match In l_mch_coincidenciasCampos
                                ' The raw left part, brackets and spaces included, goes into the
                                ' column list, and l_dic_valoresCampos maps it to " [nK]". The
                                ' same column appearing twice in one filter makes Add throw.
                                l_str_campos = l_str_campos & "," & l_mch_campo.Value.Split("=")(0)
                                l_dic_valoresCampos.Add(l_mch_campo.Value.Split("=")(0), l_mch_campo.Value.Split("=")(1))
                            Next
                            If l_str_campos.Trim <> "" Then
                                l_str_campos = l_str_campos.Substring(1)
                                ' Reads the referenced columns from this level's row, using the
                                ' value already derived for this level as the row id.
                                l_dtt_datosNivel = samm_datos.tax_nivelTax.f_dtt_datosNivel(l_obj_paramTax.a_str_tabla, "id=" & l_dic_taxonomiaSugerida(l_obj_paramTax.a_int_id), , "id," & l_str_campos, p_str_eid)
                            Else
                                l_dtt_datosNivel = New DataTable
                            End If

                            If l_dtt_datosNivel.Rows.Count > 0 Then
                                For Each l_str_campo As KeyValuePair(Of String, String) In l_dic_valoresCampos
                                    l_str_idValorDependencia = l_str_campo.Value.Replace("[", "").Replace("n", "").Replace("]", "").Trim
                                    ' Only empty slots are filled, so a value set earlier,
                                    ' including the equipment id, is never overwritten. Example:
                                    ' equipment level 3 = "40" with filter "id_modelo=[n2]"; row
                                    ' 40 has id_modelo 12, so level 2 becomes "12", and level 2's
                                    ' filter then fills its own parent the same way.
                                    If l_dic_taxonomiaSugerida.ContainsKey(l_str_idValorDependencia) AndAlso l_dic_taxonomiaSugerida(l_str_idValorDependencia) = "" Then
                                        l_dic_taxonomiaSugerida(l_str_idValorDependencia) = l_dtt_datosNivel.Rows(0).Item(l_str_campo.Key.Replace("[", "").Replace("]", "").Trim)
                                    End If
                                Next

                            End If
                        End If
                    Next
                End If
                ' A level left empty means the chain could not be followed up to the root, and the
                ' method returns "".
                If f_bool_validarTaxonomiaSugerida(l_dic_taxonomiaSugerida) Then
                    For Each l_str_item As KeyValuePair(Of String, String) In l_dic_taxonomiaSugerida
                        ' Joins every entry as "key,value" separated by "|", for example
                        ' "0,0|1,5|2,12|3,40"; the Substring below removes the leading "|".
                        l_str_taxonomiaSugerida += "|" & l_str_item.Key & "," & l_str_item.Value
                    Next
                    If l_str_taxonomiaSugerida.Trim <> "" Then
                        l_str_taxonomiaSugerida = l_str_taxonomiaSugerida.Substring(1)
                    End If
                    ' The derived path is discarded unless each level's row exists and satisfies
                    ' that level's filter.
                    If f_bool_validarTaxonomiaSugeridaDesdeEquipo(l_dic_taxonomiaSugerida, l_str_taxonomiaSugerida, p_int_idUsuarioModifico, p_str_eid) = False Then
                        l_str_taxonomiaSugerida = ""
                    End If

                End If
            End If


        Catch ex As Exception
            Throw New Exception("f_str_retornarTaxonomiaSugerida : " & ex.Message)
        End Try
        Return l_str_taxonomiaSugerida
    End Function
    ''' <summary>
    ''' Returns the chain from the root down to the first level flagged esEquipo, with id and
    ''' nivelTax columns. When no level is flagged, the table has neither columns nor rows.
    ''' </summary>
    Public Function f_dtt_nivelesTaxonomiaDesdeEquipo(ByVal p_str_eid As String) As DataTable
        Try
            Dim l_dtt_paramsTaxonomia As DataTable = samm_datos.tax_nivelTax.f_dtttax_nivelTaxes("esEquipo=1", , "id,id_nivelTax,nivelTax", p_str_eid)
            Dim l_dtt_taxonomiasDesdeEquipo As New DataTable
            If l_dtt_paramsTaxonomia.Rows.Count > 0 Then
                l_dtt_taxonomiasDesdeEquipo.Columns.Add("id")
                l_dtt_taxonomiasDesdeEquipo.Columns.Add("nivelTax")
                l_dtt_taxonomiasDesdeEquipo = f_dtt_nivelesDesdeEquipo(l_dtt_taxonomiasDesdeEquipo, l_dtt_paramsTaxonomia.Rows(0).Item("id"), p_str_eid)
            End If
            Return l_dtt_taxonomiasDesdeEquipo

        Catch ex As Exception
            Throw New Exception("f_dtt_nivelesTaxonomia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Walks upward by looking up the level by id, inserting it at the top and recursing with its
    ''' parent id_nivelTax, so the finished table lists the root first and the starting level last.
    ''' Recursion stops when no level has the requested id, for example parent 0.
    ''' </summary>
    Public Function f_dtt_nivelesDesdeEquipo(ByVal p_dtt_nivelesTaxonomia As DataTable, ByVal p_int_idNivelPadre As Integer, ByVal p_str_eid As String) As DataTable
        Try
            Dim l_dtt_restultado As DataTable = samm_datos.tax_nivelTax.f_dtttax_nivelTaxes("id=" & p_int_idNivelPadre, , "id,nivelTax,id_nivelTax", p_str_eid)
            Dim l_drw_nuevaFila As DataRow
            If l_dtt_restultado.Rows.Count > 0 Then
                l_drw_nuevaFila = p_dtt_nivelesTaxonomia.NewRow
                l_drw_nuevaFila("id") = l_dtt_restultado.Rows(0).Item("id")
                l_drw_nuevaFila("nivelTax") = l_dtt_restultado.Rows(0).Item("nivelTax")
                p_dtt_nivelesTaxonomia.Rows.InsertAt(l_drw_nuevaFila, 0)
                p_dtt_nivelesTaxonomia = f_dtt_nivelesDesdeEquipo(p_dtt_nivelesTaxonomia, l_dtt_restultado.Rows(0).Item("id_nivelTax"), p_str_eid)
            End If
            Return p_dtt_nivelesTaxonomia
        Catch ex As Exception
            Throw New Exception("f_dtt_niveles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' True only when the dictionary has entries and none of their values is an empty string.
    ''' </summary>
    Public Function f_bool_validarTaxonomiaSugerida(ByVal p_dic_taxonomiaSugerida As Dictionary(Of String, String)) As Boolean
        If p_dic_taxonomiaSugerida.Count > 0 Then
            For Each l_dtp_nivelesTaxonomia As KeyValuePair(Of String, String) In p_dic_taxonomiaSugerida
                If l_dtp_nivelesTaxonomia.Value = "" Then
                    Return False
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Checks the suggested path against the data. For each level in the equipment chain it
    ''' resolves the level's filter with the suggested values, adds "id=" with the level's own
    ''' suggested value, and requires at least one matching row. Returns False at the first level
    ''' with no match.
    ''' </summary>
    Public Function f_bool_validarTaxonomiaSugeridaDesdeEquipo(ByVal p_dic_taxonomiaSugerida As Dictionary(Of String, String), ByVal p_str_valorTaxonomia As String, ByVal p_int_idUsuarioModifico As Integer, ByVal p_str_eid As String) As Boolean
        Dim l_dtt_nivelesTaxonomiaDesdeEquipo As New DataTable
        Dim l_dtt_datosNivel As DataTable
        Dim l_obj_nivelTax As samm_datos.tax_nivelTax
        Dim l_rgx_filtro As Regex
        Dim l_str_filtro As String
        Dim l_mch_coincidencias As MatchCollection
        Dim l_str_item As String = 0
        l_dtt_datosNivel = New DataTable
        l_dtt_nivelesTaxonomiaDesdeEquipo = f_dtt_nivelesTaxonomiaDesdeEquipo(p_str_eid)
        For Each l_dtr_nivelTaxonomia As DataRow In l_dtt_nivelesTaxonomiaDesdeEquipo.Rows
            l_obj_nivelTax = New samm_datos.tax_nivelTax(l_dtr_nivelTaxonomia("id"), p_int_idUsuarioModifico)
            l_str_filtro = l_obj_nivelTax.a_str_filtro
            l_rgx_filtro = New Regex("\[n[0-9]+\]")
            l_mch_coincidencias = l_rgx_filtro.Matches(l_str_filtro)
            For Each l_mch_coincidencia As Match In l_mch_coincidencias
                ' Placeholders for levels missing from the dictionary are left as they are in the
                ' filter. Values pass through CInt, so a non-numeric value throws.
                l_str_item = l_mch_coincidencia.Value.Replace("[", "").Replace("n", "").Replace("]", "").Trim
                If p_dic_taxonomiaSugerida.ContainsKey(l_str_item) Then
                    l_str_filtro = Replace(l_str_filtro, l_mch_coincidencia.Value, CInt(p_dic_taxonomiaSugerida(l_str_item)).ToString)
                End If
            Next
            If p_dic_taxonomiaSugerida.ContainsKey(l_dtr_nivelTaxonomia("id")) Then
                If l_str_filtro.Trim <> "" Then
                    ' Example: filter "id_marca=[n1]" with level 1 = "5" and this level = "12"
                    ' becomes "id_marca=5 and id=12".
                    l_str_filtro += " and id=" & CInt(p_dic_taxonomiaSugerida(l_dtr_nivelTaxonomia("id"))).ToString
                Else
                    l_str_filtro = "id=" & CInt(p_dic_taxonomiaSugerida(l_dtr_nivelTaxonomia("id"))).ToString
                End If
            End If
            l_dtt_datosNivel = samm_datos.tax_nivelTax.f_dtt_datosNivel(l_obj_nivelTax.a_str_tabla, l_str_filtro, , "id", p_str_eid)
            If l_dtt_datosNivel.Rows.Count = 0 Then
                Return False
            End If
        Next
        Return True
    End Function
End Class
