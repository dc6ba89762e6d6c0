' Las pruebas comparten una base y sus parámetros generales (gen_config): corren una tras otra.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Datos de prueba comunes, creados por la capa de datos. Cada prueba crea los suyos y los
''' distingue con una marca única, porque todas comparten la misma base.
''' </summary>
Public Module Datos

    Public Const c_str_eid As String = "01"
    Public Const c_str_uid As String = "lic"

    ''' <summary>
    ''' Pone la cultura del sitio (español de Colombia: fechas dd/MM/yyyy, que el código lee con
    ''' CDate) en el hilo de la prueba hasta que se libera el objeto devuelto.
    ''' </summary>
    Public Function f_obj_culturaSitio() As IDisposable
        Return New culturaSitio()
    End Function

    Private Class culturaSitio
        Implements IDisposable
        Private ReadOnly m_cul_anterior As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Public Sub New()
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Threading.Thread.CurrentThread.CurrentCulture = m_cul_anterior
        End Sub
    End Class

    Public Function f_str_marca() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ''' <summary>Un parámetro general (gen_config) de la empresa 01.</summary>
    Public Sub s_config(ByVal p_str_modulo As String, ByVal p_str_config As String, ByVal p_str_valor As String)
        tablas.f_dtt_ejecutarcomando("delete from gen_config where eid='01' and modulo='" & p_str_modulo & "' and config='" & p_str_config & "'")
        tablas.f_dtt_ejecutarcomando("insert into gen_config (eid, modulo, config, valor, active) values ('01', '" & p_str_modulo & "', '" & p_str_config & "', '" & p_str_valor & "', 1)")
    End Sub

    Public Function f_int_usuario(ByVal p_str_nombre As String, Optional ByVal p_int_idPerfil As Integer = 2, Optional ByVal p_dbl_costoHora As Double = 0) As Integer
        Dim l_obj As New seg_usuario(1)
        l_obj.a_str_usuario = p_str_nombre
        l_obj.a_str_nombre = p_str_nombre
        l_obj.a_int_id_perfil = p_int_idPerfil
        l_obj.a_dbl_costoHora = p_dbl_costoHora
        l_obj.a_bol_accesoActivo = True
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    Public Function f_int_tercero(ByVal p_str_nombre As String) As Integer
        Dim l_obj As New ter_tercero(1)
        l_obj.a_str_tercero = p_str_nombre
        l_obj.a_str_tercero_nit = p_str_nombre
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    Public Function f_int_sucursal(ByVal p_int_idTercero As Integer, ByVal p_str_nombre As String) As Integer
        Dim l_obj As New ter_sucursal(1)
        l_obj.a_int_id_tercero = p_int_idTercero
        l_obj.a_str_sucursal = p_str_nombre
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

    ''' <summary>Un equipo en la sucursal, de un tercero.</summary>
    Public Function f_int_equipo(ByVal p_int_idSucursal As Integer, ByVal p_str_serial As String, Optional ByVal p_dbl_horometro As Double = 0) As Integer
        Dim l_obj As New equ_equipo(1)
        l_obj.a_str_equipo = "Equipo " & p_str_serial
        l_obj.a_str_equipo_serial = p_str_serial
        l_obj.a_int_id_sucursal = p_int_idSucursal
        l_obj.a_int_id_tercero = New ter_sucursal(p_int_idSucursal, 1).a_int_id_tercero
        l_obj.a_dbl_horometroActual = p_dbl_horometro
        Assert.Equal("", l_obj.f_strInsertar(c_str_uid, c_str_eid))
        Return l_obj.a_int_id
    End Function

End Module
