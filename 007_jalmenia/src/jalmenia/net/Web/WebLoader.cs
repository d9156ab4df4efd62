using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Drawing;

namespace jalmenia.net.Web
{
    public class WebLoader : HtmlGenericControl
    {
        private int _DebugLevel;
        private string _FormName;
        private string _FormPassword;
        private string _FormWsdl;
        private string _FormWsdlOperation;
        private string _FormDatabaseName;
        private string _WebLoaderUrl;
        private Size _FormSize;

        public int DebugLevel
        {
            get { return _DebugLevel; }
            set { _DebugLevel = value; }
        }
        public string FormName
        {
            get { return this._FormName ?? "none"; }
            set { _FormName = value; }
        }

        [System.ComponentModel.Description("Gets or Sets a value for FormPassword.")]
        [System.ComponentModel.Browsable(true)]
        public string FormPassword
        {
            get { return this._FormPassword; }
            set { _FormPassword = value; }
        }
        public string FormWsdl
        {
            get { return this._FormWsdl ?? "/FormServer/FormServer.asmx"; }
            set { _FormWsdl = value; }
        }
        public string FormWsdlOperation
        {
            get { return this._FormWsdlOperation ?? "GetFormSwf"; }
            set { _FormWsdlOperation = value; }
        }
        public string FormDatabaseName
        {
            get { return this._FormDatabaseName ?? "jalmenia.net"; }
            set { _FormDatabaseName = value; }
        }
        public string WebLoaderUrl
        {
            get { return this._WebLoaderUrl ?? string.Empty; }
            set { _WebLoaderUrl = value; }
        }
        public Size FormSize
        {
            get { return this._FormSize; }
            set { _FormSize = value; }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write("<object id='WebLoader'");
            writer.Write(" classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000'");
            writer.Write(" codebase='http://fpdownload.macromedia.com/get/shockwave/cabs/flash/swflash.cab#version=7,0,0,0'");
            writer.Write(string.Format(" width='{0}'", this._FormSize.Width));
            writer.Write(string.Format(" height='{0}'", this._FormSize.Height));
            writer.Write(" id='WebLoader'");
            writer.Write(" align='left'>\n");
            writer.Write(string.Format("<param name='movie' value='{0}WebLoader.swf", this.WebLoaderUrl));
            writer.Write(string.Format("?formWSDL={0}", FormWsdl));
            writer.Write(string.Format("&formWSDLOperation={0}", this.FormWsdlOperation));
            writer.Write(string.Format("&formDatabaseName={0}", this.FormDatabaseName));
            writer.Write(string.Format("&formName={0}", this.FormName));
            writer.Write(string.Format("&formPWD={0}", this.FormPassword));
            writer.Write(string.Format("&debugLevel={0}'/>\n", DebugLevel));
            writer.Write("<param name='allowScriptAccess' value='sameDomain' />\n");
            writer.Write("<param name='quality' value='BEST' />\n");
            writer.Write("<param name='FlashVars' value='Header.FormName=variableValue' />\n");
            writer.Write("<param name='FlashVars' value='Header.DataUniqueID=variableValue' />\n");
            writer.Write("<param name='scale' value='noscale' />\n");
            writer.Write("<param name='salign' value='lt' />\n");
            writer.Write("<param name='bgcolor' value='#ffffff' />\n");
            writer.Write(string.Format("<embed src='{0}WebLoader.swf", this.WebLoaderUrl));
            writer.Write(string.Format("?formWSDL={0}", this.FormWsdl));
            writer.Write(string.Format("&formWSDLOperation={0}", this.FormWsdlOperation));
            writer.Write(string.Format("&formDatabaseName={0}", this.FormDatabaseName));
            writer.Write(string.Format("&formName={0}", this.FormName));
            writer.Write(string.Format("&formPWD={0}", this.FormPassword));
            writer.Write(string.Format("&debugLevel={0}'\n", DebugLevel));
            writer.Write(" quality='BEST'");
            writer.Write(" scale='noscale'");
            writer.Write(" salign='lt'");
            writer.Write(" bgcolor='#ffffff'");
            writer.Write(string.Format(" width='{0}'", this._FormSize.Width));
            writer.Write(string.Format(" height='{0}'", this._FormSize.Height));
            writer.Write(" name='WebLoader'");
            writer.Write(" align='middle'");
            writer.Write(" allowScriptAccess='sameDomain'");
            writer.Write(" type='application/x-shockwave-flash'");
            writer.Write(" pluginspage='http://www.macromedia.com/go/getflashplayer'/>\n");
            writer.Write("</object>");
        }
    }
}
