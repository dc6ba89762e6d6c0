Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace samm_datos

    ''' <summary>
    ''' Ayudas de las rutinas de la capa de datos que son más que cargar o guardar una fila: el
    ''' nombre físico de la tabla de una clase, transacciones, copias de filas, procedimientos
    ''' almacenados y tablas intermedias.
    ''' </summary>
    Friend NotInheritable Class ayudaRutinas

        Friend Const c_int_tipoEntrada As Integer = Enumerados.enu_tipoDocumento.entrada
        Friend Const c_int_tipoSalida As Integer = Enumerados.enu_tipoDocumento.salida
        Friend Const c_str_sesionCerrada As String = "ok"

        Private Shared ReadOnly s_objV_bloqueo As New Object
        Private Shared ReadOnly s_dic_tablas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly s_dic_columnas As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly s_dic_tiposSubtipo As New Dictionary(Of Integer, Integer)
        Private Shared ReadOnly r_nombreProcedimiento As New Regex("^[A-Za-z_][A-Za-z0-9_]*$")

        Private Sub New()
        End Sub

        ''' <summary>
        ''' El nombre físico (sin comillas) de la tabla de una clase o de un nombre con los puntos
        ''' cambiados por "_": doc_documento_ot es doc_documento.ot. Lanza si no existe.
        ''' </summary>
        Friend Shared Function f_str_tabla(ByVal p_str_clase As String) As String
            SyncLock s_objV_bloqueo
                Dim l_str_tabla As String = Nothing
                If s_dic_tablas.TryGetValue(p_str_clase, l_str_tabla) Then Return l_str_tabla
            End SyncLock
            Dim l_obj As Object = conexion.f_obj_escalar("SELECT table_name FROM information_schema.tables WHERE table_schema = DATABASE() AND table_type = 'BASE TABLE' " &
                                                         "AND LOWER(REPLACE(table_name, '.', '_')) = LOWER(@p0) ORDER BY table_name LIMIT 1", Nothing, p_str_clase)
            If l_obj Is Nothing OrElse IsDBNull(l_obj) Then
                Throw New InvalidOperationException("No existe la tabla " & p_str_clase)
            End If
            SyncLock s_objV_bloqueo
                s_dic_tablas(p_str_clase) = l_obj.ToString
            End SyncLock
            Return l_obj.ToString
        End Function

        ''' <summary>El nombre físico entre comillas invertidas, listo para una sentencia.</summary>
        Friend Shared Function f_str_tablaSQL(ByVal p_str_clase As String) As String
            Return "`" & f_str_tabla(p_str_clase) & "`"
        End Function

        ''' <summary>Las columnas de una tabla física, en su orden.</summary>
        Friend Shared Function f_strL_columnas(ByVal p_str_tabla As String) As List(Of String)
            SyncLock s_objV_bloqueo
                Dim l_strL As List(Of String) = Nothing
                If s_dic_columnas.TryGetValue(p_str_tabla, l_strL) Then Return l_strL
            End SyncLock
            Dim l_strL_columnas As New List(Of String)
            For Each l_dtr As DataRow In conexion.f_dtt_ejecutar("SELECT column_name AS columna FROM information_schema.columns WHERE table_schema = DATABASE() AND table_name = @p0 ORDER BY ordinal_position", Nothing, p_str_tabla).Rows
                l_strL_columnas.Add(l_dtr("columna").ToString)
            Next
            SyncLock s_objV_bloqueo
                s_dic_columnas(p_str_tabla) = l_strL_columnas
            End SyncLock
            Return l_strL_columnas
        End Function

        ''' <summary>Un uid nuevo con la licencia del dado (lo que hay antes del primer "_"), como registro.</summary>
        Friend Shared Function f_str_nuevoUid(ByVal p_str_uid As String) As String
            Return If(p_str_uid, "").Split("_"c)(0) & "_" & Guid.NewGuid().ToString("N")
        End Function

        ''' <summary>
        ''' Ejecuta el trabajo en una transacción propia: la confirma si devuelve "" y la deshace si
        ''' devuelve un mensaje o lanza (el mensaje de la excepción se devuelve).
        ''' </summary>
        Friend Shared Function f_str_enTransaccion(ByVal p_fun_trabajo As Func(Of DbTransaction, String)) As String
            Try
                Using l_cnx As New MySqlConnection(New conexion().f_str_cadenaConexion())
                    l_cnx.Open()
                    Using l_trn As DbTransaction = l_cnx.BeginTransaction()
                        Dim l_str_resultado As String = ""
                        Try
                            l_str_resultado = If(p_fun_trabajo(l_trn), "")
                        Catch ex As Exception
                            l_trn.Rollback()
                            Return ex.Message
                        End Try
                        If l_str_resultado = "" Then l_trn.Commit() Else l_trn.Rollback()
                        Return l_str_resultado
                    End Using
                End Using
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Copia una fila de la tabla de la clase con todas sus columnas, salvo las de p_dic_cambios
        ''' (columna → valor), y le pone uid nuevo (la licencia de p_str_uid, o la de la fila si es
        ''' ""), fechas de ahora y el usuario. Devuelve el id de la copia.
        ''' </summary>
        Friend Shared Function f_int_copiarFila(ByVal p_str_clase As String, ByVal p_int_id As Integer, ByVal p_dic_cambios As Dictionary(Of String, Object),
                                                ByVal p_str_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As Integer
            Dim l_str_tabla As String = f_str_tabla(p_str_clase)
            Dim l_strL_columnas As New List(Of String)
            Dim l_strL_valores As New List(Of String)
            Dim l_objL_parametros As New List(Of Object)
            Dim l_dic_cambios As New Dictionary(Of String, Object)(If(p_dic_cambios, New Dictionary(Of String, Object)), StringComparer.OrdinalIgnoreCase)
            For Each l_str_columna As String In f_strL_columnas(l_str_tabla)
                Dim l_str_valor As String = "`" & l_str_columna & "`"
                Select Case l_str_columna.ToLowerInvariant()
                    Case "id"
                        Continue For
                    Case "uid"
                        If p_str_uid <> "" Then
                            l_str_valor = "@p" & l_objL_parametros.Count
                            l_objL_parametros.Add(f_str_nuevoUid(p_str_uid))
                        Else
                            l_str_valor = "CONCAT(SUBSTRING_INDEX(`uid`, '_', 1), '_', REPLACE(UUID(), '-', ''))"
                        End If
                    Case "fechacreacion", "fechamodificacion"
                        l_str_valor = "NOW(6)"
                    Case "id_usuario_creo", "id_usuario_modifico"
                        l_str_valor = "@p" & l_objL_parametros.Count
                        l_objL_parametros.Add(p_int_idUsuario)
                End Select
                If l_dic_cambios.ContainsKey(l_str_columna) Then
                    l_str_valor = "@p" & l_objL_parametros.Count
                    l_objL_parametros.Add(l_dic_cambios(l_str_columna))
                End If
                l_strL_columnas.Add("`" & l_str_columna & "`")
                l_strL_valores.Add(l_str_valor)
            Next
            l_objL_parametros.Add(p_int_id)
            Dim l_str_sql As String = "INSERT INTO `" & l_str_tabla & "` (" & String.Join(", ", l_strL_columnas) & ") SELECT " & String.Join(", ", l_strL_valores) &
                " FROM `" & l_str_tabla & "` WHERE id = @p" & (l_objL_parametros.Count - 1) & "; SELECT LAST_INSERT_ID();"
            Return CInt(conexion.f_obj_escalar(l_str_sql, p_trn, l_objL_parametros.ToArray()))
        End Function

        ''' <summary>
        ''' Comprueba que un nombre de procedimiento sea un identificador. Si el texto trae el
        ''' nombre dentro (p. ej. "Aprobar val_items"), toma la palabra que empieza por el prefijo.
        ''' </summary>
        Friend Shared Function f_str_nombreProcedimiento(ByVal p_str_texto As String, Optional ByVal p_str_prefijo As String = "") As String
            Dim l_str_nombre As String = If(p_str_texto, "").Trim()
            If p_str_prefijo <> "" Then
                Dim l_mtc As Match = Regex.Match(l_str_nombre, Regex.Escape(p_str_prefijo) & "\w*")
                If l_mtc.Success Then l_str_nombre = l_mtc.Value
            End If
            If Not r_nombreProcedimiento.IsMatch(l_str_nombre) Then
                Throw New ArgumentException("Nombre de procedimiento no válido: " & p_str_texto)
            End If
            Return l_str_nombre
        End Function

        ''' <summary>CALL nombre(@p0, @p1, ...) con los valores dados; devuelve su primer resultado.</summary>
        Friend Shared Function f_dtt_procedimiento(ByVal p_str_nombre As String, ByVal ParamArray p_objV_valores() As Object) As DataTable
            Return conexion.f_dtt_ejecutar(f_str_llamada(p_str_nombre, p_objV_valores.Length), Nothing, p_objV_valores)
        End Function

        ''' <summary>
        ''' Ejecuta un procedimiento que informa con un mensaje. Convención: el procedimiento hace un
        ''' SELECT de una fila con una columna (llamada mensaje); "" o NULL, o ningún resultado, es
        ''' éxito y cualquier otro texto es el mensaje de error. Un error de SQL devuelve su texto.
        ''' </summary>
        Friend Shared Function f_str_procedimiento(ByVal p_str_nombre As String, ByVal ParamArray p_objV_valores() As Object) As String
            Try
                Dim l_obj As Object = conexion.f_obj_escalar(f_str_llamada(p_str_nombre, p_objV_valores.Length), Nothing, p_objV_valores)
                Return If(l_obj Is Nothing OrElse IsDBNull(l_obj), "", l_obj.ToString)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Shared Function f_str_llamada(ByVal p_str_nombre As String, ByVal p_int_parametros As Integer) As String
            Return "CALL `" & f_str_nombreProcedimiento(p_str_nombre) & "`(" & String.Join(", ", Enumerable.Range(0, p_int_parametros).Select(Function(i) "@p" & i)) & ")"
        End Function

        ''' <summary>
        ''' Deja en una tabla intermedia exactamente los hijos dados para un padre: inserta los que
        ''' faltan, reactiva los inactivos y desactiva los que ya no están. Las filas se escriben con
        ''' registro (con el usuario del objeto que se clona) y luego se fijan las dos columnas.
        ''' </summary>
        Friend Shared Function f_str_sincronizarIntermedia(ByVal p_fun_nuevo As Func(Of registro), ByVal p_str_clase As String, ByVal p_str_columnaPadre As String, ByVal p_int_idPadre As Integer,
                                                           ByVal p_str_columnaHijo As String, ByVal p_intV_ids As Integer(), ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim l_str_tabla As String = f_str_tablaSQL(p_str_clase)
            Dim l_intL_ids As List(Of Integer) = If(p_intV_ids, New Integer() {}).Distinct().ToList()
            Return f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_dtt_actuales As DataTable = conexion.f_dtt_ejecutar("SELECT id, `" & p_str_columnaHijo & "` AS hijo, active FROM " & l_str_tabla & " WHERE `" & p_str_columnaPadre & "` = @p0 ORDER BY active DESC, id", l_trn, p_int_idPadre)
                    Dim l_str_resultado As String = ""
                    Dim l_intL_vistos As New List(Of Integer)
                    For Each l_dtr As DataRow In l_dtt_actuales.Rows
                        Dim l_int_hijo As Integer = CInt(l_dtr("hijo"))
                        Dim l_bol_activo As Boolean = Convert.ToBoolean(l_dtr("active"))
                        Dim l_bol_queda As Boolean = l_intL_ids.Contains(l_int_hijo) AndAlso Not l_intL_vistos.Contains(l_int_hijo)
                        If l_bol_queda Then l_intL_vistos.Add(l_int_hijo)
                        If l_bol_queda <> l_bol_activo Then
                            Dim l_obj As registro = p_fun_nuevo()
                            l_obj.a_int_id = CInt(l_dtr("id"))
                            l_obj.a_bol_active = l_bol_queda
                            l_str_resultado &= l_obj.f_strActivar(l_trn)
                        End If
                    Next
                    For Each l_int_hijo As Integer In l_intL_ids.Except(l_intL_vistos)
                        Dim l_obj As registro = p_fun_nuevo()
                        l_obj.a_int_id = 0
                        l_obj.a_bol_active = True
                        Dim l_str_insercion As String = l_obj.f_strInsertar(p_str_uid, p_str_eid, l_trn)
                        If l_str_insercion = "" Then
                            conexion.f_obj_escalar("UPDATE " & l_str_tabla & " SET `" & p_str_columnaPadre & "` = @p0, `" & p_str_columnaHijo & "` = @p1 WHERE id = @p2", l_trn, p_int_idPadre, l_int_hijo, l_obj.a_int_id)
                        End If
                        l_str_resultado &= l_str_insercion
                    Next
                    Return l_str_resultado
                End Function)
        End Function

        ''' <summary>
        ''' Recalcula la cantidad y el costo ejecutados de los ítems de un documento a partir de los
        ''' ítems de sus documentos hijos de entrada y salida que apuntan a ellos (id_itemDocumento).
        ''' Solo cuentan los hijos activos y no cancelados (CAN). Con p_bol_segunPadre un hijo suma
        ''' si mueve inventario en el mismo sentido que el padre (doc_tipoDocumento.esSalida) y
        ''' resta si va en contra; sin él, las salidas suman y las entradas (devoluciones) restan.
        ''' Solo se tocan los ítems que tienen algún ítem hijo en una entrada o salida; nunca quedan
        ''' negativos. p_int_idUsuario 0 deja el usuario que modificó.
        ''' </summary>
        Friend Shared Sub s_recalcularEjecutados(ByVal p_int_idDocumento As Integer, ByVal p_bol_segunPadre As Boolean, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction)
            Dim l_str_signo As String
            If p_bol_segunPadre Then
                l_str_signo = "CASE WHEN tc.esSalida = (SELECT tp.esSalida FROM view_doc_documento dp JOIN view_doc_tipoDocumento tp ON tp.id = dp.id_tipodocumento WHERE dp.id = @p0) THEN 1 ELSE -1 END"
            Else
                l_str_signo = "CASE WHEN dc.id_tipodocumento = " & c_int_tipoSalida & " THEN 1 ELSE -1 END"
            End If
            Dim l_str_vivo As String = "(c.active = 1 AND dc.active = 1 AND IFNULL(e.estadoTipoDocumento_codigo, '') <> 'CAN')"
            Dim l_str_sql As String = "UPDATE " & f_str_tablaSQL("doc_itemDocumento") & " i JOIN (" &
                "SELECT c.id_itemDocumento AS id_item, " &
                "SUM(CASE WHEN " & l_str_vivo & " THEN (" & l_str_signo & ") * c.cantidadEjecutado ELSE 0 END) AS cantidad, " &
                "SUM(CASE WHEN " & l_str_vivo & " THEN (" & l_str_signo & ") * c.costoEjecutado ELSE 0 END) AS costo " &
                "FROM view_doc_itemDocumento c JOIN view_doc_documento dc ON dc.id = c.id_documento " &
                "JOIN view_doc_tipoDocumento tc ON tc.id = dc.id_tipodocumento " &
                "LEFT JOIN view_doc_estadoTipoDocumento e ON e.id = dc.id_estadoTipoDocumento " &
                "WHERE dc.id_documento = @p0 AND c.id_itemDocumento > 0 AND dc.id_tipodocumento IN (" & c_int_tipoEntrada & ", " & c_int_tipoSalida & ") " &
                "GROUP BY c.id_itemDocumento) x ON x.id_item = i.id " &
                "SET i.cantidadEjecutado = GREATEST(x.cantidad, 0), i.costoEjecutado = GREATEST(x.costo, 0), i.fechaModificacion = NOW(6), " &
                "i.id_usuario_modifico = CASE WHEN @p1 > 0 THEN @p1 ELSE i.id_usuario_modifico END " &
                "WHERE i.id_documento = @p0 AND i.active = 1"
            conexion.f_obj_escalar(l_str_sql, p_trn, p_int_idDocumento, p_int_idUsuario)
        End Sub

        ''' <summary>El tipo de documento (doc_subtipoDocumento.id_tipoDocumento) de un subtipo; 0 si no existe.</summary>
        Friend Shared Function f_int_tipoDelSubtipo(ByVal p_int_idSubtipo As Integer) As Integer
            SyncLock s_objV_bloqueo
                Dim l_int As Integer
                If s_dic_tiposSubtipo.TryGetValue(p_int_idSubtipo, l_int) Then Return l_int
            End SyncLock
            Dim l_obj As Object = conexion.f_obj_escalar("SELECT id_tipoDocumento FROM " & f_str_tablaSQL("doc_subtipoDocumento") & " WHERE id = @p0", Nothing, p_int_idSubtipo)
            If l_obj Is Nothing OrElse IsDBNull(l_obj) Then Return 0
            SyncLock s_objV_bloqueo
                s_dic_tiposSubtipo(p_int_idSubtipo) = CInt(l_obj)
            End SyncLock
            Return CInt(l_obj)
        End Function

        ''' <summary>El documento padre (id_documento) de un documento, 0 si no tiene o no existe.</summary>
        Friend Shared Function f_int_documentoPadre(ByVal p_int_idDocumento As Integer, ByVal p_trn As DbTransaction) As Integer
            Dim l_obj As Object = conexion.f_obj_escalar("SELECT id_documento FROM " & f_str_tablaSQL("doc_documento") & " WHERE id = @p0", p_trn, p_int_idDocumento)
            Return If(l_obj Is Nothing OrElse IsDBNull(l_obj), 0, CInt(l_obj))
        End Function

        ''' <summary>Los valores de la fila de gen_config (módulo, clave) de la empresa o de la que la contiene.</summary>
        Friend Shared Function f_str_configuracion(ByVal p_str_modulo As String, ByVal p_str_clave As String, ByVal p_str_eid As String) As String
            Dim l_obj As Object = conexion.f_obj_escalar("SELECT valor FROM " & f_str_tablaSQL("gen_config") & " WHERE active = 1 AND modulo = @p0 AND config = @p1 " &
                                                         "AND @p2 LIKE CONCAT(eid, '%') ORDER BY LENGTH(eid) DESC, id LIMIT 1", Nothing, p_str_modulo, p_str_clave, If(p_str_eid, ""))
            Return If(l_obj Is Nothing OrElse IsDBNull(l_obj), "", l_obj.ToString.Trim())
        End Function

        ''' <summary>Una hora del día escrita como "21:00", "21" o "9:00 PM"; Nothing si no se entiende.</summary>
        Friend Shared Function f_tsp_hora(ByVal p_str_hora As String) As TimeSpan?
            Dim l_dat As Date
            Dim l_int As Integer
            If Integer.TryParse(p_str_hora, l_int) AndAlso l_int >= 0 AndAlso l_int <= 24 Then Return TimeSpan.FromHours(l_int)
            If Date.TryParse(p_str_hora, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, l_dat) Then Return l_dat.TimeOfDay
            Return Nothing
        End Function

        ''' <summary>Los días festivos activos (gen_diaFestivo) entre dos fechas, de la empresa si se da.</summary>
        Friend Shared Function f_datL_festivos(ByVal p_dat_desde As Date, ByVal p_dat_hasta As Date, ByVal p_str_eid As String) As HashSet(Of Date)
            Dim l_datL As New HashSet(Of Date)
            For Each l_dtr As DataRow In conexion.f_dtt_ejecutar("SELECT fecha_ff FROM " & f_str_tablaSQL("gen_diaFestivo") & " WHERE active = 1 AND fecha_ff >= @p0 AND fecha_ff < @p1 AND eid LIKE @p2",
                                                               Nothing, p_dat_desde.Date, p_dat_hasta.Date.AddDays(1), If(p_str_eid, "") & "%").Rows
                l_datL.Add(CDate(l_dtr("fecha_ff")).Date)
            Next
            Return l_datL
        End Function
    End Class

#Region "Catálogo"
    Partial Public Class cat_catalogo_equipo
        ''' <summary>
        ''' El valor del campo dado del modelo (columna o expresión de view_cat_catalogo_equipo; "CMM"
        ''' es el nombre generado del modelo). "" si el modelo no existe; un campo que no existe lanza.
        ''' </summary>
        Public Shared Function f_str_CMM(ByVal p_int_idCatalogoEquipo As Integer, ByVal p_str_campo As String) As String
            Dim l_obj As Object = conexion.f_obj_escalar(traductorSQL.f_str_traducir("SELECT " & p_str_campo & " FROM view_cat_catalogo_equipo WHERE id = @p0"), Nothing, p_int_idCatalogoEquipo)
            Return If(l_obj Is Nothing OrElse IsDBNull(l_obj), "", l_obj.ToString)
        End Function
    End Class

    Partial Public Class cat_catalogo_equipo_atributo
        ''' <summary>
        ''' Pone las preguntas de la lista de chequeo que están en secciones de sucursal, equipo o
        ''' componente (códigos SUC-, EQU-, CPT-) en todos los modelos de equipo activos de la
        ''' empresa (cat_catalogo.equipo_atributo), para que lo que se levante con la lista se vea
        ''' como característica del equipo. Las que ya estaban se reactivan. Devuelve una fila con
        ''' la columna mensaje: "" o el error.
        ''' </summary>
        Public Shared Function f_dtt_insertarEquipoAtributo(ByVal p_int_id_pruebaChecklist As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As DataTable
            Dim l_str_mensaje As String = ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_str_tabla As String = ayudaRutinas.f_str_tablaSQL("cat_catalogo_equipo_atributo")
                    Dim l_str_preguntas As String = "SELECT pa.id_atributo, MIN(pa.orden) AS orden FROM view_cat_pruebaCheckList_atributo pa " &
                        "JOIN view_cat_atributo a ON a.id = pa.id_atributo JOIN view_cat_seccionAtributo s ON s.id = a.id_seccionAtributo " &
                        "WHERE pa.id_pruebaCheckList = @p0 AND pa.active = 1 AND a.active = 1 " &
                        "AND (s.seccionAtributo_codigo LIKE 'SUC-%' OR s.seccionAtributo_codigo LIKE 'EQU-%' OR s.seccionAtributo_codigo LIKE 'CPT-%') GROUP BY pa.id_atributo"
                    Dim l_str_modelos As String = "SELECT ce.id FROM view_cat_catalogo_equipo ce WHERE ce.active = 1 AND ce.eid LIKE @p1"
                    conexion.f_obj_escalar("UPDATE " & l_str_tabla & " SET active = 1, fechaModificacion = NOW(6), id_usuario_modifico = @p2 WHERE active = 0 " &
                                           "AND id_atributo IN (SELECT id_atributo FROM (" & l_str_preguntas & ") p) AND `id_catalogo.equipo` IN (" & l_str_modelos & ")",
                                           l_trn, p_int_id_pruebaChecklist, If(p_str_eid, "") & "%", p_int_idUsuario)
                    conexion.f_obj_escalar("INSERT INTO " & l_str_tabla & " (`id_catalogo.equipo`, id_atributo, orden, eid, uid, active, fechaCreacion, fechaModificacion, id_usuario_creo, id_usuario_modifico) " &
                                           "SELECT m.id, p.id_atributo, p.orden, @p3, CONCAT(@p4, '_', REPLACE(UUID(), '-', '')), 1, NOW(6), NOW(6), @p2, @p2 " &
                                           "FROM (" & l_str_preguntas & ") p CROSS JOIN (" & l_str_modelos & ") m " &
                                           "WHERE NOT EXISTS (SELECT 1 FROM " & l_str_tabla & " x WHERE x.`id_catalogo.equipo` = m.id AND x.id_atributo = p.id_atributo)",
                                           l_trn, p_int_id_pruebaChecklist, If(p_str_eid, "") & "%", p_int_idUsuario, If(p_str_eid, ""), If(p_str_uid, "").Split("_"c)(0))
                    Return ""
                End Function)
            Dim l_dtt As New DataTable
            l_dtt.Columns.Add("mensaje", GetType(String))
            l_dtt.Rows.Add(l_str_mensaje)
            Return l_dtt
        End Function
    End Class

    Partial Public Class cat_listaPrecio
        ''' <summary>
        ''' Las condiciones de precio que aplican a cada línea (equ_detalleAlquiler) del alquiler,
        ''' de las listas de precio de la sucursal de la línea (primero) y del cliente del alquiler:
        ''' precio por catálogo (tarifa = id_catalogo, precio), descuento por tipo de catálogo
        ''' (id_tipocatalogo, porcdescuentoTipo) y descuento general de la lista (descuentoglobal).
        ''' Cada fila trae id_detalle e id_listaprecio; las columnas que no son de su clase valen 0.
        ''' </summary>
        Public Shared Function f_dtt_obtenerListasPrecioXAlquiler(ByVal p_int_alquiler As Integer) As DataTable
            Dim l_str_sql As String =
                "WITH listas AS (" &
                "SELECT d.id AS id_detalle, sl.id_listaprecio, 1 AS prioridad FROM view_equ_detalleAlquiler d " &
                "JOIN view_ter_sucursal_listaprecio sl ON sl.id_sucursal = d.id_sucursal AND sl.active = 1 " &
                "WHERE d.active = 1 AND d.`id_documento.alquiler` = @p0 AND d.id_sucursal > 0 " &
                "UNION ALL " &
                "SELECT d.id, tl.id_listaprecio, 2 FROM view_equ_detalleAlquiler d JOIN view_doc_documento a ON a.id = d.`id_documento.alquiler` " &
                "JOIN view_ter_tercero_listaprecio tl ON tl.id_tercero = a.id_tercero_cliente AND tl.active = 1 " &
                "WHERE d.active = 1 AND d.`id_documento.alquiler` = @p0), " &
                "vigentes AS (SELECT x.id_detalle, x.id_listaprecio, x.prioridad, l.porcentajeDescuento FROM listas x " &
                "JOIN view_cat_listaPrecio l ON l.id = x.id_listaprecio AND l.active = 1) " &
                "SELECT v.id_detalle, v.id_listaprecio, cl.id_catalogo AS tarifa, CAST(cl.precioventa AS DOUBLE) AS precio, 0 AS id_tipocatalogo, " &
                "CAST(0 AS DOUBLE) AS porcdescuentoTipo, CAST(0 AS DOUBLE) AS descuentoglobal, v.prioridad, 1 AS clase FROM vigentes v " &
                "JOIN view_cat_catalogo_listaPrecio cl ON cl.id_listaprecio = v.id_listaprecio AND cl.active = 1 AND cl.id_catalogo > 0 " &
                "UNION ALL " &
                "SELECT v.id_detalle, v.id_listaprecio, 0, 0, tc.id_tipocatalogo, CAST(tc.porcentaje AS DOUBLE), 0, v.prioridad, 2 FROM vigentes v " &
                "JOIN view_cat_tipoCatalogo_listaPrecio tc ON tc.id_listaprecio = v.id_listaprecio AND tc.active = 1 AND tc.porcentaje > 0 " &
                "UNION ALL " &
                "SELECT v.id_detalle, v.id_listaprecio, 0, 0, 0, 0, CAST(v.porcentajeDescuento AS DOUBLE), v.prioridad, 3 FROM vigentes v WHERE v.porcentajeDescuento > 0 " &
                "ORDER BY prioridad, clase, id_detalle"
            Return conexion.f_dtt_ejecutar(l_str_sql, Nothing, p_int_alquiler)
        End Function
    End Class

    Partial Public Class cat_pruebaCheckList
        ''' <summary>
        ''' Duplica una plantilla de lista de chequeo con otro nombre y código: copia la plantilla,
        ''' sus secciones, sus preguntas (cat_atributo) con sus opciones y las preguntas que dependen
        ''' de cada opción, y las liga a la copia con el mismo orden. Todo queda del usuario, la
        ''' empresa y la licencia de la original. Devuelve una fila con la columna id: el id de la
        ''' copia, o el mensaje del error.
        ''' </summary>
        Public Shared Function f_dtt_duplicar_plantilla(ByVal p_int_idCheckList As Integer, ByVal p_str_nombreCheckList As String, ByVal p_str_codigo As String) As DataTable
            Dim l_int_idNueva As Integer = 0
            Dim l_str_mensaje As String = ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_dtt_original As DataTable = conexion.f_dtt_ejecutar("SELECT id_usuario_modifico FROM " & ayudaRutinas.f_str_tablaSQL("cat_pruebaCheckList") & " WHERE id = @p0", l_trn, p_int_idCheckList)
                    If l_dtt_original.Rows.Count = 0 Then Return "No existe la lista de chequeo " & p_int_idCheckList
                    Dim l_int_usuario As Integer = CInt(l_dtt_original.Rows(0)(0))
                    l_int_idNueva = ayudaRutinas.f_int_copiarFila("cat_pruebaCheckList", p_int_idCheckList,
                        New Dictionary(Of String, Object) From {{"pruebaCheckList", p_str_nombreCheckList}, {"pruebaCheckList_codigo", p_str_codigo}}, "", l_int_usuario, l_trn)
                    ' Preguntas de la plantilla y, por las opciones, las que dependen de ellas.
                    Dim l_dtt_ligas As DataTable = conexion.f_dtt_ejecutar("SELECT id, id_atributo FROM " & ayudaRutinas.f_str_tablaSQL("cat_pruebaCheckList_atributo") &
                                                                          " WHERE id_pruebaCheckList = @p0 AND active = 1 ORDER BY id", l_trn, p_int_idCheckList)
                    Dim l_str_atributo As String = ayudaRutinas.f_str_tablaSQL("cat_atributo")
                    Dim l_str_opcion As String = ayudaRutinas.f_str_tablaSQL("equ_opcionAtributo")
                    Dim l_str_dependencia As String = ayudaRutinas.f_str_tablaSQL("cat_atributo_opcionAtributo")
                    Dim l_dic_secciones As New Dictionary(Of Integer, Integer)
                    Dim l_dic_atributos As New Dictionary(Of Integer, Integer)
                    Dim l_dic_opciones As New Dictionary(Of Integer, Integer)
                    For Each l_int_idAtributo As Integer In l_dtt_ligas.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("id_atributo"))).Distinct()
                        Dim l_dtt_atributo As DataTable = conexion.f_dtt_ejecutar("SELECT id_seccionAtributo FROM " & l_str_atributo & " WHERE id = @p0", l_trn, l_int_idAtributo)
                        If l_dtt_atributo.Rows.Count = 0 Then Continue For
                        Dim l_int_idSeccion As Integer = CInt(l_dtt_atributo.Rows(0)(0))
                        If l_int_idSeccion > 0 AndAlso Not l_dic_secciones.ContainsKey(l_int_idSeccion) Then
                            l_dic_secciones(l_int_idSeccion) = ayudaRutinas.f_int_copiarFila("cat_seccionAtributo", l_int_idSeccion, Nothing, "", l_int_usuario, l_trn)
                        End If
                        l_dic_atributos(l_int_idAtributo) = ayudaRutinas.f_int_copiarFila("cat_atributo", l_int_idAtributo,
                            New Dictionary(Of String, Object) From {{"id_seccionAtributo", If(l_int_idSeccion > 0, l_dic_secciones(l_int_idSeccion), 0)}}, "", l_int_usuario, l_trn)
                        For Each l_dtr_opcion As DataRow In conexion.f_dtt_ejecutar("SELECT id FROM " & l_str_opcion & " WHERE id_atributo = @p0 AND active = 1 ORDER BY id", l_trn, l_int_idAtributo).Rows
                            l_dic_opciones(CInt(l_dtr_opcion("id"))) = ayudaRutinas.f_int_copiarFila("equ_opcionAtributo", CInt(l_dtr_opcion("id")),
                                New Dictionary(Of String, Object) From {{"id_atributo", l_dic_atributos(l_int_idAtributo)}}, "", l_int_usuario, l_trn)
                        Next
                    Next
                    For Each l_dtr As DataRow In conexion.f_dtt_ejecutar("SELECT id, id_atributo, id_opcionAtributo FROM " & l_str_dependencia & " WHERE active = 1 ORDER BY id", l_trn).Rows
                        Dim l_int_atributo As Integer = CInt(l_dtr("id_atributo"))
                        Dim l_int_opcion As Integer = CInt(l_dtr("id_opcionAtributo"))
                        If l_dic_atributos.ContainsKey(l_int_atributo) AndAlso l_dic_opciones.ContainsKey(l_int_opcion) Then
                            ayudaRutinas.f_int_copiarFila("cat_atributo_opcionAtributo", CInt(l_dtr("id")),
                                New Dictionary(Of String, Object) From {{"id_atributo", l_dic_atributos(l_int_atributo)}, {"id_opcionAtributo", l_dic_opciones(l_int_opcion)}}, "", l_int_usuario, l_trn)
                        End If
                    Next
                    For Each l_dtr As DataRow In l_dtt_ligas.Rows
                        If l_dic_atributos.ContainsKey(CInt(l_dtr("id_atributo"))) Then
                            ayudaRutinas.f_int_copiarFila("cat_pruebaCheckList_atributo", CInt(l_dtr("id")),
                                New Dictionary(Of String, Object) From {{"id_pruebaCheckList", l_int_idNueva}, {"id_atributo", l_dic_atributos(CInt(l_dtr("id_atributo")))}}, "", l_int_usuario, l_trn)
                        End If
                    Next
                    Return ""
                End Function)
            Dim l_dtt As New DataTable
            l_dtt.Columns.Add("id", GetType(String))
            l_dtt.Rows.Add(If(l_str_mensaje = "", l_int_idNueva.ToString(CultureInfo.InvariantCulture), l_str_mensaje))
            Return l_dtt
        End Function
    End Class
#End Region

#Region "Contratos"
    Partial Public Class cnt_visitaFija
        ''' <summary>
        ''' Las visitas activas para el cronograma: todas las columnas de view_cnt_visitaFija (alias
        ''' vis, que usan los filtros) de la empresa, que cumplen el filtro, por fecha.
        ''' </summary>
        Public Shared Function f_dtt_visitasCronograma(ByVal p_str_filtro As String, ByVal p_str_eidVisitas As String) As DataTable
            Dim l_str_sql As String = "SELECT vis.* FROM view_cnt_visitaFija vis WHERE vis.active = 1 AND vis.eid LIKE @p0" &
                If(String.IsNullOrWhiteSpace(p_str_filtro), "", " AND (" & p_str_filtro & ")") & " ORDER BY vis.fecha_ff, vis.id"
            Return conexion.f_dtt_ejecutar(traductorSQL.f_str_traducir(l_str_sql.Replace(vbCr, " ").Replace(vbLf, " ")), Nothing, If(p_str_eidVisitas, "") & "%")
        End Function

        ''' <summary>
        ''' Las visitas activas del contrato con su servicio: id_contratoEquipo, id_catalogo.tempario,
        ''' fecha_ff (solo el día), cat_catalogo.tempario_periododias, la duración del servicio y
        ''' totalDia, la suma de las duraciones de todas las visitas del contrato ese día.
        ''' </summary>
        Public Shared Function f_dtt_visitasProgramadas(ByVal p_int_id_contrato As Integer) As DataTable
            Dim l_str_sql As String = "SELECT v.id, v.id_contratoEquipo, v.`id_catalogo.tempario`, CAST(CAST(v.fecha_ff AS DATE) AS DATETIME) AS fecha_ff, " &
                "IFNULL(t.periodoDias, 0) AS `cat_catalogo.tempario_periododias`, CAST(IFNULL(t.duracionEstimada, 0) AS DOUBLE) AS `cat_catalogo.tempario_duracionEstimada`, " &
                "CAST(SUM(IFNULL(t.duracionEstimada, 0)) OVER (PARTITION BY CAST(v.fecha_ff AS DATE)) AS DOUBLE) AS totalDia " &
                "FROM view_cnt_visitaFija v JOIN view_cnt_contratoEquipo ce ON ce.id = v.id_contratoEquipo " &
                "LEFT JOIN view_cat_catalogo_tempario t ON t.id = v.`id_catalogo.tempario` " &
                "WHERE v.active = 1 AND ce.id_contrato = @p0 ORDER BY v.fecha_ff, v.id"
            Return conexion.f_dtt_ejecutar(l_str_sql, Nothing, p_int_id_contrato)
        End Function

        ''' <summary>
        ''' Borra las visitas de un contrato-equipo que se van a generar de nuevo: las que no tienen
        ''' OT ni son manuales (id_contratoDetalleVisita 0) y caen desde el día de p_dat_fechaBorrar,
        ''' o, si son por trabajo y se da una lectura, las planeadas a un horómetro mayor. Con
        ''' p_bol_soloPorTrabajo solo se borran las visitas por trabajo; sin él también las
        ''' periódicas. Se borran de verdad: la generación salta los días en que ya hay una visita
        ''' del contrato-equipo, activa o no (Contrato.f_bol_fechaOtasignada).
        ''' </summary>
        Public Shared Function f_str_eliminarVisitas(ByVal p_int_id As Integer, ByVal p_dbl_horometro As Double, ByVal p_dat_fechaBorrar As Date, ByVal p_bol_soloPorTrabajo As Boolean, ByVal p_str_eid As String) As String
            Return conexion.f_str_ejecutar("DELETE FROM " & ayudaRutinas.f_str_tablaSQL("cnt_visitaFija") & " " &
                                          "WHERE id_contratoEquipo = @p0 AND `id_documento.ot` = 0 AND id_contratoDetalleVisita > 0 AND eid LIKE @p1 " &
                                          "AND (esPorTrabajo = 1 OR @p2 = 0) AND (fecha_ff >= @p3 OR (esPorTrabajo = 1 AND @p4 > 0 AND horometro > @p4))",
                                          Nothing, p_int_id, If(p_str_eid, "") & "%", If(p_bol_soloPorTrabajo, 1, 0), p_dat_fechaBorrar.Date, p_dbl_horometro)
        End Function
    End Class
#End Region

#Region "Tablas intermedias"
    Partial Public Class dis_evento_catalogo
        ''' <summary>
        ''' Deja como elementos del evento exactamente los catálogos dados (dis_evento_catalogo:
        ''' id_evento, id_catalogo): agrega los que faltan, reactiva y desactiva. "" o el error.
        ''' </summary>
        Public Function f_str_actualizarXevento(ByVal p_intV_idsCatalogo As Integer(), ByVal p_int_id_evento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Return ayudaRutinas.f_str_sincronizarIntermedia(Function() CType(Me.MemberwiseClone(), registro), "dis_evento_catalogo", "id_evento", p_int_id_evento, "id_catalogo", p_intV_idsCatalogo, p_str_eid, p_str_uid)
        End Function
    End Class

    Partial Public Class doc_documento_contacto
        ''' <summary>
        ''' Deja como contactos del documento exactamente los dados (doc_documento_contacto:
        ''' id_documento, id_contacto): agrega los que faltan, reactiva y desactiva. "" o el error.
        ''' </summary>
        Public Function f_str_actualizarXdocumento(ByVal p_intV_ids As Integer(), ByVal p_int_id As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Return ayudaRutinas.f_str_sincronizarIntermedia(Function() CType(Me.MemberwiseClone(), registro), "doc_documento_contacto", "id_documento", p_int_id, "id_contacto", p_intV_ids, p_str_eid, p_str_uid)
        End Function
    End Class

    Partial Public Class gas_documento_ot_detalleGasto
        ''' <summary>
        ''' Deja ligada la línea de gasto exactamente a las OT dadas (gas_documento.ot_detalleGasto:
        ''' id_detalleGasto, id_documento.ot): agrega las que faltan, reactiva y desactiva. "" o el error.
        ''' </summary>
        Public Function f_str_actualizarXdetalleGasto(ByVal p_intV_ids As Integer(), ByVal p_int_id As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Return ayudaRutinas.f_str_sincronizarIntermedia(Function() CType(Me.MemberwiseClone(), registro), "gas_documento_ot_detalleGasto", "id_detalleGasto", p_int_id, "id_documento.ot", p_intV_ids, p_str_eid, p_str_uid)
        End Function
    End Class
#End Region

#Region "Documentos"
    Partial Public Class doc_documento
        ''' <summary>
        ''' Las líneas activas del documento que salen de una bodega, con lo que hay en ella:
        ''' id_item, id_catalogo, id_bodega, permiteSalidasEnRojo (de gen_bodega), existencia (de
        ''' cat_catalogo_bodega; NULL si el catálogo no tiene existencia en la bodega) y
        ''' cantidadPlaneada.
        ''' </summary>
        Public Shared Function f_dtt_cat_catalogo_bodegas_itemDocumento(ByVal p_int_idDocumento As Integer) As DataTable
            Return conexion.f_dtt_ejecutar("SELECT i.id AS id_item, i.id_catalogo, i.id_bodega, b.permiteSalidasEnRojo, " &
                                           "(SELECT CAST(SUM(cb.existencia) AS DOUBLE) FROM view_cat_catalogo_bodega cb WHERE cb.active = 1 AND cb.id_catalogo = i.id_catalogo AND cb.id_bodega = i.id_bodega) AS existencia, " &
                                           "CAST(i.cantidadPlaneado AS DOUBLE) AS cantidadPlaneada " &
                                           "FROM view_doc_itemDocumento i JOIN view_gen_bodega b ON b.id = i.id_bodega " &
                                           "WHERE i.active = 1 AND i.id_documento = @p0 AND i.id_catalogo > 0 ORDER BY i.id", Nothing, p_int_idDocumento)
        End Function

        ''' <summary>
        ''' Los documentos hijos activos del documento (los que lo tienen en id_documento), con
        ''' tipodocumento (id del tipo), subtipo, estado, prefijo, número y fecha.
        ''' </summary>
        Public Shared Function f_dtt_documentoshijos(ByVal p_int_id As Integer) As DataTable
            Return conexion.f_dtt_ejecutar("SELECT d.id, d.id_tipodocumento AS tipodocumento, d.id_subtipoDocumento, d.id_estadoTipoDocumento, d.prefijo, d.documento_numero, d.documento, d.fecha_fh " &
                                           "FROM view_doc_documento d WHERE d.active = 1 AND d.id_documento = @p0 AND d.id <> @p0 ORDER BY d.id", Nothing, p_int_id)
        End Function

        ''' <summary>
        ''' Recalcula la cantidad y el costo ejecutados de las líneas de la OT según sus salidas
        ''' (suman) y devoluciones (entradas, restan) activas y no canceladas que apuntan a ellas.
        ''' "" o el error.
        ''' </summary>
        Public Shared Function f_str_ajustarCantidadesCostosejecutados(ByVal p_int_id_documento As Integer) As String
            Return ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    ayudaRutinas.s_recalcularEjecutados(p_int_id_documento, False, 0, l_trn)
                    Return ""
                End Function)
        End Function

        ''' <summary>
        ''' Tras cancelar una entrada o salida que ya movió inventario: recalcula las cantidades
        ''' ejecutadas (reales) del documento y de cada documento por encima de él, a partir de sus
        ''' entradas y salidas hijas vivas. "" o el error.
        ''' </summary>
        Public Shared Function f_str_ajusteCantidadArrume(ByVal p_int_idPadre As Integer, ByVal p_int_idUsuario As Integer, ByVal p_eid As String) As String
            Return ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_intL_vistos As New List(Of Integer)
                    Dim l_int_id As Integer = p_int_idPadre
                    While l_int_id > 0 AndAlso Not l_intL_vistos.Contains(l_int_id)
                        ayudaRutinas.s_recalcularEjecutados(l_int_id, True, p_int_idUsuario, l_trn)
                        l_intL_vistos.Add(l_int_id)
                        l_int_id = ayudaRutinas.f_int_documentoPadre(l_int_id, l_trn)
                    End While
                    Return ""
                End Function)
        End Function

        ''' <summary>
        ''' Tras cancelar una entrada cuyos elementos ya no se reciben: recalcula las cantidades
        ''' ejecutadas de cada documento desde el padre de la entrada hasta p_int_idPadre (la
        ''' devolución de compra), sin contar la entrada cancelada. "" o el error.
        ''' </summary>
        Public Shared Function f_str_ajusteCantidadArrumeNoRecibidos(ByVal p_int_idPadre As Integer, ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer, ByVal p_eid As String) As String
            Return ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_intL_vistos As New List(Of Integer) From {p_int_id}
                    Dim l_int_idDoc As Integer = ayudaRutinas.f_int_documentoPadre(p_int_id, l_trn)
                    While l_int_idDoc > 0 AndAlso Not l_intL_vistos.Contains(l_int_idDoc)
                        ayudaRutinas.s_recalcularEjecutados(l_int_idDoc, True, p_int_idUsuario, l_trn)
                        l_intL_vistos.Add(l_int_idDoc)
                        If l_int_idDoc = p_int_idPadre Then Exit While
                        l_int_idDoc = ayudaRutinas.f_int_documentoPadre(l_int_idDoc, l_trn)
                    End While
                    Return ""
                End Function)
        End Function
    End Class

    Partial Public Class doc_documento_cotizacion
        ''' <summary>
        ''' Los valores AIU de la cotización sobre la suma de los subtotales de sus líneas con
        ''' catálogo: administración, imprevistos y utilidad (subtotal × porcentaje) y el IVA sobre
        ''' la utilidad (a la tasa de cada línea), planeados y ejecutados, con los subtotales y los
        ''' porcentajes. Sin filas si la cotización no existe.
        ''' </summary>
        Public Shared Function f_dtt_valoresAIU(ByVal p_int_id As Integer) As DataTable
            Dim l_str_sql As String =
                "SELECT x.subtotalPlaneado, x.subtotalEjecutado, x.procentajeA, x.procentajeI, x.procentajeU, " &
                "x.subtotalPlaneado * x.procentajeA / 100 AS porcentajeAdministracionPlaneado, x.subtotalEjecutado * x.procentajeA / 100 AS porcentajeAdministracionEjecutado, " &
                "x.subtotalPlaneado * x.procentajeI / 100 AS porcentajeImprevistosPlaneado, x.subtotalEjecutado * x.procentajeI / 100 AS porcentajeImprevistosEjecutado, " &
                "x.subtotalPlaneado * x.procentajeU / 100 AS porcentajeUtilidadPlaneado, x.subtotalEjecutado * x.procentajeU / 100 AS porcentajeUtilidadEjecutado, " &
                "x.ivaBasePlaneado * x.procentajeU / 100 AS ivaPlaneado, x.ivaBaseEjecutado * x.procentajeU / 100 AS ivaEjecutado FROM (" &
                "SELECT CAST(IFNULL(c.procentajeA, 0) AS DOUBLE) AS procentajeA, CAST(IFNULL(c.procentajeI, 0) AS DOUBLE) AS procentajeI, CAST(IFNULL(c.procentajeU, 0) AS DOUBLE) AS procentajeU, " &
                "CAST(IFNULL(SUM(i.subtotalPlaneado), 0) AS DOUBLE) AS subtotalPlaneado, CAST(IFNULL(SUM(i.subtotalEjecutado), 0) AS DOUBLE) AS subtotalEjecutado, " &
                "CAST(IFNULL(SUM(i.subtotalPlaneado * i.porciva / 100), 0) AS DOUBLE) AS ivaBasePlaneado, CAST(IFNULL(SUM(i.subtotalEjecutado * i.porciva / 100), 0) AS DOUBLE) AS ivaBaseEjecutado " &
                "FROM view_doc_documento_cotizacion c LEFT JOIN view_doc_itemDocumento i ON i.id_documento = c.id AND i.active = 1 AND i.id_catalogo > 0 " &
                "WHERE c.id = @p0 GROUP BY c.id, c.procentajeA, c.procentajeI, c.procentajeU) x"
            Return conexion.f_dtt_ejecutar(l_str_sql, Nothing, p_int_id)
        End Function
    End Class

    Partial Public Class doc_documento_ot
        ''' <summary>Ejecuta el procedimiento de nombre dado con el id (p. ej. sel_doc_CMM_general) y devuelve su resultado.</summary>
        Public Shared Function f_dtt_CMM(ByVal p_int_idDocumento As String, ByVal p_str_procedimiento As String) As DataTable
            Return ayudaRutinas.f_dtt_procedimiento(p_str_procedimiento, CInt(p_int_idDocumento))
        End Function
    End Class

    Partial Public Class doc_documentoComentario
        ''' <summary>
        ''' Copia los comentarios activos de un documento a otro. Los comentarios normales
        ''' (recordar = 0) se copian siempre; los recordatorios pendientes (cerrada = 0) solo con
        ''' p_bol_pendientes y los resueltos (cerrada = 1) solo con p_bol_resueltos. Las respuestas
        ''' van con el comentario al que responden. "" o el error.
        ''' </summary>
        Public Shared Function f_str_copiarRecordatorios(ByVal p_int_DOCorigen As Integer, ByVal p_int_DOCdestino As Integer, ByVal p_bol_resueltos As Boolean, ByVal p_bol_pendientes As Boolean,
                                                         ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Return ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_dic_copias As New Dictionary(Of Integer, Integer)
                    For Each l_dtr As DataRow In conexion.f_dtt_ejecutar("SELECT id, id_documentoComentario, recordar, cerrada FROM " & ayudaRutinas.f_str_tablaSQL("doc_documentoComentario") &
                                                                        " WHERE id_documento = @p0 AND active = 1 ORDER BY id", l_trn, p_int_DOCorigen).Rows
                        Dim l_int_padre As Integer = CInt(l_dtr("id_documentoComentario"))
                        Dim l_bol_copiar As Boolean
                        If l_int_padre > 0 Then
                            l_bol_copiar = l_dic_copias.ContainsKey(l_int_padre)
                        ElseIf Not Convert.ToBoolean(l_dtr("recordar")) Then
                            l_bol_copiar = True
                        Else
                            l_bol_copiar = If(Convert.ToBoolean(l_dtr("cerrada")), p_bol_resueltos, p_bol_pendientes)
                        End If
                        If l_bol_copiar Then
                            Dim l_dic_cambios As New Dictionary(Of String, Object) From {{"id_documento", p_int_DOCdestino}, {"eid", p_str_eid}}
                            If l_int_padre > 0 Then l_dic_cambios("id_documentoComentario") = l_dic_copias(l_int_padre)
                            l_dic_copias(CInt(l_dtr("id"))) = ayudaRutinas.f_int_copiarFila("doc_documentoComentario", CInt(l_dtr("id")), l_dic_cambios, p_str_uid, p_int_usuario, l_trn)
                        End If
                    Next
                    Return ""
                End Function)
        End Function
    End Class

    Partial Public Class doc_estadoTipoDocumento_subtipoDocumento
        ''' <summary>
        ''' Ejecuta el procedimiento final (ejf_...) de un cambio de estado: CALL nombre(id del
        ''' documento, eid, id del usuario, tiempo de ejecución). El procedimiento informa con un
        ''' SELECT de una fila con la columna mensaje; "" o ninguna fila es éxito.
        ''' </summary>
        Public Shared Function f_str_ejecutarSPFinal(ByVal p_str_sp_ejecucionfinal As String, ByVal p_int_id As Integer, ByVal p_str_eid As String, ByVal p_int_idusuario As Integer, Optional ByVal p_int_tiempoEjecucion As Integer = 0) As String
            Try
                Return ayudaRutinas.f_str_procedimiento(ayudaRutinas.f_str_nombreProcedimiento(p_str_sp_ejecucionfinal, "ejf_"), p_int_id, If(p_str_eid, ""), p_int_idusuario, p_int_tiempoEjecucion)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Ejecuta la validación (val_...) que nombra la transición: CALL nombre(id del documento,
        ''' eid, id del usuario). El procedimiento informa con un SELECT de una fila con la columna
        ''' mensaje; "" o ninguna fila es que el documento puede pasar.
        ''' </summary>
        Public Shared Function f_str_ejecutarValidacion(ByVal p_int_id As Integer, ByVal p_str_validacion As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
            Try
                Return ayudaRutinas.f_str_procedimiento(ayudaRutinas.f_str_nombreProcedimiento(p_str_validacion, "val_"), p_int_id, If(p_str_eid, ""), p_int_idUsuario)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class

    Partial Public Class doc_itemDocumento
        Private Const c_str_devolverDeOT As String = "_devolverDeOT"

        ''' <summary>
        ''' Acción de la entrada (devolución) p_int_id. Con "_devolverDeOT": devuelve a la OT padre
        ''' los elementos de la entrada: cada línea se liga a la línea de la OT que la entregó (la
        ''' suya, o la primera con el mismo catálogo) y esa baja su cantidad y costo ejecutados en lo
        ''' devuelto (al costo unitario que tenía). Si algo no se entregó a la OT o se devuelve más
        ''' de lo entregado, no cambia nada y devuelve el mensaje. Otro sufijo ejecuta el
        ''' procedimiento doc_itemDocumento&lt;sufijo&gt;(id, eid, usuario) con la convención de mensaje.
        ''' </summary>
        Public Shared Function f_str_ejecutar_devolverDeOT(ByVal p_int_id As Integer, ByVal p_str_sufijo As String, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As String
            If Not String.Equals(p_str_sufijo, c_str_devolverDeOT, StringComparison.OrdinalIgnoreCase) Then
                Return ayudaRutinas.f_str_procedimiento("doc_itemDocumento" & p_str_sufijo, p_int_id, If(p_eid, ""), p_int_idUsuario)
            End If
            Return ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_str_items As String = ayudaRutinas.f_str_tablaSQL("doc_itemDocumento")
                    Dim l_int_idOT As Integer = ayudaRutinas.f_int_documentoPadre(p_int_id, l_trn)
                    If l_int_idOT = 0 Then Return "La devolución " & p_int_id & " no tiene OT"
                    Dim l_dtt_ot As DataTable = conexion.f_dtt_ejecutar("SELECT id, id_catalogo, itemDocumento, cantidadEjecutado, costoEjecutado FROM " & l_str_items &
                                                                       " WHERE id_documento = @p0 AND active = 1 ORDER BY id", l_trn, l_int_idOT)
                    Dim l_dic_devuelto As New Dictionary(Of Integer, Double)
                    Dim l_dic_ligas As New Dictionary(Of Integer, Integer)
                    For Each l_dtr As DataRow In conexion.f_dtt_ejecutar("SELECT id, id_itemDocumento, id_catalogo, itemDocumento, cantidadPlaneado FROM " & l_str_items &
                                                                        " WHERE id_documento = @p0 AND active = 1 AND id_catalogo > 0 AND cantidadPlaneado > 0 ORDER BY id", l_trn, p_int_id).Rows
                        Dim l_drw_ot As DataRow = l_dtt_ot.Select("id = " & CInt(l_dtr("id_itemDocumento"))).FirstOrDefault()
                        If l_drw_ot Is Nothing Then l_drw_ot = l_dtt_ot.Select("id_catalogo = " & CInt(l_dtr("id_catalogo")), "id").FirstOrDefault()
                        If l_drw_ot Is Nothing Then Return "El elemento " & l_dtr("itemDocumento").ToString & " no se entregó a la OT"
                        Dim l_int_idItemOT As Integer = CInt(l_drw_ot("id"))
                        l_dic_ligas(CInt(l_dtr("id"))) = l_int_idItemOT
                        l_dic_devuelto(l_int_idItemOT) = If(l_dic_devuelto.ContainsKey(l_int_idItemOT), l_dic_devuelto(l_int_idItemOT), 0) + CDbl(l_dtr("cantidadPlaneado"))
                    Next
                    For Each l_par As KeyValuePair(Of Integer, Double) In l_dic_devuelto
                        Dim l_drw_ot As DataRow = l_dtt_ot.Select("id = " & l_par.Key)(0)
                        Dim l_dbl_ejecutado As Double = CDbl(l_drw_ot("cantidadEjecutado"))
                        If l_par.Value > l_dbl_ejecutado Then
                            Return "Se devuelve " & l_par.Value.ToString(CultureInfo.InvariantCulture) & " de " & l_drw_ot("itemDocumento").ToString & " y la OT solo tiene " & l_dbl_ejecutado.ToString(CultureInfo.InvariantCulture)
                        End If
                        Dim l_dbl_costo As Double = CDbl(l_drw_ot("costoEjecutado")) * l_par.Value / l_dbl_ejecutado
                        conexion.f_obj_escalar("UPDATE " & l_str_items & " SET cantidadEjecutado = cantidadEjecutado - @p0, costoEjecutado = GREATEST(costoEjecutado - @p1, 0), " &
                                               "fechaModificacion = NOW(6), id_usuario_modifico = @p2 WHERE id = @p3", l_trn, l_par.Value, l_dbl_costo, p_int_idUsuario, l_par.Key)
                    Next
                    For Each l_par As KeyValuePair(Of Integer, Integer) In l_dic_ligas
                        conexion.f_obj_escalar("UPDATE " & l_str_items & " SET id_itemDocumento = @p0, fechaModificacion = NOW(6), id_usuario_modifico = @p1 WHERE id = @p2", l_trn, l_par.Value, p_int_idUsuario, l_par.Key)
                    Next
                    Return ""
                End Function)
        End Function
    End Class
#End Region

#Region "Equipos"
    Partial Public Class equ_campana
        ''' <summary>
        ''' Los equipos atendidos en la campaña: los que tienen una OT activa ligada a ella
        ''' (equ_campana_documento.ot), con las columnas de view_equ_equipo, la OT (id_ot) y su
        ''' número (ot), de la empresa.
        ''' </summary>
        Public Shared Function f_dttequ_equiposAtendidos(ByVal p_id_campana As Integer, ByVal p_str_eid As String) As DataTable
            Return conexion.f_dtt_ejecutar("SELECT e.*, ot.id AS id_ot, CONCAT(ot.prefijo, '-', ot.documento_numero) AS ot FROM view_equ_equipo e " &
                                           "JOIN view_doc_documento_ot ot ON ot.id_equipo = e.id AND ot.active = 1 " &
                                           "JOIN " & ayudaRutinas.f_str_tablaSQL("equ_campana_documento_ot") & " cot ON cot.`id_documento.ot` = ot.id AND cot.active = 1 " &
                                           "WHERE cot.id_campana = @p0 AND e.eid LIKE @p1 ORDER BY e.equipo, e.id, ot.id", Nothing, p_id_campana, If(p_str_eid, "") & "%")
        End Function
    End Class

    Partial Public Class equ_equipo
        ''' <summary>Ejecuta el procedimiento de nombre dado con el id del equipo (p. ej. sel_equ_CMM_general) y devuelve su resultado.</summary>
        Public Shared Function f_dtt_CMM(ByVal p_int_idDocumento As String, ByVal p_str_procedimiento As String) As DataTable
            Return ayudaRutinas.f_dtt_procedimiento(p_str_procedimiento, CInt(p_int_idDocumento))
        End Function

        ''' <summary>
        ''' Las veces que se aplicó cada servicio (tempario) al equipo: por cada OT del equipo
        ''' cerrada y no cancelada y cada servicio de la OT, id_catalogo.tempario, periodoHoras del
        ''' servicio, fecha_ff (el cierre) y horometro (la última lectura del equipo hasta el
        ''' cierre; 0 si no hay). De la más antigua a la más reciente.
        ''' </summary>
        Public Shared Function f_dtt_datosAplicacionTempario(ByVal p_int_idEquipo As Integer) As DataTable
            Return conexion.f_dtt_ejecutar("SELECT ot.id AS id_ot, dt.`id_catalogo.tempario`, IFNULL(t.periodoHoras, 0) AS periodoHoras, ot.fechaCierre_ff AS fecha_ff, " &
                                           "CAST(IFNULL((SELECT tr.horometro FROM view_equ_trazabilidad tr WHERE tr.active = 1 AND tr.id_equipo = ot.id_equipo AND tr.fecha_ff <= ot.fechaCierre_ff " &
                                           "ORDER BY tr.fecha_ff DESC, tr.id DESC LIMIT 1), 0) AS DOUBLE) AS horometro " &
                                           "FROM view_doc_documento_ot ot JOIN view_doc_documento_catalogo_tempario dt ON dt.id_documento = ot.id AND dt.active = 1 " &
                                           "LEFT JOIN view_cat_catalogo_tempario t ON t.id = dt.`id_catalogo.tempario` " &
                                           "LEFT JOIN view_doc_estadoTipoDocumento e ON e.id = ot.id_estadoTipoDocumento " &
                                           "WHERE ot.id_equipo = @p0 AND ot.active = 1 AND ot.fechaCierre_ff > '1900-01-01' AND IFNULL(e.estadoTipoDocumento_codigo, '') <> 'CAN' " &
                                           "ORDER BY ot.fechaCierre_ff, ot.id, dt.id", Nothing, p_int_idEquipo)
        End Function
    End Class

    Partial Public Class equ_trazabilidad
        ''' <summary>
        ''' Guarda un movimiento con el evento que lo causa: la traza queda ligada al evento y, si
        ''' no trae estado, toma el del evento. Ver la sobrecarga sin evento.
        ''' </summary>
        Public Shared Function f_str_registrarMovimiento(ByVal p_obj_trazabilidad As equ_trazabilidad, ByVal p_obj_equipo As equ_equipo, ByVal p_obj_evento As dis_evento, ByVal p_str_uid As String, ByVal p_str_eid As String) As String
            If p_obj_evento IsNot Nothing AndAlso p_obj_evento.a_int_id > 0 Then
                If p_obj_trazabilidad.a_int_id_evento = 0 Then p_obj_trazabilidad.a_int_id_evento = p_obj_evento.a_int_id
                If p_obj_trazabilidad.a_int_id_estadoEquipo = 0 Then p_obj_trazabilidad.a_int_id_estadoEquipo = p_obj_evento.a_int_id_estadoEquipo
            End If
            Return f_str_registrarMovimiento(p_obj_trazabilidad, p_obj_equipo, p_str_uid, p_str_eid)
        End Function

        ''' <summary>
        ''' Guarda juntos, en una transacción, el equipo (lo inserta si no tiene id) y su traza (la
        ''' inserta si no tiene id; si no, la actualiza), ligada al equipo si no trae uno. Si algo
        ''' falla no queda nada y los objetos conservan sus ids. "" o el error.
        ''' </summary>
        Public Shared Function f_str_registrarMovimiento(ByVal p_obj_trazabilidad As equ_trazabilidad, ByVal p_obj_equipo As equ_equipo, ByVal p_str_uid As String, ByVal p_str_eid As String) As String
            Dim l_int_idEquipo As Integer = p_obj_equipo.a_int_id
            Dim l_int_idTraza As Integer = p_obj_trazabilidad.a_int_id
            Dim l_int_idEquipoTraza As Integer = p_obj_trazabilidad.a_int_id_equipo
            Dim l_str_resultado As String = ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_str As String = If(p_obj_equipo.a_int_id = 0, p_obj_equipo.f_strInsertar(p_str_uid, p_str_eid, l_trn), p_obj_equipo.f_strActualizar(l_trn))
                    If l_str <> "" Then Return l_str
                    If p_obj_trazabilidad.a_int_id_equipo = 0 Then p_obj_trazabilidad.a_int_id_equipo = p_obj_equipo.a_int_id
                    Return If(p_obj_trazabilidad.a_int_id = 0, p_obj_trazabilidad.f_strInsertar(p_str_uid, p_str_eid, l_trn), p_obj_trazabilidad.f_strActualizar(l_trn))
                End Function)
            If l_str_resultado <> "" Then
                p_obj_equipo.a_int_id = l_int_idEquipo
                p_obj_trazabilidad.a_int_id = l_int_idTraza
                p_obj_trazabilidad.a_int_id_equipo = l_int_idEquipoTraza
            End If
            Return l_str_resultado
        End Function
    End Class

    Partial Public Class gen_archivo
        ''' <summary>
        ''' El documento y sus ancestros (id_documento hacia arriba), activos: gid, gid_documento,
        ''' gtipo_documento, gprefijo, gdocumento_numero, gdocumento y gnivel (0 el documento).
        ''' </summary>
        Public Shared Function f_dtt_genealogia_ascendente(ByVal p_int_id As Integer) As DataTable
            Return f_dtt_genealogia(p_int_id, "d.id = g.gid_documento")
        End Function

        ''' <summary>El documento y sus descendientes activos, con las columnas de la ascendente.</summary>
        Public Shared Function f_dtt_genealogia_descendiente(ByVal p_int_id As Integer) As DataTable
            Return f_dtt_genealogia(p_int_id, "d.id_documento = g.gid")
        End Function

        ''' <summary>Recorre doc_documento desde el id por la unión dada; se detiene en un ciclo o a los 100 niveles.</summary>
        Private Shared Function f_dtt_genealogia(ByVal p_int_id As Integer, ByVal p_str_union As String) As DataTable
            Dim l_str_campos As String = "d.id, d.id_documento, d.id_tipodocumento, d.prefijo, d.documento_numero, d.documento"
            Dim l_str_sql As String = "WITH RECURSIVE g (gid, gid_documento, gtipo_documento, gprefijo, gdocumento_numero, gdocumento, gnivel, gcamino) AS (" &
                "SELECT " & l_str_campos & ", 0, CAST(CONCAT(',', d.id, ',') AS CHAR(2000)) FROM view_doc_documento d WHERE d.id = @p0 AND d.active = 1 " &
                "UNION ALL SELECT " & l_str_campos & ", g.gnivel + 1, CONCAT(g.gcamino, d.id, ',') FROM view_doc_documento d JOIN g ON " & p_str_union &
                " WHERE d.active = 1 AND d.id > 0 AND g.gnivel < 100 AND LOCATE(CONCAT(',', d.id, ','), g.gcamino) = 0) " &
                "SELECT gid, gid_documento, gtipo_documento, gprefijo, gdocumento_numero, gdocumento, gnivel FROM g ORDER BY gnivel, gid"
            Return conexion.f_dtt_ejecutar(l_str_sql, Nothing, p_int_id)
        End Function
    End Class
#End Region

#Region "Programación"
    Partial Public Class ort_programacion
        Private Const c_str_aplazar As String = "_AplazarProgramaciones"
        Private Const c_int_tipoOtAsignada As Integer = 3
        Private Const c_int_tipoReportada As Integer = enu_ort_tipoProgramacion.reporte

        ''' <summary>Las programaciones activas que empiezan después de ahora y cumplen el filtro, de la empresa.</summary>
        Public Shared Function f_dtt_consultarProgramacionesFuturas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_Eid As String) As DataTable
            Return f_dtt_listar("ort_programacion", "active = 1 AND desde_fh > NOW()" & If(String.IsNullOrWhiteSpace(p_str_filtro), "", " AND (" & p_str_filtro & ")"), p_str_orden, "", p_Eid)
        End Function

        ''' <summary>Todas las columnas de las programaciones activas que cumplen el filtro, de la empresa, por inicio.</summary>
        Public Shared Function f_dtt_infoProgramaciones(ByVal p_str_filtro As Object, ByVal p_str_eid As String) As DataTable
            Dim l_str_filtro As String = If(p_str_filtro Is Nothing, "", p_str_filtro.ToString)
            Return f_dtt_listar("ort_programacion", "active = 1" & If(String.IsNullOrWhiteSpace(l_str_filtro), "", " AND (" & l_str_filtro & ")"), "desde_fh, id", "", p_str_eid)
        End Function

        ''' <summary>
        ''' Con "_AplazarProgramaciones": pasa la programación y su grupo (ella y las que cuelgan
        ''' de ella, o, si es una cabeza de OT sin actividad con padre, el grupo del padre) al tipo
        ''' dado (4 = aplazada) con el motivo, sin tocar las ya reportadas. Otro sufijo ejecuta el
        ''' procedimiento ort_programacion&lt;sufijo&gt;(id, tipo, motivo, eid, usuario) con la
        ''' convención de mensaje. "" o el error.
        ''' </summary>
        Public Shared Function f_str_ejecutar_AplazarProgramaciones(ByVal p_int_idPROG As Integer, ByVal p_int_tipoProgramacion As Integer, ByVal p_int_motivoCancelacion As Integer, ByVal p_str_sufijo As String, ByVal p_str_eid As String, ByVal p_id_usuario As Integer) As String
            If Not String.Equals(p_str_sufijo, c_str_aplazar, StringComparison.OrdinalIgnoreCase) Then
                Return ayudaRutinas.f_str_procedimiento("ort_programacion" & p_str_sufijo, p_int_idPROG, p_int_tipoProgramacion, p_int_motivoCancelacion, If(p_str_eid, ""), p_id_usuario)
            End If
            Try
                Dim l_obj_prog As New ort_programacion(p_int_idPROG, p_id_usuario)
                Dim l_int_cabeza As Integer = p_int_idPROG
                If l_obj_prog.a_int_id_tipoProgramacion = c_int_tipoOtAsignada AndAlso l_obj_prog.a_int_id_catalogo_actividad = 0 AndAlso l_obj_prog.a_int_id_programacion > 0 Then
                    l_int_cabeza = l_obj_prog.a_int_id_programacion
                End If
                conexion.f_obj_escalar("UPDATE " & ayudaRutinas.f_str_tablaSQL("ort_programacion") & " SET id_tipoProgramacion = @p0, id_motivoCancelacion = @p1, fechaModificacion = NOW(6), id_usuario_modifico = @p2 " &
                                       "WHERE active = 1 AND (id = @p3 OR id_programacion = @p3) AND id_reporteTecnico = 0 AND id_tipoProgramacion <> @p4 AND eid LIKE @p5",
                                       Nothing, p_int_tipoProgramacion, p_int_motivoCancelacion, p_id_usuario, l_int_cabeza, c_int_tipoReportada, If(p_str_eid, "") & "%")
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class
#End Region

#Region "Seguridad y taxonomía"
    Partial Public Class seg_sesion
        ''' <summary>
        ''' Cierra (sesion = "ok") las sesiones abiertas sin actividad (fechaModificacion) hace más
        ''' de p_int_minutossesion minutos; 0 las cierra todas. Deja en p_int_usuarios cuántos
        ''' usuarios distintos quedaron sin sesión y en p_int_minutos los minutos que ocuparon las
        ''' sesiones cerradas (del ingreso hasta su última actividad más el tiempo de espera, o
        ''' hasta ahora). "" o el error.
        ''' </summary>
        Public Shared Function f_str_cerrarSesiones(ByVal p_int_minutossesion As Integer, ByRef p_int_usuarios As Integer, ByRef p_int_minutos As Integer) As String
            Dim l_int_usuarios As Integer = 0
            Dim l_int_minutos As Integer = 0
            Dim l_str_resultado As String = ayudaRutinas.f_str_enTransaccion(
                Function(l_trn As DbTransaction) As String
                    Dim l_str_tabla As String = ayudaRutinas.f_str_tablaSQL("seg_sesion")
                    Dim l_str_condicion As String = " WHERE active = 1 AND sesion <> @p0 AND fechaModificacion <= NOW() - INTERVAL @p1 MINUTE"
                    Dim l_dtt As DataTable = conexion.f_dtt_ejecutar("SELECT COUNT(DISTINCT id_usuario_modifico) AS usuarios, " &
                                                                    "IFNULL(SUM(GREATEST(TIMESTAMPDIFF(MINUTE, fechaCreacion, LEAST(NOW(), fechaModificacion + INTERVAL @p1 MINUTE)), 0)), 0) AS minutos FROM " &
                                                                    l_str_tabla & l_str_condicion & " FOR UPDATE", l_trn, ayudaRutinas.c_str_sesionCerrada, Math.Max(p_int_minutossesion, 0))
                    l_int_usuarios = Convert.ToInt32(l_dtt.Rows(0)("usuarios"))
                    l_int_minutos = Convert.ToInt32(l_dtt.Rows(0)("minutos"))
                    conexion.f_obj_escalar("UPDATE " & l_str_tabla & " SET sesion = @p0, fechaModificacion = NOW(6)" & l_str_condicion, l_trn, ayudaRutinas.c_str_sesionCerrada, Math.Max(p_int_minutossesion, 0))
                    Return ""
                End Function)
            p_int_usuarios = If(l_str_resultado = "", l_int_usuarios, 0)
            p_int_minutos = If(l_str_resultado = "", l_int_minutos, 0)
            Return l_str_resultado
        End Function
    End Class

    Partial Public Class auditoria
        ''' <summary>
        ''' Los datos de auditoría de las filas de una tabla que cumplen el filtro: id, registro (la
        ''' columna de nombre de la tabla, si la tiene), active, fechaCreacion, fechaModificacion,
        ''' id_usuario_creo, usuarioCreo, id_usuario_modifico, usuarioModifico, eid y uid, de la más
        ''' reciente a la más antigua. La tabla llega con los puntos cambiados por "_" y se consulta
        ''' con el alias de su nombre real, que es como el filtro la nombra ([doc_documento.ot].x).
        ''' </summary>
        Public Shared Function f_dtt_datos_auditoria(ByVal p_tablaConsulta As String, ByVal p_str_filtro As String) As DataTable
            Dim l_str_tabla As String = ayudaRutinas.f_str_tabla(p_tablaConsulta)
            Dim l_str_alias As String = "`" & l_str_tabla & "`"
            Dim l_str_usuarios As String = ayudaRutinas.f_str_tablaSQL("seg_usuario")
            Dim l_str_nombre As String = l_str_tabla.Substring(l_str_tabla.IndexOf("_"c) + 1)
            Dim l_bol_nombre As Boolean = ayudaRutinas.f_strL_columnas(l_str_tabla).Any(Function(c) String.Equals(c, l_str_nombre, StringComparison.OrdinalIgnoreCase))
            Dim l_str_sql As String = "SELECT " & l_str_alias & ".id, " & If(l_bol_nombre, l_str_alias & ".`" & l_str_nombre & "`", "''") & " AS registro, " &
                l_str_alias & ".active, " & l_str_alias & ".fechaCreacion, " & l_str_alias & ".fechaModificacion, " &
                l_str_alias & ".id_usuario_creo, (SELECT u.nombre FROM " & l_str_usuarios & " u WHERE u.id = " & l_str_alias & ".id_usuario_creo) AS usuarioCreo, " &
                l_str_alias & ".id_usuario_modifico, (SELECT u.nombre FROM " & l_str_usuarios & " u WHERE u.id = " & l_str_alias & ".id_usuario_modifico) AS usuarioModifico, " &
                l_str_alias & ".eid, " & l_str_alias & ".uid FROM " & l_str_alias & " AS " & l_str_alias &
                If(String.IsNullOrWhiteSpace(p_str_filtro), "", " WHERE (" & p_str_filtro & ")") &
                " ORDER BY " & l_str_alias & ".fechaModificacion DESC, " & l_str_alias & ".id DESC"
            Return conexion.f_dtt_ejecutar(traductorSQL.f_str_traducir(l_str_sql.Replace(vbCr, " ").Replace(vbLf, " ")), Nothing)
        End Function

        ''' <summary>
        ''' Las sesiones abiertas (activas y con sesion distinta de "ok"): id_sesion, sesion,
        ''' id_usuario_sesion, usuario (nombre), eid, inicio, ultimaActividad, minutosInactivo e
        ''' inactividad, que es 1 si lleva sin actividad más de los minutosSesion configurados para
        ''' su empresa (gen_config seguridad) y 0 si no (o si no hay límite configurado).
        ''' </summary>
        Public Shared Function f_dtt_sesiones_activas() As DataTable
            Dim l_str_sql As String = "SELECT x.*, CASE WHEN x.minutosSesion > 0 AND x.minutosInactivo > x.minutosSesion THEN 1 ELSE 0 END AS inactividad FROM (" &
                "SELECT s.id AS id_sesion, s.sesion, s.id_usuario_modifico AS id_usuario_sesion, (SELECT u.nombre FROM " & ayudaRutinas.f_str_tablaSQL("seg_usuario") & " u WHERE u.id = s.id_usuario_modifico) AS usuario, " &
                "s.eid, s.fechaCreacion AS inicio, s.fechaModificacion AS ultimaActividad, TIMESTAMPDIFF(MINUTE, s.fechaModificacion, NOW()) AS minutosInactivo, " &
                "IFNULL((SELECT CAST(c.valor AS INTEGER) FROM " & ayudaRutinas.f_str_tablaSQL("gen_config") & " c WHERE c.active = 1 AND c.modulo = 'seguridad' AND c.config = 'minutosSesion' " &
                "AND s.eid LIKE CONCAT(c.eid, '%') ORDER BY LENGTH(c.eid) DESC, c.id LIMIT 1), 0) AS minutosSesion " &
                "FROM " & ayudaRutinas.f_str_tablaSQL("seg_sesion") & " s WHERE s.active = 1 AND s.sesion <> @p0) x ORDER BY x.inicio, x.id_sesion"
            Return conexion.f_dtt_ejecutar(l_str_sql, Nothing, ayudaRutinas.c_str_sesionCerrada)
        End Function
    End Class

    Partial Public Class tax_nivelTax
        ''' <summary>
        ''' Los individuos de un nivel de taxonomía: SELECT columnas FROM la vista de la tabla del
        ''' nivel WHERE empresa AND (filtro) ORDER BY orden, como las listas de las tablas.
        ''' </summary>
        Public Shared Function f_dtt_datosNivel(ByVal p_str_tabla As String, ByVal p_str_filtroNivel As String, Optional ByVal p_str_orden As Object = Nothing, Optional ByVal p_str_campos As String = "", Optional ByVal p_str_eid As String = "") As DataTable
            Return f_dtt_listar(p_str_tabla.Replace(".", "_"), p_str_filtroNivel, If(p_str_orden Is Nothing, "", p_str_orden.ToString), p_str_campos, p_str_eid)
        End Function
    End Class
#End Region

#Region "Idae"
    Partial Public Class Idae
        Private Const c_int_tipoActividadReportada As Integer = enu_ort_tipoProgramacion.reporte

        ''' <summary>
        ''' Liquida las actividades de la OT con lo reportado: cada línea de actividad queda con la
        ''' cantidad ejecutada igual a las horas de sus programaciones reportadas activas (y con su
        ''' costo, si las programaciones lo tienen). False si la OT no existe, está inactiva o
        ''' cancelada, o si falla; True si quedó liquidada.
        ''' </summary>
        Public Shared Function f_bol_liquidarOt(ByVal p_int_ot As Integer) As Boolean
            Try
                Dim l_obj As Object = conexion.f_obj_escalar("SELECT COUNT(*) FROM view_doc_documento_ot ot LEFT JOIN view_doc_estadoTipoDocumento e ON e.id = ot.id_estadoTipoDocumento " &
                                                             "WHERE ot.id = @p0 AND ot.active = 1 AND IFNULL(e.estadoTipoDocumento_codigo, '') <> 'CAN'", Nothing, p_int_ot)
                If CInt(l_obj) = 0 Then Return False
                Return ayudaRutinas.f_str_enTransaccion(
                    Function(l_trn As DbTransaction) As String
                        conexion.f_obj_escalar("UPDATE " & ayudaRutinas.f_str_tablaSQL("doc_itemDocumento") & " i JOIN (" &
                                               "SELECT MIN(it.id) AS id_item, r.horas, r.costo FROM view_doc_itemDocumento it JOIN (" &
                                               "SELECT p.`id_catalogo.actividad` AS id_catalogo, SUM(p.duracion) AS horas, SUM(p.costo) AS costo FROM view_ort_programacion p " &
                                               "WHERE p.active = 1 AND p.`id_documento.ot` = @p0 AND p.id_reporteTecnico > 0 AND p.id_tipoProgramacion = @p1 AND p.`id_catalogo.actividad` > 0 " &
                                               "GROUP BY p.`id_catalogo.actividad`) r ON r.id_catalogo = it.id_catalogo " &
                                               "WHERE it.id_documento = @p0 AND it.active = 1 GROUP BY r.id_catalogo, r.horas, r.costo) x ON x.id_item = i.id " &
                                               "SET i.cantidadEjecutado = ROUND(x.horas, 6), i.costoEjecutado = CASE WHEN x.costo > 0 THEN x.costo ELSE i.costoEjecutado END, i.fechaModificacion = NOW(6)",
                                               l_trn, p_int_ot, c_int_tipoActividadReportada)
                        Return ""
                    End Function) = ""
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Las horas entre dos momentos que cumplen las condiciones pedidas: con p_bol_festivas
        ''' solo las de días festivos (gen_diaFestivo), con p_bol_nocturnas solo las nocturnas
        ''' (desde la hora HoraInicioNocturno hasta HoraFinNocturno de gen_config ots; sin fin
        ''' configurado, hasta las 6:00; sin inicio configurado no hay horas nocturnas). Sin
        ''' ninguna de las dos, todas las horas del intervalo.
        ''' </summary>
        Public Shared Function f_dbl_duracionHoras(ByVal p_dat_desde As Date, ByVal p_dat_hasta As Date, ByVal p_bol_festivas As Boolean, ByVal p_bol_nocturnas As Boolean) As Double
            If p_dat_hasta <= p_dat_desde Then Return 0
            Dim l_tsp_inicioNoche As TimeSpan? = Nothing
            Dim l_tsp_finNoche As TimeSpan? = Nothing
            If p_bol_nocturnas Then
                l_tsp_inicioNoche = ayudaRutinas.f_tsp_hora(ayudaRutinas.f_str_configuracion("ots", "HoraInicioNocturno", "01"))
                If Not l_tsp_inicioNoche.HasValue Then Return 0
                l_tsp_finNoche = If(ayudaRutinas.f_tsp_hora(ayudaRutinas.f_str_configuracion("ots", "HoraFinNocturno", "01")), TimeSpan.FromHours(6))
            End If
            Dim l_datL_festivos As HashSet(Of Date) = If(p_bol_festivas, ayudaRutinas.f_datL_festivos(p_dat_desde, p_dat_hasta, ""), Nothing)
            ' Cortes del intervalo: medianoches y, si se piden nocturnas, el inicio y el fin de la noche de cada día.
            Dim l_datL_cortes As New SortedSet(Of Date) From {p_dat_desde, p_dat_hasta}
            Dim l_dat_dia As Date = p_dat_desde.Date
            While l_dat_dia <= p_dat_hasta
                For Each l_dat_corte As Date In {l_dat_dia, l_dat_dia + If(l_tsp_inicioNoche, TimeSpan.Zero), l_dat_dia + If(l_tsp_finNoche, TimeSpan.Zero)}
                    If l_dat_corte > p_dat_desde AndAlso l_dat_corte < p_dat_hasta Then l_datL_cortes.Add(l_dat_corte)
                Next
                l_dat_dia = l_dat_dia.AddDays(1)
            End While
            Dim l_dbl_horas As Double = 0
            Dim l_datV_cortes As Date() = l_datL_cortes.ToArray()
            For i As Integer = 0 To l_datV_cortes.Length - 2
                Dim l_dat_medio As Date = l_datV_cortes(i).AddTicks((l_datV_cortes(i + 1) - l_datV_cortes(i)).Ticks \ 2)
                Dim l_bol_cuenta As Boolean = Not p_bol_festivas OrElse l_datL_festivos.Contains(l_dat_medio.Date)
                If l_bol_cuenta AndAlso p_bol_nocturnas Then
                    Dim l_tsp As TimeSpan = l_dat_medio.TimeOfDay
                    If l_tsp_inicioNoche.Value <= l_tsp_finNoche.Value Then
                        l_bol_cuenta = l_tsp >= l_tsp_inicioNoche.Value AndAlso l_tsp < l_tsp_finNoche.Value
                    Else
                        l_bol_cuenta = l_tsp >= l_tsp_inicioNoche.Value OrElse l_tsp < l_tsp_finNoche.Value
                    End If
                End If
                If l_bol_cuenta Then l_dbl_horas += (l_datV_cortes(i + 1) - l_datV_cortes(i)).TotalHours
            Next
            Return l_dbl_horas
        End Function
    End Class
#End Region

End Namespace

''' <summary>Rutinas generales de la capa de datos que no son de una tabla.</summary>
Public Class cap_general

    ''' <summary>
    ''' Descuenta del tiempo de respuesta las horas hábiles del día de p_dat_fechaLimite, desde ese
    ''' momento, y devuelve cuántas descontó (nunca más de las que faltan). El horario del día es el
    ''' de la estrategia de la prioridad para ese día de la semana (o el de festivo, si el día está
    ''' en gen_diaFestivo de la empresa); sin estrategia, el de programación (p_dat_horaInicio a
    ''' p_dat_horaFin). Mueve p_dat_fechaLimite: al momento en que se cumplen las horas si alcanzan
    ''' ese día, o al comienzo del día siguiente si no.
    ''' </summary>
    Public Shared Function f_int_descontarHoras(ByRef p_dat_fechaLimite As Date, ByVal p_int_horasRespuesta As Integer, ByVal p_obj_estrategia As samm_datos.doc_estrategiaPrioridad,
                                                ByVal p_dat_horaInicio As Date, ByVal p_dat_horaFin As Date, ByVal p_str_eid As String) As Integer
        Dim l_dat_dia As Date = p_dat_fechaLimite.Date
        Dim l_tsp_inicio As TimeSpan = p_dat_horaInicio.TimeOfDay
        Dim l_tsp_fin As TimeSpan = p_dat_horaFin.TimeOfDay
        If p_obj_estrategia IsNot Nothing AndAlso p_obj_estrategia.a_int_id > 0 Then
            Dim l_datV_horario As Date()
            If samm_datos.ayudaRutinas.f_datL_festivos(l_dat_dia, l_dat_dia, p_str_eid).Contains(l_dat_dia) Then
                l_datV_horario = {p_obj_estrategia.a_dat_festivoIni_hh, p_obj_estrategia.a_dat_festivoFin_hh}
            Else
                Select Case l_dat_dia.DayOfWeek
                    Case DayOfWeek.Monday : l_datV_horario = {p_obj_estrategia.a_dat_lunesIni_hh, p_obj_estrategia.a_dat_lunesFin_hh}
                    Case DayOfWeek.Tuesday : l_datV_horario = {p_obj_estrategia.a_dat_martesIni_hh, p_obj_estrategia.a_dat_martesFin_hh}
                    Case DayOfWeek.Wednesday : l_datV_horario = {p_obj_estrategia.a_dat_miercolesIni_hh, p_obj_estrategia.a_dat_miercolesFin_hh}
                    Case DayOfWeek.Thursday : l_datV_horario = {p_obj_estrategia.a_dat_juevesIni_hh, p_obj_estrategia.a_dat_juevesFin_hh}
                    Case DayOfWeek.Friday : l_datV_horario = {p_obj_estrategia.a_dat_viernesIni_hh, p_obj_estrategia.a_dat_viernesFin_hh}
                    Case DayOfWeek.Saturday : l_datV_horario = {p_obj_estrategia.a_dat_sabadoIni_hh, p_obj_estrategia.a_dat_sabadoFin_hh}
                    Case Else : l_datV_horario = {p_obj_estrategia.a_dat_domingoIni_hh, p_obj_estrategia.a_dat_domingoFin_hh}
                End Select
            End If
            l_tsp_inicio = l_datV_horario(0).TimeOfDay
            l_tsp_fin = l_datV_horario(1).TimeOfDay
        End If
        Dim l_dat_desde As Date = If(p_dat_fechaLimite > l_dat_dia + l_tsp_inicio, p_dat_fechaLimite, l_dat_dia + l_tsp_inicio)
        Dim l_dat_hasta As Date = l_dat_dia + l_tsp_fin
        Dim l_int_horas As Integer = 0
        If l_dat_hasta > l_dat_desde Then
            l_int_horas = Math.Min(CInt(Math.Floor((l_dat_hasta - l_dat_desde).TotalHours)), Math.Max(p_int_horasRespuesta, 0))
        End If
        If l_int_horas > 0 AndAlso l_int_horas = p_int_horasRespuesta Then
            p_dat_fechaLimite = l_dat_desde.AddHours(l_int_horas)
        Else
            p_dat_fechaLimite = l_dat_dia.AddDays(1)
        End If
        Return l_int_horas
    End Function
End Class
