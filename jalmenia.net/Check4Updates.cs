/*
 * Runs a modal check-for-updates dialog. Pressing Start copies the optional proxy settings into a
 * shared AutoUpdateConfig, hands the config URL to a static AutoUpdater and starts a timer that
 * sweeps the progress bar. When AutoUpdater raises its static UpdatesAvailable event, static
 * handlers reach the form through the Check4UpdatesForm field set in the constructor, and they use
 * Invoke so the UI work runs on the form's thread. The outcome leads to one of three views: the
 * confirm dialog, an error with a Retry button, or a no-updates message. The button's Click
 * handler is switched between starting a check and closing the form as the state changes.
 */
using System;
using System.Net;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace jalmenia.net
{
	internal class Check4Updates : System.Windows.Forms.Form
	{
		#region class members
		private System.Windows.Forms.Label lblMessage;
		private System.Windows.Forms.Button cmdClose;
    private System.Windows.Forms.PictureBox picLogo;
    private System.Windows.Forms.Label lblStatus;
    /// <summary>
    /// Created in StartStatusTimer and disposed and cleared in StopStatusTimer, so it is null
    /// whenever no check is running.
    /// </summary>
    private System.Windows.Forms.Timer _StatusTimer;
    private System.Windows.Forms.ProgressBar prgStatus;
    private System.Windows.Forms.Panel panProxy;
    private System.Windows.Forms.TextBox txtWebProxy;
    private System.Windows.Forms.TextBox txtUserName;
    private System.Windows.Forms.TextBox txtPassWord;
    private System.Windows.Forms.Label lblWebProxy;
    private System.Windows.Forms.Label lblUserName;
    private System.Windows.Forms.Label lblPassWord;
    private System.Windows.Forms.CheckBox chkUseProxy;
    private System.Windows.Forms.Button cmdCancel;

    /// <summary>
    /// Static so the static event and timer handlers can reach the form; it refers to the most
    /// recently constructed instance.
    /// </summary>
    private static Check4Updates Check4UpdatesForm = null;
    /// <summary>
    /// Shared across instances and created lazily by CheckForUpdates; OnClosing disposes and clears
    /// it, so the next check builds a new one.
    /// </summary>
    private static AutoUpdater _AutoUpdater = null;
    
    private bool _ExecutePostAutoUpdate = false;
    /// <summary>
    /// Set to true only after the user accepts the confirm dialog and the config reports
    /// RestartRequired; a declined dialog sets it back to false.
    /// </summary>
    public bool ExecutePostAutoUpdate
		{
			get{ return _ExecutePostAutoUpdate;}
    }
    private string _Url = null;
    /// <summary>
    /// Filled in by the static ShowException just before it invokes the instance overload, which
    /// reads it on the UI thread.
    /// </summary>
    private System.Exception _Exception = null;
    /// <summary>
    /// The same object is passed to the AutoUpdater, so proxy values written here before
    /// TryAutoUpdate are the ones it uses, and the confirm dialog reads its results from it.
    /// </summary>
    private AutoUpdateConfig _AutoUpdateConfig = null;
    private System.ComponentModel.Container components = null;
    #endregion

    #region Constructor
    public Check4Updates(string url)
		{
			_Url = url;

			InitializeComponent();
      // Events are wired before InitializeProxy, so unchecking the proxy box there also disables
      // the proxy panel through OnChkUseProxyCheckedChanged.
      InitializeEvents();
      InitializeProxy();

			_AutoUpdateConfig = new AutoUpdateConfig();

			Check4UpdatesForm = this;
    }
    #endregion

    #region Dispose
    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
          components = null;
        }
        if (lblMessage != null)
        {
          lblMessage.Dispose();
          lblMessage = null;
        }
        if (lblStatus != null)
        {
          lblStatus.Dispose();
          lblStatus = null;
        }
        if (prgStatus != null)
        {
          prgStatus.Dispose();
          prgStatus = null;
        }
        if (cmdClose != null)
        {
          cmdClose.Dispose();
          cmdClose = null;
        }
      }
      base.Dispose(disposing);
    }
    #endregion

    #region OnClosing
    protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
    {
      if (_AutoUpdater != null)
      {
        _AutoUpdater.Dispose();
        _AutoUpdater = null;
      }
      base.OnClosing(e);
    }
    #endregion

    #region AutoUpdateConfig
    private void CheckForUpdates(string url)
    {
      if (_AutoUpdater == null)
      {
			  _AutoUpdater = new AutoUpdater(_AutoUpdateConfig);
      }
      // A null or empty url falls back to the built-in default config address.
      if (url != null && url != string.Empty)
      {
        _AutoUpdater.ConfigURL = url;
      }
      else
      {
        _AutoUpdater.ConfigURL = "https://www.updates.example/updates/form.xml";
      }
      
			_AutoUpdater.LatestConfigChanges = string.Empty;

      // Proxy fields are copied only when the box is checked; otherwise only ProxyEnabled is
      // cleared, and any proxy values set earlier stay in the config.
      if (chkUseProxy.Checked == true)
      {
        _AutoUpdateConfig.ProxyURL = Check4UpdatesForm.txtWebProxy.Text;
        _AutoUpdateConfig.LoginUserName = Check4UpdatesForm.txtUserName.Text;
        _AutoUpdateConfig.LoginUserPass = Check4UpdatesForm.txtPassWord.Text;
        _AutoUpdateConfig.ProxyEnabled = true;
      }
      else
      {
        _AutoUpdateConfig.ProxyEnabled = false;
      }
      // UpdatesAvailable is static, so removing the handler before adding it keeps exactly one
      // subscription from this handler, even after several Retry presses.
      AutoUpdater.UpdatesAvailable -= new System.EventHandler(OnAutoUpdaterUpdatesAvailable);
      AutoUpdater.UpdatesAvailable += new System.EventHandler(OnAutoUpdaterUpdatesAvailable);

			Cursor.Current = Cursors.WaitCursor;
      // The result comes back through UpdatesAvailable, whose handler stops the timer and chooses
      // the next view.
      _AutoUpdater.TryAutoUpdate();
    }
    #endregion

    #region InitializeComponent
    private void InitializeComponent()
		{
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Check4Updates));
      this.lblStatus = new System.Windows.Forms.Label();
      this.prgStatus = new System.Windows.Forms.ProgressBar();
      this.lblMessage = new System.Windows.Forms.Label();
      this.cmdClose = new System.Windows.Forms.Button();
      this.picLogo = new System.Windows.Forms.PictureBox();
      this.panProxy = new System.Windows.Forms.Panel();
      this.txtWebProxy = new System.Windows.Forms.TextBox();
      this.txtUserName = new System.Windows.Forms.TextBox();
      this.txtPassWord = new System.Windows.Forms.TextBox();
      this.lblWebProxy = new System.Windows.Forms.Label();
      this.lblUserName = new System.Windows.Forms.Label();
      this.lblPassWord = new System.Windows.Forms.Label();
      this.chkUseProxy = new System.Windows.Forms.CheckBox();
      this.cmdCancel = new System.Windows.Forms.Button();
      this.panProxy.SuspendLayout();
      this.SuspendLayout();
      // 
      // lblStatus
      // 
      this.lblStatus.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.lblStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
      this.lblStatus.Location = new System.Drawing.Point(16, 71);
      this.lblStatus.Name = "lblStatus";
      this.lblStatus.Size = new System.Drawing.Size(360, 24);
      this.lblStatus.TabIndex = 1;
      this.lblStatus.Text = "Checking for updates ...";
      // 
      // prgStatus
      // 
      this.prgStatus.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.prgStatus.Location = new System.Drawing.Point(16, 95);
      this.prgStatus.Maximum = 1000;
      this.prgStatus.Name = "prgStatus";
      this.prgStatus.Size = new System.Drawing.Size(360, 16);
      this.prgStatus.TabIndex = 2;
      // 
      // lblMessage
      // 
      this.lblMessage.Location = new System.Drawing.Point(103, 9);
      this.lblMessage.Name = "lblMessage";
      this.lblMessage.Size = new System.Drawing.Size(272, 48);
      this.lblMessage.TabIndex = 0;
      this.lblMessage.Text = "Connecting to suite.net to check for newer versions. If updates are available yo" +
        "u can download and install then automatically.";
      // 
      // cmdClose
      // 
      this.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.cmdClose.Location = new System.Drawing.Point(311, 202);
      this.cmdClose.Name = "cmdClose";
      this.cmdClose.Size = new System.Drawing.Size(64, 24);
      this.cmdClose.TabIndex = 6;
      this.cmdClose.Text = "Start";
      // 
      // picLogo
      // 
      this.picLogo.Image = ((System.Drawing.Image)(resources.GetObject("picLogo.Image")));
      this.picLogo.Location = new System.Drawing.Point(8, -8);
      this.picLogo.Name = "picLogo";
      this.picLogo.Size = new System.Drawing.Size(96, 80);
      this.picLogo.TabIndex = 4;
      this.picLogo.TabStop = false;
      // 
      // panProxy
      // 
      this.panProxy.Controls.Add(this.txtWebProxy);
      this.panProxy.Controls.Add(this.txtUserName);
      this.panProxy.Controls.Add(this.txtPassWord);
      this.panProxy.Controls.Add(this.lblWebProxy);
      this.panProxy.Controls.Add(this.lblUserName);
      this.panProxy.Controls.Add(this.lblPassWord);
      this.panProxy.Location = new System.Drawing.Point(16, 140);
      this.panProxy.Name = "panProxy";
      this.panProxy.Size = new System.Drawing.Size(360, 52);
      this.panProxy.TabIndex = 9;
      // 
      // txtWebProxy
      // 
      this.txtWebProxy.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.txtWebProxy.Location = new System.Drawing.Point(48, 9);
      this.txtWebProxy.Name = "txtWebProxy";
      this.txtWebProxy.Size = new System.Drawing.Size(310, 13);
      this.txtWebProxy.TabIndex = 2;
      this.txtWebProxy.Text = "";
      // 
      // txtUserName
      // 
      this.txtUserName.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.txtUserName.Location = new System.Drawing.Point(48, 30);
      this.txtUserName.Name = "txtUserName";
      this.txtUserName.Size = new System.Drawing.Size(128, 13);
      this.txtUserName.TabIndex = 3;
      this.txtUserName.Text = "";
      // 
      // txtPassWord
      // 
      this.txtPassWord.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.txtPassWord.Font = new System.Drawing.Font("Wingdings", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(2)));
      this.txtPassWord.Location = new System.Drawing.Point(240, 30);
      this.txtPassWord.Name = "txtPassWord";
      this.txtPassWord.PasswordChar = 'l';
      this.txtPassWord.Size = new System.Drawing.Size(118, 15);
      this.txtPassWord.TabIndex = 4;
      this.txtPassWord.Text = "";
      // 
      // lblWebProxy
      // 
      this.lblWebProxy.Location = new System.Drawing.Point(0, 10);
      this.lblWebProxy.Name = "lblWebProxy";
      this.lblWebProxy.Size = new System.Drawing.Size(48, 13);
      this.lblWebProxy.TabIndex = 10;
      this.lblWebProxy.Text = "Proxy";
      this.lblWebProxy.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
      // 
      // lblUserName
      // 
      this.lblUserName.Location = new System.Drawing.Point(0, 31);
      this.lblUserName.Name = "lblUserName";
      this.lblUserName.Size = new System.Drawing.Size(48, 13);
      this.lblUserName.TabIndex = 9;
      this.lblUserName.Text = "User";
      this.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
      // 
      // lblPassWord
      // 
      this.lblPassWord.Location = new System.Drawing.Point(176, 30);
      this.lblPassWord.Name = "lblPassWord";
      this.lblPassWord.Size = new System.Drawing.Size(56, 13);
      this.lblPassWord.TabIndex = 14;
      this.lblPassWord.Text = "Password";
      this.lblPassWord.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
      // 
      // chkUseProxy
      // 
      this.chkUseProxy.Checked = true;
      this.chkUseProxy.CheckState = System.Windows.Forms.CheckState.Checked;
      this.chkUseProxy.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.chkUseProxy.Location = new System.Drawing.Point(16, 119);
      this.chkUseProxy.Name = "chkUseProxy";
      this.chkUseProxy.Size = new System.Drawing.Size(136, 16);
      this.chkUseProxy.TabIndex = 1;
      this.chkUseProxy.Text = "Use Proxy";
      // 
      // cmdCancel
      // 
      this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.cmdCancel.Location = new System.Drawing.Point(240, 202);
      this.cmdCancel.Name = "cmdCancel";
      this.cmdCancel.Size = new System.Drawing.Size(64, 24);
      this.cmdCancel.TabIndex = 5;
      this.cmdCancel.Text = "Cancel";
      // 
      // Check4Updates
      // 
      this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
      this.CancelButton = this.cmdCancel;
      this.ClientSize = new System.Drawing.Size(388, 233);
      this.ControlBox = false;
      this.Controls.Add(this.chkUseProxy);
      this.Controls.Add(this.panProxy);
      this.Controls.Add(this.picLogo);
      this.Controls.Add(this.cmdClose);
      this.Controls.Add(this.prgStatus);
      this.Controls.Add(this.lblStatus);
      this.Controls.Add(this.lblMessage);
      this.Controls.Add(this.cmdCancel);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MaximumSize = new System.Drawing.Size(394, 265);
      this.MinimizeBox = false;
      this.MinimumSize = new System.Drawing.Size(394, 265);
      this.Name = "Check4Updates";
      this.ShowInTaskbar = false;
      this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = "Check for Updates....";
      this.panProxy.ResumeLayout(false);
      this.ResumeLayout(false);

    }
    #endregion

    #region InitializeEvents
    private void InitializeEvents()
    {
      this.cmdClose.Click += new System.EventHandler(this.OnCmdStartClick);
      this.chkUseProxy.CheckedChanged += new System.EventHandler(this.OnChkUseProxyCheckedChanged);
    }
    #endregion

    #region InitializeProxy
    private void InitializeProxy()
    {
      try
      {
        UriBuilder uri;
        // Any exception while reading the system default proxy or its address goes to the catch,
        // which turns the proxy option off.
        WebProxy proxy = WebProxy.GetDefaultProxy();
        uri = new UriBuilder(proxy.Address.AbsoluteUri);
        this.txtWebProxy.Text = uri.ToString();
        if (this.txtWebProxy.Text.Length > 0)
        {
          // Drops the last character of the string built by UriBuilder, such as a trailing slash.
          this.txtWebProxy.Text = this.txtWebProxy.Text.Substring(0, this.txtWebProxy.Text.Length - 1);
        }
      }
      catch (Exception)
      {
        // Because the events are already wired, this also disables panProxy.
        this.chkUseProxy.Checked = false;
        this.prgStatus.Enabled = false;
      }
      // Prefills the current user name whether or not a proxy was found.
      this.txtUserName.Text = Environment.UserName;
    }
    #endregion

    #region SetStatusText
    private static void SetStatusText(string text)
    {
        if (Check4UpdatesForm != null)
        {
            Check4UpdatesForm.lblStatus.Text = text;
        }
    }
    #endregion

    #region ShowException
    /// <summary>
    /// Runs on the UI thread through the static overload. It relabels the button Retry and re-adds
    /// OnCmdStartClick, which removes itself on each press, so the next press starts a new check.
    /// </summary>
    private void ShowException()
    {
      if (_Exception != null)
      {
        jalmenia.net.ExceptionManager.HandledExceptionManager.ShowDialog(_Exception.Message, "Failed to retrieve the update data from the server.",
          "Please correct your proxy or network setting", _Exception, MessageBoxButtons.OK, MessageBoxIcon.Error);
        this.cmdClose.Text = "Retry";
        this.cmdClose.Enabled = true;
        this.cmdCancel.Enabled = true;
        this.cmdClose.Click += new System.EventHandler(this.OnCmdStartClick);
      }
    }

    #endregion

    #region ShowConfirmAutoUpdate
    private void ShowConfirmAutoUpdate()
    {
      if (_AutoUpdateConfig != null)
      {
        string text;
        ConfirmAutoUpdate ConfirmAutoUpdateForm = new ConfirmAutoUpdate(_AutoUpdateConfig);

        this.lblStatus.Text = "New updates available.";
        // The dialog is modal, and only an OK result counts as a successful download.
        DialogResult result = ConfirmAutoUpdateForm.ShowDialog();
        if (result == DialogResult.OK)
        {
          this.lblStatus.Text = "New updates successful downloaded.";
          // If an OK result has no RestartRequired, ExecutePostAutoUpdate keeps its previous
          // value.
          if (_AutoUpdateConfig.RestartRequired)
          {
            text = "Close the application to apply the update.\n";
            text += "The new updates will copied to the application folder\nand the application ";
            text += "automatically restarts.\nThe original files were copied into the Backup folder.\n";
            text += "If the update failed, copy the files from the backup folder.";
            MessageBox.Show(text, "Close the application", MessageBoxButtons.OK, MessageBoxIcon.Information);
            _ExecutePostAutoUpdate = true;
          }
        }
        else
        {
          _ExecutePostAutoUpdate = false;
          this.lblStatus.Text = "No updates downloaded.";
        }
        this.cmdClose.Text = "Close";
        this.cmdClose.Enabled = true;
        this.cmdCancel.Visible = false;
        this.chkUseProxy.Checked = false;
        this.chkUseProxy.Enabled = false;

        // OnCmdStartClick is no longer attached at this point, so the button now only closes the
        // form.
        this.cmdClose.Click += new System.EventHandler(this.OnCmdCloseClick);
        if (ConfirmAutoUpdateForm != null)
        {
          ConfirmAutoUpdateForm.Hide();
          ConfirmAutoUpdateForm.Dispose();
          ConfirmAutoUpdateForm = null;
        }
      }
    }
    #endregion

    #region Status ProgressBar

    #region StartStatusTimer
    /// <summary>
    /// Relies on StopStatusTimer running between calls: that method disposes and clears the timer,
    /// so each start attaches its Tick handler to a fresh timer.
    /// </summary>
    private void StartStatusTimer()
    {
      if (_StatusTimer == null)
      {
        _StatusTimer = new System.Windows.Forms.Timer();
      }
      _StatusTimer.Enabled = true;
      _StatusTimer.Tick += new System.EventHandler(OnStatusTimerTick);
      _StatusTimer.Start();
      // Steps once immediately so the bar moves before the first tick.
      prgStatus.Increment(prgStatus.Step);
    }
    #endregion

    #region StopStatusTimer
    private void StopStatusTimer()
    {
      if (_StatusTimer != null)
      {
        _StatusTimer.Tick -= new System.EventHandler(OnStatusTimerTick);
        _StatusTimer.Dispose();
        _StatusTimer = null;
      }
      // Fills the bar to show that the check has ended, whatever the outcome.
      prgStatus.Value = prgStatus.Maximum;
    }
    #endregion

    #endregion

    #region ShowNoUpdatesAvailable
    private void ShowNoUpdatesAvailable()
    {
       this.lblStatus.Text = "No new updates available.";
       this.cmdClose.Text = "Close";
       this.cmdClose.Enabled = true;
			 this.chkUseProxy.Checked = false;
			 this.chkUseProxy.Enabled = false;
			 this.cmdCancel.Visible = false;
			 // As in the confirm path, the start handler is already detached, so a click only
			 // closes the form.
			 this.cmdClose.Click += new System.EventHandler(this.OnCmdCloseClick);
    }
    #endregion
    
    #region static methods

    #region ShowStaticConfirmAutoUpdate
    private static void ShowStaticConfirmAutoUpdate()
    {
       if (Check4UpdatesForm != null)
       {
				  try
				  {
           // Invoke waits until ShowConfirmAutoUpdate returns, which includes the modal confirm
           // dialog. Any exception from Invoke or from the invoked method is swallowed.
           Check4UpdatesForm.Invoke(new MethodInvoker(Check4UpdatesForm.ShowConfirmAutoUpdate));
            }
            catch
				  {
				    // ignore exception
				  }
      }
    }
    #endregion

    #region ShowException
    private static void ShowException(System.Exception exception)
    {
      if (Check4UpdatesForm != null)
      {
        if (exception != null)
        {
          try
          {
            // Stored on the form so the parameterless ShowException can read it after the thread
            // switch; a null exception does nothing.
            Check4UpdatesForm._Exception = exception;
            Check4UpdatesForm.Invoke(new MethodInvoker(Check4UpdatesForm.ShowException));
          }
          catch
          {
            // ignore exception
          }
        }
      }
    }
    #endregion

    #region StopStaticStatusTimer
    private static void StopStaticStatusTimer()
    {
      if (Check4UpdatesForm != null)
      {
		    try
		    {
		      Check4UpdatesForm.Invoke(new MethodInvoker(Check4UpdatesForm.StopStatusTimer));
		    }
		    catch
		    {
		      // ignore exception
		    }
      }
    }
    #endregion

    #region ShowStaticNoUpdatesAvailable
    private static void ShowStaticNoUpdatesAvailable()
    {
       if (Check4UpdatesForm != null)
       {
			   try
			   {
           Check4UpdatesForm.Invoke(new MethodInvoker(Check4UpdatesForm.ShowNoUpdatesAvailable));
            }
            catch
			   {
			     // ignore exception
			   }
      }
    }
    #endregion
    #endregion

    #region events

    #region OnChkUseProxyCheckedChanged
    private void OnChkUseProxyCheckedChanged(object sender, System.EventArgs e)
    {
      this.panProxy.Enabled = this.chkUseProxy.Checked;
    }
    #endregion

    #region OnCmdStartClick
    private void OnCmdStartClick(object sender, System.EventArgs e)
    {
      // Removed so that clicks during the check do nothing. ShowException adds it back for Retry,
      // and the other outcomes attach OnCmdCloseClick instead.
      this.cmdClose.Click -= new System.EventHandler(this.OnCmdStartClick);
      this.cmdClose.Text = "Wait";
      this.cmdClose.Enabled = false;
      this.cmdCancel.Enabled = false;
      // The timer starts before the check so the bar moves while TryAutoUpdate works.
      StartStatusTimer();
      CheckForUpdates(_Url);
    }
    #endregion

    #region OnCmdCloseClick
    private void OnCmdCloseClick(object sender, System.EventArgs e)
    {
      this.Hide();
      this.Close();
    }
    #endregion

    #region OnStatusTimerTick
    private static void OnStatusTimerTick(object sender, System.EventArgs e)
    {
      if (Check4UpdatesForm != null)
      {
        // With Maximum 1000 and the ProgressBar default Step of 10, the bar climbs by 10 on each
        // tick. On the tick after it reaches 1000 it wraps to Minimum 0 and then shows 10, which
        // gives a repeating sweep.
        if (Check4UpdatesForm.prgStatus.Value == Check4UpdatesForm.prgStatus.Maximum)
				{
				  Check4UpdatesForm.prgStatus.Value = Check4UpdatesForm.prgStatus.Minimum;
				}
        Check4UpdatesForm.prgStatus.Increment(Check4UpdatesForm.prgStatus.Step);
      }
    }
    #endregion

    #region OnAutoUpdaterUpdatesAvailable
    private static void OnAutoUpdaterUpdatesAvailable(object sender, System.EventArgs e)
    {
      // Stops the sweep first, so every outcome shows a full bar.
      StopStaticStatusTimer();

      // A positive count opens the confirm dialog. A count of zero means either a failure or
      // nothing new, which the config's Exception tells apart. A negative count shows neither
      // view.
      if (_AutoUpdater != null && _AutoUpdater.AvailableUpdates > 0)
      {
         ShowStaticConfirmAutoUpdate();
      }
      else if (_AutoUpdater != null && _AutoUpdater.AvailableUpdates == 0)
      {
        if (_AutoUpdater.AutoUpdateConfig != null && _AutoUpdater.AutoUpdateConfig.Exception != null)
        {
          ShowException(_AutoUpdater.AutoUpdateConfig.Exception);
        }
        else
        {
           ShowStaticNoUpdatesAvailable();
        }
      }
    }
    #endregion

    #endregion
  }
}
