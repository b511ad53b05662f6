Option Strict On
Option Explicit On


Partial Public Class forms_equ_inc_atendidosCampana

    '''<summary>
    '''griEquipos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents griEquipos As Global.samm_controles.controles_grilla
End Class
