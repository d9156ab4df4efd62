using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Xml;

namespace jalmenia.net
{
	/// <summary>
	/// Checks an update list for files newer than the program's and applies downloaded updates after the
	/// program has ended. The update list is plain XML:
	/// &lt;Updates&gt;&lt;File Name="jalmenia.net.exe" Version="1.2.0.0" Url="files/jalmenia.net.exe" /&gt;...&lt;/Updates&gt;
	/// where Url may be relative to the list's own URL.
	/// </summary>
	public class AutoUpdater : IDisposable
	{
		private static readonly string ProgramFolder = AppDomain.CurrentDomain.BaseDirectory;
		private static readonly bool OnWindows = Path.DirectorySeparatorChar == '\\';

		/// <summary>Raised, on a background thread, once TryAutoUpdate has finished.</summary>
		public static event EventHandler UpdatesAvailable;

		/// <summary>The folder that downloaded updates go to, in the program folder.</summary>
		public static readonly string UpdateFolder = Path.Combine(ProgramFolder, "update");

		/// <summary>The wait script that applies an update, in the program folder.</summary>
		public static readonly string WaitBatName = Path.Combine(ProgramFolder, OnWindows ? "wait.bat" : "wait.sh");

		public AutoUpdater(AutoUpdateConfig autoUpdateConfig)
		{
			AutoUpdateConfig = autoUpdateConfig;
		}

		public string ConfigURL { get; set; }
		public string LatestConfigChanges { get; set; }
		public int AvailableUpdates { get; private set; }
		public AutoUpdateConfig AutoUpdateConfig { get; private set; }

		/// <summary>A web client that goes through the configured proxy, or straight when none is enabled.</summary>
		internal static WebClient CreateWebClient(AutoUpdateConfig config)
		{
			WebClient client = new WebClient();
			if (config.ProxyEnabled && !string.IsNullOrEmpty(config.ProxyURL))
			{
				WebProxy proxy = new WebProxy(config.ProxyURL);
				proxy.Credentials = new NetworkCredential(config.LoginUserName, config.LoginUserPass);
				client.Proxy = proxy;
			}
			else
			{
				client.Proxy = null;
			}
			return client;
		}

		/// <summary>
		/// Downloads the update list on a background thread, counts the files newer than the program's
		/// and raises UpdatesAvailable; a failure is kept in AutoUpdateConfig.Exception.
		/// </summary>
		public void TryAutoUpdate()
		{
			Thread thread = new Thread(CheckUpdates);
			thread.IsBackground = true;
			thread.Start();
		}

		private void CheckUpdates()
		{
			AvailableUpdates = 0;
			AutoUpdateConfig.Exception = null;
			AutoUpdateConfig.Updates.Clear();
			try
			{
				XmlDocument list = new XmlDocument();
				list.XmlResolver = null;
				using (WebClient client = CreateWebClient(AutoUpdateConfig))
				{
					list.LoadXml(client.DownloadString(ConfigURL));
				}
				foreach (XmlElement file in list.DocumentElement.SelectNodes("File"))
				{
					UpdateFile update = new UpdateFile();
					update.Name = Path.GetFileName(file.GetAttribute("Name"));
					update.Version = new Version(file.GetAttribute("Version"));
					update.Url = new Uri(new Uri(ConfigURL), file.GetAttribute("Url"));
					Version installed = InstalledVersion(Path.Combine(ProgramFolder, update.Name));
					if (installed == null || update.Version > installed)
					{
						AutoUpdateConfig.Updates.Add(update);
					}
				}
				AvailableUpdates = AutoUpdateConfig.Updates.Count;
			}
			catch (Exception e)
			{
				AutoUpdateConfig.Exception = e;
			}
			if (UpdatesAvailable != null)
			{
				UpdatesAvailable(this, EventArgs.Empty);
			}
		}

		/// <summary>The version of the program's file of that name, or null when there is no such file.</summary>
		private static Version InstalledVersion(string fileName)
		{
			if (!File.Exists(fileName))
			{
				return null;
			}
			try
			{
				return AssemblyName.GetAssemblyName(fileName).Version;
			}
			catch (BadImageFormatException)
			{
				FileVersionInfo info = FileVersionInfo.GetVersionInfo(fileName);
				return new Version(info.FileMajorPart, info.FileMinorPart, info.FileBuildPart, info.FilePrivatePart);
			}
		}

		/// <summary>
		/// Writes the wait script and returns its path. Started with a process id and a mutex token, it
		/// waits through jalmenia.net.PostUpdate.exe until that process has ended, copies the files the
		/// update replaces into targetFolder/Backup, copies updateFolder into targetFolder, removes
		/// updateFolder and starts appName again. Relative folders are taken from the program folder.
		/// </summary>
		public static string PostAutoUpdate(string appName, string updateFolder, string targetFolder)
		{
			string update = Path.GetFullPath(Path.Combine(ProgramFolder, updateFolder));
			string target = Path.GetFullPath(Path.Combine(ProgramFolder, targetFolder));
			string postUpdate = Path.Combine(ProgramFolder, "jalmenia.net.PostUpdate.exe");
			string app = Path.Combine(target, appName);
			StringBuilder script = new StringBuilder();
			if (OnWindows)
			{
				script.AppendLine("@echo off");
				script.AppendFormat("\"{0}\" %1 %2\r\n", postUpdate);
				script.AppendFormat("if not exist \"{0}\\Backup\" mkdir \"{0}\\Backup\"\r\n", target);
				script.AppendFormat("for /r \"{0}\" %%f in (*) do if exist \"{1}\\%%~nxf\" copy /y \"{1}\\%%~nxf\" \"{1}\\Backup\\\" >nul\r\n", update, target);
				script.AppendFormat("xcopy /e /y /i \"{0}\" \"{1}\" >nul\r\n", update, target);
				script.AppendFormat("rmdir /s /q \"{0}\"\r\n", update);
				script.AppendFormat("start \"\" \"{0}\"\r\n", app);
				File.WriteAllText(WaitBatName, script.ToString());
				return WaitBatName;
			}
			script.Append("#!/bin/sh\n");
			script.Append("# Written by jalmenia.net's AutoUpdater: applies a downloaded update once the program has ended.\n");
			script.AppendFormat("mono '{0}' \"$1\" \"$2\"\n", postUpdate);
			script.AppendFormat("cd '{0}' || exit 1\n", update);
			script.AppendFormat("find . -type f | while read -r f; do\n  if [ -f '{0}'/\"$f\" ]; then\n", target);
			script.AppendFormat("    mkdir -p \"$(dirname '{0}/Backup'/\"$f\")\" && cp -p '{0}'/\"$f\" '{0}/Backup'/\"$f\"\n  fi\ndone\n", target);
			script.AppendFormat("cp -R . '{0}'/ && cd '{0}' && rm -rf '{1}'\n", target, update);
			script.AppendFormat("nohup mono '{0}' >/dev/null 2>&1 &\n", app);
			File.WriteAllText(WaitBatName, script.ToString());
			Process.Start("chmod", "+x \"" + WaitBatName + "\"").WaitForExit();
			return WaitBatName;
		}

		/// <summary>Nothing to release: a running check ends on its own background thread.</summary>
		public void Dispose()
		{
		}
	}
}
