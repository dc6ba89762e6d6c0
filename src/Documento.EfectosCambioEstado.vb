#Region "Imports"

Imports capaDatos.samm_datos
Imports System.Data.Common
#End Region

Partial Public Class Documento

#Region "Atributos"


#End Region 'Fin Region Atributos

#Region "Funciones"

	Private Shared Function f_str_moverSerialesEntrada(ByVal p_obj_documento As doc_documento, ByVal p_int_idUsuario As Integer, ByVal p_eid As String)

		Dim l_dtt_seriales As DataTable = equ_equipo_itemDocumento.f_dttequ_equipo_itemDocumentos("doc_itemdocumento_id_documento=" & p_obj_documento.a_int_id & " and id_equipo>0 and active=1", "id_equipo", "id_equipo", p_eid)
		Dim li_int_idEquipo As Integer = 0

		' Only each row and the one before it are compared, so a repeated id_equipo is caught only
		' when the rows come back grouped by id_equipo. Starting at 0 cannot match a real row,
		' because the filter requires id_equipo>0.
		For Each R_equipo As DataRow In l_dtt_seriales.Rows
			If (li_int_idEquipo = R_equipo("id_equipo")) Then
				Return "Documento.f_str_moverSerialesEntrada: equipo repetido"
			End If
			li_int_idEquipo = R_equipo("id_equipo")
		Next

		' The duplicate check runs before this point, so a repeated equipment stops the process
		' before any equipment is moved.
		Dim ls_msg As String = ""

		Dim l_obj_entrada As New doc_documento_entrada(p_obj_documento.a_int_id, p_eid)
		Dim l_obj_equipo As equ_equipo

		For Each R_equipo As DataRow In l_dtt_seriales.Rows
			l_obj_equipo = New equ_equipo(R_equipo("id_equipo"), p_int_idUsuario)
			l_obj_equipo.a_int_id_sucursal = p_obj_documento.a_int_id_tercero_cliente
			' The messages of every movement are joined together. An empty result means no
			' movement reported an error.
			ls_msg &= Equipo.f_str_registrarMovimientoHaciaSucursal(l_obj_equipo, p_obj_documento.a_int_id_tercero_cliente, l_obj_entrada.a_int_id_sucursal, p_obj_documento.a_int_id, Now, "", p_int_idUsuario, 0D, 0, 0)
		Next

		Return ls_msg
	End Function

#Region "Funciones punto de integracion"

	''' <summary>
	''' Funcion que realiza el llamado al API de sammApi, identificando si le toca avanzar el estado del documento proveniente de otra app
	''' </summary>
	''' <param name="p_obj_documento"></param>
	''' <param name="p_int_idEstado"></param>
	''' <param name="p_str_notas"></param>
	''' <param name="p_bol_comentario"></param>
	''' <param name="p_str_token"></param>
	''' <param name="p_int_idUsuario"></param>
	''' <param name="p_eid"></param>
	''' <param name="p_uid"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	''' <history>18/03/2022</history>
	Public Function f_str_consumirPuntoIntegracionXEstadoDocumento(ByVal p_obj_documento As doc_documento, ByVal p_int_idEstado As Integer, ByVal p_str_notas As String, ByVal p_bol_comentario As Boolean, ByVal p_str_token As String, ByVal p_int_idUsuario As Integer, ByVal p_eid As String, ByVal p_uid As String) As String

		' The history row is inserted first because its id is needed below. The integration point
		' is called only when neither that insert nor the comment insert returned a message.
		Dim ls_msg As String = f_str_agregarHistorico(p_obj_documento, p_int_idEstado, p_eid, p_uid, p_int_idUsuario, p_str_notas, p_bol_comentario)

		If String.IsNullOrEmpty(ls_msg) Then
			Dim l_obj_estado As New doc_estadoTipoDocumento(p_int_idEstado, p_int_idUsuario)
			ls_msg = Me.f_str_consumirPuntoIntegracionXEstadoDocumento(p_obj_documento, l_obj_estado, p_str_token, p_int_idUsuario, p_eid)
		End If

		Return ls_msg

	End Function

	''' <summary>
	''' Funcion que realiza el llamado al API de sammApi, identificando si le toca avanzar el estado del documento proveniente de otra app
	''' </summary>
	''' <param name="p_obj_documento"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function f_str_consumirPuntoIntegracionXEstadoDocumento(ByVal p_obj_documento As doc_documento, ByVal p_obj_estadoDocumento As doc_estadoTipoDocumento,
																   ByVal p_str_token As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String

		Dim ls_msg As String = String.Empty

		Dim li_int_idEstado As Integer = p_obj_estadoDocumento.a_int_id

		' Only integration points with idRolEstado = 0 that are active for the target state are
		' used.
		Dim l_dtt_puntosIntegracion As DataTable = syn_puntoIntegracion_estadoTipoDocumento.f_dttsyn_puntoIntegracion_estadoTipoDocumentos("id_estadoTipoDocumento = " & li_int_idEstado &
																																		  " and idRolEstado = " & 0 &
																																		  " and active = 1", "", "", p_str_eid)

		'Validamos que efectivamente haya punto de integracion y que tenga relaciones en el estado del documento seleccionado y que le haya llegado lo necesario
		If l_dtt_puntosIntegracion.Rows.Count > 0 AndAlso (Not p_str_token = "" And a_int_idHistorico > 0) Then

			Dim l_obj_WSMail As New samm_notificacion.WebServices("", "")

			Dim ls_msgconsum As String = l_obj_WSMail.f_str_consumirSAMMAPI(p_obj_documento, p_str_token, p_obj_estadoDocumento, l_dtt_puntosIntegracion)

			' Reloads the history row just inserted and appends the service response to its notes.
			' Only the message from this update is returned, never the response itself.
			Dim l_obj_histEstadoDoc_temp As New doc_documento_estadoTipoDocumento(a_int_idHistorico, p_int_idUsuario)

			l_obj_histEstadoDoc_temp.a_str_notas = l_obj_histEstadoDoc_temp.a_str_notas & Environment.NewLine & "SAMMAPI: " & Environment.NewLine & ls_msgconsum

			ls_msg = l_obj_histEstadoDoc_temp.f_strActualizar(Nothing)

		End If

		Return ls_msg

	End Function
#End Region

	Public Function f_str_cambiarEstadoEquipo(ByVal p_int_idEquipo As Integer, ByVal p_int_idALQ As Integer,
											  ByVal p_int_idDocumento As Integer, ByVal p_int_idUsuario As String)

		'Estado items de ALQ
		Dim l_dtt_informacionItemALQ As DataTable = alq_detallealquiler_itemdocumento.f_dttalq_detallealquiler_itemdocumentos("active = 1 and doc_itemDocumento_id_documento =" & p_int_idDocumento, "", "id,equ_detalleAlquiler_estadoalquiler", "")

		Dim l_obj_ItemALQ As alq_detallealquiler_itemdocumento = Nothing
		Dim l_obj_detalleALQ As equ_detalleAlquiler = Nothing
		Dim l_obj_equipo As equ_equipo = Nothing
		Dim ls_msg As String = ""

		For Each l_dr_itemALQ As DataRow In l_dtt_informacionItemALQ.Rows

			l_obj_ItemALQ = New alq_detallealquiler_itemdocumento(l_dr_itemALQ("id"), p_int_idUsuario)
			l_obj_detalleALQ = New equ_detalleAlquiler(l_obj_ItemALQ.a_int_id_detallealquiler, p_int_idUsuario)
			l_obj_equipo = New equ_equipo(l_obj_detalleALQ.a_int_id_equipo, p_int_idUsuario)


			' If the items have rental details in state 2 (dispatched), the reservation is
			' reverted to state 1 and the dispatch date is reset to 1/1/1900.
			Select Case CInt(l_dr_itemALQ("equ_detalleAlquiler_estadoalquiler"))
				Case doc_Alquiler.enu_estadoEquipo.alquilado
					'Revierto la reserva de los equipos tomados
					l_obj_ItemALQ.a_bol_active = False
					ls_msg &= l_obj_ItemALQ.f_strActualizar(Nothing)

					l_obj_detalleALQ.a_int_estadoalquiler = doc_Alquiler.enu_estadoEquipo.reservado
					l_obj_detalleALQ.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.RES.ToString
					l_obj_detalleALQ.a_dat_fechaDespacho_ff = #1/1/1900#
					ls_msg &= l_obj_detalleALQ.f_strActualizar(Nothing)

				' A row in state 3 has its return reverted to state 2 / ALQ and its return date reset.
				Case doc_Alquiler.enu_estadoEquipo.devuelto
					'Revierto la devolucion de los equipos retomados
					l_obj_ItemALQ.a_bol_active = False
					ls_msg &= l_obj_ItemALQ.f_strActualizar(Nothing)
					l_obj_detalleALQ.a_int_estadoalquiler = doc_Alquiler.enu_estadoEquipo.alquilado
					l_obj_detalleALQ.a_str_detalleAlquiler_codigo = enu_estadosAlquiler.ALQ.ToString
					l_obj_detalleALQ.a_dat_fechaDevolucion_ff = #1/1/1900#
					ls_msg &= l_obj_detalleALQ.f_strActualizar(Nothing)

			End Select

		Next

		' Returns the messages of the updates above joined together; empty when none failed.
		Return ls_msg
	End Function

	''' <summary>
	''' Este proceso se encarga de realizar el cierre del documento padre al evaluar los hijos
	''' </summary>
	''' <param name="p_int_idDocumentoPadre">Id del documento a validar</param>
	''' <param name="p_eid">Entidad que se esta utilizando para realizar el cierre</param>
	''' <param name="p_uid">Usuario que se esta utilizando para realizar el cierre</param>
	''' <param name="p_int_idUsuario">Id del usuario que se esta usando para ejecutar el proceso</param>
	''' <param name="p_str_eidEstados">Id entidad de estados</param>
	''' <param name="p_bol_validarActual">Validar documento actual</param>
	''' <remarks>Esta funcion se creo para actualizar el estado de documentos que se encuentran en estado aprobados, actualmente solo se manda a  
	'''  cerrar cuando el ultimo hijo este cerrado o cancelado</remarks>
	''' <history>22/03/2022</history>
	Private Sub s_cerrarSolicitudPadre(ByVal p_int_idDocumentoPadre As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String, ByVal p_bol_validarActual As Boolean)
		' If the document is not an inventory request, or it is already in CER, the check moves up
		' to its own parent with p_bol_validarActual False. It keeps climbing until it reaches a
		' document with no parent.
		Dim l_doc_documento As New doc_documento(p_int_idDocumentoPadre, p_int_idUsuario)

		'Se valida que el padre sea de inventario
		If l_doc_documento.a_int_id_tipodocumento = enu_tipoDocumento.solicitudInventario And Not New doc_estadoTipoDocumento(l_doc_documento.a_int_id_estadoTipoDocumento, -1).a_str_estadoTipoDocumento_codigo = "CER" Then
			'Se traen los documentos del padre
			Dim l_dtt_docHijos As DataTable = doc_documento.f_dttdoc_documentos("id_documento=" & l_doc_documento.a_int_id, "", "id,doc_subtipoDocumento_id_tipoDocumento as id_tipoDocumento,doc_estadotipodocumento_estadotipoDocumento_codigo as estado_codigo", p_eid)

			'Se verifica si trajo a hijos
			If l_dtt_docHijos.Rows.Count > 0 Then
				Dim li_int_hijosCerrados As Integer = 0
				'Se recorren los hijos para saber cuantos se encuentran cerrados
				For Each dr_docHijo As DataRow In l_dtt_docHijos.Rows
					' CER and CAN count as closed for any child. A quote child also counts when it
					' is in APR or PER.
					If dr_docHijo("estado_codigo") = "CER" Or (dr_docHijo("estado_codigo") = "CAN") Then
						li_int_hijosCerrados += 1
					ElseIf dr_docHijo("id_tipoDocumento") = enu_tipoDocumento.cotizacion And (dr_docHijo("estado_codigo") = "APR" Or dr_docHijo("estado_codigo") = "PER" Or dr_docHijo("estado_codigo") = "CAN") Then
						li_int_hijosCerrados += 1
					End If
				Next
				'Validar  actual
				If p_bol_validarActual Then
					'Si existen hijos cerrados
					If li_int_hijosCerrados = l_dtt_docHijos.Rows.Count - 1 Then
						'llamado a la funcion para cambiar estados del padre
						Me.f_str_cambiarEstadoDocumento(l_doc_documento, Documento.f_int_estadoDocumento("CER", enu_tipoDocumento.solicitud, p_str_eidEstados), p_eid, p_uid, p_int_idUsuario, "", p_str_eidEstados, "", DateTime.MinValue, True, Nothing, Nothing, Nothing)
					End If
				Else
					'Si existen hijos cerrados
					If li_int_hijosCerrados = l_dtt_docHijos.Rows.Count Then
						'llamado a la funcion para cambiar estados del padre
						Me.f_str_cambiarEstadoDocumento(l_doc_documento, Documento.f_int_estadoDocumento("CER", enu_tipoDocumento.solicitud, p_str_eidEstados), p_eid, p_uid, p_int_idUsuario, "", p_str_eidEstados, "", DateTime.MinValue, True, Nothing, Nothing, Nothing)
					End If

				End If
			End If
		ElseIf l_doc_documento.a_int_id_documento > 0 Then
			Me.s_cerrarSolicitudPadre(l_doc_documento.a_int_id_documento, p_eid, p_uid, p_int_idUsuario, p_str_eidEstados, False)
		End If


	End Sub

	''' <summary>
	''' Inserts a state history row and, optionally, a comment. With p_bol_comentario set and notes
	''' present, the comment insert result is appended to the history insert result in the return value.
	''' </summary>
	Public Function f_str_agregarHistorico(ByVal p_obj_documento As doc_documento, ByVal p_int_idEstado As Integer, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_notas As String, ByVal p_bol_comentario As Boolean) As String
		Dim ls_msg As String = ""
		Dim ls_notas As String = String.Empty
		Dim l_obj_estadoDocumento As New doc_documento_estadoTipoDocumento(p_int_idUsuario)

		ls_notas = p_str_notas

		l_obj_estadoDocumento.a_int_id_documento = p_obj_documento.a_int_id
		l_obj_estadoDocumento.a_int_id_estadoTipoDocumento = p_int_idEstado

		' The document's motive is copied only when the target state is the document's current
		' state.
		If p_int_idEstado = p_obj_documento.a_int_id_estadoTipoDocumento Then
			l_obj_estadoDocumento.a_int_id_motivoestado = p_obj_documento.a_int_id_motivoestado
		End If
		l_obj_estadoDocumento.a_str_notas = ls_notas

		'INSERTANDO EL HISTORICO
		ls_msg = l_obj_estadoDocumento.f_strInsertar(p_uid, p_eid, Nothing)

		a_int_idHistorico = l_obj_estadoDocumento.a_int_id
		Dim l_obj_documentoComentario As doc_documentoComentario

		'LOGICA PARA EL AGREGADO DEL COMENTARIO
		If p_bol_comentario Then
			If p_str_notas <> "" Then

				l_obj_documentoComentario = New doc_documentoComentario(p_int_idUsuario)
				l_obj_documentoComentario.a_bol_cerrada = True
				l_obj_documentoComentario.a_bol_recordar = False
				l_obj_documentoComentario.a_int_id_usuario = 0
				l_obj_documentoComentario.a_int_relevante = 1
				l_obj_documentoComentario.a_int_id_usuarioOriginal = p_int_idUsuario
				l_obj_documentoComentario.a_int_id_documento = p_obj_documento.a_int_id
				l_obj_documentoComentario.a_dat_fechaOriginal = Date.Now
				l_obj_documentoComentario.a_dat_fechaOrden = Date.Now
				' The comment title is the state name, followed by the document's motive in
				' parentheses when the document has a motive greater than 0.
				l_obj_documentoComentario.a_str_documentoComentario = New doc_estadoTipoDocumento(p_int_idEstado, -1).a_str_estadoTipoDocumento & IIf(p_obj_documento.a_int_id_motivoestado > 0, "(" & New doc_motivoestado(p_obj_documento.a_int_id_motivoestado, -1).a_str_motivoestado & ")", "")
				l_obj_documentoComentario.a_str_comentario = p_str_notas
				ls_msg &= l_obj_documentoComentario.f_strInsertar(p_uid, p_eid, Nothing)
				l_obj_documentoComentario = Nothing

			End If
		End If
		'FIN DE LOGICA PARA EL AGREGADO DEL COMENTARIO
		Return ls_msg
	End Function


	''' <summary>
	''' Assigns the warehouse to every item whose catalog type affects inventory. ls_msg is
	''' overwritten on each item, so only the last update result is returned. It is empty when no
	''' items match.
	''' </summary>
	Private Function f_str_actualizarBodegaItems(ByVal p_int_idDocumento As Integer, ByVal p_int_idBodega As Integer, ByVal p_eid As String, ByVal p_int_idUsuario As Integer) As String

		Dim ls_msg As String = ""
		Dim l_dtt_infoItems As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idDocumento & " and cat_catalogo_id_subtipoCatalogo in (select cat_subtipoCatalogo.id from cat_subtipoCatalogo inner join cat_tipoCatalogo on cat_tipocatalogo.id=cat_subtipoCatalogo.id_tipocatalogo where cat_subtipoCatalogo.active=1 and cat_tipoCatalogo.afectaInventario=1)", "", "id", p_eid)

		Dim l_obj_documentoItem As doc_itemDocumento
		For Each l_dr_infoItems As DataRow In l_dtt_infoItems.Rows

			l_obj_documentoItem = New doc_itemDocumento(l_dr_infoItems("id"), p_int_idUsuario)
			l_obj_documentoItem.a_int_id_bodega = p_int_idBodega
			ls_msg = l_obj_documentoItem.f_strActualizar(Nothing)

		Next

		Return ls_msg

	End Function

	''' <summary>
	''' Returns True unless the check fails. Document type 8 is skipped, and so is any case where
	''' the manejaAlmacen parameter is not "1". The parameter is read for p_eid when gen_config is
	''' multi-company, and for "01" otherwise.
	''' </summary>
	Private Shared Function f_bol_validarBodegas(ByVal p_obj_documento As doc_documento, ByVal p_eid As String, ByVal p_int_usuario As Integer, ByRef p_str_error As String) As Boolean
		Dim l_bol_resp As Boolean = True
		Dim l_bol_aliansAlq As Boolean = False

		Dim l_dtv_catalogoBodegas As DataView
		Dim l_dtt_catalogoBodegas As DataTable
		Dim l_str_validacionBodega As String = ""
		' For a document that is a child of an ALQ, only warehouses of the company's own branches
		' or branches marked for rental are accepted.
		If doc_Alquiler.f_bol_docHijoALQ(p_obj_documento) Then
			l_str_validacionBodega = "  and gen_bodega_id_sucursal in (select ter_sucursal.id from ter_sucursal inner join ter_tercero on ter_sucursal.id_tercero=ter_tercero.id where ter_sucursal.active=1 and (ter_tercero.esempresapropia=1 or ter_sucursal.paraalquiler=1  ))"
			l_bol_aliansAlq = True
		End If
		If Not p_obj_documento.a_int_id_tipodocumento = enu_tipoDocumento.traslado Then
			Dim ls_param As String = Aplicacion.f_str_parametroGeneral(enu_config.manejaAlmacen.ToString, "catalogo", IIf(Aplicacion.f_bol_tablaMultiempresa("gen_config"), p_eid, "01"))
			If ls_param = "1" Then
				' Fails as soon as any inventory item still has id_bodega=0.
				l_bol_resp = doc_itemDocumento.f_dttdoc_itemDocumentos("id_bodega=0 and cat_catalogo_id_subtipoCatalogo in ( select cat_subtipoCatalogo.id " &
																					" from cat_subtipoCatalogo, cat_tipoCatalogo " &
																					" where cat_tipocatalogo.id=cat_subtipoCatalogo.id_tipocatalogo " &
																					" and cat_subtipoCatalogo.active=1 and cat_tipoCatalogo.afectaInventario=1) and id_documento=" & p_obj_documento.a_int_id, "", "id", p_eid).Rows.Count = 0
				If l_bol_resp Then 'Si tiene bodegas asignadas en los items que afectan inventario
					'Se valida que bodegas usadas en los items se encuentran parametrizadas con el usuario
					Dim l_dtt_itemBodega As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documento.a_int_id, "id_bodega", "distinct id_bodega", p_eid)
					If l_dtt_itemBodega.Rows.Count > 0 Then
						Dim l_dtt_bodegaUsuario As DataTable = gen_bodega_usuario.f_dttgen_bodega_usuarios("active=1 and id_usuario=" & p_int_usuario & " and id_bodega in (" & Miscelanea.f_str_campoToComas(l_dtt_itemBodega, "id_bodega", ",") & ")" & l_str_validacionBodega, "", "id,gen_bodega_bodega", p_eid)
						Dim l_str_arregloBodegas As String = ""
						If l_dtt_bodegaUsuario.Rows.Count > 0 Then
							Dim l_dtt_bodegas As DataTable = gen_bodega_usuario.f_dttgen_bodega_usuarios("active=1 and id_usuario=" & p_int_usuario & l_str_validacionBodega, "id_bodega", " distinct id_bodega ", p_eid)
							For Each l_dr_bodega As DataRow In l_dtt_bodegas.Rows
								l_str_arregloBodegas &= "," & l_dr_bodega("id_bodega")
							Next
						End If
							If l_str_arregloBodegas <> "" Then
								' Drops the leading comma, for example ",3,5" becomes "3,5".
								l_str_arregloBodegas = l_str_arregloBodegas.Remove(0, 1)
								If New doc_tipoDocumento(p_obj_documento.a_int_id_tipodocumento, -1).a_bol_esSalida Then
									l_dtv_catalogoBodegas = New DataView(cat_catalogo_bodega.f_dttcat_catalogo_bodegas("active=1 and  id_bodega>0 and id_catalogo in(select distinct id_catalogo from view_doc_itemdocumento where id_documento=" & p_obj_documento.a_int_id & " )", "id_bodega", " distinct id_bodega", p_eid))
									l_dtt_catalogoBodegas = doc_itemDocumento.f_dttdoc_itemDocumentos("active=1 and cat_catalogo_id_subtipocatalogo in(select id from cat_subtipocatalogo where active=1 and  id_tipocatalogo in (select id from cat_tipocatalogo where afectainventario=1 )) and  id_documento=" & p_obj_documento.a_int_id, "", "", "")
									With l_dtv_catalogoBodegas 'Se valida que todos los items tengan asignada la o las bodegas parametrizadas con el usuario.
										.RowStateFilter = DataViewRowState.CurrentRows
										.RowFilter = " id_bodega in(" & l_str_arregloBodegas & ")"
										'asignan y exista almenos una bodega de las que esta parametrizado el usuario
										If .ToTable.Rows.Count > 0 And l_dtt_catalogoBodegas.Rows.Count > 0 Or l_dtt_catalogoBodegas.Rows.Count = 0 Then
											l_bol_resp = True
										Else
											l_bol_resp = False
											p_str_error = "noMoviBodega"
										End If
									End With
								Else
									l_dtv_catalogoBodegas = New DataView(doc_itemDocumento.f_dttdoc_itemDocumentos(" id_catalogo>0 and cat_catalogo_id_subtipoCatalogo in (select cat_subtipoCatalogo.id" &
																															" from cat_subtipoCatalogo inner join cat_tipoCatalogo on cat_tipocatalogo.id=cat_subtipoCatalogo.id_tipocatalogo" &
																															" where cat_subtipoCatalogo.active=1 and cat_tipoCatalogo.afectaInventario=1) and id_documento=" & p_obj_documento.a_int_id, "id_bodega", " distinct id_bodega", p_eid))
									With l_dtv_catalogoBodegas 'Se valida que todos los items tengan asignada la o las bodegas parametrizadas con el usuario.
										.RowStateFilter = DataViewRowState.CurrentRows
										.RowFilter = " id_bodega in(" & l_str_arregloBodegas & ")"
										'asignan y exista almenos una bodega de las que esta parametrizado el usuario
										If .ToTable.Rows.Count = .Table.Rows.Count Then
											l_bol_resp = True
										Else
											l_bol_resp = False
										End If
									End With
								End If
							Else 'Si bodegas asignadas no esta parametrizada

								Dim l_dtt_itemDoc As DataTable

								l_dtt_itemDoc = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_obj_documento.a_int_id, "id_bodega", "distinct id_bodega", p_eid)

								' Passes only when every distinct warehouse is greater than 0 and
								' the document is not an ALQ child.
								If l_dtt_itemDoc.Rows.Count = l_dtt_itemDoc.Select("id_bodega>0").Length And Not l_bol_aliansAlq Then
									l_bol_resp = True
								Else
									l_bol_resp = False
									If l_bol_aliansAlq Then
										p_str_error = "noConfigBodALQ"
									End If
								End If
								l_dtt_itemDoc = Nothing

							End If
					End If
				End If
			End If
		End If
		Return l_bol_resp
	End Function

	''' <summary>
	''' Actualiza las existencias de los items del documento
	''' </summary>
	''' <param name="p_dtt_itemsAfectados">Opcional. Almacena los elementos que se han actualizado satisfactoriamente.</param>
	''' <returns>Cadena vacía si no surgió ninguna Excepcion. Mensaje de error en caso contrario.</returns>
	''' <remarks>
	''' Fecha de modificación:  24/09/2020
	''' </remarks>
	Public Shared Function f_str_actualizar_Existencias(ByVal p_int_idDocumento As Integer, ByVal p_bol_salida As Boolean, ByVal p_eid As String, ByVal p_uid As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eidEstados As String, ByRef p_dtt_itemsAfectados As DataTable) As String
		' Runs on a new Documento, so a_int_idHistorico starts at 0 and is not shared with the
		' caller's instance.
		Return (New Documento).f_str_actualizarExistencias(p_int_idDocumento, p_bol_salida, p_eid, p_uid,
				p_int_idUsuario, p_str_eidEstados, p_dtt_itemsAfectados)
	End Function

#End Region 'Fin Region Funciones

End Class
