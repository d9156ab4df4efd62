Imports System.Web.Services
Imports jalmenia.net.FormDatabase

''' <summary>
''' Represents the jalmenia.net form server web service.
''' </summary>
Partial Public Class FormServer
    Inherits WebService

    ''' <summary>
    ''' Web method to get the formName layout as SWF code.
    ''' In the case of exceptions, or not found projects/forms a readable error message will be returned.
    ''' </summary>
    ''' <param name="projectName">The jalmenia.net project name.</param>
    ''' <param name="formName">The jalmenia.net form name.</param>
    ''' <returns>On succsess, returns the formName layout as SWF code. On any error, returns a readable error message.</returns>
    <WebMethod()> _
    Public Function GetFormSwf(ByVal projectName As String, ByVal formName As String) As String
        ' Errors come back as plain text in the same string as the SWF XML, never as SOAP
        ' faults, so callers can tell them apart only by content. For example, an unknown
        ' project "X" returns: can't find Project "X".
        Dim form As IForm
        Try
            Dim project As IProject = GetProject(projectName)
            If project IsNot Nothing Then
                form = project.GetForm(formName)
                If form IsNot Nothing Then
                    form.PreserveFormatting = True
                    Return form.SerializeToSwfXml(Nothing)
                End If
                Return String.Format("can't find Form ""{0}""", formName)
            Else
                Return String.Format("can't find Project ""{0}""", projectName)
            End If
        Catch ex As Exception
            ' The full exception goes only to the trace output; the caller gets just the
            ' generic message below.
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return String.Format("can't load Form ""{0}"" of Project ""{1}""", formName, projectName)
        End Try
    End Function

    ''' <summary>
    ''' Has the CacheItemRemovedCallback signature. Any removed value that implements
    ''' IDisposable is disposed, so it must not be used elsewhere once it leaves the cache.
    ''' </summary>
    Public Sub RemovedCallback(ByVal key As String, ByVal value As Object, ByVal cacheItemRemovedReason As System.Web.Caching.CacheItemRemovedReason)
        ' Dispose if object is disposable 
        If TypeOf value Is IDisposable Then
            Dim disposable As IDisposable = DirectCast(value, IDisposable)
            disposable.Dispose()
            disposable = Nothing
        End If
    End Sub
End Class
