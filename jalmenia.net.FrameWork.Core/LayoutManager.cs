using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace jalmenia.net.FrameWork.Layout
{
	/// <summary>Keeps the bars of the frame's DotNetBarManager in order, per module.</summary>
	public class LayoutManager
	{
		private readonly DotNetBarManager _DotNetBarManager;
		private readonly Form _Form;
		private readonly Dictionary<string, List<string>> _Layouts = new Dictionary<string, List<string>>();

		public LayoutManager(DotNetBarManager dotNetBarManager, Form form)
		{
			_DotNetBarManager = dotNetBarManager;
			_Form = form;
		}

		/// <summary>The name of the module whose layout is shown, or null.</summary>
		public string CurrentModul { get; set; }

		/// <summary>Removes the bars that hold no items from the manager and from their dock sites.</summary>
		public void DestroyEmptyBars()
		{
			foreach (Bar bar in new List<Bar>(_DotNetBarManager.Bars))
			{
				if (bar.Items.Count == 0)
				{
					_DotNetBarManager.Bars.Remove(bar);
					bar.Dispose();
				}
			}
		}

		/// <summary>Remembers which bars are visible for the current module.</summary>
		public void SaveLayout()
		{
			List<string> visibleBars = new List<string>();
			foreach (Bar bar in _DotNetBarManager.Bars)
			{
				if (bar.Visible)
				{
					visibleBars.Add(bar.Name);
				}
			}
			_Layouts[CurrentModul] = visibleBars;
		}

		/// <summary>Shows the tool window's control and brings it to the front of the frame.</summary>
		public void OnToolWindowViewClick(ToolWindow window, EventArgs e)
		{
			if (window.Control != null)
			{
				window.Control.Visible = true;
				window.Control.BringToFront();
			}
			_Form.Activate();
		}
	}
}
