/*
 * Reads six string values from the application's appSettings configuration and caches each in a
 * static field on first access. Each property works the same way: it checks its own field for
 * null, reads the matching AppSettings key if needed, and returns the field. The fields are
 * static, so every caller in the application domain shares one cached value per key. A key that is
 * missing from configuration reads back as null, so that lookup is repeated on every access
 * instead of being cached.
 */
using System.Configuration;

namespace jalmenia.net.Web
{
	struct Settings
	{
		/// <summary>
		/// Each backing field below stays null until its property first finds a value, and null is
		/// what triggers a configuration lookup.
		/// </summary>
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
					// Any exception raised while reading configuration is discarded, leaving the
					// field null, so the property returns null and retries on its next call.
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
