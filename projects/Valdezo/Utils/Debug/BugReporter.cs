// The dialog that shows an error report.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Valdezo.Utils.Debug
{
	/// <summary>
	/// A fixed-size dialog with a read-only, scrollable text box and a Close button that returns
	/// DialogResult.OK; because it is the AcceptButton, Enter also presses it.
	/// </summary>
	public class BugReporter : Form
	{
		private TextBox errorText = new TextBox();
		private string lastError;

		public BugReporter()
		{
			Text = "ValdezoChart-Error";
			ClientSize = new Size(420, 240);
			StartPosition = FormStartPosition.CenterScreen;
			errorText.Multiline = true;
			errorText.ReadOnly = true;
			errorText.ScrollBars = ScrollBars.Vertical;
			errorText.SetBounds(10, 10, 400, 184);
			Button close = new Button();
			close.Text = "Close";
			close.DialogResult = DialogResult.OK;
			close.SetBounds(335, 204, 75, 26);
			AcceptButton = close;
			Controls.AddRange(new Control[] { errorText, close });
		}

		/// <summary>Whether this error is the one shown last.</summary>
		public bool SameBug(string text)
		{
			// Uses plain string equality, so identical text counts as the same bug; before any
			// SetErrorText, only null matches.
			return text == lastError;
		}

		public void SetErrorText(string text)
		{
			lastError = text;
			errorText.Text = text;
		}
	}
}
