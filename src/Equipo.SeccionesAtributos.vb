' Builds the attribute form for an equipment item and answers status questions about it, using
' data-layer list functions that each take a filter expression, a sort, a column list and the eid
' value. s_insertarValores fills an attribute table with each attribute's latest stored value and
' keeps only the active rows. s_insertarSecciones or s_insertarSecciones_ot then add a section
' heading row in front of each section's attributes. s_insertarSecciones_ot copies the id,
' fechaToma and atributo columns that s_insertarValores adds, so it has to run after it. The other
' functions look up support, loan, reservation, rental, mounting, contract and campaign records,
' and the assembly checks walk the parent-child equipment tree recursively.
Imports System.Text.RegularExpressions
Imports capadatos.samm_datos

Partial Public Class Equipo

    ''' <summary>
    ''' p_dtt must already have id_atributo, valor, id_opcionatributo, cat_atributo_id_tipoAtributo
    ''' and active columns, and must not yet have id, fechaToma or atributo, since those are added
    ''' here. Because it is ByRef, the caller's variable is replaced by a new filtered table on
    ''' return.
    ''' </summary>
    Private Shared Sub s_insertarValores(ByVal p_int_idEquipo As Integer, ByRef p_dtt As DataTable, ByVal p_str_eid As String, Optional ByVal p_int_idOT As Integer = 0, Optional ByVal p_int_idCheckList As Integer = 0)
        Dim l_str_condicionOT As String = ""
        Dim l_str_condicionCheckList As String = ""
        ' A zero or negative OT or checklist id adds no condition, so values from every OT or
        ' checklist are read.
        If p_int_idOT > 0 Then l_str_condicionOT = " and [id_documento.ot]=" & p_int_idOT
        If p_int_idCheckList > 0 Then l_str_condicionCheckList = " and id_pruebaCheckList=" & p_int_idCheckList
        Dim l_dtv_atributosEquipo As New DataView(equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & p_int_idEquipo & l_str_condicionOT & l_str_condicionCheckList, "fecha_ff desc", "id,id_atributo,equipoAtributo,id_opcionAtributo,equ_opcionatributo_opcionatributo as valorOpcion,fecha_ff as fecha", p_str_eid))
        Dim i As Integer
        p_dtt.Columns.Add("id", GetType(Integer))
        p_dtt.Columns.Add("fechaToma", GetType(Date))
        p_dtt.Columns.Add("atributo", GetType(String))
        For Each row As DataRow In p_dtt.Rows
            ' Only the first row of the view is read for id, option, text and date. The data layer
            ' sorts by date, newest first, so the first row is the latest stored value.
            l_dtv_atributosEquipo.RowFilter = "id_atributo=" & row.Item("id_atributo")
            row.Item("valor") = ""
            ' Non-multiple-selection attributes take a single value, the stored text.
            ' Multiple-selection attributes, and any attribute with no stored rows, fall to the
            ' Else branch.
            If (row.Item("cat_atributo_id_tipoAtributo") <> enu_tipoAtributo.multipleSeleccion And l_dtv_atributosEquipo.Count > 0) Then 'Si el tipo de atributo no es multiple seleccion y adem? existen valores para el atributo sin tener en cuenta la OT
                row.Item("id") = l_dtv_atributosEquipo(0).Item("id")
                row.Item("id_opcionatributo") = l_dtv_atributosEquipo(0).Item("id_opcionatributo")
                row.Item("valor") = "||" & l_dtv_atributosEquipo(0).Item("equipoAtributo")
            Else
                ' For multiple selection, each stored row adds its option id. With options 5 and 8
                ' and text "x", valor becomes "||5||8&&x", and "5||8&&x" after the prefix is cut
                ' below. With empty text it ends as "5||8||".
                For i = 0 To l_dtv_atributosEquipo.Count - 1
                    row.Item("valor") &= "||" & l_dtv_atributosEquipo(i).Item("id_opcionatributo")
                    ' This sits inside the loop, so atributo is only set when at least one stored
                    ' row exists.
                    row.Item("atributo") = l_dtv_atributosEquipo(0).Item("equipoAtributo") 'se guarda el atributo porque cuando es multipleSeleccion, el tBtable solo trae un rgistro del atributo, pero este no trae el id_opcionAtributo, entonces en variable "id_opcionatributo" se guarda el id de OpcionAtributo.
                Next
                ' With no stored rows, valor stays empty, so the row is not marked active below.
                If l_dtv_atributosEquipo.Count > 0 Then
                    If Not l_dtv_atributosEquipo(0).Item("equipoAtributo") = "" Then
                        row.Item("valor") &= ("&&" & l_dtv_atributosEquipo(0).Item("equipoAtributo"))
                    Else
                        row.Item("valor") &= ("||")
                    End If
                End If
            End If
            ' Every non-empty valor starts with "||", and Substring(2) removes it. A single-value
            ' attribute whose stored text is empty still gives "||", so it ends as "" but is
            ' marked active with a date.
            If row.Item("valor") <> "" Then
                row.Item("valor") = row.Item("valor").ToString.Substring(2)
                row.Item("fechaToma") = l_dtv_atributosEquipo(0).Item("fecha")
                row.Item("active") = True
            End If
        Next
        ' Keeps rows whose active is True. This includes rows set here and any that were already
        ' True on input. The rows of ToTable are copies, detached from the original table.
        Dim l_dtv_activos As New DataView(p_dtt, "active=True", "", DataViewRowState.CurrentRows)
        p_dtt = l_dtv_activos.ToTable
    End Sub

    ''' <summary>
    ''' Inserts heading rows in place into p_dtt, one above the first attribute row of each distinct
    ''' section.
    ''' </summary>
    Private Shared Sub s_insertarSecciones(ByRef p_dtt As DataTable, ByVal p_str_eid As String)
        Dim l_dtw_temporal As DataRow, l_idSeccion As Integer = 0

        ' All sections are loaded once and looked up with Select, rather than being queried per
        ' row.
        Dim l_dtt_secciones As DataTable = cat_seccionAtributo.f_dttcat_seccionAtributos("", "orden", "id,seccionAtributo,orden", p_str_eid)
        Dim l_dtr_seccion As DataRow
        Dim l_int_orden As Integer = 0
        Dim l_arr_orden As New ArrayList, l_bool_existe As Boolean
        For Each l_dtw_temporal In p_dtt.Rows
            ' A heading is only considered when the section id differs from the previous row's,
            ' starting from 0. Leading rows whose section id is 0 therefore get no heading.
            ' Sections that repeat non-contiguously are filtered by the duplicate check below.
            If l_dtw_temporal.Item("cat_atributo_id_seccionatributo") <> l_idSeccion Then
                l_dtr_seccion = p_dtt.NewRow
                Dim row() As DataRow = l_dtt_secciones.Select("id=" & l_dtw_temporal.Item("cat_atributo_id_seccionatributo"))
                If row.Length > 0 Then
                    l_dtr_seccion.Item("ordenSeccion") = row(0).Item("orden")
                    l_int_orden = row(0).Item("orden")
                    l_dtr_seccion.Item("cat_atributo_atributo") = row(0).Item("seccionAtributo")
                Else
                    ' Rows whose section id is not in the catalog get order -1 and the placeholder
                    ' name.
                    l_dtr_seccion.Item("ordenSeccion") = -1
                    l_int_orden = -1
                    l_dtr_seccion.Item("cat_atributo_atributo") = "[No seccin]"
                End If
                l_idSeccion = l_dtw_temporal.Item("cat_atributo_id_seccionatributo")
                l_dtr_seccion.Item("id_atributo") = l_idSeccion
                l_dtr_seccion.Item("obligatorio") = l_dtw_temporal.Item("obligatorio")
                l_bool_existe = False

                ' Duplicates are judged by the column at position 3 of p_dtt's schema, so this
                ' depends on that table's column order.
                For Each dr As DataRow In l_arr_orden
                    If dr.Item(3) = l_dtr_seccion.Item(3) Then
                        l_bool_existe = True
                        Exit For
                    End If
                Next

                If Not l_bool_existe Then l_arr_orden.Add(l_dtr_seccion)
            End If
        Next
        ' Headings keep the order in which their sections first appear in p_dtt, not the catalog
        ' order.
        For Each l_dtw_seccion As DataRow In l_arr_orden
            Dim l_int_Contador As Integer = 0
            For Each l_dtw_campo As DataRow In p_dtt.Rows

                ' Heading rows inserted earlier have no section id, so they fail IsNumeric and are
                ' skipped. The counter still advances past them, so it keeps matching the row's
                ' real index.
                If IsNumeric(l_dtw_campo.Item("cat_atributo_id_seccionatributo")) Then
                    If l_dtw_seccion.Item("id_atributo") = l_dtw_campo.Item("cat_atributo_id_seccionatributo") Then
                        Dim l_dtr_temAux As DataRow = p_dtt.NewRow

                        l_dtr_temAux.Item("cat_atributo_atributo") = l_dtw_seccion("cat_atributo_atributo")
                        l_dtr_temAux.Item("obligatorio") = l_dtw_campo("obligatorio")
                        ' Example: sections [2,2,5,5]. The heading for 2 goes in at index 0. Then
                        ' 5 is first found at index 3 (H2,2,2,5), giving [H2,2,2,H5,5,5]. Exit For
                        ' is needed because the collection being enumerated has just been changed.
                        p_dtt.Rows.InsertAt(l_dtr_temAux, l_int_Contador)
                        p_dtt.AcceptChanges()
                        Exit For
                    End If
                End If
                l_int_Contador += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Unlike s_insertarSecciones, this builds a new table. Each section's rows are gathered
    ''' together even when they are not contiguous, and are sorted by orden_secciones.
    ''' </summary>
    Private Shared Sub s_insertarSecciones_ot(ByRef p_dtt As DataTable, ByVal p_str_eid As String)
        Dim l_dtw_temporal As DataRow, l_idSeccion As Integer = 0
        Dim l_dtt_secciones As DataTable = cat_seccionAtributo.f_dttcat_seccionAtributos("", "orden", "id,seccionAtributo,orden", p_str_eid)
        Dim l_dtr_seccion As DataRow
        Dim l_int_orden As Integer = 0
        Dim l_arr_orden As New ArrayList, l_bool_existe As Boolean
        For Each l_dtw_temporal In p_dtt.Rows
            If l_dtw_temporal.Item("cat_atributo_id_seccionatributo") <> l_idSeccion Then
                l_dtr_seccion = p_dtt.NewRow
                Dim row() As DataRow = l_dtt_secciones.Select("id=" & l_dtw_temporal.Item("cat_atributo_id_seccionatributo"))
                If row.Length > 0 Then
                    l_dtr_seccion.Item("ordenSeccion") = row(0).Item("orden")
                    l_int_orden = row(0).Item("orden")
                    l_dtr_seccion.Item("cat_atributo_atributo") = row(0).Item("seccionAtributo")
                Else
                    l_dtr_seccion.Item("ordenSeccion") = -1
                    l_int_orden = -1
                    l_dtr_seccion.Item("cat_atributo_atributo") = "[No seccin]"
                End If
                l_idSeccion = l_dtw_temporal.Item("cat_atributo_id_seccionatributo")
                l_dtr_seccion.Item("id_atributo") = l_idSeccion
                ' Headings built for OT forms are never marked mandatory, whatever their first
                ' field says.
                l_dtr_seccion.Item("obligatorio") = False
                l_bool_existe = False

                For Each dr As DataRow In l_arr_orden
                    If dr.Item(3) = l_dtr_seccion.Item(3) Then
                        l_bool_existe = True
                        Exit For
                    End If
                Next

                If Not l_bool_existe Then l_arr_orden.Add(l_dtr_seccion)
            End If
        Next

        ' Clone copies only the schema. Rows reach the output only through the loop below, so rows
        ' with no matching heading are left out, such as leading section-0 rows or non-numeric
        ' section ids.
        Dim l_dtt_Salida As DataTable = p_dtt.Clone()


        For Each l_dtw_seccion As DataRow In l_arr_orden
            For Each l_dtw_campo As DataRow In p_dtt.Rows
                If IsNumeric(l_dtw_campo.Item("cat_atributo_id_seccionatributo")) Then
                    If l_dtw_seccion.Item("id_atributo") = l_dtw_campo.Item("cat_atributo_id_seccionatributo") Then
                        l_dtt_Salida.Rows.Add(l_dtt_Salida.NewRow())
                        l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("cat_atributo_atributo") = l_dtw_seccion("cat_atributo_atributo")
                        l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("obligatorio") = False

                        ' All rows of the section are copied in one go when its first row is met,
                        ' and Exit For then moves on to the next heading. Columns not listed here
                        ' stay null in the output.
                        Dim l_arr_drr = p_dtt.Select(" cat_atributo_id_seccionAtributo =" & l_dtw_campo.Item("cat_atributo_id_seccionatributo"), " orden_secciones asc ")
                        For Each ll As DataRow In l_arr_drr
                            l_dtt_Salida.Rows.Add(l_dtt_Salida.NewRow())
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("pruebaCheckList_atributo") = ll("pruebaCheckList_atributo")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("cat_atributo_id_tipoAtributo") = ll("cat_atributo_id_tipoAtributo")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("cat_atributo_id_seccionAtributo") = ll("cat_atributo_id_seccionAtributo")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("id_atributo") = ll("id_atributo")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("cat_atributo_atributo") = ll("cat_atributo_atributo")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("ordenSeccion") = ll("ordenSeccion")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("valor") = ll("valor")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("id_opcionatributo") = ll("id_opcionatributo")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("obligatorio") = ll("obligatorio")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("active") = ll("active")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("orden") = ll("orden")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("valordefecto") = ll("valordefecto")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("orden_secciones") = ll("orden_secciones")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("id") = ll("id")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("fechaToma") = ll("fechaToma")
                            l_dtt_Salida.Rows(l_dtt_Salida.Rows.Count - 1)("atributo") = ll("atributo")
                        Next
                        Exit For
                    End If
                End If
            Next
        Next
        ' The caller's reference now points at the new table, and the input table is left as it
        ' was.
        p_dtt = l_dtt_Salida
    End Sub

    ''' <summary>
    ''' Returns the document id of the newest matching support traceability record, or -1 when none
    ''' is found or the id is not positive. It excludes records of traceability type 3, keeps only
    ''' documents of subtypes 14 and 15, and drops documents in state CAN or CER.
    ''' </summary>
    Public Shared Function f_int_equipoEnSoporte(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As Integer
        Dim l_dtt_equipos As DataTable, l_int_idDocumento As Integer = -1
        If p_int_idEquipo > 0 Then
            l_dtt_equipos = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & 3 & " and id_equipo=" & p_int_idEquipo & " and id_documento in (select id from view_doc_documento where id_subtipodocumento in(" & 14 & "," & 15 & ") and doc_estadotipodocumento_estadotipodocumento_codigo NOT in ('CAN','CER')) and esSoporte=1", "fecha_ff desc", "id,id_documento,esSoporte,fecha_ff", p_str_eid)
            If l_dtt_equipos.Rows.Count > 0 Then
                l_int_idDocumento = l_dtt_equipos.Rows(0).Item("id_documento")
            End If
        End If
        Return l_int_idDocumento
    End Function

    ''' <summary>
    ''' horometro starts as null and posicion as a blank. They are only filled when the parent
    ''' catalog item handles an hour meter.
    ''' </summary>
    Public Shared Function f_dtt_subEquipos(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As DataTable
        Dim l_dtt_subEquipos As DataTable = equ_equipo.f_dttequ_equipos("id_equipo=" & p_int_idEquipo, "id_sistema,equipo", "id,id_sistema,equipo,equipo_serial as serial,cat_sistema_sistema as sistema,null as horometro,[equ_equipo_padre_id_catalogo.equipo] as Id_catalogoPadre,[equ_equipo_padre_horometroActual] as horometroActual,' ' as posicion", p_str_eid)
        Dim l_dtv_trazabilidad As DataView
        ' The catalog id is read from the first child only. Every row shares the same parent, so
        ' each row carries the same value.
        If l_dtt_subEquipos.Rows.Count > 0 AndAlso f_bol_manejaHorometro(l_dtt_subEquipos.Rows(0).Item("Id_catalogoPadre")) Then
            l_dtv_trazabilidad = New DataView(equ_trazabilidad.f_dttequ_trazabilidades("id_equipo_padre=" & p_int_idEquipo & " and id_tipotrazabilidad=" & 4, "fecha_ff desc", "id,id_equipo,horometro,(select top 1 posicion   from cat_posicion where id_equipo=[equ_equipo_id_catalogo.equipo]  )as cat_posicion_posicion ", p_str_eid))
            For Each l_dtr_subEquipo As DataRow In l_dtt_subEquipos.Rows
                l_dtv_trazabilidad.RowFilter = "id_equipo=" & l_dtr_subEquipo.Item("id")
                If l_dtv_trazabilidad.Count > 0 Then
                    ' The newest type-4 record per child gives the meter reading at that point.
                    ' Example: the parent is now at 1500 and the record shows 1200, so the child
                    ' gets 300.
                    l_dtr_subEquipo.Item("horometro") = l_dtr_subEquipo.Item("horometroActual") - l_dtv_trazabilidad(0).Item("horometro")
                    l_dtr_subEquipo.Item("posicion") = l_dtv_trazabilidad(0).Item("cat_posicion_posicion")
                End If
            Next
        End If
        Return l_dtt_subEquipos
    End Function

    ''' <summary>
    ''' The checks run in a fixed order and the first hit wins, so an item both on loan and reserved
    ''' reports the loan. An empty string means no blocking state was found.
    ''' </summary>
    Public Shared Function f_str_equipoAptoMontar(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As String
        If f_int_equipoEnSoporte(p_int_idEquipo, p_str_eid) > 0 Then
            Return enu_estadoEquipo.equipoEnSoporte.ToString
        End If
        If f_int_idPrestamo(p_int_idEquipo, p_str_eid) > 0 Then
            Return enu_estadoEquipo.equipoEnPrestamo.ToString
        End If
        ' Reservation and rental are tested with <> 0, so negative returns also count. Support,
        ' loan and mounting need a positive id.
        If f_int_equipoReservado(p_int_idEquipo, p_str_eid) <> 0 Then
            Return enu_estadoEquipo.reservado.ToString
        End If
        If f_int_alquilerDelEquipo(p_int_idEquipo, p_str_eid) <> 0 Then
            Return enu_estadoEquipo.equipoEnAlquiler.ToString
        End If
        If f_int_idEquipoEnMontaje(p_int_idEquipo, p_str_eid) > 0 Then
            Return enu_estadoEquipo.equipoEnMontaje.ToString
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Uses the equipment's current hour-meter cycle, as found by f_int_idCicloActual.
    ''' </summary>
    Public Shared Function f_str_horometroValido(ByVal p_dbl_horometro As Double, ByVal p_int_idEquipo As Integer, ByVal p_dat_fechaLectura As Date) As String
        Return f_str_horometroValido(p_dbl_horometro, p_int_idEquipo, p_dat_fechaLectura, f_int_idCicloActual(p_int_idEquipo))
    End Function

    ''' <summary>
    ''' Cycles are sorted by nciclo ascending, so the last row has the highest number. Returns 0
    ''' when the equipment has no cycles. An empty eid is passed.
    ''' </summary>
    Public Shared Function f_int_idCicloActual(ByVal p_int_idEquipo As Integer) As Integer
        Dim l_int_idCicloHorometro As Integer = 0
        Dim l_dtt_ciclohorometro As DataTable = capadatos.samm_datos.equ_cicloHorometro.f_dttequ_cicloHorometros("id_equipo=" & p_int_idEquipo, "nciclo", "id,nciclo", "")

        If l_dtt_ciclohorometro.Rows.Count > 0 Then
            l_int_idCicloHorometro = l_dtt_ciclohorometro.Rows(l_dtt_ciclohorometro.Rows.Count - 1).Item("id")
        End If
        Return l_int_idCicloHorometro
    End Function

    ''' <summary>
    ''' Loads the catalog record for the given catalog id and returns its hour-meter flag.
    ''' </summary>
    Public Shared Function f_bol_manejaHorometro(ByVal p_int_idCatEquipo As Integer) As Boolean
        Dim l_catEquipo As New capadatos.samm_datos.cat_catalogo_equipo(p_int_idCatEquipo, -1)
        Return l_catEquipo.a_bol_manejaHorometro
    End Function

    ''' <summary>
    ''' With p_bol_pendientes True, returns equipment that the campaign still has to serve.
    ''' Otherwise it returns the equipment already attended, as listed by equ_campana.
    ''' </summary>
    Public Shared Function f_dtt_equiposCampana(ByVal p_id_campana As Integer, ByVal p_bol_pendientes As Boolean, ByVal p_str_eid As String, Optional ByVal p_str_ids_tercero As String = "") As DataTable
        Dim l_str_condicion As String
        If p_bol_pendientes Then
            l_str_condicion = "[id_catalogo.equipo] in (select [id_catalogo.equipo] from [cat_catalogo.equipo_catalogo.tempario] where [id_catalogo.tempario] in (select [id_catalogo.tempario] from equ_campana where id = " & p_id_campana & "))"
            ' Everything except digits, commas and spaces is stripped before the list is placed
            ' into the IN clause.
            If p_str_ids_tercero <> "" Then l_str_condicion &= " and id_tercero in (" & Regex.Replace(p_str_ids_tercero, "[^0-9, ]", "") & ")"
            ' An item is excluded if it has any active work order linked through an active
            ' campaign link. The subquery does not restrict this to the current campaign.
            l_str_condicion &= " and id not in (select id_equipo from [doc_documento.ot] ot, [equ_campana_documento.OT] COT where OT.id=COT.[id_documento.ot] and COT.active=1 and OT.active=1)"
            Return equ_equipo.f_dttequ_equipos(l_str_condicion, "equipo,ter_tercero_tercero", "id,equipo,ter_tercero_tercero,equipo_serial,ter_sucursal_sucursal,cat_versionEquipo_versionequipo,VencimientoGarantiaDistribuidor_ff,garantiaCancelada", p_str_eid)
        Else
            Return equ_campana.f_dttequ_equiposAtendidos(p_id_campana, p_str_eid)
        End If
    End Function

    Public Shared Function f_bln_enContrato(ByVal p_obj_equipo As capadatos.samm_datos.equ_equipo, Optional ByRef p_dtt_contratos As DataTable = Nothing) As Boolean
        Return f_bln_enContrato(p_obj_equipo.a_int_id, p_obj_equipo.f_str_getEid, p_dtt_contratos)
    End Function

    ''' <summary>
    ''' Only contracts in force right now count.
    ''' </summary>
    Public Shared Function f_bln_enContrato(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String, Optional ByRef p_dtt_contratos As DataTable = Nothing) As Boolean
        ' dateadd(day,1,...) makes the end date inclusive. A contract ending on the 10th compares
        ' against midnight of the 11th, so it still matches all through the 10th.
        Dim l_dtt_contrato As DataTable = capadatos.samm_datos.cnt_contratoEquipo.f_dttcnt_contratoEquipos("id_equipo=" & p_int_idEquipo & " and cnt_contrato_fechaInicio_ff<=" & capadatos.samm_datos.Quavavan.f_str_fechaBD(Now) & " and dateadd(day,1,cnt_contrato_fechaFin_ff)>" & capadatos.samm_datos.Quavavan.f_str_fechaBD(Now), "", "id_contrato,cnt_contrato_contrato as contrato,cnt_contrato_id_tipoServicio,id_equipo,(select top 1 tipocontrato from cnt_tipocontrato  ctc where ctc.active=1 and  ctc.id= cnt_contrato_id_tipocontrato)as tipocontrato,cnt_contrato_condiciones,(select top 1 cntr.tiempolimite from cnt_tiemporespuesta cntr where cntr.active=1 and cntr.id_contrato=view_cnt_contratoequipo.id_contrato )as tiempolimite", p_str_eid)
        If l_dtt_contrato.Rows.Count > 0 Then
            ' The ByRef table is only assigned when contracts are found. On False, the caller's
            ' variable is left as it was.
            p_dtt_contratos = l_dtt_contrato
            Return True
        Else
            Return False
        End If
    End Function


#Region "Metodos ensamblaje"
    ''' <summary>
    ''' Returns "" when mounting p_int_idEquipo under p_int_idEquipo_Padre passes both tree checks,
    ''' otherwise the equipoEnMontaje state name. The parent-side check only runs once the
    ''' child-side check has passed.
    ''' </summary>
    Public Shared Function f_str_validarMontaje(ByVal p_int_idEquipo As Integer, ByVal p_int_idEquipo_Padre As Integer, ByVal p_eid As String) As String
        Dim l_str_esValido As String = ""
        If f_bol_validarAgregacionHijo(p_int_idEquipo, p_int_idEquipo_Padre, p_eid) Then
            If f_bol_validarAgregacionPadre(p_int_idEquipo, p_int_idEquipo_Padre, p_eid) Then

            Else
                l_str_esValido = enu_estadoEquipo.equipoEnMontaje.ToString
            End If
        Else
            l_str_esValido = enu_estadoEquipo.equipoEnMontaje.ToString
        End If
        Return l_str_esValido
    End Function

    ''' <summary>
    ''' Walks down from p_int_padre through every descendant. It returns False as soon as
    ''' p_int_actual is found among them, or as soon as an item is listed as a child of itself.
    ''' </summary>
    Private Shared Function f_bol_validarAgregacionHijo(ByVal p_int_actual As Integer, ByVal p_int_padre As Integer, ByVal p_eid As String) As Boolean
        Dim l_dtt_equiposHijo As DataTable
        l_dtt_equiposHijo = equ_equipo.f_dttequ_equipos("[id_equipo]=" & p_int_padre, "", "id", p_eid)
        For Each l_drw_equipoHijo As DataRow In l_dtt_equiposHijo.Rows
            If l_drw_equipoHijo.Item("id") = p_int_padre Then
                Return False
            End If
            If p_int_actual = l_drw_equipoHijo.Item("id") Then
                Return False
            End If
            ' The recursion goes one query per level, and any False from a deeper level ends the
            ' whole walk.
            If Not f_bol_validarAgregacionHijo(p_int_actual, l_drw_equipoHijo.Item("id"), p_eid) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Called with the proposed parent as p_int_hijo. Each step reads that item's own parent
    ''' through id_equipo and climbs upward. It returns False when p_int_actual is already an
    ''' ancestor, since mounting it would place it below itself, or when an item is its own parent.
    ''' </summary>
    Private Shared Function f_bol_validarAgregacionPadre(ByVal p_int_actual As Integer, ByVal p_int_hijo As Integer, ByVal p_eid As String) As Boolean
        Dim l_dtt_equiposHijo As DataTable
        ' Filtering by id gives at most the one row of that item, so the loop follows a single
        ' chain of parents.
        l_dtt_equiposHijo = equ_equipo.f_dttequ_equipos("[id]=" & p_int_hijo, "", "id_equipo", p_eid)
        For Each l_drw_equipoPadre As DataRow In l_dtt_equiposHijo.Rows
            If l_drw_equipoPadre.Item("id_equipo") = p_int_hijo Then
                Return False
            End If
            If p_int_actual = l_drw_equipoPadre.Item("id_equipo") Then
                Return False
            End If
            If Not f_bol_validarAgregacionPadre(p_int_actual, l_drw_equipoPadre.Item("id_equipo"), p_eid) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

End Class
