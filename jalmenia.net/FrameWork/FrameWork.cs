/*
 * Hosts the application's main MDI window: it builds a docking toolbar shell, hands DLLs in the
 * startup folder to the module manager, and starts a main module automatically when exactly one is
 * found. A ServiceContainer is created first and given to the module manager. It is then filled
 * with this form, the layout manager, the module manager and the property manager, so modules can
 * reach them as services. Module title and status events flow back into the caption and the status
 * label. Closing may start an auto-updater process, and disposal saves the window position before
 * it releases the managers.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Diagnostics;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Globalization;
using System.Windows.Forms;
using System.Windows.Forms.Design;

using Janus.Windows.ButtonBar;

using DevComponents.DotNetBar;

using jalmenia.net.Splasher;
using jalmenia.net.ExceptionManager;

using jalmenia.net.FrameWork.Core;
using jalmenia.net.FrameWork.Layout;
using jalmenia.net.FrameWork.Properties;
using PropertyManager = jalmenia.net.FrameWork.Properties.PropertyManager;
using jalmenia.net.FrameWork.MenuItems;

namespace jalmenia.net.FrameWork
{
	/// <summary>
	/// Main Frame window for the Application. Create all necessay instances.
	/// </summary>
	public class FrameWork :
		System.Windows.Forms.Form,
		IFrameWork
	{
		/// <summary>
		/// Used as the bare window caption and the caption prefix. It is also the base name of the
		/// settings folder, the settings file and the help file, part of the embedded resource
		/// name, and the property manager's second argument.
		/// </summary>
		private const string MAIN_TITEL = "jalmenia.net";

		/// <summary>
		/// Cached settings path. It stays null until GetFileName first runs; after that the getter
		/// returns it without touching the disk again.
		/// </summary>
		private string _FileName;

		private ModulManager _ModulManager;
		private MenuItems.Button _ViewMenuButton = null;
		private LayoutManager _LayoutManager = null;
		private PropertyManager _PropertyManager = null;
		private ServiceContainer _ServiceContainer;
		/// <summary>
		/// Static flag set from the update dialog in Check4Updates and read in OnClosing to decide
		/// whether to launch the updater.
		/// </summary>
		private static bool _ExecutePostAutoUpdate;

		private System.Windows.Forms.Panel statusPanel;
		private System.Windows.Forms.Label lblStatus;
		private DevComponents.DotNetBar.DotNetBarManager dotNetBarManager;
		private DevComponents.DotNetBar.DockSite dockSiteLeft;
		private DevComponents.DotNetBar.DockSite dockSiteRight;
		private DevComponents.DotNetBar.DockSite dockSiteTop;
		private DevComponents.DotNetBar.DockSite dockSiteBottom;
		private MdiClient mdiClient;
		/// <summary>Required designer variable.</summary>
		private System.ComponentModel.IContainer _Components = null;

		#region Properties

        /// <summary>
        /// Resolves the settings path once as
        /// CommonApplicationData\jalmenia.net\jalmenia.net.config, creating the folder if needed
        /// and seeding the file from the embedded default when it does not exist. If the embedded
        /// resource is missing, no file is written but the path is still returned. Any exception
        /// replaces the path with jalmenia.net.config in the startup folder, and that fallback is
        /// then cached as well.
        /// </summary>
        private string GetFileName
        {
            get
            {
                try
                {
                    if (_FileName == null)
                    {
                        Stream strm;
                        FileInfo fileInfo;
                        DirectoryInfo dirInfo = new DirectoryInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData));
                        if (dirInfo.GetDirectories(MAIN_TITEL).Length == 0)
                        {
                            dirInfo.CreateSubdirectory(MAIN_TITEL);
                        }

                        _FileName = dirInfo.FullName + "\\" + MAIN_TITEL + "\\" + MAIN_TITEL + ".config";
                        fileInfo = new FileInfo(_FileName);
                        if (!fileInfo.Exists)
                        {
                            strm = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("jalmenia.net.Resources." + MAIN_TITEL + ".config");
                            if (strm != null)
                            {
                                XmlDocument xmlDocument = new XmlDocument();
                                // With no resolver, loading the embedded XML does not fetch
                                // external DTDs or entities.
                                xmlDocument.XmlResolver = null;
                                xmlDocument.LoadXml(StreamToString(strm));
                                xmlDocument.Save(_FileName);

                                xmlDocument = null;
                                strm = null;
                            }
                        }
                    }
                }
                catch (Exception)
                {
                    _FileName = Application.StartupPath + "\\" + MAIN_TITEL + ".config";
                }
                return _FileName;
            }
        }

		/// <summary>
		/// Gets or Sets a value for StatusMessage
		/// </summary>
		[Browsable(true)]
		[Description("Gets or Sets a value for StatusMessage.")]
		[DefaultValue("")]
		public string StatusMessage
		{
			get
			{
				if (lblStatus != null)
				{
					return lblStatus.Text;
				}
				return string.Empty;
			}
			set
			{
				if (lblStatus != null)
				{
					// A null value becomes an empty string, so the getter never returns null.
					// Before the label exists, sets are dropped and the getter returns an empty
					// string.
					if (value == null)
						lblStatus.Text = string.Empty;
					else
						lblStatus.Text = value;
				}
			}
		}

		/// <summary>
		/// Explicit implementation that gives IFrameWork callers the form's window handle; reading
		/// Handle creates the window if it does not exist yet.
		/// </summary>
		IntPtr IFrameWork.Handle
		{
			get
			{
				return this.Handle;
			}
		}


		#region PropertyValues

		[Browsable(true)]
		[Description("Gets or Sets a value for ViewMenuButton.")]
		[DefaultValue(null)]
		public MenuItems.Button ViewMenuButton
		{
			get
			{
				return _ViewMenuButton;
			}
			set
			{
				_ViewMenuButton = value;
			}
		}

		[Browsable(true)]
		[Description("Gets a value for ModulToolWindow.")]
		[DefaultValue(null)]
		public ToolWindow ModulToolWindow
		{
			get
			{
				return null;
			}
		}

		#endregion // PropertyValues

		#endregion // Properties

		#region Constructors \ Destructor

		/// <summary>
		/// Constructor for the Main Application 
		/// </summary>
		/// <param name="args"></param>
		public FrameWork(string[] args)
		{
			// Created before everything else because ModulManager receives it in its constructor;
			// services are added only once all managers exist.
			_ServiceContainer = new ServiceContainer();
			
			// Must run before LayoutManager is built, because that constructor takes the
			// dotNetBarManager created here.
			InitializeComponent();

			// Created before ScanForPlugins, which passes each candidate DLL to this manager.
			_ModulManager = new ModulManager(_ServiceContainer);

			Splasher.Splasher.Status = "Scan for plugins";
			ScanForPlugins();

			_LayoutManager = new LayoutManager(dotNetBarManager, this);
			_PropertyManager = new PropertyManager(GetFileName, MAIN_TITEL, true);

			_ServiceContainer.AddService(typeof(IFrameWork), this);
			_ServiceContainer.AddService(typeof(LayoutManager), _LayoutManager);
			_ServiceContainer.AddService(typeof(IModulManager), _ModulManager);
			_ServiceContainer.AddService(typeof(IPropertyManager), _PropertyManager);

			// Restores the saved window position from the settings file before the form is shown.
			_PropertyManager.GetFormPos(this);
			if (_ModulManager.MainModuls != null)
			{
				// A module is started automatically only when exactly one main module was found;
				// with several, none is invoked here.
				if (_ModulManager.MainModuls.Length == 1)
				{
					Modul modul = _ModulManager.MainModuls[0] as Modul;
					if (modul != null)
					{
						try
						{
							// The caption is refreshed only when InvokeModul reports success. A
							// thrown exception is shown in a dialog and construction continues.
							if (_ModulManager.InvokeModul(modul.Type, args, false))
							{
								UpdateTitel();
							}
						}
						catch (Exception e)
						{
							HandledExceptionManager.ShowDialog(e.Message, 
								"Can't start modul: " + modul.Name, 
								"Restart the jalmenia.net, if the error still occurs reinstall the jalmenia.net.",
								e,
								MessageBoxButtons.OK,
								MessageBoxIcon.Hand);
						}
					}
				}
			}
			else if (_ModulManager.ModulScanException != null)
			{
				// Reached when no main modules are known and the scan recorded an exception; the
				// splash is closed before the error dialog appears.
				Splasher.Splasher.Close();
				HandledExceptionManager.ShowDialog(_ModulManager.ModulScanException.Message,
					"Error in parsing for plugins.",
					"Please reinstall the jalmenia.net or copy the files form the backup folder the the program folder..",
					_ModulManager.ModulScanException,
					MessageBoxButtons.OK,
					MessageBoxIcon.Hand);
				// Asks the message loops to end; the rest of the constructor still runs
				// afterwards.
				Application.Exit();
			}
			// Events are wired only here, so title and status changes raised while the first
			// module started are not handled; the UpdateTitel call above covers the caption for
			// that case.
			InitializeEvents();
			_LayoutManager.DestroyEmptyBars();
		}

		#endregion // Constructors \ Destructor

		#region Methodes

		/// <summary>
		/// Check the server for an update
		/// </summary>
		/// <param name="url">Url to a file containing the Version and Filename of the new application. Is not needed</param>
		/// <param name="inBackGround">When set to true, the search for an update wasn't interrupte the user</param>
		public void Check4Updates(string url, bool inBackGround)
		{
			// Runs the check in a modal dialog and keeps its ExecutePostAutoUpdate result in the
			// static flag that OnClosing reads.
			if (inBackGround == false)
			{
				Check4Updates frm = new Check4Updates(url);
				frm.ShowDialog();

				_ExecutePostAutoUpdate = frm.ExecutePostAutoUpdate;

				frm.Dispose();
				frm = null;
			}
		}

		/// <summary>
        /// Shows the Framework empty.
		/// </summary>
		public void ShowEmpty()
		{
			// The form is shown before scanning, so the window appears even if no module starts.
			// Unlike in the constructor, exceptions from scanning are caught here and reported.
			Show();
			try
			{
				ScanForPlugins();
				// Scans the folder again, so modules added since startup are picked up. A module
				// that fails to start is reported as it is at startup.
				if (_ModulManager.MainModuls != null && _ModulManager.MainModuls.Length == 1)
				{
					Modul modul = _ModulManager.MainModuls[0] as Modul;
					if (modul != null)
					{
						// The module gets null arguments here, whereas the constructor passes the
						// command line.
						if (_ModulManager.InvokeModul(modul.Type, null, false))
						{
							UpdateTitel();
						}
					}
				}
			}
			catch (Exception e)
			{
				HandledExceptionManager.ShowDialog(e.Message, "Can't start modul",
					"Restart the jalmenia.net, if the error still occurs reinstall the jalmenia.net.",
					e,
					MessageBoxButtons.OK,
					MessageBoxIcon.Hand);
			}
		}

		/// <summary>
		/// Shows the AboutBox
		/// </summary>
		public void ShowAbout()
		{
            // Pumps pending messages so the window can repaint before the modal box opens.
            Application.DoEvents();
            String serial;
            AboutBox aboutBox = new AboutBox();
			aboutBox.Text = "jalmenia.net About";
			// User, organisation and serial are filled only when a current module exists and its
			// license is an ExtendedLicense; otherwise the box keeps its defaults.
			if (_ModulManager != null)
			{
				if (_ModulManager.CurrentModul != null)
				{
					aboutBox.SubModul = _ModulManager.CurrentModul.Name;
					aboutBox.Version = _ModulManager.CurrentModul.Version;
					if (_ModulManager.CurrentModul.License is Xheo.Licensing.ExtendedLicense)
					{
						Xheo.Licensing.ExtendedLicense license = _ModulManager.CurrentModul.License as Xheo.Licensing.ExtendedLicense;
						aboutBox.User = license.User;
						aboutBox.Organization = license.Organization;
						if (license.IsTrial)
						{
							aboutBox.Serial = "Trial";
						}
						else if (license.SerialNumber.Length > 30)
						{
							// A serial longer than 30 characters keeps only its last 28, shown as
							// a fixed prefix, then 5 characters, then the other 23. For a
							// 34-character serial, characters 7 through 34 are used. A non-trial
							// serial of 30 characters or fewer leaves Serial unset.
							serial = license.SerialNumber.Substring(license.SerialNumber.Length - 28);
							aboutBox.Serial = String.Format("FS1DS-{0}-{1}", serial.Substring(0, 5), serial.Substring(5));
						}
					}
				}
			}
			// ShowDialog blocks until the box is closed, and the box is disposed straight
			// afterwards because forms shown modally are not disposed on close.
			aboutBox.ShowDialog();
			aboutBox.Dispose();
		}

		/// <summary>
		/// Gets the help for the curent modul.
		/// </summary>
		public void ShowContents()
		{
			try
			{
				// Opens jalmenia.net.chm from the startup folder; any exception from the help call
				// is swallowed.
				Help.ShowHelp(this, Application.StartupPath + "\\" + MAIN_TITEL + ".chm");
			}
			catch { }
        }
        /// <summary>
        /// Gets the help for the curent modul.
        /// </summary>
        public void ShowContents(string fileName)
        {
            try
            {
                // Same as above for a help file chosen by the caller; exceptions are swallowed.
                Help.ShowHelp(this, fileName);
            }
            catch { }
        }

		/// <summary>
		/// Doing things after the Modul was init.
		/// </summary>
		internal void DoAfterInvoke(string[] args)
		{
			// Called by main after construction and before the message loop; it does nothing if no
			// module became current.
			if (_ModulManager != null)
			{
				if (_ModulManager.CurrentModul != null)
				{
					_ModulManager.CurrentModul.AfterInvoke(args);
				}
			}
		}
		#endregion // Methodes

		#region Internal Functions

		/// <summary>
		/// Builds the shell in code: one DotNetBarManager with four edge dock sites, a status panel
		/// holding a fill-docked label, and the form set up as an MDI container. Layout is
		/// suspended for the whole build and resumed without an immediate layout pass. The bar
		/// manager is created inside _Components, so disposing _Components in Dispose also disposes
		/// it.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FrameWork));
			this._Components = new System.ComponentModel.Container();
			this.lblStatus = new System.Windows.Forms.Label();
			this.statusPanel = new System.Windows.Forms.Panel();
			this.mdiClient = new System.Windows.Forms.MdiClient();
			this.dotNetBarManager = new DevComponents.DotNetBar.DotNetBarManager(this._Components);
			this.dockSiteBottom = new DevComponents.DotNetBar.DockSite();
			this.dockSiteLeft = new DevComponents.DotNetBar.DockSite();
			this.dockSiteRight = new DevComponents.DotNetBar.DockSite();
			this.dockSiteTop = new DevComponents.DotNetBar.DockSite();
			this.SuspendLayout();

			this.mdiClient.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mdiClient.Location = new System.Drawing.Point(0, 100);
			this.mdiClient.Name = "mdiClient";
			this.mdiClient.TabIndex = 5;

			this.dotNetBarManager.ParentForm = this;
			this.dotNetBarManager.DefinitionName = string.Empty;
			this.dotNetBarManager.MdiSystemItemVisible = false;
			this.dotNetBarManager.ShowCustomizeContextMenu = false;
			this.dotNetBarManager.Images = null;
			this.dotNetBarManager.ImagesLarge = null;
			this.dotNetBarManager.ImagesMedium = null;
			this.dotNetBarManager.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;

			this.dotNetBarManager.BottomDockSite = this.dockSiteBottom;
			this.dotNetBarManager.LeftDockSite = this.dockSiteLeft;
			this.dotNetBarManager.RightDockSite = this.dockSiteRight;
			this.dotNetBarManager.TopDockSite = this.dockSiteTop;

			// this.dockSiteTop
			this.dockSiteTop.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.dockSiteTop.BackgroundImageAlpha = 255;
			this.dockSiteTop.Dock = System.Windows.Forms.DockStyle.Top;
			this.dockSiteTop.Location = new System.Drawing.Point(0, 0);
			this.dockSiteTop.Name = "dockSiteLeft";
			this.dockSiteTop.Size = new System.Drawing.Size(0, 480);
			this.dockSiteTop.TabIndex = 0;
			this.dockSiteTop.TabStop = false;

			// this.dockSiteBottom
			this.dockSiteBottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.dockSiteBottom.BackgroundImageAlpha = 255;
			this.dockSiteBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.dockSiteBottom.Location = new System.Drawing.Point(0, 0);
			this.dockSiteBottom.Name = "dockSiteBottom";
			this.dockSiteBottom.Size = new System.Drawing.Size(0, 480);
			this.dockSiteBottom.TabIndex = 0;
			this.dockSiteBottom.TabStop = false;

			// this.dockSiteLeft
			this.dockSiteLeft.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.dockSiteLeft.BackgroundImageAlpha = 255;
			this.dockSiteLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.dockSiteLeft.Location = new System.Drawing.Point(0, 0);
			this.dockSiteLeft.Name = "dockSiteLeft";
			this.dockSiteLeft.TabIndex = 0;
			this.dockSiteLeft.TabStop = false;
			this.dockSiteLeft.Size = new System.Drawing.Size(0, 480);

			// this.dockSiteRight
			this.dockSiteRight.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.dockSiteRight.BackgroundImageAlpha = 255;
			this.dockSiteRight.Location = new System.Drawing.Point(0, 0);
			this.dockSiteRight.Name = "dockSiteRight";
			this.dockSiteRight.Size = new System.Drawing.Size(0, 480);
			this.dockSiteRight.TabIndex = 0;
			this.dockSiteRight.TabStop = false;
			this.dockSiteRight.Dock = System.Windows.Forms.DockStyle.Right;

			// this.lblStatus
			this.lblStatus.Location = new System.Drawing.Point(0, 0);
			this.lblStatus.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

			// this.statusPanel
			this.statusPanel.Controls.Add(this.lblStatus);
			this.statusPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.statusPanel.Height = 26;
			this.statusPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;

			// Windows Form

			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(800, 600);
			// mdiClient is not added: IsMdiContainer makes the MDI client that holds the modules' forms, and Mono would show an added one over it.
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.dockSiteBottom,
				this.dockSiteLeft,
				this.dockSiteRight,
				this.dockSiteTop,
				this.statusPanel});
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.IsMdiContainer = true;
			this.MinimumSize = new System.Drawing.Size(640, 480);
			this.Name = "FrameWork";
			this.Text = MAIN_TITEL;
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Runs at the end of the constructor, after _ModulManager and dotNetBarManager exist;
		/// subscribing any earlier would dereference a null manager.
		/// </summary>
		private void InitializeEvents()
		{
			dotNetBarManager.DockTabChange += new DotNetBarManager.DockTabChangeEventHandler(OndotNetBarManagerDockTabChange);
			dotNetBarManager.BarClosing += new DotNetBarManager.BarClosingEventHandler(OndotNetBarManagerBarClosing);

			_ModulManager.TitelChanged += new EventHandler(OnModulManagerTitelChanged);
			_ModulManager.StatusMessageChanged += new StatusEventHandler(OnModulManagerStatusMessageChanged);
		}

		/// <summary>
		/// Passes every DLL in the startup folder to ScanForModuls except the listed framework and
		/// library assemblies. The switch compares file names exactly and case-sensitively, so a
		/// file named jalmenia.net.Core.DLL would not match and would be scanned.
		/// </summary>
		private void ScanForPlugins()
		{
			string[] files = Directory.GetFiles(Application.StartupPath, "*.dll");
			foreach (string file in files)
			{
				FileInfo fileInfo = new FileInfo(file);
				switch (fileInfo.Name)
				{
					case "jalmenia.net.Core.dll":
					case "jalmenia.net.FrameWork.Core.dll":
					case "jalmenia.net.Controls.dll":
					case "jalmenia.net.Interface.dll":
					case "Janus.Windows.Common.dll":
					case "Janus.Windows.ButtonBar.dll":
					case "DevComponents.DotNetBar.dll":
						break;
					default:
						_ModulManager.ScanForModuls(fileInfo.FullName);
						break;
				}
			}
		}

		/// <summary>
		/// Set titel TEXT modul.
		/// </summary>
		private void UpdateTitel()
		{
			// The caption is "jalmenia.net - " plus the current module's Titel, for example
			// "jalmenia.net - Editor" for a Titel of Editor. With no manager or no current module,
			// it falls back to the bare name.
			if (_ModulManager != null)
			{
				if (_ModulManager.CurrentModul != null)
				{
					this.Text = MAIN_TITEL + " - " + _ModulManager.CurrentModul.Titel;
					return;
				}
			}
			this.Text = MAIN_TITEL;
		}

		/// <summary>
		/// Dispose
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// The Disposing check skips this block while base disposal is already in progress.
				if (!this.Disposing)
				{
					if (_PropertyManager != null)
					{
						// The position is saved first, while the form still has its bounds and the
						// property manager is alive; the property manager is disposed last below.
						_PropertyManager.SaveFormPos(this);
					}

					if (_ModulManager != null)
					{
						// Modules are released before the bar manager held in _Components and
						// before the property manager.
						_ModulManager.Dispose();
						_ModulManager = null;
					}

					if (this._Components != null)
					{
						this._Components.Dispose();
						this._Components = null;
					}

					if (_PropertyManager != null)
					{
						_PropertyManager.Dispose();
						_PropertyManager = null;
					}
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Called when [closing].
		/// </summary>
		/// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
		protected override void OnClosing(CancelEventArgs e)
		{
			if (_ModulManager != null)
			{
				// While a module instance is open, closing the frame closes the module instead and
				// cancels this close, so the window stays open.
				if (_ModulManager.CurrentInstance != null)
				{
					_ModulManager.Close();
					e.Cancel = true;
				}
			}

			// This flag is set only from the update dialog; when set, the updater is launched with
			// this process id and a named mutex.
			if (_ExecutePostAutoUpdate == true)
			{
				bool createdNew = false;
				string mutexName = string.Format(CultureInfo.InvariantCulture, "WaitApplication_{0}", "jalmenia.net.exe");
				Mutex m = new Mutex(false, mutexName, out createdNew);
				// If a mutex of that name already exists, createdNew is false and no updater is
				// started.
				if (!createdNew)
				{
					return;
				}

				int processId = GetProcessIdToWaitFor();
				// PostAutoUpdate returns the program to run. It is started with no window and the
				// arguments "<pid> WaitApplication_jalmenia.net.exe", for example "4120
				// WaitApplication_jalmenia.net.exe".
				string fileName = AutoUpdater.PostAutoUpdate(AppDomain.CurrentDomain.FriendlyName, "update", ".");
				ProcessStartInfo startInfo = new ProcessStartInfo(fileName);
				startInfo.Arguments = string.Format(CultureInfo.InvariantCulture, "{0} {1}", processId, mutexName);
				startInfo.CreateNoWindow = true;
				Process.Start(startInfo);
			}
		}

		private int GetProcessIdToWaitFor()
		{
			// The current process id, passed to the updater as its first argument.
			return Process.GetCurrentProcess().Id;
		}

		/// <summary>
		/// Overrides for the ModulBars
		/// </summary>
		private void OnModulBarDockTabChange(object sender, DockTabChangeEventArgs e)
		{
			e.Cancel = true;
		}

		/// <summary>
		/// Overrides for the toolbars
		/// </summary>
		private void OndotNetBarManagerDockTabChange(object sender, DockTabChangeEventArgs e)
		{
			// Sets the bar's caption to the name of the newly selected tab. Any exception, for
			// instance from a null NewTab, is swallowed.
			try
			{
				Bar bar = sender as Bar;
				if (bar != null)
				{
					bar.Text = e.NewTab.Name;
				}
			}
			catch { }
		}

		/// <summary>
		/// Overrides for the toolbars
		/// </summary>
		private void OndotNetBarManagerBarClosing(object sender, BarClosingEventArgs e)
		{
		}

		/// <summary>
		/// Called on ModulButtonBar Item Click.
		/// </summary>
		private void OnModulButtonBarItemClick(object sender, ItemEventArgs e)
		{
			if (e.Item != null)
			{
				if (e.Item.TagString != null)
				{
					switch (e.Item.TagString)
					{
						case "Designer":
							if (_LayoutManager.CurrentModul != null)
							{
								if (_LayoutManager.CurrentModul.Length > 0)
								{
									_LayoutManager.SaveLayout();
								}
							}
							break;
						case "Manager":
							if (_LayoutManager.CurrentModul != null)
							{
								if (_LayoutManager.CurrentModul.Length > 0)
								{
									_LayoutManager.SaveLayout();
								}
							}
							break;
						default:
                            break;
                    }
				}
			}
		}

		/// <summary>
		/// Overrides for the ToolWindow
		/// </summary>
		private void OnToolWindowSetActive(object sender, EventArgs e)
		{
			ToolWindow window = sender as ToolWindow;
			if (window != null)
			{
				// Tells the layout manager the window was activated, then moves focus into the
				// hosted control.
				_LayoutManager.OnToolWindowViewClick(window, new EventArgs());
				if (window.Control != null)
				{
					Control control = window.Control;
					while (control != null)
					{
						// Starting from window.Control itself, GetNextControl walks its
						// descendants in tab order. The loop focuses the first TabStop control, or
						// ends when the walk returns null and leaves focus unchanged.
						control = window.Control.GetNextControl(control, true);
                        if (control != null && control.TabStop)
                        {
                            control.Focus();
                            return;
                        }
                    }
				}
			}
		}

		/// <summary>
		/// Called on Modul titel changed.
		/// </summary>
		private void OnModulManagerTitelChanged(object sender, EventArgs e)
		{
			UpdateTitel();
		}

		/// <summary>
		/// Called on StatusMessage changed.
		/// </summary>
		private void OnModulManagerStatusMessageChanged(string statusMessage)
		{
			// Goes through StatusMessage so that a null message clears the label.
			StatusMessage = statusMessage;
		}

		private static void OnAutoUpdaterUpdatesAvailable(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Reads the whole stream into a buffer sized from stream.Length, so the stream must report
		/// its length. The stream is closed afterwards, and a null stream yields an empty string.
		/// </summary>
		private static string StreamToString(Stream stream)
		{
			if (stream != null)
			{

				int count;
				int offset;
				int length;
				byte[] data = new byte[stream.Length];

				length = (int)stream.Length;
				offset = 0;
				// Read may return fewer bytes than asked, so the loop advances. For 1000 bytes, a
				// read of 600 leaves offset 600 and length 400, and a read of 400 ends the loop. A
				// zero read stops early, and the unread tail stays as zero bytes.
				while (length > 0)
				{
					count = stream.Read(data, offset, length);
					if (count == 0)
					{
						break;
					}
					offset += count;
					length -= count;
				}

				stream.Close();
				// Decodes by the byte-order mark, else as UTF-8, and leaves the mark out.
				return new StreamReader(new MemoryStream(data), true).ReadToEnd();
			}
			return string.Empty;
		}

		#endregion

		#region Interface Implementation - IFrameWork

		/// <summary>
		/// The explicit IFrameWork members forward to the form's own layout suspension, so callers
		/// can batch changes to the frame.
		/// </summary>
		void IFrameWork.ResumeLayout()
		{
			this.ResumeLayout();
		}
		void IFrameWork.SuspendLayout()
		{
			this.SuspendLayout();
		}

		#endregion // IFrameWork

	}
}
