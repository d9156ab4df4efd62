/*
 * Renders an object element with a nested embed element that loads WebLoader.swf and passes it the
 * form connection settings in the movie URL's query string. Most string properties fall back to a
 * fixed default when unset, so Render can always build a complete URL. Render escapes each value
 * for the URL, then escapes the whole URL for an attribute. It uses that one string for both the
 * movie param and the embed src. Width and height come from FormSize for both elements.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace jalmenia.net.Web
{
	public class WebLoader : System.Web.UI.HtmlControls.HtmlGenericControl
	{
		private int _DebugLevel;
		private string _FormName;
		private string _FormPassword;
		private string _FormWsdl;
		private string _FormWsdlOperation;
		private string _FormDatabaseName;
		private string _WebLoaderUrl;
		/// <summary>
		/// Defaults to Size.Empty, so both width and height render as 0 unless the page sets this.
		/// </summary>
		private System.Drawing.Size _FormSize;

		public int DebugLevel
		{
			get
			{
				return _DebugLevel;
			}
			set
			{
				_DebugLevel = value;
			}
		}

		public string FormName
		{
			get 
			{
				if (_FormName == null)
				{
					// Returned only when unset; assigning null later also brings back this
					// default.
					return "none";
				}
				return _FormName;
			}
			set
			{
				_FormName = value;
			}
		}
		[Description("Gets or Sets a value for FormPassword.")]
		[Browsable(true)]
		public string FormPassword
		{
			get
			{
				return _FormPassword;
			}
			set
			{
				_FormPassword = value;
			}
		}

		public string FormWsdl
		{
			get
			{
				if (_FormWsdl == null)
				{
					return @"/FormServer/FormServer.asmx";
				}
				return _FormWsdl;
			}
			set
			{
				_FormWsdl = value;
			}
		}

		public string FormWsdlOperation
		{
			get
			{
				if (_FormWsdlOperation == null)
				{
					return @"GetFormSwf";
				}
				return _FormWsdlOperation;
			}
			set
			{
				_FormWsdlOperation = value;
			}
		}

		public string FormDatabaseName
		{
			get
			{
				if (_FormDatabaseName == null)
				{
					return @"jalmenia.net";
				}
				return _FormDatabaseName;
			}
			set
			{
				_FormDatabaseName = value;
			}
		}

		public string WebLoaderUrl
		{
			get
			{
				if (_WebLoaderUrl == null)
				{
					// Prepended directly to WebLoader.swf with no separator, so a non-empty value
					// needs its trailing slash; for example "/swf/" yields "/swf/WebLoader.swf",
					// while the empty default keeps the movie relative to the page.
					return string.Empty;
				}
				return _WebLoaderUrl;
			}
			set
			{
				_WebLoaderUrl = value;
			}
		}

		public System.Drawing.Size FormSize
		{
			get
			{
				return _FormSize;
			}
			set
			{
				_FormSize = value;
			}
		}

		/// <summary>
		/// Escapes one query-string value so that characters like space or ampersand cannot split
		/// the URL; for example "a b&amp;c" becomes "a%20b%26c". Null becomes an empty value.
		/// </summary>
		private static string QueryValue(string value)
		{
			return value == null ? string.Empty : Uri.EscapeDataString(value);
		}

		/// <summary>
		/// Makes a value safe inside a single-quoted attribute. The extra Replace makes sure any
		/// apostrophe becomes &amp;#39;, because every attribute here is written in single quotes.
		/// </summary>
		private static string AttributeValue(string value)
		{
			return value == null ? string.Empty : HttpUtility.HtmlAttributeEncode(value).Replace("'", "&#39;");
		}

		protected override void Render(HtmlTextWriter writer)
		{
			// The URL is escaped twice, first per value and then as a whole. For example, the
			// separator in "&formName=x" is written as "&amp;formName=x" in the markup, and the
			// browser decodes it back before requesting the movie.
			string movie = AttributeValue(WebLoaderUrl + "WebLoader.swf"
				+ String.Format("?formWSDL={0}", QueryValue(FormWsdl))
				+ String.Format("&formWSDLOperation={0}", QueryValue(FormWsdlOperation))
				+ String.Format("&formDatabaseName={0}", QueryValue(FormDatabaseName))
				+ String.Format("&formName={0}", QueryValue(FormName))
				+ String.Format("&formPWD={0}", QueryValue(FormPassword))
				+ String.Format("&debugLevel={0}", _DebugLevel));
			writer.Write("<object id='WebLoader'");
			writer.Write(" classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000'");
			writer.Write(" codebase='http://fpdownload.macromedia.com/get/shockwave/cabs/flash/swflash.cab#version=7,0,0,0'");
			writer.Write(String.Format(" width='{0}'", _FormSize.Width));
			writer.Write(String.Format(" height='{0}'", _FormSize.Height));
			writer.Write(" id='WebLoader'");
			writer.Write(" align='left'>\n");

			// The object element reads the movie from this param, while the embed element below
			// reads the same string from src, so both elements load the same URL.
			writer.Write(String.Format("<param name='movie' value='{0}'/>\n", movie));
			writer.Write("<param name='allowScriptAccess' value='sameDomain' />\n");
			writer.Write("<param name='quality' value='BEST' />\n");
			writer.Write("<param name='FlashVars' value='Header.FormName=variableValue' />\n");
			writer.Write("<param name='FlashVars' value='Header.DataUniqueID=variableValue' />\n");
			writer.Write("<param name='scale' value='noscale' />\n");
			writer.Write("<param name='salign' value='lt' />\n");
			writer.Write("<param name='bgcolor' value='#ffffff' />\n");

			writer.Write(String.Format("<embed src='{0}'\n", movie));
			writer.Write(" quality='BEST'");
			writer.Write(" scale='noscale'");
			writer.Write(" salign='lt'");
			writer.Write(" bgcolor='#ffffff'");
			writer.Write(String.Format(" width='{0}'", _FormSize.Width));
			writer.Write(String.Format(" height='{0}'", _FormSize.Height));
			writer.Write(" name='WebLoader'");
			writer.Write(" align='middle'");
			writer.Write(" allowScriptAccess='sameDomain'");
			writer.Write(" type='application/x-shockwave-flash'");
			writer.Write(" pluginspage='http://www.macromedia.com/go/getflashplayer'/>\n");

			writer.Write("</object>");
		}
	}
}
