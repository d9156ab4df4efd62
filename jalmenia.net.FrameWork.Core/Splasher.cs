/*
 * Shows one static splash window while the program starts. Show builds it once and ignores further
 * calls. Status writes a label on it, and Close disposes it and clears both fields, so a later
 * Show builds a new one. Show and Status call Application.DoEvents, so the window paints even
 * while startup keeps the UI thread busy.
 */
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace jalmenia.net.Splasher
{
	/// <summary>
	/// The splash window shown while the program starts: the program's Resources/assetm_splash.jpg
	/// with a status line.
	/// </summary>
	public static class Splasher
	{
		private static Form _Form;
		private static Label _Status;

		public static void Show()
		{
			if (_Form != null)
			{
				return;
			}
			_Form = new Form();
			_Form.FormBorderStyle = FormBorderStyle.None;
			_Form.StartPosition = FormStartPosition.CenterScreen;
			_Form.ShowInTaskbar = false;
			// This 480 by 300 size applies only when the image is not found.
			_Form.ClientSize = new Size(480, 300);
			_Form.Text = "jalmenia.net";
			Assembly program = Assembly.GetEntryAssembly();
			// The resource name is the entry assembly's name followed by
			// ".Resources.assetm_splash.jpg". With no entry assembly or no such resource, the
			// window shows only the status label.
			Stream image = program == null ? null : program.GetManifestResourceStream(program.GetName().Name + ".Resources.assetm_splash.jpg");
			if (image != null)
			{
				_Form.BackgroundImage = Image.FromStream(image);
				// The window takes the image's size, replacing the default above.
				_Form.ClientSize = _Form.BackgroundImage.Size;
			}
			_Status = new Label();
			_Status.Dock = DockStyle.Bottom;
			_Status.BackColor = Color.Transparent;
			_Status.ForeColor = Color.White;
			_Form.Controls.Add(_Status);
			_Form.Show();
			Application.DoEvents();
		}

		/// <summary>The status line of the splash window.</summary>
		public static string Status
		{
			// Reads give an empty string while no window is shown.
			get { return _Status == null ? string.Empty : _Status.Text; }
			set
			{
				// Writes before Show or after Close are dropped.
				if (_Status != null)
				{
					_Status.Text = value;
					Application.DoEvents();
				}
			}
		}

		public static void Close()
		{
			if (_Form != null)
			{
				_Form.Close();
				_Form.Dispose();
				_Form = null;
				_Status = null;
			}
		}
	}
}
