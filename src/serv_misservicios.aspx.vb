Imports Newtonsoft.Json
Imports samm_web

Partial Class servicios_json_serv_misservicios
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns service tray, activity, checklist and definition tables as JSON for the technician
    ''' resolved from token 't', chosen by the 'p' parameter. Page_Load serializes whatever
    ''' dttRespuesta returns, including an empty table.
    ''' </summary>
    Private m_objApp As AppSamm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_objApp = New AppSamm(Request.QueryString("t"))

        Dim str_respuesta As String = JsonConvert.SerializeObject(dttRespuesta(), Formatting.Indented)
        Response.Clear()
        Response.ContentType = "application/json; charset=utf-8"
        Response.Write(str_respuesta)
        Response.End()
    End Sub

    Private Function dttRespuesta() As DataTable
        Dim str_instruccion As String = Request.QueryString("p")
        Dim int_idServicio As Integer
        Dim int_idUsuario As Integer = m_objApp.a_idTecnico
        ' 'ot' is converted to Integer before any check, so a non-numeric value throws even for
        ' instructions that ignore it.
        int_idServicio = Request.QueryString("ot")

        If int_idUsuario > 0 Then
            Dim obj_api As samcore.IServicios = samcore.FServicios.getServicios("01", "", int_idUsuario)
            Select Case str_instruccion
                Case "bnj" 'bandeja de servicios
                    Return obj_api.bandejaServicios
                Case "act" 'actividades a reportar
                    Return obj_api.actividadesReportar(int_idServicio)
                Case "lst" 'lista de chequeo
                    Return obj_api.listaChequeo(int_idServicio)
                ' 'img' and 'tdf' come from the application object instead of the services API,
                ' but still require a positive user id.
                Case "img" 'lista de definiciones
                    Return m_objApp.definiciones
                Case "tdf" 'textos por defecto
                    Return m_objApp.textosDefecto
                Case Else

            End Select
        End If

        Return New DataTable
    End Function

End Class
