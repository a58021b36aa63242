Namespace samm_web

Public Class web

    'borra las sesiones sin uso por más tiempo que Session.Timeout
    Public Shared Sub s_cerrarSesioneshuerfanas()
        ' With Session.Timeout 20 the modifier is "-20 minutes", so rows whose fecha is older than
        ' now minus 20 minutes are deleted. This needs a current HTTP context with a session.
        f_dtt_ejecutar("DELETE FROM seg_sesion WHERE fecha < datetime('now', @p0)", "-" & HttpContext.Current.Session.Timeout & " minutes")
    End Sub

End Class

Public Class AppSamm

    ''' <summary>
    ''' Stays 0 when the token matches no session.
    ''' </summary>
    Public a_idTecnico As Integer

    'usuario de la sesión (0 si no existe); usarla renueva su hora
    Public Sub New(p_str_token As String)
        Dim dtt_sesion As DataTable = f_dtt_ejecutar("SELECT id_usuario FROM seg_sesion WHERE id = @p0", p_str_token)
        If dtt_sesion.Rows.Count > 0 Then
            a_idTecnico = dtt_sesion.Rows(0)("id_usuario")
            ' Refreshing fecha here keeps an active session from being removed by
            ' s_cerrarSesioneshuerfanas.
            f_dtt_ejecutar("UPDATE seg_sesion SET fecha = datetime('now') WHERE id = @p0", p_str_token)
        End If
    End Sub

    Public Function definiciones() As DataTable
        Return f_dtt_ejecutar("SELECT * FROM definicion")
    End Function

    Public Function textosDefecto() As DataTable
        Return f_dtt_ejecutar("SELECT * FROM texto_defecto")
    End Function

End Class

Public Class AppSammPlantillas
    Inherits AppSamm

    Public Sub New(p_str_token As String)
        MyBase.New(p_str_token)
    End Sub

End Class

End Namespace
