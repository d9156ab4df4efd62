using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace jalmenia.net.FrameWork.Core
{
	/// <summary>The frame that hosts the modules; a module takes it from the service container.</summary>
	public interface IFrameWork
	{
		IntPtr Handle { get; }
		string StatusMessage { get; set; }
		void SuspendLayout();
		void ResumeLayout();
		void Check4Updates(string url, bool inBackGround);
		void ShowEmpty();
		void ShowAbout();
		void ShowContents();
		void ShowContents(string fileName);
	}

	/// <summary>Marks a class as a module of the frame; a main module is started with the frame.</summary>
	[AttributeUsage(AttributeTargets.Class, Inherited = false)]
	public sealed class ModulAttribute : Attribute
	{
		public ModulAttribute(string name, string titel)
		{
			Name = name;
			Titel = titel;
		}

		public string Name { get; private set; }
		public string Titel { get; private set; }
		public bool MainModul { get; set; }
	}

	/// <summary>What a module does once the frame has started it.</summary>
	public interface IModul
	{
		void AfterInvoke(string[] args);
	}

	public delegate void StatusEventHandler(string statusMessage);

	/// <summary>A module found by the scan: its type, its marks and, once started, its licence and instance.</summary>
	public class Modul
	{
		internal object Instance;

		internal Modul(Type type, ModulAttribute attribute)
		{
			Type = type;
			Name = attribute.Name;
			Titel = attribute.Titel;
			MainModul = attribute.MainModul;
		}

		public Type Type { get; private set; }
		public string Name { get; private set; }
		public string Titel { get; private set; }
		public bool MainModul { get; private set; }
		public License License { get; internal set; }

		public string Version
		{
			get { return Type.Assembly.GetName().Version.ToString(); }
		}

		/// <summary>Hands the program's arguments on to the started module.</summary>
		public void AfterInvoke(string[] args)
		{
			IModul modul = Instance as IModul;
			if (modul != null)
			{
				modul.AfterInvoke(args);
			}
		}
	}
}
