/*
 * A modal dialog where the user picks where rules are imported from (clipboard text or one or more
 * files) and how they are applied. The caller calls Initialize to enable the selection-dependent
 * options and preselect a source, then shows the window. After a true DialogResult the caller
 * reads ChosenSource, ChosenAction and the file path properties. The Import button checks these
 * choices first and keeps the dialog open with a message when one is missing or invalid.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using WeltaRiaEditor.RuleBuilder;
using Microsoft.Win32;

namespace WeltaRiaEditor.RuleBuilder.UI
{
	internal partial class RuleImportWindow : System.Windows.Window
	{
		public RuleImportWindow()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Replacing the selected rule needs both a selection and the caller's consent, while
		/// inserting needs only a selection. The clipboard source is preselected only when its text
		/// looks like rules XML.
		/// </summary>
		public void Initialize(bool haveSelection, bool canReplaceSelected)
		{
			this.optReplaceSelected.IsEnabled = haveSelection && canReplaceSelected;
			this.optInsertNew.IsEnabled = haveSelection;
			if (this.ClipboardHasRulesXML())
				this.optFromClipboard.IsChecked = true;
			else
				this.optFromFiles.IsChecked = true;
		}

		private bool ClipboardHasRulesXML()
		{
			string text = null;
			// Clipboard access can throw, for example while another process holds it, so any
			// failure counts as no rules XML.
			try
			{
				text = Clipboard.GetText();
			}
			catch { }
			return text != null && !String.IsNullOrEmpty(text) && text.Contains("<PKRules");
		}

		private bool HasChosenAction
		{
			get { return this.optAddNew.IsChecked == true || this.optInsertNew.IsChecked == true || this.optReplaceByID.IsChecked == true || this.optReplaceSelected.IsChecked == true; }
		}

		private bool HasChosenSource
		{
			get { return this.optFromFiles.IsChecked == true || this.optFromClipboard.IsChecked == true; }
		}

		public string[] ChosenFilePaths
		{
			get
			{
				var paths = new List<string>();
				if (this.optFromFiles.IsChecked == true)
				{
					// Splitting on both '\n' and '\r' and dropping empty entries turns the line
					// breaks that Browse inserts into single separators, so "a.xml\r\nb.xml"
					// yields two paths.
					var filepaths = this.txtFiles.Text.Split(new char[] { '\n', '\r' }, StringSplitOptions.RemoveEmptyEntries);
					foreach (var path in filepaths)
						paths.Add(path);
					return paths.ToArray();
				}
				else
					return null;
			}
		}

		public string ChosenFilePath
		{
			get
			{
				var paths = this.ChosenFilePaths;
				if (paths == null || paths.Length == 0)
					return null;
				else
					return paths[0];
			}
		}

		public RuleImportActions ChosenAction
		{
			get
			{
				// With no option checked this falls through to AddNew, which is why Import refuses
				// to close until an action is chosen.
				if (this.optInsertNew.IsChecked == true)
					return RuleImportActions.InsertNew;
				else if (this.optReplaceSelected.IsChecked == true)
					return RuleImportActions.ReplaceSingleSelected;
				else if (this.optReplaceByID.IsChecked == true)
					return RuleImportActions.ReplaceMultipleByID;
				else
					return RuleImportActions.AddNew;
			}
		}

		public RuleImportSources ChosenSource
		{
			get
			{
				if (this.optFromFiles.IsChecked == true)
					return RuleImportSources.Files;
				else
					return RuleImportSources.Clipboard;
			}
		}

		private void btnCancel_Click(object sender, RoutedEventArgs e)
		{
			this.DialogResult = false;
			this.Close();
		}

		private void btnImport_Click(object sender, RoutedEventArgs e)
		{
			if (!this.HasChosenAction || !this.HasChosenSource)
			{
				MessageBox.Show(Strings.ImportRuleActionOrSourceNotSelected, this.Title);
				return;
			}

			if (this.ChosenSource == RuleImportSources.Files)
			{
				var filepaths = this.ChosenFilePaths;
				// ChosenFilePaths is not null here, because the Files option is checked.
				if (filepaths.Length == 0)
				{
					MessageBox.Show(String.Format(Strings.ImportRuleFileNotSelected, this.btnBrowse.Content.ToString()), this.Title);
					return;
				}
				foreach (var filepath in filepaths)
				{
					if (!System.IO.File.Exists(filepath))
					{
						MessageBox.Show(String.Format(Strings.ImportRuleFileNotFound, filepath), this.Title);
						return;
					}
				}
				// Every file has already passed the existence check; ReplaceSingleSelected accepts
				// exactly one file.
				if (filepaths.Length != 1 && this.ChosenAction == RuleImportActions.ReplaceSingleSelected)
				{
					MessageBox.Show(String.Format(Strings.ImportRuleDoesNotSupportMultipleFiles, this.optReplaceSelected.Content.ToString()), this.Title);
					return;
				}
			}
			DialogResult = true;
			Close();
		}

		private void btnBrowse_Click(object sender, RoutedEventArgs e)
		{
			var dialog = new OpenFileDialog();
			dialog.Filter = "XML Documents (.xml)|*.xml|All Files|*.*";
			dialog.Multiselect = true;
			if (dialog.ShowDialog() == true)
				foreach (var filepath in dialog.FileNames)
				{
					// A line break goes only between entries, so the box never starts with a blank
					// line.
					if (txtFiles.Text.Length != 0)
						txtFiles.AppendText(System.Environment.NewLine);
					txtFiles.AppendText(filepath);
				}
		}

		public enum RuleImportActions
		{
			AddNew,
			InsertNew,
			ReplaceSingleSelected,
			ReplaceMultipleByID
		}

		public enum RuleImportSources
		{
			Clipboard,
			Files
		}
	}
}
