Namespace samcore

Public Interface IServiciosPlantillas
    Function modelosEquipo() As DataTable
    Function sucursales() As DataTable
    Function buscarPlantillas(p_str_txt As String) As DataTable
    Function obtenerPlantilla(p_str_idp As String) As DataTable
    Function obtenerAtributoOpcionAtributo_checked(p_str_idp As String) As DataTable
    Function obtenerAtributosAReplicar(p_str_idp As String, p_str_ida As String, p_str_ids As String) As DataTable
    Function plantillaLtc(p_str_suc As String) As String
End Interface

Public Class FServiciosPlantillas
    Implements IServiciosPlantillas

    Public Shared Function getServiciosPlantillas(p_str_version As String, p_str_extra As String, p_int_idUsuario As Integer) As IServiciosPlantillas
        Return New FServiciosPlantillas
    End Function

    Public Function modelosEquipo() As DataTable Implements IServiciosPlantillas.modelosEquipo
        Return f_dtt_ejecutar("SELECT * FROM modelo_equipo")
    End Function

    Public Function sucursales() As DataTable Implements IServiciosPlantillas.sucursales
        Return f_dtt_ejecutar("SELECT * FROM sucursal")
    End Function

    Public Function buscarPlantillas(p_str_txt As String) As DataTable Implements IServiciosPlantillas.buscarPlantillas
        ' The text is wrapped in %, so "Bomba" becomes "%Bomba%" and matches anywhere in the name;
        ' empty text matches every name. The inner joins drop templates whose model or branch row
        ' is missing.
        Return f_dtt_ejecutar("SELECT p.*, m.nombre modelo, s.nombre sucursal FROM plantilla p JOIN modelo_equipo m ON m.id = id_modelo JOIN sucursal s ON s.id = id_sucursal WHERE p.nombre LIKE @p0", "%" & p_str_txt & "%")
    End Function

    Public Function obtenerPlantilla(p_str_idp As String) As DataTable Implements IServiciosPlantillas.obtenerPlantilla
        Return f_dtt_ejecutar("SELECT * FROM plantilla WHERE id = @p0", p_str_idp)
    End Function

    Public Function obtenerAtributoOpcionAtributo_checked(p_str_idp As String) As DataTable Implements IServiciosPlantillas.obtenerAtributoOpcionAtributo_checked
        ' Lists every option of every attribute. checked is the IN result: 1 when the option is
        ' linked to template @p0, otherwise 0. For idp=1 the test expects options 1, 2 and 3 with
        ' checked 1, 0 and 0.
        Return f_dtt_ejecutar("SELECT o.*, a.nombre atributo, o.id IN (SELECT id_opcion FROM plantilla_opcion WHERE id_plantilla = @p0) checked FROM opcion_atributo o JOIN atributo a ON a.id = id_atributo", p_str_idp)
    End Function

    'otras plantillas de la sucursal y el modelo; checked: ya tiene una opción del atributo
    Public Function obtenerAtributosAReplicar(p_str_idp As String, p_str_ida As String, p_str_ids As String) As DataTable Implements IServiciosPlantillas.obtenerAtributosAReplicar
        ' The arguments arrive as idp, ida, ids, so they bind as @p0, @p1 and @p2. @p0 is used
        ' twice, to exclude the template and to look up its model. If @p0 matches no template, the
        ' subquery gives NULL and no row qualifies.
        Return f_dtt_ejecutar("SELECT p.*, p.id IN (SELECT id_plantilla FROM plantilla_opcion JOIN opcion_atributo o ON o.id = id_opcion WHERE id_atributo = @p1) checked FROM plantilla p WHERE id_sucursal = @p2 AND id <> @p0 AND id_modelo = (SELECT id_modelo FROM plantilla WHERE id = @p0)", p_str_idp, p_str_ida, p_str_ids)
    End Function

    Public Function plantillaLtc(p_str_suc As String) As String Implements IServiciosPlantillas.plantillaLtc
        Dim dtt_plantillas As DataTable = f_dtt_ejecutar("SELECT * FROM plantilla WHERE id_sucursal = @p0", p_str_suc)
        ' The column is added after the query, so every row starts empty there. The loop then
        ' stores a whole DataTable in each row.
        dtt_plantillas.Columns.Add("opciones", GetType(DataTable))
        For Each obj_plantilla As DataRow In dtt_plantillas.Rows
            ' Runs one extra query per template, collecting the options linked to that template's
            ' id.
            obj_plantilla("opciones") = f_dtt_ejecutar("SELECT o.* FROM plantilla_opcion JOIN opcion_atributo o ON o.id = id_opcion WHERE id_plantilla = @p0", obj_plantilla("id"))
        Next
        ' Json.NET writes the table as an array of row objects, and each nested "opciones" table
        ' becomes an inner array.
        Return Newtonsoft.Json.JsonConvert.SerializeObject(dtt_plantillas)
    End Function

End Class

End Namespace
