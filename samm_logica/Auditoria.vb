Public Class Auditoria

    ''' <summary>
    ''' The audited table's rows for one operation: 0 additions (never modified), 1 edits (modified, active),
    ''' 2 deletions (inactive); the filter is SQL on the table's view; desc, when given, puts the newest first.
    ''' Columns tabla, tipoOperacion and tablaconsulta are left for the caller to fill.
    ''' </summary>
    Public Shared Function f_dtt_obtenerResultados(ByVal p_str_filtro As String, ByVal p_str_tabla As String, ByVal p_int_operacion As Integer, ByVal p_str_desc As String) As DataTable
        Dim str_campo As String = registroBase.f_dtt_ejecutar("select campoPrincipal from tablas where tabla=@p0", Nothing, p_str_tabla).Rows(0)(0)
        Dim str_condicion As String = {"t.fechaModificacion is null and t.active=1", "t.fechaModificacion is not null and t.active=1", "t.active=0"}(p_int_operacion)
        Dim dtt_datos As DataTable = registroBase.f_dtt_ejecutar("select t.id as id_tabla, t.[" & str_campo & "] as campoPrincipal, t.fechaCreacion, t.fechaModificacion, " &
            "uc.nombre as usuarioCreo, um.nombre as usuarioModifico, t.active, t.id_usuario_creo, t.id_usuario_modifico " &
            "from (select * from v_" & p_str_tabla & If(p_str_filtro <> "", " where " & p_str_filtro, "") & ") t " &
            "left join seg_usuario uc on uc.id=t.id_usuario_creo left join seg_usuario um on um.id=t.id_usuario_modifico " &
            "where " & str_condicion & " order by " & If(p_int_operacion = 0, "t.fechaCreacion", "t.fechaModificacion") & If(p_str_desc <> "", " desc", ""), Nothing)

        Dim dtt As New DataTable
        For Each str_columna As String In {"tabla", "tipoOperacion", "tablaconsulta", "campoPrincipal", "usuarioCreo", "usuarioModifico"}
            dtt.Columns.Add(str_columna, GetType(String))
        Next
        For Each str_columna As String In {"id_tabla", "id_usuario_creo", "id_usuario_modifico"}
            dtt.Columns.Add(str_columna, GetType(Integer))
        Next
        dtt.Columns.Add("fechaCreacion", GetType(DateTime))
        dtt.Columns.Add("fechaModificacion", GetType(DateTime))
        dtt.Columns.Add("active", GetType(Boolean))
        dtt.Load(dtt_datos.CreateDataReader())
        Return dtt
    End Function

    ''' <summary>The open sessions, with the user's name.</summary>
    Public Shared Function f_dttsesionesActivas() As DataTable
        Return registroBase.f_dtt_ejecutar("select s.id, u.nombre as usuario, s.fechaCreacion as inicio from seg_sesion s left join seg_usuario u on u.id=s.id_usuario where s.active=1 order by s.fechaCreacion", Nothing)
    End Function

End Class
