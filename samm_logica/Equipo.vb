Public Class Equipo

    ''' <summary>
    ''' The equipment of a campaign: the attended ones, or the pending ones when asked; empresa, when not empty,
    ''' limits them to that company; the filter is SQL on the columns id, equipo, empresa, id_campana, atendido.
    ''' </summary>
    Public Shared Function f_dtt_equiposCampana(ByVal p_int_id_campana As Integer, ByVal p_bol_pendientes As Boolean, ByVal p_str_empresa As String, ByVal p_str_filtro As String) As DataTable
        Dim str_sql As String = "select id, equipo from (select e.id, e.equipo, e.empresa, ce.id_campana, ce.atendido from equ_campana_equipo ce " &
            "join equ_equipo e on e.id=ce.id_equipo where ce.active=1 and e.active=1) where id_campana=@p0 and atendido=@p1"
        If p_str_empresa <> "" Then str_sql &= " and empresa=@p2"
        If p_str_filtro <> "" Then str_sql &= " and (" & p_str_filtro & ")"
        Return registroBase.f_dtt_ejecutar(str_sql & " order by equipo", Nothing, p_int_id_campana, If(p_bol_pendientes, 0, 1), p_str_empresa)
    End Function

End Class
