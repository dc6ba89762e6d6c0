' Helpers for branch records. One builds a SQL filter limited to the branches linked to a user's
' active contacts. Another checks whether a branch's third party is flagged as the own company. A
' third rebuilds a branch's price-list links by deactivating the current rows at once and
' returning the concatenated insert results for the new ones. The last decides whether a
' commercial user gets the associated-clients quotation filter. Each passes p_str_eid through to
' the data layer.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports system.data
Imports capadatos
Imports System.Data.Common
Public Class Sucursal
    Public Shared Function f_str_filtroXSucursalesAsociadas(p_int_idUsuario As Integer, p_str_eid As String) As String
        Dim ldtb_aux As DataTable
        ' Fetches the contact-branch rows of the user's active contacts.
        ldtb_aux = samm_datos.ter_contacto_sucursal.f_dttter_contacto_sucursales("active=1 and id_contacto in (select id from ter_contacto where active=1 and id_usuario=" & p_int_idUsuario & ")", "", "id,id_sucursal", p_str_eid)
        ' An empty result adds no restriction, so the caller's query is not narrowed when the user
        ' has no linked branches.
        If ldtb_aux.Rows.Count = 0 Then Return ""
        ' The clause starts with " and", so it must follow an existing condition; for branch ids 4
        ' and 9 it yields " and id in (4,9)".
        Return " and id in (" & Miscelanea.f_str_campoToComas(ldtb_aux, "id_sucursal", ",") & ")"
    End Function


    ''' <summary>
    ''' Loads the branch only to get its third-party id, then loads that third party to read its
    ''' own-company flag.
    ''' </summary>
    Public Shared Function f_bol_sucursalEsEmpresaPropia(p_int_idSucursal As Integer, p_str_eid As String) As Boolean

        Dim loTE_Sucursal As samm_datos.ter_sucursal
        Dim loTE_Tercero As samm_datos.ter_tercero

        loTE_Sucursal = New samm_datos.ter_sucursal(p_int_idSucursal, p_str_eid)
        loTE_Tercero = New samm_datos.ter_tercero(loTE_Sucursal.a_int_id_tercero, p_str_eid)

        Return loTE_Tercero.a_bol_esEmpresaPropia

    End Function

    ''' <summary>
    ''' Agrega listas de precios a la sucursal si es Empresa PROPIA
    ''' </summary>
    Public Function f_str_asignarListasSucursal(p_int_sucursal As Integer, p_str_listas As String, p_int_usuario As Integer, p_str_eid As String, p_str_uid As String)


        Dim lts_Sucursal_ListaPrecio As samm_datos.ter_sucursal_listaprecio
        Dim lstr_sql As String
        Dim lstr_idsActualesTS_lp As String
        Dim lstr_idlp As String
        Dim lstr_idsActualesTS_lp_array() As String
        Dim lstr_listas_array() As String

        lstr_sql = ""

        ' Comma list of the ids of active links for this branch, empty when there are none.
        lstr_idsActualesTS_lp = Miscelanea.f_str_campoToComas(samm_datos.ter_sucursal_listaprecio.f_dttter_sucursal_listaprecios("active=1 and id_sucursal in(" & p_int_sucursal & ") ", "", "id", p_str_eid), "id", ",")


        If lstr_idsActualesTS_lp <> "" Then

            'desactivo todas las asociacionesa ctuales en la tabla ter_sucursal_listaprecio
            lstr_idsActualesTS_lp_array = lstr_idsActualesTS_lp.Split(",")

            For Each lstr_idlp In lstr_idsActualesTS_lp_array
                If lstr_idlp <> "" Then
                    ' Deactivation runs here row by row, and its return value is discarded, unlike
                    ' the inserts below.
                    samm_datos.ter_sucursal_listaprecio.f_strActivarXID(lstr_idlp, "0", p_int_usuario, Nothing)
                End If
            Next

        End If

        'At this point all the relations in ter_sucursal_listaprecio were deactivated

        lstr_listas_array = p_str_listas.Split(",")

        For Each lstr_idlp In lstr_listas_array
            ' Non-numeric entries are skipped, so "3,,5" creates links only for lists 3 and 5.
            If (Miscelanea.EsNumero(lstr_idlp)) Then
                lts_Sucursal_ListaPrecio = New samm_datos.ter_sucursal_listaprecio(p_int_usuario)
                lts_Sucursal_ListaPrecio.a_int_id_listaprecio = lstr_idlp
                lts_Sucursal_ListaPrecio.a_int_id_sucursal = p_int_sucursal

                lstr_sql += lts_Sucursal_ListaPrecio.f_strInsertar(p_str_uid, p_str_eid, Nothing)
            End If
            
        Next

        ' Returns an empty string when p_str_listas holds no numeric id, while the old links stay
        ' deactivated.
        Return lstr_sql

    End Function

    ''' <summary>
    ''' Determina si el usuario es comercial y Si se debe mostrar las sucursales Asociadas a los documentos en la consulta, aplica para cotizaciones
    ''' </summary>
    Public Shared Function f_bol_esComercial_esCotClientesAsociados(p_int_usuarioActual As Integer, p_str_eid As String) As Boolean
        Dim lbol_filtrarClientesAsociados As Boolean
        Dim lbol_esComercial_esCotClientesAsociados As Boolean

        ' The parameter is read with p_str_eid only when ter_sucursal is multi-company, and its
        ' value is converted to Boolean.
        lbol_filtrarClientesAsociados = Aplicacion.f_str_parametroGeneral(enu_config.CotClientesAsociados.ToString(), "documentos", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), p_str_eid, ""))

        ' AndAlso skips the user query when the parameter is off; otherwise the user's role must
        ' be commercial and not administrative.
        lbol_esComercial_esCotClientesAsociados = lbol_filtrarClientesAsociados AndAlso samm_datos.seg_usuario.f_dttseg_usuarios("seg_cargo_esAdministrativo=0 and (seg_cargo_esComercial=1 and id = " & p_int_usuarioActual & ")", "", "id, seg_cargo_esComercial", p_str_eid).Rows.Count > 0
        If lbol_esComercial_esCotClientesAsociados Then Return True

        Return False

    End Function


End Class
