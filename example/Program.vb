Imports System.Data

' Ejemplo: las empresas de la instalación (APL-1), como las lista la página de inicio de sesión.
Module Program
    Sub Main()
        Dim l_obj_aplicacion As New sellario.Aplicacion()
        Console.WriteLine("Multiempresa: " & l_obj_aplicacion.f_bol_instalacionMultiempresa())
        Console.WriteLine("Empresa por defecto: " & sellario.Aplicacion.f_str_EmpresaPorDefecto())
        For Each l_drv As DataRowView In l_obj_aplicacion.f_dtt_listadoEmpresas("01")
            Console.WriteLine(l_drv("codigo") & " " & l_drv("empresa"))
        Next
    End Sub
End Module
