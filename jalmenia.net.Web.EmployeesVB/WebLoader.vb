Imports System
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports System.Security

''' <summary>
''' Renders the HTML that embeds the WebLoader Flash movie and passes form settings to it as a query
''' string on the movie URL. The properties hold those settings, most falling back to defaults that
''' point at the FormServer service and its GetFormSwf method. Render writes them twice, once in an
''' object tag and once in a nested embed tag, so both plugin styles receive the same values. Render
''' is fully overridden, so the control's own tag, attributes and children are never written.
''' </summary>
Public Class WebLoader
	Inherits HtmlGenericControl

	Private _DebugLevel As Integer
	Private _FormName, _FormPassword As String
	Private _FormWsdl, _FormWsdlOperation As String
	Private _FormDatabaseName As String
	Private _WebLoaderUrl As String
	''' <summary>
	''' Defaults to Size.Empty, which renders a width and height of 0 unless FormSize is set.
	''' </summary>
	Private _FormSize As Size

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
			' Each defaulting getter returns its fallback only while the field is Nothing; an
			' empty string set explicitly is kept.
			Return CType(IIf(Not (_FormName Is Nothing), _FormName, "none"), String)
		End Get
		Set(ByVal Value As String)
			_FormName = Value
		End Set
	End Property

	Public Property FormPassword() As String
		Get
			' There is no default: a Nothing password is written by String.Format as an empty
			' formPWD value.
			Return _FormPassword
		End Get
		Set(ByVal Value As String)
			_FormPassword = Value
		End Set
	End Property

	Public Property FormWsdl() As String
		Get
			Return CType(IIf(Not (_FormWsdl Is Nothing), _FormWsdl, "/FormServer/FormServer.asmx"), String)
		End Get
		Set(ByVal Value As String)
			_FormWsdl = Value
		End Set
	End Property

	Public Property FormWsdlOperation() As String
		Get
			Return CType(IIf(Not (_FormWsdlOperation Is Nothing), _FormWsdlOperation, "GetFormSwf"), String)
		End Get
		Set(ByVal Value As String)
			_FormWsdlOperation = Value
		End Set
	End Property

	Public Property FormDatabaseName() As String
		Get
			Return CType(IIf(Not (_FormDatabaseName Is Nothing), _FormDatabaseName, "jalmenia.net"), String)
		End Get
		Set(ByVal Value As String)
			_FormDatabaseName = Value
		End Set
	End Property

	Public Property WebLoaderUrl() As String
		Get
			' The prefix is joined straight to WebLoader.swf, so a folder must end with a slash:
			' "/flash/" gives "/flash/WebLoader.swf", while an empty prefix leaves the movie
			' relative to the page.
			Return CType(IIf(Not (_WebLoaderUrl Is Nothing), _WebLoaderUrl, String.Empty), String)
		End Get
		Set(ByVal Value As String)
			_WebLoaderUrl = Value
		End Set
	End Property

	Public Property FormSize() As Size
		Get
			Return _FormSize
		End Get
		Set(ByVal Value As Size)
			_FormSize = Value
		End Set
	End Property

	Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
		writer.Write("<object id='WebLoader'")
		writer.Write(" classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000'")
		writer.Write(" codebase='http://fpdownload.macromedia.com/get/shockwave/cabs/flash/swflash.cab#version=7,0,0,0'")
		writer.Write(String.Format(" width='{0}'", _FormSize.Width))
		writer.Write(String.Format(" height='{0}'", _FormSize.Height))
		writer.Write(" id='WebLoader'")
		writer.Write(" align='left'>" + vbLf)
		' The query string on the movie URL carries the settings to the Flash client; the embed
		' tag below repeats it, so a change here must be made in both places.
		writer.Write(String.Format("<param name='movie' value='{0}WebLoader.swf", WebLoaderUrl))
		writer.Write(String.Format("?formWSDL={0}", FormWsdl))
		writer.Write(String.Format("&formWSDLOperation={0}", FormWsdlOperation))
		writer.Write(String.Format("&formDatabaseName={0}", FormDatabaseName))
		writer.Write(String.Format("&formName={0}", FormName))
		writer.Write(String.Format("&formPWD={0}", FormPassword))
		writer.Write(String.Format("&debugLevel={0}'/>" + vbLf, _DebugLevel))
		writer.Write("<param name='allowScriptAccess' value='sameDomain' />" + vbLf)
		writer.Write("<param name='quality' value='BEST' />" + vbLf)
		writer.Write("<param name='FlashVars' value='Header.FormName=variableValue' />" + vbLf)
		writer.Write("<param name='FlashVars' value='Header.DataUniqueID=variableValue' />" + vbLf)
		writer.Write("<param name='scale' value='noscale' />" + vbLf)
		writer.Write("<param name='salign' value='lt' />" + vbLf)
		writer.Write("<param name='bgcolor' value='#ffffff' />" + vbLf)
		' The embed tag serves browsers that ignore the object element and its classid, and
		' repeats the size, quality, scale and alignment settings as attributes of its own.
		writer.Write(String.Format("<embed src='{0}WebLoader.swf", WebLoaderUrl))
		writer.Write(String.Format("?formWSDL={0}", FormWsdl))
		writer.Write(String.Format("&formWSDLOperation={0}", FormWsdlOperation))
		writer.Write(String.Format("&formDatabaseName={0}", FormDatabaseName))
		writer.Write(String.Format("&formName={0}", FormName))
		writer.Write(String.Format("&formPWD={0}", FormPassword))
		writer.Write(String.Format("&debugLevel={0}'" + vbLf, _DebugLevel))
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
		writer.Write(" pluginspage='http://www.macromedia.com/go/getflashplayer'/>" + vbLf)
		writer.Write("</object>")
	End Sub
End Class
