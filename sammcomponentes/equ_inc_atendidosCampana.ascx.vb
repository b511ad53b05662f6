' Each time the component is bound to an id, the base binding runs first and then griEquipos is
' refilled from samm_logica.Equipo.f_dtt_equiposCampana, using a_int_idRegistro and the current
' company.
Imports samm_controles
Partial Class forms_equ_inc_atendidosCampana
    Inherits Componente

    Public Overrides Sub s_enlazar(ByVal p_id As Integer)
        MyBase.s_enlazar(p_id)
        s_bindEquipos()
    End Sub
    Public Sub s_bindEquipos()
        With griEquipos
            .s_enlazar(samm_logica.Equipo.f_dtt_equiposCampana(a_int_idRegistro, False, samm_web.web.f_str_empresaActual("equ_campana"), ""), False)

        End With

    End Sub


End Class
