Imports System.Reflection
Imports System.Resources
Imports System.Web
Imports capadatos.samm_datos

''' <summary>
''' The current user, role, company and third party, as the start page puts them into the session; texts from
''' App_GlobalResources; the export to Excel.
''' </summary>
Public Module web

    Private ReadOnly Property Sesion As SessionState.HttpSessionState
        Get
            Return HttpContext.Current.Session
        End Get
    End Property

    Public Function f_int_usuarioActual() As Integer
        Return CInt(Sesion("id_usuario"))
    End Function

    Public Function f_str_rolActual() As String
        Return CStr(Sesion("id_rol"))
    End Function

    ''' <summary>The session's company; for a table that is not multi-company, "" (its rows are not limited).</summary>
    Public Function f_str_empresaActual(Optional ByVal p_str_tabla As String = "") As String
        If p_str_tabla <> "" AndAlso Not samm_logica.Aplicacion.f_bol_tablaMultiempresa(p_str_tabla) Then Return ""
        Return CStr(Sesion("empresa"))
    End Function

    ''' <summary>The company that the current user belongs to.</summary>
    Public Function f_str_empresaUsuario() As String
        Return New seg_usuario(f_int_usuarioActual(), f_int_usuarioActual()).a_str_empresa
    End Function

    Public Function f_int_clienteAutenticado() As Integer
        Return CInt(Sesion("id_tercero"))
    End Function

    Public Function f_int_proveedorAutenticado() As Integer
        Return CInt(Sesion("id_tercero"))
    End Function

    ''' <summary>The licence text of the configuration (appSettings licencia), trimmed when asked.</summary>
    Public Function f_str_licencia(ByVal p_bol_recortada As Boolean) As String
        Dim str_licencia As String = Global.System.Configuration.ConfigurationManager.AppSettings("licencia")
        Return If(p_bol_recortada AndAlso str_licencia IsNot Nothing, str_licencia.Trim(), str_licencia)
    End Function

    ''' <summary>The columns of the entity's view, comma separated, less the id, audit or active columns when asked.</summary>
    Public Function f_str_columnasGrilla(ByVal p_str_entidad As String, ByVal p_bol_quitarId As Boolean, ByVal p_bol_quitarAuditoria As Boolean, ByVal p_bol_quitarActive As Boolean) As String
        Dim lst_columnas As New List(Of String)
        For Each dcl As DataColumn In registroBase.f_dtt_vista(p_str_entidad.Replace(".", "_"), "1=0", "", "", "").Columns
            Select Case dcl.ColumnName
                Case "id"
                    If p_bol_quitarId Then Continue For
                Case "id_usuario_creo", "id_usuario_modifico", "fechaCreacion", "fechaModificacion"
                    If p_bol_quitarAuditoria Then Continue For
                Case "active"
                    If p_bol_quitarActive Then Continue For
            End Select
            lst_columnas.Add(dcl.ColumnName)
        Next
        Return String.Join(",", lst_columnas)
    End Function

    ''' <summary>Gives each column the caption res_metadata holds for [entity]_[column], where there is one.</summary>
    Public Function f_colV_nombreColumnas(ByVal p_col As DataColumnCollection, ByVal p_str_entidad As String) As DataColumnCollection
        For Each dcl As DataColumn In p_col
            Dim str_texto As String = f_str_textoDesdeArchivoRecurso("res_metadata", p_str_entidad.Replace(".", "_") & "_" & dcl.ColumnName)
            If str_texto <> "" Then dcl.Caption = str_texto
        Next
        Return p_col
    End Function

    Public Function f_str_textoDesdeArchivoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
        Return New ResourceManager("Resources." & p_str_archivo, Assembly.Load("App_GlobalResources")).GetString(p_str_clave)
    End Function

    ''' <summary>
    ''' Answers the table as a sheet that Excel opens (an HTML table), headed by the column captions; with
    ''' guardarExcel 1 or true the browser saves it as [title].xls, else shows it.
    ''' </summary>
    Public Sub s_exportarExcel(ByVal p_dtt As DataTable, ByVal p_str_titulo As String, ByVal p_str_guardarExcel As String)
        Dim sb As New Text.StringBuilder("<html><head><meta charset=""utf-8""></head><body><table border=""1""><caption>" & HttpUtility.HtmlEncode(p_str_titulo) & "</caption><tr>")
        For Each dcl As DataColumn In p_dtt.Columns
            sb.Append("<th>" & HttpUtility.HtmlEncode(dcl.Caption) & "</th>")
        Next
        sb.Append("</tr>")
        For Each dtr As DataRow In p_dtt.Rows
            sb.Append("<tr>")
            For Each obj_valor As Object In dtr.ItemArray
                sb.Append("<td>" & HttpUtility.HtmlEncode(obj_valor.ToString()) & "</td>")
            Next
            sb.Append("</tr>")
        Next
        sb.Append("</table></body></html>")

        Dim rsp As HttpResponse = HttpContext.Current.Response
        Dim bol_guardar As Boolean = p_str_guardarExcel = "1" OrElse String.Equals(p_str_guardarExcel, "true", StringComparison.OrdinalIgnoreCase)
        rsp.Clear()
        rsp.ContentType = "application/vnd.ms-excel"
        rsp.ContentEncoding = Text.Encoding.UTF8
        rsp.AddHeader("Content-Disposition", If(bol_guardar, "attachment", "inline") & "; filename=""" & p_str_titulo & ".xls""")
        rsp.Write(sb.ToString())
        rsp.End()
    End Sub

End Module
