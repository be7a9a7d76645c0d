/*
 * Hosts a RichTextBox under a strip of buttons that toggle bold, italic, underline and strikeout
 * on the selection, switch bullets on or off, and append a date-time stamp at the end. The OK and
 * Cancel buttons close the modal dialog through their DialogResult values, with no click handlers.
 * Cancel is also the form's CancelButton, so Escape cancels. Clicked links are checked by scheme
 * before the shell opens them. A HelpProvider created in the constructor ties the help button and
 * F1 to one page of a compiled help file.
 */
namespace ZALDETIA.WinControls
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Diagnostics;

	/// <summary>
	/// Edits a note as rich text. The caller supplies RTF through ShowNoteDialog and reads it back
	/// from Notes after the dialog closes.
	/// </summary>
	public class NotesDialog : System.Windows.Forms.Form
	{
        System.Windows.Forms.HelpProvider	hpHelpProvider;
        const string HELP_FILE_NAME			= "CalnoVio.chm";
        const string HELP_FILE_TOPIC		= @"CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.RichTextBox richTextNotes;
		private System.Windows.Forms.Panel panel2;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.PictureBox pictureTimeButton;
		private System.Windows.Forms.Button button_ToggleStrikeout;
		private System.Windows.Forms.Button button_ToggleBullet;
		private System.Windows.Forms.Button button_ToggleUnderline;
		private System.Windows.Forms.Button button_ToggleItalic;
		private System.Windows.Forms.Button button_ToggleBold;
		/// <summary>
		/// Because DialogResult is set on both buttons, a click ends ShowDialog with OK or Cancel,
		/// and ShowNoteDialog returns that value.
		/// </summary>
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public NotesDialog()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Add the help provider settings
			//
			hpHelpProvider = new System.Windows.Forms.HelpProvider();
			
			// The help button and F1 open the given topic of the compiled help file.
			HelpButton						= true;
			// The topic constant is given as the keyword together with HelpNavigator.Topic, so it
			// names a page inside the help file rather than a search term.
			hpHelpProvider.HelpNamespace	= HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword			(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator			(this, System.Windows.Forms.HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp				(this, true);

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NotesDialog));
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
			((System.ComponentModel.ISupportInitialize)(this.pictureTimeButton)).BeginInit();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel1.Controls.Add(this.richTextNotes);
			this.panel1.Controls.Add(this.panel2);
			this.panel1.Location = new System.Drawing.Point(0, 0);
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
			this.panel2.Controls.Add(this.pictureTimeButton);
			this.panel2.Controls.Add(this.button_ToggleStrikeout);
			this.panel2.Controls.Add(this.button_ToggleBullet);
			this.panel2.Controls.Add(this.button_ToggleUnderline);
			this.panel2.Controls.Add(this.button_ToggleItalic);
			this.panel2.Controls.Add(this.button_ToggleBold);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel2.Location = new System.Drawing.Point(0, 0);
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
			this.button_ToggleBold.Location = new System.Drawing.Point(0, 0);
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
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(264, 329);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "NotesDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Notes...";
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.pictureTimeButton)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion
			
		private void button_ToggleBold_Click(object sender, System.EventArgs e)
		{
			RichTextBox rtb = this.richTextNotes;
			// SelectionFont is null when the selection mixes fonts, and the toggle then does
			// nothing. The style is rebuilt from the current flags with only bold flipped.
			Font fnt = rtb.SelectionFont;
			if(fnt == null)
				return;
			FontStyle fs = FontStyle.Regular;
			if(fnt.Italic)
				fs |= FontStyle.Italic;
			if(fnt.Underline)
				fs |= FontStyle.Underline;
			if(fnt.Strikeout)
				fs |= FontStyle.Strikeout;
			if(!fnt.Bold)
				fs |= FontStyle.Bold;
			// new Font(fnt, fs) keeps the family and size of the selection font and replaces the
			// whole style. A Bold|Italic selection becomes Italic alone after pressing bold.
			rtb.SelectionFont = new Font(fnt,fs);
		}

		private void button_ToggleItalic_Click(object sender, System.EventArgs e)
		{
			RichTextBox rtb = this.richTextNotes;
			// As for bold, a mixed selection is left alone and only italic is flipped.
			Font fnt = rtb.SelectionFont;
			if(fnt == null)
				return;
			FontStyle fs = FontStyle.Regular;
			if(!fnt.Italic)
				fs |= FontStyle.Italic;
			if(fnt.Underline)
				fs |= FontStyle.Underline;
			if(fnt.Strikeout)
				fs |= FontStyle.Strikeout;
			if(fnt.Bold)
				fs |= FontStyle.Bold;
			// Starting from Bold|Underline without italic, the rebuilt style is
			// Bold|Underline|Italic.
			rtb.SelectionFont = new Font(fnt,fs);
		}

		private void button_ToggleUnderline_Click(object sender, System.EventArgs e)
		{
			RichTextBox rtb = this.richTextNotes;
			// As for bold, a mixed selection is left alone and only underline is flipped.
			Font fnt = rtb.SelectionFont;
			if(fnt == null)
				return;
			FontStyle fs = FontStyle.Regular;
			if(fnt.Italic)
				fs |= FontStyle.Italic;
			if(!fnt.Underline)
				fs |= FontStyle.Underline;
			if(fnt.Strikeout)
				fs |= FontStyle.Strikeout;
			if(fnt.Bold)
				fs |= FontStyle.Bold;
			rtb.SelectionFont = new Font(fnt,fs);
		}

		private void button_ToggleStrikeout_Click(object sender, System.EventArgs e)
		{
			RichTextBox rtb = this.richTextNotes;
			// As for bold, a mixed selection is left alone and only strikeout is flipped.
			Font fnt = rtb.SelectionFont;
			if(fnt == null)
				return;
			FontStyle fs = FontStyle.Regular;
			if(fnt.Italic)
				fs |= FontStyle.Italic;
			if(fnt.Underline)
				fs |= FontStyle.Underline;
			if(!fnt.Strikeout)
				fs |= FontStyle.Strikeout;
			if(fnt.Bold)
				fs |= FontStyle.Bold;
			rtb.SelectionFont = new Font(fnt,fs);
		}

		private void button_ToggleBullet_Click(object sender, System.EventArgs e)
		{
			if(this.richTextNotes.SelectionBullet)
			{
				this.richTextNotes.SelectionBullet = false;
				// Bullets get a four-pixel indent, and clearing the bullet removes the indent
				// again.
				this.richTextNotes.SelectionIndent = 0;
			}
			else
			{
				this.richTextNotes.SelectionBullet = true;
				this.richTextNotes.SelectionIndent = 4;
			}
		}

		private void pictureTimeButton_Click(object sender, System.EventArgs e)
		{
			RichTextBox rtb = this.richTextNotes;
			// Moving the caret to the end with an empty selection makes the SelectionFont set
			// below apply to the text appended there.
			rtb.Select(rtb.TextLength, 0);
			Font fnt = rtb.SelectionFont;
			// With no selection font, the control's Font is used as the base, so the new Font
			// calls always have a prototype.
			if(fnt == null)
				fnt = rtb.Font;
			// FontStyle.Bold replaces every flag, so an italic base still gives a plain bold
			// stamp.
			rtb.SelectionFont = new Font(fnt,FontStyle.Bold);
			
			// AppendText adds at the end of the text, not at the caret, so the stamp always goes
			// last.
			rtb.AppendText("\r\n"+DateTime.Now.ToString("d") + "   " + DateTime.Now.ToLongTimeString()+"\r\n---------------------------\r\n");
			// AppendText leaves the caret at the end, so resetting to Regular there keeps text
			// typed after the stamp from being bold.
			rtb.SelectionFont = new Font(fnt,FontStyle.Regular);
		}

		/// <summary>
		/// ShowDialog blocks until the form closes. Closing through the title bar also returns
		/// Cancel.
		/// </summary>
		public DialogResult ShowNoteDialog(String notesRtf)
		{	
			// The value must be valid RTF; RichTextBox rejects other text with an exception.
			this.richTextNotes.Rtf= notesRtf;

			// Show the dialog
			//
			return(this.ShowDialog());
		}

		public String Notes
		{
			get
			{
				// ShowDialog hides the form rather than disposing it, so the RTF can still be read
				// here after the dialog returns.
				return this.richTextNotes.Rtf;
			}
		}
		/// <summary>
		/// Plain text without formatting, as opposed to the RTF returned by Notes.
		/// </summary>
		public String NotesText
		{
			get
			{
				return this.richTextNotes.Text;
			}
		}

		private void richTextNotes_LinkClicked(object sender, System.Windows.Forms.LinkClickedEventArgs e)
		{	
			// Link text without a scheme, such as a bare host name, fails TryCreate and is
			// ignored.
			Uri uri;
			// Only absolute http, https, ftp and mailto links are handed to the shell; any other
			// link is ignored.
			if (!Uri.TryCreate(e.LinkText, UriKind.Absolute, out uri))
				return;
			// Uri.Scheme is always lower case, so the comparison with these constants holds
			// however the scheme was typed in the note.
			if (uri.Scheme != Uri.UriSchemeHttp &&
				uri.Scheme != Uri.UriSchemeHttps &&
				uri.Scheme != Uri.UriSchemeFtp &&
				uri.Scheme != Uri.UriSchemeMailto)
				return;
			// A failure to open the link is ignored, so the dialog stays open.
			try
			{
				// The normalized AbsoluteUri, not the raw link text, goes to the shell, which
				// opens it with the default handler for its scheme.
				Process p = Process.Start(uri.AbsoluteUri);
			}
			catch (Exception)
			{
			}
		}
	}
}
