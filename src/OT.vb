' Decides whether a work order (OT) may be closed, creates the preliquidation documents for
' whoever pays for it, and performs the close. It also offers helper queries on the same OT:
' support equipment, transfers, pending items, duration and hidden fields. f_str_permitirCierreOT
' runs up to eleven numbered checks, picked by the cierreOT setting and the message mode. Each
' check returns a short code, the codes are joined with "|", and an empty result means the close
' may go ahead. f_str_informacionCierreOT runs a fixed subset of those checks only to inform the
' user. f_str_cerrarOT can first build preliquidations through f_str_generarPreliquidaciones,
' which chooses the payers with f_bol_quienPagaCliDisFab and builds each document with
' f_doc_crearPreliquidacion; it moves the OT to "CER" only if that step returned no warning.
Imports capadatos
Imports capadatos.samm_datos

''' <summary>
''' Declares no fields, so no state is kept between calls. Every member except
''' f_int_creaOTatencionSOL is Shared and works only from its arguments and the data-layer queries
''' it makes.
''' </summary>
Public Class OT


#Region "VALIDACIONES CIERRE OT"

    ''' <summary>
    ''' Valida que todos los elementos exitan antes del cierre de OT
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo OT</param>
    ''' <param name="p_str_eidNOUSAR">eid de entidad al qual se filtran los datos</param>
    ''' <returns>Retorna un string con el mesaje de alerta, sino retorna "" es una validacion exitosa</returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_permitirCierreOT(ByVal p_obj_OT As samm_datos.doc_documento_ot, ByVal p_str_eidNOUSAR As String,
                                                  p_str_eidFlujo As String, p_str_eid As String, p_bol_tipoMensaje As Boolean) As String

        Dim l_str_validacionSubtipoPreliquidacion As String
        Dim l_str_validacionSumaPreliquidacion As String
        Dim l_str_validacionItemsOt As String
        Dim l_str_validacionVariablesOT As String
        Dim l_str_validacionReportesTecnico As String
        Dim l_str_validacionEquiposDevueltos As String
        Dim l_str_validacionDocumentosHijos As String
        Dim l_str_validacionHorometro As String
        Dim l_str_validacionProgramacion As String
        ' Holds the enabled check numbers as text, taken from the comma-separated cierreOT
        ' setting.
        Dim l_lst_codValidacion As List(Of String)
        Dim l_str_validacionEvaluaciones As String
        Dim validacionIndividual As String

        ' Spaces are removed before splitting, so a setting of "1, 3,7" gives the entries "1", "3"
        ' and "7". An empty setting gives a single empty entry that matches no number, so True
        ' mode runs no checks and False mode runs all of them.
        l_lst_codValidacion = Aplicacion.f_str_parametroGeneral(enu_config.cierreOT.ToString, "ots", p_obj_OT.f_str_getEid()).Replace(" ", "").Split(",").ToList()
        Dim l_bol_validar As Boolean 'Determina que tipo de validaciones se activas para cerrar una OT
        ' 1-Preliquidación
        ' 2-Suma centros de costo
        ' 3-Variables Bloquean OT
        ' 4-Equipos devueltos 
        ' 5-Documentos Hijos
        ' 6-Reportes Tecnico para OT
        ' 7-Items OT
        ' 8-Horometro ultimo trabajo
        ' 9-Equipos asignados
        ' 10-Programaciones pendientes de la OT (sin terminar)
        ' 11-Evaluaciones Pendientes

        validacionIndividual = ""

        l_str_validacionProgramacion = f_str_validarProgramacionesPendientes(p_obj_OT)

        ' And binds tighter than Or, so a check runs when its number is an entry of the
        ' comma-separated cierreOT setting and p_bol_tipoMensaje is True, or when it is not and
        ' p_bol_tipoMensaje is False. The same setting therefore splits the checks into two
        ' complementary groups, one for each mode.
        l_bol_validar = l_lst_codValidacion.IndexOf(1) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(1) <= -1 And p_bol_tipoMensaje = False

        ' Check 1 fails when a payer share exists but the flow has no item-replication setup for
        ' that payer's preliquidation subtype.
        If l_bol_validar Then
            l_str_validacionSubtipoPreliquidacion = f_str_validacionFlujoDocumento(p_obj_OT, p_str_eid, p_str_eidFlujo)
            ' The accumulator is still empty at this point, so this check assigns its code
            ' directly. Every later block puts its code in front of what is already there.
            validacionIndividual = IIf(l_str_validacionSubtipoPreliquidacion <> "", l_str_validacionSubtipoPreliquidacion & "|", "")
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(2) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(2) <= -1 And p_bol_tipoMensaje = False

        If l_bol_validar Then
            ' f_bol_ValidarSuma only answers True or False, so a failure is turned into the fixed
            ' code "ErrorQuienpaga".
            l_str_validacionSumaPreliquidacion = IIf(f_bol_ValidarSuma(p_obj_OT, p_str_eid, p_str_eidFlujo), "", "ErrorQuienpaga")
            validacionIndividual = IIf(l_str_validacionSumaPreliquidacion <> "", l_str_validacionSumaPreliquidacion & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(3) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(3) <= -1 And p_bol_tipoMensaje = False

        If l_bol_validar Then
            ' The logged-in company eid is passed as the catalog eid. True limits the check to
            ' numeric variables whose catalog entry is flagged to block the close.
            l_str_validacionVariablesOT = f_str_validarVariablesBloqueanOT(p_obj_OT, p_str_eid, True)
            validacionIndividual = IIf(l_str_validacionVariablesOT <> "", l_str_validacionVariablesOT & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(4) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(4) <= -1 And p_bol_tipoMensaje = False

        If l_bol_validar Then
            ' Check 4 compares equipment that left for repair with equipment traced back on
            ' repair-entry documents.
            l_str_validacionEquiposDevueltos = f_str_validarEquiposDevueltos(p_obj_OT)
            validacionIndividual = IIf(l_str_validacionEquiposDevueltos <> "", l_str_validacionEquiposDevueltos & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(5) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(5) <= -1 And p_bol_tipoMensaje = False

        If l_bol_validar Then
            ' Check 5 fails while any child document of the OT is still in a state that does not
            ' count as finished.
            l_str_validacionDocumentosHijos = f_str_validarDocumentosHijos(p_obj_OT)
            validacionIndividual = IIf(l_str_validacionDocumentosHijos <> "", l_str_validacionDocumentosHijos & "|", "") & validacionIndividual
        End If


        l_bol_validar = l_lst_codValidacion.IndexOf(6) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(6) <= -1 And p_bol_tipoMensaje = False

        If l_bol_validar Then
            l_str_validacionReportesTecnico = f_str_validaReportesTecnicoParaOT(p_obj_OT)
            validacionIndividual = IIf(l_str_validacionReportesTecnico <> "", l_str_validacionReportesTecnico & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(7) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(7) <= -1 And p_bol_tipoMensaje = False
        If l_bol_validar Then
            ' f_dtt_itemsOTValidos returns the offending items (planned but never executed), so
            ' any returned row fails the check.
            l_str_validacionItemsOt = IIf(f_dtt_itemsOTValidos(p_obj_OT).Rows.Count > 0, "itemsNoValidos", "")
            validacionIndividual = IIf(l_str_validacionItemsOt <> "", l_str_validacionItemsOt & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(8) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(8) <= -1 And p_bol_tipoMensaje = False
        If l_bol_validar Then
            ' Check 8 applies only when the equipment's catalog handles an hour meter. Otherwise
            ' it always passes.
            l_str_validacionHorometro = f_str_horometroRegistrado(p_obj_OT)
            validacionIndividual = IIf(l_str_validacionHorometro <> "", l_str_validacionHorometro & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(9) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(9) <= -1 And p_bol_tipoMensaje = False
        If l_bol_validar Then
            ' Check 9 only tests that an equipment id above zero is set on the OT.
            l_str_validacionEvaluaciones = IIf(p_obj_OT.a_int_id_equipo > 0, "", "faltaequipo")
            validacionIndividual = IIf(l_str_validacionEvaluaciones <> "", l_str_validacionEvaluaciones & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(10) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(10) <= -1 And p_bol_tipoMensaje = False
        If l_bol_validar Then
            ' Check 10 looks for maintenance schedules of this OT that ORT programming reports as
            ' still in the future.
            l_str_validacionProgramacion = f_str_validarProgramacionesPendientes(p_obj_OT)
            validacionIndividual = IIf(l_str_validacionProgramacion <> "", l_str_validacionProgramacion & "|", "") & validacionIndividual
        End If

        l_bol_validar = l_lst_codValidacion.IndexOf(11) > -1 And p_bol_tipoMensaje Or l_lst_codValidacion.IndexOf(11) <= -1 And p_bol_tipoMensaje = False
        If l_bol_validar Then
            ' Check 11 fails when the OT has no active service evaluation.
            l_str_validacionProgramacion = f_str_validarEvaluacionesPendientes(p_obj_OT.a_int_id)
            validacionIndividual = IIf(l_str_validacionProgramacion <> "", l_str_validacionProgramacion & "|", "") & validacionIndividual
        End If

        ' Because later codes are put in front, the result lists failures from highest check
        ' number to lowest and ends with "|". For example, if checks 1 and 4 fail the result is
        ' "equiposNoDevueltos|errorFlujoDocumento|". An empty string means the OT may close.
        Return validacionIndividual

    End Function


    ''' <summary>
    ''' Valida que los equipos devueltos para bodega hayan llegado.
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo ot</param>
    ''' <returns>String con cuando los equipos no han llegado</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_validarEquiposDevueltos(p_obj_OT As doc_documento_ot) As String
        Dim l_dtt_trazaPrestamoBodega As DataTable
        Dim l_dtt_soporteSalida As DataTable
        Dim l_dtt_trazaEquiposDevueltos As DataTable
        Dim l_dtt_salida As DataTable
        Dim validacionIndividual As String

        validacionIndividual = ""

        ' Repair-exit documents (salidaParaReparacion) that hang from this OT. Their traced
        ' equipment is what must come back.
        l_dtt_soporteSalida = doc_documento_salida.f_dttdoc_documento_salidas("doc_documento_salida_id_documento=" & p_obj_OT.a_int_id & " and " &
                                       "doc_documento_salida_id_subtipodocumento=" & enu_subTipoDocumento.salidaParaReparacion, "", "id", p_obj_OT.f_str_getEid())
        ' Repair-entry documents (entradaReparado) of the same OT. Their traced equipment is what
        ' has already returned.
        l_dtt_trazaPrestamoBodega = doc_documento_entrada.f_dttdoc_documento_entradas("doc_documento_entrada_id_documento=" & p_obj_OT.a_int_id & " and " &
                                       "doc_documento_entrada_id_subtipodocumento=" & enu_subTipoDocumento.entradaReparado, "", "id,doc_documento_entrada_id_documento", p_obj_OT.f_str_getEid())
        ' Both accumulators start as Nothing, so a Nothing table after the loops means no
        ' documents of that kind were found.
        l_dtt_trazaEquiposDevueltos = Nothing
        l_dtt_salida = Nothing


        ' The OT's own equipment is excluded from both traces, so only support or loaned units are
        ' compared.
        For Each LFilaPrestamoBodega As DataRow In l_dtt_trazaPrestamoBodega.Rows
            l_dtt_trazaEquiposDevueltos = f_dtt_unirTablas(l_dtt_trazaEquiposDevueltos, equ_trazabilidad.f_dttequ_trazabilidades("id_documento=" & LFilaPrestamoBodega("id") & "and " &
                                        "id_equipo <>" & p_obj_OT.a_int_id_equipo, "", "id,esSoporte,id_equipo", p_obj_OT.f_str_getEid()))
        Next



        For Each LFilaSoporteSalida As DataRow In l_dtt_soporteSalida.Rows
            l_dtt_salida = f_dtt_unirTablas(l_dtt_salida, equ_trazabilidad.f_dttequ_trazabilidades("id_documento=" & LFilaSoporteSalida("id") & "and " &
                                        "id_equipo <>" & p_obj_OT.a_int_id_equipo, "", "id,esSoporte,id_equipo", p_obj_OT.f_str_getEid()))
        Next

        ' With no exit traces there is nothing to return, and the check passes with an empty
        ' string.
        If Not l_dtt_salida Is Nothing Then
            If Not l_dtt_trazaEquiposDevueltos Is Nothing Then
                ' Each exit unit is searched for among the returned units by id_equipo. The inner
                ' loop stops at the first match and leaves the code empty; after a full pass with
                ' no match it leaves "equiposNoDevueltos", which also ends the outer loop.
                For Each LFilaSoporteEntrada As DataRow In l_dtt_salida.Rows
                    For Each LFilaEntrada As DataRow In l_dtt_trazaEquiposDevueltos.Rows
                        If LFilaSoporteEntrada("id_equipo") = LFilaEntrada("id_equipo") Then
                            validacionIndividual = ""
                            Exit For
                        Else
                            validacionIndividual = "equiposNoDevueltos"
                        End If
                    Next

                    If validacionIndividual <> "" Then
                        Exit For
                    End If
                Next
            Else
                ' Exits exist but no entry document was traced at all, so every exit unit counts
                ' as not returned.
                validacionIndividual = "equiposNoDevueltos"
            End If
        End If
        Return validacionIndividual
    End Function

    ''' <summary>
    ''' Agrega las filas de la tabla nueva a la tabla acumulada
    ''' </summary>
    Private Shared Function f_dtt_unirTablas(p_dtt_acumulada As DataTable, p_dtt_nueva As DataTable) As DataTable
        ' On the first call there is no accumulated table yet, so the new query result itself
        ' becomes the accumulator. If both are Nothing, the result is Nothing.
        If p_dtt_acumulada Is Nothing Then
            Return p_dtt_nueva
        End If
        ' DataTable.Merge adds the new rows into the accumulated table, matching rows by primary
        ' key when the schema has one. The accumulated table is changed in place.
        p_dtt_acumulada.Merge(p_dtt_nueva)
        Return p_dtt_acumulada
    End Function

    ''' <summary>
    ''' Valida que no existan stickets abiertos para cerrar una OT
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo ot</param>
    ''' <returns>String con cuando los documentos hijos estan abiertos</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_validarDocumentosHijos(p_obj_OT As doc_documento_ot) As String
        Dim l_dtt_sticket As DataTable
        Dim validacionIndividual As String

        ' Loads every document whose parent is this OT, with its state code and type, so that
        ' quotes and other child types can be judged by different rules.
        l_dtt_sticket = doc_documento.f_dttdoc_documentos(
            "id_documento=" & p_obj_OT.a_int_id, "",
            "id,id_estadoTipoDocumento,doc_estadoTipoDocumento_estadoTipoDocumento_codigo as codigo," &
            "doc_subtipodocumento_id_tipodocumento as id_tipodocumento", p_obj_OT.f_str_getEid()
        )

        validacionIndividual = ""

        ' The ids are collected into a comma list only so the string is non-empty. The list itself
        ' is thrown away at the end.
        For Each LFila As DataRow In l_dtt_sticket.Rows
            ' A quote counts as finished when approved, cancelled, lost or closed (APR, CAN, PER,
            ' CER). Any other child type only counts as finished when closed or cancelled. For
            ' example, a quote in APR passes, but a non-quote in APR blocks the close.
            If LFila("id_tipodocumento") = enu_tipoDocumento.cotizacion Then
                If Not (LFila("codigo") = "APR" Or LFila("codigo") = "CAN" Or LFila("codigo") = "PER" Or LFila("codigo") = "CER") Then
                    validacionIndividual = validacionIndividual & "," & LFila("id")
                End If
            Else
                If Not (LFila("codigo").ToString = "CER" Or LFila("codigo") = "CAN") Then
                    validacionIndividual = validacionIndividual & "," & LFila("id")
                End If
            End If
        Next

        ' Any open child turns the result into the single code "documentosHijosAbiertos". The
        ' individual ids are not reported.
        If validacionIndividual <> "" Then
            validacionIndividual = "documentosHijosAbiertos"
        End If

        Return validacionIndividual
    End Function


    ''' <summary>
    ''' Valida que las variables registradas en la OT esten dentro de los rangos configurados para el catalogo del equipo.
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo ot</param>
    ''' <param name="p_str_eidEmpresaActualCatalogoEquipo">eid de la empresa a la que pertenece el catalogo del equipo</param>
    ''' <param name="p_bol_bloqueaOT">Indica si se consultan las variables que bloquean el cierre de la OT</param>
    ''' <returns>String con valor cuando alguna variable esta fuera de rango</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_validarVariablesBloqueanOT(ByRef p_obj_OT As samm_datos.doc_documento_ot, p_str_eidEmpresaActualCatalogoEquipo As String, p_bol_bloqueaOT As Boolean) As String
        Dim l_equ_equipo As equ_equipo
        Dim l_dtt_resultados As DataTable
        Dim l_dtt_variable As DataTable
        Dim l_dtt_filtrado As DataTable
        Dim l_str_validacionVariablesOT As String

        l_str_validacionVariablesOT = ""

        ' The equipment is loaded only to get its catalog id, which decides which catalog
        ' attribute limits apply.
        l_equ_equipo = New equ_equipo(p_obj_OT.a_int_id_equipo, -1)

        'Consulta ultimos valores de los atributos del equipo, registrados o componentes
        l_dtt_resultados = Equipo.f_dtt_variables(l_equ_equipo.a_int_id, p_str_eidEmpresaActualCatalogoEquipo, p_obj_OT.a_int_id, 0)

        'Traer minimos y maximos de atributos del equipo
        l_dtt_variable = cat_catalogo_equipo_atributo.f_dttcat_catalogo_equipo_atributos("bloquearCierreOT=" & IIf(p_bol_bloqueaOT, "1", "0") & " and [id_catalogo.equipo]=" & l_equ_equipo.a_int_id_catalogo_equipo & "  and " &
                                                                    "cat_atributo_esVariable=1" & " and " &
                                                                    "cat_atributo_id_tipoAtributo=" & enu_tipoAtributo.numero & " and " &
                                                                    "active=1",
                                                                    "", "valorMinimo,valorMaximo,id_atributo", p_str_eidEmpresaActualCatalogoEquipo)


        'Llica valores minimos y maximos de los atributos en el ultimo resultado
        For Each LFilaVariable As DataRow In l_dtt_variable.Rows
            ' When several result rows share an attribute id, the last one read wins. An attribute
            ' without a result row keeps its catalog limits.
            For Each LFilaRes As DataRow In l_dtt_resultados.Rows
                If LFilaVariable("id_atributo") = LFilaRes("id_atributo") Then
                    LFilaVariable("valorMinimo") = LFilaRes("valorMinimo")
                    LFilaVariable("valorMaximo") = LFilaRes("valorMaximo")
                End If
            Next
        Next


        'Consultar el registro de la variable aplicada en la oT
        l_dtt_filtrado = equ_equipoAtributo.f_dttequ_equipoAtributos(
            "[id_documento.ot]=" & p_obj_OT.a_int_id & " and " &
            "cat_atributo_esVariable=1" & " and " &
            "cat_atributo_id_tipoAtributo=" & enu_tipoAtributo.numero & " and " &
            "active=1" & " and " &
            "(id_atributo in (" &
            "select id_atributo from [cat_catalogo.equipo_atributo] where active=1 and bloquearCierreOT=" & IIf(p_bol_bloqueaOT, "1", "0") & " and " &
                                                                "[id_catalogo.equipo]=" & l_equ_equipo.a_int_id_catalogo_equipo & "))",
                    "id_atributo", "id_atributo,equipoAtributo,fecha_ff,[equ_equipo_id_catalogo.equipo],[equ_equipo_id_equipo],[id_documento.ot]", l_equ_equipo.f_str_getEid()
            )

        'selecciona la última variable registrada para la OT porque para la OT puede haber registrado varios valores de la variable y solo se toma en cuenta la última
        l_dtt_filtrado = f_dtt_filtrarXFecha(l_dtt_filtrado)


        'Validar que los valores de la variable en la OT esta dento del rango minimo y maximo configuradps en la tabla equ_equipo_atributo
        For Each Lfila As DataRow In l_dtt_variable.Rows
            ' Stops at the first out-of-range reading. For example, with limits 10 and 50, a
            ' latest reading of 55 gives "variableFueraRango", and so does a reading of 5. Both
            ' limits are inclusive. An attribute with no reading on the OT is not checked.
            If l_str_validacionVariablesOT = "" Then
                For Each LFilaRes As DataRow In l_dtt_filtrado.Rows
                    If l_str_validacionVariablesOT = "" Then
                        If Lfila("id_atributo") = LFilaRes("id_atributo") Then
                            If CDbl(Lfila("valorMinimo")) <= CDbl(LFilaRes("equipoAtributo")) Then
                                If CDbl(Lfila("valorMaximo")) >= CDbl(LFilaRes("equipoAtributo")) Then

                                Else
                                    l_str_validacionVariablesOT = "variableFueraRango"
                                    Exit For
                                End If
                            Else
                                l_str_validacionVariablesOT = "variableFueraRango"
                                Exit For
                            End If
                        End If
                    End If
                Next
            Else
                Exit For
            End If
        Next

        Return l_str_validacionVariablesOT
    End Function

    ''' <summary>
    ''' Deja por cada atributo solo el registro con la fecha mas reciente
    ''' </summary>
    ''' <param name="p_dtt_original">DataTable con los registros de los atributos</param>
    ''' <returns>DataTable con un registro por atributo</returns>
    ''' <remarks></remarks>
    Private Shared Function f_dtt_filtrarXFecha(p_dtt_original As DataTable) As DataTable
        ' An unfiltered DataView's ToTable gives a copy of the rows to iterate. Clone copies only
        ' the schema, so the result starts empty with the same columns.
        Dim l_dtv_datos As DataView = New DataView(p_dtt_original)
        Dim l_int_cont As Integer = 0
        Dim l_drw_guardar As DataRow
        Dim l_dtt_dataTableDatos As DataTable = p_dtt_original.Clone

        For Each l_drw_row As DataRow In l_dtv_datos.ToTable.Rows
            ' The first row seen for an attribute is copied in as is. Later rows for the same
            ' attribute replace every column only when their fecha_ff is strictly later. For
            ' example, with readings dated t1, t3 and t2 (t1 < t2 < t3), the t3 row is kept. On
            ' equal dates the earlier row stays.
            If l_dtt_dataTableDatos.Select("id_atributo =" & l_drw_row("id_atributo")).Length <= 0 Then
                l_drw_guardar = l_dtt_dataTableDatos.Rows.Add()
                l_drw_guardar.ItemArray = l_drw_row.ItemArray
            Else
                Dim l_drw_resultadosAlmacenados As DataRow = l_dtt_dataTableDatos.Select("id_atributo =" & l_drw_row("id_atributo"))(0)
                If l_drw_row("fecha_ff") > l_drw_resultadosAlmacenados("fecha_ff") Then
                    For Each LFilaActual As DataColumn In l_dtt_dataTableDatos.Columns()
                        l_drw_resultadosAlmacenados(LFilaActual.ColumnName) = l_drw_row(LFilaActual.ColumnName)
                    Next
                End If
            End If
        Next
        Return l_dtt_dataTableDatos
    End Function

    ''' <summary>
    ''' Valida que el flujo del documento tenga configurada la replicación de items para cada preliquidación
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo OT</param>
    ''' <param name="p_str_eid">eid de la empresa logeada</param>
    ''' <param name="p_str_eidFlujo">eid del flujo de la ot</param>
    ''' <returns>string con valor correspondiente a la validación</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_validacionFlujoDocumento(ByRef p_obj_OT As doc_documento_ot, p_str_eid As String, p_str_eidFlujo As String) As String
        Dim l_str_validacion As String
        Dim l_bol_cliente As Boolean
        Dim l_bol_dist As Boolean
        Dim l_bol_fab As Boolean
        Dim l_str_subtipoPreliquidacion As String

        l_str_validacion = ""

        ' Each payer type only matters if it has a share. The three calls are independent, so any
        ' combination of payers can be present.
        l_bol_cliente = f_bol_quienPagaCliDisFab(p_obj_OT, enu_tipoPreliquidacion.cliente, p_str_eid)
        l_bol_dist = f_bol_quienPagaCliDisFab(p_obj_OT, enu_tipoPreliquidacion.distribuidor, p_str_eid)
        l_bol_fab = f_bol_quienPagaCliDisFab(p_obj_OT, enu_tipoPreliquidacion.fabricante, p_str_eid)

        ' The payer's preliquidation subtype comes from the flow's "ots" parameters. It is then
        ' checked against the OT's subtype and state in the document flow.
        If l_bol_cliente Then
            l_str_subtipoPreliquidacion = Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionCliente", "ots", p_str_eidFlujo)
            ' Each payer without replication setup appends "errorFlujoDocumento" with no
            ' separator. Two failures give the code twice in one piece, and callers only test
            ' whether the result is non-empty.
            l_str_validacion = l_str_validacion & IIf(Documento.f_int_validaReplicarItemsEnFlujoDocumento(p_obj_OT.a_int_id_subtipoDocumento, p_obj_OT.a_int_id_estadoTipoDocumento, l_str_subtipoPreliquidacion, p_str_eidFlujo) <> enu_replicarItems.sinConfiguracion, "", "errorFlujoDocumento")
        End If
        If l_bol_dist Then
            l_str_subtipoPreliquidacion = Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionDistribuidor", "ots", p_str_eidFlujo)
            l_str_validacion = l_str_validacion & IIf(Documento.f_int_validaReplicarItemsEnFlujoDocumento(p_obj_OT.a_int_id_subtipoDocumento, p_obj_OT.a_int_id_estadoTipoDocumento, l_str_subtipoPreliquidacion, p_str_eidFlujo) <> enu_replicarItems.sinConfiguracion, "", "errorFlujoDocumento")
        End If
        If l_bol_fab Then
            l_str_subtipoPreliquidacion = Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionFabricante", "ots", p_str_eidFlujo)
            l_str_validacion = l_str_validacion & IIf(Documento.f_int_validaReplicarItemsEnFlujoDocumento(p_obj_OT.a_int_id_subtipoDocumento, p_obj_OT.a_int_id_estadoTipoDocumento, l_str_subtipoPreliquidacion, p_str_eidFlujo) <> enu_replicarItems.sinConfiguracion, "", "errorFlujoDocumento")
        End If
        Return l_str_validacion
    End Function

    ''' <summary>
    ''' Brinda la informacion de validacione de una OT
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo de clase ot</param>
    ''' <param name="p_str_eidEmpresaActualCatalogoEquipo">eid de la empresa a la que pertenece el equipo</param>
    ''' <param name="p_str_eidFlujo">eid del flujo actual del documento</param>
    ''' <returns>string de informacion sobre la ot</returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_informacionCierreOT(ByVal p_obj_OT As samm_datos.doc_documento_ot, p_str_eidEmpresaActualCatalogoEquipo As String, p_str_eidFlujo As String) As String

        Dim l_str_validacionReportesTecnico As String
        Dim l_str_validacionHorometro As String
        Dim l_str_validacionItemsOt As String
        Dim l_str_validacionVariablesOT As String
        Dim l_str_validacionEvaluaciones As String

        ' Runs a fixed set of checks whatever the cierreOT setting says. Variables are checked
        ' with False, so this reports the non-blocking variables rather than the close-blocking
        ' ones.
        l_str_validacionReportesTecnico = f_str_validaReportesTecnicoParaOT(p_obj_OT)
        l_str_validacionVariablesOT = f_str_validarVariablesBloqueanOT(p_obj_OT, p_str_eidEmpresaActualCatalogoEquipo, False)
        l_str_validacionItemsOt = IIf(f_dtt_itemsOTValidos(p_obj_OT).Rows.Count > 0, "itemsNoValidos", "")
        l_str_validacionHorometro = f_str_horometroRegistrado(p_obj_OT)
        l_str_validacionEvaluaciones = f_str_validarEvaluacionesPendientes(p_obj_OT.a_int_id)

        ' Codes come out in a fixed order: report, hour meter, variables, evaluations, items,
        ' missing equipment. Each code ends with "|", and an empty string means nothing to report.
        Return IIf(l_str_validacionReportesTecnico <> "", l_str_validacionReportesTecnico & "|", "") & IIf(l_str_validacionHorometro <> "", l_str_validacionHorometro & "|", "") &
               IIf(l_str_validacionVariablesOT <> "", l_str_validacionVariablesOT & "|", "") & IIf(l_str_validacionEvaluaciones <> "", l_str_validacionEvaluaciones & "|", "") &
               IIf(l_str_validacionItemsOt <> "", l_str_validacionItemsOt & "|", "") & IIf(p_obj_OT.a_int_id_equipo > 0, "", "faltaequipo|")
    End Function


    ''' <summary>
    ''' Valida que el horometro se haya registrado cuando el equipo es de ese tipo
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo ot</param>
    ''' <returns>string de validación diciendo si horometro fue registrado</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_horometroRegistrado(ByRef p_obj_OT As samm_datos.doc_documento_ot) As String
        Dim l_equ_equipo As equ_equipo
        Dim validacionIndividual As String
        validacionIndividual = ""

        ' The equipment is loaded to get its catalog, and the catalog decides whether an hour
        ' meter is required.
        l_equ_equipo = New equ_equipo(p_obj_OT.a_int_id_equipo, -1)

        If Equipo.f_bol_manejaHorometro(l_equ_equipo.a_int_id_catalogo_equipo) Then
            ' Any trace row for this OT and equipment counts as a registered reading, whatever its
            ' value.
            If f_obj_trazaHorometro(p_obj_OT) Is Nothing Then
                validacionIndividual = "horometroNoRegistrado"
            End If
        End If

        Return validacionIndividual
    End Function


    ''' <summary>
    ''' Obtiene el ultimo horometro registrado para la ot
    ''' </summary>
    ''' <param name="p_obj_ot">objeto tipo ot para el horometro</param>
    ''' <returns>objeto tipo trazabilidad horometro</returns>
    ''' <remarks></remarks>
    Public Shared Function f_obj_trazaHorometro(p_obj_ot As doc_documento_ot) As equ_trazabilidad
        Dim l_dtt_traza As DataTable
        ' Sorting by horometro descending puts the highest reading first, so the trace built from
        ' row 0 is the one with the largest meter value.
        l_dtt_traza = equ_trazabilidad.f_dttequ_trazabilidades("id_documento=" & p_obj_ot.a_int_id & " and id_equipo=" & p_obj_ot.a_int_id_equipo, "horometro desc", "id", p_obj_ot.f_str_getEid())
        If l_dtt_traza.Rows.Count > 0 Then
            Return New equ_trazabilidad(CInt(l_dtt_traza.Rows(0)("id")), -1)
        Else
            Return Nothing
        End If


    End Function


    ''' <summary>
    ''' Obtener los items de con cantidades sin culminar para la OT
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo ot</param>
    ''' <returns>Un datatable con los datos de los items a validar</returns>
    ''' <remarks></remarks>
    Public Shared Function f_dtt_itemsOTValidos(ByRef p_obj_OT As samm_datos.doc_documento_ot) As DataTable
        ' Only items with a planned quantity and no execution at all are returned. A partly
        ' executed item, such as 1 of 3, is not. An empty table means every planned item has some
        ' execution.
        Return doc_itemDocumento.f_dttdoc_itemDocumentos(
            "cantidadEjecutado=0 and cantidadPlaneado >0 and id_documento=" & p_obj_OT.a_int_id, "", "itemdocumento,id,cantidadPlaneado,cantidadEjecutado", p_obj_OT.f_str_getEid()
        )
    End Function


    ''' <summary>
    ''' Valida la existencia de los reportes tecnicos 'Firmados' cuando se va a cerrar la OT
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo ot</param>
    ''' <returns>String con valor correspondiente a la validación</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_validaReportesTecnicoParaOT(ByRef p_obj_OT As samm_datos.doc_documento_ot) As String
        Dim l_dtt_RT As DataTable

        ' Technical reports are tied to the OT through its programming rows of the reporte type.
        ' One such report is enough to pass.
        l_dtt_RT = ort_reporteTecnico.f_dttort_reporteTecnicos(
            "id in (select id_reporteTecnico from view_ort_programacion where [id_documento.ot]=" & p_obj_OT.a_int_id & " and " &
            "id_tipoProgramacion=" & enu_ort_tipoProgramacion.reporte & ")",
            "", "id", p_obj_OT.f_str_getEid()
        )
        Return IIf(l_dtt_RT.Rows.Count > 0, "", "faltaReporte")
    End Function

    ''' <summary>
    ''' Valida si hay programaciones pendientes aun cuando se va a cerrar la OT
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto de tipo ot</param>
    ''' <returns>String con valor correspondiente a la validación</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_validarProgramacionesPendientes(ByRef p_obj_OT As samm_datos.doc_documento_ot) As String
        Dim l_dtt_programaciones As DataTable

        ' Only maintenance-type schedules of this OT are asked for, and any future one makes the
        ' check fail.
        l_dtt_programaciones = ort_programacion.f_dtt_consultarProgramacionesFuturas(
            "id_tipoProgramacion  =" & enu_ort_tipoProgramacion.mantenimiento & " AND [id_documento.ot]=" & p_obj_OT.a_int_id, "id", p_obj_OT.f_str_getEid()
        )


        Return IIf(l_dtt_programaciones.Rows.Count = 0, "", "programacionesPendientes")
    End Function


    ''' <summary>
    ''' valida que la suma de los centros de costo sumen el 100% o los items 100%
    ''' </summary>
    ''' <param name="m_obj_OT">Objeto de sticket con las propiedades cargadas</param>
    ''' <returns>Retorna un boleano conf falso si la suma no da 100%; si da verdadero las sumas estan bien</returns>
    ''' <remarks></remarks>
    Private Shared Function f_bol_ValidarSuma(ByRef m_obj_OT As doc_documento_ot, p_str_eid As String, p_str_eidFlujo As String) As Boolean
        Dim l_dtv_items As DataView
        Dim l_dbl_sumaItems As Double
        Dim l_str_validacionIndividual As String
        Dim l_bol_existeCliente As Boolean
        Dim l_bol_existeDisribuidor As Boolean
        Dim l_bol_existeFabricante As Boolean

        l_str_validacionIndividual = ""

        ' With cost-centre distribution, each payer's share is checked as a money amount against
        ' the OT total by f_str_validarSumaTipoPreliquidacionXValor. Any non-empty answer makes
        ' the whole check fail.
        If m_obj_OT.a_bol_distribuyeCentros = True Then
            l_bol_existeCliente = f_bol_quienPagaCliDisFab(m_obj_OT, enu_tipoPreliquidacion.cliente, p_str_eid)
            l_bol_existeDisribuidor = f_bol_quienPagaCliDisFab(m_obj_OT, enu_tipoPreliquidacion.distribuidor, p_str_eid)
            l_bol_existeFabricante = f_bol_quienPagaCliDisFab(m_obj_OT, enu_tipoPreliquidacion.fabricante, p_str_eid)

            l_str_validacionIndividual = ""
            If l_bol_existeCliente Then l_str_validacionIndividual = l_str_validacionIndividual & f_str_validarSumaTipoPreliquidacionXValor(m_obj_OT, enu_tipoPreliquidacion.cliente, p_str_eid, p_str_eidFlujo)
            If l_bol_existeDisribuidor Then l_str_validacionIndividual = l_str_validacionIndividual & f_str_validarSumaTipoPreliquidacionXValor(m_obj_OT, enu_tipoPreliquidacion.distribuidor, p_str_eid, p_str_eidFlujo)
            If l_bol_existeFabricante Then l_str_validacionIndividual = l_str_validacionIndividual & f_str_validarSumaTipoPreliquidacionXValor(m_obj_OT, enu_tipoPreliquidacion.fabricante, p_str_eid, p_str_eidFlujo)

            Return l_str_validacionIndividual = ""

        Else
            ' Without distribution, the header percentages must add up to 100. For example, 60 +
            ' 40 + 0 passes, while 60 + 30 + 0 fails.
            l_dbl_sumaItems = (m_obj_OT.a_dbl_porcentajeDistribuidor + m_obj_OT.a_dbl_porcentajeFabricante + m_obj_OT.a_dbl_porcentajeCliente) 'Suma de los porcentajes en la cabeza de la OT
            ' A header sum of zero moves the check to the items. Each item whose executed total
            ' (unit value times quantity minus discount) is above zero must have percentages
            ' adding up to exactly 100. Items with a zero or negative total are skipped.
            If l_dbl_sumaItems = 0 Then 'Por documentos ingresados a travez de la api
                l_dtv_items = New DataView(doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & m_obj_OT.a_int_id, "id_itemdocumento_superior",
                                                                                       "id,itemDocumento as item,id_itemDocumento_superior," &
                                                                                       "porcentajeCliente as cliente,porcentajeDistribuidor as proveedor," &
                                                                                       "porcentajeFabricante as fabricante,(ValorUnitarioEjecutado*CantidadEjecutado-dtoEjecutado) as Total", p_str_eid),
                                           "", "", DataViewRowState.CurrentRows)
                For Each Item As DataRow In l_dtv_items.ToTable.Rows
                    l_dbl_sumaItems = Item("fabricante") + Item("proveedor") + Item("cliente")
                    ''para verificar que exista un el item
                    If Item("Total") > 0 Then
                        If l_dbl_sumaItems = 100 Then
                        Else
                            Return False
                        End If
                    End If
                Next
            Else
                If l_dbl_sumaItems <> 100 Then
                    Return False
                End If
            End If
            Return True
        End If
    End Function


#Region "Verificar Suma Docs Hijos"
    Private Shared Function f_str_validarSumaTipoPreliquidacionXValor(ByRef m_obj_OT As doc_documento_ot, p_enu_tipoPreq As enu_tipoPreliquidacion, p_str_eid As String, p_str_eidFlujo As String) As String
        Dim l_dtv_items As DataView
        Dim l_dbl_sumaItems As Double
        Dim l_dbl_total As Double
        Dim l_int_subtipoPreliquidacion As Integer
        Dim l_int_replicarItems As enu_replicarItems
        Dim l_bol_esPlaneado As Boolean

        ' The parameter name depends on the payer type. Any type other than distribuidor or
        ' fabricante falls back to the client subtype.
        l_int_subtipoPreliquidacion = Aplicacion.f_str_parametroGeneral(IIf(p_enu_tipoPreq = enu_tipoPreliquidacion.distribuidor, "subtipoPreliquidacionDistribuidor", IIf(p_enu_tipoPreq = enu_tipoPreliquidacion.fabricante, "subtipoPreliquidacionFabricante", "subtipoPreliquidacionCliente")), "ots", p_str_eidFlujo)
        ' The replication mode chosen in the flow decides whether the executed total or the
        ' planned total is the amount to match.
        l_int_replicarItems = Documento.f_int_validaReplicarItemsEnFlujoDocumento(m_obj_OT.a_int_id_subtipoDocumento, m_obj_OT.a_int_id_estadoTipoDocumento, l_int_subtipoPreliquidacion, p_str_eidFlujo)

        l_dbl_sumaItems = (m_obj_OT.a_dbl_porcentajeDistribuidor + m_obj_OT.a_dbl_porcentajeFabricante + m_obj_OT.a_dbl_porcentajeCliente)

        l_dtv_items = New DataView(doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & m_obj_OT.a_int_id, "id_itemdocumento_superior",
                                                                               "id,itemDocumento as item,id_itemDocumento_superior," &
                                                                               "porcentajeCliente as cliente,porcentajeDistribuidor as proveedor," &
                                                                               "porcentajeFabricante as fabricante,(totalEjecutado) as Total,totalPlaneado", p_str_eid),
                                   "", "", DataViewRowState.CurrentRows)
        l_dbl_total = 0
        ' Modes that copy from executed values use the OT's a_dbl_total. Modes that copy from
        ' planned values use a_dbl_totalPlaneado. Any other mode leaves the target at 0 and uses
        ' executed item totals.
        If l_int_replicarItems = enu_replicarItems.ejecutadoAEjecutado Or l_int_replicarItems = enu_replicarItems.ejecutadoAPlaneado Then
            l_dbl_total = m_obj_OT.a_dbl_total
            l_bol_esPlaneado = False
        Else
            If l_int_replicarItems = enu_replicarItems.planeadoAEjecutado Or l_int_replicarItems = enu_replicarItems.planeadoAPlaneado Then
                l_dbl_total = m_obj_OT.a_dbl_totalPlaneado
                l_bol_esPlaneado = True
            End If
        End If

        ' A header sum of zero means the amounts are split on the items instead. Each item with a
        ' positive total must have fabricante + proveedor + cliente equal to that same total.
        If l_dbl_sumaItems = 0 Then 'Por documentos ingresados a travez de la api
            For Each Item As DataRow In l_dtv_items.ToTable.Rows
                l_dbl_sumaItems = Item("fabricante") + Item("proveedor") + Item("cliente")
                l_dbl_total = IIf(l_bol_esPlaneado, Item("totalPlaneado"), Item("Total"))
                ''para verificar que exista un el item
                If l_dbl_total > 0 Then
                    ' For example, an item with a planned total of 200 and planeado mode passes
                    ' with 150 + 50 + 0 and fails with 150 + 40 + 0.
                    If l_dbl_sumaItems = l_dbl_total Then
                    Else
                        Return "sumaInvalida"
                    End If
                End If
            Next
        Else
            ' With header amounts, for example cliente 700 and distribuidor 300 against an OT
            ' total of 1000, the check passes. Any other sum returns "sumaInvalida".
            If l_dbl_sumaItems <> l_dbl_total Then
                Return "sumaInvalida"
            End If
        End If
        Return ""
    End Function
#End Region


#End Region

#Region "Generar Preliquidaciones"
    Private Shared Function f_doc_crearPreliquidacion(ByRef p_ot As samm_datos.doc_documento_ot, p_tipoPreliquidacion As enu_tipoPreliquidacion, p_int_idTercero As Integer, p_int_idUsuario As Integer, p_str_eid As String, p_str_uid As String) As samm_datos.doc_documento_cotizacion
        Dim l_pre As doc_documento_cotizacion
        ' The new quote takes the OT's number text and parent id. Version 1 marks a fresh
        ' preliquidation.
        l_pre = New doc_documento_cotizacion(p_int_idUsuario)


        l_pre.a_str_documento_cotizacion = p_ot.a_str_documento
        l_pre.a_int_version = 1  'version 1 para cuando aprovechar la pre eliminar para crear otra
        If p_tipoPreliquidacion = enu_tipoPreliquidacion.cliente Then
            ' Only the client preliquidation carries the OT's equipment.
            l_pre.a_int_id_equipo = p_ot.a_int_id_equipo
        End If
        l_pre.a_int_id_tercero_cliente = p_int_idTercero
        ' The OT's branch is reused only when the paying party is the OT's own client. Otherwise
        ' the party's first branch is used, or 0 if it has none.
        If p_int_idTercero = p_ot.a_int_id_tercero_cliente Then
            l_pre.a_int_id_sucursal = p_ot.a_int_id_sucursal
        Else
            l_pre.a_int_id_sucursal = f_int_primerSucursalTercero(p_int_idTercero)
        End If
        l_pre.a_dat_fecha_fh = Now
        l_pre.a_str_contacto = p_ot.a_str_contacto
        l_pre.a_str_cargo = p_ot.a_str_cargo
        ' The header text comes from the OT company's configuration when gen_config is
        ' multi-company, and from company "01" otherwise.
        l_pre.a_str_encabezado = Aplicacion.f_str_parametroGeneral(
                enu_config.encabezadoPreliquidacion.ToString, "documentos", IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), p_ot.f_str_getEid, "01")
            )
        l_pre.a_int_id_documento = p_ot.a_int_id
        l_pre.a_int_id_moneda = p_ot.a_int_id_moneda
        l_pre.a_int_id_prioridadDocumento = f_int_IDprioridadCorrespondiente(p_ot, enu_tipoDocumento.cotizacion)
        ' The subtype has to be set before the state and prefix lines, because both are derived
        ' from it.
        l_pre.a_int_id_subtipoDocumento = Documento.f_int_tipoPreliquidacion(p_ot.a_int_id_subtipoDocumento, p_tipoPreliquidacion, p_str_eid)
        l_pre.a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(l_pre.a_int_id_subtipoDocumento, p_str_eid)
        l_pre.a_str_prefijo = New doc_subtipoDocumento(l_pre.a_int_id_subtipoDocumento, -1).a_str_prefijo
        ' The document is inserted before being returned. Callers go on to replicate the OT's
        ' items into it.
        l_pre.f_strInsertar(p_str_uid, p_str_eid, Nothing)

        Return l_pre
    End Function
    Private Shared Function f_int_IDprioridadCorrespondiente(p_obj_docOrigen As doc_documento, p_int_idTipoDocDestino As Integer) As Integer
        Dim l_dtt_prio As DataTable
        ' Looks for the priority that has the same code as the source document's priority but
        ' belongs to the target document type.
        l_dtt_prio = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='" & New doc_prioridadDocumento(p_obj_docOrigen.a_int_id_prioridadDocumento, -1).a_str_prioridadDocumento_codigo & "' and " &
                 "id_tipodocumento=" & p_int_idTipoDocDestino, "", "id", IIf(Aplicacion.f_bol_tablaMultiempresa("doc_prioridadDocumento"), p_obj_docOrigen.f_str_getEid, "01"))
        If l_dtt_prio.Rows.Count > 0 Then
            Return l_dtt_prio.Rows(0)("id")
        Else
            ' Returning Nothing from an Integer function gives 0, so a missing priority becomes id
            ' 0.
            Return Nothing
        End If
    End Function

    Private Shared Function f_int_primerSucursalTercero(p_int_idtercero As Integer) As Integer
        Dim l_dtt_suc As DataTable
        ' Takes the first branch row of the party. With no branches the function returns 0.
        l_dtt_suc = ter_sucursal.f_dttter_sucursales("id_tercero=" & p_int_idtercero, "", "id", "")
        If l_dtt_suc.Rows.Count > 0 Then
            Return l_dtt_suc.Rows(0)("id")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Valida si los items tienen valores para pagar dijido si las preliquidaciones deben ser creadas
    ''' </summary>
    ''' <param name="p_ot">objeto de tipo ot para la consulta</param>
    ''' <param name="p_enu_tipoPreq">Tipo de preliquidación a crear</param>
    ''' <param name="p_str_eid">id de la empresa del usuario logeado</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function f_bol_quienPagaCliDisFab(ByRef p_ot As doc_documento_ot, p_enu_tipoPreq As enu_tipoPreliquidacion, p_str_eid As String) As Boolean
        Dim l_bol_existeItem As Boolean
        Dim l_dtv_items As DataView
        Dim l_dbl_valor As Double
        Dim sumaEncabezado As Double
        l_bol_existeItem = False
        l_dbl_valor = 0

        ' Header percentages take precedence. Only when they add up to zero are the item-level
        ' percentages summed.
        sumaEncabezado = p_ot.a_dbl_porcentajeCliente + p_ot.a_dbl_porcentajeDistribuidor + p_ot.a_dbl_porcentajeFabricante

        If sumaEncabezado > 0 Then
            ' With header shares, a payer takes part when its own header percentage is above zero.
            ' For example, cliente 100 with distribuidor 0 gives True only for the client.
            If p_ot.a_dbl_porcentajeCliente > 0 And p_enu_tipoPreq = enu_tipoPreliquidacion.cliente Then
                l_bol_existeItem = True
            End If
            If p_ot.a_dbl_porcentajeDistribuidor > 0 And p_enu_tipoPreq = enu_tipoPreliquidacion.distribuidor Then
                l_bol_existeItem = True
            End If
            If p_ot.a_dbl_porcentajeFabricante > 0 And p_enu_tipoPreq = enu_tipoPreliquidacion.fabricante Then
                l_bol_existeItem = True
            End If
        Else
            ' The column name is built from the enum member's name, for example
            ' "porcentajedistribuidor as distribuidor", so each enum name must match a column
            ' suffix.
            l_dtv_items = New DataView(doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_ot.a_int_id, "id_itemdocumento_superior",
                                                                                   "porcentaje" & p_enu_tipoPreq.ToString & " as " & p_enu_tipoPreq.ToString, p_str_eid),
                                       "", "", DataViewRowState.CurrentRows)
            For contadorItem As Integer = 0 To l_dtv_items.Count - 1
                l_dbl_valor = l_dbl_valor + l_dtv_items(contadorItem)(p_enu_tipoPreq.ToString)
            Next
            ' The payer takes part if its item percentages add up to more than zero.
            If l_dbl_valor > 0 Then
                l_bol_existeItem = True
            End If
        End If

        Return l_bol_existeItem
    End Function

    Private Shared Function f_str_generarPreliquidaciones(p_ot As doc_documento_ot, p_int_quienPaga As Integer, p_bol_agruparCentros As Boolean, p_int_terceroCliente As Integer, p_int_terceroClienteTipoEmpresaPropia As Integer, p_int_idUsuario As Integer, p_str_eid As String, p_str_eidFlujoDocumento As String, p_str_uid As String) As String
        Dim l_str_advertencia As String
        Dim l_bol_existeCliente As Boolean
        Dim l_bol_existeDisribuidor As Boolean
        Dim l_bol_existeFabricante As Boolean
        Dim l_int_tercero As Integer
        Dim l_enu_tipoPre As enu_tipoPreliquidacion
        Dim l_enu_replicarItems As enu_replicarItems
        Dim l_enu_replicarItemsActividades As enu_replicarItems
        Dim l_doc_pre As doc_documento_cotizacion
        Dim l_bol_agruparCentros As Boolean

        l_str_advertencia = ""
        l_bol_existeCliente = f_bol_quienPagaCliDisFab(p_ot, enu_tipoPreliquidacion.cliente, p_str_eid)
        l_bol_existeDisribuidor = f_bol_quienPagaCliDisFab(p_ot, enu_tipoPreliquidacion.distribuidor, p_str_eid)
        l_bol_existeFabricante = f_bol_quienPagaCliDisFab(p_ot, enu_tipoPreliquidacion.fabricante, p_str_eid)

        l_int_tercero = 0
        l_enu_tipoPre = enu_tipoPreliquidacion.ninguno
        ' Only the distributor preliquidation uses the caller's grouping choice. The client and
        ' manufacturer ones are always built ungrouped.
        l_bol_agruparCentros = False
        'Crear preliquidacion cliente
        If l_bol_existeCliente Then
            ' The client preliquidation is billed to the OT's own client.
            l_int_tercero = p_ot.a_int_id_tercero_cliente
            l_enu_tipoPre = enu_tipoPreliquidacion.cliente
            l_enu_replicarItems = Documento.f_int_validaReplicarItemsEnFlujoDocumento(p_ot.a_int_id_subtipoDocumento, p_ot.a_int_id_estadoTipoDocumento, Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionCliente", "ots", p_str_eidFlujoDocumento), p_str_eidFlujoDocumento)
            l_enu_replicarItemsActividades = Documento.f_int_validaReplicarItemsActividadesEnFlujoDocumento(p_ot.a_int_id_subtipoDocumento, p_ot.a_int_id_estadoTipoDocumento, Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionCliente", "ots", p_str_eidFlujoDocumento), p_str_eidFlujoDocumento)


            ' No document is created for a payer without a paying party id above zero, although
            ' the replication modes have already been looked up.
            If l_int_tercero > 0 Then
                l_doc_pre = f_doc_crearPreliquidacion(p_ot, l_enu_tipoPre, l_int_tercero, p_int_idUsuario, p_str_eid, p_str_uid)
                l_str_advertencia = Documento.f_str_replicarItems(l_doc_pre, p_ot, l_enu_replicarItems, l_enu_replicarItemsActividades, p_str_uid, p_str_eid, p_int_idUsuario, l_enu_tipoPre, l_bol_agruparCentros, True)
            End If
        End If
        'Crear preliquidacion distribuidor
        If l_bol_existeDisribuidor Then
            ' The distributor preliquidation is billed to the party passed as the client of the
            ' company's own type.
            l_int_tercero = p_int_terceroClienteTipoEmpresaPropia
            l_enu_tipoPre = enu_tipoPreliquidacion.distribuidor
            l_bol_agruparCentros = p_bol_agruparCentros
            l_enu_replicarItems = Documento.f_int_validaReplicarItemsEnFlujoDocumento(p_ot.a_int_id_subtipoDocumento, p_ot.a_int_id_estadoTipoDocumento, Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionDistribuidor", "ots", p_str_eidFlujoDocumento), p_str_eidFlujoDocumento)
            l_enu_replicarItemsActividades = Documento.f_int_validaReplicarItemsActividadesEnFlujoDocumento(p_ot.a_int_id_subtipoDocumento, p_ot.a_int_id_estadoTipoDocumento, Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionDistribuidor", "ots", p_str_eidFlujoDocumento), p_str_eidFlujoDocumento)

            If l_int_tercero > 0 Then
                l_doc_pre = f_doc_crearPreliquidacion(p_ot, l_enu_tipoPre, l_int_tercero, p_int_idUsuario, p_str_eid, p_str_uid)
                ' Warnings from each payer's item replication are concatenated, so one non-empty
                ' piece stops the close in f_str_cerrarOT.
                l_str_advertencia = l_str_advertencia & Documento.f_str_replicarItems(l_doc_pre, p_ot, l_enu_replicarItems, l_enu_replicarItemsActividades, p_str_uid, p_str_eid, p_int_idUsuario, l_enu_tipoPre, l_bol_agruparCentros, True)
            End If

        End If
        'Crear preliquidacion fabricante
        If l_bol_existeFabricante Then
            ' A quienPaga of -1 means no manufacturer was chosen, so the manufacturer
            ' preliquidation goes to p_int_terceroCliente instead.
            If p_int_quienPaga = -1 Then
                l_int_tercero = p_int_terceroCliente
            Else
                l_int_tercero = p_int_quienPaga
            End If
            l_bol_agruparCentros = False
            l_enu_tipoPre = enu_tipoPreliquidacion.fabricante
            l_enu_replicarItems = Documento.f_int_validaReplicarItemsEnFlujoDocumento(p_ot.a_int_id_subtipoDocumento, p_ot.a_int_id_estadoTipoDocumento, Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionFabricante", "ots", p_str_eidFlujoDocumento), p_str_eidFlujoDocumento)
            l_enu_replicarItemsActividades = Documento.f_int_validaReplicarItemsActividadesEnFlujoDocumento(p_ot.a_int_id_subtipoDocumento, p_ot.a_int_id_estadoTipoDocumento, Aplicacion.f_str_parametroGeneral("subtipoPreliquidacionFabricante", "ots", p_str_eidFlujoDocumento), p_str_eidFlujoDocumento)

            If l_int_tercero > 0 Then
                l_doc_pre = f_doc_crearPreliquidacion(p_ot, l_enu_tipoPre, l_int_tercero, p_int_idUsuario, p_str_eid, p_str_uid)
                l_str_advertencia = l_str_advertencia & Documento.f_str_replicarItems(l_doc_pre, p_ot, l_enu_replicarItems, l_enu_replicarItemsActividades, p_str_uid, p_str_eid, p_int_idUsuario, l_enu_tipoPre, l_bol_agruparCentros, True)
            End If
        End If
        Return l_str_advertencia
    End Function
#End Region

    Public Shared Function f_str_cerrarOT(ByRef p_ot As doc_documento_ot, p_int_quienPaga As Integer, p_bol_agruparCentros As Boolean,
                        p_int_terceroCliente As Integer, p_int_terceroClienteTipoEmpresaPropia As Integer,
                        p_int_idUsuario As Integer, p_str_eidDocumento As String, p_str_eidFlujoDocumento As String,
                        p_str_eidConfig As String, p_str_eidEstadoTipodocumento As String,
                                          p_str_uid As String, p_bol_crearPRE As Boolean, Optional p_strV_rutaReporte() As String = Nothing) As String
        'Crear Preliquidación

        Dim l_str_msg As String = ""
        Dim l_dtt_traza As DataTable
        Dim l_traza As equ_trazabilidad
        'Crear preliquidaciones 
        If p_bol_crearPRE Then
            ' Preliquidations are created before the state change. Documents that were inserted
            ' stay in place even if a later warning stops the close.
            l_str_msg = f_str_generarPreliquidaciones(p_ot, p_int_quienPaga, p_bol_agruparCentros, p_int_terceroCliente, p_int_terceroClienteTipoEmpresaPropia, p_int_idUsuario, p_str_eidDocumento, p_str_eidFlujoDocumento, p_str_uid)
        End If
        'Cerrar OT si no hay problemas en las preliquidaciones
        If l_str_msg = "" Then
            Dim l_doc As New Documento
            ' The target state is whatever state has code "CER" for the OT document type. A
            ' non-empty message from the state change also skips the trace below.
            l_str_msg = l_doc.f_str_cambiarEstadoDocumento(p_ot, Documento.f_int_estadoDocumento("CER", enu_tipoDocumento.ot, p_str_eidDocumento), p_str_eidDocumento, p_str_uid, p_int_idUsuario, p_str_eidConfig, p_str_eidEstadoTipodocumento, "", Date.MinValue, True, Nothing, p_strV_rutaReporte, Nothing)
        End If
        ' The close trace is only written for an OT with equipment, when
        ' Equipo.f_bol_manejaHorometro reports False for that equipment.
        If l_str_msg = "" AndAlso p_ot.a_int_id_equipo > 0 AndAlso Equipo.f_bol_manejaHorometro(p_ot.a_int_id_equipo, False) = False Then
            'Crear trazabilidad
            l_dtt_traza = equ_trazabilidad.f_dttequ_trazabilidades("id_documento=" & p_ot.a_int_id & " and trazabilidad_codigo='cierreOT'", "", "id", p_str_eidDocumento)
            ' At most one "cierreOT" trace is kept per OT. Closing again updates the existing row
            ' with the current client, branch and close date instead of adding another.
            If l_dtt_traza.Rows.Count = 0 Then
                l_traza = New equ_trazabilidad(p_int_idUsuario)
                l_traza.a_int_id_equipo = p_ot.a_int_id_equipo
                l_traza.a_str_trazabilidad_codigo = "cierreOT"
                l_traza.a_int_id_documento = p_ot.a_int_id
                l_traza.a_int_id_tercero = p_ot.a_int_id_tercero_cliente
                l_traza.a_int_id_sucursal = p_ot.a_int_id_sucursal
                l_traza.a_str_trazabilidad = "Cierre OT equipo sin horometro"
                l_traza.a_dat_fecha_ff = p_ot.a_dat_fechaCierre_ff
                l_traza.f_strInsertar(p_str_uid, p_str_eidDocumento, Nothing)
            Else
                l_traza = New equ_trazabilidad(CInt(l_dtt_traza.Rows(0)("id")), p_int_idUsuario)
                l_traza.a_int_id_equipo = p_ot.a_int_id_equipo
                l_traza.a_int_id_tercero = p_ot.a_int_id_tercero_cliente
                l_traza.a_int_id_sucursal = p_ot.a_int_id_sucursal
                l_traza.a_str_trazabilidad = "Nuevo cierre OT equipo sin horometro"
                l_traza.a_dat_fecha_ff = p_ot.a_dat_fechaCierre_ff
                l_traza.f_strActualizar(Nothing)
            End If
        End If
        Return l_str_msg
    End Function


    ''' <summary>
    ''' Obtiene la fecha de vencimiento de la garantia
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto tipo ot</param>
    ''' <returns>DateTime de garantia</returns>
    ''' <remarks></remarks>
    Public Shared Function f_dat_fechaGarantia(p_obj_OT As doc_documento_ot) As DateTime
        ' A warranty date stored on the OT wins. Otherwise the date is computed from today plus
        ' the service type's warranty days, for example 30 days after now.
        If p_obj_OT.a_dat_fechaGarantia_ff > New DateTime(1900, 1, 1) Then
            Return p_obj_OT.a_dat_fechaGarantia_ff
        Else
            Dim l_gen_tipoServicio As gen_tipoServicio
            l_gen_tipoServicio = New gen_tipoServicio(p_obj_OT.a_int_id_tipoServicio, -1)
            If l_gen_tipoServicio.a_int_diasGarantia > 0 Then
                Return Now.AddDays(l_gen_tipoServicio.a_int_diasGarantia)
            Else
                ' With no stored date and no warranty days, Nothing is returned, which is
                ' DateTime's default value.
                Return Nothing
            End If
        End If
    End Function


    ''' <summary>
    ''' Retorna las trazabas de equipo de soporte de una ot
    ''' </summary>
    ''' <param name="p_obj_ot">Objeto tipo ot a consulta</param>
    ''' <returns>DatTable con datos</returns>
    ''' <remarks></remarks>
    Public Shared Function f_dtt_soportes(p_obj_ot As doc_documento_ot) As DataTable
        Dim l_dtt_Soportes As DataTable
        Dim l_dtt_documentoEntrada As DataTable
        Dim l_int_contadorEntrada As Integer
        ' Traces of repair-exit documents under the OT, excluding reservations. These are the
        ' support units that were sent out.
        l_dtt_Soportes = equ_trazabilidad.f_dttequ_trazabilidades(
            "id_tipoTrazabilidad<>" & enu_equ_tipoTrazabilidad.reserva & " and id_documento>0 and " &
            "id_documento in (select id from doc_documento where id_documento=" & p_obj_ot.a_int_id & " and id_subtipodocumento=" & enu_subTipoDocumento.salidaParaReparacion & ")",
            "", "id,id_equipo,equ_equipo_equipo,fecha_ff,id_documento as id_documentosalida,doc_documento_prefijo,doc_documento_documento_numero", p_obj_ot.f_str_getEid
        )
        l_int_contadorEntrada = 0
        ' Three display columns are added to the query result before the rows are filled.
        l_dtt_Soportes.Columns.Add("id_documentoentrada", GetType(Integer))
        l_dtt_Soportes.Columns.Add("documentosalida", GetType(String))
        l_dtt_Soportes.Columns.Add("documentoentrada", GetType(String))


        ' Repair-entry documents of the OT, used to pair each exit row with a return document.
        l_dtt_documentoEntrada = doc_documento.f_dttdoc_documentos("id_documento=" & p_obj_ot.a_int_id & " and id_subtipodocumento=" & enu_subTipoDocumento.entradaReparado,
                                                                 "", "id,prefijo,documento_numero", p_obj_ot.f_str_getEid())

        For Each lfila As DataRow In l_dtt_Soportes.Rows
            lfila("documentosalida") = lfila("doc_documento_prefijo") & "-" & lfila("doc_documento_documento_numero")
            lfila("id_documentoentrada") = -1
            lfila("documentoentrada") = ""
            ' Pairing is by position, not by equipment. Exit row i gets entry document i, and rows
            ' beyond the number of entries get -1 and an empty number. For example, 3 exits and 2
            ' entries leave the third exit unpaired.
            If l_int_contadorEntrada < l_dtt_documentoEntrada.Rows.Count Then
                lfila("id_documentoentrada") = l_dtt_documentoEntrada.Rows(l_int_contadorEntrada)("id")
                lfila("documentoentrada") = l_dtt_documentoEntrada.Rows(l_int_contadorEntrada)("prefijo") & "-" & l_dtt_documentoEntrada.Rows(l_int_contadorEntrada)("documento_numero")
                l_int_contadorEntrada = l_int_contadorEntrada + 1
            End If
        Next


        Return l_dtt_Soportes

    End Function

    ''' <summary>
    ''' Retorna las trazabas de traslado de una OT
    ''' </summary>
    ''' <param name="p_obj_ot">Objeto tipo ot a consulta</param>
    ''' <returns>DatTable con datos</returns>
    ''' <remarks></remarks>

    Public Shared Function f_dtt_trasladosOT(p_obj_ot As doc_documento_ot) As DataTable
        Dim l_dtt_traslados As DataTable
        Dim l_int_cont As Integer
        Dim LFila As DataRow
        Dim LEquipo As equ_equipo

        ' Transfer and return-transfer traces of the OT's equipment on entry or exit documents of
        ' the OT, sorted by fecha_ff so that each row's destination can be read from the next row.
        l_dtt_traslados = equ_trazabilidad.f_dttequ_trazabilidades("(id_tipoTrazabilidad=" & enu_equ_tipoTrazabilidad.traslado & "or  id_tipoTrazabilidad=" & enu_equ_tipoTrazabilidad.trasladoDevolucion & ") and " &
                                                                  "id_equipo=" & p_obj_ot.a_int_id_equipo & " and " &
                                                                  "id_documento in (select id from view_doc_documento where (id in (select id from view_doc_documento_salida) or " &
                                                                  "id in (select id from view_doc_documento_entrada)) and id_documento=" & p_obj_ot.a_int_id & " )",
                                                                  "fecha_ff", "id,fecha_ff,trazabilidad as equ_trazabilidad,id_tipoTrazabilidad,id_documento,equ_tipoTrazabilidad_tipoTrazabilidad as tipoTrazabilidad,ter_tercero_tercero as terceroorigen,ter_sucursal_sucursal as sucursalorigen, id_sucursal,horometro", p_obj_ot.f_str_getEid)
        l_dtt_traslados.Columns.Add("tercerodestino", GetType(String))
        l_dtt_traslados.Columns.Add("sucursaldestino", GetType(String))

        l_int_cont = 0
        For Each LFila In l_dtt_traslados.Rows
            ' Each row's destination is the origin of the following row. For example, with moves A
            ' then B then C, A goes to B's origin and B goes to C's origin, while C gets the
            ' equipment's current party and branch.
            If l_int_cont < l_dtt_traslados.Rows.Count - 1 Then
                LFila("tercerodestino") = l_dtt_traslados.Rows(l_int_cont + 1)("terceroorigen")
                LFila("sucursaldestino") = l_dtt_traslados.Rows(l_int_cont + 1)("sucursalorigen")
            Else
                LEquipo = New equ_equipo(p_obj_ot.a_int_id_equipo, -1)
                LFila("tercerodestino") = New ter_tercero(LEquipo.a_int_id_tercero, -1).a_str_tercero
                LFila("sucursaldestino") = New ter_sucursal(LEquipo.a_int_id_sucursal, -1).a_str_sucursal
            End If
            l_int_cont = l_int_cont + 1
        Next


        Return l_dtt_traslados

    End Function


    ''' <summary>
    ''' Retornas los elementos pendientes de ejecutar
    ''' </summary>
    ''' <param name="p_obj_OT">Objeto tipo ot para consultar</param>
    ''' <returns>String con los elementos pendientes de ejecutar</returns>
    ''' <remarks></remarks>
    Public Shared Function f_str_obtenerElementosPlaneados(p_obj_OT As doc_documento_ot) As String
        Dim l_dtt_items As DataTable
        Dim l_str_items As String

        ' Unlike f_dtt_itemsOTValidos, this also includes partly executed items.
        l_dtt_items = doc_itemDocumento.f_dttdoc_itemDocumentos("cantidadEjecutado < cantidadPlaneado and id_documento=" & p_obj_OT.a_int_id,
                                                "", "itemDocumento,cantidadPlaneado,cantidadEjecutado", p_obj_OT.f_str_getEid())
        l_str_items = ""

        For Each LFila As DataRow In l_dtt_items.Rows
            ' Each item is written as name(executed/planned) followed by ", ". For example,
            ' "Filtro(1/3), ". The result keeps the trailing separator and is empty when nothing
            ' is pending.
            l_str_items &= LFila("itemdocumento") & "(" & LFila("cantidadEjecutado") & "/" & LFila("cantidadPlaneado") & "), "
        Next
        Return l_str_items
    End Function

    Public Shared Function f_str_CMMOT(p_obj_serial As String, t_obj_equipo As String, p_obj_sucursal As String, p_obj_cliente As String) As String
        ' Builds a label from serial, equipment, branch and client joined by single spaces, the
        ' same layout f_int_creaOTatencionSOL uses for a new OT's name.
        Return p_obj_serial & " " & t_obj_equipo & " " & p_obj_sucursal & " " & p_obj_cliente
    End Function

    Public Shared Function f_dbl_duracionOT(p_int_OT As Integer, p_str_eid As String) As Double
        Dim l_dtt_temparios As DataTable
        ' Each tempario linked to the OT adds its catalog estimated duration. The total is 0 when
        ' the OT has none.
        l_dtt_temparios = doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios(
            "id_documento=" & p_int_OT, "", "id,[id_catalogo.tempario] as id_tempario,[cat_catalogo.tempario_duracionEstimada] as duracionEstimada, id_itemdocumento", p_str_eid)

        ' The function's own name serves as the accumulator, so the value returned is the running
        ' sum.
        f_dbl_duracionOT = 0
        For Each LFila As DataRow In l_dtt_temparios.Rows
            f_dbl_duracionOT = f_dbl_duracionOT + CDbl(LFila("duracionEstimada"))
        Next
        Return f_dbl_duracionOT
    End Function

    Public Shared Function f_str_camposOcultos(p_str_eid As String) As String

        Dim l_str_campos As String
        Dim l_dtt_camposOT As DataTable
        Dim l_str_campoOT As String

        l_str_campos = ""
        ' The camposOT setting lists the fields that stay visible. If there is no setting row or
        ' its value is empty, nothing is hidden and the result is empty.
        l_dtt_camposOT = samm_datos.gen_config.f_dttgen_configes("modulo = 'param' and eid=" & p_str_eid & "and config='camposOT'", "eid", "valor", p_str_eid)
        If l_dtt_camposOT.Rows.Count > 0 Then
            l_str_campoOT = l_dtt_camposOT.Rows(0)("valor")


            If l_str_campoOT <> "" Then
                ' A field is hidden when its characteristic is not in the visible list. Some
                ' characteristics hide two column names at once. The result is a comma list of
                ' column names with a trailing ", ".
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.ubicacion, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "gen_zona_zona, "
                    l_str_campos = l_str_campos + "gen_zona_zona_codigo, "
                End If

                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.cargo, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "cargo, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.estado, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "doc_documento_ot_doc_estadoTipoDocumento_estadoTipoDocumento_codigo, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.contacto, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "ter_sucursal_contacto, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.telefono, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "ter_sucursal_telefono, "
                    l_str_campos = l_str_campos + "telefono, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.departamento, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "ort_departamentoSolicitud_departamentoSolicitud, "
                    l_str_campos = l_str_campos + "ort_departamentoSolicitud_departamentoSolicitud_codigo, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.reclamante, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "reclamacionFabrica, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.fechaCompromiso, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "fechaCompromiso_fh, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.direccion, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "ter_sucursal_Direccion, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.fechaRegistro, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "doc_documento_ot_fechaSugerida_fh, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.fax, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "fax, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.enTaller, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "enTaller, "
                End If
                If f_bln_ocultarCampo(enu_caracteristicaCamposOT.email, l_str_campoOT) Then
                    l_str_campos = l_str_campos + "email, "
                    l_str_campos = l_str_campos + "ter_sucursal_Email, "
                End If
            End If
        End If

        Return l_str_campos
    End Function

    Private Shared Function f_bln_ocultarCampo(p_str_nombreCampo As String, p_str_campo As String) As Boolean
        Dim l_strV_campo() As String
        ' Entries are compared as plain text, with no trimming, so a space after a comma makes
        ' that entry fail to match.
        l_strV_campo = p_str_campo.Split(",")

        For Each l_str_campoSelect As String In l_strV_campo
            If p_str_nombreCampo = l_str_campoSelect Then
                ' Finding the name means the field is listed as visible, so it must not be hidden.
                ' Only a name that matches no entry returns True.
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Valida que la OT tega minimo 1 evaluación de servicio
    ''' </summary>
    ''' <param name="p_int_doc">doc a consultar evaluaciones</param>
    ''' <returns>string de validación</returns>
    ''' <remarks></remarks>
    Private Shared Function f_str_validarEvaluacionesPendientes(p_int_doc As Integer) As String
        Dim l_dtt_eva As DataTable
        ' Only active evaluations of the document count, and one is enough to pass.
        l_dtt_eva = doc_documento_evaluacion.f_dttdoc_documento_evaluaciones("active=1 and id_documento in (" & p_int_doc & ")", "", "", "")
        Return IIf(l_dtt_eva.Rows.Count = 0, "evaluacionPendientes", "")
    End Function


#Region "Atención SOL"
    ''' <summary>
    ''' An instance method that creates an OT for a service request (solicitud) and returns its id.
    ''' Messages from the insert are appended to p_str_error instead of replacing it.
    ''' </summary>
    Public Function f_int_creaOTatencionSOL(p_obj_sol As doc_documento_solicitud, p_int_subtipoDocumento As Integer, p_int_idTipoServicio As Integer,
                                            p_int_idUsuario As Integer, p_str_eid As String, p_str_uid As String, ByRef p_str_error As String) As Integer
        Dim obj_OT As doc_documento_ot = New doc_documento_ot(p_int_idUsuario)
        Dim obj_equ As equ_equipo = New equ_equipo(p_obj_sol.a_int_id_equipo, p_int_idUsuario)
        Dim obj_suc As ter_sucursal = New ter_sucursal(p_obj_sol.a_int_id_sucursal, -1)
        Dim obj_ter As ter_tercero = New ter_tercero(p_obj_sol.a_int_id_tercero_cliente, -1)
        Dim obj_doc As Documento = New Documento

        ' The OT name joins the equipment serial, equipment name, branch and client with single
        ' spaces, the same layout as f_str_CMMOT.
        obj_OT.a_str_documento_ot = obj_equ.a_str_equipo_serial & " " & obj_equ.a_str_equipo & " " & obj_suc.a_str_sucursal & " " & obj_ter.a_str_tercero
        obj_OT.a_int_id_subtipoDocumento = p_int_subtipoDocumento
        ' Prefix and initial state both depend on the subtype, so the subtype has to be assigned
        ' first.
        obj_OT.a_str_prefijo = New doc_subtipoDocumento(obj_OT.a_int_id_subtipoDocumento, -1).a_str_prefijo
        obj_OT.a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(obj_OT.a_int_id_subtipoDocumento, p_str_eid)
        obj_OT.a_int_id_documento = p_obj_sol.a_int_id
        obj_OT.a_int_id_departamentoSolicitud = p_obj_sol.a_int_id_departamentoSolicitud
        obj_OT.a_dat_fecha_fh = Now
        obj_OT.a_dat_fechaSugerida_fh = p_obj_sol.a_dat_fechaSugerida_fh
        obj_OT.a_int_id_equipo = obj_equ.a_int_id
        obj_OT.a_int_id_moneda = 1
        ' The request's priority is mapped to the matching OT priority using company "01". The
        ' deadline on the next line depends on that priority and on the equipment.
        obj_OT.a_int_id_prioridadDocumento = Documento.f_int_prioridadDeOtroDoc(p_obj_sol.a_int_id_prioridadDocumento, enu_tipoDocumento.ot, "01")
        obj_OT.a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(obj_OT.a_int_id_prioridadDocumento, Now, obj_equ)
        obj_OT.a_int_id_sucursal = p_obj_sol.a_int_id_sucursal
        obj_OT.a_int_id_tercero_cliente = p_obj_sol.a_int_id_tercero_cliente
        obj_OT.a_int_id_tercero_proveedor = p_obj_sol.a_int_id_tercero_proveedor
        obj_OT.a_int_id_tipoServicio = p_int_idTipoServicio
        obj_OT.a_str_motivoServicio = p_obj_sol.a_str_motivoServicio
        obj_OT.a_str_direccionUbicacion = obj_suc.a_str_Direccion
        obj_OT.a_str_telefono = obj_suc.a_str_telefono
        obj_OT.a_str_cargo = p_obj_sol.a_str_cargo
        obj_OT.a_str_trabajos = p_obj_sol.a_str_documento_codigo
        obj_OT.a_str_contacto = p_obj_sol.a_str_solicitante
        obj_OT.a_int_id_zona = obj_suc.a_int_id_zona

        ' The insert's message is appended to the caller's error text. The id read afterwards is
        ' the OT's a_int_id after the insert.
        p_str_error = p_str_error & obj_OT.f_strInsertar(p_str_uid, p_str_eid, Nothing)

        Return obj_OT.a_int_id

    End Function
#End Region

End Class
