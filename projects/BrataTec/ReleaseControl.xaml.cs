/*
 * Code-behind for a WPF control where the user picks quote lines to release and enters how many
 * units of each to release. UpdateQuoteInformation stores a collection of quotes and binds it to
 * the quote list, and choosing a quote fills the line grid with that quote's lines. The buttons
 * and checkboxes change IsSelected either across all quotes or on the current quote only. After
 * each such change, LineItemSelectionChanged raises OnLineItemSelectionChange with whether any
 * line in the whole collection is selected. ValidateSelections checks the selected lines'
 * quantities and reports every problem in one message box.
 */
using Microsoft.Windows.Controls;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using PrineDex;
using BrataTec.Resources;

namespace BrataTec
{
    /// <summary>
    /// Interaction logic for ReleaseControl.xaml
    /// </summary>
    public partial class ReleaseControl : UserControl
    {
        /// <summary>
        /// Set only by UpdateQuoteInformation, and every other method reads it without a null
        /// check, so that call must come first.
        /// </summary>
        private PrineDex.QuoteReleaseInformationCollection m_oQuoteInformation;
        private Boolean m_bSettingHeaderCheckBoxProgrammatically = false;

        /// <summary>
        /// The flag covers every quote in the collection, not just the quote shown in the grid.
        /// </summary>
        public delegate void LineItemSelectionChange(bool hasLineItemSelected);
        public event LineItemSelectionChange OnLineItemSelectionChange;

        public ReleaseControl()
        {
            this.InitializeComponent();
        }

        public void UpdateQuoteInformation(PrineDex.QuoteReleaseInformationCollection quoteInformation)
        {
            m_oQuoteInformation = quoteInformation;
            lbQuoteSelection.ItemsSource = quoteInformation;
            // Clears lines left from the previous collection. If the new collection has quotes,
            // selecting the first one below refills the grid through
            // lbQuoteSelection_SelectionChanged.
            dgAvailableLines.ItemsSource = null;

            if (quoteInformation.Count > 0)
            {
                lbQuoteSelection.SelectedItem = quoteInformation[0];
            }

            // Listeners are told the real selection state as soon as new data arrives; the selection
            // change above may already have raised the event with the real state.
            LineItemSelectionChanged();
        }

        /// <summary>
        /// A selected line fails when its ReleaseQuantity is outside 1 to AvailableQuantity. For
        /// example, with 5 available, 0 and 6 fail and 5 passes. Each failure adds one message
        /// line, and having no selected line at all adds another.
        /// </summary>
        public bool ValidateSelections()
        {
            var validationSucceeded = true;
            var lineItemSelected = false;
            var validationMessage = string.Empty;

            foreach (var quote in m_oQuoteInformation) 
            {
                // HasSelectedLines lets quotes without any selected line be skipped whole.
                if (quote.HasSelectedLines)
                {
                    foreach (var lineItem in quote.LineItems )
                    {
                        if (lineItem.IsSelected)
                        {
                            lineItemSelected = true;

                            if (lineItem.ReleaseQuantity <= 0 || lineItem.ReleaseQuantity > lineItem.AvailableQuantity)
                            {
                                validationMessage += string.Format( Strings.LineHasAnInvalidReleaseQuantityMessage, lineItem.Number, quote.QuoteNumber, lineItem.ReleaseQuantity) + Environment.NewLine;
                                validationSucceeded = false;
                            }
                        }
                    }
                }
            }

            if (!lineItemSelected)
            {
                validationMessage += Strings.AtLeastOneLineMustBeSelectedMessage + Environment.NewLine;
                validationSucceeded = false;
            }

            // The message is non-empty exactly when validation failed, so the box appears only on
            // failure.
            if (!String.IsNullOrEmpty(validationMessage))
            {
                MessageBox.Show(Strings.HeadOfReleaseValidationMessage + Environment.NewLine + validationMessage, Strings.DelayedReleaseFormHeader);
            }

            return validationSucceeded;
        }

        public bool HasLineItemSelected()
        {
            return m_oQuoteInformation.HasSelectedLines;
        }

        public QuoteReleaseInformationCollection QuoteInformation
        {
            get { return m_oQuoteInformation; }
        }

        private void lbQuoteSelection_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (lbQuoteSelection.SelectedItem != null)
            {
                // The cast relies on the list being bound to QuoteReleaseInformation items in
                // UpdateQuoteInformation.
                var selectedQuote = (QuoteReleaseInformation)lbQuoteSelection.SelectedItem;
                dgAvailableLines.ItemsSource = selectedQuote.LineItems;
            }

            // This also runs when the selection becomes null, and then the grid keeps its previous
            // lines.
            LineItemSelectionChanged();
        }

        private void btnSelectAll_Click(object sender, RoutedEventArgs e)
        {
            // Lines with zero AvailableQuantity are not touched, so they stay unselected unless
            // they were already selected.
            m_oQuoteInformation.ToList().ForEach( x =>
                {
                    x.LineItems.ToList().ForEach( y =>
                        {
                            if (y.AvailableQuantity > 0)
                            {
                                y.IsSelected = true;
                            }
                        });
                });

            LineItemSelectionChanged();
        }

        private void btnSelectNone_Click(object sender, RoutedEventArgs e)
        {
            m_oQuoteInformation.ToList().ForEach(x =>
            {
                x.LineItems.ToList().ForEach(y =>
                {
                    // Unlike the select actions, this also clears lines with zero
                    // AvailableQuantity.
                    y.IsSelected = false;
                });
            });

            LineItemSelectionChanged();
        }

        private void btnSelectAllLines_Click(object sender, RoutedEventArgs e)
        {
            SelectAllLinesOnCurrentQuote(true);
        }

        private void btnSelectNoLines_Click(object sender, RoutedEventArgs e)
        {
            SelectAllLinesOnCurrentQuote(false);
        }

        private void lineItemCheckBox_Click(object sender, RoutedEventArgs e)
        {
            LineItemSelectionChanged();
        }

        private void tbReleaseQty_lostFocus(object sender, RoutedEventArgs e)
        {
            var textBox = (TextBox) sender;
            var lineItem = (LineItemReleaseInformation) textBox.DataContext;
            int releaseQuantity;
            // Empty or non-numeric text becomes 0, which ValidateSelections rejects if the line is
            // selected.
            if (!int.TryParse(textBox.Text, out releaseQuantity))
            {
                releaseQuantity = 0;
            }
            lineItem.ReleaseQuantity = releaseQuantity;
            // For example, releasing 3 on a line with 4 ChildLines gives 12 units to activate.
            lineItem.UnitsToActivate = lineItem.ReleaseQuantity*lineItem.ChildLines;
        }

        private void SelectAllLinesOnCurrentQuote(bool select)
        {
            // This is null when no quote is chosen, and then only the event is raised.
            var currentQuote = (QuoteReleaseInformation)lbQuoteSelection.SelectedItem;

            if (currentQuote != null)
            {
                currentQuote.LineItems.ToList().ForEach(x => {
                                                    // Lines with zero AvailableQuantity keep their
                                                    // current state whether selecting or deselecting.
                                                    if (x.AvailableQuantity > 0)
                                                    {
                                                        x.IsSelected = select;
                                                    }
                });
            }

            LineItemSelectionChanged();
        }

        private void LineItemSelectionChanged()
        {
            bool hasLineItemSelected = HasLineItemSelected();

            if (OnLineItemSelectionChange != null)
            {
                OnLineItemSelectionChange(hasLineItemSelected);
            }
        }
    }
}
