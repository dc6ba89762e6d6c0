' Moves a company's data from an old eid to a new one across every table the data layer lists,
' then repoints the company's budget rows from the old company id to the new one. All tables are
' handled in one loop, with special cases for gen_config and seg_usuario. The first non-empty
' result string stops the work and is returned; an empty string means every step returned empty.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports sellario.Utilidades
Imports System.Web
Imports System.EventArgs

Public Class Empresa
    ''' <summary>
    ''' p_bol_eliminar decides whether gen_config rows are deactivated or copied, and whether
    ''' seg_usuario rows are moved at all.
    ''' </summary>
    Public Shared Function f_str_actualizarEID(ByVal p_str_NuevoEID As String, ByVal p_str_ViejoEID As String, ByVal p_int_idNuevo As Integer, ByVal p_int_idViejo As Integer, p_int_idUsuario As Integer, p_bol_eliminar As Boolean) As String
        Dim v_str_resultado As String = ""
        Dim v_dtt_tablas As DataTable = capadatos.samm_datos.tablas.f_dtt_tablas(TriState.True)
        Dim v_drw_tablaItem As DataRow
        ' Each table is visited once. A non-empty result exits the loop, leaving the later tables
        ' and the budget update undone.
        For Each v_drw_tablaItem In v_dtt_tablas.Rows
            If v_drw_tablaItem("tabla").ToString <> "seg_usuario" Then
                If v_drw_tablaItem("tabla").ToString <> "gen_config" Then
                    v_str_resultado = capadatos.samm_datos.tablas.f_str_actualizarXEID(v_drw_tablaItem("tabla").ToString, "eid", p_str_ViejoEID, p_str_NuevoEID)
                    If v_str_resultado <> "" Then
                        Exit For
                    End If
                Else
                    Dim v_obj_configuracion As capadatos.samm_datos.gen_config
                    ' Fetches the config rows for the old eid; single quotes are doubled so the
                    ' value stays one SQL string literal.
                    Dim v_dtt_conf As DataTable = capadatos.samm_datos.gen_config.f_dttgen_configes("eid='" & Replace(p_str_ViejoEID, "'", "''") & "'", "", "id", p_str_ViejoEID)
                    Dim v_drw_fila As DataRow
                    For Each v_drw_fila In v_dtt_conf.Rows
                        v_obj_configuracion = New capadatos.samm_datos.gen_config(v_drw_fila("id"), p_int_idUsuario)
                        If p_bol_eliminar Then
                            v_obj_configuracion.a_bol_active = False
                            v_str_resultado = v_obj_configuracion.f_strActivar(Nothing)
                        Else
                            ' Without eliminar, each config row is inserted again under the new
                            ' eid with a fresh uid, so the old rows remain.
                            v_str_resultado = v_obj_configuracion.f_strInsertar(v_obj_configuracion.f_str_getUid, p_str_NuevoEID, Nothing)
                        End If
                        If v_str_resultado <> "" Then
                            Exit For
                        End If
                    Next
                    ' Passes a failure from the inner config loop on to the outer table loop.
                    If v_str_resultado <> "" Then
                        Exit For
                    End If
                End If
            Else
                ' Users move to the new eid only when eliminar is true; otherwise seg_usuario
                ' keeps the old eid.
                If p_bol_eliminar Then
                    v_str_resultado = capadatos.samm_datos.tablas.f_str_actualizarXEID(v_drw_tablaItem("tabla").ToString, "eid", p_str_ViejoEID, p_str_NuevoEID)
                    If v_str_resultado <> "" Then
                        Exit For
                    End If
                End If
            End If
        Next
        ' The budget rows are repointed only if no table step produced a result.
        If v_str_resultado = "" Then
            v_str_resultado = capadatos.samm_datos.tablas.f_str_actualizarXForanea("gen_presupuestoEmpresa", "id_empresa", p_int_idViejo, p_int_idNuevo)
        End If
        Return v_str_resultado
    End Function
End Class
