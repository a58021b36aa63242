Namespace samcore

Public Interface IServicios
    Function bandejaServicios() As DataTable
    Function actividadesReportar(p_int_idServicio As Integer) As DataTable
    Function listaChequeo(p_int_idServicio As Integer) As DataTable
End Interface

Public Class FServicios
    Implements IServicios

    ''' <summary>
    ''' Set only by getServicios; bandejaServicios is the one method that filters by it.
    ''' </summary>
    Private m_int_idUsuario As Integer

    Public Shared Function getServicios(p_str_version As String, p_str_extra As String, p_int_idUsuario As Integer) As IServicios
        Return New FServicios With {.m_int_idUsuario = p_int_idUsuario}
    End Function

    Public Function bandejaServicios() As DataTable Implements IServicios.bandejaServicios
        ' Keeps only services assigned to the stored user that are not yet closed.
        Return f_dtt_ejecutar("SELECT * FROM servicio WHERE id_tecnico = @p0 AND cerrado = 0", m_int_idUsuario)
    End Function

    Public Function actividadesReportar(p_int_idServicio As Integer) As DataTable Implements IServicios.actividadesReportar
        ' reportada = 0 keeps only the service's activities that have not been reported.
        Return f_dtt_ejecutar("SELECT * FROM actividad WHERE id_servicio = @p0 AND reportada = 0", p_int_idServicio)
    End Function

    Public Function listaChequeo(p_int_idServicio As Integer) As DataTable Implements IServicios.listaChequeo
        ' Returns every checklist row of the service, with no state filter.
        Return f_dtt_ejecutar("SELECT * FROM lista_chequeo WHERE id_servicio = @p0", p_int_idServicio)
    End Function

End Class

End Namespace
