/*
 * Shows a fixed-size dialog whose background is a JPEG embedded in the executing assembly, with
 * three strings painted in white over it. The constructor resolves and caches the assembly before
 * building the controls. It then loads the image, wires the two click handlers, and fills two list
 * views from every assembly loaded in the current application domain. MainModul, SubModul and
 * Version are read on each paint pass, so a new value appears at the next repaint. User,
 * Organization and Serial write straight into label text.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;

namespace jalmenia.net
{
  internal class AboutBox : Form
  {

    public AboutBox()
    {
      // Must run before the resource lookup below, which builds the resource name from
      // _AssemblyName.
      GetAssembly();
      InitializeComponent();

      try
      {
        // The resource name is the assembly name, a dot, then "Resources.assetm_splash.jpg". If
        // the resource is missing, the stream is null, loading throws, and the dialog keeps the
        // designer size without a background.
        Image imageBackground = System.Drawing.Image.FromStream(_Assembly.GetManifestResourceStream(_AssemblyName + "Resources.assetm_splash.jpg"));
        // Set after InitializeComponent so the image size replaces the designer's 592x518. The
        // anchored tab control and Close button move and resize with it.
        this.ClientSize = imageBackground.Size;
        this.BackgroundImage = imageBackground;
      }
      catch { }


      // Must follow InitializeComponent, because the handlers attach to cmdClose and
      // lblSuiteDotNet, which only exist once that method has created them.
      InitializeEvents();
      // Runs once per instance, so each new AboutBox lists only the assemblies loaded at the
      // moment it is built.
      InitializeAssemblies();
    }

		/// <summary>
		/// When disposing is true, the designer container is released here, and the base call
		/// disposes the child controls and the form.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

    #region properties

    /// <summary>
		/// Gets or Sets a value for MainModul.
		/// </summary>
		[Browsable(true)]
		[DefaultValue("form")]
		[Description("Gets or Sets a value for MainModul.")]
		public string MainModul 
    {
      get
      {
        // Null and empty look the same to a caller here, but OnPaint treats them differently: an
        // empty string draws nothing visible, and null skips the drawing block.
        if (this._MainModul == null)
        {
          return string.Empty;
        }
        else
        {
          return this._MainModul;
        }
			}
			set
			{
				this._MainModul = value;
			}
		} 

		/// <summary>
		/// Gets or Sets a value for SubModul.
		/// </summary>
		[Browsable(true)]
		[DefaultValue("")]
		[Description("Gets or Sets a value for SubModul.")]
		public string SubModul 
    {
			get
			{
				if (this._SubModul == null)
        {
          return string.Empty;
        }
        else
        {
          return this._SubModul;
        }
			}
			set
			{
				this._SubModul = value;
			}
		}

    /// <summary>
    /// Gets or Sets a value for Version.
    /// </summary>
    [Browsable(true)]
    [DefaultValue("")]
    [Description("Gets or Sets a value for Version.")]
    public string Version
    {
      get
      {
        if (this._Version == null)
        {
          return string.Empty;
        }
        else
        {
          return this._Version;
        }
      }
      set
      {
        this._Version = value;
      }
    }

    /// <summary>
    /// These three properties have no backing field and pass straight through to the label's Text,
    /// so the label shows a new value at once without a form repaint.
    /// </summary>
    public string User
    {
      get
      {
        if (this.lblUser == null)
        {
          return string.Empty;
        }
        else
        {
          return this.lblUser.Text;
        }
      }
      set
      {
        if (this.lblUser != null)
        {
          this.lblUser.Text = value;
        }
      }
    }

    public string Organization
    {
      get
      {
        if (this.lblOrganization == null)
        {
          return string.Empty;
        }
        else
        {
          return this.lblOrganization.Text;
        }
      }
      set
      {
        if (this.lblUser != null)
        {
          this.lblOrganization.Text = value;
        }
      }
    }

    public string Serial
    {
      get
      {
        if (this.lblSerial == null)
        {
          return string.Empty;
        }
        else
        {
          return this.lblSerial.Text;
        }
      }
      set
      {
        if (this.lblUser != null)
        {
          this.lblSerial.Text = value;
        }
      }
    }

    #endregion

    #region variables

    /// <summary>
    /// Font sizes are in points. The positions are client pixels over the splash image.
    /// </summary>
    private const int MAIN_FONT_SIZE = 48;
    private const int SUB_FONT_SIZE = 22;
    private const int VERSION_FONT_SIZE = 18;

    private const int MAIN_POS_X = 5;
    private const int MAIN_POS_Y = 75;

    private const int SUB_POS_X = 150;
    private const int SUB_POS_Y = 135;

    private const int VERSION_POS_X = 150;
    private const int VERSION_POS_Y = 160;

    /// <summary>
    /// Static, so every AboutBox in the process shares one cached assembly and name. An empty name
    /// means it has not been resolved yet, which is what GetAssembly tests.
    /// </summary>
    private static string _AssemblyName = string.Empty;
    private static Assembly _Assembly = null;

    /// <summary>
    /// Painted unless set to null. The public getter turns null into an empty string.
    /// </summary>
    private string _MainModul = "form.";
    private string _SubModul = string.Empty;
    private string _Version = string.Empty;

    private System.Windows.Forms.LinkLabel lblSuiteDotNet;
    private System.Windows.Forms.TabControl tabMain;
    private System.Windows.Forms.TabPage tpagMain;
    private System.Windows.Forms.TabPage tpagDetail;
    private System.Windows.Forms.ColumnHeader colModul;
    private System.Windows.Forms.ListView lsvModul;
    private System.Windows.Forms.ListView lsvDetail;
    private System.Windows.Forms.ColumnHeader colModulDesc;
    private System.Windows.Forms.ColumnHeader colDetailModul;
    private System.Windows.Forms.ColumnHeader colDetailDesc;
    private System.Windows.Forms.ColumnHeader colDetailDate;
    private System.Windows.Forms.ColumnHeader colModulDate;
    private System.Windows.Forms.Button cmdClose;
    private System.Windows.Forms.Label lblCopyRight;
    private System.Windows.Forms.Label lblUserLabel;
    private System.Windows.Forms.Label lblOrganizationLabel;
    private System.Windows.Forms.Label lblSerialLabel;
    private System.Windows.Forms.Label lblUser;
    private System.Windows.Forms.Label lblSerial;
    private System.Windows.Forms.Label lblOrganization;

    private System.ComponentModel.Container components = null;
    
    #endregion

    #region methods

    protected override void OnPaint(PaintEventArgs e)
    {
      Font fntMain;

      // A null field skips that text entirely. The getters only map null to an empty string for
      // callers.
      if (this._MainModul != null)
      {

        // A new font is made and disposed on each paint. The first word is drawn in bold and the
        // suffix in regular weight at the same size and baseline.
        fntMain = new Font("Arial", MAIN_FONT_SIZE, FontStyle.Bold);
        // Only the width of the bold text is used, to place the suffix after it.
        SizeF size = e.Graphics.MeasureString(_MainModul, fntMain);

        e.Graphics.DrawString(_MainModul, fntMain, Brushes.White, MAIN_POS_X, MAIN_POS_Y);
        fntMain.Dispose();

        // show second part
        fntMain = new Font("Arial", MAIN_FONT_SIZE, FontStyle.Regular);
        // MeasureString includes padding, so 20 is taken off to join the two words. For a main
        // text 300 wide, "jalmenia.net" starts at x 280. The width is measured from 0, not from
        // MAIN_POS_X.
        e.Graphics.DrawString("jalmenia.net", fntMain, Brushes.White, (int)size.Width - 20, MAIN_POS_Y);
        fntMain.Dispose();
      }
      // DrawString at a point does not wrap, so a long SubModul or Version runs on past the right
      // edge of the image instead of breaking onto a new line.
      if (this._SubModul != null)
      {
        Font fntSub = new Font("Arial", SUB_FONT_SIZE, FontStyle.Regular);
        e.Graphics.DrawString(_SubModul, fntSub, Brushes.White, SUB_POS_X, SUB_POS_Y);
        fntSub.Dispose();
      }

      if (this._Version != null)
      {
        Font fntVersion = new Font("Arial", VERSION_FONT_SIZE, FontStyle.Regular);
        e.Graphics.DrawString(_Version, fntVersion, Brushes.White, VERSION_POS_X, VERSION_POS_Y);
        fntVersion.Dispose();
      }

      // The background image is drawn before OnPaint runs, so the text lands on top of it. The
      // base call then raises Paint, and any subscriber draws over this text.
      base.OnPaint(e);
    }

    private void InitializeAssemblies()
    {
      AppDomain dom = AppDomain.CurrentDomain;

      foreach (Assembly current in dom.GetAssemblies())
      {
        // Columns are, in order: the name, the file path under the Description header, and the
        // version under the Version header. Items keep the order the domain returns them, because
        // neither list sorts.
        ListViewItem item = new ListViewItem();

        // The name is trimmed before the match below. For example, "jalmenia.net.core" goes to
        // Moduls, while "Jalmenia.Net.Core" fails the case-sensitive test and lands under
        // Assemblies.
        item.Text = current.GetName().Name.Trim();
        item.SubItems.Add(current.Location);
        item.SubItems.Add(current.GetName().Version.ToString());

        // Any assembly whose trimmed name contains "jalmenia.net" (case-sensitive) goes to the
        // Moduls tab. All others go to Assemblies. The Description column holds the file path.
        if (item.Text.IndexOf("jalmenia.net") >= 0)
          this.lsvModul.Items.Add(item);
        else
          this.lsvDetail.Items.Add(item);
      }
    }

    #region Initialize

    /// <summary>
    /// cmdClose is both the form's CancelButton and carries DialogResult.Cancel, so pressing Esc
    /// also closes a modal dialog. The LinkArea covers the first 21 characters of the label text as
    /// its only link.
    /// </summary>
    private void InitializeComponent()
    {
      this.lblSuiteDotNet = new System.Windows.Forms.LinkLabel();
      this.tabMain = new System.Windows.Forms.TabControl();
      this.tpagMain = new System.Windows.Forms.TabPage();
      this.lsvModul = new System.Windows.Forms.ListView();
      this.colModul = new System.Windows.Forms.ColumnHeader();
      this.colModulDesc = new System.Windows.Forms.ColumnHeader();
      this.colModulDate = new System.Windows.Forms.ColumnHeader();
      this.tpagDetail = new System.Windows.Forms.TabPage();
      this.lsvDetail = new System.Windows.Forms.ListView();
      this.colDetailModul = new System.Windows.Forms.ColumnHeader();
      this.colDetailDesc = new System.Windows.Forms.ColumnHeader();
      this.colDetailDate = new System.Windows.Forms.ColumnHeader();
      this.cmdClose = new System.Windows.Forms.Button();
      this.lblCopyRight = new System.Windows.Forms.Label();
      this.lblUserLabel = new System.Windows.Forms.Label();
      this.lblOrganizationLabel = new System.Windows.Forms.Label();
      this.lblSerialLabel = new System.Windows.Forms.Label();
      this.lblUser = new System.Windows.Forms.Label();
      this.lblSerial = new System.Windows.Forms.Label();
      this.lblOrganization = new System.Windows.Forms.Label();
      this.tabMain.SuspendLayout();
      this.tpagMain.SuspendLayout();
      this.tpagDetail.SuspendLayout();
      this.SuspendLayout();
      // 
      // lblSuiteDotNet
      // 
      this.lblSuiteDotNet.BackColor = System.Drawing.Color.Transparent;
      this.lblSuiteDotNet.LinkArea = new System.Windows.Forms.LinkArea(0, 21);
      this.lblSuiteDotNet.Location = new System.Drawing.Point(12, 325);
      this.lblSuiteDotNet.Name = "lblSuiteDotNet";
      this.lblSuiteDotNet.Size = new System.Drawing.Size(96, 18);
      this.lblSuiteDotNet.TabIndex = 0;
      this.lblSuiteDotNet.TabStop = true;
      this.lblSuiteDotNet.Text = "http://jalmenia.example";
      // 
      // tabMain
      // 
      this.tabMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.tabMain.Controls.Add(this.tpagMain);
      this.tabMain.Controls.Add(this.tpagDetail);
      this.tabMain.Location = new System.Drawing.Point(184, 330);
      this.tabMain.Name = "tabMain";
      this.tabMain.SelectedIndex = 0;
      this.tabMain.Size = new System.Drawing.Size(400, 150);
      this.tabMain.TabIndex = 1;
      // 
      // tpagMain
      // 
      this.tpagMain.Controls.Add(this.lsvModul);
      this.tpagMain.Location = new System.Drawing.Point(4, 22);
      this.tpagMain.Name = "tpagMain";
      this.tpagMain.Size = new System.Drawing.Size(392, 124);
      this.tpagMain.TabIndex = 0;
      this.tpagMain.Text = "Moduls";
      // 
      // lsvModul
      // 
      this.lsvModul.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.lsvModul.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
        this.colModul,
        this.colModulDesc,
        this.colModulDate});
      this.lsvModul.Dock = System.Windows.Forms.DockStyle.Fill;
      this.lsvModul.FullRowSelect = true;
      this.lsvModul.HideSelection = false;
      this.lsvModul.Location = new System.Drawing.Point(0, 0);
      this.lsvModul.Name = "lsvModul";
      this.lsvModul.Size = new System.Drawing.Size(392, 124);
      this.lsvModul.TabIndex = 0;
      this.lsvModul.View = System.Windows.Forms.View.Details;
      // 
      // colModul
      // 
      this.colModul.Text = "Modul";
      this.colModul.Width = 119;
      // 
      // colModulDesc
      // 
      this.colModulDesc.Text = "Description";
      this.colModulDesc.Width = 222;
      // 
      // colModulDate
      // 
      this.colModulDate.Text = "Version";
      this.colModulDate.Width = 75;
      // 
      // tpagDetail
      // 
      this.tpagDetail.Controls.Add(this.lsvDetail);
      this.tpagDetail.Location = new System.Drawing.Point(4, 22);
      this.tpagDetail.Name = "tpagDetail";
      this.tpagDetail.Size = new System.Drawing.Size(392, 124);
      this.tpagDetail.TabIndex = 1;
      this.tpagDetail.Text = "Assemblies";
      // 
      // lsvDetail
      // 
      this.lsvDetail.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.lsvDetail.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
        this.colDetailModul,
        this.colDetailDesc,
        this.colDetailDate});
      this.lsvDetail.Dock = System.Windows.Forms.DockStyle.Fill;
      this.lsvDetail.FullRowSelect = true;
      this.lsvDetail.HideSelection = false;
      this.lsvDetail.Location = new System.Drawing.Point(0, 0);
      this.lsvDetail.Name = "lsvDetail";
      this.lsvDetail.Size = new System.Drawing.Size(392, 124);
      this.lsvDetail.TabIndex = 1;
      this.lsvDetail.View = System.Windows.Forms.View.Details;
      // 
      // colDetailModul
      // 
      this.colDetailModul.Text = "Modul";
      this.colDetailModul.Width = 96;
      // 
      // colDetailDesc
      // 
      this.colDetailDesc.Text = "Description";
      this.colDetailDesc.Width = 222;
      // 
      // colDetailDate
      // 
      this.colDetailDate.Text = "Version";
      this.colDetailDate.Width = 75;
      // 
      // cmdClose
      // 
      this.cmdClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.cmdClose.Location = new System.Drawing.Point(527, 488);
      this.cmdClose.Name = "cmdClose";
      this.cmdClose.Size = new System.Drawing.Size(56, 24);
      this.cmdClose.TabIndex = 2;
      this.cmdClose.Text = "Close";
      // 
      // lblCopyRight
      // 
      this.lblCopyRight.BackColor = System.Drawing.Color.Transparent;
      this.lblCopyRight.Location = new System.Drawing.Point(11, 348);
      this.lblCopyRight.Name = "lblCopyRight";
      this.lblCopyRight.Size = new System.Drawing.Size(165, 154);
      this.lblCopyRight.TabIndex = 3;
      this.lblCopyRight.Text = "Warning: This computer program is protected by copyright law and international trearies. Unauthorized reproduction or distribution of this program, or any portion of it, may result in server civil and criminal penalties, and will be prosecuted to the maximum extent possible under the law.";
      // 
      // lblUserLabel
      // 
      this.lblUserLabel.BackColor = System.Drawing.Color.Transparent;
      this.lblUserLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblUserLabel.Location = new System.Drawing.Point(184, 267);
      this.lblUserLabel.Name = "lblUserLabel";
      this.lblUserLabel.Size = new System.Drawing.Size(80, 16);
      this.lblUserLabel.TabIndex = 4;
      this.lblUserLabel.Text = "User";
      // 
      // lblOrganizationLabel
      // 
      this.lblOrganizationLabel.BackColor = System.Drawing.Color.Transparent;
      this.lblOrganizationLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblOrganizationLabel.Location = new System.Drawing.Point(184, 288);
      this.lblOrganizationLabel.Name = "lblOrganizationLabel";
      this.lblOrganizationLabel.Size = new System.Drawing.Size(80, 16);
      this.lblOrganizationLabel.TabIndex = 4;
      this.lblOrganizationLabel.Text = "Organisation";
      // 
      // lblSerialLabel
      // 
      this.lblSerialLabel.BackColor = System.Drawing.Color.Transparent;
      this.lblSerialLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblSerialLabel.Location = new System.Drawing.Point(184, 309);
      this.lblSerialLabel.Name = "lblSerialLabel";
      this.lblSerialLabel.Size = new System.Drawing.Size(80, 16);
      this.lblSerialLabel.TabIndex = 4;
      this.lblSerialLabel.Text = "Serial #";
      // 
      // lblUser
      // 
      this.lblUser.BackColor = System.Drawing.Color.Transparent;
      this.lblUser.Location = new System.Drawing.Point(272, 266);
      this.lblUser.Name = "lblUser";
      this.lblUser.Size = new System.Drawing.Size(312, 16);
      this.lblUser.TabIndex = 4;
      // 
      // lblSerial
      // 
      this.lblSerial.BackColor = System.Drawing.Color.Transparent;
      this.lblSerial.Location = new System.Drawing.Point(272, 312);
      this.lblSerial.Name = "lblSerial";
      this.lblSerial.Size = new System.Drawing.Size(312, 16);
      this.lblSerial.TabIndex = 4;
      // 
      // lblOrganization
      // 
      this.lblOrganization.BackColor = System.Drawing.Color.Transparent;
      this.lblOrganization.Location = new System.Drawing.Point(272, 289);
      this.lblOrganization.Name = "lblOrganization";
      this.lblOrganization.Size = new System.Drawing.Size(312, 16);
      this.lblOrganization.TabIndex = 4;
      // 
      // AboutBox
      // 
      this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
      this.CancelButton = this.cmdClose;
      this.ClientSize = new System.Drawing.Size(592, 518);
      this.Controls.Add(this.lblUserLabel);
      this.Controls.Add(this.lblCopyRight);
      this.Controls.Add(this.cmdClose);
      this.Controls.Add(this.tabMain);
      this.Controls.Add(this.lblSuiteDotNet);
      this.Controls.Add(this.lblOrganizationLabel);
      this.Controls.Add(this.lblSerialLabel);
      this.Controls.Add(this.lblUser);
      this.Controls.Add(this.lblSerial);
      this.Controls.Add(this.lblOrganization);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "AboutBox";
      this.ShowInTaskbar = false;
      this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = "About";
      this.tabMain.ResumeLayout(false);
      this.tpagMain.ResumeLayout(false);
      this.tpagDetail.ResumeLayout(false);
      this.ResumeLayout(false);
    }

    /// <summary>
    /// Called once from the constructor. Calling it again would attach each handler twice, and
    /// every click would then run it twice.
    /// </summary>
    private void InitializeEvents()
    {
      this.cmdClose.Click += new EventHandler(OnCloseOkClick);
      this.lblSuiteDotNet.LinkClicked += new LinkLabelLinkClickedEventHandler(OnLblSuiteDotNetLinkClicked);
    }

    /// <summary>
    /// Resolved once per process and cached in statics. The cached name always ends with a dot.
    /// </summary>
    private static void GetAssembly()
    {
      // The cache is filled on the first construction. Later instances reuse it, so the resource
      // prefix is built only once per process.
      if (AboutBox._Assembly == null)
      {
        AboutBox._Assembly = Assembly.GetExecutingAssembly();
      }
      if (_AssemblyName == string.Empty)
        _AssemblyName = _Assembly.GetName().Name + ".";

    }

    #endregion

    #region Events

    private void OnLblSuiteDotNetLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      // Marks the clicked link as visited so it is drawn in the visited colour. The link is found
      // by its index in the label's Links collection.
      this.lblSuiteDotNet.Links[this.lblSuiteDotNet.Links.IndexOf(e.Link)].Visited = true;
      // Without LinkData, the label text itself is opened as the target.
      string target = e.Link.LinkData != null ? e.Link.LinkData.ToString() : this.lblSuiteDotNet.Text;
      // A URL or file path string passed to Process.Start on .NET Framework opens in the shell's
      // default handler for that target.
      System.Diagnostics.Process.Start(target);
    }

    private void OnCloseOkClick(object sender, EventArgs e)
    {
      // DialogResult Cancel ends a modal dialog by itself. Close is still needed when the form is
      // shown modeless.
      this.Hide();
      this.Close();
    }

    #endregion
    #endregion
  }
}
