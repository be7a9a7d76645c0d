namespace TormeVex
{
	/// <summary>A button of a FENMEROMessageBox: Show returns its Value when it is pressed.</summary>
	public class FENMEROMessageBoxButton
	{
		public string Text { get; set; }
		public string Value { get; set; }
		/// <summary>The line shown under the button, telling what it does.</summary>
		public string HelpText { get; set; }
		/// <summary>Whether Escape presses this button.</summary>
		public bool IsCancelButton { get; set; }
	}
}
