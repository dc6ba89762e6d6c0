Imports capadatos
Imports capadatos.samm_datos
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Imports System.Data.Common

''' <summary>
''' Most members are Shared; f_bol_tienePermisos, f_str_asignarListasTercero and
''' f_str_asignarcontactoAtercero need an instance, although none of them reads instance state.
''' </summary>
Public Class Tercero


	Private m_dtv_todos_usuarios As DataView
	Private m_arrayl As New ArrayList

	'#OK
	Public Shared Function f_str_nitExistente(ByVal p_int_idTercero As Integer,
											  ByVal p_str_nit As String,
											  ByVal p_str_eid As String,
											  Optional ByVal p_bln_devolverID As Boolean = False) As String
		Dim l_dtt_terceros As DataTable
		' The tercero's own id is excluded so that saving an existing tercero does not report its
		' own NIT as a duplicate. Single quotes in the NIT are doubled to keep the literal intact,
		' so O'1 is searched as 'O''1'.
		l_dtt_terceros = capadatos.samm_datos.ter_tercero.f_dttter_terceros("id<>" & p_int_idTercero & " and tercero_nit='" & Replace(p_str_nit, "'", "''") & "'", "", "id,tercero", p_str_eid)
		' Only the first matching row is used. With no match, the result is "0" in id mode and ""
		' in name mode, so callers test for those values instead of Nothing.
		If l_dtt_terceros.Rows.Count > 0 Then
			If p_bln_devolverID Then
				Return l_dtt_terceros.Rows(0)("id").ToString
			Else
				Return l_dtt_terceros.Rows(0)("tercero").ToString
			End If
		Else
			If p_bln_devolverID Then
				Return "0"
			Else
				Return ""
			End If
		End If
	End Function

	'#OK
	Public Shared Function f_str_crearSucursalParaCliente(ByVal p_obj_tercero As ter_tercero, ByVal p_int_idUsuario As Integer) As String
		' The branch copies the tercero's name, phone, address, email, fax, zone and contact so
		' the client starts with one branch that mirrors itself.
		Dim l_obj_sucursal As New capadatos.samm_datos.ter_sucursal(p_int_idUsuario)
		With l_obj_sucursal
			.a_int_id_tercero = p_obj_tercero.a_int_id
			.a_str_sucursal = p_obj_tercero.a_str_tercero
			' The branch code is the NIT plus "-1", so NIT 900123 gives 900123-1; calling this
			' twice for the same tercero produces the same code.
			.a_str_sucursal_codigo = p_obj_tercero.a_str_tercero_nit + "-1"
			.a_str_telefono = p_obj_tercero.a_str_telefono
			.a_str_Direccion = p_obj_tercero.a_str_direccion
			.a_str_Email = p_obj_tercero.a_str_email
			.a_str_Fax = p_obj_tercero.a_str_fax
			.a_int_id_zona = p_obj_tercero.a_int_id_zona
			.a_str_contacto = p_obj_tercero.a_str_contacto
			' The uid and eid come from the tercero object, not from a parameter, and the insert's
			' message is returned unchanged.
			Return .f_strInsertar(p_obj_tercero.f_str_getUid, p_obj_tercero.f_str_getEid, Nothing)
		End With
	End Function

	''' <summary>
	''' Recursive: a contact is created only when the user's cargo is commercial, then the call
	''' repeats for the user's boss. The ArrayList records each user whose boss has already been
	''' followed. Trace: user 7 (commercial) with boss 3 (not commercial) and boss 0 gives one
	''' contact for 7, none for 3, and stops at 3 because its boss id is 0.
	''' </summary>
	Public Shared Function f_str_crearContactoParaCliente(ByVal p_obj_tercero As ter_tercero,
														  ByVal p_obj_Usuario As seg_usuario,
														  Optional ByRef p_arrV_usuariosAgregados As ArrayList = Nothing) As String
		Dim l_str_error As String = ""
		Dim l_obj_contacto As ter_contacto
		Dim l_bol_esComercial As Boolean = New capadatos.samm_datos.seg_cargo(p_obj_Usuario.a_int_id_cargo, -1).a_bol_esComercial
		If l_bol_esComercial Then
			l_obj_contacto = New capadatos.samm_datos.ter_contacto(p_obj_Usuario.a_int_id)
			With l_obj_contacto
				.a_str_contacto = p_obj_Usuario.a_str_nombre
				.a_str_contacto_codigo = p_obj_Usuario.a_str_usuario_codigo
				.a_str_telefono = p_obj_Usuario.a_str_telefono
				.a_str_Email = p_obj_Usuario.a_str_email
				.a_str_Direccion = p_obj_Usuario.a_str_direccion
				.a_int_id_tercero = p_obj_tercero.a_int_id
				.a_int_id_usuario = p_obj_Usuario.a_int_id
				l_str_error = .f_strInsertar(p_obj_tercero.f_str_getUid, p_obj_tercero.f_str_getEid, Nothing)
			End With
		End If
		' The climb continues only if no insert failed and a boss exists. VB And does not
		' short-circuit, so both sides are evaluated every time.
		If l_str_error = "" And p_obj_Usuario.a_int_id_usuario > 0 Then
			If p_arrV_usuariosAgregados Is Nothing Then p_arrV_usuariosAgregados = New ArrayList
			' Contains compares the boxed integers by value. A chain that loops back stops as soon
			' as it reaches a user already recorded.
			If Not p_arrV_usuariosAgregados.Contains(p_obj_Usuario.a_int_id) Then
				p_arrV_usuariosAgregados.Add(p_obj_Usuario.a_int_id)
				l_str_error = f_str_crearContactoParaCliente(p_obj_tercero, New capadatos.samm_datos.seg_usuario(p_obj_Usuario.a_int_id_usuario, -1), p_arrV_usuariosAgregados)
			End If
		End If
		Return l_str_error
	End Function

	''' <summary>
	''' Administrative cargos get access to every tercero; any other user needs at least one contact
	''' row linking them to this tercero.
	''' </summary>
	Public Function f_bol_tienePermisos(ByVal p_int_idTercero As Integer, ByVal p_int_usuarioActual As Integer, ByVal p_eid As String) As Boolean
		Dim l_dtt_contactos As DataTable
		' Two loads are needed: the user to find its cargo, then the cargo for its
		' esAdministrativo flag.
		Dim l_bol_esAdministrativo As Boolean = New capadatos.samm_datos.seg_cargo(New capadatos.samm_datos.seg_usuario(p_int_usuarioActual, -1).a_int_id_cargo, -1).a_bol_esAdministrativo
		If l_bol_esAdministrativo Then
			Return True
		Else
			' The filter does not check active, so deactivated contact rows also grant access
			' here.
			l_dtt_contactos = capadatos.samm_datos.ter_contacto.f_dttter_contactos("id_usuario=" & p_int_usuarioActual & "and id_tercero=" & p_int_idTercero, "", "id", p_eid)
			If l_dtt_contactos.Rows.Count > 0 Then
				Return True
			Else
				Return False
			End If
		End If
	End Function

	''' <summary>
	''' Returns a WHERE fragment rather than data: p_str_idTercero is the column to restrict. For
	''' column id and user 12 without branch links, the result is "id in(select id_tercero from
	''' ter_contacto where id_usuario=12 and active=1)".
	''' </summary>
	Public Shared Function f_str_filtroXClientesAsociados1(ByVal p_int_usuarioActual As Integer, ByVal p_str_idTercero As String) As String
		' This is a single-row count of the user's active contact-branch links; Rows(0)(0) reads
		' that count.
		Dim l_dtt_contactoSucursales As DataTable = capadatos.samm_datos.ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_contacto_id_usuario=" & p_int_usuarioActual & " and active=1", "count(id)", "count(id) as num", "")
		Dim l_str_filtro As String = p_str_idTercero & " in(select id_tercero from ter_contacto where id_usuario=" & p_int_usuarioActual & " and active=1)"
		' Once the user has even one branch link, visibility narrows to terceros owning an active
		' branch tied to one of the user's active contacts, replacing the plain contact filter.
		If l_dtt_contactoSucursales.Rows(0)(0) > 0 Then l_str_filtro = p_str_idTercero & " in(select id_tercero from ter_sucursal where id in(select id_sucursal from ter_contacto_sucursal where id_contacto in (select id from ter_contacto where id_usuario=" & p_int_usuarioActual & " and active=1)and active=1)and active=1)"
		Return l_str_filtro
	End Function

	''' <summary>
	''' Returns True only when a user with this id exists and its cargo has esComercial=1; an
	''' unknown id gives False.
	''' </summary>
	Public Shared Function f_bol_escomercial(ByVal p_int_usuarioActual As Integer, ByVal p_str_eid As String) As Boolean
		Dim l_dtt_usuarios As DataTable = capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("id=" & p_int_usuarioActual & "and id_cargo in(select id from seg_cargo where esComercial=1)", "", "id", p_str_eid)
		If l_dtt_usuarios.Rows.Count > 0 Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Same pattern as f_bol_escomercial but tests esAdministrativo=1.
	''' </summary>
	Public Shared Function f_bol_esAdministrativo(ByVal p_int_usuarioActual As Integer, ByVal p_str_eid As String) As Boolean
		Dim l_dtt_usuarios As DataTable = capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("id=" & p_int_usuarioActual & "and id_cargo in(select id from seg_cargo where esAdministrativo=1)", "", "id", p_str_eid)
		If l_dtt_usuarios.Rows.Count > 0 Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Builds a comma-separated list of the user and everyone below them in the boss chain. With
	''' filter "HijosComerciales" it lists only commercial subordinates plus the user; any other
	''' value lists all of them. Example: 5 is boss of 8 and 9, and 9 is boss of 11. The depth-first
	''' result is "5,8,9,11", though the order depends on row order.
	''' </summary>
	Public Shared Function f_str_filtroUsuariosHijos(ByVal p_int_usuarioActual As Integer, ByVal p_str_eid As String, ByVal p_str_filtro As String) As String
		Dim l_arr_comerciales, l_arr_recorrido As ArrayList
		' All users are loaded once with only id and boss columns; the recursion re-filters this
		' single view instead of querying per level.
		Dim l_dtv_usuarios As New DataView(capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("", "", "id,id_usuario", p_str_eid))
		l_arr_comerciales = New ArrayList
		Dim l_str_resultado As String = ""
		l_arr_recorrido = New ArrayList
		Dim l_int_i, l_int_j As Integer
		' An empty user table leaves both lists empty and the method returns "".
		If l_dtv_usuarios.Count > 0 Then
			l_dtv_usuarios.RowFilter = "id=" & p_int_usuarioActual
			l_arr_recorrido.Add(p_int_usuarioActual)
			' The starting user is placed in both lists whatever its own cargo is.
			l_arr_comerciales.Add(p_int_usuarioActual)
			f_str_RecursivaHijos(p_int_usuarioActual, l_dtv_usuarios, l_arr_recorrido, l_arr_comerciales, p_str_eid)
		End If
		If p_str_filtro = "HijosComerciales" Then
			For l_int_i = 0 To l_arr_comerciales.Count - 1
				l_str_resultado = l_str_resultado & l_arr_comerciales(l_int_i).ToString & ","
			Next
		Else
			For l_int_j = 0 To l_arr_recorrido.Count - 1
				l_str_resultado = l_str_resultado & l_arr_recorrido(l_int_j).ToString & ","
			Next
		End If
		' Cuts the trailing comma left by the loops.
		If l_str_resultado <> "" Then l_str_resultado = l_str_resultado.Substring(0, l_str_resultado.LastIndexOf(","))
		Return l_str_resultado
	End Function

	''' <summary>
	''' Depth-first walk shared with f_str_filtroUsuariosHijos; the ArrayLists accumulate results
	''' across all levels.
	''' </summary>
	Public Shared Sub f_str_RecursivaHijos(ByRef p_usuarioHijos As Integer,
										   ByVal p_dtv_todos_usu As DataView,
										   ByRef p_arrayRecorrido As ArrayList,
										   ByRef p_arrayComerciales As ArrayList,
										   ByRef p_str_eid As String)
		' The shared view's RowFilter is changed by every nested call, so the matching rows are
		' copied out before recursing.
		p_dtv_todos_usu.RowFilter = "id_usuario=" & p_usuarioHijos
		' Clone copies only the schema; Merge then fills it with this user's direct subordinates.
		Dim l_dtt_hijos As DataTable = p_dtv_todos_usu.Table.Clone()
		l_dtt_hijos.Merge(p_dtv_todos_usu.ToTable())
		' The filter is cleared so the view is back to all users for the caller and the next
		' sibling.
		p_dtv_todos_usu.RowFilter = ""
		Dim l_dtr_hijo As DataRow
		For Each l_dtr_hijo In l_dtt_hijos.Rows
			' The visited check counts each user once and stops the recursion if boss links form a
			' cycle.
			If Not p_arrayRecorrido.Contains(l_dtr_hijo("id")) Then
				p_arrayRecorrido.Add(l_dtr_hijo("id"))
				' Each new subordinate costs one extra query through f_bol_escomercial.
				If f_bol_escomercial(CInt(l_dtr_hijo("id")), p_str_eid) Then p_arrayComerciales.Add(l_dtr_hijo("id"))
				f_str_RecursivaHijos(CInt(l_dtr_hijo("id")), p_dtv_todos_usu, p_arrayRecorrido, p_arrayComerciales, p_str_eid)
			End If
		Next
	End Sub

	'#OK
	'''<summary>
	''' Elimina los contactos del jefe anterior y crea los contactos del nuevo jefe
	''' </summary>
	''' <param name="p_int_idJefeAnterior">id del jefe que se va a remover de los contactos del tercero</param>
	''' <param name="p_str_eid">id de la empresa</param>
	Public Shared Sub s_editarContactosDelJefe(ByVal p_int_idUsuarioActual As Integer, ByVal p_int_idJefe As Integer, ByVal p_int_idJefeAnterior As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuarioModifico As Integer)
		' Does nothing unless the hierarchical contact parameter is "1". The user's active
		' contacts are read once and that snapshot feeds both steps. Deactivation runs first, so a
		' boss present in both the old and new chains ends with a freshly inserted, active
		' contact.
		If f_bol_validarActualizacionJefes(p_int_idUsuarioActual, p_str_eid) Then
			Dim l_dtt_contactosActuales As DataTable = capadatos.samm_datos.ter_contacto.f_dttter_contactos("active=1 and id_usuario=" & p_int_idUsuarioActual, "", "id,id_tercero", p_str_eid)
			s_eliminarTercerosAntiguosJefes(p_int_idJefeAnterior, l_dtt_contactosActuales, p_str_eid, p_int_idUsuarioModifico)
			s_crearTercerosNuevosJefes(p_int_idJefe, l_dtt_contactosActuales, p_str_eid, p_str_uid, p_int_idUsuarioModifico)
		End If
	End Sub

	'#OK
	Public Shared Function f_bol_validarActualizacionJefes(ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As Boolean
		' Read from the "documentos" parameter group; only the exact text "1" enables the feature.
		Dim l_str_hijosComerciales As String = Aplicacion.f_str_parametroGeneral(enu_config.administrarContactosXJerarquia.ToString, "documentos", p_str_eid)
		Return l_str_hijosComerciales = "1"
	End Function

	'#OK
	'''<summary>
	''' Desactiva los contactos del jefe anterior (y de sus jefes) que coinciden con los terceros de los contactos actuales
	''' </summary>
	''' <param name="p_int_idJefeAnterior">id del jefe que se va a remover de los contactos del tercero</param>
	''' <param name="p_dtt_contactos">Datatable con los contactos actuales con los campos id, id_tercero</param>
	''' <param name="p_str_eid">id de la empresa</param>
	Private Shared Sub s_eliminarTercerosAntiguosJefes(ByVal p_int_idJefeAnterior As Integer, ByVal p_dtt_contactos As DataTable, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer)
		' A boss id of 0 ends the climb up the old chain.
		If p_int_idJefeAnterior = 0 Then Exit Sub
		Dim l_dtt_contactos As DataTable = capadatos.samm_datos.ter_contacto.f_dttter_contactos("active=1 and id_usuario=" & p_int_idJefeAnterior, "", "id,id_tercero", p_str_eid)
		For Each l_con_r As DataRow In l_dtt_contactos.Rows
			For Each l_dtr_contacto As DataRow In p_dtt_contactos.Rows
				' Every contact of the old boss whose tercero appears in the snapshot is
				' deactivated; the nested loops compare each pair of rows.
				If l_con_r("id_tercero") = l_dtr_contacto("id_tercero") Then
					' The contact is loaded by id, marked inactive, and persisted through
					' f_strActivar.
					Dim l_con_contactoAntiguo As New capadatos.samm_datos.ter_contacto(CInt(l_con_r("id")), p_int_idUsuario)
					l_con_contactoAntiguo.a_bol_active = False
					l_con_contactoAntiguo.f_strActivar(Nothing)
				End If
			Next
		Next
		' Next level: the old boss's own boss, found by loading that user.
		s_eliminarTercerosAntiguosJefes(New capadatos.samm_datos.seg_usuario(p_int_idJefeAnterior, -1).a_int_id_usuario, p_dtt_contactos, p_str_eid, p_int_idUsuario)
	End Sub

	'#OK
	'''<summary>
	''' Agrega los contactos actuales para el jefe
	''' </summary>
	''' <param name="p_int_idJefe">id del jefe al que se agregan los contactos del tercero</param>
	''' <param name="p_dtt_contactos">Datatable con los contactos actuales con los campos id, id_tercero</param>
	''' <param name="p_str_eid">id de la empresa</param>
	Private Shared Sub s_crearTercerosNuevosJefes(ByVal p_int_idJefe As Integer, ByVal p_dtt_contactos As DataTable, ByVal p_str_eid As String, ByVal p_str_uid As String, ByVal p_int_idUsuarioModifico As Integer)
		' Boss id 0 marks the top of the chain.
		If p_int_idJefe = 0 Then Exit Sub
		' The boss is loaded once; its name, address, email and phone are copied into each new
		' contact.
		Dim l_seg_usuario As New capadatos.samm_datos.seg_usuario(p_int_idJefe, p_int_idUsuarioModifico)
		For Each dtr_usuarioContacto As DataRow In p_dtt_contactos.Rows
			' One new contact is inserted per tercero in the snapshot, without checking whether
			' the boss already has one.
			Dim l_obj_contacto As New capadatos.samm_datos.ter_contacto(p_int_idUsuarioModifico)
			With l_obj_contacto
				.a_int_id_usuario = p_int_idJefe
				.a_int_id_tercero = CInt(dtr_usuarioContacto("id_tercero"))
				.a_str_contacto = l_seg_usuario.a_str_nombre
				.a_str_Direccion = l_seg_usuario.a_str_direccion
				.a_str_Email = l_seg_usuario.a_str_email
				.a_str_telefono = l_seg_usuario.a_str_telefono
				.f_strInsertar(p_str_uid, p_str_eid, Nothing)
			End With
		Next
		' Repeats for the boss's boss, so the whole chain above the user receives the contacts.
		s_crearTercerosNuevosJefes(l_seg_usuario.a_int_id_usuario, p_dtt_contactos, p_str_eid, p_str_uid, p_int_idUsuarioModifico)
	End Sub

	'#OK
	Public Shared Function f_str_usuariosPermitidosAsignar(ByVal p_int_idUsuario As Integer, ByVal p_eid_config As String) As String
		Dim l_ojb_seg_usuario As New seg_usuario(p_int_idUsuario, -1)
		Dim l_str_usuariosAsignados As String = ""
		Dim l_str_filtroHijos As String = ""
		' No restriction (empty result) applies when hierarchy is off, the user is a super
		' administrator, or the user's cargo is administrative.
		If Aplicacion.f_str_parametroGeneral("administrarContactosXJerarquia", "documentos", p_eid_config) = "1" AndAlso
		   l_ojb_seg_usuario.a_int_id_perfil <> enu_perfil.superAdministrador AndAlso
		   Not New capadatos.samm_datos.seg_cargo(l_ojb_seg_usuario.a_int_id_cargo, -1).a_bol_esAdministrativo Then

			' Uses the user's own eid rather than p_eid_config. "Hijos" selects every subordinate,
			' not only commercial ones.
			l_str_filtroHijos = f_str_filtroUsuariosHijos(p_int_idUsuario, l_ojb_seg_usuario.f_str_getEid, "Hijos")

			If l_str_filtroHijos <> "" Then
				l_str_usuariosAsignados = l_str_filtroHijos
			Else
				' "-1" is returned instead of "" so callers can tell "restricted to nobody" apart
				' from "no restriction".
				l_str_usuariosAsignados = "-1"
			End If
		End If
		Return l_str_usuariosAsignados
	End Function

	'#OK
	'''<summary> Percibe si el usuario es jefe de el usuario asignado al tercero según el parametro 'Administrar socios de negocios x jerarquia'. </summary>
	Public Shared Function f_bln_usuarioAsignado(ByVal p_int_idTercero As Integer, ByVal p_int_idUsuario As Integer, ByVal p_eid_config As String) As Boolean
		' Starts as allowed; only the check below can deny.
		Dim l_bln_asignado As Boolean = True
		Dim l_seg_cargo As New capadatos.samm_datos.seg_cargo(New capadatos.samm_datos.seg_usuario(p_int_idUsuario, -1).a_int_id_cargo, -1)
		' The check is skipped only for a cargo that is administrative and not commercial.
		If l_seg_cargo.a_bol_esComercial Or Not l_seg_cargo.a_bol_esAdministrativo Then
			If Aplicacion.f_str_parametroGeneral(enu_config.CotClientesAsociados.ToString, "documentos", p_eid_config) = "1" Then
				' With CotClientesAsociados set to "1", the user must have a contact row for the
				' tercero. Active is not tested, so inactive rows still count.
				Dim l_dtt_contactos As DataTable = capadatos.samm_datos.ter_contacto.f_dttter_contactos("id_usuario=" & p_int_idUsuario & " and id_tercero=" & p_int_idTercero, "", "id", p_eid_config)
				l_bln_asignado = l_dtt_contactos.Rows.Count > 0
			End If
		End If
		Return l_bln_asignado
	End Function

	Public Shared Function f_bol_tieneUsuarioAsignado(ByVal p_int_idOT As Integer, ByVal p_eid_config As String) As Boolean
		' The id is a document id: the subquery finds the client tercero of that active document,
		' then any active contact bound to a real user (id_usuario not 0).
		Dim l_dtt_contactos As DataTable = capadatos.samm_datos.ter_contacto.f_dttter_contactos("active = 1 and id_tercero = (select id_tercero_Cliente from view_doc_documento where active = 1 and id = " & p_int_idOT & ") and id_usuario <> 0", "", "id_usuario", p_eid_config)
		Return l_dtt_contactos.Rows.Count > 0

	End Function

	'#OK
	'''<summary>Creacion de un documento a partir de un tercero con un subTipoDocumento</summary>
	Public Shared Function f_str_crearDocumento(ByVal p_obj_tercero As ter_tercero, ByVal p_str_idsubtipoDocumento As String, ByVal p_int_idUsuario As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String) As Integer
		' Creates a quote document for the tercero and returns its new id, or 0 when the insert
		' reports an error.
		Dim l_obj_documento As capadatos.samm_datos.doc_documento_cotizacion
		Dim l_str_result As String = ""
		l_obj_documento = New capadatos.samm_datos.doc_documento_cotizacion(p_int_idUsuario)
		With l_obj_documento
			.a_int_id_prioridadDocumento = f_int_prioridadAlta(p_str_eid)
			' The deadline is derived from the high priority found above and the current time.
			.a_dat_fechaLimite_fh = Documento.f_dat_fechaLimite(.a_int_id_prioridadDocumento, Now(), New samm_datos.equ_equipo(0, p_int_idUsuario))
			.a_dat_fechaSugerida_fh = Now
			.a_str_documento_cotizacion = "Prospecto"
			.a_int_id_moneda = 1
			.a_dat_fecha_fh = Now
			.a_int_id_usuario_asesor = p_int_idUsuario
			.a_str_contacto = p_obj_tercero.a_str_contacto
			' CInt throws on non-numeric text. With -1, the subtype and prefix keep their
			' defaults.
			If CInt(p_str_idsubtipoDocumento) <> -1 Then
				.a_int_id_subtipoDocumento = CInt(p_str_idsubtipoDocumento)
				.a_str_prefijo = (New capadatos.samm_datos.doc_subtipoDocumento(.a_int_id_subtipoDocumento, -1)).a_str_prefijo
			End If
			.a_int_id_tercero_cliente = p_obj_tercero.a_int_id
			' The first branch returned is used; a tercero with no branches leaves the branch
			' unset.
			Dim l_dtt_sucursales As DataTable = capadatos.samm_datos.ter_sucursal.f_dttter_sucursales("id_tercero=" & p_obj_tercero.a_int_id, "", "", p_str_eid)
			If l_dtt_sucursales.Rows.Count > 0 Then
				l_obj_documento.a_int_id_sucursal = CInt(l_dtt_sucursales.Rows(0)("id"))
			End If
			' Must run after the subtype is set, because the initial state is computed from it.
			.a_int_id_estadoTipoDocumento = Documento.f_int_estadoInicial(.a_int_id_subtipoDocumento, p_str_eid)
			l_str_result = l_obj_documento.f_strInsertar(p_str_uid, p_str_eid, Nothing)
			If l_str_result = "" Then
				Return l_obj_documento.a_int_id
			End If
		End With
		Return 0
	End Function
	Public Shared Function f_int_prioridadAlta(ByVal p_str_eid As String) As Integer
		Dim l_dtt_prioridades As DataTable
		' Looks up the priority coded ALTA for document type 4.
		l_dtt_prioridades = capadatos.samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("prioridadDocumento_codigo='ALTA' and id_tipoDocumento=" & 4, "", "id", p_str_eid)
		If (l_dtt_prioridades.Rows.Count > 0) Then
			Return CInt(l_dtt_prioridades.Rows(0)("id"))
		Else
			' 0 means no such priority exists for this company.
			Return 0
		End If
	End Function

	Public Shared Function f_str_validarContacto(ByVal p_int_terceroServicio As Integer,
												 ByVal p_str_eid As String,
												 ByVal p_str_uid As String,
												 ByVal p_int_idUsuario As Integer) As String
		' Returns the login of a created technician user, or "" when nothing was created.
		Dim l_str_mensaje As String = ""
		Dim l_int_cargoTecnico As Integer
		Dim l_dtt_contactos As DataTable
		Dim l_str_crearContactoUsuarioCon As String

		l_int_cargoTecnico = Perfil.f_int_cargoTecnicoExterno(p_str_eid)
		' Looks for any contact of this tercero whose user has the external-technician cargo.
		l_dtt_contactos = capadatos.samm_datos.ter_contacto.f_dttter_contactos("seg_usuario_id_cargo=" & l_int_cargoTecnico & " and id_tercero=" & p_int_terceroServicio, "", "id,seg_usuario_id_cargo as id_cargo", p_str_eid)
		l_str_crearContactoUsuarioCon = Aplicacion.f_str_parametroGeneral(enu_config.crearusuariocon.ToString, "con", p_str_eid)
		' AndAlso keeps CBool from seeing an empty parameter. Values such as "1" or "True" convert
		' to True, while text that is not boolean or numeric makes CBool throw.
		If (l_dtt_contactos.Rows.Count = 0) AndAlso
			 l_str_crearContactoUsuarioCon <> "" AndAlso
			 CBool(l_str_crearContactoUsuarioCon) Then
			'Crear el contacto
			l_str_mensaje = f_str_crearContactoyUsuario(p_int_terceroServicio, p_str_eid, p_str_uid, p_int_idUsuario)
		End If
		Return l_str_mensaje
	End Function


	''' <summary>
	''' Public entry point that creates the user and contact without the existence and parameter
	''' checks of f_str_validarContacto.
	''' </summary>
	Public Shared Function f_str_crearContactoyUsuarios(ByVal p_int_terceroServicio As Integer,
														ByVal p_str_eid As String,
														ByVal p_str_uid As String,
														ByVal p_int_idUsuario As Integer) As String
		Return f_str_crearContactoyUsuario(p_int_terceroServicio, p_str_eid, p_str_uid, p_int_idUsuario)
	End Function
	''' <summary>
	''' The user is inserted before the contact because the contact stores the new user's id. The
	''' login is the tercero's NIT, and the account is created with access disabled.
	''' </summary>
	Private Shared Function f_str_crearContactoyUsuario(ByVal p_int_terceroServicio As Integer,
														ByVal p_str_eid As String,
														ByVal p_str_uid As String,
														ByVal p_int_idUsuario As Integer) As String
		Dim l_obj_contacto As New ter_contacto(p_int_idUsuario)
		Dim l_str_usuario As String
		Dim l_obj_terceroServicio As ter_tercero
		Dim l_obj_usuario As New seg_usuario(p_int_idUsuario)

		l_obj_terceroServicio = New ter_tercero(p_int_terceroServicio, p_int_idUsuario)
		l_str_usuario = ""

		l_obj_usuario.a_int_id_perfil = Perfil.f_int_perfilTecnicoExterno(p_str_eid)
		l_obj_usuario.a_int_id_cargo = Perfil.f_int_cargoTecnicoExterno(p_str_eid)
		l_obj_usuario.a_int_id_zona = l_obj_terceroServicio.a_int_id_zona
		l_obj_usuario.a_str_nombre = l_obj_terceroServicio.a_str_tercero
		l_obj_usuario.a_str_usuario = l_obj_terceroServicio.a_str_tercero_nit
		l_obj_usuario.a_str_telefono = l_obj_terceroServicio.a_str_telefono
		l_obj_usuario.a_str_email = l_obj_terceroServicio.a_str_email
		l_obj_usuario.a_str_direccion = l_obj_terceroServicio.a_str_direccion
		l_obj_usuario.a_bol_accesoActivo = False
		' On a failed user insert, nothing else is created and "", the same value as "not
		' created", is returned.
		If l_obj_usuario.f_strInsertar(p_str_uid, p_str_eid, Nothing) <> "" Then Return ""


		l_str_usuario = l_obj_usuario.a_str_usuario

		l_obj_contacto.a_int_id_tercero = p_int_terceroServicio
		' a_int_id is read only after the user insert above.
		l_obj_contacto.a_int_id_usuario = l_obj_usuario.a_int_id
		l_obj_contacto.a_str_contacto = l_obj_terceroServicio.a_str_tercero
		l_obj_contacto.a_str_Direccion = l_obj_terceroServicio.a_str_direccion
		l_obj_contacto.a_str_Email = l_obj_terceroServicio.a_str_email
		l_obj_contacto.a_str_telefono = l_obj_terceroServicio.a_str_telefono
		l_obj_contacto.f_strInsertar(p_str_uid, p_str_eid, Nothing)

		Return l_str_usuario
	End Function

	Public Shared Function f_str_actualizardatosContacto(ByVal p_str_idContactos As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As String
		Dim l_str_error As String = ""
		Dim l_str_id As String

		' CInt throws on an empty item, so the list must have no blank entries. Error texts
		' from each update are concatenated.
		For Each l_str_id In p_str_idContactos.Split(","c)
			' p_str_campos is applied unchanged to every listed contact.
			l_str_error = l_str_error & capadatos.samm_datos.tablas.f_str_actualizar("ter_contacto", p_str_campos, CInt(l_str_id))
		Next l_str_id
		Return l_str_error
	End Function

	''' <summary>
	''' Replaces the tercero's price lists: all active links are deactivated, then one link is
	''' inserted per numeric id. A Nothing list removes every link, and blank or non-numeric items
	''' are skipped. Insert messages are concatenated into the result.
	''' </summary>
	Function f_str_asignarListasTercero(ByVal p_int_tercero As Integer,
										ByVal p_str_listas As String,
										ByVal p_int_usuario As Integer,
										ByVal p_str_eid As String,
										ByVal p_str_uid As String)
		Dim l_str_result As String = ""
		' The ids of the currently active links are collected into one comma-separated string.
		Dim l_str_idRegEliminados As String = Miscelanea.f_str_campoToComas(capadatos.samm_datos.ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in(" & p_int_tercero & ") ", "", "id", p_str_eid), "id", ",")
		If l_str_idRegEliminados <> "" Then
			Dim l_str_idEliminados As String() = l_str_idRegEliminados.Split(","c)
			For Each l_id As String In l_str_idEliminados
				If l_id <> "" Then
					capadatos.samm_datos.ter_tercero_listaprecio.f_strActivarXID(l_id, "0", p_int_usuario, Nothing)
				End If
			Next
		End If

		If p_str_listas IsNot Nothing Then
			Dim l_str_idListas As String() = p_str_listas.Split(","c)
			For Each l_str_idLista As String In l_str_idListas
				If Miscelanea.EsNumero(l_str_idLista) Then
					Dim l_obj_listaPrecioTercero As New capadatos.samm_datos.ter_tercero_listaprecio(p_int_usuario)
					l_obj_listaPrecioTercero.a_int_id_listaprecio = CInt(l_str_idLista)
					l_obj_listaPrecioTercero.a_int_id_tercero = p_int_tercero
					l_str_result = l_str_result & l_obj_listaPrecioTercero.f_strInsertar(p_str_uid, p_str_eid, Nothing)
				End If
			Next
		End If
		Return l_str_result
	End Function


	''' <summary>
	''' Creates a contact that has no user, from the tercero's own data. On success it returns "ok|"
	''' plus the new contact id, for example ok|57; otherwise it returns the insert's error text.
	''' </summary>
	Function f_str_asignarcontactoAtercero(ByVal p_obj_tercero As capadatos.samm_datos.ter_tercero,
										   ByVal p_int_usuario As Integer,
										   ByVal p_str_eid As String,
										   ByVal p_str_uid As String)

		Dim l_str_error As String = ""
		' The contact is built with id 0 before being filled and inserted.
		Dim l_ter_contacto As New capadatos.samm_datos.ter_contacto(0, p_int_usuario)

		l_ter_contacto.a_str_contacto = p_obj_tercero.a_str_contacto
		l_ter_contacto.a_int_id_tercero = p_obj_tercero.a_int_id
		l_ter_contacto.a_int_id_cargoContacto = 0
		l_ter_contacto.a_int_id_usuario = 0
		l_ter_contacto.a_str_telefono = p_obj_tercero.a_str_telefono
		l_ter_contacto.a_str_Fax = p_obj_tercero.a_str_fax
		l_ter_contacto.a_str_Email = p_obj_tercero.a_str_email
		l_ter_contacto.a_str_Direccion = p_obj_tercero.a_str_direccion
		l_ter_contacto.a_bol_accesoActivo = False
		l_str_error = l_ter_contacto.f_strInsertar(p_str_uid, p_str_eid, Nothing)
		' The "ok|" prefix lets callers separate success from error text in a single string.
		If (l_str_error = "") Then l_str_error = "ok|" & l_ter_contacto.a_int_id
		Return l_str_error
	End Function

End Class
