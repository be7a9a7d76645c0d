/*
 * Builds requests for alternate quotes from suggestions and finds which window-and-door lines
 * those alternates would touch. The two Raise methods fill a
 * CreateAlternateFromCustomRegionEventArgs with either a series change or answer-level global
 * changes for one brand. They publish it through the event aggregator and return the Result that a
 * subscriber left on the args. The two Get methods walk the quote's line item masters for a brand
 * and ask a GCNewWorkFlow initialized on the quote for candidate lines of the WAD configurator.
 * They then group the selected line IDs per master, skipping masters where no line was selected.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.GlobalChanges;
using WeltaRia.ClientApplication;
using WeltaRia.ClientApplication.CustomUI;
using WeltaRia.ProgrammingPoints;

namespace TorraTo.LineItemContainerBottomModule
{
    class SuggestionsSharedLibrary
    {
        /// <summary>
        /// Configurator ID passed, together with the Genesis2 window-and-door configurator type,
        /// whenever candidate lines are requested.
        /// </summary>
        internal static readonly Guid WADConfiguratorID = new Guid("201891C3-47B7-4B32-926F-68FA57E4834F");

        /// <summary>
        /// Only the first entry of SuggestionChanges is read, cast to SuggestionSeriesChange, and
        /// its SeriesTo supplies the comment, the alternate's name and the new series. The return
        /// value is read from args after Publish returns, so it is whatever a subscriber set on the
        /// args by then.
        /// </summary>
        public static bool RaiseCreateAlternateSeries(TormeVex.Quotation.clsQuotation quote, clsApplicationObject appObject, SuggestionWhole suggestion, IEventAggregator globalEvents)
        {
            CreateAlternateFromCustomRegionEventArgs args = new WeltaRia.ClientApplication.CustomUI.CreateAlternateFromCustomRegionEventArgs();
            args.OriginalQuoteID = quote.QuotationID;
            args.Options = new CreateAlternateOptions();
            args.Options.Comment = "Created from suggestion: Try " + ((SuggestionSeriesChange)suggestion.SuggestionChanges[0]).SeriesTo;
            // For a quote named "Smith" and SeriesTo "400", the alternate is named "Smith - 400
            // Alternate".
            args.Options.QuotationName = quote.QuotationName + " - " + ((SuggestionSeriesChange)suggestion.SuggestionChanges[0]).SeriesTo + " Alternate";
            args.Options.LineItemMastersToCopy = null; // copy all lines
            args.Options.ChangeType = CreateAlternateOptions.AlternateChangeTypes.GlobalChangesSeries;
            args.Options.SeriesChangeOptions = new ZALDETIA.GlobalChanges.GlobalSeriesChangeOptions();
            args.Options.SeriesChangeOptions.NewSeries = ((SuggestionSeriesChange)suggestion.SuggestionChanges[0]).SeriesTo;
            args.Options.SeriesChangeOptions.LineItemMastersToChange = null;    // change all
            args.Options.SeriesChangeOptions.BrandID = suggestion.BrandID;
            globalEvents.GetEvent<CreateAlternateFromCustomRegionEvent>().Publish(args);

            return args.Result;
        }

        /// <summary>
        /// The suggestion is checked first, so a null suggestion or a null or empty change list
        /// throws ArgumentException. Each entry is then cast to SuggestionAnswerChange by the
        /// foreach, so an entry of another change type throws InvalidCastException.
        /// </summary>
        public static bool RaiseCreateAlternateAnswer(TormeVex.Quotation.clsQuotation quote, clsApplicationObject appObject, SuggestionWhole suggestion, IEventAggregator globalEvents)
        {
            if (suggestion == null || suggestion.SuggestionChanges == null || suggestion.SuggestionChanges.Count == 0)
            {
                throw new ArgumentException("RaiseCreateAlternateAnswer: suggestion was null or empty");
            }
            CreateAlternateFromCustomRegionEventArgs args = new WeltaRia.ClientApplication.CustomUI.CreateAlternateFromCustomRegionEventArgs();
            args.OriginalQuoteID = quote.QuotationID;
            args.Options = new CreateAlternateOptions();
            args.Options.Comment = "Created from suggestion: " + suggestion.Name;
            args.Options.QuotationName = quote.QuotationName + " - " + suggestion.Name;
            args.Options.LineItemMastersToCopy = null; // copy all lines
            args.Options.ChangeType = CreateAlternateOptions.AlternateChangeTypes.GlobalChanges;

            // All changes go into one GlobalChangeList keyed by the suggestion's brand, so the
            // dictionary holds exactly one entry.
            Dictionary<int, GlobalChangeList> changesByBrand = new Dictionary<int, GlobalChangeList>();
            GlobalChangeList changeList = new GlobalChangeList();

            foreach (SuggestionAnswerChange answerChange in suggestion.SuggestionChanges)
            {
                // Each change names the question and matches the old answer name, with
                // MatchUnanswered set to true, and it supplies the new answer name as the
                // replacement.
                GlobalChange globalChange = new GlobalChange();
                globalChange.Name = answerChange.QuestionName;
                globalChange.MatchValues = new List<string>();
                globalChange.MatchValues.Add(answerChange.AnswerFromName);
                globalChange.ReplacementValue = answerChange.AnswerToName;
                globalChange.MatchUnanswered = true;
                changeList.Add(globalChange);
            }

            changesByBrand.Add(suggestion.BrandID, changeList);
            args.Options.GlobalChangeOptions = new GlobalChangeOptions()
            {
                Changes = changesByBrand
            };

            // The alternate is published the same way as the series variant, and the outcome is
            // the Result a subscriber set on the args.
            globalEvents.GetEvent<CreateAlternateFromCustomRegionEvent>().Publish(args);
            return args.Result;
        }

        /// <summary>
        /// For each master of the given brand, selects the candidate lines whose ABTestActionToRun
        /// extra field names abTestCode. It then drops any of those lines whose
        /// ABTestActionToPrevent field also names it.
        /// </summary>
        public static List<LineItemsForMaster> GetLIMsForAnswerAlternate(clsApplicationObject appObject, clsQuotation quote, string abTestCode, int brandID)
        {
            List<LineItemsForMaster> result = new List<LineItemsForMaster>();
            GCNewWorkFlow gcNWF = new GCNewWorkFlow();
            gcNWF.Initialize(quote, null, appObject);
            // Wrapping the code in pipes lets a field that lists several codes match one exactly.
            // With code "B2", the value "|A1|B2|" matches through Contains and "B2" matches by
            // equality, while "B2|A1" has no leading pipe and matches neither.
            string action = "|" + abTestCode + "|";

            foreach (clsLineItemMaster lim in quote.LineItemMasters)
            {
                if (lim.BrandID == brandID)
                {
                    // Get all of the WAD lines in this lim
                    List<clsLineItem> winLines = gcNWF.GetCandidateLinesForGlobalChanges(lim, WADConfiguratorID, ConfiguratorTypes.Genesis2ConfigPaneWindowAndDoor, false);
                    if (winLines != null)
                    {
                        // The candidate count is an upper bound for both lists, so it is used as
                        // their initial capacity.
                        List<Guid> lineIDsToChange = new List<Guid>(winLines.Count);
                        List<Guid> lineIDsToAvoid = new List<Guid>(winLines.Count);
                        // Check each one for the action code
                        foreach (clsLineItem line in winLines)
                        {
                            // Both field names are checked on every extra field, so one line can
                            // end up in both the run list and the prevent list.
                            foreach (TormeVex.NameValue.clsNameValue nv in line.ExtraDataClass.ExtraFields)
                            {
                                if (nv.Name == "ABTestActionToRun")
                                {
                                    if (nv.Value == abTestCode || nv.Value.Contains(action))
                                    {
                                        lineIDsToChange.Add(line.LineItemID);
                                    }
                                }
                                if (nv.Name == "ABTestActionToPrevent")
                                {
                                    if (nv.Value == abTestCode || nv.Value.Contains(action))
                                    {
                                        lineIDsToAvoid.Add(line.LineItemID);
                                    }
                                }
                            }
                        }
                        // The master is added only when at least one line remains after the
                        // avoided lines are removed.
                        if (lineIDsToChange.Count > 0)
                        {
                            // Prevent wins over run. With code "X", a line whose run field is
                            // "|X|Y|" and whose prevent field is "X" is left out.
                            if (lineIDsToAvoid.Count > 0)
                            {
                                // remove the avoid lines
                                foreach (Guid avoid in lineIDsToAvoid)
                                {
                                    if (lineIDsToChange.Contains(avoid))
                                    {
                                        lineIDsToChange.Remove(avoid);
                                    }
                                }
                            }
                            // add the remaining lines
                            if (lineIDsToChange.Count > 0)
                            {
                                // The list stored here is the one built above for this master.
                                result.Add(new LineItemsForMaster()
                                {
                                    LineItemMasterID = lim.LineItemMasterID,
                                    LineItemIDs = lineIDsToChange
                                });
                            }
                        }

                    }
                }
            }
            // The result is empty when no master of the brand has a line left after exclusions.
            return result;
        }

        /// <summary>
        /// Walks the masters the same way as GetLIMsForAnswerAlternate, but selects lines by series
        /// through LineMatchesSeries and has no exclusion list.
        /// </summary>
        public static List<LineItemsForMaster> GetGloballyChangeableLIMsForBrandAndSeries(clsApplicationObject appObject, clsQuotation quote, int brandID, string series)
        {
            List<LineItemsForMaster> result = new List<LineItemsForMaster>();
            GCNewWorkFlow gcNWF = new GCNewWorkFlow();
            gcNWF.Initialize(quote, null, appObject);

            foreach (clsLineItemMaster lim in quote.LineItemMasters)
            {
                if (lim.BrandID == brandID)
                {
                    // Get all of the WAD lines in this lim
                    List<clsLineItem> winLines = gcNWF.GetCandidateLinesForGlobalChanges(lim, WADConfiguratorID, ConfiguratorTypes.Genesis2ConfigPaneWindowAndDoor, false);
                    if (winLines != null)
                    {
                        List<Guid> lineIDsToChange = new List<Guid>(winLines.Count);
                        foreach (clsLineItem line in winLines)
                        {
                            // Each matching line is added once, because the check returns on its
                            // first match.
                            if (LineMatchesSeries(line, series))
                            {
                                lineIDsToChange.Add(line.LineItemID);
                            }
                        }
                        // Masters with no line of the series are left out, so an empty result
                        // means nothing of this brand matched.
                        if (lineIDsToChange.Count > 0)
                        {
                            // add the matching lines
                            result.Add(new LineItemsForMaster()
                            {
                                LineItemMasterID = lim.LineItemMasterID,
                                LineItemIDs = lineIDsToChange
                            });
                        }

                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Checks the line's own Series first, then each WindowExtraData entry, using exact ordinal
        /// string equality. When ExtraDataClass is null, only the line's own Series is compared.
        /// </summary>
        private static bool LineMatchesSeries(clsLineItem line, string series)
        {
            if (line.Series == series)
                return true;
            if (line.ExtraDataClass != null)
            {
                foreach (WindowExtraData wed in line.ExtraDataClass.WindowExtraData)
                {
                    if (wed.Series == series)
                        return true;
                }
            }
            return false;
        }
    }
}
