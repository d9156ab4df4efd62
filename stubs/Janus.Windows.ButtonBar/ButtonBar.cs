// Stand-in for Janus.Windows.ButtonBar (a commercial button bar library that no registry serves): only the
// item click arguments the frame's handler takes.
using System;

namespace Janus.Windows.ButtonBar
{
	public class ButtonBarItem
	{
		public string TagString { get; set; }
	}

	public class ItemEventArgs : EventArgs
	{
		public ItemEventArgs(ButtonBarItem item)
		{
			Item = item;
		}

		public ButtonBarItem Item { get; private set; }
	}
}
