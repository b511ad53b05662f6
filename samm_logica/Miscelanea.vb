Public Class Miscelanea

    ''' <summary>Joins the column's value of every row with the separator, e.g. "3,7".</summary>
    Public Shared Function f_str_campoToComas(ByVal p_dtt As DataTable, ByVal p_str_campo As String, ByVal p_str_separador As String) As String
        Return String.Join(p_str_separador, p_dtt.Rows.Cast(Of DataRow)().Select(Function(dtr) dtr(p_str_campo).ToString()))
    End Function

    ''' <summary>
    ''' Spanish plural of a name: after a vowel "s" (doc_itemDocumentos), a final z becomes "ces", after any other
    ''' letter "es" (doc_documento_requisiciones). The data classes' f_dtt methods are named with it.
    ''' </summary>
    Public Shared Function f_str_plural(ByVal p_str_nombre As String) As String
        If p_str_nombre.EndsWith("z") Then Return p_str_nombre.Substring(0, p_str_nombre.Length - 1) & "ces"
        If "aeiouAEIOU".Contains(p_str_nombre.Last()) Then Return p_str_nombre & "s"
        Return p_str_nombre & "es"
    End Function

End Class

Public Class Aplicacion

    ''' <summary>True when the table (doc_documento.requisicion or doc_documento_requisicion) is listed as multi-company.</summary>
    Public Shared Function f_bol_tablaMultiempresa(ByVal p_str_tabla As String) As Boolean
        Return registroBase.f_dtt_ejecutar("select id from tablas where active=1 and multiempresa=1 and tabla=@p0", Nothing, p_str_tabla.Replace(".", "_")).Rows.Count > 0
    End Function

End Class

Public Class Perfil

    Public Shared Function f_bool_esCliente(ByVal p_str_rol As String, ByVal p_str_empresa As String) As Boolean
        Return f_bol_rol(p_str_rol, p_str_empresa, "esCliente")
    End Function

    Public Shared Function f_bool_esProveedor(ByVal p_str_rol As String, ByVal p_str_empresa As String) As Boolean
        Return f_bol_rol(p_str_rol, p_str_empresa, "esProveedor")
    End Function

    ' A role of that company, or of every company (empresa ''), whose flag is on.
    Private Shared Function f_bol_rol(ByVal p_str_rol As String, ByVal p_str_empresa As String, ByVal p_str_marca As String) As Boolean
        Return registroBase.f_dtt_ejecutar("select id from seg_rol where active=1 and " & p_str_marca & "=1 and id=@p0 and empresa in (@p1, '')", Nothing, p_str_rol, p_str_empresa).Rows.Count > 0
    End Function

    ''' <summary>The filter "id_sucursal=N" for a user of that company tied to a branch, else "".</summary>
    Public Shared Function f_str_sucursalAutenticado(ByVal p_int_usuario As Integer, ByVal p_str_empresa As String) As String
        Dim dtt As DataTable = registroBase.f_dtt_ejecutar("select id_sucursal from seg_usuario where id=@p0 and empresa=@p1 and id_sucursal>0", Nothing, p_int_usuario, p_str_empresa)
        Return If(dtt.Rows.Count = 0, "", "id_sucursal=" & CInt(dtt.Rows(0)(0)))
    End Function

End Class
