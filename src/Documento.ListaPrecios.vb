' Sets the planned unit price and discount of a new quotation or purchase-order item from price
' lists, trying the quotation's branch first and then its client. It loads the item's document,
' that document's parent, the quotation record, the branch and the client, then walks a fixed
' cascade of six lookups and applies only the first one that returns rows. The percentage steps
' reduce the planned value already on the item, so that value must be set before the call. Items
' that already have an id are left untouched.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient
Imports sellario.Utilidades
Imports System.Web
Imports System.EventArgs
Imports Newtonsoft

Imports System.Data.Common

Partial Public Class Documento

#Region "elementoListaprecioDOC"
    'se mira si es kardex y si viene de cotizacion y le asgana el precio, porque desde este  punto se esta mirando los descuentos q se les hace a los clientes, bien sea por la lista de precio de la sucursal
    'o por la lista de precio del tercero.
    Private Shared Sub s_elementoListaprecioDOC(ByRef p_obj_itemdocumento As capadatos.samm_datos.doc_itemDocumento)
        ' Runs only for an item that belongs to a document but has no id of its own yet, so an
        ' item already saved is never repriced here.
        If p_obj_itemdocumento.a_int_id_documento > 0 And p_obj_itemdocumento.a_int_id = 0 Then
            Dim v_obj_doc As New capadatos.samm_datos.doc_documento(p_obj_itemdocumento.a_int_id_documento, -1)
            ' The parent is loaded through the document's own a_int_id_documento and is used only
            ' to exclude documents whose parent is an alquiler.
            Dim v_obj_docpadre As New capadatos.samm_datos.doc_documento(v_obj_doc.a_int_id_documento, -1)
            Dim v_dtt_listaprecio As DataTable
            Dim v_dtt_listaprecioDESC As DataTable
            Dim v_dtt_listaprecioTercero As DataTable
            'el prefijo contiene pre entonces no hace nada. 
            If Not v_obj_doc.a_str_prefijo.Contains("PRE") And v_obj_docpadre.a_int_id_tipodocumento <> enu_tipoDocumento.alquiler And (v_obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.cotizacion Or v_obj_doc.a_int_id_tipodocumento = enu_tipoDocumento.ordenCompra) Then
                Dim v_obj_cotizacion As New capadatos.samm_datos.doc_documento_cotizacion(v_obj_doc.a_int_id, -1)
                Dim v_obj_sucursal As New capadatos.samm_datos.ter_sucursal(v_obj_cotizacion.a_int_id_sucursal, -1)
                'Cuando es cotización, el cliente es el de la cotización.
                Dim v_obj_tercero As New capadatos.samm_datos.ter_tercero(DirectCast(v_obj_cotizacion, capadatos.samm_datos.doc_documento).a_int_id_tercero_cliente, -1)
                ' These two tables hold whole-list discounts (porcentajedescuento above zero) on
                ' lists active for the branch and for the client. Both are loaded up front but
                ' read only in the third and sixth steps of the cascade.
                v_dtt_listaprecioDESC = capadatos.samm_datos.cat_listaPrecio.f_dttcat_listaPrecios("active= 1 and porcentajedescuento >0 and id in (select id_listaprecio from ter_sucursal_listaprecio where active=1 and id_sucursal in (" & v_obj_sucursal.a_int_id & "))", "", "", "")
                v_dtt_listaprecioTercero = capadatos.samm_datos.cat_listaPrecio.f_dttcat_listaPrecios("active= 1 and porcentajedescuento >0 and id in (select id_listaprecio from ter_tercero_listaprecio where active=1 and id_tercero in (" & v_obj_tercero.a_int_id & "))", "", "", "")
                'primero buscará el catalogo en listaprecio, luego buscará el catalogo en tcatalogo y si no el tipo
                v_dtt_listaprecio = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios(" id_catalogo in (" & p_obj_itemdocumento.a_int_id_catalogo & " )  and active=1 and id_listaprecio>0 and id_listaprecio in ( select id_listaprecio  from ter_sucursal_listaprecio where active=1 and id_sucursal in(" & v_obj_sucursal.a_int_id & ")" & "  )", "", "", "")
                If v_dtt_listaprecio.Rows.Count > 0 Then
                    ' The list price replaces the planned value outright, and neither
                    ' a_dbl_porcdescuento nor a_int_id_listaprecio is set in this case. Only the
                    ' first row is used, so when several lists match, the one the query returns
                    ' first wins.
                    p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado = v_dtt_listaprecio.Rows(0).Item("precioventa")
                Else
                    'BUSCA EL DESCUENTO PORCENTUAL DEL PRECIO DE VENTA AL PÚBLICO----->REVISION
                    'ESTO SE HACE PARA VER SI AL CATALOGO EN LA COTIZACION SE DEMORÓ EL DESCUENTO. SOLO AL CATÁLOGO 
                    v_dtt_listaprecio = capadatos.samm_datos.cat_tipoCatalogo_listaPrecio.f_dttcat_tipoCatalogo_listaPrecios("  porcentaje>0 and active=1 and id_tipocatalogo in (" & (New capadatos.samm_datos.cat_catalogo(p_obj_itemdocumento.a_int_id_catalogo, -1)).a_int_id_tipoCatalogo & " )  and active=1 and id_listaprecio>0 and id_listaprecio in (select id_listaprecio  from ter_sucursal_listaprecio where active = 1 and id_sucursal in(" & v_obj_sucursal.a_int_id & ")" & "  )", "", "", "")
                    If v_dtt_listaprecio.Rows.Count > 0 Then
                        p_obj_itemdocumento.a_dbl_porcdescuento = v_dtt_listaprecio.Rows(0)("porcentaje")
                        p_obj_itemdocumento.a_int_id_listaprecio = v_dtt_listaprecio.Rows(0)("id_listaPrecio")
                        ' The discount is taken off the current planned value: for example, 200
                        ' with porcentaje 15 gives 200 - 200 * 15 / 100 = 170.
                        p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado = p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado - (p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado * (CDbl(v_dtt_listaprecio.Rows(0).Item("porcentaje")) / 100))
                    Else
                        ' Step three applies the first branch-wide list discount, recording that
                        ' list's id and percentage on the item.
                        If v_dtt_listaprecioDESC.Rows.Count > 0 Then
                            p_obj_itemdocumento.a_dbl_porcdescuento = v_dtt_listaprecioDESC.Rows(0)("porcentajedescuento")
                            p_obj_itemdocumento.a_int_id_listaprecio = v_dtt_listaprecioDESC.Rows(0)("id")
                            p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado = p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado - (p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado * (CDbl(v_dtt_listaprecioDESC.Rows(0)("porcentajedescuento")) / 100))
                        Else
                            ' Step four repeats step one against the lists linked to the client
                            ' through ter_tercero_listaprecio instead of the branch.
                            v_dtt_listaprecio = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios(" id_catalogo in (" & p_obj_itemdocumento.a_int_id_catalogo & " )  and active=1 and id_listaprecio>0 and id_listaprecio in (select id_listaprecio  from ter_tercero_listaprecio where active=1 and  id_tercero in(" & v_obj_tercero.a_int_id & ")  )", "", "", "")
                            If v_dtt_listaprecio.Rows.Count > 0 Then
                                p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado = v_dtt_listaprecio.Rows(0)("precioventa")
                            Else
                                'BUSCA EL DESCUENTO PORCENTUAL DEL PRECIO DE VENTA AL PÚBLICO----->REVISION
                                'ESTO SE HACE PARA VER SI AL CATALOGO EN LA COTIZACION SE DEMORÓ EL DESCUENTO. SOLO AL CATÁLOGO 
                                v_dtt_listaprecio = capadatos.samm_datos.cat_tipoCatalogo_listaPrecio.f_dttcat_tipoCatalogo_listaPrecios(" porcentaje>0 and active=1 and  id_tipocatalogo in (" & (New capadatos.samm_datos.cat_catalogo(p_obj_itemdocumento.a_int_id_catalogo, -1)).a_int_id_tipoCatalogo & " )  and active=1 and id_listaprecio>0 and id_listaprecio in (select id_listaprecio  from ter_tercero_listaprecio where active=1 and  id_tercero in(" & v_obj_tercero.a_int_id & ")  )", "", "", "")
                                If v_dtt_listaprecio.Rows.Count > 0 Then
                                    p_obj_itemdocumento.a_dbl_porcdescuento = v_dtt_listaprecio.Rows(0)("porcentaje")
                                    p_obj_itemdocumento.a_int_id_listaprecio = v_dtt_listaprecio.Rows(0)("id_listaPrecio")

                                    p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado = p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado - (p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado * (CDbl(v_dtt_listaprecio.Rows(0).Item("porcentaje")) / 100))
                                Else
                                    ' Step six is the last fallback and applies the client's
                                    ' whole-list discount. If this table is also empty, the item
                                    ' stays exactly as it was.
                                    If v_dtt_listaprecioTercero.Rows.Count > 0 Then
                                        p_obj_itemdocumento.a_dbl_porcdescuento = v_dtt_listaprecioTercero.Rows(0)("porcentajedescuento")
                                        p_obj_itemdocumento.a_int_id_listaprecio = v_dtt_listaprecioTercero.Rows(0)("id")
                                        p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado = p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado - (p_obj_itemdocumento.a_dbl_valorUnitarioPlaneado * (CDbl(v_dtt_listaprecioTercero.Rows(0)("porcentajedescuento")) / 100))
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        End If
    End Sub
#End Region
End Class
