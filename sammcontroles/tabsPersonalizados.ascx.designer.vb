Option Strict On
Option Explicit On


Partial Public Class controles_general_tabsPersonalizados

	'''<summary>
	'''Control tblTabs.
	'''</summary>
	'''<remarks>
	'''Campo generado automáticamente.
	'''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
	'''</remarks>
	Protected WithEvents tblTabs As Global.System.Web.UI.HtmlControls.HtmlTable

	'''<summary>
	'''Propiedad Profile.
	'''</summary>
	'''<remarks>
	'''Propiedad generada automáticamente.
	'''</remarks>
	Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
		Get
			Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
		End Get
	End Property

	'''<summary>
	'''Propiedad ApplicationInstance.
	'''</summary>
	'''<remarks>
	'''Propiedad generada automáticamente.
	'''</remarks>
	Protected ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
		Get
			Return Me.Context.ApplicationInstance
		End Get
	End Property
End Class
