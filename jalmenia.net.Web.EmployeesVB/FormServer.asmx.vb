Imports System.Web
Imports System.Web.Services
Imports System.Web.HttpApplication
Imports System.Web.Caching
Imports System.IO

Imports jalmenia.net.FormDatabase
Imports jalmenia.net.Sample

Partial Public Class FormServer
	Inherits System.Web.Services.WebService

	''' <summary>
	''' Serves forms as SWF XML strings to a Flash client and answers its follow-up calls.
	''' GetFormSwf builds a whole form; for the three employee forms it fills the employee list,
	''' shows employee 1 and points the form's loader event at GetEmployee, passing database name,
	''' form name and DataUniqueID. GetValues answers a list selection or a language change, and
	''' GetEmployee returns one employee's data only. Employee data comes from GetSampleData, which
	''' keeps one parsed SampleData in the ASP.NET cache for an hour.
	''' </summary>
	<WebMethod()> Public Function GetFormSwf(ByVal projectName As String, ByVal formName As String) As String
		Try
			Dim project As IProject = GetProject(projectName)

			If Not (project Is Nothing) Then
				Dim form As IForm = project.GetForm(formName)
				If Not (form Is Nothing) Then
					' the other forms use a auto layour function
					' this means, that if this forms are loaded, some 
					' components are substitued with other component to
					' have a better layout 
					' Because this first form does not use the substitution
					' of components, the original positions and sizes of the
					' components are retained.
					Select Case formName
						' Only these three language variants are bound to employee data; any other
						' form is serialized without data and with its formatting preserved.
						Case "Employee", "EmployeeD", "EmployeeE"
							form.PreserveFormatting = False
							Dim employee As Employee = Nothing
							Dim employeeData As Sample.SampleData = GetSampleData()
							If Not (employeeData Is Nothing) Then
								Dim employeeNames As ArrayList = New ArrayList
								' Names are listed in the order Employees.Values enumerates them;
								' GetValues later maps a selected name back to its employee by
								' FullName.
								For Each currentEmployee As Employee In employeeData.Employees.Values
									employeeNames.Add(currentEmployee.FullName)
								Next
								form.SetComponentValue("lstEmployees", "Items", employeeNames)
								' Employee 1 is shown first, which is why DataUniqueID is set to
								' "1" below; if it is missing, employee stays Nothing.
								employee = employeeData.GetEmployee(1)
							End If

							' Without sample data or employee 1 the form goes out without values.
							If Not (employee Is Nothing) Then
								' Language follows the form variant: EmployeeD gives German,
								' EmployeeE gives Spanish and Employee gives English.
								If formName = "EmployeeD" Then
									employee.Language = "German"
								Else
									If formName = "EmployeeE" Then
										employee.Language = "Spanish"
									Else
										employee.Language = "English"
									End If
								End If
							End If

							form.DataUniqueID = "1"

							form.WebLoaderEvent.WsdlUrl = Settings.FormServer
							form.WebLoaderEvent.Operation = "GetEmployee"
							form.WebLoaderEvent.ClearParameters()
							form.WebLoaderEvent.AddParameter(WebLoaderParameterType.DatabaseName)
							form.WebLoaderEvent.AddParameter(WebLoaderParameterType.FormName)
							form.WebLoaderEvent.AddParameter(WebLoaderParameterType.DataUniqueID)

							Return form.SerializeToSwfXml(employee)
						Case Else
							form.PreserveFormatting = True

							Dim xmlString As String = form.SerializeToSwfXml(Nothing)

							Return xmlString
					End Select
				Else
					Return String.Format("can't find Form ""{0}""", formName)
				End If
			Else
				Return String.Format("can't find Project ""{0}""", projectName)
			End If
		Catch ex As Exception
			Return String.Format("Message = {0}" & vbLf & "StackTrace = {1}", ex.Message, ex.StackTrace)
		End Try
	End Function

	''' <summary>
	''' componentName is the control that fired, value is its new value and dataUniqueID is the
	''' record now shown. There is no Try block here, so an exception reaches the caller as a web
	''' service fault.
	''' </summary>
	<WebMethod()> Public Function GetValues(ByVal formDatabase As String, ByVal componentName As String, ByVal value As String, ByVal formName As String, ByVal dataUniqueID As String) As String
		Dim project As IProject = GetProject(Settings.ProjectName)
		Dim employeeData As Sample.SampleData = GetSampleData()

		Select Case componentName
			Case "lstEmployees"
				If Not (project Is Nothing) AndAlso Not (employeeData Is Nothing) Then
					Dim form As IForm = project.GetForm(formName)
					If Not (form Is Nothing) Then
						For Each currentEmployee As Employee In employeeData.Employees.Values
							' The first employee whose FullName equals the selected text wins, so
							' later employees with the same name are never reached; if no name
							' matches, the loop ends and the fallback text is returned.
							If value = currentEmployee.FullName Then
								If form.Name = "EmployeeD" Then
									currentEmployee.Language = "German"
								Else
									If form.Name = "EmployeeE" Then
										currentEmployee.Language = "Spanish"
									Else
										currentEmployee.Language = "English"
									End If
								End If
								form.DataUniqueID = currentEmployee.EmployeeID.ToString()
								Return form.SerializeDataSourceToSwfXml(currentEmployee)
							End If
						Next
					Else
						Return "form == null"
					End If
				Else
					Return "project == null + database == null"
				End If
			Case "cboLanguage"
				If Not (project Is Nothing) AndAlso Not (employeeData Is Nothing) Then
					Dim form As IForm = Nothing
					' find form from project
					Select Case value
						Case "English"
							form = project.GetForm("Employee")
						Case "Spanish"
							form = project.GetForm("EmployeeE")
						Case "German"
							form = project.GetForm("EmployeeD")
					End Select

					If Not (form Is Nothing) Then
						' insert value to ListBox
						Dim employeeNames As ArrayList = New ArrayList
						For Each currentEmployee As Employee In employeeData.Employees.Values
							employeeNames.Add(currentEmployee.FullName)
						Next
						form.SetComponentValue("lstEmployees", "Items", employeeNames)

						' set component value from form
						Dim employee As Employee = employeeData.GetEmployee(Int32.Parse(dataUniqueID))
						If Not (employee Is Nothing) Then
							form.DataUniqueID = dataUniqueID
							If form.Name = "EmployeeD" Then
								employee.Language = "German"
							Else
								If form.Name = "EmployeeE" Then
									employee.Language = "Spanish"
								Else
									employee.Language = "English"
								End If
							End If
							Return form.SerializeToSwfXml(employee)
						Else
							Return form.SerializeToSwfXml(employee)
						End If
					Else
						Return String.Format("The form for the Language {0}" & vbLf & "is not in the FormDatabase", value)
					End If
				Else
					Return "project == null and sampleData == null"
				End If
			Case Else
				Return String.Format("componentName = {0}" & vbLf & "value = {1}", componentName, value)
		End Select

		' Reached only when lstEmployees finds no employee with the selected name.
		Return "No component the the Name fount"
	End Function

	''' <summary>
	''' This is the operation the loader event set up in GetFormSwf names; for the three employee
	''' forms it returns only one employee's data source.
	''' </summary>
	<WebMethod()> Public Function GetEmployee(ByVal databaseName As String, ByVal formName As String, ByVal dataUniqueID As String) As String
		Try
			Dim project As IProject = GetProject(Settings.ProjectName)

			If Not (project Is Nothing) Then
				Dim form As IForm = project.GetForm(formName)
				If Not (form Is Nothing) Then
					Select Case formName
						Case "Employee", "EmployeeD", "EmployeeE"
							form.PreserveFormatting = False
							Dim employee As Employee = Nothing
							Dim employeeData As Sample.SampleData = GetSampleData()
							If Not (employeeData Is Nothing) Then
								' Convert.ToInt32 turns Nothing into 0 but throws on non-numeric
								' text, which the Catch below turns into a message.
								employee = employeeData.GetEmployee(Convert.ToInt32(dataUniqueID))

								If Not (employee Is Nothing) Then
									If formName = "EmployeeD" Then
										employee.Language = "German"
									Else
										If formName = "EmployeeE" Then
											employee.Language = "Spanish"
										Else
											employee.Language = "English"
										End If
									End If
									Return form.SerializeDataSourceToSwfXml(employee)
								Else
									Return (String.Format("Employee with ID {0} could not be found", dataUniqueID))
								End If
							Else
								Return "There is not Sample Data"
							End If
					End Select
				Else
					Return String.Format("can't find Form ""{0}""" & vbCr & "in database ""{1}""", formName, databaseName)
				End If
			Else
				Return String.Format("can't find Project ""{0}""", databaseName)
			End If
		Catch ex As Exception
			Return String.Format("Message = {0}" & vbLf & "StackTrace = {1}", ex.Message, ex.StackTrace)
		End Try
		' Reached when the form exists but is not one of the three employee forms, because that
		' Select has no Case Else.
		Return "Could not execute method"
	End Function

	''' <summary>
	''' Reuses the cached copy when present; otherwise reads Employees.XML from the site's write
	''' folder and caches it. Returns Nothing when the file is absent or any step throws.
	''' </summary>
	Private Function GetSampleData() As Sample.SampleData
		Try
			Dim sampleData As SampleData = Nothing
			Dim dataPath As String = Server.MapPath("~/write")
			Try
				' A cache miss gives Nothing; the empty Catch also turns a failed cast into a
				' miss, so the file is read again.
				sampleData = DirectCast(HttpContext.Current.Cache.Get("SampleData"), SampleData)
			Catch
			End Try
			If Not (sampleData Is Nothing) Then
				Return sampleData
			End If
			If sampleData Is Nothing Then
				Dim fiFile As FileInfo = New FileInfo(dataPath & "\Employees.XML")
				If fiFile.Exists Then
					sampleData = New SampleData
					sampleData.ReadEmployees(fiFile.FullName)

					Dim onRemoved As New CacheItemRemovedCallback(AddressOf RemovedCallback)

					' The entry expires 60 minutes after loading, with no sliding expiry, so the
					' file is reread about hourly even under steady use. Concurrent misses may
					' each read the file, and the last Insert wins.
					HttpContext.Current.Cache.Insert("SampleData", sampleData, Nothing, DateTime.Now.AddMinutes(60), TimeSpan.Zero, _
					   CacheItemPriority.High, onRemoved)

					Return sampleData
				End If
				Return Nothing
			End If
		Catch
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Runs when the cached SampleData leaves the cache for any reason, and disposes it if it
	''' implements IDisposable.
	''' </summary>
	Public Sub RemovedCallback(ByVal key As String, ByVal value As Object, ByVal cacheItemRemovedReason As CacheItemRemovedReason)
		Dim resource As IDisposable
		If TypeOf value Is IDisposable Then
			resource = DirectCast(value, IDisposable)
			resource.Dispose()
			resource = Nothing
		End If
	End Sub
End Class
