Imports Newtonsoft.Json
Imports samcore
Imports capadatos

Partial Class servicios_json_serv_Login
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Answers a login check with a JSON object of four fields. It reads encrypted credentials from
    ''' 'aut' and a session id from 's', decrypts them through the cryptography service and
    ''' validates them through the user service. On success it stores report access data in the
    ''' session. Page_Load creates both services when missing, f_actualizarXToken builds the reply,
    ''' and s_autenticarReporte runs only for an authenticated user.
    ''' </summary>
    Private m_objApp As samm_web.AppSamm
    Private t_obj_criptografia As ICriptografia
    Private t_obj_usuario As IUsuario

    'Rutina inicial que carga el usuario
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If t_obj_criptografia Is Nothing Then
            t_obj_criptografia = samcore.FabricaCriptografia.f_obj_obtenerCriptografia()
        End If
        If t_obj_usuario Is Nothing Then
            t_obj_usuario = samcore.FabricaUsuario.f_obtenerUsuario()
        End If

        Dim str_respuesta As String = f_actualizarXToken()
        ' Clearing discards anything buffered so far, so the body holds only the JSON text.
        Response.Clear()
        Response.ContentType = "application/json; charset=utf-8"
        Response.Write(str_respuesta)
        Response.End()
    End Sub

    Private Function f_actualizarXToken() As String
        Dim str_usuario As String = Request.QueryString("aut")
        Dim str_idSesion As String = Request.QueryString("s")
        Dim bln_sesionActiva As Boolean = False
        Dim bln_accesoActivo As Boolean = False
        Dim bln_autenticado As Boolean = False
        ' This message survives only when either parameter is null or empty; otherwise decryption
        ' or validation overwrites it.
        Dim str_status As String = "Falta parametro 'aut' y/o 's'"
        If Not String.IsNullOrEmpty(str_usuario) And Not String.IsNullOrEmpty(str_idSesion) Then
            Dim str_usuarioDesen As String = ""
            Dim str_contrasenaDesen As String = ""
            samm_web.web.s_cerrarSesioneshuerfanas()
            ' The two empty strings are passed in and used afterwards as the decrypted user and
            ' password; an empty result means success, and any other text becomes mensaje and
            ' skips validation.
            str_status = t_obj_criptografia.f_str_desencriptarLogin(str_usuarioDesen, str_contrasenaDesen, str_usuario)
            If str_status = "" Then
                Dim est_variables As est_VariablesAutenticacion = t_obj_usuario.f_est_validarUsuario(str_usuarioDesen, str_contrasenaDesen, "01", str_idSesion)
                bln_sesionActiva = est_variables.bln_sesionActiva
                bln_accesoActivo = est_variables.bln_accesoActivo
                str_status = est_variables.str_mensaje
                bln_autenticado = est_variables.bln_autenticado

                If est_variables.bln_autenticado Then
                    s_autenticarReporte(str_usuarioDesen, str_contrasenaDesen, est_variables.int_id_perfil)
                End If
            End If
        End If

        ' Without parameters the reply is sessionActiva, accesoActivo and autenticado all false,
        ' with the missing-parameter text as mensaje.
        Dim dic_respuesta As New Dictionary(Of String, Object)
        dic_respuesta.Add("sessionActiva", bln_sesionActiva)
        dic_respuesta.Add("accesoActivo", bln_accesoActivo)
        dic_respuesta.Add("autenticado", bln_autenticado)
        dic_respuesta.Add("mensaje", str_status)
        Dim str_json_respuesta As String = JsonConvert.SerializeObject(dic_respuesta, Formatting.Indented)
        Return str_json_respuesta

    End Function

    'verifica si existe autorización para ver los reportes.
    'si existe, se autoriza y actuliza las variables de sesion, de lo contrarío se almacena nulo.
    Private Sub s_autenticarReporte(p_str_usuario As String, p_str_contrasena As String, p_int_idPerfil As Integer)
        ' Selects the active type-3 functionalities for control 'rep_indicador' in this profile
        ' that have a non-empty perfil_funcionalidad, aliased URLreporte as the report base URL.
        Dim dtt_permisoReporte As DataTable = capadatos.samm_datos.seg_perfil_funcionalidad.f_dttseg_perfil_funcionalidades("gui_funcionalidad_id_tipoFuncionalidad=3 and gui_funcionalidad_nombreControl='rep_indicador' and id_perfil = " & p_int_idPerfil & " and (perfil_funcionalidad <> '' and perfil_funcionalidad is not null) and active = 1", "", "id,perfil_funcionalidad as URLreporte,id_perfil, seg_perfil_perfil, active", "")
        If dtt_permisoReporte.Rows.Count > 0 Then
            ' Only the first row is used; for a base B the result is
            ' B/forms/publica//mirezo.aspx?u=...&p=..., with user and password URL-encoded.
            Dim str_urlReporte As String = Convert.ToString(dtt_permisoReporte.Rows(0).Item("URLreporte")) & "/forms/publica//mirezo.aspx?u=" & HttpUtility.UrlEncode(p_str_usuario) & "&p=" & HttpUtility.UrlEncode(p_str_contrasena)
            Session.Add("authREP", "consumirWSRest('" & System.Web.HttpUtility.JavaScriptStringEncode(str_urlReporte) & "', 'GET', '', false);")
            Session.Add("urlREP", dtt_permisoReporte.Rows(0).Item("URLreporte"))
        Else
            ' Without a match only urlREP is cleared, and only when it holds a non-empty value;
            ' authREP is left as is.
            If Not Session("urlREP") Is Nothing AndAlso Not String.IsNullOrEmpty(Session("urlREP")) Then
                Session("urlREP") = Nothing
            End If
        End If
    End Sub

End Class
