using System.Configuration;

namespace jalmenia.net.Web
{
    struct Settings
    {
        private static string _ProjectPath;
        private static string _ImagePathAbsolute;
        private static string _ImagePathRelative;
        private static string _WebLoaderUrl;
        private static string _ProjectName;
        private static string _FormServer;

        public static string ProjectPath
        {
            get
            {
                if (_ProjectPath == null)
                {
                    try
                    {
                        _ProjectPath = ConfigurationSettings.AppSettings["ProjectPath"];
                    }
                    catch
                    {
                    }
                }
                return _ProjectPath;
            }
        }
        public static string ImagePathAbsolute
        {
            get
            {
                if (_ImagePathAbsolute == null)
                {
                    try
                    {
                        _ImagePathAbsolute = ConfigurationSettings.AppSettings["ImagePathAbsolute"];
                    }
                    catch
                    {
                    }
                }
                return _ImagePathAbsolute;
            }
        }
        public static string ImagePathRelative
        {
            get
            {
                if (_ImagePathRelative == null)
                {
                    try
                    {
                        _ImagePathRelative = ConfigurationSettings.AppSettings["ImagePathRelative"];
                    }
                    catch
                    {
                    }
                }
                return _ImagePathRelative;
            }
        }
        public static string ProjectName
        {
            get
            {
                if (_ProjectName == null)
                {
                    try
                    {
                        _ProjectName = ConfigurationSettings.AppSettings["ProjectName"];
                    }
                    catch
                    {
                    }
                }
                return _ProjectName;
            }
        }
        public static string WebLoaderUrl
        {
            get
            {
                if (_WebLoaderUrl == null)
                {
                    try
                    {
                        _WebLoaderUrl = ConfigurationSettings.AppSettings["WebLoaderUrl"];
                    }
                    catch
                    {
                    }
                }
                return _WebLoaderUrl;
            }
        }
        public static string FormServer
        {
            get
            {
                if (_FormServer == null)
                {
                    try
                    {
                        _FormServer = ConfigurationSettings.AppSettings["FormServer"];
                    }
                    catch
                    {
                    }
                }
                return _FormServer;
            }
        }
    }
}
