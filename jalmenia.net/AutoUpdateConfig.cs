using System;
using System.Collections.Generic;

namespace jalmenia.net
{
	/// <summary>One file of the update list: its name in the program folder, its version and where to get it.</summary>
	public class UpdateFile
	{
		public string Name { get; set; }
		public Version Version { get; set; }
		public Uri Url { get; set; }
	}

	/// <summary>The settings and the outcome of an update check.</summary>
	public class AutoUpdateConfig
	{
		private readonly List<UpdateFile> _Updates = new List<UpdateFile>();

		public string ProxyURL { get; set; }
		public string LoginUserName { get; set; }
		public string LoginUserPass { get; set; }
		public bool ProxyEnabled { get; set; }
		/// <summary>Set once updates were downloaded: the program must restart to apply them.</summary>
		public bool RestartRequired { get; set; }
		/// <summary>The failure of the last check, or null.</summary>
		public Exception Exception { get; set; }
		/// <summary>The files of the update list that are newer than the program's.</summary>
		public List<UpdateFile> Updates { get { return _Updates; } }
	}
}
