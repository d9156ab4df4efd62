using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace jalmenia.net.FrameWork.Properties
{
	/// <summary>What a module uses of the frame's settings file.</summary>
	public interface IPropertyManager
	{
		void GetFormPos(Form form);
		void SaveFormPos(Form form);
	}

	/// <summary>
	/// Keeps settings in an XML file whose root element is the title, for example
	/// &lt;jalmenia.net&gt;&lt;FormPos Name="FrameWork" Left Top Width Height WindowState /&gt;&lt;/jalmenia.net&gt;.
	/// With autoSave each change is written at once, else on Dispose.
	/// </summary>
	public class PropertyManager : IPropertyManager, IDisposable
	{
		private readonly string _FileName;
		private readonly bool _AutoSave;
		private readonly XmlDocument _Document = new XmlDocument();

		public PropertyManager(string fileName, string title, bool autoSave)
		{
			_FileName = fileName;
			_AutoSave = autoSave;
			try
			{
				_Document.XmlResolver = null;
				_Document.Load(fileName);
			}
			catch
			{
				_Document.RemoveAll();
				_Document.AppendChild(_Document.CreateElement(XmlConvert.EncodeLocalName(title)));
			}
		}

		private XmlElement FormPos(Form form, bool create)
		{
			XmlElement element = (XmlElement)_Document.DocumentElement.SelectSingleNode(
				string.Format("FormPos[@Name='{0}']", form.Name.Replace("'", "")));
			if (element == null && create)
			{
				element = (XmlElement)_Document.DocumentElement.AppendChild(_Document.CreateElement("FormPos"));
				element.SetAttribute("Name", form.Name);
			}
			return element;
		}

		private static int Number(XmlElement element, string name)
		{
			return int.Parse(element.GetAttribute(name), CultureInfo.InvariantCulture);
		}

		/// <summary>Restores the form's position, size and window state, if the file holds them.</summary>
		public void GetFormPos(Form form)
		{
			XmlElement element = FormPos(form, false);
			if (element == null)
			{
				return;
			}
			Rectangle bounds = new Rectangle(Number(element, "Left"), Number(element, "Top"), Number(element, "Width"), Number(element, "Height"));
			FormWindowState windowState = (FormWindowState)Enum.Parse(typeof(FormWindowState), element.GetAttribute("WindowState"));
			form.StartPosition = FormStartPosition.Manual;
			form.Bounds = bounds;
			form.WindowState = windowState;
			// Loading scales the form to its font; the saved bounds are set again after that.
			form.Load += delegate
			{
				if (form.WindowState == FormWindowState.Normal)
				{
					form.Bounds = bounds;
				}
			};
		}

		/// <summary>Keeps the form's position, size and window state; a maximized form keeps its normal bounds.</summary>
		public void SaveFormPos(Form form)
		{
			Rectangle bounds = form.WindowState == FormWindowState.Normal ? form.Bounds : form.RestoreBounds;
			XmlElement element = FormPos(form, true);
			element.SetAttribute("Left", bounds.Left.ToString(CultureInfo.InvariantCulture));
			element.SetAttribute("Top", bounds.Top.ToString(CultureInfo.InvariantCulture));
			element.SetAttribute("Width", bounds.Width.ToString(CultureInfo.InvariantCulture));
			element.SetAttribute("Height", bounds.Height.ToString(CultureInfo.InvariantCulture));
			element.SetAttribute("WindowState", (form.WindowState == FormWindowState.Minimized ? FormWindowState.Normal : form.WindowState).ToString());
			if (_AutoSave)
			{
				Save();
			}
		}

		private void Save()
		{
			Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(_FileName)));
			_Document.Save(_FileName);
		}

		public void Dispose()
		{
			if (!_AutoSave)
			{
				Save();
			}
		}
	}
}
