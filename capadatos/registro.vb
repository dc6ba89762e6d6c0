Imports System.Data.Common
Imports System.Globalization
Imports System.Reflection

Namespace samm_datos

    ''' <summary>
    ''' Comportamiento común de las clases de tabla. Cada clase declara sus propiedades a_&lt;tipo&gt;_&lt;columna&gt;
    ''' y esta base las carga y guarda. La tabla de una clase es la que se llama igual cambiando los
    ''' puntos por "_" (doc_documento_ot es [doc_documento.ot]); una columna con punto se escribe
    ''' igual (a_int_id_documento_ot es [id_documento.ot]). Una tabla cuyo id es foránea de otra
    ''' (doc_documento.ot de doc_documento) guarda en la tabla padre las columnas que esa tiene, con
    ''' el mismo id. Cada tabla lleva además eid, uid, active y la auditoría de creación y
    ''' modificación. Las listas se leen de la vista view_&lt;clase&gt;.
    ''' </summary>
    Public MustInherit Class registro

        Private Shared ReadOnly s_strV_estandar As String() = {"id", "eid", "uid", "active", "fechacreacion", "fechamodificacion", "id_usuario_creo", "id_usuario_modifico"}
        Private Shared ReadOnly s_dat_fechaVacia As New Date(1900, 1, 1)
        Private Shared ReadOnly s_objV_bloqueo As New Object
        Private Shared s_dic_tablas As Dictionary(Of String, String)
        Private Shared s_dic_columnas As Dictionary(Of String, List(Of String))
        Private Shared s_dic_padres As Dictionary(Of String, String)
        Private Shared ReadOnly s_dic_mapas As New Dictionary(Of Type, mapaTabla())

        Private m_int_idUsuario As Integer
        Private m_str_eid As String = ""
        Private m_str_uid As String = ""
        Private m_int_idUsuarioModifico As Integer
        ' Las columnas de la fila cargada que la clase no tiene como propiedad, por tabla: se
        ' vuelven a escribir, de modo que cargar una fila e insertarla la copia entera.
        Private ReadOnly m_dic_otrasColumnas As New Dictionary(Of String, Dictionary(Of String, Object))

        Public Property a_int_id As Integer
        Public Property a_bol_active As Boolean = True

        Protected Sub New(ByVal p_int_idUsuario As Integer)
            m_int_idUsuario = p_int_idUsuario
            ' Los textos de un registro vacío valen "", como los de una fila cargada.
            For Each l_prp As PropertyInfo In Me.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If l_prp.PropertyType Is GetType(String) AndAlso l_prp.CanWrite AndAlso l_prp.Name.StartsWith("a_str_") Then l_prp.SetValue(Me, "")
            Next
        End Sub

        Protected Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            Me.New(p_int_idUsuario)
            For Each l_obj_mapa As mapaTabla In f_objV_mapas(Me.GetType())
                Dim l_dtt As DataTable = conexion.f_dtt_ejecutar("SELECT * FROM `" & l_obj_mapa.tabla & "` WHERE id = @p0", Nothing, p_int_id)
                If l_dtt.Rows.Count = 0 Then
                    Exit For
                End If
                Dim l_dtr As DataRow = l_dtt.Rows(0)
                For Each l_par As KeyValuePair(Of PropertyInfo, String) In l_obj_mapa.propiedades
                    l_par.Key.SetValue(Me, f_obj_valor(l_dtr(l_par.Value), l_par.Key.PropertyType))
                Next
                Dim l_dic_otras As New Dictionary(Of String, Object)
                For Each l_str_columna As String In s_dic_columnas(l_obj_mapa.tabla)
                    If Not s_strV_estandar.Contains(l_str_columna.ToLowerInvariant()) AndAlso Not l_obj_mapa.propiedades.Any(Function(p) p.Value = l_str_columna) Then
                        l_dic_otras(l_str_columna) = l_dtr(l_str_columna)
                    End If
                Next
                m_dic_otrasColumnas(l_obj_mapa.tabla) = l_dic_otras
                a_int_id = CInt(l_dtr("id"))
                a_bol_active = CBool(l_dtr("active"))
                m_str_eid = l_dtr("eid").ToString
                m_str_uid = l_dtr("uid").ToString
                m_int_idUsuarioModifico = CInt(f_obj_valor(l_dtr("id_usuario_modifico"), GetType(Integer)))
            Next
        End Sub

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_idUsuarioModifico
        End Function

        ''' <summary>
        ''' Inserta el registro como una fila nueva (aunque el objeto venga de una fila cargada) y
        ''' deja su id en a_int_id. El uid guardado es la licencia (lo que hay antes del primer "_"
        ''' del uid recibido) seguida de un identificador nuevo.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Try
                m_str_eid = If(p_str_eid, "")
                m_str_uid = f_str_nuevoUid(p_str_uid)
                m_int_idUsuarioModifico = m_int_idUsuario
                Dim l_int_id As Integer = 0
                For Each l_obj_mapa As mapaTabla In f_objV_mapas(Me.GetType())
                    Dim l_strL_columnas As New List(Of String)
                    Dim l_objL_valores As New List(Of Object)
                    If l_int_id > 0 Then
                        l_strL_columnas.Add("id")
                        l_objL_valores.Add(l_int_id)
                    End If
                    s_agregarValores(l_obj_mapa, l_strL_columnas, l_objL_valores, True)
                    Dim l_str_sql As String = "INSERT INTO `" & l_obj_mapa.tabla & "` (" & String.Join(", ", l_strL_columnas.Select(Function(c) "`" & c & "`")) &
                        ") VALUES (" & String.Join(", ", l_strL_columnas.Select(Function(c, i) "@p" & i)) & "); SELECT LAST_INSERT_ID();"
                    Dim l_obj_id As Object = conexion.f_obj_escalar(l_str_sql, p_obj_transaccion, l_objL_valores.ToArray())
                    If l_int_id = 0 Then
                        l_int_id = CInt(l_obj_id)
                    End If
                Next
                a_int_id = l_int_id
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Guarda todas las columnas de la fila a_int_id y le da un uid nuevo.</summary>
        Public Function f_strActualizar(Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Try
                m_str_uid = f_str_nuevoUid(m_str_uid)
                m_int_idUsuarioModifico = m_int_idUsuario
                For Each l_obj_mapa As mapaTabla In f_objV_mapas(Me.GetType())
                    Dim l_strL_columnas As New List(Of String)
                    Dim l_objL_valores As New List(Of Object)
                    s_agregarValores(l_obj_mapa, l_strL_columnas, l_objL_valores, False)
                    l_objL_valores.Add(a_int_id)
                    Dim l_str_sql As String = "UPDATE `" & l_obj_mapa.tabla & "` SET " &
                        String.Join(", ", l_strL_columnas.Select(Function(c, i) "`" & c & "` = @p" & i)) & " WHERE id = @p" & l_strL_columnas.Count
                    conexion.f_obj_escalar(l_str_sql, p_obj_transaccion, l_objL_valores.ToArray())
                Next
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Guarda solo a_bol_active de la fila a_int_id (borrado lógico o restauración).</summary>
        Public Function f_strActivar(Optional ByVal p_obj_transaccion As DbTransaction = Nothing) As String
            Return f_str_activar(Me.GetType(), a_int_id, a_bol_active, m_int_idUsuario, p_obj_transaccion)
        End Function

        ''' <summary>Implementa f_strActivarXID de cada clase: activo "1" o "0" para la fila del id.</summary>
        Protected Shared Function f_str_activarXID(ByVal p_typ_clase As Type, ByVal p_str_id As String, ByVal p_str_activo As String, ByVal p_int_idUsuario As Integer, ByVal p_obj_transaccion As DbTransaction) As String
            Dim l_bol_activo As Boolean = (p_str_activo.Trim() = "1" OrElse p_str_activo.Trim().ToLower() = "true")
            Return f_str_activar(p_typ_clase, CInt(p_str_id), l_bol_activo, p_int_idUsuario, p_obj_transaccion)
        End Function

        Private Shared Function f_str_activar(ByVal p_typ_clase As Type, ByVal p_int_id As Integer, ByVal p_bol_activo As Boolean, ByVal p_int_idUsuario As Integer, ByVal p_obj_transaccion As DbTransaction) As String
            Try
                For Each l_obj_mapa As mapaTabla In f_objV_mapas(p_typ_clase)
                    conexion.f_obj_escalar("UPDATE `" & l_obj_mapa.tabla & "` SET active = @p0, id_usuario_modifico = @p1, fechaModificacion = NOW(6) WHERE id = @p2",
                                           p_obj_transaccion, p_bol_activo, p_int_idUsuario, p_int_id)
                Next
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Implementa f_dtt&lt;tabla&gt;s de cada clase: SELECT columnas FROM view_&lt;clase&gt; WHERE eid AND (filtro)
        ''' ORDER BY orden, en una sola línea. La condición de empresa va antes del filtro porque hay
        ''' filtros que cierran el paréntesis ellos mismos. Sin eid no se filtra por empresa; con eid se
        ''' ven la empresa y las que cuelgan de ella (sus códigos empiezan por el suyo).
        ''' </summary>
        Protected Shared Function f_dtt_listar(ByVal p_str_clase As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim l_strL_condiciones As New List(Of String)
            Dim l_objL_valores As New List(Of Object)
            If Not String.IsNullOrEmpty(p_str_eid) Then
                l_strL_condiciones.Add("eid LIKE @p0")
                l_objL_valores.Add(p_str_eid & "%")
            End If
            If Not String.IsNullOrWhiteSpace(p_str_filtro) Then
                l_strL_condiciones.Add("(" & p_str_filtro & ")")
            End If
            Dim l_str_sql As String = "SELECT " & IIf(String.IsNullOrWhiteSpace(p_str_campos), "*", p_str_campos).ToString & " FROM view_" & p_str_clase
            If l_strL_condiciones.Count > 0 Then
                l_str_sql &= " WHERE " & String.Join(" AND ", l_strL_condiciones)
            End If
            If Not String.IsNullOrWhiteSpace(p_str_orden) Then
                l_str_sql &= " ORDER BY " & p_str_orden
            End If
            Return conexion.f_dtt_ejecutar(traductorSQL.f_str_traducir(l_str_sql.Replace(vbCr, " ").Replace(vbLf, " ")), Nothing, l_objL_valores.ToArray())
        End Function

        Private Sub s_agregarValores(ByVal p_obj_mapa As mapaTabla, ByVal p_strL_columnas As List(Of String), ByVal p_objL_valores As List(Of Object), ByVal p_bol_nuevo As Boolean)
            For Each l_par As KeyValuePair(Of PropertyInfo, String) In p_obj_mapa.propiedades
                p_strL_columnas.Add(l_par.Value)
                p_objL_valores.Add(f_obj_valorBD(l_par.Key.GetValue(Me)))
            Next
            Dim l_dic_otras As Dictionary(Of String, Object) = Nothing
            If m_dic_otrasColumnas.TryGetValue(p_obj_mapa.tabla, l_dic_otras) Then
                p_strL_columnas.AddRange(l_dic_otras.Keys)
                p_objL_valores.AddRange(l_dic_otras.Values)
            End If
            Dim l_dat_ahora As Date = Now
            If p_bol_nuevo Then
                p_strL_columnas.AddRange({"eid", "fechaCreacion", "id_usuario_creo"})
                p_objL_valores.AddRange({m_str_eid, l_dat_ahora, m_int_idUsuario})
            End If
            p_strL_columnas.AddRange({"uid", "active", "fechaModificacion", "id_usuario_modifico"})
            p_objL_valores.AddRange({m_str_uid, a_bol_active, l_dat_ahora, m_int_idUsuario})
        End Sub

        Private Shared Function f_str_nuevoUid(ByVal p_str_uid As String) As String
            Return If(p_str_uid, "").Split("_"c)(0) & "_" & Guid.NewGuid().ToString("N")
        End Function

        ''' <summary>Las fechas anteriores a 1900 (una fecha sin dar) se guardan como 1900-01-01.</summary>
        Private Shared Function f_obj_valorBD(ByVal p_obj_valor As Object) As Object
            If TypeOf p_obj_valor Is Date AndAlso CDate(p_obj_valor) < s_dat_fechaVacia Then
                Return s_dat_fechaVacia
            End If
            If p_obj_valor Is Nothing Then
                Return ""
            End If
            Return p_obj_valor
        End Function

        Private Shared Function f_obj_valor(ByVal p_obj_valor As Object, ByVal p_typ_tipo As Type) As Object
            If p_obj_valor Is Nothing OrElse IsDBNull(p_obj_valor) Then
                If p_typ_tipo Is GetType(String) Then Return ""
                If p_typ_tipo Is GetType(Date) Then Return s_dat_fechaVacia
                Return Activator.CreateInstance(p_typ_tipo)
            End If
            If p_typ_tipo.IsEnum Then
                Return [Enum].ToObject(p_typ_tipo, Convert.ToInt32(p_obj_valor, CultureInfo.InvariantCulture))
            End If
            Return Convert.ChangeType(p_obj_valor, p_typ_tipo, CultureInfo.InvariantCulture)
        End Function

#Region "Metadatos"
        ''' <summary>Columnas de una tabla física y las propiedades de la clase que van en ella.</summary>
        Private Class mapaTabla
            Public tabla As String
            Public propiedades As New List(Of KeyValuePair(Of PropertyInfo, String))
        End Class

        ''' <summary>
        ''' Las tablas físicas de una clase, la padre primero. Una propiedad a_x_nombre va a la
        ''' columna cuyo nombre, con los puntos cambiados por "_", es "nombre".
        ''' </summary>
        Private Shared Function f_objV_mapas(ByVal p_typ_clase As Type) As mapaTabla()
            SyncLock s_objV_bloqueo
                Dim l_objV_mapas As mapaTabla() = Nothing
                If s_dic_mapas.TryGetValue(p_typ_clase, l_objV_mapas) Then
                    Return l_objV_mapas
                End If
                s_cargarMetadatos()
                Dim l_str_tabla As String = Nothing
                If Not s_dic_tablas.TryGetValue(p_typ_clase.Name.ToLowerInvariant(), l_str_tabla) Then
                    Throw New InvalidOperationException("No existe la tabla de la clase " & p_typ_clase.Name)
                End If
                Dim l_strL_tablas As New List(Of String) From {l_str_tabla}
                Dim l_str_padre As String = Nothing
                While s_dic_padres.TryGetValue(l_strL_tablas(0), l_str_padre)
                    l_strL_tablas.Insert(0, l_str_padre)
                End While
                Dim l_objL_mapas As New List(Of mapaTabla)
                For Each l_str_fisica As String In l_strL_tablas
                    l_objL_mapas.Add(New mapaTabla With {.tabla = l_str_fisica})
                Next
                For Each l_prp As PropertyInfo In p_typ_clase.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                    Dim l_str_nombre As String = l_prp.Name
                    If Not l_str_nombre.StartsWith("a_") OrElse l_str_nombre = "a_int_id" OrElse l_str_nombre = "a_bol_active" OrElse Not l_prp.CanWrite Then
                        Continue For
                    End If
                    l_str_nombre = l_str_nombre.Substring(l_str_nombre.IndexOf("_"c, 2) + 1).ToLowerInvariant()
                    Dim l_bol_ubicada As Boolean = False
                    For Each l_obj_mapa As mapaTabla In l_objL_mapas
                        For Each l_str_columna As String In s_dic_columnas(l_obj_mapa.tabla)
                            If l_str_columna.Replace(".", "_").ToLowerInvariant() = l_str_nombre Then
                                l_obj_mapa.propiedades.Add(New KeyValuePair(Of PropertyInfo, String)(l_prp, l_str_columna))
                                l_bol_ubicada = True
                                Exit For
                            End If
                        Next
                        If l_bol_ubicada Then Exit For
                    Next
                    If Not l_bol_ubicada Then
                        Throw New InvalidOperationException("La propiedad " & l_prp.Name & " de " & p_typ_clase.Name & " no tiene columna en " & String.Join(", ", l_strL_tablas))
                    End If
                Next
                l_objV_mapas = l_objL_mapas.ToArray()
                s_dic_mapas(p_typ_clase) = l_objV_mapas
                Return l_objV_mapas
            End SyncLock
        End Function

        Private Shared Sub s_cargarMetadatos()
            If s_dic_tablas IsNot Nothing Then
                Return
            End If
            Dim l_dic_tablas As New Dictionary(Of String, String)
            Dim l_dic_columnas As New Dictionary(Of String, List(Of String))
            Dim l_dic_padres As New Dictionary(Of String, String)
            For Each l_dtr As DataRow In conexion.f_dtt_ejecutar("SELECT table_name AS tabla, column_name AS columna FROM information_schema.columns WHERE table_schema = DATABASE() AND is_generated = 'NEVER' " &
                                                                  "AND table_name IN (SELECT table_name FROM information_schema.tables WHERE table_schema = DATABASE() AND table_type = 'BASE TABLE') ORDER BY ordinal_position", Nothing).Rows
                Dim l_str_tabla As String = l_dtr("tabla").ToString
                If Not l_dic_columnas.ContainsKey(l_str_tabla) Then
                    l_dic_columnas(l_str_tabla) = New List(Of String)
                    l_dic_tablas(l_str_tabla.Replace(".", "_").ToLowerInvariant()) = l_str_tabla
                End If
                l_dic_columnas(l_str_tabla).Add(l_dtr("columna").ToString)
            Next
            For Each l_dtr As DataRow In conexion.f_dtt_ejecutar("SELECT table_name AS tabla, referenced_table_name AS padre FROM information_schema.key_column_usage " &
                                                                  "WHERE table_schema = DATABASE() AND column_name = 'id' AND referenced_table_name IS NOT NULL", Nothing).Rows
                l_dic_padres(l_dtr("tabla").ToString) = l_dtr("padre").ToString
            Next
            s_dic_columnas = l_dic_columnas
            s_dic_padres = l_dic_padres
            s_dic_tablas = l_dic_tablas
        End Sub
#End Region
    End Class

End Namespace
