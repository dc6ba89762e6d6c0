Imports capadatos
Imports capadatos.samm_datos
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Diagnostics
Imports System.Resources
Imports Newtonsoft.Json.Linq
Imports System.Globalization

Public Class Aplicacion

    ''' <summary>
    ''' Cached site address behind f_str_sitioWeb; being Shared, it is one value for the whole
    ''' process, so a value set through the property replaces the configured one for every caller.
    ''' </summary>
    Private Shared sitioWeb As String
    ''' <summary>
    ''' Per-instance company list shared by f_bol_instalacionMultiempresa and f_dtt_listadoEmpresas;
    ''' whichever of them runs first on an instance decides which rows the other sees.
    ''' </summary>
    Private m_dtt_empresas As DataTable
    ''' <summary>
    ''' Shared table metadata; this class only assigns it while it is Nothing, so it is loaded once
    ''' per process and never refreshed here.
    ''' </summary>
    Private Shared m_dtt_tablas As DataTable = Nothing
    ''' <summary>
    ''' Shared column metadata for all tables, keyed by the tabla and columna columns;
    ''' f_dtt_columnas fills it, and two methods below read it without filling it.
    ''' </summary>
    Private Shared m_dtt_columnas As DataTable = Nothing

    Public Shared Property f_str_sitioWeb As String
        Get
            ' VB's = "" comparison is also True for Nothing, so the configuration is read on the
            ' first call and again whenever the cached value is empty.
            If sitioWeb = "" Then
                Try

                    ' AppSettingsReader.GetValue throws when the key is missing; the empty Catch
                    ' swallows that, so the getter returns Nothing and tries the read again on the
                    ' next call.
                    sitioWeb = New System.Configuration.AppSettingsReader().GetValue("sitioSammWeb", GetType(System.String))

                Catch ex As Exception

                End Try
            End If
            Return sitioWeb
        End Get
        Set(ByVal value As String)
            ' Setting an empty string makes the next Get fall back to the sitioSammWeb setting
            ' again.
            sitioWeb = value
        End Set
    End Property

    Public Shared Function f_str_version() As String
        ' GetExecutingAssembly is the assembly that contains this class, so the version reported
        ' is that file's version.
        Dim nombreEnsamblado As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        f_str_version = FileVersionInfo.GetVersionInfo(nombreEnsamblado).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(nombreEnsamblado).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(nombreEnsamblado).FileBuildPart & "." & FileVersionInfo.GetVersionInfo(nombreEnsamblado).FilePrivatePart
    End Function

    ' ----------------------------------------------------------------------
    ' Determina si se puede visualizar solo el codigo padre
    ' ----------------------------------------------------------------------
    Public Shared Function f_bol_esEmpresaHoja(ByVal p_str_codigoEmpresa As String) As Boolean
        Dim dtt_hijos As DataTable

        ' Company codes nest by prefix: the filter returns the given code plus every code starting
        ' with it, with single quotes doubled so the value stays inside the string literal.
        dtt_hijos = gen_empresa.f_dttgen_empresas("codigo like '" & Replace(p_str_codigoEmpresa, "'", "''") & "%'", "", "", "")

        ' Exactly one match means the company has no children; with codes 01, 0101 and 0102, "01"
        ' finds three rows and gives False while "0101" finds one and gives True. An unknown code
        ' finds none and also gives False.
        If dtt_hijos.Rows.Count = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Edit rights come from two checks in order: a uid whose first underscore-separated part
    ''' equals the configured licencia, then an access row for that uid. The licencia read has no
    ''' Try, so a missing key throws to the caller.
    ''' </summary>
    Public Shared Function f_bol_registroEditable(ByVal p_str_uid As String, ByVal p_str_tabla As String) As Boolean
        Dim dtt_accesos As DataTable
        Dim kie_licencia As String

        'Traer la licencia del espacio de salvamento
        kie_licencia = New System.Configuration.AppSettingsReader().GetValue("licencia", GetType(System.String)).ToString

        ' Split on "_" returns the whole string when there is no underscore, so with licencia
        ' "ABC" both uid "ABC" and uid "ABC_17" are editable without the database lookup.
        If kie_licencia = p_str_uid.Split("_")(0) Then
            Return True
        End If

        ' Reached only for uids of another licence; any single row with esSalida=0 and edita=1 for
        ' the quote-escaped uid is enough.
        dtt_accesos = gen_accesosSamm.f_dttgen_accesosSammes("esSalida=0 and edita=1 and accesosSAMM='" & Replace(p_str_uid, "'", "''") & "'", "", "", "")
        If dtt_accesos.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If


    End Function

    ' 13.03.29
    ' Determina si la instalacion es multiempresa
    ' ------------------------------------------------------------
    Public Function f_bol_instalacionMultiempresa() As Boolean
        ' Loads every company (empty filter) into the instance cache; more than one row means
        ' multi-company, zero or one means False. Because f_dtt_listadoEmpresas reuses a
        ' non-Nothing cache, calling this first on the same instance makes the later listing
        ' contain every company whatever p_eid it gets.
        f_bol_instalacionMultiempresa = False
        m_dtt_empresas = gen_empresa.f_dttgen_empresas("", "", "", "")
        If m_dtt_empresas.Rows.Count > 1 Then
            f_bol_instalacionMultiempresa = True
        End If
    End Function

    ' Trae parametros generales
    ' -----------------------------------------------------------
    ' 15.03.06
    ' -----------------------------------------------------------
    Public Shared Function f_str_parametroGeneral(ByVal p_str_clave As String, ByVal p_str_modulo As String, ByVal p_str_eid As String) As String
        Dim dtt_gen_config As DataTable

        ' Starts at "" so a missing parameter yields an empty string rather than Nothing.
        f_str_parametroGeneral = ""
        ' Matches eid, modulo and config, each quote-escaped, and also passes the eid as the data
        ' layer's company argument; only the first matching row's valor is used.
        dtt_gen_config = gen_config.f_dttgen_configes("eid='" & Replace(p_str_eid, "'", "''") & "' and modulo='" & Replace(p_str_modulo, "'", "''") & "' and config='" & Replace(p_str_clave, "'", "''") & "'", "", "", p_str_eid)

        If dtt_gen_config.Rows.Count > 0 Then
            f_str_parametroGeneral = dtt_gen_config.Rows(0).Item("valor").ToString
        End If
    End Function

    ' Valida credenciales de licencia by series api
    ' --------------------------------------------------------------
    Public Shared Function f_str_ApiCredenciales(ByVal p_str_usuario As String, ByVal p_str_clave As String) As String
        ' The urlSoporte setting holds three parts separated by ";": a support URL and two
        ' credential parts used for both the token request and API authentication.
        Dim v_str_urlSoporteAPI As String
        ' Every exception in the exchange, including a missing urlSoporte key or a setting with
        ' fewer than three parts, ends in the empty Catch, and the method returns "" in all cases.
        Try
            Dim value As String = New System.Configuration.AppSettingsReader().GetValue("urlSoporte", GetType(System.String)).ToString
            Dim valores() As String
            valores = value.Split(";")
            v_str_urlSoporteAPI = valores(0)
            Dim kie_urlAPI As String = ""
            Dim ws As New samm_notificacion.WebServices("", "")

            Dim jObject As JObject
            Dim jResult As JObject
            Dim kie_token As String
            ' The calls must run in this order: the token from the first reply authorises the
            ' lookup of urlAPI, and urlAPI is where both authentication and the credential send
            ' go.
            jObject = JObject.Parse(ws.f_str_obtenerTokenSitio(v_str_urlSoporteAPI, valores(1), valores(2)))
            kie_token = CType(jObject("token"), String)
            jResult = JObject.Parse(ws.f_str_obtenerUrl(v_str_urlSoporteAPI, kie_token))
            kie_urlAPI = CType(jResult("urlAPI"), String)
            ' The authenticated API user returned here is what gets sent with the licence below.
            Dim f_str_usuarioApi As String = ws.f_str_authenticateApi(kie_urlAPI, valores(1), valores(2))

            Dim v_str_Resultado As String = ""
            Dim v_str_nombre As String = ""
            Dim kie_licencia As String = String.Empty
            Try
                ' A missing licencia key is caught on its own, so the credentials are still sent
                ' with an empty licence instead of aborting.
                kie_licencia = New System.Configuration.AppSettingsReader().GetValue("licencia", GetType(System.String))

            Catch ex As Exception

            End Try
            ws.f_str_enviarCredencialesApi(kie_urlAPI, f_str_usuarioApi, kie_licencia)

        Catch ex As Exception

        End Try

        Return ""
    End Function

    ' Determina si una tabla es multiempresa
    ' ----------------------------------------------------------------------
    Public Shared Function f_bol_tablaMultiempresa(ByVal p_str_tabla As String) As Boolean
        ' Lazy load shared with f_str_nombreTabla; whichever runs first fills the cache for both.
        If m_dtt_tablas Is Nothing Then
            m_dtt_tablas = tablas.f_dtt_tablas(TriState.UseDefault)
        End If

        ' A table counts as multi-company unless a metadata row marks it esmultiempresa=0, so a
        ' name with no metadata row at all also returns True. IIf returns Object, converted to
        ' Boolean on return.
        Return IIf(m_dtt_tablas.Select("esmultiempresa=0 and tabla='" & p_str_tabla & "'").Length = 0, True, False)
    End Function

    ' 14.04.11
    ' Trae todas las columnas de una tabla
    ' ----------------------------------------------------------------------
    Public Shared Function f_dtt_columnas(ByVal p_str_tabla As String) As DataTable
        Dim dtv As DataView

        ' The cache is also reloaded when it exists but holds zero rows.
        If m_dtt_columnas Is Nothing OrElse m_dtt_columnas.Rows.Count = 0 Then
            m_dtt_columnas = columnas.f_dtt_columnas("")
        End If

        'La vista busca por tabla
        dtv = New DataView(m_dtt_columnas, "tabla='" & p_str_tabla & "'", "", DataViewRowState.OriginalRows)
        f_dtt_columnas = dtv.ToTable
    End Function

    ' Trae la empresa por defecto
    ' 13.03.26
    ' ----------------------------------------------------------------------
    Public Shared Function f_str_EmpresaPorDefecto() As String
        Dim dtt_empresas As DataTable

        ' Empty filter, so the first row is simply the first company in the order the data layer
        ' returns them; with no companies the result is "".
        dtt_empresas = gen_empresa.f_dttgen_empresas("", "", "", "")


        If dtt_empresas.Rows.Count > 0 Then
            Return dtt_empresas.Rows(0).Item("codigo").ToString
        Else
            Return ""
        End If
    End Function

    ' Trae el listado de las empresas
    ' ------------------------------------------------------------------------------------------
    Public Function f_dtt_listadoEmpresas(p_eid As String) As DataView

        ' Loads companies whose codigo starts with p_eid, ordered by codigo, only while this
        ' instance has no cached list; later calls reuse it even with another p_eid.
        If m_dtt_empresas Is Nothing Then
            m_dtt_empresas = gen_empresa.f_dttgen_empresas("codigo like '" & Replace(p_eid, "'", "''") & "%'", "codigo", "empresa,codigo", "")
        End If

        ' A copy is edited so the dot padding is not applied again to the cached rows on each
        ' call.
        Dim dtt_listado As DataTable = m_dtt_empresas.Copy()
        For Each dtr_empresa As DataRow In dtt_listado.Rows
            ' Pads each name on the left with codigo length minus two dots, e.g. codigo "0101" and
            ' empresa "Norte" give "..Norte" and a two-character codigo adds nothing; a width
            ' below the name's length leaves it unchanged.
            dtr_empresa.Item("empresa") = dtr_empresa.Item("empresa").ToString.PadLeft(dtr_empresa.Item("empresa").ToString.Length + dtr_empresa.Item("codigo").ToString.Length - 2, ".")
        Next dtr_empresa
        ' Sorting by codigo puts each company right after its parent prefix, so the dots read as a
        ' tree.
        Return New DataView(dtt_listado, "", "codigo", DataViewRowState.CurrentRows)
    End Function

    ' Trae el id del perfil de administrador de la seguridad
    ' ------------------------------------------------------------------------------------------
    Public Shared Function f_int_idPerfilSuperAdministrador() As Integer
        ' A fixed role id, not read from the database.
        Return 1
    End Function

    Public Shared Function f_str_nombreTabla(ByVal p_str_tabla As String) As String
        'Busca la tabla más cercana a la secundaria
        Dim dtr_tablas() As DataRow

        If m_dtt_tablas Is Nothing Then
            m_dtt_tablas = tablas.f_dtt_tablas(TriState.UseDefault)
        End If

        ' Resolves a short name to a table name carrying a four-character prefix, e.g. "contacto"
        ' to a table such as ter_contacto: LIKE keeps names ending in the short name and the
        ' length test keeps those exactly four characters longer.
        dtr_tablas = m_dtt_tablas.Select("tabla like '%" & p_str_tabla & "' and len(tabla)=" & p_str_tabla.Length + 4)
        ' Only a single match is accepted; none or several fall through to the retry or to "".
        If dtr_tablas.Length = 1 Then
            Return dtr_tablas(0).Item("tabla").ToString
        ElseIf p_str_tabla.Contains("_") Then
            ' A name with underscores is retried with its part before the first underscore, so
            ' "contacto_responsable" becomes "contacto"; the recursion ends because each step
            ' shortens the name.
            Return f_str_nombreTabla(p_str_tabla.Split("_")(0))
        Else
            ' Callers pass this empty result on as a table name, and the column lookups then match
            ' only metadata rows whose tabla is empty.
            Return ""
        End If

    End Function

    ' Trae el listado de columnas a mostrar en la grilla dependiendo del tipo de tabla 
    ' que se esta gestionando (caso especial en documentos, catalogos, actividades, archivos.)
    ' para mostrar las llaves forãneas e intermedias.
    ' ----------------------------------------------------------------------
    Public Shared Function f_dtt_columnasGrilla(ByVal p_str_tabla As String, ByVal p_bln_soloPrincipalesForaneas As Boolean, Optional p_bln_exportar As Boolean = False) As DataTable
        'Construye las columnas foraneas que trae al buscador
        Dim dtt_columnas As DataTable
        Dim var_columnaForanea As String
        Dim var_calidadColumna As String
        Dim var_tablaForanea As String

        ' Starts from a copy of the table's own column metadata, collects extra rows for foreign
        ' keys in col_columnasForaneas, appends them after the loop, then filters and sorts;
        ' editing rows inside the For Each is fine because the collection itself is not changed.
        dtt_columnas = f_dtt_columnas(p_str_tabla)
        var_columnaForanea = ""
        Dim col_columnasForaneas As New ArrayList
        var_calidadColumna = ""
        For Each dtr_columnas As DataRow In dtt_columnas.Rows
            var_calidadColumna = ""
            var_columnaForanea = dtr_columnas.Item("columna")
            ' Audit columns pointing at users are never expanded.
            If Not var_columnaForanea.ToLower = "id_usuario_modifico" And Not var_columnaForanea.ToLower = "id_usuario_creo" Then
                If var_columnaForanea.Split("_").Length > 1 Then
                    If var_columnaForanea.Split("_")(0) = "id" Then
                        ' Only columns shaped id_<name> reach here; a name equal to the table name
                        ' after its four-character prefix, e.g. id_documento.ot on
                        ' doc_documento.ot, is a self reference handled as padre below. The table
                        ' name must have at least four characters or Substring throws.
                        If var_columnaForanea.Substring(3) <> p_str_tabla.Substring(4) Then
                            If var_columnaForanea.Split("_").Length = 2 Then
                                'aqui está la llave primaria de la foránea, por ejemplo proyecto.contacto
                                var_tablaForanea = f_str_nombreTabla(var_columnaForanea.Split("_")(1))

                                ' 22.04.03
                                s_columnasForaneas(var_tablaForanea, col_columnasForaneas, dtt_columnas, "", p_bln_soloPrincipalesForaneas, dtr_columnas.Item("ordengrilla"))

                                'Si tiene un punto y existe la tabla padre
                                'Agrega al listado las columnas principales de la primaria, por ejemplo del proyecto.contacto
                                ' 22.00.26
                                If var_tablaForanea.Contains(".") Then
                                    ' For a dotted foreign table such as doc_documento.ot, the
                                    ' parent doc_documento also adds all its columns, named after
                                    ' the dotted table and leaving out the parent's own main
                                    ' column (last argument False).
                                    s_columnasForaneas(var_tablaForanea.Split(".")(0), col_columnasForaneas, dtt_columnas, "", False, dtr_columnas.Item("ordengrilla"), var_tablaForanea, False)
                                End If
                            ElseIf var_columnaForanea.Split("_").Length = 3 Then
                                ' CASO ESPECIAL DE LAS TABLAS DE CALIDAD 
                                ' 18.04.09
                                ' Agrega la tabla perteneciente al contacto secundario de la calidad
                                var_calidadColumna = var_columnaForanea.Split("_")(2)
                                ' 22.04.03
                                s_columnasForaneas(f_str_nombreTabla(var_columnaForanea.Split("_")(1)), col_columnasForaneas, dtt_columnas, var_columnaForanea.Split("_")(2), p_bln_soloPrincipalesForaneas, dtr_columnas.Item("ordengrilla"))
                                ' --------------------------------------------------------
                            End If
                        Else
                            'Caso para doc_documento_ot.padre
                            var_calidadColumna = "padre"
                            ' Self reference: the table's own columns are added again under the
                            ' qualifier padre.
                            s_columnasForaneas(p_str_tabla, col_columnasForaneas, dtt_columnas, "padre", p_bln_soloPrincipalesForaneas, dtr_columnas.Item("ordengrilla"))
                        End If
                        '17.03.17 --------------------------------------------------
                        If var_columnaForanea.Contains("_") And var_columnaForanea.Contains(".") And p_bln_exportar Then
                            ' Exporting a key to a dotted table, e.g. id_catalogo.equipo, gives
                            ' varColumna cat_catalogo (first three letters, underscore, name) and
                            ' qualifier equipo, so all cat_catalogo columns are added as
                            ' cat_catalogo_equipo_<column>. The part before the dot needs at least
                            ' three characters.
                            Dim varColumna = var_columnaForanea.Split("_")(1).Split(".")(0).Substring(0, 3) & "_" & var_columnaForanea.Split("_")(1).Split(".")(0)

                            s_columnasForaneas(varColumna, col_columnasForaneas, dtt_columnas, var_columnaForanea.Split("_")(1).Split(".")(1), False, dtr_columnas.Item("ordengrilla"))

                            ' Pasa por encima y borra de las columnas
                            For Each dtrCampo As DataRow In col_columnasForaneas
                                ' The excluded name rebuilds the parent's own main column under
                                ' that qualifier, e.g. cat_catalogo_equipo_catalogo, and the first
                                ' entry with that name is removed.
                                Dim nombreCampo = dtrCampo.Item("columna").ToString()
                                Dim varExclusion(6) As String
                                varExclusion(0) = var_columnaForanea.Split("_")(1).Split(".")(0).Substring(0, 3)
                                varExclusion(1) = "_"
                                varExclusion(2) = var_columnaForanea.Split("_")(1).Split(".")(0)
                                varExclusion(3) = "_"
                                varExclusion(4) = var_columnaForanea.Split("_")(1).Split(".")(1)
                                varExclusion(5) = "_"
                                varExclusion(6) = var_columnaForanea.Split("_")(1).Split(".")(0)

                                If nombreCampo = String.Concat(varExclusion) Then
                                    ' Leaving the loop right after Remove is required: changing an
                                    ' ArrayList while For Each walks it makes the next step throw
                                    ' InvalidOperationException.
                                    col_columnasForaneas.Remove(dtrCampo)
                                    Exit For
                                End If

                            Next dtrCampo
                        End If
                    End If
                End If
            End If
            ' Dotted names are bracketed so they stay one column name; var_columnaForanea keeps
            ' the plain form for the tests above.
            If var_columnaForanea.Contains(".") Then
                dtr_columnas.Item("columna") = "[" & var_columnaForanea & "]"
            End If

        Next dtr_columnas

        ' 22.03.09
        ' CASO ESPECIAL PARA TABLAS PRINCIPALES MAS LO QUE LLEGUE DE ELLAS (doc_documento_ot.contacto)
        If p_str_tabla.Split(".").Length = 2 Then
            ' A table with exactly one dot, such as doc_documento.ot, also gets the columns of its
            ' parent doc_documento through s_columnasTablaPrincipal.
            s_columnasTablaPrincipal(p_str_tabla, col_columnasForaneas, dtt_columnas, p_bln_soloPrincipalesForaneas)
        End If
        ' ------------------------------------------------------------------------------------------------------
        For Each dtr_columna As DataRow In col_columnasForaneas
            ' The rows were made with NewRow on dtt_columnas, so they share its schema and can be
            ' added; only columna and ordengrilla are set on them.
            dtt_columnas.Rows.Add(dtr_columna)
        Next
        ' Keeps the id column and every column with ordengrilla above zero, sorted by ordengrilla.
        ' Added rows copy the ordengrilla of the key that produced them, so a key with ordengrilla
        ' 0 drops its foreign columns too, and they sort next to that key.
        f_dtt_columnasGrilla = New DataView(dtt_columnas, "columna='id' or ordengrilla>0", "ordengrilla", DataViewRowState.CurrentRows).ToTable
    End Function

    ' Agrega una o varias columnas foraneas a la colección de columnas foraneas para mostrar en la grilla
    ' ----------------------------------------------------------------------------------------------------------
    ' 16.03.03 Se adiciona el dtr_columnaForanea para solicitar solo las principales de la foránea
    ' 18.04.09 Se adiciona el palabra calidad
    ' 22.03.09 Se adiciona la p_str_tablaContable
    ' 22.04.03 Se adiciona el parametro p_int_ordenGrilla
    ' ----------------------------------------------------------------------------------------------------------
    Private Shared Sub s_columnasForaneas(p_str_tabla As String, ByRef p_dtrV As ArrayList, p_dtt As DataTable, p_str_calidad As String, p_bln_soloPrincipal As Boolean, p_bln_ordenGrilla As Integer)
        ' Passes an empty dotted table name; the chain ends in the eight-argument version.
        s_columnasForaneas(p_str_tabla, p_dtrV, p_dtt, p_str_calidad, p_bln_soloPrincipal, p_bln_ordenGrilla, "")
    End Sub

    ' Agrega una o varias columnas foraneas a la colección de columnas foraneas para mostrar en la grilla
    ' ----------------------------------------------------------------------------------------------------------
    ' 16.03.03 Se adiciona el dtr_columnaForanea para solicitar solo las principales de la foránea
    ' 18.04.09 Se adiciona el palabra calidad
    ' 22.03.09 Se adiciona la p_str_tablaContable
    ' 22.04.03 Se adiciona el parametro p_int_ordenGrilla
    ' ----------------------------------------------------------------------------------------------------------
    Private Shared Sub s_columnasForaneas(p_str_tabla As String, ByRef p_dtrV As ArrayList, p_dtt As DataTable, p_str_calidad As String, p_bln_soloPrincipal As Boolean, p_bln_ordenGrilla As Integer, p_str_tablaConPunto As String)
        ' Passes True so the parent's main column is included when a dotted table name is given.
        s_columnasForaneas(p_str_tabla, p_dtrV, p_dtt, p_str_calidad, p_bln_soloPrincipal, p_bln_ordenGrilla, p_str_tablaConPunto, True)
    End Sub

    ' Agrega una o varias columnas foraneas a la colección de columnas foraneas para mostrar en la grilla
    ' ----------------------------------------------------------------------------------------------------------
    ' 16.03.03 Se adiciona el dtr_columnaForanea para solicitar solo las principales de la foránea
    ' 18.04.09 Se adiciona el palabra calidad
    ' 22.03.09 Se adiciona la p_str_tablaContable
    ' 22.04.03 Se adiciona el parametro p_int_ordenGrilla
    ' 22.04.26 Se adiciona el parametro p_bol_incluirPrincipal
    ' ----------------------------------------------------------------------------------------------------------
    Private Shared Sub s_columnasForaneas(p_str_tabla As String, ByRef p_dtrV As ArrayList, p_dtt As DataTable, p_str_calidad As String, p_bln_soloPrincipal As Boolean, p_bln_ordenGrilla As Integer, p_str_tablaConPunto As String, p_bol_incluirPrincipal As Boolean)
        Dim dtt_columnas As DataTable
        Dim dtr_columnaN As DataRow
        Dim str_columnaV As String
        Dim str_tabla As String

        ' Builds one row per non-system column of p_str_tabla named <table><_qualifier>_<column>,
        ' with the ordering value received as p_bln_ordenGrilla, and appends it to p_dtrV; the
        ' list is changed in place.
        dtt_columnas = f_dtt_columnas(p_str_tabla)

        'Introduce la calidad a la tabla si la hay
        If p_str_calidad <> "" Then
            ' Adding the underscore here lets an empty qualifier vanish from names, e.g.
            ' ter_contacto_contacto without one and ter_contacto_responsable_contacto with
            ' responsable.
            p_str_calidad = "_" & p_str_calidad
        End If

        For Each dtr_columnas As DataRow In dtt_columnas.Rows
            str_columnaV = dtr_columnas.Item("columna").ToString
            ' System and audit columns are left out of every expansion.
            If str_columnaV <> "id" And str_columnaV <> "eid" And str_columnaV <> "uid" And str_columnaV <> "fechaModificacion" And str_columnaV <> "fechaCreacion" And str_columnaV <> "id_usuario_creo" And str_columnaV <> "id_usuario_modifico" And str_columnaV <> "active" Then
                If p_bln_soloPrincipal Then
                    ' In main-only mode the kept column is the one named like the table after its
                    ' four-character prefix, e.g. contacto in ter_contacto, plus
                    ' prioridadDocumento_codigo.
                    If str_columnaV = p_str_tabla.Substring(4) Or str_columnaV = "prioridadDocumento_codigo" Then 'Este campo se incluyó para documentos
                        dtr_columnaN = p_dtt.NewRow
                        If p_str_tablaConPunto <> "" Then
                            ' With a dotted table name the prefix uses underscores, e.g.
                            ' doc_documento.ot gives doc_documento_ot_<column>.
                            dtr_columnaN.Item("columna") = p_str_tablaConPunto.Replace(".", "_") & p_str_calidad & "_" & str_columnaV
                        Else
                            dtr_columnaN.Item("columna") = p_str_tabla & p_str_calidad & "_" & str_columnaV
                        End If
                        'Si la columna tiene punto se indica que se busca si la tabla : columna item
                        If dtr_columnaN.Item("columna").ToString.Contains(".") Then
                            ' A dot left in the name, from a dotted p_str_tabla, is bracketed just
                            ' as f_dtt_columnasGrilla brackets the table's own dotted columns.
                            dtr_columnaN.Item("columna") = "[" & dtr_columnaN.Item("columna").ToString & "]"
                        End If
                        dtr_columnaN.Item("ordengrilla") = p_bln_ordenGrilla
                        p_dtrV.Add(dtr_columnaN)
                    End If
                Else
                    dtr_columnaN = p_dtt.NewRow
                    If p_str_tablaConPunto <> "" Then
                        'Modificación 22.03.02
                        'Suma la última parte de la tabla con punto
                        str_tabla = p_str_tablaConPunto.Replace(".", "_")

                        ' Split("_")(1) is the parent name, e.g. documento from doc_documento_ot;
                        ' with p_bol_incluirPrincipal False that column gets an empty name and is
                        ' not added.
                        If str_tabla.Split("_")(1) = str_columnaV Then
                            If p_bol_incluirPrincipal Then
                                dtr_columnaN.Item("columna") = str_tabla & p_str_calidad & "_" & str_columnaV
                            Else
                                dtr_columnaN.Item("columna") = ""
                            End If
                        Else
                            dtr_columnaN.Item("columna") = str_tabla & p_str_calidad & "_" & str_columnaV
                        End If
                    Else
                        dtr_columnaN.Item("columna") = p_str_tabla & p_str_calidad & "_" & str_columnaV
                    End If
                    'Si la columna tiene punto se indica que se busca si la tabla : columna item
                    If dtr_columnaN.Item("columna").ToString.Contains(".") Then
                        dtr_columnaN.Item("columna") = "[" & dtr_columnaN.Item("columna").ToString & "]"
                    End If

                    dtr_columnaN.Item("ordengrilla") = p_bln_ordenGrilla
                    ' Only this full-mode branch can produce an empty name, which is why the check
                    ' sits here alone.
                    If dtr_columnaN.Item("columna") <> "" Then
                        p_dtrV.Add(dtr_columnaN)
                    End If
                End If
            End If
        Next dtr_columnas
    End Sub

    ' Adiciona las columnas principales de la tabla grande para documentos, item
    ' ----------------------------------------------------------------------------------------------------------
    ' 22.03.11
    ' ----------------------------------------------------------------------------------------------------------
    Private Shared Sub s_columnasTablaPrincipal(p_str_tabla As String, ByRef p_dtrV As ArrayList, p_dtt As DataTable, Optional p_bln_soloPrincipal As Boolean = True)
        Dim dtt_columnas As DataTable
        Dim dtr_columnaN As DataRow
        Dim str_columnaV As String
        Dim var_calidadColumna As String

        ' For a dotted table such as doc_documento.ot, walks the parent doc_documento's columns;
        ' each one kept becomes doc_documento_ot_<column> with its own ordengrilla, and id_ keys
        ' among them also bring in their foreign tables.
        dtt_columnas = f_dtt_columnas(p_str_tabla.Split(".")(0))
        var_calidadColumna = ""
        For Each dtr_columnas As DataRow In dtt_columnas.Rows
            str_columnaV = dtr_columnas.Item("columna").ToString
            ' Besides system columns, the parent's main column (e.g. documento) is skipped.
            If str_columnaV <> "id" And str_columnaV <> "eid" And str_columnaV <> "uid" And str_columnaV <> "fechaModificacion" And str_columnaV <> "fechaCreacion" And str_columnaV <> "id_usuario_creo" And str_columnaV <> "id_usuario_modifico" And str_columnaV <> "active" And str_columnaV <> p_str_tabla.Split(".")(0).Substring(4) Then
                If str_columnaV.Split("_").Length > 1 Then
                    If str_columnaV.Split("_")(0) = "id" Then
                        ' The self-reference test uses the part between the prefix and the dot,
                        ' e.g. documento for doc_documento.ot, so id_documento is treated as
                        ' padre.
                        If str_columnaV.Substring(3) <> p_str_tabla.Substring(4).Split(".")(0) Then
                            If str_columnaV.Split("_").Length = 2 Then
                                ' The prefix passed is the dotted table with underscores, so
                                ' foreign names come out like
                                ' doc_documento_ot_ter_contacto_contacto.
                                s_columnasForaneaTablaPrincipal(p_str_tabla.Replace(".", "_"), f_str_nombreTabla(str_columnaV.Split("_")(1)), p_dtrV, p_dtt, "", p_bln_soloPrincipal, dtr_columnas.Item("ordengrilla"))
                            ElseIf str_columnaV.Split("_").Length = 3 Then
                                var_calidadColumna = str_columnaV.Split("_")(2)
                                s_columnasForaneaTablaPrincipal(p_str_tabla.Replace(".", "_"), f_str_nombreTabla(str_columnaV.Split("_")(1)), p_dtrV, p_dtt, str_columnaV.Split("_")(2), p_bln_soloPrincipal, dtr_columnas.Item("ordengrilla"))
                            End If
                        Else
                            'Caso para doc_documento_ot.padre
                            var_calidadColumna = "padre"
                            s_columnasForaneaTablaPrincipal(p_str_tabla.Replace(".", "_"), p_str_tabla.Split(".")(0), p_dtrV, p_dtt, "padre", p_bln_soloPrincipal, dtr_columnas.Item("ordengrilla"))
                            ''------------------------------------------------------------
                        End If
                    End If
                End If
                ' Added for every kept column, foreign key or not, after any foreign expansion for
                ' it.
                dtr_columnaN = p_dtt.NewRow
                dtr_columnaN.Item("columna") = p_str_tabla.Replace(".", "_") & "_" & str_columnaV
                If dtr_columnaN.Item("columna").ToString.Contains(".") Then
                    dtr_columnaN.Item("columna") = "[" & dtr_columnaN.Item("columna").ToString & "]"
                End If
                dtr_columnaN.Item("ordengrilla") = dtr_columnas("ordengrilla")
                p_dtrV.Add(dtr_columnaN)
            End If
        Next dtr_columnas
    End Sub

    ' Adiciona una columna foranea de la columna principal
    ' ----------------------------------------------------------------------------------------------------------
    ' 22.03.11
    ' ----------------------------------------------------------------------------------------------------------
    Private Shared Sub s_columnasForaneaTablaPrincipal(p_str_tabla As String, p_str_tablaReal As String, ByRef p_dtrV As ArrayList, p_dtt As DataTable, p_str_calidad As String, p_bln_soloPrincipal As Boolean, p_int_ordenGrilla As Integer)
        Dim dtt_columnas As DataTable
        Dim dtr_columnaN As DataRow
        Dim str_columnaV As String

        ' Like s_columnasForaneas, but names are <prefix>_<real table><_qualifier>_<column> with
        ' columns read from p_str_tablaReal, and every row takes the ordering passed in.
        dtt_columnas = f_dtt_columnas(p_str_tablaReal)

        'Introduce la calidad a la tabla si la hay
        If p_str_calidad <> "" Then
            p_str_calidad = "_" & p_str_calidad
        End If

        For Each dtr_columnas As DataRow In dtt_columnas.Rows
            str_columnaV = dtr_columnas.Item("columna").ToString
            If str_columnaV <> "id" And str_columnaV <> "eid" And str_columnaV <> "uid" And str_columnaV <> "fechaModificacion" And str_columnaV <> "fechaCreacion" And str_columnaV <> "id_usuario_creo" And str_columnaV <> "id_usuario_modifico" And str_columnaV <> "active" Then
                If p_bln_soloPrincipal Then
                    ' Main-only mode keeps the column named like p_str_tablaReal after its
                    ' four-character prefix, plus prioridadDocumento_codigo.
                    If str_columnaV = p_str_tablaReal.Substring(4) Or str_columnaV = "prioridadDocumento_codigo" Then 'Este campo se incluyó para documentos
                        dtr_columnaN = p_dtt.NewRow
                        dtr_columnaN.Item("columna") = p_str_tabla & "_" & p_str_tablaReal & p_str_calidad & "_" & str_columnaV
                        If dtr_columnaN.Item("columna").ToString.Contains(".") Then
                            dtr_columnaN.Item("columna") = "[" & dtr_columnaN.Item("columna").ToString & "]"
                        End If
                        dtr_columnaN.Item("ordengrilla") = p_int_ordenGrilla
                        p_dtrV.Add(dtr_columnaN)
                    End If
                Else
                    dtr_columnaN = p_dtt.NewRow
                    dtr_columnaN.Item("columna") = p_str_tabla & "_" & p_str_tablaReal & p_str_calidad & "_" & str_columnaV
                    If dtr_columnaN.Item("columna").ToString.Contains(".") Then
                        dtr_columnaN.Item("columna") = "[" & dtr_columnaN.Item("columna").ToString & "]"
                    End If
                    dtr_columnaN.Item("ordengrilla") = p_int_ordenGrilla
                    p_dtrV.Add(dtr_columnaN)
                End If
            End If
        Next dtr_columnas
    End Sub

    ' Trae el listado de todas las columnas del buscador
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 20.04.01 Columnas estandar mostrables para la grilla
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_str_todasColumnas(p_str_tabla As String, ByVal p_bln_soloPrincipalesForaneas As Boolean, Optional p_bln_exportar As Boolean = False) As String
        Dim dtt_columnasGrilla As DataTable
        Dim str_todasLasColumnas As String
        Dim bol_comaEnColumna As Boolean

        ' Builds the column list text for a query from f_dtt_columnasGrilla, in that table's
        ' ordengrilla order.
        dtt_columnasGrilla = f_dtt_columnasGrilla(p_str_tabla, p_bln_soloPrincipalesForaneas, p_bln_exportar)
        ' ToTable(True, "columna") keeps one row per name, since several expansions can produce
        ' the same name.
        dtt_columnasGrilla = dtt_columnasGrilla.DefaultView.ToTable(True, "columna")
        str_todasLasColumnas = ""
        bol_comaEnColumna = False

        ' Multi-company tables start the list with the enum member name multiempresa.
        If f_bol_tablaMultiempresa(p_str_tabla) Then
            str_todasLasColumnas = enu_multiempresa.multiempresa.ToString
            bol_comaEnColumna = True
        End If

        For Each dtr_columna As DataRow In dtt_columnasGrilla.Rows
            'La validación del multiempresa en los demás campos se efectúa con esta llamada
            If Not dtr_columna.Item("columna").ToString.Contains("_" & enu_multiempresa.multiempresa.ToString) Then
                If bol_comaEnColumna Then
                    str_todasLasColumnas = str_todasLasColumnas & ", "
                End If
                ' Each name keeps a trailing space, e.g. a multi-company table with id and codigo
                ' gives "multiempresa, id , codigo ".
                str_todasLasColumnas = str_todasLasColumnas & dtr_columna.Item("columna").ToString & " "
                bol_comaEnColumna = True
            End If
        Next dtr_columna
        ' An empty list becomes "*"; IIf returns Object, hence the ToString.
        f_str_todasColumnas = IIf(str_todasLasColumnas = "", "*", str_todasLasColumnas).ToString
    End Function

    ' Trae el listado de mejores coincidencias, dependiendo de cuantos registros se desea traer
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 16.03.23 Agrega un top quintuple dependiendo la cantidad de registros a buscar
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_str_topBusquedas(p_str_filtro As String, p_int_numeroRegistros As Integer) As String
        ' Asks for five times the requested rows, e.g. 20 gives " top 100 "; the surrounding
        ' spaces let callers concatenate it directly. A count above Integer.MaxValue divided by
        ' five overflows.
        Return " top " & p_int_numeroRegistros * 5 & " "
    End Function

    ' Trae el numero máximo de registros a traer a las búsquedas
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 16.03.24
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_int_topBusquedas() As Integer
        ' A fixed ceiling for search results.
        Return 1000
    End Function

    ' Determinar si el registro es el default
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_bln_registroPorDefecto(ByVal p_str_uid As String) As Boolean
        ' No underscore marks a default record, e.g. "ABC" is default and "ABC_17" is not; a
        ' Nothing uid throws.
        Return p_str_uid.Split("_").Length = 1
    End Function

    ' Unifica los registros de dos objetos iguales : convierte al origen al  destino en todas las intermedias
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 19.03.07
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_bol_unificarRegistros(p_str_tabla As String, p_int_idOrigen As Integer, p_int_idDestino As Integer, p_bol_eliminarOrigen As Boolean) As Boolean
        Dim dtt_tablasXforanea As DataTable
        Dim var_strSQLEjecutado As String

        'Trae todas las tablas intermedias a ese objeto
        var_strSQLEjecutado = ""
        ' Tables referencing this one are found by its name without the four-character prefix; for
        ' each table and column f_str_actualizarXForanea moves references from p_int_idOrigen to
        ' p_int_idDestino.
        dtt_tablasXforanea = tablas.f_dtt_tablasXForanea(p_str_tabla.Substring(4))

        For Each dtr_tablasXforanea As DataRow In dtt_tablasXforanea.Rows
            var_strSQLEjecutado = tablas.f_str_actualizarXForanea(dtr_tablasXforanea.Item("tabla").ToString, dtr_tablasXforanea.Item("columna").ToString, p_int_idOrigen, p_int_idDestino)
        Next

        ' The variable is replaced on each pass, so the result reflects only the last table
        ' processed; with no referencing tables it stays empty and the method returns True.
        If var_strSQLEjecutado = "" Then
            Return True
        Else
            Return False
        End If

    End Function

    ' Calcula la hora nocturna
    ' ------------------------------------------------------------------------------------------------------------------------------------------- 
    ' 13.10.09 Correccion de descripción
    ' ------------------------------------------------------------------------------------------------------------------------------------------- 
    Public Shared Function f_dbl_horasNocturnas(p_dbl_duracion As Double, p_dat_fecha As DateTime, p_str_eid As String) As Double
        ' The span runs from p_dat_fecha to p_dat_fecha plus p_dbl_duracion hours, e.g. 22:00 with
        ' 3.5 ends at 01:30 next day; the hour functions here pass the same span to
        ' Idae.f_dbl_duracionHoras and differ in its two flags, here False, True.
        Return Idae.f_dbl_duracionHoras(p_dat_fecha, p_dat_fecha.AddHours(p_dbl_duracion), False, True)
    End Function

    ' Calcula la hora de los sabados
    ' ------------------------------------------------------------------------------------------------------------------------------------------- 
    ' 16.09.19 Queda una duda, si lo que viene es desde las 4 pm del viernes y termina el sabado, lo que se cuente es un corte
    ' En sabado? 4 pm - media noche ? Supondremos que si.
    ' ------------------------------------------------------------------------------------------------------------------------------------------- 
    Public Shared Function f_dbl_horasSabado(p_dbl_duracion As Double, p_dat_fecha As DateTime) As Double
        ' Only the start's weekday counts: a span starting Friday 16:00 returns 0 even if it runs
        ' into Saturday, while one starting Saturday is measured whole with flags False, False.
        If p_dat_fecha.DayOfWeek = DayOfWeek.Saturday Then
            Return Idae.f_dbl_duracionHoras(p_dat_fecha, p_dat_fecha.AddHours(p_dbl_duracion), False, False)
        Else
            Return 0
        End If
    End Function

    'Determina si la fecha es un día festivo
    '------------------------------------------------------------------------------------------------------------------------------------------- 
    Public Shared Function f_bln_esFestivo(p_dat_fecha As DateTime, p_str_eid As String) As Boolean

        ' True when at least one gen_diaFestivo row for the company has fecha_ff equal to the date
        ' formatted by Idae.f_str_fechaBD.
        Return gen_diaFestivo.f_dttgen_diaFestivos("fecha_ff=" & Idae.f_str_fechaBD(p_dat_fecha), "", "id", p_str_eid).Rows.Count > 0
    End Function

    'Calcula la duracion en horas festivas
    '15.04.29
    '------------------------------------------------------------------------------------------------------------------------------------------- 
    Public Shared Function f_dbl_horasFestivas(p_dbl_duracion As Double, p_dat_fecha As DateTime, p_str_eid As String) As Double

        ' Uses flags True, False; whether the date is a holiday is not checked here.
        Return Idae.f_dbl_duracionHoras(p_dat_fecha, p_dat_fecha.AddHours(p_dbl_duracion), True, False)

    End Function
    ' Trae las propiedades iniciales de cada registro cuando se necesita subir o bajar archivos
    ' ----------------------------------------------------------------------------------------------------------------------------------------------------------
    ' 17.05.15 Se adiciono las cotizaciones
    ' 23.05.30 Se adiciono la tabla de genealogía para agregar al arbol todas las secciones documentales
    ' 23.05.30 Se adiciono las tablas doc_ot, doc_solicitud y doc_compra para meterle directamente los equipos
    ' ----------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_strV_propiedadesArchivos(ByVal p_str_tabla As String, ByVal p_int_idRegistro As Integer, ByVal p_str_eid As String) As String()
        ' Each entry is "tabla@id@flag@text@relation"; the record itself goes first with flag 1,
        ' empty text and relation 0, and every related entry added later uses flag 0.
        Dim col_propiedades As New ArrayList
        col_propiedades.Add(p_str_tabla & "@" & p_int_idRegistro & "@1@@" & 0)

        ' Cases match the lowercased name, while the Case Else StartsWith test is case-sensitive.
        Select Case p_str_tabla.ToLower
            Case "equ_equipo"
                Dim doc_documento As New equ_equipo(p_int_idRegistro, -1)

                ' Adds the equipment's catalogue as an associated entry, with its name read
                ' through a second object load.
                col_propiedades.Add("cat_catalogo_equipo@" & doc_documento.a_int_id_catalogo_equipo & "@0@" & New cat_catalogo_equipo(doc_documento.a_int_id_catalogo_equipo, -1).a_str_catalogo_equipo & "@" & enu_relacion.asociado)

                'Para que salga los temparios que posee del equipo TABLAS O CATALOGO EQUIPO 
                Dim dtt_catalogo = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.equipo]=" & doc_documento.a_int_id_catalogo_equipo, "", "[id_catalogo.tempario] as id,[cat_catalogo.tempario_catalogo.tempario] as tempario", IIf(f_bol_tablaMultiempresa("cat_catalogo_equipo"), "", p_str_eid).ToString)
                Dim var_tempario As String = ""
                For Each dtr As DataRow In dtt_catalogo.Rows
                    var_tempario = "cat_catalogo_tempario@" & dtr.Item("id").ToString & "@0@" & dtr.Item("tempario").ToString & "@" & enu_relacion.asociado
                    ' Contains compares whole strings, so a tempario with the same id and name is
                    ' listed once.
                    If Not col_propiedades.Contains(var_tempario) Then
                        col_propiedades.Add(var_tempario)
                    End If
                Next
            Case "cat_catalogo_equipo"

                'Para que salga los temparios que posee del equipo TABLAS O CATALOGO EQUIPO 
                Dim dtt_catalogo = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.equipo]=" & p_int_idRegistro, "", "[id_catalogo.tempario] as id,[cat_catalogo.tempario_catalogo.tempario] as tempario", IIf(f_bol_tablaMultiempresa("cat_catalogo_equipo"), "", p_str_eid).ToString)
                Dim var_tempario As String = ""
                For Each dtr As DataRow In dtt_catalogo.Rows
                    var_tempario = "cat_catalogo_tempario@" & dtr.Item("id").ToString & "@0@" & dtr.Item("tempario").ToString & "@" & enu_relacion.asociado
                    If Not col_propiedades.Contains(var_tempario) Then
                        col_propiedades.Add(var_tempario)
                    End If
                Next
            Case "doc_documento_ot"
                Dim doc_documento As New doc_documento_ot(p_int_idRegistro, -1)
                Dim equ_equipo As New equ_equipo(doc_documento.a_int_id_equipo, -1)
                ' Technical reports are reached through the ort_programacion rows of this work
                ' order; the subquery brings each report's trabajos text.
                Dim dtt_reporteTecnico = ort_programacion.f_dttort_programaciones("[id_documento.ot]=" & p_int_idRegistro, "", "[id_reporteTecnico] as id_reporteTecnico,[id] as id,(select trabajos from ort_reporteTecnico where id=id_reporteTecnico) as Trabajos", IIf(f_bol_tablaMultiempresa("ort_programacion"), "", p_str_eid).ToString)
                Dim var_reporteTecnico As String = ""
                For Each dtr As DataRow In dtt_reporteTecnico.Rows
                    var_reporteTecnico = "ort_reporteTecnico@" & dtr.Item("id_reporteTecnico").ToString & "@0@" & dtr.Item("trabajos").ToString & "@" & enu_relacion.asociado
                    If Not col_propiedades.Contains(var_reporteTecnico) Then
                        col_propiedades.Add(var_reporteTecnico)
                    End If
                Next

                'Se agrega el equipo
                col_propiedades.Add("equ_equipo@" & doc_documento.a_int_id_equipo & "@0@" & equ_equipo.a_str_equipo & "@" & enu_relacion.asociado)

                'Se agrega los items de la catalogo equipo OT
                col_propiedades.Add("cat_catalogo_equipo@" & equ_equipo.a_int_id_catalogo_equipo & "@0@" & New cat_catalogo_equipo(equ_equipo.a_int_id_catalogo_equipo, -1).a_str_catalogo_equipo & "@" & enu_relacion.asociado)

                'Para que salga los temparios que posee del equipo TABLAS O CATALOGO EQUIPO 
                Dim dtt_catalogo = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.equipo]=" & equ_equipo.a_int_id_catalogo_equipo, "", "[id_catalogo.tempario] as id,[cat_catalogo.tempario_catalogo.tempario] as tempario", IIf(f_bol_tablaMultiempresa("cat_catalogo_equipo"), "", p_str_eid).ToString)
                Dim var_tempario As String = ""
                For Each dtr As DataRow In dtt_catalogo.Rows
                    var_tempario = "cat_catalogo_tempario@" & dtr.Item("id").ToString & "@0@" & dtr.Item("tempario").ToString & "@" & enu_relacion.asociado
                    If Not col_propiedades.Contains(var_tempario) Then
                        col_propiedades.Add(var_tempario)
                    End If
                Next

                'Trae las secciones de genealogía
                Call s_adicionarSeccionesGenealogiaAscendente(col_propiedades, DirectCast(doc_documento, capadatos.samm_datos.doc_documento).a_int_id)
                Call s_adicionarSeccionesGenealogiaDescendiente(col_propiedades, DirectCast(doc_documento, capadatos.samm_datos.doc_documento).a_int_id)

            Case "doc_documento_solicitud"

                Dim doc_documento As New doc_documento_solicitud(p_int_idRegistro, -1)
                Dim equ_equipo As New equ_equipo(doc_documento.a_int_id_equipo, -1)

                col_propiedades.Add("equ_equipo@" & doc_documento.a_int_id_equipo & "@0@" & equ_equipo.a_str_equipo & "@" & enu_relacion.asociado)
                'Se agrega los items de la catalogo equipo OT
                col_propiedades.Add("cat_catalogo_equipo@" & equ_equipo.a_int_id_catalogo_equipo & "@0@" & New cat_catalogo_equipo(equ_equipo.a_int_id_catalogo_equipo, -1).a_str_catalogo_equipo & "@" & enu_relacion.asociado)

                Dim dtt_catalogo = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.equipo]=" & equ_equipo.a_int_id_catalogo_equipo, "", "[id_catalogo.tempario] as id,[cat_catalogo.tempario_catalogo.tempario] as tempario", IIf(f_bol_tablaMultiempresa("cat_catalogo_equipo"), "", p_str_eid).ToString)
                Dim var_tempario As String = ""
                For Each dtr As DataRow In dtt_catalogo.Rows
                    var_tempario = "cat_catalogo_tempario@" & dtr.Item("id").ToString & "@0@" & dtr.Item("tempario").ToString & "@" & enu_relacion.asociado
                    If Not col_propiedades.Contains(var_tempario) Then
                        col_propiedades.Add(var_tempario)
                    End If
                Next

                Call s_adicionarSeccionesGenealogiaAscendente(col_propiedades, DirectCast(doc_documento, capadatos.samm_datos.doc_documento).a_int_id)
                Call s_adicionarSeccionesGenealogiaDescendiente(col_propiedades, DirectCast(doc_documento, capadatos.samm_datos.doc_documento).a_int_id)

            Case "doc_documento_cotizacion"

                Dim doc_documento As New doc_documento_cotizacion(p_int_idRegistro, -1)
                Dim equ_equipo As New equ_equipo(doc_documento.a_int_id_equipo, -1)

                col_propiedades.Add("equ_equipo@" & doc_documento.a_int_id_equipo & "@0@" & equ_equipo.a_str_equipo & "@" & enu_relacion.asociado)
                'Se agrega los items de la catalogo equipo OT
                col_propiedades.Add("cat_catalogo_equipo@" & equ_equipo.a_int_id_catalogo_equipo & "@0@" & New cat_catalogo_equipo(equ_equipo.a_int_id_catalogo_equipo, -1).a_str_catalogo_equipo & "@" & enu_relacion.asociado)

                Dim dtt_catalogo = cat_catalogo_equipo_catalogo_tempario.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.equipo]=" & equ_equipo.a_int_id_catalogo_equipo, "", "[id_catalogo.tempario] as id,[cat_catalogo.tempario_catalogo.tempario] as tempario", IIf(f_bol_tablaMultiempresa("cat_catalogo_equipo"), "", p_str_eid).ToString)
                Dim var_tempario As String = ""
                For Each dtr As DataRow In dtt_catalogo.Rows
                    var_tempario = "cat_catalogo_tempario@" & dtr.Item("id").ToString & "@0@" & dtr.Item("tempario").ToString & "@" & enu_relacion.asociado
                    If Not col_propiedades.Contains(var_tempario) Then
                        col_propiedades.Add(var_tempario)
                    End If
                Next
                Call s_adicionarSeccionesGenealogiaAscendente(col_propiedades, DirectCast(doc_documento, capadatos.samm_datos.doc_documento).a_int_id)
                Call s_adicionarSeccionesGenealogiaDescendiente(col_propiedades, DirectCast(doc_documento, capadatos.samm_datos.doc_documento).a_int_id)

            Case Else
                ' Other document tables get only genealogy, keyed by p_int_idRegistro.
                If p_str_tabla.StartsWith("doc_documento") Then
                    Call s_adicionarSeccionesGenealogiaAscendente(col_propiedades, p_int_idRegistro)
                    Call s_adicionarSeccionesGenealogiaDescendiente(col_propiedades, p_int_idRegistro)
                End If
        End Select

        Dim pos As Integer

        Dim array() As String = Nothing
        pos = 1

        ' Walks a snapshot array, so comment entries can be added to col_propiedades without
        ' breaking the loop.
        For Each dom_i As String In col_propiedades.ToArray(GetType(String))
            array = Nothing
            array = dom_i.Split("@")

            ' An entry already of type doc_documentoComentario pushes pos past the count, which
            ' blocks the append for the rest of the loop.
            If array(0) = "doc_documentoComentario" Then
                pos = col_propiedades.ToArray(GetType(String)).Length + 1
            End If

            ' pos equals the live count only at the last snapshot element, so comments are
            ' appended once, after everything else; since the record's own entry is always
            ' present, the comment query always runs, keyed by p_int_idRegistro whatever the
            ' table.
            If col_propiedades.ToArray(GetType(String)).Length = pos Then

                Dim dtt As DataTable = Nothing

                ' Comments are ordered by their original date.
                dtt = New DataView(f_dtt_comentarios(System.Convert.ToInt64(p_int_idRegistro.ToString()), ""), "", "doc_documento_fecha_fh", DataViewRowState.CurrentRows).ToTable

                For Each dtr As DataRow In dtt.Rows
                    ' "@" inside the comment text is replaced so the field separator stays
                    ' unambiguous; the shown text is the comment followed by its date in
                    ' parentheses.
                    col_propiedades.Add("doc_documentoComentario@" & dtr.Item("id") & "@0@" & dtr.Item("doc_documentoComentario_documentocomentario").ToString.Replace("@", " ") & " (" & dtr.Item("doc_documento_fecha_fh") & ")" & "@" & enu_relacion.asociado)
                Next

            End If

            pos = pos + 1
        Next

        Return col_propiedades.ToArray(GetType(String))
    End Function

    ' TRAE LOS COMENTARIOS DE LOS DOCUMENTOS INCLUYENDO LOS DE COMPRAS
    ' 15.07.14
    Public Shared Function f_dtt_comentarios(p_int_idDocumento As Integer, p_str_eid As String) As DataTable
        ' Returns a document's comments, latest modification first; rows whose
        ' id_documentocomentario is 0 take their own id, so a row and those pointing at it share
        ' one value. The company argument is always "".
        f_dtt_comentarios = doc_documentoComentario.f_dttdoc_documentoComentarios("id_documento=" & p_int_idDocumento & " ", " fechaModificacion desc , id asc ", "id_usuario,id as id,documentoComentario as doc_documentocomentario_documentocomentario,comentario as doc_documentocomentario_comentario,fechaOriginal as doc_documento_fecha_fh,(select nombre  from seg_usuario where id = id_usuarioOriginal) as seg_usuario_nombre, Case when id_documentocomentario =0 then id else id_documentocomentario end as id_documentocomentario,id_documentocomentario as id_documentosComentarios ,conRespuesta,id_usuario,cerrada,recordar,fechaRecordar_fh,fechaOrden,fechaModificacion,id_usuarioOriginal,relevante", "")
    End Function

    ' Mínimo que se puede programar
    ' -----------------------------------------------------------------------------------------------
    ' 18.05.04
    ' -----------------------------------------------------------------------------------------------
    Public Shared Function f_int_minimoProgramacion() As Integer
        ' A fixed minimum.
        Return 10
    End Function

    ' AGREGA LAS SECCIONES QUE ESTEN MAS ARRIBA EN LA GENEALOGIA
    ' ------------------------------------------------------------------------------------------
    ' 25.05.30 AGREGA LAS SECCIONES : 
    ' ------------------------------------------------------------------------------------------
    Public Shared Sub s_adicionarSeccionesGenealogiaAscendente(t_lista As ArrayList, t_int_id As Integer)
        Dim dtt_seccionesGenealogia As New DataTable
        ' Fills the list with ancestors from gen_archivo.f_dtt_genealogia_ascendente as
        ' doc_documento_<tipo>@GID@0@<prefijo>-<numero> <documento>@padre.
        dtt_seccionesGenealogia = gen_archivo.f_dtt_genealogia_ascendente(t_int_id)


        If dtt_seccionesGenealogia.Rows.Count > 0 Then
            Dim var_tipoDocumento As enu_tipoDocumento
            Dim var_strSeccion As String
            For Each dtr_seccionGenealogia As DataRow In dtt_seccionesGenealogia.Rows
                ' The row for the document itself is skipped; gid and GID reach the same column
                ' since DataRow column lookup ignores case.
                If dtr_seccionGenealogia.Item("gid") = t_int_id Then

                Else
                    var_tipoDocumento = dtr_seccionGenealogia.Item("gtipo_documento")
                    ' The section name uses the enum member name of gtipo_documento, or the number
                    ' when no member matches.
                    var_strSeccion = "doc_documento_" & var_tipoDocumento.ToString
                    t_lista.Add(var_strSeccion & "@" & dtr_seccionGenealogia.Item("GID") & "@0@" & dtr_seccionGenealogia.Item("gprefijo") & "-" & dtr_seccionGenealogia.Item("gdocumento_numero") & " " & dtr_seccionGenealogia.Item("gdocumento") & "@" & enu_relacion.padre)
                End If
            Next
        End If

    End Sub

    ' AGREGA LAS SECCIONES QUE ESTEN MAS ABAJO EN LA GENEALOGIA
    ' ------------------------------------------------------------------------------------------
    ' 25.05.30 AGREGA LAS SECCIONES : 
    ' ------------------------------------------------------------------------------------------
    Public Shared Sub s_adicionarSeccionesGenealogiaDescendiente(t_lista As ArrayList, t_int_id As Integer)
        Dim dtt_seccionesGenealogia As New DataTable
        ' Same as the ascending version, using f_dtt_genealogia_descendiente and relation hijo.
        dtt_seccionesGenealogia = gen_archivo.f_dtt_genealogia_descendiente(t_int_id)

        If dtt_seccionesGenealogia.Rows.Count > 0 Then
            Dim var_tipoDocumento As enu_tipoDocumento
            Dim var_strSeccion As String
            For Each dtr_seccionGenealogia As DataRow In dtt_seccionesGenealogia.Rows
                If dtr_seccionGenealogia.Item("gid") = t_int_id Then

                Else
                    var_tipoDocumento = dtr_seccionGenealogia.Item("gtipo_documento")
                    var_strSeccion = "doc_documento_" & var_tipoDocumento.ToString
                    t_lista.Add(var_strSeccion & "@" & dtr_seccionGenealogia.Item("GID") & "@0@" & dtr_seccionGenealogia.Item("gprefijo") & "-" & dtr_seccionGenealogia.Item("gdocumento_numero") & " " & dtr_seccionGenealogia.Item("gdocumento") & "@" & enu_relacion.hijo)
                End If
            Next
        End If
    End Sub

    ' Determinar si el registro puede ser eliminado
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 20.04.08 Si tiene objetos hijos como las solicitudes no puede ser borrado :-)
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_bln_puedeEliminarse(ByVal p_str_tabla As String, ByVal p_int_id As Integer) As Boolean
        Dim dtt_tablas As DataTable
        Dim var_tabla As String
        Dim bln_puedeEliminarse As Boolean

        bln_puedeEliminarse = True
        ' Converts to the dotted form used in metadata, e.g. doc_documento_ot to doc_documento.ot
        ' and cat_catalogo_equipo to cat_catalogo.equipo, before dropping the four-character
        ' prefix.
        var_tabla = p_str_tabla.Replace("cat_catalogo_", "cat_catalogo.").Replace("doc_documento_", "doc_documento.")

        dtt_tablas = tablas.f_dtt_tablasXForanea(var_tabla.Substring(4))
        For Each dtr As DataRow In dtt_tablas.Rows
            If dtr("columna").ToString <> "id_usuario_modifico" And dtr("columna").ToString <> "id_usuario_creo" Then
                ' Any referencing row outside the user audit columns blocks deletion and ends the
                ' search; with no referencing tables the result stays True.
                If Idae.f_int_numRegistrosXtabla(dtr("tabla").ToString, "[" & dtr("columna").ToString & "]=" & p_int_id, "") > 0 Then
                    bln_puedeEliminarse = False
                    Exit For
                End If
            End If
        Next
        Return bln_puedeEliminarse
    End Function

    ' Trae el listado de datos de una tabla
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 17.05.02 validar que el reflection esté funcionando
    ' 20.03.26 Obtener datos agrupados para llenar el dapper
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_dtt_datosXtabla(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_columnasGrilla As String, ByVal p_eid As String) As System.Data.DataTable
        ' Passes an empty sort order.
        Return f_dtt_datosXtabla(p_str_tabla, p_str_filtro, p_str_columnasGrilla, String.Empty, p_eid)
    End Function

    Public Shared Function f_dtt_datosXtabla(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_columnasGrilla As String, p_str_orden As String, ByVal p_eid As String) As System.Data.DataTable
        Dim typ_tipoObjeto As Type,
            dtt_datos As DataTable = Nothing,
            oApp As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(cat_atributo))

        Dim metodo As System.Reflection.MethodInfo
        Dim var_parametros() As Object
        Dim var_execp As Exception

        ' Resolves the data class by table name, dots becoming underscores, in the assembly that
        ' holds cat_atributo; an unknown name skips the call and returns Nothing.
        typ_tipoObjeto = oApp.GetType("capadatos.samm_datos." & p_str_tabla.Replace(".", "_"))

        If typ_tipoObjeto Is Nothing = False Then
            'Si puede cargar datos
            metodo = typ_tipoObjeto.GetMethod("f_dtt" & Miscelanea.f_str_plural(p_str_tabla.Replace(".", "_")))
            ' The company filter is passed only for multi-company tables; the others receive "".
            var_parametros = New Object() {p_str_filtro, p_str_orden, p_str_columnasGrilla, IIf(f_bol_tablaMultiempresa(p_str_tabla), p_eid, "").ToString}

            Try
                dtt_datos = metodo.Invoke(Nothing, var_parametros)
            Catch var_execp
                ' Reflection wraps exceptions from the called method, so one exception carrying
                ' both messages is thrown; exceptions without an inner one, such as a missing
                ' method, are rethrown as they are.
                If var_execp.InnerException Is Nothing = False Then
                    Throw New Exception(var_execp.Message & ": " & var_execp.InnerException.Message())
                Else
                    Throw var_execp
                End If
            End Try
        End If

        Return dtt_datos
    End Function

    ' Trae el valor de un campo a partir del identificador de un registro
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 20.04.01 ME DEVUELVO QUE LO HABÍA COMENTADO //
    ' 20.04.01 Se pone en comentario porque no busca la tabla sino que busca la primera tabla //
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_str_campoxRegistro(ByVal p_int_id As Integer, ByVal p_str_tabla As String, ByVal p_str_campo As String, ByRef p_bln_activo As Boolean) As String
        Dim typ_tipoObjeto As Type,
            typ_tipoColumna As Type = Nothing,
            fld_campo As System.Reflection.PropertyInfo = Nothing,
            obj_registro As Object,
            oApp As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(cat_atributo))

        ' Loads the record through its (id, 0) constructor; a name with no matching class leaves
        ' typ_tipoObjeto Nothing and CreateInstance throws.
        typ_tipoObjeto = oApp.GetType("capadatos.samm_datos." & p_str_tabla.Replace(".", "_"))
        obj_registro = Activator.CreateInstance(typ_tipoObjeto, p_int_id, 0)
        Dim var_nombreColumna As String = ""
        Dim var_campo(1) As String
        var_campo(0) = "a_str_"
        var_campo(1) = "a_int_"
        If Not obj_registro Is Nothing Then
            fld_campo = typ_tipoObjeto.GetProperty("a_bol_active")
            ' The ByRef p_bln_activo receives a_bol_active, so every type used here needs that
            ' property.
            p_bln_activo = fld_campo.GetValue(obj_registro)

            fld_campo = Nothing
            Dim var_i As Integer
            ' a_str_<campo> is tried before a_int_<campo>; once one is found, var_i is set to the
            ' length to end the loop.
            For var_i = 0 To var_campo.Length - 1
                If fld_campo Is Nothing Then
                    fld_campo = typ_tipoObjeto.GetProperty(var_campo(var_i) & p_str_campo)
                Else
                    var_i = var_campo.Length
                End If
            Next

            If fld_campo Is Nothing = False Then
                ' The value is returned as String; with neither property the text "<campo> no
                ' existe" comes back.
                Return fld_campo.GetValue(obj_registro)
            Else
                Return p_str_campo & " no existe"
            End If
        Else
            Return p_str_tabla & " no existe"
        End If
    End Function

    ' Trae el listado de datos de una tabla
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 20.03.26 Obtener datos agrupados para llenar el dapper
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_dtt_datosXtablaAgrupados(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_columnasGrilla As String, ByVal p_eid As String) As System.Data.DataTable
        Dim typ_tipoObjeto As Type,
            dtt_datos As DataTable = Nothing,
            oApp As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(cat_atributo))

        Dim metodo As System.Reflection.MethodInfo
        Dim var_parametros() As Object
        Dim var_execp As Exception

        typ_tipoObjeto = oApp.GetType("capadatos.samm_datos." & p_str_tabla.Replace(".", "_"))

        If typ_tipoObjeto Is Nothing = False Then
            'Si puede cargar datos
            metodo = typ_tipoObjeto.GetMethod("f_dtt" & Miscelanea.f_str_plural(p_str_tabla.Replace(".", "_")))

            ' Same as f_dtt_datosXtabla except that the order argument is the literal "1".
            var_parametros = New Object() {p_str_filtro, "1", p_str_columnasGrilla, IIf(f_bol_tablaMultiempresa(p_str_tabla), p_eid, "").ToString}

            Try
                dtt_datos = metodo.Invoke(Nothing, var_parametros)

            Catch var_execp
                If var_execp.InnerException Is Nothing = False Then
                    Throw New Exception(var_execp.Message & ": " & var_execp.InnerException.Message())
                Else
                    Throw var_execp
                End If
            End Try
        End If

        Return dtt_datos
    End Function

    ' Trae el correo electrónico de soporte en el web.config
    ' ------------------------------------------------------------------------------------------
    ' 16.02.18
    ' ------------------------------------------------------------------------------------------
    Public Shared Function f_str_correoSoporte() As String
        ' No Try here, so a missing correo.soporte key throws.
        Return New System.Configuration.AppSettingsReader().GetValue("correo.soporte", GetType(System.String))
    End Function

    ' Función que dado un registro origen y uno destino replica los datos intermedios del origen en el destino para todas las intermedias que se tienen especificadas
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' 20.03.16
    ' 21.05.14 Se llena directamente la columna de a_int_id y no la de foránea por el id_ de la tabla
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_str_duplicarRegistroEnIntermedias(ByVal p_str_tabla As String, ByVal p_int_idObjetoOrigen As Integer, p_int_idObjetoDestino As Integer,
                                                               ByVal p_int_idUsuario As Integer, ByVal p_eid As String, ByVal p_uid As String) As String
        ' Reads table metadata fresh rather than from the shared cache.
        Dim dtt_tablas As DataTable = tablas.f_dtt_tablas(TriState.UseDefault)
        Dim dtv_tablasIntermedias As New DataView(dtt_tablas)
        ' Candidates contain the table name or end in _<name without prefix>; [_] makes the
        ' underscore literal in the DataView LIKE, and _aux tables are left out.
        dtv_tablasIntermedias.RowFilter = "(tabla like '%" & p_str_tabla & "%' or tabla like '%[_]" & p_str_tabla.Substring(4) & "') and tabla not like '%_aux'"
        Dim col_tablas As ArrayList = New ArrayList, col_duplicar As ArrayList = New ArrayList
        For Each dtr_tabla As DataRow In dtv_tablasIntermedias.ToTable.Rows
            ' Only three-part names such as pro_proyecto_contacto with a duplicar above no_no are
            ' kept; col_duplicar holds each setting at the same index as col_tablas.
            If dtr_tabla("tabla").ToString.Split("_").Length = 3 Then
                If dtr_tabla("duplicar") > enu_claveDuplicar.no_no Then
                    col_tablas.Add(dtr_tabla("tabla"))
                    col_duplicar.Add(dtr_tabla("duplicar"))
                End If
            End If
        Next
        Dim uid_registro As String = ""
        Dim i As Integer = 0

        For Each tablaDuplicar As String In col_tablas
            ' Both sides of the intermediate name are resolved to full names so each can be
            ' compared with p_str_tabla.
            Dim var_tablaCampo As String = f_str_nombreTabla(tablaDuplicar.Substring(4).Split("_")(0))
            Dim var_tablaCampo2 As String = f_str_nombreTabla(tablaDuplicar.Substring(4).Split("_")(1))
            Dim duplicar As Boolean = False

            ' si_si copies from either side; si_no only when the first side is p_str_tabla; no_si
            ' only when the second side is.
            If col_duplicar(i) = enu_claveDuplicar.si_si Then
                duplicar = True
            ElseIf col_duplicar(i) = enu_claveDuplicar.si_no And var_tablaCampo = p_str_tabla Then
                duplicar = True
            ElseIf col_duplicar(i) = enu_claveDuplicar.no_si And var_tablaCampo2 = p_str_tabla Then
                duplicar = True
            End If

            If duplicar Then
                ' Active rows linked to the origin; for pro_proyecto the column is [id_proyecto],
                ' since Substring(3) keeps the leading underscore.
                Dim dtt_datos As DataTable = f_dtt_datosXtabla(tablaDuplicar, " active=1 and [id" & p_str_tabla.Substring(3) & "]=" & p_int_idObjetoOrigen, "id", p_eid)
                For Each dtr_objetoOrigen As DataRow In dtt_datos.Rows
                    'Crear objeto intermedio en la tabla
                    Dim typ_objeto As Type

                    Dim typ_tipoUsuario As Type
                    Dim fld_usuario As System.Reflection.PropertyInfo
                    Dim metodoInsertar As System.Reflection.MethodInfo
                    Dim oRegistro As Object
                    Dim oApp As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(cat_atributo))
                    typ_objeto = oApp.GetType("capadatos.samm_datos." & tablaDuplicar.Replace(".", "_"))
                    ' Each row is loaded by its id with the user id, its link property
                    ' a_int_id_<name> is set to the destination, and f_strInsertar is invoked with
                    ' p_uid, p_eid and Nothing.
                    oRegistro = Activator.CreateInstance(typ_objeto, dtr_objetoOrigen.Item("id"), p_int_idUsuario)
                    typ_tipoUsuario = Nothing

                    fld_usuario = typ_objeto.GetProperty("a_int_id" & p_str_tabla.Substring(3).Replace(".", "_"))
                    fld_usuario.SetValue(oRegistro, p_int_idObjetoDestino)

                    metodoInsertar = oRegistro.GetType().GetMethod("f_strInsertar")
                    Try
                        ' Only the uid from the last insert is returned; "" when nothing was
                        ' inserted.
                        uid_registro = metodoInsertar.Invoke(oRegistro, {p_uid, p_eid, Nothing})
                    Catch ex As Exception
                        Throw New Exception("Error no controlado: " & ex.InnerException.Message(), ex.InnerException)
                    End Try
                Next
            End If
            ' Advanced on every pass, copied or not, to keep i aligned with col_duplicar.
            i = i + 1
        Next

        Return uid_registro
    End Function

    ' Trae el nombre de la columna de la vista basada en el nombre de la columna original
    ' ------------------------------------------------------------------------------------------
    ' 20.06.25
    ' ------------------------------------------------------------------------------------------
    Public Shared Function f_str_nombreColumnaVista(ByVal p_str_columna As String, ByVal p_str_tabla As String) As String
        ' Reads m_dtt_columnas directly, so f_dtt_columnas must have loaded it first.
        Dim var_parametrosSQLView As DataView,
            dtt_columnasSel As DataTable = m_dtt_columnas

        ' A column of the table itself keeps its name; for a dotted table a column found on the
        ' parent is renamed as s_columnasTablaPrincipal names it, e.g. fecha on doc_documento.ot
        ' becomes doc_documento_ot_fecha; anything else comes back unchanged.
        var_parametrosSQLView = New DataView(dtt_columnasSel, "tabla='" & p_str_tabla & "' and columna='" & p_str_columna & "'", "", DataViewRowState.CurrentRows)
        If var_parametrosSQLView.ToTable.Rows.Count > 0 Then
            Return p_str_columna
        ElseIf p_str_tabla.Contains(".") Then
            var_parametrosSQLView = New DataView(f_dtt_columnas(p_str_tabla.Split(".")(0)), "columna ='" & p_str_columna & "'", "", DataViewRowState.CurrentRows)
            If var_parametrosSQLView.ToTable.Rows.Count > 0 Then
                Return p_str_tabla.Replace(".", "_") & "_" & p_str_columna
            End If
        End If

        Return p_str_columna
    End Function

    ' Trae si un objeto es editable o no, para eliminar filtros del buscador
    ' ------------------------------------------------------------------------------------------
    ' 21.02.22
    ' ------------------------------------------------------------------------------------------
    Public Shared Function f_bol_ObjetoEditable(ByVal p_str_id As Integer, ByVal p_str_tabla As String, ByVal p_bol_controlPrincipal As Boolean, p_int_rolActual As Integer) As String
        ' The return type is String, so the Boolean results reach callers as "True" or "False".
        Dim sec_permiso As Seguridad
        'Determinar si esta habilitado
        Dim bol_activoSeccion As Boolean = False
        ' Outside the main control, the answer is the role's toolbar permission "archivos" on the
        ' table.
        If p_bol_controlPrincipal = False Then
            Dim var_accion As Integer = 0
            'Se traen los permiso de seguridad
            sec_permiso = New Seguridad
            sec_permiso.s_setPermisos(p_int_rolActual)

            bol_activoSeccion = sec_permiso.f_bol_tienePermisoEnBarraHerramientas(p_int_rolActual, p_str_tabla, "archivos")
            Return bol_activoSeccion
        Else
            ' For doc_ tables the document's current state type decides through
            ' a_bol_editaDocumento; any other table is editable.
            If p_str_tabla.StartsWith("doc_") Then
                Dim doc_documentoObjeto As New doc_documento(p_str_id, 1)
                Dim doc_estadoTipoDocumento As New doc_estadoTipoDocumento(doc_documentoObjeto.a_int_id_estadoTipoDocumento, 1)
                Return doc_estadoTipoDocumento.a_bol_editaDocumento
            Else
                Return True
            End If
        End If
    End Function

    ' Determina si existe la columna en esa tabla
    ' ------------------------------------------------------------------------------------------
    ' 17.06.14
    ' ------------------------------------------------------------------------------------------
    Public Shared Function f_bol_existeColumna(p_str_tabla As String, p_str_columna As String) As Boolean
        Dim bol_existeColumna As Boolean = False
        ' Exact match on column and table in the shared cache, which must already be loaded.
        Dim view As DataView = New DataView(m_dtt_columnas)
        view.RowFilter = "columna = '" & p_str_columna & "' And tabla ='" & p_str_tabla & "'"
        Dim table As DataTable = view.ToTable()
        If table.Rows.Count > 0 Then
            bol_existeColumna = True
        End If

        Return bol_existeColumna
    End Function

    ' Restaurar objeto
    ' 15.06.15
    ' ------------------------------------------------------------------------------------------
    ' 17.06.27 Se le adicionó un rollback al error de eliminación (caso OT y solicitud 122236)
    ' ------------------------------------------------------------------------------------------
    Public Shared Function f_str_restaurar(ByVal p_int_id As Integer, ByVal p_str_tabla As String, ByVal p_str_eid As String, ByVal p_str_uid As String, p_int_usuarioActual As Integer) As String
        Dim var_strSQL As String = ""
        Dim oApp As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(cat_atributo))
        ' The name is used as given, so callers pass the underscore form, unlike
        ' f_dtt_datosXtabla.
        Dim typ_objeto As Type = oApp.GetType("capadatos.samm_datos." & p_str_tabla)
        Dim oRegistro As Object
        Dim typ_tipoUsuario As Type
        Dim fld_usuario As System.Reflection.PropertyInfo
        Dim metodoActualizar As System.Reflection.MethodInfo

        ' Builds the object with its one-argument constructor, sets a_bol_active True and
        ' a_int_id, and returns whatever f_strActivar returns.
        oRegistro = Activator.CreateInstance(typ_objeto, p_int_usuarioActual)
        typ_tipoUsuario = Nothing

        fld_usuario = typ_objeto.GetProperty("a_bol_active")
        fld_usuario.SetValue(oRegistro, True)

        fld_usuario = typ_objeto.GetProperty("a_int_id")
        fld_usuario.SetValue(oRegistro, p_int_id)

        metodoActualizar = oRegistro.GetType().GetMethod("f_strActivar")
        Try
            var_strSQL = metodoActualizar.Invoke(oRegistro, {Nothing})
        Catch ex As Exception
            ' The inner exception carries the real failure from the invoked method.
            Throw New Exception("Error no controlado: " & ex.InnerException.Message(), ex.InnerException)
        End Try

        Return var_strSQL
    End Function

    ' Función que elimina un objeto de una tabla
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' 20.04.12 Eliminar un objeto de la intermedia -> código extraído de eliminação masiva
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_str_eliminarXtabla(ByVal p_str_tabla As String, ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer) As String
        Dim var_strSQL As String = ""
        Dim oApp As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(cat_atributo))
        Dim typ_objeto As Type = oApp.GetType("capadatos.samm_datos." & p_str_tabla)
        Dim oRegistro As Object
        Dim typ_tipoUsuario As Type
        Dim fld_usuario As System.Reflection.PropertyInfo
        Dim metodoActualizar As System.Reflection.MethodInfo


        ' Same steps as f_str_restaurar, with a_bol_active set to False before f_strActivar is
        ' called.
        oRegistro = Activator.CreateInstance(typ_objeto, p_int_idUsuario)
        typ_tipoUsuario = Nothing

        fld_usuario = typ_objeto.GetProperty("a_bol_active")
        fld_usuario.SetValue(oRegistro, False)

        fld_usuario = typ_objeto.GetProperty("a_int_id")
        fld_usuario.SetValue(oRegistro, p_int_id)

        metodoActualizar = oRegistro.GetType().GetMethod("f_strActivar")
        Try
            var_strSQL = metodoActualizar.Invoke(oRegistro, {Nothing})
        Catch ex As Exception
            Throw New Exception("Error no controlado: " & ex.InnerException.Message(), ex.InnerException)
        End Try

        Return var_strSQL
    End Function

    ' Elimina los datos de las intermedias de un registro
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' 20.04.05
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Sub s_eliminarDatosDeIntermedias(p_str_tabla As String, p_int_id As Integer, p_int_idUsuario As Integer, p_str_eid As String)
        '21.01.25 eliminar intermedias
        Dim dtt_tablasXforanea As DataTable = tablas.f_dtt_tablasXForanea(p_str_tabla.Substring(4))

        ' For each table that references this one, other than itself and only three-part
        ' intermediate names, rows whose id_<name> equals p_int_id are passed one by one to
        ' f_str_eliminarXtabla, which needs the underscore form.
        For Each dtr_tablasXforanea As DataRow In dtt_tablasXforanea.Rows
            Dim tablaEliminar As String = dtr_tablasXforanea("tabla")
            If Not p_str_tabla = tablaEliminar Then
                If tablaEliminar.Split("_").Length = 3 Then
                    Dim dtt_datos As DataTable = f_dtt_datosXtabla(tablaEliminar, "id_" & p_str_tabla.Substring(4) & "=" & p_int_id, "id", p_str_eid)
                    For Each dtr_datos As DataRow In dtt_datos.Rows
                        f_str_eliminarXtabla(tablaEliminar.Replace(".", "_"), dtr_datos("id"), p_int_idUsuario)
                    Next
                End If
            End If
        Next
    End Sub

    ' Trae los caracteres de validación, decimal, punto o coma
    ' ------------------------------------------------------------------------------------------                    
    ' 18.09.12
    ' ------------------------------------------------------------------------------------------
    Public Shared Function f_str_validarCaracteres() As String
        ' The test reads the UI culture's tag while both returned values come from the current
        ' culture: the currency decimal separator, e.g. "." for en-US, or the currency symbol when
        ' the tag contains a dot.
        If Not CultureInfo.CurrentUICulture.IetfLanguageTag.Contains(".") Then
            Return CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        Else
            Return CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        End If
    End Function

    ' HELPER QUE DEVUELVE EL TEXTO DEL RECURSO CON FUNCIONALIDAD EN CODE BEHIND
    ' ------------------------------------------------------------------------------------------------------------------
    ' 17.10.06 idae               -> paramatro respectivo
    ' ------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_str_textoRecurso(p_str_archivo As String, p_str_key As String) As String
        ' Reads from the compiled ASP.NET global resources assembly; an unknown file name makes
        ' the lookup throw.
        Dim var_rsm_resource As New ResourceManager("Resources." & p_str_archivo, System.Reflection.Assembly.Load("App_GlobalResources"))
        Dim var_str_resultado As String = var_rsm_resource.GetString(p_str_key)

        'Si no se ve reemplazado el texto, no encontró el identificador, por lo tanto lo mejor que puede hacer es poner la última parte del archivo más el recurso
        If var_str_resultado Is Nothing And p_str_key <> "" Then
            ' Fallback is the file name without its first four characters plus the key, e.g.
            ' res_nombreColumna with key multiempresa gives nombreColumna.multiempresa; an empty
            ' key returns Nothing.
            var_str_resultado = p_str_archivo.Remove(0, 4) & "." & p_str_key
        End If
        Return var_str_resultado
    End Function

    ' Determina si el usuario tiene un contacto asociado
    ' ------------------------------------------------------------------------------------------------------------------
    ' 15.03.03
    ' 16.03.04 se quita la busqueda de la tabla contable
    ' ------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_bol_usuarioHijo(p_int_id As Integer) As Boolean
        f_bol_usuarioHijo = False
        ' True when at least one ter_contacto row has id_usuario equal to the id.
        Dim dtt_contacto As DataTable = samm_datos.ter_contacto.f_dttter_contactos("id_usuario=" & p_int_id, "", "id", "")
        If dtt_contacto.Rows.Count > 0 Then
            Return True
        End If
    End Function

    ' 18.08.06
    ' Trae el recurso de la tabla sas_columnas: => Falta validar si la columna trae un punto, como matricula.proveedor con la tabla proveedor
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 20.02.18 El ruteo se saca del módulo de tabla: informe_estadisticoInformeEstadistico_columnas
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function f_str_textoRecursoColumna(p_str_columna As String, p_str_tabla As String, Optional p_bol_textoGrilla As Boolean = True) As String
        Dim var_rsm_resource As ResourceManager
        Dim var_str_resultado As String

        ' Keys are tried from most to least specific; grid labels come from res_campoGrilla,
        ' others from res_metadata, with res_nombreColumna as the last resort.
        If p_bol_textoGrilla Then
            var_rsm_resource = New ResourceManager("Resources.res_campoGrilla", System.Reflection.Assembly.Load("App_GlobalResources"))
        Else
            var_rsm_resource = New ResourceManager("Resources.res_metadata", System.Reflection.Assembly.Load("App_GlobalResources"))
        End If

        If p_str_columna = enu_multiempresa.multiempresa.ToString Then
            Return f_str_textoRecurso("res_nombreColumna", "multiempresa")
        Else
            ' First try: the column name itself with dots as underscores, lowercased.
            var_str_resultado = var_rsm_resource.GetString(p_str_columna.Replace(".", "_").ToLower)

            'En el caso que la columna conserve la tabla, finaliza eliminando la tabla y consulta el recurso subsiguiente
            If var_str_resultado Is Nothing And p_str_columna.StartsWith(p_str_tabla) And p_str_tabla <> "" Then
                ' Replace removes every occurrence of the table name, not only the prefix; e.g.
                ' ter_contacto_nombre with table ter_contacto becomes nombre for the second
                ' lookup.
                p_str_columna = p_str_columna.Replace(p_str_tabla, "")
                If p_str_columna.StartsWith("_") Then
                    p_str_columna = p_str_columna.Remove(0, 1)
                End If
                var_str_resultado = var_rsm_resource.GetString(p_str_columna.Replace(".", "_").ToLower)

            End If

            ' Names shaped id_<table>_<qualifier> always use a table-prefixed key and return its
            ' result, even Nothing, overriding any earlier hit; for a dotted documento or catalogo
            ' table only its first two parts are kept, e.g. doc_documento_id_contacto_responsable,
            ' and the column part is not lowercased.
            If p_str_columna.StartsWith("id_") AndAlso p_str_columna.Split("_").Length = 3 Then
                If p_str_tabla.Contains(".") AndAlso (p_str_tabla.Contains("documento") Or p_str_tabla.Contains("catalogo")) Then 'Para las calidades
                    p_str_tabla = p_str_tabla.Replace(".", "_")
                    p_str_tabla = p_str_tabla.Split("_")(0) & "_" & p_str_tabla.Split("_")(1) & "_"
                    var_str_resultado = var_rsm_resource.GetString((p_str_tabla.ToLower) & (p_str_columna))
                Else
                    var_str_resultado = var_rsm_resource.GetString(p_str_tabla.ToLower & "_" & p_str_columna)
                End If
                Return var_str_resultado
            ElseIf var_str_resultado <> "" Then
                Return var_str_resultado
            Else
                If p_str_tabla.Contains(".") Then
                    If p_str_columna.Split("_").Length > 2 Then
                        If Not p_str_columna.EndsWith("usuario_modifico") And Not p_str_columna.EndsWith("usuario_creo") Then
                            ' Counts underscore parts of the dotted table: doc_documento.ot has
                            ' two and is used whole, while a three-part name is tried by its
                            ' second part and then its third.
                            If p_str_tabla.Split("_").Length = 2 Then
                                var_str_resultado = f_str_casoEspecialTextoRecurso(p_str_columna, p_str_tabla, var_rsm_resource, p_bol_textoGrilla)
                            ElseIf p_str_tabla.Split("_").Length = 3 Then
                                var_str_resultado = f_str_casoEspecialTextoRecurso(p_str_columna, p_str_tabla.Split("_")(1), var_rsm_resource, p_bol_textoGrilla)
                                If var_str_resultado = "" Then
                                    var_str_resultado = f_str_casoEspecialTextoRecurso(p_str_columna, p_str_tabla.Split("_")(2), var_rsm_resource, p_bol_textoGrilla)
                                End If
                            End If
                        End If
                    End If

                    If var_str_resultado = "" Then
                        ' Last try for dotted tables: table and column joined, both with
                        ' underscores and lowercased.
                        var_str_resultado = var_rsm_resource.GetString(p_str_tabla.Replace(".", "_").ToLower & "_" & p_str_columna.Replace(".", "_").ToLower)
                    End If
                Else
                    'Si existe la tabla, corre la llamada con el constructor de la tabla y de la columna, para que lo encuentre sí o sí
                    var_str_resultado = var_rsm_resource.GetString(p_str_tabla.Replace(".", "_").ToLower & "_" & p_str_columna.Replace(".", "_").ToLower)
                    If var_str_resultado = "" Then
                        ' Non-dotted tables fall back to the qualifier patterns.
                        var_str_resultado = f_str_casoCalidadTextoRecurso(p_str_columna, var_rsm_resource)
                    End If
                End If

                If var_str_resultado <> "" Then
                    Return var_str_resultado
                Else
                    'Caso final para nombre de columnas sin tabla
                    var_rsm_resource = New ResourceManager("Resources.res_nombreColumna", System.Reflection.Assembly.Load("App_GlobalResources"))
                    ' The final key is the column as it now stands, not lowercased, and may return
                    ' Nothing.
                    Return var_rsm_resource.GetString(p_str_columna)
                End If

            End If
        End If
    End Function

    ' Trae el caso especial en donde a partir de la tabla principal se debe construir la columna para traer el recurso
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 20.02.17 Reemplaza el punto por underscore porque con punto de este se toma como una llave primaria o foránea
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Private Shared Function f_str_casoEspecialTextoRecurso(p_str_columna As String, p_str_tabla As String, p_rsm_recursos As ResourceManager, p_bol_textoGrilla As Boolean) As String
        Dim var_str_resultado As String

        ' Handles columns that carry their table as prefix; a column shorter than the table gives
        ' "".
        If p_str_columna.Length < p_str_tabla.Length Then
            Return ""
        Else
            ' Underscore form, e.g. table doc_documento.ot with column doc_documento_ot_fecha
            ' leaves fecha; then doc_documento_fecha, its lowercase form and the qualifier
            ' patterns are tried, and a remainder with more than two parts recurses into
            ' f_str_textoRecursoColumna with its first two parts as table, e.g. ter_contacto.
            If p_str_columna.Substring(0, p_str_tabla.Length) = p_str_tabla.Replace(".", "_") Then
                Dim var_str_columna2 As String = p_str_columna.Substring(p_str_tabla.Length + 1)
                var_str_resultado = p_rsm_recursos.GetString(p_str_tabla.Split(".")(0) & "_" & var_str_columna2.Replace(".", "_").ToLower)
                If var_str_resultado = "" Then
                    var_str_resultado = p_rsm_recursos.GetString(p_str_tabla.Split(".")(0).Replace(".", "_").ToLower & "_" & var_str_columna2.Replace(".", "_").ToLower)
                    If var_str_resultado = "" Then
                        var_str_resultado = f_str_casoCalidadTextoRecurso(var_str_columna2, p_rsm_recursos)
                        If var_str_resultado = "" And var_str_columna2.Split("_").Length > 2 Then
                            var_str_resultado = f_str_textoRecursoColumna(var_str_columna2, var_str_columna2.Split("_")(0) & "_" & var_str_columna2.Split("_")(1), p_bol_textoGrilla)
                        End If
                    End If
                End If
                Return var_str_resultado
            ElseIf p_str_columna.Substring(0, p_str_tabla.Length) = p_str_tabla Then
                Dim var_str_columna2 As String
                Dim var_str_columna As String
                Dim var_str_tabla As String
                var_str_columna = p_rsm_recursos.GetString(p_str_columna.Replace(".", "_").ToLower)
                If var_str_columna = "" Then
                    var_str_columna = p_str_columna.Split("_")(2)
                    var_str_tabla = p_str_tabla & "_" & var_str_columna & "_"
                    var_str_columna2 = p_str_columna.Substring(var_str_tabla.Length)
                    If var_str_columna2 = p_str_tabla.Substring(4) Then
                        Return p_rsm_recursos.GetString(p_str_tabla.Replace(".", "_").ToLower & "_" & p_str_tabla.Substring(0, 4) & var_str_columna2.Replace(".", "_").ToLower & "_" & var_str_columna)
                    Else
                        Return p_rsm_recursos.GetString(p_str_tabla.Replace(".", "_").ToLower & "_" & var_str_columna2.Replace(".", "_").ToLower)
                    End If
                Else
                    Return var_str_columna
                End If
            Else
                ' Neither prefix form matched, so the qualifier patterns run on the whole column.
                Return f_str_casoCalidadTextoRecurso(p_str_columna, p_rsm_recursos)
            End If
        End If
    End Function

    ' Trae el caso especial en donde a partir de la tabla principal se debe construir la columna para traer el recurso
    ' ---------------------------------------------------------------------------------------------------------------------------------
    ' 18.04.09 Toma la calidad como contacto.documento_responsable_tecnica == calidad _ recurso _ columna 
    ' ---------------------------------------------------------------------------------------------------------------------------------
    Private Shared Function f_str_casoCalidadTextoRecurso(p_str_columna As String, p_rsm_recursos As ResourceManager) As String
        Dim var_str_resultado As String = ""
        Dim var_str_tabla As String
        Dim var_str_calidad As String

        ' Keys are built from the underscore parts p0, p1, p2, p3 of names like those from
        ' s_columnasForaneas; with four or more parts p2 sits in the qualifier position.
        If p_str_columna.Split("_").Length > 3 Then
            var_str_tabla = p_str_columna.Split("_")(2)
            var_str_calidad = p_str_columna.Split("_")(3)
            If var_str_tabla = "padre" Then
                ' For padre names such as doc_documento.ot_padre_fecha the key is p0_p1_p0_p3_p2,
                ' here doc_documento_ot_doc_fecha_padre.
                var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(0).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(3).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(2).Replace(".", "_").ToLower)
                If p_str_columna.Split("_").Length > 4 Then
                    If var_str_resultado = "" Then
                        var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(2).Replace(".", "_").ToLower)
                    End If
                    ' Once " - " is appended the result is never empty, so the fallback after this
                    ' block does not run.
                    var_str_resultado = var_str_resultado & " - " & p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(3).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(4).Replace(".", "_").ToLower)
                End If
                If var_str_resultado = "" Then
                    var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(2).Replace(".", "_").ToLower)
                    var_str_resultado = var_str_resultado & " - " & p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(3).Replace(".", "_").ToLower)
                End If
            Else
                ' Five or more parts: the first label is p0_p1_p1_p2 when p3 is id, otherwise
                ' p0_p1_p3_p2, then " - " and p0_p1_p3_p4.
                If p_str_columna.Split("_").Length > 4 Then
                    If p_str_columna.Split("_")(3) = "id" Then
                        var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(2).Replace(".", "_").ToLower)
                    Else
                        var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(3).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(2).Replace(".", "_").ToLower)
                    End If
                    var_str_resultado = var_str_resultado & " - " & p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(3).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(4).Replace(".", "_").ToLower)
                ElseIf p_str_columna.Split("_").Length = 4 Then
                    ' Four parts, e.g. ter_contacto_responsable_nombre: tries
                    ' ter_contacto_nombre_responsable, then ter_contacto_contacto_responsable,
                    ' which gets " - " plus ter_contacto_nombre appended only when found.
                    var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(3).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(2).Replace(".", "_").ToLower)
                    If var_str_resultado = "" Then
                        var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(2).Replace(".", "_").ToLower)
                        If var_str_resultado <> "" Then
                            var_str_resultado = var_str_resultado & " - " & p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower & "_" & p_str_columna.Split("_")(3).Replace(".", "_").ToLower)
                        End If
                    End If
                End If
            End If
        Else
            ' Three parts shaped id_x_y look up only id_x, e.g. id_contacto_responsable gives the
            ' key id_contacto.
            If p_str_columna.StartsWith("id_") AndAlso p_str_columna.Split("_").Length = 3 Then
                var_str_resultado = p_rsm_recursos.GetString(p_str_columna.Split("_")(0).ToLower & "_" & p_str_columna.Split("_")(1).Replace(".", "_").ToLower)
            End If
        End If

        Return var_str_resultado
    End Function

    ' Trae una imagen a partir de un string de base64
    ' --------------------------------------------------------------------------------------------------
    ' 18.11.08
    ' --------------------------------------------------------------------------------------------------
    Public Shared Function f_img_Base64ToImage(p_str_b64 As String) As System.Drawing.Image
        Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream()
        Dim imageBytes As Byte()
        ' Turns spaces back into "+", since "+" in Base64 text becomes a space after URL or form
        ' decoding.
        Dim str_b64 As String = p_str_b64.Replace(" ", "+")
        ' Text that is not valid Base64 throws FormatException.
        imageBytes = Convert.FromBase64String(str_b64)
        ms = New System.IO.MemoryStream(imageBytes)
        ' The stream is left open because a GDI+ image created from a stream needs it for the
        ' image's whole lifetime; bytes that are not an image make FromStream throw
        ' ArgumentException.
        Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
        Return img

    End Function

End Class
