Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Application-level event hooks for the service; the request, authentication and error
''' handlers are empty, so requests and unhandled errors go through the default ASP.NET pipeline
''' unchanged.
''' </summary>
Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

	'Required by the Component Designer
	Private components As System.ComponentModel.Container

	''' <summary>
	''' Only creates the components container through InitializeComponent.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

End Class
