' Saves a batch of equipment attribute values for one technical report and document, after first
' recording an hour-meter reading. With a reading dated after 1 Jan 1900, it updates the hour
' meter through the newest matching traceability record when one exists. Otherwise it registers
' the reading through the report's first programming entry. A date on or before 1900 returns
' "verificarInformacion" and writes no attribute rows. Then each row of the variables table
' becomes an equ_equipoAtributo that is inserted or updated, and the concatenated results are
' returned.
Imports capadatos.samm_datos
Public Class Variables

    Public Function f_str_registrarVariables(ByVal variables As DataTable, ByVal id_equipo As Integer, ByVal id_reporteTecnico As Integer, ByVal id_documento As Integer, _
                                              ByVal horometro As Double, ByVal fecha As DateTime, _
                                              ByVal id_usuario As Integer, ByVal eid As String, ByVal uid As String) As String
        Dim equ_equipoAtributo As equ_equipoAtributo
        ' The report is loaded by id, and its a_int_id feeds both the traceability filter and
        ' every attribute row below.
        Dim rte As ort_reporteTecnico = New ort_reporteTecnico(id_reporteTecnico, id_usuario)
        Const tieneHorometro As Boolean = True
        Dim dtt_trazas As DataTable
        Dim doc_documento_ot As doc_documento_ot
        doc_documento_ot = New doc_documento_ot(id_documento, id_usuario)
        Dim est_equipo As Integer = 0
        If tieneHorometro Then
            ' A date on or before 1 Jan 1900 leaves through the Else branch before any attribute
            ' is saved.
            If IsNumeric(horometro) AndAlso fecha > #1/1/1900# Then

                ' Fetches at most one traceability row for this report and equipment, excluding
                ' noTurno entries, newest fecha_ff first.
                dtt_trazas = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & enu_tipoTraza.noTurno & " and id_reporteTecnico=" & rte.a_int_id & "and id_equipo=" & id_equipo, "fecha_ff desc", "top 1 id,id_equipo,fecha_ff,horometro", "")
                ' A reading of zero or less fails here and in the ElseIf, so no hour meter is
                ' recorded, but the attribute rows are still saved; for example, horometro 0 with
                ' a valid date skips straight to the loop.
                If dtt_trazas.Rows.Count > 0 AndAlso horometro > 0 AndAlso fecha > #1/1/1900# Then
                    ' The equipment id and trace id come from the found row, and est_equipo is
                    ' still 0 at this point.
                    Equipo.f_str_actualizarHorometro(dtt_trazas.Rows(0).Item("id_equipo"), dtt_trazas.Rows(0).Item("id"), horometro, fecha, _
                                                                id_usuario, enu_tipoTraza.noTurno, "", id_documento, 0, est_equipo)
                ElseIf horometro > 0 AndAlso fecha <> "01/01/0001 00:00" Then
                    Dim programacion As ort_programacion
                    Dim dtt As DataTable
                    ' With no prior trace, the report's programming rows are queried for the eid
                    ' context, and only the first one is used.
                    dtt = ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & id_reporteTecnico, "", "id", eid)
                    ' If the report has no programming entry, the reading is not recorded anywhere
                    ' and execution continues to the attributes.
                    If dtt.Rows.Count > 0 Then
                        programacion = New ort_programacion(dtt.Rows(0).Item("id"), id_usuario)
                        Reporte.f_str_registraHorometro(programacion, id_equipo, horometro, fecha, id_usuario, eid, uid)
                    End If
                End If

            Else
                Return "verificarInformacion"
            End If
        Else
            dtt_trazas = equ_trazabilidad.f_dttequ_trazabilidades("id_tipoTrazabilidad<>" & enu_tipoTraza.noTurno & " and id_reporteTecnico=" & rte.a_int_id & "and id_equipo=" & id_equipo, "fecha_ff desc", "top 1 id,id_equipo,fecha_ff,horometro", "")
            Dim eqo As equ_equipo = New equ_equipo(id_equipo, id_usuario)
            If est_equipo <> eqo.a_int_id_estadoEquipo Then
                Dim trazabilidad As equ_trazabilidad = New equ_trazabilidad(id_usuario)
                eqo.a_int_id_estadoEquipo = est_equipo
                With trazabilidad
                    .a_dat_fecha_ff = fecha
                    .a_int_id_equipo = eqo.a_int_id
                    .a_int_id_estadoEquipo = est_equipo
                    .a_int_id_reporteTecnico = id_reporteTecnico
                    .a_int_id_tipoTrazabilidad = enu_tipoTraza.noTurno
                End With
                Equipo.f_str_regMovimiento(trazabilidad, eqo, uid, eid)
            End If
        End If
        ' Collects the text each insert or update returns, in row order.
        Dim str_valor As String = ""

        ' Every row must supply "atributo" and "equipoAtributo" columns; an empty table makes the
        ' function return an empty string.
        For Each rows As DataRow In variables.Rows
            equ_equipoAtributo = New equ_equipoAtributo(0, id_usuario)
            equ_equipoAtributo.a_dat_fecha_ff = fecha
            equ_equipoAtributo.a_int_id_atributo = rows("atributo")
            equ_equipoAtributo.a_int_id_equipo = id_equipo
            ' Links each value to the loaded report and document ids, not directly to the
            ' parameters.
            equ_equipoAtributo.a_int_id_reporteTecnico = rte.a_int_id
            equ_equipoAtributo.a_int_id_documento_ot = doc_documento_ot.a_int_id
            equ_equipoAtributo.a_str_equipoAtributo = rows("equipoAtributo")
            ' An id of 0 after construction selects insert, which needs uid and eid; any other id
            ' selects update.
            If equ_equipoAtributo.a_int_id = 0 Then
                str_valor = str_valor & equ_equipoAtributo.f_strInsertar(uid, eid)
            Else
                str_valor = str_valor & equ_equipoAtributo.f_strActualizar()
            End If

        Next

        Return str_valor
    End Function
End Class
