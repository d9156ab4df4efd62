' Reads named appSettings values through ConfigurationSettings and caches each in a shared field,
' so every page and service in the application sees the same value after its first read. Each
' property repeats one pattern: check its field for Nothing, read the key, store the result and
' return it.
Imports Microsoft.VisualBasic
Imports System
Imports System.Configuration

Friend Class Settings

    Private Shared _ProjectPath As String
    Public Shared ReadOnly Property ProjectPath() As String
        Get
            ' A missing key leaves the field Nothing, so the lookup repeats on each call until the
            ' key exists; an empty string is cached like any other value.
            If _ProjectPath Is Nothing Then
                ' Any exception from the configuration read is swallowed, leaving the field
                ' Nothing and the property returning Nothing.
                Try
                    _ProjectPath = ConfigurationSettings.AppSettings("ProjectPath")
                Catch
                End Try
            End If

            Return _ProjectPath
        End Get
    End Property

    Private Shared _ImagePathAbsolute As String
    Public Shared ReadOnly Property ImagePathAbsolute() As String
        Get
            If _ImagePathAbsolute Is Nothing Then
                Try
                    _ImagePathAbsolute = ConfigurationSettings.AppSettings("ImagePathAbsolute")
                Catch
                End Try
            End If

            Return _ImagePathAbsolute
        End Get
    End Property

    Private Shared _ImagePathRelative As String
    Public Shared ReadOnly Property ImagePathRelative() As String
        Get
            If _ImagePathRelative Is Nothing Then
                Try
                    _ImagePathRelative = ConfigurationSettings.AppSettings("ImagePathRelative")
                Catch
                End Try
            End If

            Return _ImagePathRelative
        End Get
    End Property

    Private Shared _ProjectName As String
    ''' <summary>
    ''' The page uses this both as the project looked up in the form server and as the database name
    ''' handed to the loader.
    ''' </summary>
    Public Shared ReadOnly Property ProjectName() As String
        Get
            If _ProjectName Is Nothing Then
                Try
                    _ProjectName = ConfigurationSettings.AppSettings("ProjectName")
                Catch
                End Try
            End If

            Return _ProjectName
        End Get
    End Property

    Private Shared _WebLoaderUrl As String
    Public Shared ReadOnly Property WebLoaderUrl() As String
        Get
            If _WebLoaderUrl Is Nothing Then
                Try
                    _WebLoaderUrl = ConfigurationSettings.AppSettings("WebLoaderUrl")
                Catch
                End Try
            End If

            Return _WebLoaderUrl
        End Get
    End Property

    Private Shared _FormServer As String
    ''' <summary>
    ''' Passed to WebLoader.FormWsdl; a Nothing value there makes WebLoader fall back to its own
    ''' default path.
    ''' </summary>
    Public Shared ReadOnly Property FormServer() As String
        Get
            If _FormServer Is Nothing Then
                Try
                    _FormServer = ConfigurationSettings.AppSettings("FormServer")
                Catch
                End Try
            End If

            Return _FormServer
        End Get
    End Property
End Class
