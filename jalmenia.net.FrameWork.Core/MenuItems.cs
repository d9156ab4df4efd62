namespace jalmenia.net.FrameWork.MenuItems
{
	/// <summary>A button of the frame's menus; the frame keeps the one of its View menu.</summary>
	public class Button
	{
		public string Text { get; set; }
	}
}
