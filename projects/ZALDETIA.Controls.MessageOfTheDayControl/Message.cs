/*
 * A user control that shows one message of the day: a header panel with the title and the posted
 * date, above a read-only rich text body. Initialize copies a clsMessageOfTheDay into these child
 * controls. Clicking a link in the body opens it only if it is an absolute web or mail address.
 * Clicking the title, or the body while it has no vertical scroll bar, gives focus to the parent
 * control. Dispose also releases the tooltip that Initialize creates.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.InteropServices;
using TormeVex.MessageOfTheDay;

namespace ZALDETIA.Controls.MessageOfTheDayControl
{
	/// <summary>
	/// Summary description for Message.
	/// </summary>
	public class Message : System.Windows.Forms.UserControl
	{
		#region DLL Calls for Scroll Bar Testing

		/// <summary>
		/// Win32 call that returns one long value of a window; here it reads the body's style bits.
		/// </summary>
		[DllImport("user32.dll", SetLastError = true)]
		public static extern int GetWindowLong(IntPtr hWnd,int nIndex);

		#endregion

		#region Private Members

		private clsMessageOfTheDay m_oMessage;

		#endregion
		
		#region Control Declarations

		private System.Windows.Forms.Panel pnlMsgHeader;
		private System.Windows.Forms.Panel pnlMsgContents;
		private System.Windows.Forms.Label lblMsgTitle;
		private System.Windows.Forms.Label lblDatePosted;
		private System.Windows.Forms.RichTextBox rtxtMessage;
		private System.Windows.Forms.ToolTip toolTip;

		#endregion
		
		#region Component Designer Declarations

		private System.ComponentModel.Container components = null;
		
		#endregion
		
		#region Public Methods

		public Message()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// A null message is still stored but returns early, so any earlier title and text stay on
		/// screen. A Format other than Plain or RTF leaves the body text unchanged.
		/// </summary>
		public void Initialize(clsMessageOfTheDay message)
		{

			m_oMessage = message;

			// Check for null message
			if (m_oMessage == null)
				return;

			// The ToolTip is created once and reused; Dispose releases it.
			if (toolTip == null)
				toolTip = new ToolTip();
			toolTip.SetToolTip(lblMsgTitle, m_oMessage.Title);
			lblMsgTitle.Text = m_oMessage.Title;
			lblDatePosted.Text = m_oMessage.LastUpdated.ToString();
                
			switch(m_oMessage.Format)
			{
				case MessageFormat.Plain:
					rtxtMessage.Text = m_oMessage.Contents;
					break;
				case MessageFormat.RTF:
					// Contents must be valid RTF markup here, or the RichTextBox setter throws.
					rtxtMessage.Rtf = m_oMessage.Contents;
					break;
			}
		}
		#endregion
		
		#region Event Handlers

		private void rtxtMessage_LinkClicked(object sender, LinkClickedEventArgs e)
		{
			if(!String.IsNullOrEmpty(e.LinkText))
			{
				Uri linkUri;
				if (Uri.TryCreate(e.LinkText, UriKind.Absolute, out linkUri) && isWebLink(linkUri))
				{
					Process.Start(linkUri.AbsoluteUri);
				}
			}
		}


		private static bool isWebLink(Uri uri)
		{
			return uri.Scheme == Uri.UriSchemeHttp
				|| uri.Scheme == Uri.UriSchemeHttps
				|| uri.Scheme == Uri.UriSchemeFtp
				|| uri.Scheme == Uri.UriSchemeMailto;
		}

		private void lblMsgTitle_Click(object sender, EventArgs e)
		{
			this.Parent.Focus();
		}

		private void rtxtMessage_Click(object sender, EventArgs e)
		{
			// Focus stays in the body while it can scroll, so the user can still scroll it.
			if (checkRichTextBoxVScrollVisible())
			{
				// Do Nothing
			}
			else
			{
				this.Parent.Focus();
			}
		}

		/// <summary>
		/// This method determines whether or not the vertical scroll bar is visible.
		/// This works with the RichTextBox control by using an API DLL.
		/// </summary>
		/// <returns>True if the vertical scroll bar is visible otherwise false</returns>
		private Boolean checkRichTextBoxVScrollVisible()
		{
			
			// GWL_STYLE selects the window style; WS_VSCROLL is its vertical scroll bar bit.
			const int GWL_STYLE = -16;
			const int WS_VSCROLL = 0x00200000;

			// Check if the scroll bar is visible
			int retVal = GetWindowLong(rtxtMessage.Handle, GWL_STYLE);
			bool bRetVal = ((retVal & (int)WS_VSCROLL) != 0);

			return (bRetVal);
		}

		#endregion
		
		#region Standard Designer Code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed parts are released only when disposing is true.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
				if (toolTip != null)
				{
					toolTip.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Message));
			this.pnlMsgHeader = new System.Windows.Forms.Panel();
			this.lblDatePosted = new System.Windows.Forms.Label();
			this.lblMsgTitle = new System.Windows.Forms.Label();
			this.pnlMsgContents = new System.Windows.Forms.Panel();
			this.rtxtMessage = new System.Windows.Forms.RichTextBox();
			this.pnlMsgHeader.SuspendLayout();
			this.pnlMsgContents.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlMsgHeader
			// 
			this.pnlMsgHeader.BackColor = System.Drawing.Color.Silver;
			this.pnlMsgHeader.Controls.Add(this.lblDatePosted);
			this.pnlMsgHeader.Controls.Add(this.lblMsgTitle);
			resources.ApplyResources(this.pnlMsgHeader, "pnlMsgHeader");
			this.pnlMsgHeader.Name = "pnlMsgHeader";
			// 
			// lblDatePosted
			// 
			resources.ApplyResources(this.lblDatePosted, "lblDatePosted");
			this.lblDatePosted.ForeColor = System.Drawing.Color.Red;
			this.lblDatePosted.Name = "lblDatePosted";
			// 
			// lblMsgTitle
			// 
			this.lblMsgTitle.AutoEllipsis = true;
			resources.ApplyResources(this.lblMsgTitle, "lblMsgTitle");
			this.lblMsgTitle.Name = "lblMsgTitle";
			this.lblMsgTitle.Click += new System.EventHandler(this.lblMsgTitle_Click);
			// 
			// pnlMsgContents
			// 
			this.pnlMsgContents.BackColor = System.Drawing.Color.White;
			this.pnlMsgContents.Controls.Add(this.rtxtMessage);
			resources.ApplyResources(this.pnlMsgContents, "pnlMsgContents");
			this.pnlMsgContents.Name = "pnlMsgContents";
			// 
			// rtxtMessage
			// 
			resources.ApplyResources(this.rtxtMessage, "rtxtMessage");
			this.rtxtMessage.Name = "rtxtMessage";
			this.rtxtMessage.ReadOnly = true;
			this.rtxtMessage.Click += new System.EventHandler(this.rtxtMessage_Click);
			this.rtxtMessage.LinkClicked += new System.Windows.Forms.LinkClickedEventHandler(this.rtxtMessage_LinkClicked);
			// 
			// Message
			// 
			this.Controls.Add(this.pnlMsgContents);
			this.Controls.Add(this.pnlMsgHeader);
			this.Name = "Message";
			resources.ApplyResources(this, "$this");
			this.pnlMsgHeader.ResumeLayout(false);
			this.pnlMsgContents.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
		#endregion
	}

}
