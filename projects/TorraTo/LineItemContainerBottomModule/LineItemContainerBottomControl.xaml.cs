using ZALDETIA.Controls.LineItemControl.CustomUI;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using TormeVex.Quotation;
using System.Collections.Generic;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.IO;

namespace TorraTo.LineItemContainerBottomModule
{
    /// <summary>
    /// Interaction logic for LineItemContainerBottomControl.xaml
    /// </summary>
    public partial class LineItemContainerBottomControl : UserControl, IView
    {
        /// <summary>
        /// ViewName returns this when it is non-empty and falls back to the XAML Name otherwise.
        /// </summary>
        private string m_sName;
        private bool m_bCollapsed = false;
        /// <summary>
        /// Once a banner click sets this, DetermineSuggestionAndVisibility stops choosing collapsed
        /// or expanded on its own. Nothing here clears it again.
        /// </summary>
        private bool m_bUserManuallyExpandedOrCollapsed = false;
        /// <summary>
        /// Loaded can be raised again when the control re-enters the visual tree, so this guard
        /// keeps the subscriptions and suggestions from being added twice.
        /// </summary>
        private bool m_bCustomLoaded = false;
        /// <summary>
        /// List order is priority. The first suggestion that passes every check is shown.
        /// </summary>
        private List<SuggestionWhole> m_oPossibleSuggestions = new List<SuggestionWhole>();
        private SuggestionWhole m_oCurrentSuggestion = null;

        public LineItemContainerBottomControl()
        {
            InitializeComponent();
            // Blank images give the bindings and SetCollapsed paths to read before Loaded picks a
            // real suggestion.
            m_oCurrentSuggestion = new SuggestionWhole() { 
                BackgroundPath = "pack://siteoforigin:,,,/Images/blank.gif", 
                BannerExpandedPath = "pack://siteoforigin:,,,/Images/blank.png", 
                BannerCollapsedPath = "pack://siteoforigin:,,,/Images/blank.png",
                CreateAlternateButtonPath = "pack://siteoforigin:,,,/Images/blank.png", 
                CreateAlternateMouseOverButtonPath = "pack://siteoforigin:,,,/Images/blank.png" };
            DataContext = m_oCurrentSuggestion;
            // Subscriptions wait for Loaded because the module sets Module through an object
            // initializer, which runs after this constructor returns.
            Loaded += LineItemContainerBottomControl_Loaded;
        }

        public IModule Module { get; set; }
        public string ViewName
        {
            get
            {
                if (!string.IsNullOrEmpty(m_sName))
                    return m_sName;
                return Name;
            }
            set
            {
                m_sName = value;
            }
        }

        private void LineItemContainerBottomControl_Loaded(object sender, EventArgs e)
        {
            if (m_bCustomLoaded == true)
                return;

            // Every change to the quote's lines re-runs the suggestion check, so the banner
            // follows the current lines.
            Module.RegionEventAggregator.GetEvent<AddLIMCustomRegionEvent>().Subscribe(LineItemMasterAdded);
            Module.RegionEventAggregator.GetEvent<RefreshAllLinesCustomRegionEvent>().Subscribe(RefreshAllLinesTriggered);
            Module.RegionEventAggregator.GetEvent<RefreshLIMCustomRegionEvent>().Subscribe(RefreshSingleLineTriggered);
            Module.RegionEventAggregator.GetEvent<DeleteLIMCustomRegionEvent>().Subscribe(DeleteSingleLineTriggered);
            Module.RegionEventAggregator.GetEvent<ClearAllItemsCustomRegionEvent>().Subscribe(ClearAllItemsTriggered);

            // Add Possible suggestions in priority order.
            List<SuggestionBaseChange> lstSuggestionBaseChanges = new List<SuggestionBaseChange>();
            // The answer change the alternate quote applies. Its ABTestAction matches the owning
            // suggestion's ABTestActionCode.
            SuggestionAnswerChange oSuggestionAnswerChange1 = new SuggestionAnswerChange
            {
              ABTestAction = "SHOW_JAMB_EXTENSION_SUGGESTION_CONTROL",
              QuestionName = "Jamb Extension", AnswerFromName = "No Extension", AnswerToName = "4-9/16\""
            };
            lstSuggestionBaseChanges.Add(oSuggestionAnswerChange1);

            // A suggestion added earlier is checked before later ones and wins when both qualify.
            m_oPossibleSuggestions.Add(new SuggestionWhole {
              Name = "Extension Jamb Alternate", BrandID = 7,
              BackgroundPath = "pack://siteoforigin:,,,/Images/extensionJambAd.gif", 
              BannerExpandedPath = "pack://siteoforigin:,,,/Images/extensionJambBannerExpanded.jpg", 
              BannerCollapsedPath = "pack://siteoforigin:,,,/Images/extensionJambBannerCollapsed.jpg",
              CreateAlternateButtonPath = "pack://siteoforigin:,,,/Images/extensionJambAdButton.png", 
              CreateAlternateMouseOverButtonPath = "pack://siteoforigin:,,,/Images/extensionJambAdMouseOverButton.png",
              ABTestCode = "SHOW_JAMB_EXTENSION_SUGGESTION_TEST",
              ABTestActionCode = "SHOW_JAMB_EXTENSION_SUGGESTION_CONTROL",
              AllLinesMustHaveActionCode = true,
              SuggestionChanges = lstSuggestionBaseChanges } );

            // Get the intial suggestion now.
            DetermineSuggestionAndVisibility();

            // Indicate we completed the UI modifications
            m_bCustomLoaded = true;
        }

        // When the parent resizes, let's reset our suggestion.
        private void LineItemContainerBottomSeriesSuggestionControl_Resize(object sender, System.EventArgs e)
        {
            DetermineSuggestionAndVisibility();
        }

        // When some line item master is added, let's reset our suggestion.
        private void LineItemMasterAdded(System.Guid lineItemMasterID)
        {
            DetermineSuggestionAndVisibility();
        }

        // When info on a quote number is refreshed, let's reset our suggestion.
        private void RefreshAllLinesTriggered(Object args)
        {
            DetermineSuggestionAndVisibility();
        }

        // When a refreshed line item happens, let's reset our suggestion.
        private void RefreshSingleLineTriggered(System.Guid lineItemMasterID)
        {
            DetermineSuggestionAndVisibility();
        }

        // When a line item is deleted, let's reset our suggestion.
        private void DeleteSingleLineTriggered(System.Guid lineItemMasterID)
        {
            DetermineSuggestionAndVisibility();
        }

        // When all items are cleared, let's reset our suggestion.
        private void ClearAllItemsTriggered(Object args)
        {
            DetermineSuggestionAndVisibility();
        }

        // On a collapse click, let's control it manually.
        private void btnCollapse_Click(object sender, RoutedEventArgs e)
        {
            // The flag keeps later refreshes from overriding the user's choice of collapsed or
            // expanded.
            m_bUserManuallyExpandedOrCollapsed = true;
            m_bCollapsed = !m_bCollapsed;
            SetCollapsed(m_bCollapsed);
        }

        // This is the method that determines the suggestion.
        private void DetermineSuggestionAndVisibility()
        {
            // Shows the first suggestion whose client filter passes, that some line requests, that
            // no line prevents and that the A/B evaluator has active. If none qualifies, the whole
            // control is hidden. Then, unless the user has toggled the banner, collapsed or
            // expanded is chosen automatically.
            bool bSuggestionVisible = false;
            LineItemContainerBottomModule oLineItemMasterBottomModule = (LineItemContainerBottomModule)Module;
            TormeVex.Quotation.clsQuotation oQuote = oLineItemMasterBottomModule.CurrentQuote;

            // This is the object that will determine whether a specific action code is on or off for this appobject/quote state.
            TormeVex.ABTesting.ABTestEvaluator oABTestEvaluator = ApplicationQuery.Broker.ABTestHelper.CreateABTestEvaluator(oQuote, oLineItemMasterBottomModule.AppObject, oLineItemMasterBottomModule.ProgrammingPoints);

            // We want to see if one of the suggestions we have possible is available to run.
            bool bNewSuggestionSelected = false;
            foreach (SuggestionWhole oSuggestionWhole in m_oPossibleSuggestions)
            {
                bool bActionCodeExists = false;
                bool bActionCodeToPreventExists = false;
                // A listed value must hold the code between pipes, e.g.
                // "|OTHER|SHOW_JAMB_EXTENSION_SUGGESTION_CONTROL|". A value equal to the bare code
                // also matches. The pipes stop a code from matching inside a longer one.
                string sQuotedABTestActionCode = "|" + oSuggestionWhole.ABTestActionCode + "|";

                // Start by seeing if this client is considered white listed for this action code -- unless it is empty in which case it always plays.
                TormeVex.NameValue.SqlSearchList oSearchList = new TormeVex.NameValue.SqlSearchList();
                oSearchList.Add(new TormeVex.NameValue.SqlSearch { FieldName = "ClientID", Search = oLineItemMasterBottomModule.CurrentQuote.ClientID.ToString()});
                System.Data.DataSet clientDS = oLineItemMasterBottomModule.AppObject.DataAccess.GetAllClients(oLineItemMasterBottomModule.AppObject.User.Manufacturer, TormeVex.ClientFilter.eNone, oSearchList);
                // With no client row, or no ExtraField19 column, the client filter is skipped and
                // the suggestion stays eligible.
                if ((clientDS != null) && clientDS.Tables.Count > 0 && clientDS.Tables[0].Rows.Count > 0)
                {
                    bool bDidntPass = false;
                    for (int i = 0; i < clientDS.Tables[0].Columns.Count; i++)
                    {
                        if (clientDS.Tables[0].Columns[i].ColumnName == "ExtraField19")
                        {
                            // Only the first returned row is checked.
                            string sClientAB = clientDS.Tables[0].Rows[0][i].ToString();
                            if ((sClientAB == oSuggestionWhole.ABTestActionCode) ||
                                (sClientAB.Contains(sQuotedABTestActionCode)))
                                break;  // Client is in special list, proceed.
                            bDidntPass = true;
                            break;
                        }
                    }
                    // Client is not in special situation.  Move on to next possible suggestion.
                    if (bDidntPass)
                        continue;
                }
                using (StreamWriter w = new StreamWriter("NJR.log", true))
                    w.WriteLine(DateTime.Now + ": Passed client filtering");

                // One requesting line anywhere in the quote is enough, and one preventing line
                // anywhere vetoes.
                foreach (clsLineItemMaster oItemMaster in oQuote.LineItemMasters)
                    foreach (clsLineItem oItem in oItemMaster.LineItems)
                        foreach (TormeVex.NameValue.clsNameValue nv in oItem.ExtraDataClass.ExtraFields)
                        {
                            if (nv.Name == "ABTestActionToRun")
                            {
                                if ((nv.Value == oSuggestionWhole.ABTestActionCode) ||
                                    (nv.Value.Contains(sQuotedABTestActionCode)))
                                { bActionCodeExists = true; continue; }
                            }
                            else if (nv.Name == "ABTestActionToPrevent")
                            {
                              // The break leaves only this line's fields. Other lines are still
                              // scanned, which can set flags but never clear them.
                              if ((nv.Value == oSuggestionWhole.ABTestActionCode) ||
                                  (nv.Value.Contains(sQuotedABTestActionCode)))
                              { bActionCodeToPreventExists = true; break; }
                            }
                        }

                if (bActionCodeExists && !bActionCodeToPreventExists)
                  bSuggestionVisible = true;  // Indicate the container is needed.

                // If we don't want to show it, let's skip.
                if (bSuggestionVisible)
                {
                  // Lines asking for the code is not enough. The A/B test must also have it active
                  // for this quote, user and programming points, or the next suggestion is tried.
                  if (oABTestEvaluator.IsActionCodeActive(oSuggestionWhole.ABTestActionCode))
                  {
                    // This is a reference comparison. The first pick after load differs from the
                    // blank initial object, so it counts as new and opens expanded.
                    if (oSuggestionWhole != m_oCurrentSuggestion)
                        bNewSuggestionSelected = true;

                    // If this specific suggestion can show, set the current suggestion to THIS suggestion, indicate visible, and do not go any further.
                    SetCurrentSuggestion(oSuggestionWhole);
                    SetVisible(true);
                    break;
                  }
                  else
                  {
                    bSuggestionVisible = false;
                    continue;
                  }
                }
            }

            // No suggestions available... Let's hide out control.
            if (!bSuggestionVisible)
                SetVisible(false);

            // If the user hasn't manually clicked expand or collapse, let's do it for them...
            if (!m_bUserManuallyExpandedOrCollapsed)
            {
                // ... Only if it's not the marque and there's some lines in the quote.  Otherwise, the expanded version.
                if (!bNewSuggestionSelected && (oLineItemMasterBottomModule.CurrentQuote.LineItemMasterCount() > 1))
                {
                    // Collapse only when the same suggestion stays and the quote has more than one
                    // line master. A newly chosen suggestion, or a quote with zero or one master,
                    // shows expanded.
                    m_bCollapsed = true;
                    SetCollapsed(true);
                }
                else
                {
                    m_bCollapsed = false;
                    SetCollapsed(false);
                }
            }
        }

        // Creating Alternate answer for this suggestion.
        private void btnActivateSuggestion_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Only answer changes are handled. The type of the first change decides, and any
                // other kind does nothing.
                if (m_oCurrentSuggestion.SuggestionChanges[0] is SuggestionAnswerChange)
                {
                    LineItemContainerBottomModule oLineItemMasterBottomModule = (LineItemContainerBottomModule)Module;
                    // Field 4 carries the suggestion name, with propagation on, while the
                    // alternate is created. It is then restored so the current quote keeps its own
                    // value.
                    oLineItemMasterBottomModule.SetField4Value("Created via suggestion: " + m_oCurrentSuggestion.Name, true); // Will track that this alternate was created via a suggestion and to which quote it came from.
                    try
                    {
                        if (!oLineItemMasterBottomModule.CreateAlternateAnswer(m_oCurrentSuggestion))
                            MessageBox.Show("Alternate quote was not created.");
                    }
                    finally
                    {
                        oLineItemMasterBottomModule.RestoreField4Value();
                    }
                }
            }
            finally 
            {
              // Clears a wait cursor left by alternate creation even when it throws. Any other
              // override cursor is kept.
              if (Mouse.OverrideCursor == Cursors.Wait)
                Mouse.OverrideCursor = null;
            }
        }

        // Helper methods to know the current suggestion.
        private void SetCurrentSuggestion(SuggestionWhole suggestionToUse)
        {
            // Replacing DataContext rebinds the button images to this suggestion's paths.
            m_oCurrentSuggestion = suggestionToUse;
            DataContext = m_oCurrentSuggestion;
        }

        // Helper methods for showing/hiding control.
        private void SetVisible(bool visible)
        {
            if (visible)
                gridWhole.Visibility = Visibility.Visible;
            else
                gridWhole.Visibility = Visibility.Collapsed;
        }

        // Helper methods for showing/hiding control.
        private void SetCollapsed(bool collapse)
        {
            if (collapse)
            {
                // The banner image comes from the current suggestion, so SetCurrentSuggestion must
                // run first for the right banner to show.
                imgCollapse.Source = m_oCurrentSuggestion.BannerCollapsedImage;
                // Hiding this grid hides the ad and the create-alternate button, leaving only the
                // banner row.
                gridCollapsible.Visibility = Visibility.Collapsed;
                gifImage.Visibility = Visibility.Collapsed;
            }
            else
            {
                imgCollapse.Source = m_oCurrentSuggestion.BannerExpandedImage;
                gridCollapsible.Visibility = Visibility.Visible;
                gifImage.Visibility = Visibility.Visible;
            }
        }
    }
}
