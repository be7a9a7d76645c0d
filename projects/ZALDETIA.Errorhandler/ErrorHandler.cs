/*
 * Shows an error dialog for one exception. The constructor first gathers an ErrorInformation from
 * the config, application and version details, the full exception chain and the environment, and
 * then builds the tabs from it. The Error tab holds the message text and a box for the user's
 * description, the Environment tab uses the same gathered data, and a Support tab is added only
 * when the config has contact information. Print copies the typed description into the gathered
 * data and previews a report made by ReportCreator from it.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using ReportPrinting;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// The error dialog: shows an exception with its inner exceptions, the environment and the
	/// support contacts, and prints the error report.
	/// </summary>
	public class ErrorHandler : Form
	{
		/// <summary>
		/// Built once in the constructor and shared by the environment tab, the support tab and
		/// printing.
		/// </summary>
		private readonly ErrorInformation m_oErrorInformation;
		/// <summary>
		/// Kept as a field because the print handler reads its text.
		/// </summary>
		private readonly TextBox textDescription;

		public ErrorHandler(Exception Error) : this(null, Error)
		{
		}

		public ErrorHandler(Icon FormIcon, Exception Error)
		{
			m_oErrorInformation = CreateErrorInformation(Error);

			Text = "Error";
			if (FormIcon != null)
				Icon = FormIcon;
			Size = new Size(640, 480);
			StartPosition = FormStartPosition.CenterParent;

			TextBox textError = new TextBox();
			textError.Name = "textError";
			textError.Multiline = true;
			textError.ReadOnly = true;
			textError.ScrollBars = ScrollBars.Both;
			textError.Dock = DockStyle.Fill;
			// This text shows at most five exceptions, while ErrorInformation keeps the whole
			// chain; with seven nested exceptions, the text shows five and ErrorInformation holds
			// all seven.
			textError.Text = CommonFunctions.CreateErrorMessage(Error);

			textDescription = new TextBox();
			textDescription.Name = "textDescription";
			textDescription.Multiline = true;
			textDescription.Dock = DockStyle.Bottom;
			textDescription.Height = 60;
			Label labelDescription = new Label();
			labelDescription.Text = "Please describe what you were doing when the error occurred:";
			labelDescription.Dock = DockStyle.Bottom;

			TabPage tabError = new TabPage("Error");
			tabError.Controls.Add(textError);
			tabError.Controls.Add(labelDescription);
			// The bottom-docked controls added last are docked first, so the description box sits
			// at the very bottom, the label above it, and the error text fills the rest.
			tabError.Controls.Add(textDescription);

			EnvironmentControl oEnvironment = new EnvironmentControl();
			oEnvironment.Dock = DockStyle.Fill;
			oEnvironment.Initialize(m_oErrorInformation);
			TabPage tabEnvironment = new TabPage("Environment");
			tabEnvironment.Controls.Add(oEnvironment);

			TabControl tabs = new TabControl();
			tabs.Dock = DockStyle.Fill;
			tabs.TabPages.Add(tabError);
			tabs.TabPages.Add(tabEnvironment);

			if (m_oErrorInformation.ErrorConfigSettings.HaveContactInfo)
			{
				ContactControl oContact = new ContactControl();
				oContact.Dock = DockStyle.Fill;
				oContact.Initialize(m_oErrorInformation);
				TabPage tabContact = new TabPage("Support");
				tabContact.Controls.Add(oContact);
				tabs.TabPages.Add(tabContact);
			}

			// Both buttons dock right; Close, added later, is docked first and sits at the far
			// right, with Print to its left.
			Button buttonPrint = new Button();
			buttonPrint.Text = "Print...";
			buttonPrint.Dock = DockStyle.Right;
			buttonPrint.Click += buttonPrint_Click;
			Button buttonClose = new Button();
			buttonClose.Text = "Close";
			buttonClose.Dock = DockStyle.Right;
			// In a modal dialog, this result closes the form. Because Close is also the Accept and
			// Cancel button, Enter and Escape close it too.
			buttonClose.DialogResult = DialogResult.OK;
			Panel panelButtons = new Panel();
			panelButtons.Dock = DockStyle.Bottom;
			panelButtons.Height = 32;
			panelButtons.Padding = new Padding(4);
			panelButtons.Controls.Add(buttonPrint);
			panelButtons.Controls.Add(buttonClose);

			// Added before the button panel so the tabs fill what the bottom panel leaves.
			Controls.Add(tabs);
			Controls.Add(panelButtons);
			AcceptButton = buttonClose;
			CancelButton = buttonClose;
		}

		private static ErrorInformation CreateErrorInformation(Exception Error)
		{
			ErrorInformation oInformation = new ErrorInformation();
			oInformation.ErrorConfigSettings = new ErrorConfig();

			GeneralErrorInformation oGeneral = new GeneralErrorInformation();
			oGeneral.Application = Application.ProductName;
			oGeneral.Version = Application.ProductVersion;
			// The file's name comes from ErrorConfig and is looked up next to the executable. If
			// the file exists, its trimmed content replaces ProductVersion.
			string sVersionFile = Path.Combine(Application.StartupPath, oInformation.ErrorConfigSettings.VersionInfoFile);
			if (File.Exists(sVersionFile))
				oGeneral.Version = CommonFunctions.ReadFile(sVersionFile).Trim();
			oGeneral.Region = RegionInfo.CurrentRegion.DisplayName;
			oGeneral.Date = DateTime.Now;
			oGeneral.DateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
			oGeneral.TimeZone = TimeZone.CurrentTimeZone.StandardName;
			oInformation.GeneralErrorInformation = oGeneral;

			// Levels count from 1 at the outermost exception, so a chain of three gives 1, 2 and
			// 3; a null Error adds none.
			int iLevel = 1;
			for (Exception oError = Error; oError != null; oError = oError.InnerException)
			{
				oInformation.ExceptionErrorInformations.Add(new ExceptionErrorInformation(oError, iLevel++));
			}

			oInformation.EnvironmentErrorInformation = new EnvironmentErrorInformation();
			return oInformation;
		}

		private void buttonPrint_Click(object sender, EventArgs e)
		{
			// Copied on every print, so the report carries the description as it reads at that
			// moment.
			m_oErrorInformation.GeneralErrorInformation.UserEnteredDescription = textDescription.Text;
			// Both objects are disposed once the preview is closed.
			using (ReportDocument oDocument = new ReportDocument())
			using (PrintPreviewDialog oPreview = new PrintPreviewDialog())
			{
				oDocument.ReportMaker = new ReportCreator(m_oErrorInformation);
				oPreview.Document = oDocument;
				oPreview.ShowDialog(this);
			}
		}
	}
}
