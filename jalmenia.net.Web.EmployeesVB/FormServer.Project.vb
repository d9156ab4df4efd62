Imports System.IO
Imports System.Web
Imports System.Web.Caching
Imports jalmenia.net.FormDatabase

Partial Public Class FormServer
	''' <summary>
	''' Gets the project from the cache, else loads it from Settings.ProjectPath (relative to the
	''' site's root folder) and caches it. Nothing for an unknown project.
	''' </summary>
	Public Function GetProject(ByVal projectName As String) As IProject
		Dim key As String = "Project_" & projectName
		Dim project As IProject = TryCast(HttpContext.Current.Cache.Get(key), IProject)
		If project Is Nothing Then
			project = Global.jalmenia.net.FormDatabase.Project.Load(Path.Combine(HttpRuntime.AppDomainAppPath, Settings.ProjectPath), projectName)
			If Not (project Is Nothing) Then
				HttpContext.Current.Cache.Insert(key, project, Nothing, DateTime.Now.AddMinutes(60), TimeSpan.Zero, _
				   CacheItemPriority.High, AddressOf RemovedCallback)
			End If
		End If
		Return project
	End Function
End Class
