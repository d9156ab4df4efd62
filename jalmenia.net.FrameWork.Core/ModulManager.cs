using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Reflection;
using System.Windows.Forms;

namespace jalmenia.net.FrameWork.Core
{
	/// <summary>What a module uses of the module manager it takes from the service container.</summary>
	public interface IModulManager
	{
		Modul CurrentModul { get; }
		string StatusMessage { get; set; }
		void Close();
	}

	/// <summary>
	/// Finds the modules in assemblies, starts one at a time and closes it again.
	/// </summary>
	public class ModulManager : IModulManager, IDisposable
	{
		private readonly ServiceContainer _ServiceContainer;
		private readonly List<Modul> _Moduls = new List<Modul>();
		private readonly List<string> _ScannedAssemblies = new List<string>();
		private string _StatusMessage;

		public ModulManager(ServiceContainer serviceContainer)
		{
			_ServiceContainer = serviceContainer;
		}

		public event EventHandler TitelChanged;
		public event StatusEventHandler StatusMessageChanged;

		public Modul CurrentModul { get; private set; }
		public object CurrentInstance { get; private set; }
		/// <summary>The last failure of ScanForModuls, or null.</summary>
		public Exception ModulScanException { get; private set; }

		/// <summary>The main modules found so far, or null when there is none.</summary>
		public Modul[] MainModuls
		{
			get
			{
				Modul[] moduls = _Moduls.FindAll(delegate(Modul modul) { return modul.MainModul; }).ToArray();
				return moduls.Length > 0 ? moduls : null;
			}
		}

		public string StatusMessage
		{
			get { return _StatusMessage; }
			set
			{
				_StatusMessage = value;
				if (StatusMessageChanged != null)
				{
					StatusMessageChanged(value);
				}
			}
		}

		/// <summary>
		/// Loads the assembly at path and records its module types; an assembly scanned before is not
		/// recorded again. A failure is kept in ModulScanException.
		/// </summary>
		public void ScanForModuls(string path)
		{
			try
			{
				Assembly assembly = Assembly.LoadFrom(path);
				if (_ScannedAssemblies.Contains(assembly.FullName))
				{
					return;
				}
				_ScannedAssemblies.Add(assembly.FullName);
				foreach (Type type in assembly.GetExportedTypes())
				{
					ModulAttribute attribute = (ModulAttribute)Attribute.GetCustomAttribute(type, typeof(ModulAttribute));
					if (attribute != null)
					{
						_Moduls.Add(new Modul(type, attribute));
					}
				}
			}
			catch (Exception e)
			{
				ModulScanException = e;
			}
		}

		/// <summary>
		/// Starts the module of the given type: a constructor taking an IServiceProvider gets the
		/// service container. The module's licence is validated (a refused licence throws a
		/// LicenseException and the module is not started), a Form module is shown as an MDI child of
		/// the frame, and it becomes the current module. When newInstance is false and the module is
		/// already the current one, it is kept and false is returned.
		/// </summary>
		public bool InvokeModul(Type type, string[] args, bool newInstance)
		{
			Modul modul = _Moduls.Find(delegate(Modul m) { return m.Type == type; });
			if (modul == null || (!newInstance && CurrentModul == modul))
			{
				return false;
			}
			object instance = type.GetConstructor(new Type[] { typeof(IServiceProvider) }) != null
				? Activator.CreateInstance(type, new object[] { _ServiceContainer })
				: Activator.CreateInstance(type);
			try
			{
				modul.License = LicenseManager.Validate(type, instance);
			}
			catch
			{
				IDisposable disposable = instance as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
				throw;
			}
			Close();
			modul.Instance = instance;
			CurrentModul = modul;
			CurrentInstance = instance;

			Form form = instance as Form;
			IFrameWork frameWork = (IFrameWork)_ServiceContainer.GetService(typeof(IFrameWork));
			if (form != null && frameWork != null)
			{
				form.MdiParent = (Form)Control.FromHandle(frameWork.Handle);
				form.FormClosed += OnModulFormClosed;
				form.Show();
			}
			OnTitelChanged();
			return true;
		}

		/// <summary>Closes the current module, if any.</summary>
		public void Close()
		{
			object instance = CurrentInstance;
			if (instance == null)
			{
				return;
			}
			CurrentModul.Instance = null;
			CurrentModul = null;
			CurrentInstance = null;
			Form form = instance as Form;
			if (form != null)
			{
				form.FormClosed -= OnModulFormClosed;
				form.Close();
			}
			IDisposable disposable = instance as IDisposable;
			if (disposable != null)
			{
				disposable.Dispose();
			}
			OnTitelChanged();
		}

		private void OnModulFormClosed(object sender, FormClosedEventArgs e)
		{
			if (sender == CurrentInstance)
			{
				Close();
			}
		}

		private void OnTitelChanged()
		{
			if (TitelChanged != null)
			{
				TitelChanged(this, EventArgs.Empty);
			}
		}

		public void Dispose()
		{
			Close();
		}
	}
}
