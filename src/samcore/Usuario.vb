Namespace samcore

Public Structure est_VariablesAutenticacion
    Public bln_sesionActiva, bln_accesoActivo, bln_autenticado As Boolean
    Public str_mensaje As String
    Public int_id_perfil As Integer
End Structure

Public Interface IUsuario
    Function f_est_validarUsuario(p_str_usuario As String, p_str_contrasena As String, p_str_version As String, p_str_idSesion As String) As est_VariablesAutenticacion
End Interface

Public Class FabricaUsuario
    Public Shared Function f_obtenerUsuario() As IUsuario
        Return New Usuario
    End Function
End Class

Public Class Usuario
    Implements IUsuario

    'valida al usuario y abre o renueva la sesión
    Public Function f_est_validarUsuario(p_str_usuario As String, p_str_contrasena As String, p_str_version As String, p_str_idSesion As String) As est_VariablesAutenticacion Implements IUsuario.f_est_validarUsuario
        ' The failure message is the default, so an early return carries all flags False and this
        ' text.
        Dim est_variables As New est_VariablesAutenticacion With {.str_mensaje = "Usuario o contraseña incorrectos"}
        Dim dtt_usuario As DataTable = f_dtt_ejecutar("SELECT * FROM seg_usuario WHERE usuario = @p0 AND contrasena = @p1", p_str_usuario, p_str_contrasena)
        ' No row matches both the user name and the password.
        If dtt_usuario.Rows.Count = 0 Then Return est_variables
        Dim obj_usuario As DataRow = dtt_usuario.Rows(0)
        With est_variables
            ' Only an activo value equal to 1 counts as active access.
            .bln_accesoActivo = obj_usuario("activo") = 1
            If Not .bln_accesoActivo Then
                .str_mensaje = "Acceso inactivo"
            ElseIf f_dtt_ejecutar("SELECT id FROM seg_sesion WHERE id_usuario = @p0 AND id <> @p1", obj_usuario("id"), p_str_idSesion).Rows.Count > 0 Then
                .bln_sesionActiva = True
                .str_mensaje = "Otra sesión abierta"
            Else
                ' The values go in by column position: session id, user id, then the current time.
                ' The OR REPLACE form lets an existing session row be renewed instead of making
                ' the statement fail.
                f_dtt_ejecutar("INSERT OR REPLACE INTO seg_sesion VALUES (@p0, @p1, datetime('now'))", p_str_idSesion, obj_usuario("id"))
                .bln_autenticado = True
                .str_mensaje = "Autenticado"
                .int_id_perfil = obj_usuario("id_perfil")
            End If
        End With
        Return est_variables
    End Function

End Class

End Namespace
