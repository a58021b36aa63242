Imports Newtonsoft.Json
Imports samm_web
Imports samcore

Partial Class servicios_json_serv_ServiciosPlantillas
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Serves template data as JSON, picking the query from the 'p' parameter for the technician
    ''' resolved from token 't'. Page_Load sends 'lst' to f_str_jsonRespuestas, which returns JSON
    ''' text ready to write. Every other instruction goes to dttRespuesta, and its DataTable is
    ''' serialized here.
    ''' </summary>
    Private m_objAppPlantillas As AppSammPlantillas

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_objAppPlantillas = New AppSammPlantillas(Request.QueryString("t"))

        Dim str_respuesta As String = ""

        ' 'lst' is handled apart because plantillaLtc yields a string rather than a table, so it
        ' is written without serialization.
        If Request.QueryString("p") = "lst" Then
            str_respuesta = f_str_jsonRespuestas()
        Else
            str_respuesta = JsonConvert.SerializeObject(dttRespuesta(), Formatting.Indented)
        End If

        Response.Clear()
        Response.ContentType = "application/json; charset=utf-8"
        Response.Write(str_respuesta)
        Response.End()
    End Sub

    Private Function dttRespuesta() As DataTable
        Dim str_instruccion As String = Request.QueryString("p")
        Dim int_idUsuario As Integer = m_objAppPlantillas.a_idTecnico

        ' A user id of zero or less, or an unknown instruction, falls through to an empty
        ' DataTable, which serializes as an empty JSON array.
        If int_idUsuario > 0 Then
            Dim obj_api As IServiciosPlantillas = samcore.FServiciosPlantillas.getServiciosPlantillas("01", "", int_idUsuario)
            Select Case str_instruccion
                ' Left empty: Page_Load never routes 'lst' here, and if it did, the result would
                ' be an empty table.
                Case "lst" 'plantillas listar (se responde en f_str_jsonRespuestas)
                Case "mde" 'modelos de equipo
                    Return obj_api.modelosEquipo
                Case "suc" 'sucursales
                    Return obj_api.sucursales
                Case "pla" 'plantillas con filtro de texto
                    Return obj_api.buscarPlantillas(Request.QueryString("txt"))
                Case "edt" 'obtener plantilla por id
                    ' Query values such as 'idp', 'ida' and 'ids' are passed on as raw strings and
                    ' are Nothing when absent.
                    Return obj_api.obtenerPlantilla(Request.QueryString("idp"))
                Case "aoa" 'obtener equipos para replicar
                    Return obj_api.obtenerAtributoOpcionAtributo_checked(Request.QueryString("idp"))
                Case "rad" 'equipos para replicar a
                    Return obj_api.obtenerAtributosAReplicar(Request.QueryString("idp"), Request.QueryString("ida"), Request.QueryString("ids"))
                Case Else

            End Select
        End If

        Return New DataTable
    End Function

    Private Function f_str_jsonRespuestas() As String
        Dim str_instruccion As String = Request.QueryString("p")
        Dim int_idUsuario As Integer = m_objAppPlantillas.a_idTecnico

        If int_idUsuario > 0 Then
            Dim obj_api As IServiciosPlantillas = samcore.FServiciosPlantillas.getServiciosPlantillas("01", "", int_idUsuario)
            Select Case str_instruccion
                Case "lst" 'plantillas listar
                    Return obj_api.plantillaLtc(Request.QueryString("suc"))
                Case Else

            End Select
        End If

        ' For a non-positive user id or any other instruction, the body written is an empty string
        ' rather than JSON.
        Return ""
    End Function

End Class
