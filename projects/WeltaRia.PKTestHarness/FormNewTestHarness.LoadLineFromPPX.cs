/*
 * Adds lines to the current quote from stored test cases, existing quote lines or name-value
 * files, runs the configurator to show or compare question snapshots, and hides some menu entries
 * for certain users. Menu handlers first pass a start gate (OnStartAction or
 * OnStartActionForSelectedLIM), then call prompt helpers that return null on cancel or failure,
 * usually after showing a message. Loaded lines go to oQuote before AddLineItem shows them on the
 * form. Snapshot actions fill an UpdateProductKnowledgeParams, run UpdatePKRunConfigurator with it
 * by ref, read the outputs back from it, and show the result as XML in FormViewXML.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;

using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationPrefs;
using TormeVex;
using TormeVex.ConfigLines;
using TormeVex.Extensions;
using TormeVex.Quotation;
using TormeVex.Tool;
using TormeVex.Utilities;
using ZALDETIA.Configurator;
using ZALDETIA.Customization;
using ZALDETIA.Generic.HelperClasses;
using ZALDETIA.IRemoteDataAccess;
using ZALDETIA.Quotation.Actions.Website;
using ZALDETIA.User;

namespace WeltaRia.PKTestHarness
{
	public partial class FormNewTestHarness : Form
	{
		#region "private function carried over from form"
		/// <summary>
		/// Rejects the unit configuration XML when TryReadUnitConfigAttributes fails, and then
		/// leaves the quote untouched; otherwise it builds a stub line, adds it and may switch the
		/// selected client.
		/// </summary>
		private void LoadLineFromPPX(string unitConfigXml, bool fromClipboard, PKTest testCase, string description)
		{
			if (!TryReadUnitConfigAttributes(unitConfigXml, out bool productTypeEnabled, out int productType))
			{
				string messageFormat;
				// The checks run in order, so a test case source wins even when fromClipboard is
				// also true.
				if (testCase != null)
					messageFormat = Resources.Strings.InvalidUnitConfigurationTestCase;
				else if (fromClipboard)
					messageFormat = Resources.Strings.InvalidUnitConfigurationClipboard;
				else
					messageFormat = Resources.Strings.InvalidUnitConfigurationFile;
				MessageBox.Show(this, string.Format(messageFormat, WindowGroupElementName, SunRoomElementName));
				return;
			}

			var newLine = CreateStubLineFromPPX(unitConfigXml, productTypeEnabled, testCase, description);

			// The line is registered with oQuote first and then added to the form, the same order
			// mnuLoadLineFromQuote_Click uses.
			oQuote.AddLineItemMaster(newLine);
			AddLineItem(newLine);

			/// if loaded from test case, attempt to make sure the corresponding client is selected
			if (testCase != null && testCase.ClientID != Guid.Empty)
			{
				// Skipped when the test case has no client (Guid.Empty), which leaves the current
				// client selection as it is.
				TrySelectClient(testCase.ClientID);
			}
		}

		private void mnuLoadLineFromTestCase_Click(object sender, EventArgs e)
		{
			if (!OnStartAction(true))
				return;

			var testCase = PromptToLoadPKTestCase();

			// fromClipboard is false here; the test case itself selects the error message, and its
			// ID goes into the stub line's description.
			if (testCase != null)
				LoadLineFromPPX(testCase.UnitConfiguration, false, testCase, string.Format(Resources.Strings.StubLineDescriptionFromTestCase, testCase.PKTestID));
		}

		private void mnuLoadLineFromQuote_Click(object sender, EventArgs e)
		{
			if (!OnStartAction(true))
				return;

			var loadedTuple = PromptToLoadQuoteLine();

			// Item1 is null when the line was not found or came from another configurator; the
			// tuple itself is null only when the dialog was cancelled.
			if (loadedTuple != null && loadedTuple.Item1 != null)
			{
				oQuote.AddLineItemMaster(loadedTuple.Item1);
				AddLineItem(loadedTuple.Item1);
				// Item3 carries the client ID looked up from the quote that owns the line.
				TrySelectClient(loadedTuple.Item3);
			}
		}

		/// <summary>
		/// Returns null on cancel without a message; in local mode, without data access or when the
		/// loaded ID is not positive, it shows a failure message with the entered number and
		/// returns null.
		/// </summary>
		private PKTest PromptToLoadPKTestCase()
		{
			int testCaseId;
			using (var dialog = new FormEnterTestCaseNumber())
			{
				if (dialog.ShowDialog(this) != DialogResult.OK)
					return null;
				testCaseId = dialog.TestCaseNumber;
			}

			PKTest testCase = null;
			if (!m_oLoggedInUser.LocalMode && m_oAppObject != null && m_oAppObject.PKTestDataAccess != null)
			{
				testCase = m_oAppObject.PKTestDataAccess.GetPKTest(testCaseId);
				// A record whose PKTestID is zero or negative is treated as not found.
				if (testCase.PKTestID <= 0)
					testCase = null;
			}
			if (testCase == null)
				MessageBox.Show(this, string.Format(Resources.Strings.FailedToLoadTestCase, testCaseId), Text);

			return testCase;
		}

		/// <summary>
		/// Item1 is the cloned line, Item2 the source quote ID, Item3 that quote's client ID; both
		/// IDs stay Guid.Empty unless a matching line is found.
		/// </summary>
		private Tuple<clsLineItemMaster, Guid, Guid> PromptToLoadQuoteLine()
		{
			int lineNumber;
			string quoteNumber;
			using (var dialog = new FormEnterLineNumber())
			{
				if (dialog.ShowDialog(this) != DialogResult.OK)
					return null;
				lineNumber = dialog.LineNumber;
				quoteNumber = dialog.QuoteNumber;
			}

			// get the line item
			clsLineItemMaster line = null;
			Guid quoteId = Guid.Empty;
			Guid clientId = Guid.Empty;
			// Scans the quote's line summaries and loads the first one whose LineNumber matches;
			// the quote and client IDs are looked up only for that match.
			if (!m_oLoggedInUser.LocalMode && m_oAppObject != null && m_oAppObject.RemoteDataAccessSQL != null)
				foreach (var limLimited in m_oAppObject.RemoteDataAccessSQL.GetLimitedLineItemMasterInfo(quoteNumber))
					if (limLimited.LineNumber == lineNumber)
					{
						line = m_oAppObject.RemoteDataAccessSQL.LoadLineItemMaster(limLimited.LineItemMasterID);
						quoteId = m_oAppObject.RemoteDataAccessSQL.GetQuoteID(quoteNumber);
						clientId = m_oAppObject.RemoteDataAccessSQL.GetClientID(quoteId);
						break;
					}
			if (line == null)
				MessageBox.Show(this, Resources.Strings.FailedToLoadQuoteLine, Text);
			else if (line.ConfiguratorID != UnitTestHelperRoutines.WindowAndDoorConfiguratorID)
			{
				MessageBox.Show(this, Resources.Strings.LoadedLineIsWrongConfigurator, Text);
				line = null;
			}
			else
			{
				// finalize it
				line = line.SmartClone(oQuote.NextLineItemMasterNumber, /*keepConfigData*/ true, /*keepDrawingData*/ true, /*keepPrefPrice*/ false);
				line.EnsureUnitConfigurationLoaded(/*forceReload*/ true);
			}

			return new Tuple<clsLineItemMaster, Guid, Guid>(line, quoteId, clientId);
		}

		private void mnuQuestionSnapshotsGenerate_Click(object sender, EventArgs e)
		{
			// Null means no line is selected or the action must not start.
			var line = OnStartActionForSelectedLIM(true, false, false);
			if (line == null)
				return;

			try
			{
				Cursor.Current = Cursors.WaitCursor;

				// call the configurator
				var parms = new UpdateProductKnowledgeParams(line, string.Empty, true, false, false, true, null, mnuQuestionSnapshotsAnswerUnanswered.Checked);
				if (UpdatePKRunConfigurator(ref parms, line))
					ShowQuestionSnapshots(parms.OutputQASnapshotSerialized);
			}
			finally
			{
				// Restores the cursor even if the configurator throws.
				Cursor.Current = Cursors.Default;
			}
		}

		private void mnuQuestionSnapshotsViewTestCase_Click(object sender, EventArgs e)
		{
			if (!OnStartAction(true)) return;

			PKTest testCase = PromptToLoadPKTestCase();
			if (testCase != null)
			{
				// An empty or null snapshot string stops the action with a message instead of
				// running the viewer.
				if (string.IsNullOrEmpty(testCase.QASnapshot))
				{
					MessageBox.Show(this, Resources.Strings.TestCaseLacksQuestionSnapshots, Text);
					return;
				}

				ShowQuestionSnapshots(testCase.QASnapshot);
			}
		}

		private void mnuQuestionSnapshotsCompareFile_Click(object sender, EventArgs e)
		{
			var line = OnStartActionForSelectedLIM(true, false, false);
			if (line == null)
				return;

			// A null title keeps the file dialog's default title.
			string snapshotsXml = PromptToReadXmlFile(null);

			if (snapshotsXml != null)
				CompareQuestionSnapshots(line, snapshotsXml);
		}

		private void mnuQuestionSnapshotsCompareClipboard_Click(object sender, EventArgs e)
		{
			var line = OnStartActionForSelectedLIM(true, false, false);
			if (line == null)
				return;

			// Null when the clipboard holds no data object or no text; the value is passed on as
			// it is.
			string snapshotsXml = (string)(Clipboard.GetDataObject()?.GetData(typeof(string)));

			CompareQuestionSnapshots(line, snapshotsXml);
		}

		private void mnuQuestionSnapshotsCompareTestCase_Click(object sender, EventArgs e)
		{
			var line = OnStartActionForSelectedLIM(true, false, false);
			if (line == null)
				return;

			PKTest testCase = PromptToLoadPKTestCase();
			if (testCase != null)
			{
				if (string.IsNullOrEmpty(testCase.QASnapshot))
				{
					MessageBox.Show(this, Resources.Strings.TestCaseLacksQuestionSnapshots, Text);
					return;
				}

				CompareQuestionSnapshots(line, testCase.QASnapshot);
			}
		}

		/// <summary>
		/// Runs the configurator with the given snapshots as input; a null or empty difference list
		/// gives a "no differences" message, otherwise each difference becomes a QuestionChange
		/// element under one QuestionChanges root.
		/// </summary>
		private void CompareQuestionSnapshots(clsLineItemMaster line, string inputSnapshotsXml)
		{
			try
			{
				Cursor.Current = Cursors.WaitCursor;

				// call the configurator
				var parms = new UpdateProductKnowledgeParams(line, string.Empty, true, false, false, true, inputSnapshotsXml, mnuQuestionSnapshotsAnswerUnanswered.Checked);
				if (UpdatePKRunConfigurator(ref parms, line))
				{
					// show 'em
					if (parms.OutputQADifferences == null || parms.OutputQADifferences.Count == 0)
						MessageBox.Show(this, Resources.Strings.NoDifferencesReported, Text);
					else
					{
						// magically convert the list of PKTestingQAErrors to an xml doc
						StringBuilder newXml = new StringBuilder();
						// The writer is disposed before newXml is read, so everything it buffered
						// is flushed into the builder.
						using (var myXmlTextWriter = XmlTextWriter.Create(newXml, XmlSettingHelper.GetSettings()))
						{
							myXmlTextWriter.WriteStartElement("QuestionChanges");

							foreach (var differences in parms.OutputQADifferences)
							{
								GetDisplayXml(differences, myXmlTextWriter);
							}
							myXmlTextWriter.WriteEndElement();
						}

						using (var dialog = new FormViewXML(newXml.ToString(), false, Icon))
							dialog.ShowDialog(this);
					}
				}
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Each optional field is compared with a freshly constructed PKTestingQAError and written
		/// only when it differs from that default; ChangeType and QuestionType are always written.
		/// For example, when AnswerID equals the default instance's value, no AnswerID element
		/// appears.
		/// </summary>
		private void GetDisplayXml(PKTestingQAError difference, XmlWriter myXmlTextWriter)
		{
			myXmlTextWriter.WriteStartElement("QuestionChange");
			PKTestingQAError emptyQA = new PKTestingQAError();
			myXmlTextWriter.WriteElementString("ChangeType", difference.ErrorType.ToString());
			if (difference.PreviousAnswerDisplayName != emptyQA.PreviousAnswerDisplayName)
				myXmlTextWriter.WriteElementString("PreviousAnswerDisplayName", difference.PreviousAnswerDisplayName);
			if (difference.PreviousAnswerID != emptyQA.PreviousAnswerID)
				myXmlTextWriter.WriteElementString("PreviousAnswerID", difference.PreviousAnswerID.Value.ToString());
			if (difference.AnswerDisplayName != emptyQA.AnswerDisplayName)
				myXmlTextWriter.WriteElementString("AnswerDisplayName", difference.AnswerDisplayName);
			if (difference.AnswerID != emptyQA.AnswerID)
				myXmlTextWriter.WriteElementString("AnswerID", difference.AnswerID.Value.ToString());
			if (difference.QuestionDisplayName != emptyQA.QuestionDisplayName)
				myXmlTextWriter.WriteElementString("QuestionDisplayName", difference.QuestionDisplayName);
			if (difference.QuestionID != emptyQA.QuestionID)
				myXmlTextWriter.WriteElementString("QuestionID", difference.QuestionID.ToString());
			if (difference.QuestionGroupDisplayName != emptyQA.QuestionGroupDisplayName)
				myXmlTextWriter.WriteElementString("QuestionGroupDisplayName", difference.QuestionGroupDisplayName);
			// Cast to QuestionTypes so the enum member name is written; an integer with no
			// matching member prints as its number.
			myXmlTextWriter.WriteElementString("QuestionType", ((QuestionTypes)difference.QuestionType).ToString());
			if (difference.WindowSetID != emptyQA.WindowSetID)
				myXmlTextWriter.WriteElementString("WindowSetID", difference.WindowSetID.ToString());
			myXmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Returns the whole file text, or null when the dialog is cancelled or reading fails, in
		/// which case the exception message is shown.
		/// </summary>
		private string PromptToReadXmlFile(string title)
		{
			using (OpenFileDialog fileDialog = new OpenFileDialog())
			{
				fileDialog.Filter = Resources.Strings.FileOpenDiaglogFilterXmlAll;
				// FilterIndex is one-based, so this selects the first filter entry.
				fileDialog.FilterIndex = 1;
				fileDialog.RestoreDirectory = true;
				fileDialog.CheckFileExists = true;
				fileDialog.CheckPathExists = true;
				if (title != null)
					fileDialog.Title = title;

				if (fileDialog.ShowDialog() == DialogResult.OK)
				{
					try
					{
						return System.IO.File.ReadAllText(fileDialog.FileName);
					}
					catch (Exception ex)
					{
						MessageBox.Show(
							this, Resources.Strings.FailedToReadFile + Environment.NewLine + ex.Message, Text);
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Parses the snapshot XML and writes it back through the shared writer settings for
		/// display; LoadXml throws on malformed input, and nothing here catches that.
		/// </summary>
		private void ShowQuestionSnapshots(string snapshotsXml)
		{
			StringBuilder snapshotsBuilder = new StringBuilder();
			using (var xmlWriter = XmlTextWriter.Create(snapshotsBuilder, XmlSettingHelper.GetSettings()))
			{
				System.Xml.XmlDocument serialDoc = new System.Xml.XmlDocument() { PreserveWhitespace = true };
				serialDoc.LoadXml(snapshotsXml);
				serialDoc.WriteTo(xmlWriter);
			}

			using (var dialog = new FormViewXML(snapshotsBuilder.ToString(), /*modal*/ false, Icon))
				dialog.ShowDialog(this);
		}

		private void toolStripButtonMyBuild_Click(object sender, EventArgs e)
		{
			// The dialog gets a callback to PromptToLoadQuoteLine so it can pull an existing quote
			// line on demand.
			using (var dialog = new FormMyBuild(Icon, () => PromptToLoadQuoteLine()))
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					// if the user launches this, we're using ViewerPKIQ, and we don't want to block any functionality
					foreach (EnumUIWrapper<WebConfiguratorContext> i in cboConfiguratorContext.Items)
					{
						if (i.Value == WebConfiguratorContext.ViewerPKIQ)
							cboConfiguratorContext.SelectedItem = i;
					}

					CreateNewLine(
						false,
						null,
						false,
						null,
						new NameValueImportParams(dialog.NameValuePairs, true));
				}
		}

		private void fromImportFileToolStripMenuItem_Click(object sender, EventArgs e)
		{
			using (var dialog = new OpenFileDialog())
			{
				dialog.CheckFileExists = true;
				dialog.CheckPathExists = true;
				dialog.AddExtension = true;
				dialog.Filter = Resources.Strings.FileOpenDiaglogFilterXmlAll;
				dialog.Multiselect = true;
				dialog.Title = Resources.Strings.SelectNameValuesFile;
				// The dialog result is ignored; after a cancel FileNames is empty, so the count
				// check below skips the import.
				dialog.ShowDialog(this);

				if (dialog.FileNames != null && dialog.FileNames.Count() > 0)
				{
					var sb = new StringBuilder();
					Cursor.Current = Cursors.WaitCursor;
					try
					{
						foreach (var filename in dialog.FileNames)
						{
							// Each file has its own try, so one failing file is logged and the
							// rest are still imported.
							try
							{
								string input = System.IO.File.ReadAllText(filename);
								var data = new FENMEROLineData();
								data.LoadSerialization(input);
								data.EnableLogging = true; // for good measure
								CreateNewLine(
									false,
									null,
									false,
									null,
									new NameValueImportParams(data, false));
							}
							catch (Exception ex)
							{
								// The full exception text, including the stack trace, goes into
								// the log shown after the loop.
								sb.AppendLine(ex.ToString());
							}
						}
					}
					finally
					{
						Cursor.Current = Cursors.Default;
					}
					// The log opens only when at least one file failed.
					if (sb.Length > 0)
					{
						using (var log = new FormViewMyBuildLog(Icon, sb.ToString()))
							log.ShowDialog(this);
					}
				}
			}
		}

		#endregion

		#region Hide untranslated forms if needed
		/// <summary>
		/// True only when the app object and user exist and the user passes the named security
		/// check; otherwise nothing is hidden.
		/// </summary>
		private bool ShouldHideUntranslatedMenuOptions()
		{
			return m_oAppObject != null &&
				   m_oAppObject.User != null &&
				   m_oAppObject.User.ValidateSecurity("HideUntranslatedFormsInParadigmEditor");
		}

		/// <summary>
		///  Hide menu options that don't make sense in the context of the viewer
		/// </summary>
		private void HideUntranslatedMenuOptionsIfNeeded()
		{
			if (ShouldHideUntranslatedMenuOptions())
			{
				mnuTools.Visible = false;
				TouchQuoteAssessmentsButton.Visible = false;
				touchQuoteLineToolStripMenuItem.Visible = false;
				InsertTouchQuoteLineToolStripMenuItem.Visible = false;
				toolStripButtonBuildMore.Visible = false;
				toolStripButtonMyBuild.Visible = false;
				PrefItemButton.Visible = false;
				GlobalChangeItemButton.Visible = false;
				menuItemCalculateRoutings.Visible = false;
				toolStripSeparator4.Visible = false;
				fromImportFileToolStripMenuItem.Visible = false;
				mnuNewLineFromCustomXml.Visible = false;
				menuItemLoadPartConfig.Visible = false;
				menuItemSavePartConfig.Visible = false;
				toolStripSeparator6.Visible = false;
				menuItemUnitType.Visible = false;
				menuItemViewCustomLine.Visible = false;
				menuItemViewDrawingXML.Visible = false;
				menuItemViewLeadTime.Visible = false;
				menuItemViewHashCode.Visible = false;
			}
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			// Designer components are released only on explicit disposal; the base call always
			// runs.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
