Imports System.Data.Common
Imports System.Reflection
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace samm_datos

    ''' <summary>
    ''' Base of the data classes. New(id, id_usuario) loads the row of that id from the view v_[class] into the
    ''' public fields a_int_*, a_str_*, a_bol_*, a_dbl_* named after its columns; f_strActualizar writes them
    ''' back to the table of the class's name, as modified by that user. A missing row leaves the fields empty.
    ''' </summary>
    Public MustInherit Class registroBase
        Public a_int_id As Integer
        Protected m_int_id_usuario As Integer

        Protected Sub New(ByVal p_int_id As Integer, ByVal p_int_id_usuario As Integer)
            m_int_id_usuario = p_int_id_usuario
            Dim dtt As DataTable = f_dtt_ejecutar("select * from v_" & Me.GetType().Name & " where id=@p0", Nothing, p_int_id)
            If dtt.Rows.Count = 0 Then Return
            For Each fld As FieldInfo In f_fld_campos()
                Dim obj_valor As Object = dtt.Rows(0)(f_str_columna(fld))
                If Not IsDBNull(obj_valor) Then fld.SetValue(Me, Convert.ChangeType(obj_valor, fld.FieldType))
            Next
        End Sub

        Private Function f_fld_campos() As IEnumerable(Of FieldInfo)
            Return Me.GetType().GetFields().Where(Function(fld) fld.Name.StartsWith("a_"))
        End Function

        ' a_int_id_bodega names the column id_bodega.
        Private Shared Function f_str_columna(ByVal p_fld As FieldInfo) As String
            Return p_fld.Name.Substring(6)
        End Function

        ''' <summary>Writes the fields back; answers "" when done, else the error's message.</summary>
        Public Function f_strActualizar(ByVal p_tx As DbTransaction) As String
            Dim lst_valores As New List(Of Object) From {a_int_id, m_int_id_usuario}
            Dim str_campos As String = ""
            For Each fld As FieldInfo In f_fld_campos()
                If fld.Name <> "a_int_id" Then
                    str_campos &= ", [" & f_str_columna(fld) & "]=@p" & lst_valores.Count
                    lst_valores.Add(fld.GetValue(Me))
                End If
            Next
            Try
                f_dtt_ejecutar("update " & Me.GetType().Name & " set id_usuario_modifico=@p1, fechaModificacion=datetime('now')" & str_campos & " where id=@p0", p_tx, lst_valores.ToArray())
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Rows of the view v_[tabla]: filter, order and fields are SQL given by the caller; empresa, when not
        ''' empty, limits the rows to that company.
        ''' </summary>
        Public Shared Function f_dtt_vista(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Dim str_sql As String = "select " & If(p_str_campos = "", "*", p_str_campos) & " from v_" & p_str_tabla & " where 1=1"
            If p_str_filtro <> "" Then str_sql &= " and (" & p_str_filtro & ")"
            If p_str_empresa <> "" Then str_sql &= " and empresa=@p0"
            If p_str_orden <> "" Then str_sql &= " order by " & p_str_orden
            Return f_dtt_ejecutar(str_sql, Nothing, p_str_empresa)
        End Function

        ''' <summary>Runs SQL whose values @p0, @p1... are given in order, on the transaction when there is one.</summary>
        Public Shared Function f_dtt_ejecutar(ByVal p_str_sql As String, ByVal p_tx As DbTransaction, ByVal ParamArray p_obj_valores() As Object) As DataTable
            Dim db As Database = DatabaseFactory.CreateDatabase("samm2008")
            Dim cmd As DbCommand = db.GetSqlStringCommand(p_str_sql)
            For int_i As Integer = 0 To p_obj_valores.Length - 1
                Dim prm As DbParameter = cmd.CreateParameter()
                prm.ParameterName = "@p" & int_i
                prm.Value = p_obj_valores(int_i)
                cmd.Parameters.Add(prm)
            Next
            Dim ds As DataSet = db.ExecuteDataSet(cmd, p_tx)
            Return If(ds.Tables.Count > 0, ds.Tables(0), New DataTable)
        End Function
    End Class

End Namespace
