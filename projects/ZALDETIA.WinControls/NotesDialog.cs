/*
 * Lets the user edit notes in a rich text box, with a toolbar of toggle buttons for bold, italic,
 * underline, strikeout and bullets, and a picture that appends a bold date and time stamp. Callers
 * load content with ShowNoteDialogRtf or ShowNoteDialogText, which fill the text box and then show
 * the dialog modally. After it returns they read the result through Notes or NotesText. OK and
 * Cancel close the dialog through their DialogResult values, and Escape maps to Cancel.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// Dialog to handle attached notes.
	/// </summary>
	public class NotesDialog : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.RichTextBox richTextNotes;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Button button_ToggleStrikeout;
		private System.Windows.Forms.Button button_ToggleBullet;
		private System.Windows.Forms.Button button_ToggleUnderline;
		private System.Windows.Forms.Button button_ToggleItalic;
		private System.Windows.Forms.Button button_ToggleBold;
		private System.Windows.Forms.PictureBox pictureTimeButton;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		
		/// <summary>
		/// Dispose releases this container when it is set; InitializeComponent never assigns it.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public NotesDialog()
		{
			InitializeComponent();
		}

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

		/// <summary>
		/// Puts the toolbar panel2 at the top of panel1 and lets the text box fill the rest, with
		/// OK and Cancel below panel1; the images are loaded from the form's resources by name.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(NotesDialog));
			this.panel1 = new System.Windows.Forms.Panel();
			this.richTextNotes = new System.Windows.Forms.RichTextBox();
			this.panel2 = new System.Windows.Forms.Panel();
			this.pictureTimeButton = new System.Windows.Forms.PictureBox();
			this.button_ToggleStrikeout = new System.Windows.Forms.Button();
			this.button_ToggleBullet = new System.Windows.Forms.Button();
			this.button_ToggleUnderline = new System.Windows.Forms.Button();
			this.button_ToggleItalic = new System.Windows.Forms.Button();
			this.button_ToggleBold = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.richTextNotes,
																				 this.panel2});
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(264, 296);
			this.panel1.TabIndex = 41;
			// 
			// richTextNotes
			// 
			this.richTextNotes.Dock = System.Windows.Forms.DockStyle.Fill;
			this.richTextNotes.Location = new System.Drawing.Point(0, 25);
			this.richTextNotes.Name = "richTextNotes";
			this.richTextNotes.Size = new System.Drawing.Size(260, 267);
			this.richTextNotes.TabIndex = 39;
			this.richTextNotes.Text = "";
			this.richTextNotes.LinkClicked += new System.Windows.Forms.LinkClickedEventHandler(this.richTextNotes_LinkClicked);
			// 
			// panel2
			// 
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.pictureTimeButton,
																				 this.button_ToggleStrikeout,
																				 this.button_ToggleBullet,
																				 this.button_ToggleUnderline,
																				 this.button_ToggleItalic,
																				 this.button_ToggleBold});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(260, 25);
			this.panel2.TabIndex = 40;
			// 
			// pictureTimeButton
			// 
			this.pictureTimeButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.pictureTimeButton.Image = ((System.Drawing.Image)(resources.GetObject("pictureTimeButton.Image")));
			this.pictureTimeButton.Location = new System.Drawing.Point(232, 0);
			this.pictureTimeButton.Name = "pictureTimeButton";
			this.pictureTimeButton.Size = new System.Drawing.Size(29, 28);
			this.pictureTimeButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureTimeButton.TabIndex = 44;
			this.pictureTimeButton.TabStop = false;
			this.pictureTimeButton.Click += new System.EventHandler(this.pictureTimeButton_Click);
			// 
			// button_ToggleStrikeout
			// 
			this.button_ToggleStrikeout.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Strikeout, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.button_ToggleStrikeout.Location = new System.Drawing.Point(96, 0);
			this.button_ToggleStrikeout.Name = "button_ToggleStrikeout";
			this.button_ToggleStrikeout.Size = new System.Drawing.Size(32, 24);
			this.button_ToggleStrikeout.TabIndex = 43;
			this.button_ToggleStrikeout.Text = "AB";
			this.button_ToggleStrikeout.Click += new System.EventHandler(this.button_ToggleStrikeout_Click);
			// 
			// button_ToggleBullet
			// 
			this.button_ToggleBullet.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.button_ToggleBullet.Image = ((System.Drawing.Image)(resources.GetObject("button_ToggleBullet.Image")));
			this.button_ToggleBullet.Location = new System.Drawing.Point(128, 0);
			this.button_ToggleBullet.Name = "button_ToggleBullet";
			this.button_ToggleBullet.Size = new System.Drawing.Size(32, 24);
			this.button_ToggleBullet.TabIndex = 42;
			this.button_ToggleBullet.Click += new System.EventHandler(this.button_ToggleBullet_Click);
			// 
			// button_ToggleUnderline
			// 
			this.button_ToggleUnderline.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.button_ToggleUnderline.Location = new System.Drawing.Point(64, 0);
			this.button_ToggleUnderline.Name = "button_ToggleUnderline";
			this.button_ToggleUnderline.Size = new System.Drawing.Size(32, 24);
			this.button_ToggleUnderline.TabIndex = 41;
			this.button_ToggleUnderline.Text = "U";
			this.button_ToggleUnderline.Click += new System.EventHandler(this.button_ToggleUnderline_Click);
			// 
			// button_ToggleItalic
			// 
			this.button_ToggleItalic.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.button_ToggleItalic.Location = new System.Drawing.Point(32, 0);
			this.button_ToggleItalic.Name = "button_ToggleItalic";
			this.button_ToggleItalic.Size = new System.Drawing.Size(32, 24);
			this.button_ToggleItalic.TabIndex = 40;
			this.button_ToggleItalic.Text = "I";
			this.button_ToggleItalic.Click += new System.EventHandler(this.button_ToggleItalic_Click);
			// 
			// button_ToggleBold
			// 
			this.button_ToggleBold.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.button_ToggleBold.Name = "button_ToggleBold";
			this.button_ToggleBold.Size = new System.Drawing.Size(32, 24);
			this.button_ToggleBold.TabIndex = 39;
			this.button_ToggleBold.Text = "B";
			this.button_ToggleBold.Click += new System.EventHandler(this.button_ToggleBold_Click);
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(151, 300);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(51, 23);
			this.btnOK.TabIndex = 42;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(208, 300);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(51, 23);
			this.btnCancel.TabIndex = 42;
			this.btnCancel.Text = "Cancel";
			// 
			// NotesDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(264, 329);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.btnOK,
																		  this.panel1,
																		  this.btnCancel});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NotesDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Notes...";
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		private void button_ToggleBold_Click(object sender, System.EventArgs e)
		{
			// SelectionFont is null when the selection mixes fonts, so the toggle then does
			// nothing.
			Font font = richTextNotes.SelectionFont;
			if (font == null)
				return;
			// Example: for a bold, underlined selection this builds Regular|Underline and adds no
			// Bold, so clicking Bold leaves the text underlined only.
			FontStyle newFontStyle = FontStyle.Regular;
			if (font.Italic)
				newFontStyle |= FontStyle.Italic;
			if (font.Underline)
				newFontStyle |= FontStyle.Underline;
			if (font.Strikeout)
				newFontStyle |= FontStyle.Strikeout;

			// The style is rebuilt from Regular, so only this flag flips and the other three are
			// kept as they were.
			if (!font.Bold) 
				newFontStyle |= FontStyle.Bold;

			// The new font keeps the family and size of the selection font. With an empty
			// selection it applies to the text typed next at the caret.
			richTextNotes.SelectionFont = new Font(font, newFontStyle);
		}

		/// <summary>
		/// Same pattern as the bold toggle, with Italic as the flag that flips.
		/// </summary>
		private void button_ToggleItalic_Click(object sender, System.EventArgs e)
		{
			Font font = richTextNotes.SelectionFont;
			if (font == null)
				return;
			FontStyle newFontStyle = FontStyle.Regular;
			if (!font.Italic)
				newFontStyle |= FontStyle.Italic;
			if (font.Underline)
				newFontStyle |= FontStyle.Underline;
			if (font.Strikeout)
				newFontStyle |= FontStyle.Strikeout;

			if (font.Bold)
				newFontStyle |= FontStyle.Bold;

			richTextNotes.SelectionFont = new Font(font, newFontStyle);
		}

		/// <summary>
		/// Same pattern, with Underline as the flag that flips.
		/// </summary>
		private void button_ToggleUnderline_Click(object sender, System.EventArgs e)
		{
			Font font = richTextNotes.SelectionFont;
			if (font == null)
				return;
			FontStyle newFontStyle = FontStyle.Regular;
			if (font.Italic)
				newFontStyle |= FontStyle.Italic;
			if (!font.Underline)
				newFontStyle |= FontStyle.Underline;
			if (font.Strikeout)
				newFontStyle |= FontStyle.Strikeout;

			if (font.Bold)
				newFontStyle |= FontStyle.Bold;

			richTextNotes.SelectionFont = new Font(font, newFontStyle);
		}

		/// <summary>
		/// Same pattern, with Strikeout as the flag that flips.
		/// </summary>
		private void button_ToggleStrikeout_Click(object sender, System.EventArgs e)
		{
			Font font = richTextNotes.SelectionFont;
			if (font == null)
				return;
			FontStyle newFontStyle = FontStyle.Regular;
			if (font.Italic)
				newFontStyle |= FontStyle.Italic;
			if (font.Underline)
				newFontStyle |= FontStyle.Underline;
			if (!font.Strikeout)
				newFontStyle |= FontStyle.Strikeout;

			if (font.Bold)
				newFontStyle |= FontStyle.Bold;

			richTextNotes.SelectionFont = new Font(font, newFontStyle);
		}

		private void button_ToggleBullet_Click(object sender, System.EventArgs e)
		{
			if (richTextNotes.SelectionBullet)
			{
				richTextNotes.SelectionBullet = false;
				richTextNotes.SelectionIndent = 0;
			}
			else
			{
				richTextNotes.SelectionBullet = true;
				// Bulleted paragraphs are indented by 4 pixels; removing the bullet resets the
				// indent to 0.
				richTextNotes.SelectionIndent = 4;
			}
		}

		private void pictureTimeButton_Click(object sender, System.EventArgs e)
		{
			// Fall back to the control's font when the selection mixes fonts, so a stamp is still
			// inserted.
			Font font = richTextNotes.SelectionFont;
			if (font == null)
				font = richTextNotes.Font;
			// This font carries only Bold, so italic, underline or strikeout of the selection are
			// dropped.
			richTextNotes.Select(richTextNotes.TextLength, 0);
			richTextNotes.SelectionFont = new Font(font, FontStyle.Bold);
			// AppendText always writes at the end of the text, not at the caret.
			richTextNotes.AppendText("\r\n" + DateTime.Now.ToString("d") + "   " + DateTime.Now.ToLongTimeString() + "\r\n---------------------------\r\n");
			// Resets the font at the end to Regular, so text typed after the stamp is not bold.
			richTextNotes.SelectionFont = new Font(font, FontStyle.Regular);

		}

		public DialogResult ShowNoteDialogRtf(string notesRtf)
		{
			// The content is loaded before ShowDialog so it is visible when the dialog opens.
			richTextNotes.Rtf = notesRtf;
			return ShowDialog();
		}

		/// <summary>
		/// Plain text loaded here is still read back as RTF through Notes, including any formatting
		/// the user adds.
		/// </summary>
		public DialogResult ShowNoteDialogText(string notesText)
		{
			richTextNotes.Text = notesText;
			return ShowDialog();
		}

		/// <summary>
		/// Returns RTF even when the notes were loaded as plain text.
		/// </summary>
		public string Notes { get { return richTextNotes.Rtf; } }
		public string NotesText { get { return richTextNotes.Text; } }

		private void richTextNotes_LinkClicked(object sender, System.Windows.Forms.LinkClickedEventArgs e)
		{
			// A failure to start the handler for a link is swallowed so the dialog stays open.
			try
			{
				Uri link;
				// Only absolute links that are neither file paths nor UNC shares are opened;
				// anything else in the text is ignored when clicked.
				if (Uri.TryCreate(e.LinkText, UriKind.Absolute, out link) && !link.IsFile && !link.IsUnc)
					System.Diagnostics.Process.Start(e.LinkText);
			}
			catch{}
		}
	}
}
