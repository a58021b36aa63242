''' <summary>
''' These tests call the pages of a locally running site over HTTP and compare chosen JSON values
''' with an expected comma-separated list. f_str_valores downloads a page, parses the reply as JSON,
''' and collects every value under the keys sessionActiva, accesoActivo, autenticado, id and checked
''' at any depth, in document order. Each InlineData row is one request with its expected list. The
''' expected values depend on the rows held by the site's database.
''' </summary>
Public Class Pruebas

    Private Shared Function f_str_valores(p_str_ruta As String) As String
        ' "$.." searches at every depth, and the bracket list selects any of the five names.
        Return String.Join(",", Newtonsoft.Json.Linq.JToken.Parse(New Net.WebClient().DownloadString("http://127.0.0.1:8080/" & p_str_ruta)).SelectTokens("$..['sessionActiva','accesoActivo','autenticado','id','checked']"))
    End Function

    '"nuevo|clave" con sesión huérfana; sin s; "nuevo|mala"; "inactivo|clave"; "tecnico|clave" con sesión t1
    <Theory>
    <InlineData("aut=%2FZApqo8rNZ7HlJ8%2F2x%2FOSQ%3D%3D&s=s4", "False,True,True")>
    <InlineData("aut=%2FZApqo8rNZ7HlJ8%2F2x%2FOSQ%3D%3D", "False,False,False")>
    <InlineData("aut=nYpAzB9A%2FaUJWbf8QEmrpQ%3D%3D&s=s1", "False,False,False")>
    <InlineData("aut=wKNiuY41tyhbwdmbNFcupA%3D%3D&s=s1", "False,False,False")>
    <InlineData("aut=dVd4OKAgcksblmjMuYy8sQ%3D%3D&s=s1", "True,True,False")>
    Public Sub s_ingreso(p_str_parametros As String, p_str_esperado As String)
        ' The triples follow the authentication flags: a fresh login gives False,True,True, and
        ' another open session gives True,True,False.
        Assert.Equal(p_str_esperado, f_str_valores("serv_Login.aspx?" & p_str_parametros))
    End Sub

    <Theory>
    <InlineData("t=t1&p=bnj", "1")>
    <InlineData("t=t1&p=act&ot=1", "1")>
    <InlineData("t=t1&p=lst&ot=1", "1,2")>
    <InlineData("t=t1&p=img", "1")>
    <InlineData("t=t1&p=tdf", "1")>
    <InlineData("t=x&p=bnj", "")>
    Public Sub s_misServicios(p_str_parametros As String, p_str_esperado As String)
        Assert.Equal(p_str_esperado, f_str_valores("serv_misservicios.aspx?" & p_str_parametros))
    End Sub

    <Theory>
    <InlineData("lst&suc=1", "1,1,2,3,3,5,2")>
    <InlineData("mde", "1,2")>
    <InlineData("suc", "1,2")>
    <InlineData("pla&txt=Bomba", "1,2,4,5")>
    <InlineData("edt&idp=2", "2")>
    <InlineData("aoa&idp=1", "1,1,2,0,3,0")>
    <InlineData("rad&idp=1&ida=1&ids=1", "2,0,5,1")>
    Public Sub s_plantillas(p_str_parametros As String, p_str_esperado As String)
        Assert.Equal(p_str_esperado, f_str_valores("serv_ServiciosPlantillas.aspx?t=t1&p=" & p_str_parametros))
    End Sub

End Class
