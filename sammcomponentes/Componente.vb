''' <summary>
''' Base of the components that a form hosts: the form hands a component a parameter (s_establecerParametro) or a
''' record id (s_enlazar) and handles its Aceptar event.
''' </summary>
Public Class Componente
    Inherits UserControl

    Public Event Aceptar As CommandEventHandler

    ''' <summary>The record the component works on, kept across postbacks.</summary>
    Public Property a_int_idRegistro As Integer
        Get
            Return CInt(ViewState("a_int_idRegistro"))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idRegistro") = value
        End Set
    End Property

    Public Overridable Sub s_establecerParametro(ByVal p_str As String)
    End Sub

    Public Overridable Sub s_enlazar(ByVal p_id As Integer)
        a_int_idRegistro = p_id
    End Sub

    Protected Overridable Sub OnAceptar(ByVal e As CommandEventArgs)
        RaiseEvent Aceptar(Me, e)
    End Sub
End Class
