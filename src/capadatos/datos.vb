Namespace capadatos

Public Module datos

    'ejecuta la instrucción con los valores @p0, @p1... y devuelve sus filas
    Public Function f_dtt_ejecutar(p_str_sql As String, ParamArray p_obj_valores() As Object) As DataTable
        ' The "samm" entry supplies both the provider name and the connection text, so the same
        ' code runs on whichever ADO.NET provider it names; if the entry is missing, obj_cadena is
        ' Nothing and the next line fails.
        Dim obj_cadena As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("samm")
        Dim obj_fabrica As DbProviderFactory = DbProviderFactories.GetFactory(obj_cadena.ProviderName)
        Dim obj_comando As DbCommand = obj_fabrica.CreateCommand()
        obj_comando.Connection = obj_fabrica.CreateConnection()
        obj_comando.Connection.ConnectionString = obj_cadena.ConnectionString
        obj_comando.CommandText = p_str_sql
        ' Values bind by position: index i becomes @pi, so f_dtt_ejecutar(sql, 7, "x") sets @p0 =
        ' 7 and @p1 = "x"; the SQL may use one name several times.
        For int_i As Integer = 0 To p_obj_valores.Length - 1
            obj_comando.Parameters.Add(obj_comando.CreateParameter())
            obj_comando.Parameters(int_i).ParameterName = "@p" & int_i
            obj_comando.Parameters(int_i).Value = p_obj_valores(int_i)
        Next
        Dim obj_adaptador As DbDataAdapter = obj_fabrica.CreateDataAdapter()
        Dim dtt_filas As New DataTable
        obj_adaptador.SelectCommand = obj_comando
        ' Fill opens and closes the connection itself. Statements that return no rows, such as
        ' INSERT or DELETE, still run and leave the table empty, and callers rely on that.
        obj_adaptador.Fill(dtt_filas)
        Return dtt_filas
    End Function

End Module

End Namespace

Namespace capadatos.samm_datos

Public Class seg_perfil_funcionalidad

    Public Shared Function f_dttseg_perfil_funcionalidades(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_extra As String) As DataTable
        Return f_dtt_ejecutar("SELECT " & p_str_campos & " FROM v_seg_perfil_funcionalidad WHERE " & p_str_filtro)
    End Function

End Class

End Namespace
