/*
 * Code-behind for a discount list view that narrows two linked editable combo boxes of companies
 * (one by company name, one by IntegrationID2) as the user types in them or opens them. It also
 * sorts the discount list when a column header is clicked and turns Enter presses into button
 * clicks or check-box toggles. Search results go straight into the DataContext, which is cast to
 * CALRILINDiscountListViewModel, so it must be one: btnSearch_Click fills its m_lCompany list and
 * sets m_bBlankDiscountList when nothing matches. Every handler reads the combo boxes' text
 * through the PART_EditableTextBox template part, so the templates must be applied before these
 * handlers run.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using PrineDex;
using ObbeLor.ViewModels;

namespace ObbeLor.Views
{
    public partial class DiscountListView : UserControl
    {
        /// <summary>
        /// Direction of the current sort; it is reset to Ascending whenever a different header is
        /// clicked.
        /// </summary>
        private ListSortDirection _sortDirection;
        /// <summary>
        /// Header currently sorted, or null before the first header click; it is used to toggle
        /// direction and to remove the arrow and extra width from the previous column.
        /// </summary>
        private GridViewColumnHeader _sortColumn;

		/// <summary>
		/// Static, so handlers subscribe on the class, and the New button of every instance raises
		/// it, either by click or by Enter key-up.
		/// </summary>
		public static event NewDiscount OnNewDiscount;

        public DiscountListView()
        {
            InitializeComponent();
        }

		private void cbCompanyName_TextChanged(object sender, EventArgs e)
		{
			// An editable ComboBox keeps its typed text in the template part named
			// PART_EditableTextBox.
			var textboxCompanyName = cbCompanyName.Template.FindName("PART_EditableTextBox", cbCompanyName) as TextBox;

			// A caret above zero means at least one character precedes it; with the caret at the
			// start, no filter is changed.
			if (textboxCompanyName.CaretIndex > 0)
			{
				// Typing a name narrows the ID2 combo box, not this one, to companies whose name
				// contains the text, compared in upper case; for example "acme" keeps "ACME Ltd"
				// and "Big Acme".
				var iView = comboBoxID2.Items;
				// Assigning Filter refreshes the items; with +=, Filter becomes a multicast
				// Predicate, and invoking it returns the result of the last predicate added.
				iView.Filter += delegate(object a)
				{
					var company = (Company)a;
					if (company.CompanyName.ToString().ToUpper().Contains(textboxCompanyName.Text.ToUpper()))
					{
						return true;
					}
					else
					{
						return false;
					}
				};
			}
		}

		private void cbCompanyName_DropDownOpened(object sender, EventArgs e)
		{
			var textboxCompanyName = cbCompanyName.Template.FindName("PART_EditableTextBox", cbCompanyName) as TextBox;
			var textboxID2 = comboBoxID2.Template.FindName("PART_EditableTextBox", comboBoxID2) as TextBox;

			// Both boxes empty: every company is shown in the name box.
			if((textboxCompanyName.Text == null || textboxCompanyName.Text == "") && (textboxID2.CaretIndex <= 0 && string.IsNullOrEmpty(textboxID2.Text)))
			{
				var iView = cbCompanyName.Items;
				iView.Filter += delegate(object a)
				{
					return true;
				};
			}
			else if (textboxCompanyName != null && textboxCompanyName.Text != "" && (Company)comboBoxID2.SelectedItem == null)
			{
				// Name typed but nothing selected in the ID2 box: keep names containing the typed
				// text, ignoring case.
				var iView = cbCompanyName.Items;
				iView.Filter += delegate(object a)
				{
					var company = (Company)a;
					if (company.CompanyName.ToString().ToUpper().Contains(textboxCompanyName.Text.ToUpper()))
					{
						return true;
					}
					else
					{
						return false;
					}
				};
			}
			else if (textboxID2 != null && textboxID2.Text == "" && ((Company)comboBoxID2.SelectedItem).IntegrationID2 == "")
			{
				// ID2 box empty and its selected company has a blank ID2: keep only companies
				// whose ID2 is null or empty.
				var iView = cbCompanyName.Items;
				iView.Filter += delegate(object a)
				{
					var company = (Company)a;
					if (company.IntegrationID2 == null || company.IntegrationID2.ToString().Equals(""))
					{
						return true;
					}
					else
					{
						return false;
					}
				};
			}
			else if (textboxID2.Text != "" && textboxCompanyName.Text != "")
			{
				// Both boxes have text: keep only companies whose name equals the typed name,
				// ignoring case.
				var iView = cbCompanyName.Items;
				iView.Filter += delegate(object a)
				{
					var company = (Company)a;
					if (company.CompanyName.ToString().ToUpper().Equals(textboxCompanyName.Text.ToUpper()))
					{
						return true;
					}
					else
					{
						return false;
					}
				};
			}
		}

		private void comboBoxID2_DropDownOpened(object sender, EventArgs e)
		{
			// Captured by the filter below so that only the first company with a blank ID2 is
			// kept; the same entry is kept each time the filter runs again.
			object oFirstBlank = null;

			// Items are sorted by IntegrationID2 ascending, so companies with an empty ID2 come
			// before those with a value.
			comboBoxID2.Items.SortDescriptions.Add(new SortDescription("IntegrationID2", ListSortDirection.Ascending));

			var textboxID2 = comboBoxID2.Template.FindName("PART_EditableTextBox", comboBoxID2) as TextBox;
			var textboxCompanyName = cbCompanyName.Template.FindName("PART_EditableTextBox", cbCompanyName) as TextBox;

			// ID2 text typed: keep companies whose ID2 contains it, ignoring case.
			if (textboxID2 != null && !textboxID2.Text.Equals(""))
			{
				var iView = comboBoxID2.Items;
				iView.Filter += delegate(object a)
				{
					var company = (Company)a;
					if (company.IntegrationID2.ToString().ToUpper().Contains(textboxID2.Text.ToUpper()))
					{
						return true;
					}
					else
					{
						return false;
					}
				};
			}
			else
			{
				// Nothing typed in either box: keep every company that has an ID2, plus a single
				// blank entry.
				if(string.IsNullOrEmpty(textboxCompanyName.Text))
				{
					var iView = comboBoxID2.Items;

					iView.Filter += delegate(object a)
					{
						var comp = (Company)a;

						// For ID2 values "", "", "A7" in that order, the first blank is captured
						// and kept, the second blank is dropped, and "A7" is kept by the check
						// below.
						if ((oFirstBlank == null || oFirstBlank == comp) && comp.IntegrationID2.ToString() == "") 
						{
							oFirstBlank = comp;
							return true;
						}

						if (comp.IntegrationID2.ToString() != "")
						{
							return true;
						}
						return false;
					};
				}
			}
		}

		private void comboBoxID2_TextChanged(object sender, RoutedEventArgs e)
		{
			var textboxID2 = comboBoxID2.Template.FindName("PART_EditableTextBox", comboBoxID2) as TextBox;

			// Typing an ID2 narrows the company name box to companies whose ID2 contains the text,
			// ignoring case.
			if (textboxID2.CaretIndex > 0)
			{
				var iView = cbCompanyName.Items;
				iView.Filter += delegate(object a)
				{
					var company = (Company)a;
					if (company.IntegrationID2.ToString().ToUpper().Contains(textboxID2.Text.ToUpper()))
					{
						return true;
					}
					else
					{
						return false;
					}
				};
			}
		}

        /// <summary>
        /// Attached to the header of the list view, this method toggles the sort order and adds the appropriate arrow indicator to the header
        /// to let the user know what column and direction the list view is currently sorted by.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ClientDiscountDataViewClick(object sender, RoutedEventArgs e)
        {
            // Clicks that do not land on a header with a column, such as the padding header, are
            // ignored.
            var headerClicked = e.OriginalSource as GridViewColumnHeader;
            
            if (headerClicked == null || headerClicked.Column == null)
                return;

            // Clicking the already sorted header flips the direction.
            if (_sortColumn == headerClicked)
            {
                _sortDirection = _sortDirection == ListSortDirection.Ascending
                                 ? ListSortDirection.Descending
                                 : ListSortDirection.Ascending;
            }
            else
            {
                if (_sortColumn != null)
                {
                    // Remove arrow from previously sorted header and set the column sized back to the original size.
                    _sortColumn.Column.HeaderTemplate = null;
                    // Takes back the 20 pixels that were added when that column was selected.
                    _sortColumn.Column.Width = _sortColumn.ActualWidth - 20;
                }
                _sortColumn = headerClicked;
                _sortDirection = ListSortDirection.Ascending;
                
                // Make column size wider to account for the arrow that is added.
                headerClicked.Column.Width = headerClicked.ActualWidth + 20;
            }

            // Arrow templates come from this control's resources under the keys ArrowUp and
            // ArrowDown.
            if (_sortDirection == ListSortDirection.Ascending)
            {
                headerClicked.Column.HeaderTemplate = Resources["ArrowUp"] as DataTemplate;
            }
            else
            {
                headerClicked.Column.HeaderTemplate = Resources["ArrowDown"] as DataTemplate;
            }

            string headerValue = string.Empty;

            // The sort property is the path of the column's DisplayMemberBinding; a column without
            // a Binding sorts by an empty property name.
            if (_sortColumn.Column.DisplayMemberBinding is Binding)
            {
                Binding b = _sortColumn.Column.DisplayMemberBinding as Binding;
                if (b != null)
                {
                    headerValue = b.Path.Path;
                }
            }

            // The default view of the list's ItemsSource is sorted, and earlier sort descriptions
            // are cleared so that only one column applies.
            var lvClientDataViewCollection =
                CollectionViewSource.GetDefaultView(lsvClientDiscountData.ItemsSource);
            lvClientDataViewCollection.SortDescriptions.Clear();
            lvClientDataViewCollection.SortDescriptions.Add(new SortDescription(headerValue,
                                                                                _sortDirection));
        }

        private void lsvClientDiscountData_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter on a non-empty list with nothing selected selects the first row.
            if (lsvClientDiscountData.Items.Count > 0)
            {
                if (e.Key == Key.Enter || e.Key == Key.Return)
                {
                    if (lsvClientDiscountData.SelectedItem == null)
                    {
                        lsvClientDiscountData.SelectedIndex = 0;
                    }
                }
            }
        }

        private void btnSearch_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter || e.Key == Key.Return)
            {
                // Enter on the button raises its Click routed event, so it behaves the same as a
                // mouse click.
                btnSearch.RaiseEvent(new RoutedEventArgs(Button.ClickEvent, btnSearch));
            }
        }

        private void btnClear_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter || e.Key == Key.Return)
            {
                btnClear.RaiseEvent(new RoutedEventArgs(Button.ClickEvent, btnClear));
            }
        }

        private void chkIncludeDeletedRecords_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter || e.Key == Key.Return)
            {
                // Enter toggles the check box, then raises CheckedEvent with this view, not the
                // check box, as the source.
                chkIncludeDeletedRecords.IsChecked = !chkIncludeDeletedRecords.IsChecked;
                RaiseEvent(new RoutedEventArgs(CheckBox.CheckedEvent, this));
            }
        }

        private void btnNew_KeyUp(object sender, KeyEventArgs e)
        {
			if (e.Key == Key.Enter || e.Key == Key.Return)
			{
				// Enter on the New button raises the same static event as a click does.
				if (OnNewDiscount != null)
				{
					OnNewDiscount();
				}
			}
        }

		private void btnNew_Click(object sender, RoutedEventArgs e)
		{
			if (OnNewDiscount != null)
			{
				OnNewDiscount();
			}
		}

		private void btnClear_Click(object sender, RoutedEventArgs e)
		{
			((CALRILINDiscountListViewModel)DataContext).m_bBlankDiscountList = false;
			var textboxCompanyName = cbCompanyName.Template.FindName("PART_EditableTextBox", cbCompanyName) as TextBox;
			var textboxID = comboBoxID2.Template.FindName("PART_EditableTextBox", comboBoxID2) as TextBox;

			if(!string.IsNullOrEmpty(textboxCompanyName.Text) || !string.IsNullOrEmpty(textboxID.Text))
			{
				textboxCompanyName.Clear();
				textboxID.Clear();
			}
		}

		private void btnSearch_Click(object sender, RoutedEventArgs e)
		{
			var iVm = (CALRILINDiscountListViewModel)DataContext;
			// m_lCompany is emptied first, so results from an earlier search do not carry over.
			iVm.m_bBlankDiscountList = false;
			iVm.m_lCompany.Clear();

			var textboxCompanyName = cbCompanyName.Template.FindName("PART_EditableTextBox", cbCompanyName) as TextBox;
			var textboxID = comboBoxID2.Template.FindName("PART_EditableTextBox", comboBoxID2) as TextBox;

			// Name matching runs only when text was typed without a company being picked from the
			// list.
			if (!string.IsNullOrEmpty(textboxCompanyName.Text) && cbCompanyName.SelectedValue == null)
			{
				foreach(Company cy in cbCompanyName.Items)
				{
					if(cy.CompanyName.ToString().ToUpper().Contains(textboxCompanyName.Text.ToUpper()))
					{
						// Matches are appended to m_lCompany, which was emptied at the start of
						// this search.
						iVm.m_lCompany.Add(cy);
					}
				}

				// Count covers only the matches of this search.
				if(iVm.m_lCompany.Count == 0)
				{
					iVm.m_bBlankDiscountList = true;
				}
			}

			if (!string.IsNullOrEmpty(textboxID.Text) && comboBoxID2.SelectedValue == null)
			{
				// ID2 matches replace any name matches because the list is cleared again; for
				// example, name "acme" with 2 matches and ID2 "7" with 0 matches ends with an
				// empty list and m_bBlankDiscountList set to true.
				iVm.m_lCompany.Clear();
				foreach (Company cy in comboBoxID2.Items)
				{
					if (cy.IntegrationID2.ToString().ToUpper().Contains(textboxID.Text.ToUpper()))
					{
						iVm.m_lCompany.Add(cy);
					}
				}

				if (iVm.m_lCompany.Count == 0)
				{
					iVm.m_bBlankDiscountList = true;
				}
			}
		}

		private void chkInactive_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Enter || e.Key == Key.Return)
			{
				// Enter toggles the Inactive check box and raises CheckedEvent from this view.
				chkInactive.IsChecked = !chkInactive.IsChecked;
				RaiseEvent(new RoutedEventArgs(CheckBox.CheckedEvent, this));
			}
		}

		private void chkCurrent_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Enter || e.Key == Key.Return)
			{
				// Enter toggles the Current check box and raises CheckedEvent from this view.
				chkCurrent.IsChecked = !chkCurrent.IsChecked;
				RaiseEvent(new RoutedEventArgs(CheckBox.CheckedEvent, this));
			}
		}

		private void chkFuture_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Enter || e.Key == Key.Return)
			{
				// Enter toggles the Future check box and raises CheckedEvent from this view.
				chkFuture.IsChecked = !chkFuture.IsChecked;
				RaiseEvent(new RoutedEventArgs(CheckBox.CheckedEvent, this));
			}
		}
	}
}
