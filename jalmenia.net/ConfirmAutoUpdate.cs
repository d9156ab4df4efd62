/*
 * Shows the updates found by a check and, on OK, downloads each one into the update folder through
 * the proxy-aware web client. The same config object is read for the list and written back with
 * RestartRequired, which the caller can read after the dialog closes.
 */
using System;
using System.IO;
using System.Net;
using System.Windows.Forms;

namespace jalmenia.net
{
	/// <summary>
	/// Lists the available updates. OK downloads them into the update folder, marks a restart and closes
	/// with DialogResult.OK; Cancel closes with DialogResult.Cancel.
	/// </summary>
	public class ConfirmAutoUpdate : Form
	{
		private readonly AutoUpdateConfig _AutoUpdateConfig;
		private ListView lsvUpdates;
		private Label lblMessage;
		private Button cmdOk;
		private Button cmdCancel;

		public ConfirmAutoUpdate(AutoUpdateConfig autoUpdateConfig)
		{
			_AutoUpdateConfig = autoUpdateConfig;
			InitializeComponent();
			foreach (UpdateFile update in autoUpdateConfig.Updates)
			{
				lsvUpdates.Items.Add(new ListViewItem(new string[] { update.Name, update.Version.ToString() }));
			}
			// OK has no DialogResult of its own, so the dialog stays open until the downloads
			// succeed and the handler closes it.
			cmdOk.Click += new EventHandler(OnCmdOkClick);
		}

		private void InitializeComponent()
		{
			this.lblMessage = new Label();
			this.lsvUpdates = new ListView();
			this.cmdOk = new Button();
			this.cmdCancel = new Button();
			this.SuspendLayout();
			this.lblMessage.Location = new System.Drawing.Point(8, 8);
			this.lblMessage.Size = new System.Drawing.Size(372, 32);
			this.lblMessage.Text = "These updates are available. Download them now? They are applied when the application closes.";
			this.lsvUpdates.Location = new System.Drawing.Point(8, 44);
			this.lsvUpdates.Size = new System.Drawing.Size(372, 140);
			this.lsvUpdates.View = View.Details;
			this.lsvUpdates.FullRowSelect = true;
			this.lsvUpdates.Columns.Add("File", 260);
			this.lsvUpdates.Columns.Add("Version", 100);
			this.cmdOk.Location = new System.Drawing.Point(244, 194);
			this.cmdOk.Size = new System.Drawing.Size(64, 24);
			this.cmdOk.Text = "OK";
			this.cmdCancel.DialogResult = DialogResult.Cancel;
			this.cmdCancel.Location = new System.Drawing.Point(316, 194);
			this.cmdCancel.Size = new System.Drawing.Size(64, 24);
			this.cmdCancel.Text = "Cancel";
			this.AcceptButton = this.cmdOk;
			this.CancelButton = this.cmdCancel;
			this.ClientSize = new System.Drawing.Size(388, 226);
			this.Controls.AddRange(new Control[] { this.lblMessage, this.lsvUpdates, this.cmdOk, this.cmdCancel });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Updates available";
			this.ResumeLayout(false);
		}

		private void OnCmdOkClick(object sender, EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				Directory.CreateDirectory(AutoUpdater.UpdateFolder);
				using (WebClient client = AutoUpdater.CreateWebClient(_AutoUpdateConfig))
				{
					foreach (UpdateFile update in _AutoUpdateConfig.Updates)
					{
						// If a download fails partway, the files already saved stay in the update
						// folder.
						client.DownloadFile(update.Url, Path.Combine(AutoUpdater.UpdateFolder, update.Name));
					}
				}
			}
			catch (Exception exception)
			{
				jalmenia.net.ExceptionManager.HandledExceptionManager.ShowDialog(exception.Message, "The updates were not downloaded.",
					"Please correct your proxy or network setting and try again.", exception, MessageBoxButtons.OK, MessageBoxIcon.Error);
				// Returning here leaves the dialog open and RestartRequired unset, so the user can
				// retry or cancel.
				return;
			}
			_AutoUpdateConfig.RestartRequired = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
