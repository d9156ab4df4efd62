// Stand-in for DevComponents.DotNetBar (a commercial docking and tool bar library that no registry serves):
// only the members the frame calls. Dock sites are docked controls as thick as the bars in them; bars are kept in a list.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
	public enum eDotNetBarStyle
	{
		Office2003
	}

	/// <summary>An item of a bar, such as a dock tab.</summary>
	public class BaseItem
	{
		public string Name { get; set; }
	}

	/// <summary>A tool bar or dock bar of the manager.</summary>
	public class Bar : Control
	{
		private readonly List<BaseItem> _Items = new List<BaseItem>();

		public IList<BaseItem> Items { get { return _Items; } }
	}

	/// <summary>A dock window holding one control.</summary>
	public class ToolWindow : BaseItem
	{
		public Control Control { get; set; }
	}

	/// <summary>
	/// A docked area at one side of the form that holds bars. Like the real one it is as thick as the bars docked in
	/// it, whatever size it is given: an empty site takes no room at its side.
	/// </summary>
	public class DockSite : Control
	{
		public int BackgroundImageAlpha { get; set; }

		protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
		{
			bool side = Dock == DockStyle.Left || Dock == DockStyle.Right;
			int thickness = 0;
			foreach (Control bar in Controls)
			{
				thickness = Math.Max(thickness, side ? bar.Right : bar.Bottom);
			}
			if (side)
			{
				width = thickness;
			}
			else if (Dock == DockStyle.Top || Dock == DockStyle.Bottom)
			{
				height = thickness;
			}
			base.SetBoundsCore(x, y, width, height, specified);
		}
	}

	public class DockTabChangeEventArgs : EventArgs
	{
		public bool Cancel { get; set; }
		public BaseItem NewTab { get; set; }
	}

	public class BarClosingEventArgs : EventArgs
	{
		public bool Cancel { get; set; }
	}

	/// <summary>Holds the bars of a form and the four dock sites they dock to.</summary>
	public class DotNetBarManager : Component
	{
		public delegate void DockTabChangeEventHandler(object sender, DockTabChangeEventArgs e);
		public delegate void BarClosingEventHandler(object sender, BarClosingEventArgs e);

		private readonly List<Bar> _Bars = new List<Bar>();

		public DotNetBarManager(IContainer container)
		{
			container.Add(this);
		}

		public event DockTabChangeEventHandler DockTabChange;
		public event BarClosingEventHandler BarClosing;

		public Form ParentForm { get; set; }
		public string DefinitionName { get; set; }
		public bool MdiSystemItemVisible { get; set; }
		public bool ShowCustomizeContextMenu { get; set; }
		public ImageList Images { get; set; }
		public ImageList ImagesLarge { get; set; }
		public ImageList ImagesMedium { get; set; }
		public eDotNetBarStyle Style { get; set; }
		public DockSite BottomDockSite { get; set; }
		public DockSite LeftDockSite { get; set; }
		public DockSite RightDockSite { get; set; }
		public DockSite TopDockSite { get; set; }
		public IList<Bar> Bars { get { return _Bars; } }
	}
}
