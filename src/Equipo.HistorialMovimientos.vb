' Handles an equipment record's hour-meter readings, its component tree, its movement history
' between client branches and the mount traces tied to a document, all through the data layer's
' equipment and trace classes. Deleting a reading depends on the last-reading check and on the
' latest-reading lookup, which together keep the equipment's current meter in line with its active
' traces. Movement history turns ordered traces into origin-to-destination rows, and the public
' overloads reach it for one equipment or for a whole table of components. Document mount traces
' are rebuilt by deactivating the document's earlier type-3 traces before inserting a new chain
' that climbs from the component through each parent found at the document date.
Partial Public Class Equipo
    ''' <summary>
    ''' Returns True when no active trace of any type except 3, in the equipment's newest active
    ''' hour-meter cycle, has a reading strictly greater than p_dbl_horometro. A trace equal to the
    ''' given value still counts as the last. The declared type is Object, but the value is always a
    ''' Boolean.
    ''' </summary>
    Public Shared Function f_bln_esUltimoHorometro(ByVal p_obj_equipo As capadatos.samm_datos.equ_equipo, _
                                                   ByVal p_dbl_horometro As Double) As Object
        Dim bln_esUltimoHorometro As Boolean
        'Verifica que no exista otro horometro posterior al que se inicio
        Dim dtt_horometros As DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                                    "active=1 and id_tipoTrazabilidad<>" & _
                                                    3 & _
                                                    " and id_ciclohorometro =isnull((select max(id) from equ_cicloHorometro " & _
                                                    "where active=1 and id_equipo=" & _
                                                    p_obj_equipo.a_int_id & "),0) and horometro> " & p_dbl_horometro.ToString.Replace(",", ".") & _
                                                    " and id_equipo >0 and  id_equipo=" & p_obj_equipo.a_int_id, _
                                                    "1", _
                                                    "count(*)", p_obj_equipo.f_str_getEid)
        ' Defaults to True so that an empty result table counts as "no later reading".
        bln_esUltimoHorometro = True
        If dtt_horometros.Rows.Count > 0 Then
            ' The single column holds the count(*) value, so only a count of zero keeps the
            ' reading as the last one.
            bln_esUltimoHorometro = dtt_horometros.Rows(0).Item(0) = 0
        End If
        Return bln_esUltimoHorometro
    End Function

    ''' <summary>
    ''' Builds a flat table of the equipment and every descendant, depth first, tagging each row
    ''' with its depth in "nivel". For example, with a start level of 1, equipment 10 with children
    ''' 11 and 12, where 11 has child 13, gives the order 10(1), 11(2), 13(3), 12(2). The child
    ''' order follows what the data layer returns for each id_equipo query.
    ''' </summary>
    Public Shared Function f_dtt_componentesEquipos(ByVal p_int_idEquipo As Integer, _
                                                    ByVal p_int_nivel As Integer, ByVal p_str_campos As String) As DataTable
        Dim obj_equipo As New capadatos.samm_datos.equ_equipo(p_int_idEquipo, 1)
        Dim dtt_equipos As DataTable
        dtt_equipos = capadatos.samm_datos.equ_equipo.f_dttequ_equipos("id=" & obj_equipo.a_int_id, "", p_str_campos, "")
        ' "nivel" is added without a type, so it is a String column and the level is stored as
        ' text.
        dtt_equipos.Columns.Add("nivel")
        ' The first branch needs a positive id and a matching row. Otherwise the root row is read
        ' through an explicit join with the equipment catalog, which returns only the id, name,
        ' catalog name and catalog id columns.
        If p_int_idEquipo > 0 And dtt_equipos.Rows.Count > 0 Then
            dtt_equipos.Rows(0).Item("nivel") = p_int_nivel
            ' Children are the equipment rows whose id_equipo points at this one. Each child's
            ' subtree is built recursively one level deeper and merged into this table after the
            ' parent row.
            Dim dtt_equ As DataTable = capadatos.samm_datos.equ_equipo.f_dttequ_equipos("id_equipo=" & obj_equipo.a_int_id, "", p_str_campos, "")
            For Each dtr_equ As DataRow In dtt_equ.Rows
                dtt_equipos.Merge(f_dtt_componentesEquipos(dtr_equ("id"), p_int_nivel + 1, p_str_campos))
            Next
        Else
            dtt_equipos = capadatos.samm_datos.tablas.f_dtt_tablasQUAVAVAN("[equ_equipo] equ inner join [cat_catalogo.equipo] cat_equ on equ.[id_catalogo.equipo]=cat_equ.id", _
                                                                "equ.id as id ,equ.equipo as equipo,cat_equ.[catalogo.equipo] as catalogo,equ.[id_catalogo.equipo] as id_catalogo", _
                                                                "equ.id= " & obj_equipo.a_int_id)
            dtt_equipos.Columns.Add("nivel")
            ' Assumes the join returned at least one row for this id.
            dtt_equipos.Rows(0).Item("nivel") = p_int_nivel
            Dim dtt_equ As DataTable = capadatos.samm_datos.equ_equipo.f_dttequ_equipos("id_equipo=" & obj_equipo.a_int_id, "", p_str_campos, "")
            For Each dtr_equ As DataRow In dtt_equ.Rows
                dtt_equipos.Merge(f_dtt_componentesEquipos(dtr_equ("id"), p_int_nivel + 1, p_str_campos))
            Next
        End If
        Return dtt_equipos
    End Function

    ''' <summary>
    ''' Deactivates a trace and, when that trace holds the equipment's latest reading, moves the
    ''' equipment's current meter and last-reading date back to the newest remaining active reading.
    ''' Returns the data layer's result text, or "horometroNoEliminable" when the last reading
    ''' cannot be removed.
    ''' </summary>
    Public Shared Function f_str_eliminarTraza(ByVal p_id_traza As Integer, _
                                               ByVal p_int_idEquipo As Integer, _
                                               ByVal p_int_usuarioActual As Integer) As String
        Dim obj_equipo As New capadatos.samm_datos.equ_equipo(p_int_idEquipo, p_int_usuarioActual)
        Dim obj_trazabilidad As New capadatos.samm_datos.equ_trazabilidad(p_id_traza, p_int_usuarioActual)
        Dim str_resultado As String = ""
        ' A reading that is not the last can be deactivated on its own, because the equipment's
        ' current meter does not depend on it.
        If f_bln_esUltimoHorometro(obj_equipo, obj_trazabilidad.a_dbl_horometro) Then
            ' This count has no active filter, so inactive traces also count. With a count of 1,
            ' the trace is the equipment's only one and is kept.
            Dim int_horometros As Integer = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                                    "id_tipoTrazabilidad<>" & _
                                                    3 & _
                                                    " and  id_equipo >0 and  id_equipo=" & p_int_idEquipo, _
                                                    "", _
                                                    "id", "").Rows.Count
            If int_horometros > 1 Then
                ' Deactivation must run before f_dtr_ultimoHorometro, whose query only sees active
                ' traces. Otherwise the removed reading would come back as the latest one.
                obj_trazabilidad.a_bol_active = False
                str_resultado = obj_trazabilidad.f_strActivar(Nothing)
                Dim dtr_horometro As DataRow = f_dtr_ultimoHorometro(obj_equipo.a_int_id)
                If Not dtr_horometro Is Nothing Then
                    obj_equipo.a_dbl_horometroActual = dtr_horometro("horometro")
                    obj_equipo.a_dat_ultimaLectura_fh = dtr_horometro("fecha_ff")
                    ' The equipment update result is appended to the deactivation result rather
                    ' than replacing it.
                    str_resultado &= obj_equipo.f_strActualizar(Nothing)
                Else
                    ' The trace has already been deactivated by this point, but the equipment is
                    ' left unchanged and the caller receives the not-removable code.
                    str_resultado = "horometroNoEliminable"
                End If
            Else
                str_resultado = "horometroNoEliminable"
            End If
        Else
            obj_trazabilidad.a_bol_active = False
            str_resultado = obj_trazabilidad.f_strActivar(Nothing)
        End If
        Return str_resultado
    End Function


    ''' <summary>
    ''' Returns the newest active trace of any type except 3 for the equipment, ordered by fecha_ff
    ''' and then by the higher cycle id on ties, with only the horometro and fecha_ff columns.
    ''' Returns Nothing when the equipment has no such trace.
    ''' </summary>
    Public Shared Function f_dtr_ultimoHorometro(ByVal p_int_idEquipo As Integer) As DataRow
        Dim dtt_horometros As DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                                     "active=1 and id_tipoTrazabilidad<>" & _
                                                     3 & _
                                                     " and id_equipo >0 and  id_equipo=" & p_int_idEquipo, _
                                                     "fecha_ff desc,id_cicloHorometro desc", _
                                                     "horometro,fecha_ff", "")
        If dtt_horometros.Rows.Count > 0 Then
            Return dtt_horometros.Rows(0)
        Else
            Return Nothing
        End If
    End Function

    Private Shared Function f_dtt_movimientoEquipoNOUSAR(ByVal p_int_idEquipo As Integer) As DataTable
        Dim str_uidEquipo = "01"
        Dim dtt_sucursales As DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                                        "id_tipotrazabilidad in (4,5) and fecha_ff>'1/1/1900' and id_equipo=" & p_int_idEquipo & " and id_sucursal>0 and id_tercero > 0", _
                                                         "id_tercero,id_sucursal", _
                                                        "distinct id_tercero,id_sucursal", str_uidEquipo)
        Dim dtt_movimiento As New DataTable
        dtt_movimiento.Columns.Add("id_", GetType(String))
        dtt_movimiento.Columns.Add("origen", GetType(String))
        dtt_movimiento.Columns.Add("destino", GetType(String))
        dtt_movimiento.Columns.Add("equipo", GetType(String))
        dtt_movimiento.Columns.Add("fecha", GetType(String))
        dtt_movimiento.Columns.Add("fecha_ff", GetType(String))
        dtt_movimiento.Columns.Add("dias", GetType(String))
        Dim dtr_movimiento As DataRow = Nothing
        If dtt_sucursales.Rows.Count > 1 Then
            Dim dtt_trazabilidades As DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                                       "id_tipotrazabilidad in (4,5) and fecha_ff>'1/1/1900' and  id_equipo >0 and id_equipo=" & p_int_idEquipo & "and id_sucursal>0 and id_tercero>0", _
                                                        "fecha_ff,id_tipotrazabilidad desc,id", _
                                                       "id_equipo as id_,fecha_ff,id_tercero,id_sucursal,ter_tercero_tercero_nombrecorto,ter_sucursal_sucursal,equ_equipo_padre_equipo", str_uidEquipo)
            If dtt_trazabilidades.Rows.Count > 0 Then
                Dim int_id_sucursalBD As Integer = -1
                Dim int_id_terceroBD As Integer = -1
                Dim int_dias As Integer = 0
                Dim bln_esVacio As Boolean = True
                For Each dtr_trazabilidad As DataRow In dtt_trazabilidades.Rows
                    If dtr_trazabilidad("id_sucursal") <> int_id_sucursalBD OrElse dtr_trazabilidad("id_tercero") <> int_id_terceroBD Then
                        int_id_sucursalBD = dtr_trazabilidad("id_sucursal")
                        int_id_terceroBD = dtr_trazabilidad("id_tercero")
                        If bln_esVacio Then
                            dtr_movimiento = dtt_movimiento.NewRow
                            dtr_movimiento.Item("origen") = dtr_trazabilidad("ter_tercero_tercero_nombrecorto") & "  " & dtr_trazabilidad("ter_sucursal_sucursal")
                            dtr_movimiento.Item("equipo") = dtr_trazabilidad("equ_equipo_padre_equipo")
                            dtr_movimiento.Item("destino") = ""
                            dtr_movimiento.Item("fecha") = ""
                            dtr_movimiento.Item("fecha_ff") = dtr_trazabilidad("fecha_ff").ToString
                            dtr_movimiento.Item("dias") = ""
                            dtr_movimiento.Item("id_") = dtr_trazabilidad("id_")
                            bln_esVacio = False
                        Else
                            dtr_movimiento.Item("destino") = dtr_trazabilidad("ter_tercero_tercero_nombrecorto") & "  " & dtr_trazabilidad("ter_sucursal_sucursal")
                            dtr_movimiento.Item("fecha") = dtr_trazabilidad("fecha_ff").ToString
                            dtr_movimiento.Item("dias") = DateDiff(DateInterval.Day, _
                                                        dtr_movimiento.Item("fecha_ff"), _
                                                        dtr_trazabilidad("fecha_ff"))
                            int_dias += 1
                            dtt_movimiento.Rows.Add(dtr_movimiento)
                            dtr_movimiento = dtt_movimiento.NewRow
                            dtr_movimiento.Item("origen") = dtr_trazabilidad("ter_tercero_tercero_nombrecorto") & "  " & dtr_trazabilidad("ter_sucursal_sucursal")
                            dtr_movimiento.Item("equipo") = dtr_trazabilidad("equ_equipo_padre_equipo")
                            dtr_movimiento.Item("destino") = ""
                            dtr_movimiento.Item("fecha") = ""
                            dtr_movimiento.Item("fecha_ff") = dtr_trazabilidad("fecha_ff").ToString
                            dtr_movimiento.Item("dias") = ""
                            dtr_movimiento.Item("id_") = dtr_trazabilidad("id_")
                        End If
                    End If
                Next
            End If
        End If
        Return dtt_movimiento
    End Function
    ''' <summary>
    ''' Turns the equipment's traces, ordered by date, type name and id, into one row per change of
    ''' location. A location is the pair of client (tercero) and branch (sucursal), plus the parent
    ''' equipment when p_bln_tenerEnCuentaCambioPadre is True. Each finished row holds the origin,
    ''' the destination, both dates, the days between them and the trace ids involved.
    ''' </summary>
    Private Shared Function f_dtt_movimientoEquipo(ByVal p_int_idEquipo As Integer, _
                                                   ByVal p_bln_tenerEnCuentaCambioPadre As Boolean) As DataTable
        ' The same fixed uid is passed to both trace queries.
        Dim str_uidEquipo = "01"
        ' Lists the distinct locations the equipment has been in. When that list has only one
        ' entry, there can be no movement, and the table is returned with its columns and no rows.
        Dim dtt_sucursales As DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                                        "fecha_ff>'1/1/1900' and id_equipo=" & p_int_idEquipo & " and id_sucursal>0 and id_tercero > 0", _
                                                         "id_tercero,id_sucursal" & IIf(p_bln_tenerEnCuentaCambioPadre, ",id_equipo_padre", ""), _
                                                        "distinct id_tercero,id_sucursal" & IIf(p_bln_tenerEnCuentaCambioPadre, ",id_equipo_padre", ""), str_uidEquipo)
        Dim dtt_movimiento As New DataTable
        dtt_movimiento.Columns.Add("id_", GetType(Integer))
        dtt_movimiento.Columns.Add("idTraza", GetType(Integer))
        dtt_movimiento.Columns.Add("idDocumento", GetType(Integer))
        dtt_movimiento.Columns.Add("documento", GetType(String))
        dtt_movimiento.Columns.Add("origen", GetType(String))
        dtt_movimiento.Columns.Add("destino", GetType(String))
        dtt_movimiento.Columns.Add("equipo", GetType(String))
        dtt_movimiento.Columns.Add("equipoDestino", GetType(String))
        dtt_movimiento.Columns.Add("fecha", GetType(String))
        dtt_movimiento.Columns.Add("fecha_ff", GetType(String))
        dtt_movimiento.Columns.Add("dias", GetType(String))
        dtt_movimiento.Columns.Add("trazas", GetType(String))
        Dim dtr_movimiento As DataRow = Nothing
        If dtt_sucursales.Rows.Count > 1 Then
            Dim dtt_trazabilidades As DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                                       "fecha_ff>'1/1/1900' and id_tipotrazabilidad not in (0,3) and id_equipo=" & p_int_idEquipo & _
                                                       "and id_sucursal>0 and id_tercero>0", _
                                                       "fecha_ff,equ_tipotrazabilidad_tipotrazabilidad,id", _
                                                       "id as idTraza, id_documento as idDocumento,doc_documento_prefijo,doc_documento_documento_numero, id_equipo as id_,id_equipo_padre, fecha_ff,id_tercero,id_sucursal,ter_tercero_tercero_nombrecorto,ter_sucursal_sucursal,equ_equipo_padre_equipo,fechaCreacion", str_uidEquipo)
            If dtt_trazabilidades.Rows.Count > 0 Then
                ' The -1 starting values match no real id, so the first trace always opens a
                ' segment.
                Dim int_id_sucursalBD As Integer = -1
                Dim int_id_terceroBD As Integer = -1
                Dim int_id_equipoPadreBD As Integer = -1
                Dim bln_esVacio As Boolean = True
                For Each dtr_trazabilidad As DataRow In dtt_trazabilidades.Rows
                    Dim bln_esOtro As Boolean
                    If dtr_trazabilidad("id_sucursal") <> int_id_sucursalBD OrElse dtr_trazabilidad("id_tercero") <> int_id_terceroBD Then
                        bln_esOtro = True
                    Else
                        ' A parent change alone starts a new segment only when the flag is set.
                        ' Without the flag, int_id_equipoPadreBD stays at -1 and is never
                        ' compared.
                        If p_bln_tenerEnCuentaCambioPadre And dtr_trazabilidad("id_equipo_padre") <> int_id_equipoPadreBD Then
                            bln_esOtro = True
                        Else
                            bln_esOtro = False
                        End If
                    End If
                    If bln_esOtro Then
                        int_id_sucursalBD = dtr_trazabilidad("id_sucursal")
                        int_id_terceroBD = dtr_trazabilidad("id_tercero")
                        If p_bln_tenerEnCuentaCambioPadre Then
                            int_id_equipoPadreBD = dtr_trazabilidad("id_equipo_padre")
                        End If
                        ' The first trace only opens a pending row with its origin, start date and
                        ' first trace id. Nothing is added to the table yet.
                        If bln_esVacio Then
                            dtr_movimiento = dtt_movimiento.NewRow
                            dtr_movimiento.Item("origen") = dtr_trazabilidad("ter_tercero_tercero_nombrecorto") & "  " & dtr_trazabilidad("ter_sucursal_sucursal")
                            dtr_movimiento.Item("equipo") = dtr_trazabilidad("equ_equipo_padre_equipo")
                            dtr_movimiento.Item("destino") = ""
                            dtr_movimiento.Item("fecha") = ""
                            dtr_movimiento.Item("fecha_ff") = dtr_trazabilidad("fecha_ff").ToString
                            dtr_movimiento.Item("dias") = ""
                            dtr_movimiento.Item("id_") = dtr_trazabilidad("id_")
                            dtr_movimiento.Item("trazas") &= dtr_trazabilidad("idTraza") & ","
                            bln_esVacio = False
                        Else
                            ' A location change closes the pending row. The destination, document
                            ' and destination parent come from this trace, and "dias" is the day
                            ' difference between the two dates. For example, a trace on day 1 at
                            ' client A branch 1 followed by one on day 11 at client B branch 2
                            ' gives dias 10.
                            dtr_movimiento.Item("destino") = dtr_trazabilidad("ter_tercero_tercero_nombrecorto") & "  " & dtr_trazabilidad("ter_sucursal_sucursal")
                            dtr_movimiento.Item("idTraza") = dtr_trazabilidad("idTraza")
                            ' The closing trace's id is appended without a comma, so the finished
                            ' list reads like "7,8,9", with the closing id last.
                            dtr_movimiento.Item("trazas") &= dtr_trazabilidad("idTraza")
                            dtr_movimiento.Item("idDocumento") = dtr_trazabilidad("idDocumento")
                            ' The document label is built only for a positive document id and left
                            ' empty otherwise.
                            If (dtr_trazabilidad("idDocumento") > 0) Then
                                dtr_movimiento.Item("documento") = dtr_trazabilidad("doc_documento_prefijo") & "-" & dtr_trazabilidad("doc_documento_documento_numero")
                            End If
                            dtr_movimiento.Item("equipoDestino") = dtr_trazabilidad("equ_equipo_padre_equipo")
                            dtr_movimiento.Item("fecha") = dtr_trazabilidad("fecha_ff").ToString
                            dtr_movimiento.Item("dias") = DateDiff(DateInterval.Day, _
                                                        dtr_movimiento.Item("fecha_ff"), _
                                                        dtr_trazabilidad("fecha_ff"))
                            ' The closed row is added, and a new pending row starts at this same
                            ' trace. Its trazas is reset so the closing id is not counted twice.
                            dtt_movimiento.Rows.Add(dtr_movimiento)
                            dtr_movimiento = dtt_movimiento.NewRow
                            dtr_movimiento.Item("origen") = dtr_trazabilidad("ter_tercero_tercero_nombrecorto") & "  " & dtr_trazabilidad("ter_sucursal_sucursal")
                            dtr_movimiento.Item("equipo") = dtr_trazabilidad("equ_equipo_padre_equipo")
                            dtr_movimiento.Item("destino") = ""
                            dtr_movimiento.Item("fecha") = ""
                            dtr_movimiento.Item("trazas") = ""
                            dtr_movimiento.Item("fecha_ff") = dtr_trazabilidad("fecha_ff").ToString
                            dtr_movimiento.Item("dias") = ""
                            dtr_movimiento.Item("id_") = dtr_trazabilidad("id_")
                        End If
                    Else
                        ' A trace at the same location only adds its id to the pending row's list.
                        dtr_movimiento.Item("trazas") &= dtr_trazabilidad("idTraza") & ","
                    End If
                Next
            End If
        End If
        ' The last pending row, the one for the current location, is never added, so the table
        ' holds only finished moves.
        Return dtt_movimiento
    End Function

    ''' <summary>
    ''' Builds the movement history for every row of p_dtt_equipos, reading the equipment id from
    ''' the "id_ObjImagen" column. Parent changes always count, and all results are merged into one
    ''' table. An empty input returns a table with no columns.
    ''' </summary>
    Public Shared Function f_dtt_movimientoEquipo(ByVal p_dtt_equipos As DataTable) As DataTable
        Dim dtt_movimiento As New DataTable
        For Each dtr_componente As DataRow In p_dtt_equipos.Rows
            dtt_movimiento.Merge(f_dtt_movimientoEquipo(dtr_componente("id_ObjImagen"), True))
        Next
        Return dtt_movimiento
    End Function

    ''' <summary>
    ''' Gives one equipment's movement history, always counting parent changes as moves.
    ''' </summary>
    Public Shared Function f_dtt_movimientoEquipo(ByVal p_int_idEquipo As Integer) As DataTable
        Return f_dtt_movimientoEquipo(p_int_idEquipo, True)
    End Function

    ''' <summary>
    ''' Looks for any other equipment, meaning any id other than p_int_idActual, that already uses
    ''' the serial. Returns "equipo-tercero" from the first match, or an empty string when the
    ''' serial is free.
    ''' </summary>
    Public Shared Function f_str_validarSerial(ByVal p_int_idActual As Integer, _
                                        ByVal p_str_serial As String, _
                                        ByVal p_str_eid As String) As String
        Dim dtt_equipos As DataTable = capadatos.samm_datos.equ_equipo.f_dttequ_equipos( _
                                                    "id<> " & p_int_idActual & " and equipo_serial='" & _
                                                    Replace(p_str_serial, "'", "''") & "'", "", "id,equipo,ter_tercero_tercero as tercero", p_str_eid)
        If dtt_equipos.Rows.Count > 0 Then
            Return (dtt_equipos.Rows(0).Item("equipo") & "-" & dtt_equipos.Rows(0).Item("tercero"))
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the type-3 traces tied to a document for the equipment and its parent chain.
    ''' Earlier type-3 traces of the document are deactivated first, so repeated calls do not pile
    ''' up active traces for the same document.
    ''' </summary>
    Public Shared Function f_str_actualizarTrazabilidadDocumento(ByVal p_int_idDocumento As Integer, _
                                                   ByVal p_int_idEquipo As Integer, ByVal p_int_idSucursal As Integer, _
                                                   ByVal p_str_eid As String, _
                                                   ByVal p_str_uid As String, _
                                                   ByVal p_int_idUsuario As Integer) As String
        Dim dtt_trazabilidades As DataTable = _
            capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                        "id_documento=" & p_int_idDocumento & " and id_tipoTrazabilidad=" & _
                                        3, "", _
                                        "id,trazabilidad,fecha_ff,id_equipo,id_documento,id_equipo_padre", p_str_eid)
        Dim int_idEquipoPadre As Integer
        'Se desactivan las trazas de componentes con este documento
        Dim obj_documento As New capadatos.samm_datos.doc_documento(p_int_idDocumento, -1)
        ' The parent is resolved at the document's date from type-4 traces, so deactivating type-3
        ' traces afterwards does not change it.
        int_idEquipoPadre = f_int_idEquipoPadre(p_int_idEquipo, obj_documento.a_dat_fecha_fh, p_str_eid)
        Dim str_resultado As String = ""
        If dtt_trazabilidades.Rows.Count > 0 Then
            For Each dtr_trazabilidades As DataRow In dtt_trazabilidades.Rows
                ' Deactivation results are not collected into the returned text. Only the insert
                ' results are returned.
                capadatos.samm_datos.equ_trazabilidad.f_strActivarXID(dtr_trazabilidades("id"), "0", p_int_idUsuario, Nothing)
            Next

            str_resultado = f_str_insertarTrazaEquiposPadre(obj_documento, p_int_idEquipo, _
                                                        int_idEquipoPadre, p_str_eid, p_str_uid, p_int_idUsuario, _
                                                        p_int_idSucursal)
        Else
            str_resultado = f_str_insertarTrazaEquiposPadre(obj_documento, p_int_idEquipo, _
                                                        int_idEquipoPadre, p_str_eid, p_str_uid, p_int_idUsuario, _
                                                        p_int_idSucursal)
        End If
        Return str_resultado
    End Function

    ''' <summary>
    ''' Inserts a type-3 trace for a component and then repeats this for its parent, with the
    ''' parent's own parent found at the same document date. The climb stops at the first equipment
    ''' that is not a component, or when the parent id is 0. The returned text joins every insert
    ''' result in order, from the component upward.
    ''' </summary>
    Private Shared Function f_str_insertarTrazaEquiposPadre(ByVal p_obj_documento As capadatos.samm_datos.doc_documento, _
                                                           ByVal p_int_idEquipo As Integer, _
                                                           ByVal p_int_idEquipo_padre As Integer, _
                                                           ByVal p_str_eid As String, _
                                                           ByVal p_str_uid As String, _
                                                           ByVal p_int_idUsuario As Integer, _
                                                           ByVal p_int_id_sucursal As Integer) As String
        Dim str_resultado As String = ""
        Dim obj_equipo As New capadatos.samm_datos.equ_equipo(p_int_idEquipo, p_int_idUsuario)
        ' Non-positive ids and non-component equipment get no trace and end the recursion,
        ' returning an empty string.
        If p_int_idEquipo > 0 And f_bol_esComponente(obj_equipo, p_int_idUsuario) Then
            Dim obj_trazabilidad As New capadatos.samm_datos.equ_trazabilidad(p_int_idUsuario)
            obj_trazabilidad.a_int_id_tipoTrazabilidad = 3
            obj_trazabilidad.a_int_id_documento = p_obj_documento.a_int_id
            obj_trazabilidad.a_int_id_equipo = p_int_idEquipo
            obj_trazabilidad.a_int_id_equipo_padre = p_int_idEquipo_padre
            obj_trazabilidad.a_dat_fecha_ff = p_obj_documento.a_dat_fecha_fh
            ' The trace takes its client from the document, while the branch comes from the
            ' caller, so every level of the chain shares the same client and branch.
            obj_trazabilidad.a_int_id_tercero = p_obj_documento.a_int_id_tercero_cliente
            obj_trazabilidad.a_int_id_sucursal = p_int_id_sucursal
            ' Records which rental document currently holds this equipment, as resolved by
            ' f_int_alquilerDelEquipo.
            obj_trazabilidad.a_int_id_documento_alquiler = f_int_alquilerDelEquipo(p_int_idEquipo, p_str_eid)
            obj_trazabilidad.a_str_trazabilidad = ""
            str_resultado = obj_trazabilidad.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            If p_int_idEquipo_padre > 0 Then
                Dim obj_equipoPadre As New capadatos.samm_datos.equ_equipo(p_int_idEquipo_padre, p_int_idUsuario)
                str_resultado &= f_str_insertarTrazaEquiposPadre(p_obj_documento, _
                                                    p_int_idEquipo_padre, _
                                                    f_int_idEquipoPadre(p_int_idEquipo_padre, _
                                                                        p_obj_documento.a_dat_fecha_fh, _
                                                                        p_str_eid) _
                                                                        , p_str_eid _
                                                                        , p_str_uid _
                                                                        , p_int_idUsuario, p_int_id_sucursal)
            End If
        End If
        Return str_resultado
    End Function

    ''' <summary>
    ''' Finds the parent the equipment had just before p_dat_fecha, using the newest type-4 trace
    ''' dated strictly earlier. When no such trace exists, it falls back to the parent currently
    ''' stored on the equipment record.
    ''' </summary>
    Private Shared Function f_int_idEquipoPadre(ByVal p_int_idEquipo As Integer, _
                                                ByVal p_dat_fecha As Date, _
                                                ByVal p_str_eid As String) As Integer
        Dim dtt_traza As DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades( _
                                              "id_equipo=" & p_int_idEquipo & " and fecha_ff<" & _
                                              capadatos.samm_datos.Quavavan.f_str_fechaBD_hora(p_dat_fecha) & _
                                              " and id_tipotrazabilidad=" & 4, _
                                              "fecha_ff desc", "top 1 id,id_equipo_padre,id_tipotrazabilidad", p_str_eid)
        If dtt_traza.Rows.Count > 0 Then
            Return dtt_traza.Rows(0)("id_equipo_padre")
        Else
            Return (New capadatos.samm_datos.equ_equipo(p_int_idEquipo, -1)).a_int_id_equipo
        End If
    End Function
    ''' <summary>
    ''' Treats equipment as a component when its catalog entry's subtype equals
    ''' enu_subTipoCatalogo.Componentes. The equipment is passed ByRef but only read here.
    ''' </summary>
    Public Shared Function f_bol_esComponente(ByRef p_equipo As capadatos.samm_datos.equ_equipo, _
                                              ByVal p_int_idUsuario As Integer) As Boolean
        Dim obj_catalogoEquipo As New capadatos.samm_datos.cat_catalogo(p_equipo.a_int_id_catalogo_equipo, p_int_idUsuario)
        Return obj_catalogoEquipo.a_int_id_subTipoCatalogo = enu_subTipoCatalogo.Componentes
    End Function


    ''' <summary>
    ''' For each contract line of the equipment whose contract ends after today, adjusts the
    ''' contract schedule when the line's visit detail is marked per job. Errors are gathered as
    ''' text rather than thrown.
    ''' </summary>
    Private Shared Function str_ajustarCronograma(ByVal p_objEquipo As capadatos.samm_datos.equ_equipo, _
                                                  ByVal p_int_idUsuario As Integer, _
                                                  ByVal p_enu_puntoActualizacion As Integer) As String
        'Identificar los contratos asignados(01) al equipo
        'Ajustar el cronograma

        Dim str_resultado As String = ""
        Dim dtt_contratos As DataTable = capadatos.samm_datos.cnt_contratoEquipo.f_dttcnt_contratoEquipos( _
                                                    " id_equipo >0 and id_equipo=" & p_objEquipo.a_int_id & " and cnt_contrato_fechafin_ff>" & _
                                                    capadatos.samm_datos.Quavavan.f_str_fechaBD(Now()), "", _
                                                    "id,id_contrato", "")
        Dim obj_contratoEquipo As capadatos.samm_datos.cnt_contratoEquipo
        For Each drw_contratoEquipo As DataRow In dtt_contratos.Rows
            obj_contratoEquipo = New capadatos.samm_datos.cnt_contratoEquipo(drw_contratoEquipo("id"), -1)
            Dim bln_porTrabajo As Boolean = _
                New capadatos.samm_datos.cnt_contratoDetalleVisita( _
                                            obj_contratoEquipo.a_int_id_contratoDetalleVisita, -1).a_bol_porTrabajo
            If bln_porTrabajo Then
                Try
                    ' The uid passed along is the part of the equipment's uid before the first
                    ' underscore. Both the equipment's eid and the contract's eid are given.
                    Contrato.s_ajustarCronograma(obj_contratoEquipo, p_int_idUsuario, True, -1, _
                                                 p_objEquipo.f_str_getUid.Split("_"c)(0), "", p_objEquipo.f_str_getEid, _
                                                 (New capadatos.samm_datos.cnt_contrato(drw_contratoEquipo("id_contrato"), -1)).f_str_getEid)
                Catch ex As Exception
                    ' Catching per contract lets one failing schedule adjustment be reported
                    ' without stopping the remaining contracts. Messages are concatenated with no
                    ' separator.
                    str_resultado &= ex.Message
                End Try
            End If

        Next


        Return str_resultado

    End Function
    ''' <summary>
    ''' Records the component's move into a destination parent by delegating to
    ''' f_str_registrarMontaje. The component takes on the destination parent's current client and
    ''' branch, loaded from the parent record, so the caller only supplies the parent id. Optional
    ''' position and rental ids default to 0.
    ''' </summary>
    Public Shared Function f_str_registrarMovimientoHaciaEquipo(ByVal p_obj_componente As capadatos.samm_datos.equ_equipo, _
                                                               ByVal p_int_idEquipoPadreDestino As Integer, _
                                                               ByVal p_int_idSistema As Integer, _
                                                               ByVal p_int_idDocumento As Integer, _
                                                               ByVal p_dat_fechaMovimiento As DateTime, _
                                                               ByVal p_str_observaciones As String, _
                                                               ByVal p_int_idUsuario As Integer, _
                                                               Optional ByVal p_int_idPosicion As Integer = 0, _
                                                               Optional ByVal p_int_idAlquiler As Integer = 0) As String
        Dim str_resultado As String = ""
        Dim obj_equipoPadre As New capadatos.samm_datos.equ_equipo(p_int_idEquipoPadreDestino, p_int_idUsuario)
        str_resultado = f_str_registrarMontaje(p_obj_componente, _
                               p_int_idEquipoPadreDestino, p_int_idSistema, _
                               p_int_idDocumento, obj_equipoPadre.a_int_id_tercero, _
                               obj_equipoPadre.a_int_id_sucursal, p_dat_fechaMovimiento, _
                               p_str_observaciones, p_int_idUsuario, 0, p_int_idPosicion, p_int_idAlquiler)
        Return str_resultado
    End Function

End Class
