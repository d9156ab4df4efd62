Namespace EmployeesCS

	Public Class _Default
		Inherits System.Web.UI.Page

		Protected EmployeesWebLoader As WebLoader

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
			If (EmployeesWebLoader Is Nothing) Then
				EmployeesWebLoader = New WebLoader
				EmployeesWebLoader.DebugLevel = 1
				EmployeesWebLoader.FormDatabaseName = Settings.ProjectName
				EmployeesWebLoader.WebLoaderUrl = Settings.WebLoaderUrl
				EmployeesWebLoader.FormWsdl = Settings.FormServer
				EmployeesWebLoader.FormWsdlOperation = "GetFormSwf"
				EmployeesWebLoader.FormSize = New System.Drawing.Size(554, 360)
				EmployeesWebLoader.FormName = "Employee"
				Me.Controls.Add(EmployeesWebLoader)
			End If
		End Sub

		Protected Overrides Sub OnInit(ByVal e As EventArgs)
			'
			' CODEGEN: This call is required by the ASP.NET Web Form Designer.
			'
			InitializeComponent()
			MyBase.OnInit(e)
		End Sub

		'''<summary>
		'''     Required method for Designer support - do not modify
		'''     the contents of this method with the code editor.
		'''</summary>
		Private Sub InitializeComponent()
			AddHandler Me.Load, AddressOf Me.Page_Load
		End Sub

	End Class
End Namespace
