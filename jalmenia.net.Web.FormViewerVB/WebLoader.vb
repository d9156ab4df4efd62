' Server control that renders a Flash object and embed pair for a loader movie, passing the form
' server address, operation, database name, form name, password and debug level in the movie URL's
' query string. The properties only store values. The getters for FormName, FormWsdl,
' FormWsdlOperation, FormDatabaseName and WebLoaderUrl substitute defaults when a value is unset.
' Render reads the properties only at output time, so they can be set at any point before
' rendering. FormSize sets the width and height of both the object and the embed.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class WebLoader
    Inherits System.Web.UI.HtmlControls.HtmlGenericControl

    Private _DebugLevel As Integer
    Private _FormName As String
    Private _FormPassword As String
    Private _FormWsdl As String
    Private _FormWsdlOperation As String
    Private _FormDatabaseName As String
    Private _WebLoaderUrl As String
    Private _FormSize As Size

#Region " Properties "

    Public Property DebugLevel() As Integer
        Get
            Return _DebugLevel
        End Get

        Set(ByVal Value As Integer)
            _DebugLevel = Value
        End Set
    End Property

    Public Property FormName() As String
        Get
            ' IIf returns Object, which is converted back to String here; with no name set, the
            ' movie receives formName=none.
            Return IIf((_FormName Is Nothing), "none", _FormName)
        End Get

        Set(ByVal Value As String)
            _FormName = Value
        End Set
    End Property

    ''' <summary>
    ''' No default is applied: if this is never set, Nothing formats as empty, giving formPWD= with
    ''' no value.
    ''' </summary>
    Public Property FormPassword() As String
        Get
            Return _FormPassword
        End Get

        Set(ByVal Value As String)
            _FormPassword = Value
        End Set
    End Property

    Public Property FormWsdl() As String
        Get
            Return IIf((_FormWsdl Is Nothing), "/FormServer/FormServer.asmx", _FormWsdl)
        End Get

        Set(ByVal Value As String)
            _FormWsdl = Value
        End Set
    End Property

    Public Property FormWsdlOperation() As String
        Get
            Return IIf((_FormWsdlOperation Is Nothing), "GetFormSwf", _FormWsdlOperation)
        End Get

        Set(ByVal Value As String)
            _FormWsdlOperation = Value
        End Set
    End Property

    Public Property FormDatabaseName() As String
        Get
            Return IIf((_FormDatabaseName Is Nothing), "jalmenia.net", _FormDatabaseName)
        End Get

        Set(ByVal Value As String)
            _FormDatabaseName = Value
        End Set
    End Property

    ''' <summary>
    ''' An unset URL yields an empty prefix, so the movie path becomes the relative WebLoader.swf.
    ''' </summary>
    Public Property WebLoaderUrl() As String
        Get
            Return IIf((_WebLoaderUrl Is Nothing), String.Empty, _WebLoaderUrl)
        End Get

        Set(ByVal Value As String)
            _WebLoaderUrl = Value
        End Set
    End Property

    ''' <summary>
    ''' The default Size is 0x0, so unless this is set, the object and embed render with a width and
    ''' height of 0.
    ''' </summary>
    Public Property FormSize() As Size
        Get
            Return _FormSize
        End Get

        Set(ByVal Value As Size)
            _FormSize = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Writes raw markup instead of the base element. The object carries the parameters for ActiveX
    ''' hosts, and the nested embed repeats them for plugin hosts. Any change to one query string
    ''' must therefore be made to both.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        writer.Write("<object id='WebLoader'")
        writer.Write(" classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000'")
        writer.Write(" codebase='http://fpdownload.macromedia.com/get/shockwave/cabs/flash/swflash.cab#version=7,0,0,0'")
        writer.Write(String.Format(" width='{0}'", _FormSize.Width))
        writer.Write(String.Format(" height='{0}'", _FormSize.Height))
        writer.Write(" id='WebLoader'")
        writer.Write(" align='left'>" & vbLf)

        ' Values are inserted verbatim. For example, with the default address and operation, form
        ' name F and debug level 1, the URL is
        ' WebLoader.swf?formWSDL=/FormServer/FormServer.asmx&formWSDLOperation=GetFormSwf&formDatabaseName=jalmenia.net&formName=F&formPWD=&debugLevel=1.
        writer.Write(String.Format("<param name='movie' value='{0}WebLoader.swf", WebLoaderUrl))
        writer.Write(String.Format("?formWSDL={0}", FormWsdl))
        writer.Write(String.Format("&formWSDLOperation={0}", FormWsdlOperation))
        writer.Write(String.Format("&formDatabaseName={0}", FormDatabaseName))
        writer.Write(String.Format("&formName={0}", FormName))
        writer.Write(String.Format("&formPWD={0}", FormPassword))
        ' Reads the field directly; the debug level is 0 if it was never set.
        writer.Write(String.Format("&debugLevel={0}'/>" & vbLf, _DebugLevel))

        writer.Write("<param name='allowScriptAccess' value='sameDomain' />" & vbLf)
        writer.Write("<param name='quality' value='BEST' />" & vbLf)
        writer.Write("<param name='FlashVars' value='Header.FormName=variableValue' />" & vbLf)
        writer.Write("<param name='FlashVars' value='Header.DataUniqueID=variableValue' />" & vbLf)
        writer.Write("<param name='scale' value='noscale' />" & vbLf)
        writer.Write("<param name='salign' value='lt' />" & vbLf)
        writer.Write("<param name='bgcolor' value='#ffffff' />" & vbLf)

        writer.Write(String.Format("<embed src='{0}WebLoader.swf", WebLoaderUrl))
        writer.Write(String.Format("?formWSDL={0}", FormWsdl))
        writer.Write(String.Format("&formWSDLOperation={0}", FormWsdlOperation))
        writer.Write(String.Format("&formDatabaseName={0}", FormDatabaseName))
        writer.Write(String.Format("&formName={0}", FormName))
        writer.Write(String.Format("&formPWD={0}", FormPassword))
        writer.Write(String.Format("&debugLevel={0}'" & vbLf, _DebugLevel))

        writer.Write(" quality='BEST'")
        writer.Write(" scale='noscale'")
        writer.Write(" salign='lt'")
        writer.Write(" bgcolor='#ffffff'")
        writer.Write(String.Format(" width='{0}'", _FormSize.Width))
        writer.Write(String.Format(" height='{0}'", _FormSize.Height))
        writer.Write(" name='WebLoader'")
        writer.Write(" align='middle'")
        writer.Write(" allowScriptAccess='sameDomain'")
        writer.Write(" type='application/x-shockwave-flash'")
        writer.Write(" pluginspage='http://www.macromedia.com/go/getflashplayer'/>" & vbLf)

        writer.Write("</object>")
    End Sub

End Class
