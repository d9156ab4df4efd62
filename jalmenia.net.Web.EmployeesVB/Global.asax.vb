Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Exposes several appSettings values as shared read-only properties, each read from configuration
''' on first access and kept in a shared field for later calls. FormServer takes its project name
''' and its own WSDL URL from here. The Global application class creates a component container and
''' defines the usual application and session event handlers, all with empty bodies.
''' </summary>
Class Settings
	
	''' <summary>
	''' Nothing means not yet read; a key missing from appSettings also reads as Nothing, so it is
	''' looked up again on every access. Each property below repeats this pattern.
	''' </summary>
	Shared _ProjectPath As String
	Shared Public ReadOnly Property ProjectPath() As String
		Get
			If _ProjectPath Is Nothing Then
				' Any configuration read error is swallowed, leaving the field Nothing and the
				' property returning Nothing.
				Try
					_ProjectPath = System.Configuration.ConfigurationSettings.AppSettings("ProjectPath")
				Catch
				End Try
			End If
			Return Settings._ProjectPath
		End Get
	End Property
	Shared _ImagePathAbsolute As String
	Shared Public ReadOnly Property ImagePathAbsolute() As String
		Get
			If _ImagePathAbsolute Is Nothing Then
				Try
					_ImagePathAbsolute = System.Configuration.ConfigurationSettings.AppSettings("ImagePathAbsolute")
				Catch
				End Try
			End If
			Return Settings._ImagePathAbsolute
		End Get
	End Property
	Shared _ImagePathRelative As String
	Shared Public ReadOnly Property ImagePathRelative() As String
		Get
			If _ImagePathRelative Is Nothing Then
				Try
					_ImagePathRelative = System.Configuration.ConfigurationSettings.AppSettings("ImagePathRelative")
				Catch
				End Try
			End If
			Return Settings._ImagePathRelative
		End Get
	End Property
	Shared _ProjectName As String
	Shared Public ReadOnly Property ProjectName() As String
		Get
			If _ProjectName Is Nothing Then
				Try
					_ProjectName = System.Configuration.ConfigurationSettings.AppSettings("ProjectName")
				Catch
				End Try
			End If
			Return Settings._ProjectName
		End Get
	End Property
	Shared _WebLoaderUrl As String
	Shared Public ReadOnly Property WebLoaderUrl() As String
		Get
			If _WebLoaderUrl Is Nothing Then
				Try
					_WebLoaderUrl = System.Configuration.ConfigurationSettings.AppSettings("WebLoaderUrl")
				Catch
				End Try
			End If
			Return Settings._WebLoaderUrl
		End Get
	End Property
	Shared _FormServer As String	
	''' <summary>
	''' GetFormSwf hands this URL to the Flash client as the WSDL for its GetEmployee callback.
	''' </summary>
	Shared Public ReadOnly Property FormServer() As String
		Get
			If _FormServer Is Nothing Then
				Try
					_FormServer = System.Configuration.ConfigurationSettings.AppSettings("FormServer")
				Catch
				End Try
			End If
			Return Settings._FormServer
		End Get
	End Property
End Class

Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

	''' <summary>
	''' InitializeComponent only creates an empty component container.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

	End Sub

	'Required by the Web Form Designer
	Private components As IContainer

	<System.Diagnostics.DebuggerStepThrough()> private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
	End Sub

#End Region

	''' <summary>
	''' ASP.NET binds these handlers by name; their bodies are empty, so no application or session
	''' event does any work.
	''' </summary>
	Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the application is started


	End Sub

	Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the session is started
	End Sub

	Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
		' Fires at the beginning of each request
	End Sub

	Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
		' Fires upon attempting to authenticate the use
	End Sub

	Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when an error occurs
	End Sub

	Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the session ends
	End Sub

	Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the application ends
	End Sub

End Class
