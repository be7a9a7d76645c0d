/*
 * Chooses a named default lite pattern for a window's "Typical" glass entry, then fills its
 * "Typical 1" entry. GetDefaultLitePatterns first reads the Unit Model, Sash Material, Hinging and
 * Panel Style back-end values and the Call Height and Call Width display names. It then classifies
 * the window through an ordered else-if chain of custom-condition checks for window, door and
 * transom categories, and passes at most one pattern name to GetDefaultLitePattern.
 * GetDefaultLitePattern and GetDefaultLitePattern1 act only when the dictionary holds their key.
 * Each passes the first two elements of that key's array by reference to a typical routine, which
 * writes its results into them. The Typical 1 step runs after the chain for every window.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia.GrillePattern
{
    public partial class GP1 : clsGrillePattern
    {
        /// <summary>
        /// For anything to be written, dTypical must map "Typical" and "Typical 1" to int arrays
        /// with at least two elements; a missing key makes that step a no-op. The chain is ordered,
        /// so the first category that matches wins: a window for which both IsDoubleHung and
        /// IsDoubleHungTransom return true gets its pattern from the hung-window branch, never the
        /// transom branch.
        /// </summary>
        private void GetDefaultLitePatterns(Glass SourceGlass, AWindow window, ref Dictionary<string, int[]> dTypical)
        {
            bool IsNewVinyl = false, IsKDoor = false;
            string strCallHeight = "";
            string strCallWidth = "";
            string strBackEndRef = "";
            // strBackEndRef is passed by ref and reset to empty before each following lookup, so
            // each call starts from an empty reference rather than the previous question's value.
            string strUnitModel = GetQuestionCurrentBackEndValue(window, "Unit", "Model", true, ref strBackEndRef);
            strBackEndRef = "";
            string strUnitSashMaterial = GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material", true, ref strBackEndRef);
            strBackEndRef = "";
            string strUnitHinging = GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", true, ref strBackEndRef);
            strBackEndRef = "";
            string strUnitPanelStyle = GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", true, ref strBackEndRef);

            // Both the dimension and its answer are null-checked, so a missing Call Height or Call
            // Width leaves the empty string, and the later "Remod" and "Klear-Vue" substring tests
            // then simply return false.
            if (window.Dimensions["Call Height"] != null && window.Dimensions["Call Height"].CurrentAnswer != null)
            { strCallHeight = window.Dimensions["Call Height"].CurrentAnswer.DisplayName; }
            if (window.Dimensions["Call Width"] != null && window.Dimensions["Call Width"].CurrentAnswer != null)
            { strCallWidth = window.Dimensions["Call Width"].CurrentAnswer.DisplayName; }

            // IsKDoor holds the result of the IsVinyl condition and is the flag every vinyl branch
            // below tests.
            IsKDoor = CallCustomConditionLibrary("IsVinyl", window);
            IsNewVinyl = CallCustomConditionLibrary("IsNewKDoorPanels", window);

            #region Windows
            // For hung, pocket, sash-kit and basement units, the vinyl check comes first and is
            // split by series. Non-vinyl units with Model "Magnum" or "Old World Classic" come
            // next, then the IsDH3W3H shape test, and anything else takes the non-vinyl DH/SH
            // pattern.
            if (CallCustomConditionLibrary("IsDoubleHung", window) || CallCustomConditionLibrary("IsSingleHung", window) ||
                CallCustomConditionLibrary("IsPocketWindow", window) || CallCustomConditionLibrary("IsSashKit", window) ||
                CallCustomConditionLibrary("IsBasement", window))
            {
                if (IsKDoor)
                {
                    if (window.SeriesName == "Windquest Series")
                    {
                        GetDefaultLitePattern("Windquest SH/DH", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Vinyl DH/SH", SourceGlass, ref dTypical);
                    }
                }
                else if (strUnitModel == "Magnum" || strUnitModel == "Old World Classic")
                {
                    GetDefaultLitePattern("Magnum", SourceGlass, ref dTypical);
                }
                else if (IsDH3W3H(window))
                { GetDefaultLitePattern("3W3H", SourceGlass, ref dTypical); }
                else
                {
                    GetDefaultLitePattern("Non-Vinyl DH/SH", SourceGlass, ref dTypical);
                }
            }
            else if (CallCustomConditionLibrary("IsDoubleHungBay", window) || CallCustomConditionLibrary("IsSingleHungBay", window))
            {
                if (IsKDoor)
                {
                    if (window.SeriesName == "Windquest Series")
                    {
                        GetDefaultLitePattern("Windquest SH/DH", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Vinyl DH/SH", SourceGlass, ref dTypical);
                    }
                }
                else
                {
                    GetDefaultLitePattern("Non-Vinyl DH/SH", SourceGlass, ref dTypical);
                }
            }
            else if (CallCustomConditionLibrary("IsCasement", window) || CallCustomConditionLibrary("IsFrenchCasement", window) ||
                CallCustomConditionLibrary("IsInswingCasement", window) || CallCustomConditionLibrary("IsInswingFrenchCasement", window) ||
                CallCustomConditionLibrary("IsAwning", window) || CallCustomConditionLibrary("IsCasementBow", window) ||
                CallCustomConditionLibrary("IsLiftandSlide", window) || CallCustomConditionLibrary("IsTiltTurn", window) ||
                CallCustomConditionLibrary("IsCasementAwningTransom", window) || CallCustomConditionLibrary("IsCasementAwningPicture", window) ||
                CallCustomConditionLibrary("IsMultiSlide", window) || (CallCustomConditionLibrary("IsFoldingWindow", window) && strUnitPanelStyle == "Full Lite"))
            {
                // The shape test runs before the vinyl test, so a ThreeLitesSixSections unit in
                // this group always gets "3W3H", even when it is vinyl.
                if (window.Shape == WindowTypes.ThreeLitesSixSections)
                {
                    GetDefaultLitePattern("3W3H", SourceGlass, ref dTypical);
                }
                else if (IsKDoor)
                {
                    if (window.SeriesName == "Windquest Series")
                    {
                        GetDefaultLitePattern("Windquest CS/AW", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Vinyl CS/AW", SourceGlass, ref dTypical);
                    }
                }
                else
                {
                    GetDefaultLitePattern("Non-Vinyl CS/AW", SourceGlass, ref dTypical);
                }
            }
            #endregion
            #region Doors
            else if (CallCustomConditionLibrary("IsExteriorDoor", window) || CallCustomConditionLibrary("IsFoldingDoor", window) || CallCustomConditionLibrary("IsPivotDoor", window))
            {
                if (IsKDoor)
                {
                    GetDefaultLitePattern("XD Vinyl", SourceGlass, ref dTypical);
                }
                else if (strUnitSashMaterial == "Fiberglass")
                {
                    Question QuestPanelStyle;
                    QuestionGroup QGroup = window.QuestionGroups["Unit"];
                    if (QGroup != null)
                    {
                        QuestPanelStyle = QGroup.Questions["Panel Style"];
                        if (QuestPanelStyle != null)
                        {
                            if (QuestPanelStyle != null && QuestPanelStyle.CurrentAnswer != null)
                            {
                                if (QuestPanelStyle.CurrentAnswer.HelpDescription != null && window.QuestionGroups["Unit"].Questions["Panel Style"].CurrentAnswer.HelpDescription.Contains("COLONIAL"))
                                {
                                    GetDefaultLitePattern(window.QuestionGroups["Unit"].Questions["Panel Style"].CurrentAnswer.HelpDescription, SourceGlass, ref dTypical);
                                }
                                else
                                {
                                    GetDefaultLitePattern("K-Door Std", SourceGlass, ref dTypical);
                                }
                            }
                        }
                    }
                }
                else if (strUnitModel == "Craftsman")
                {
                    if (strUnitHinging == "SDLT")
                    { GetDefaultLitePattern("Craftsman Sidelite", SourceGlass, ref dTypical); }
                    else
                    { GetDefaultLitePattern("Craftsman Non-Sidelite", SourceGlass, ref dTypical); }
                }
                else if (strUnitPanelStyle == "Full Lite")
                {
                    GetDefaultLitePattern("XD Non-Vinyl", SourceGlass, ref dTypical);
                }
                else if (strUnitSashMaterial == "Extruded")
                {
                    // The match is against the literal text - 8" Cross Rail anywhere in the Panel
                    // Style value.
                    if (strUnitPanelStyle.Contains("- 8\" Cross Rail"))
                    {
                        GetDefaultLitePattern("XD Extruded Raised Panel - 8 inch", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("XD Extruded Raised Panel - Non-8 inch", SourceGlass, ref dTypical);
                    }
                }
                else
                {
                    GetDefaultLitePattern("XD Non-Vinyl Raised Panel", SourceGlass, ref dTypical);
                }
            }
            else if (CallCustomConditionLibrary("IsSlidingDoor", window))
            {
                // A non-vinyl sliding door whose model and series match none of the listed values
                // gets no Typical pattern, and its array is left unchanged.
                if (IsKDoor)
                {
                    GetDefaultLitePattern("SP Vinyl", SourceGlass, ref dTypical);
                }
                else if (strUnitModel == "Garden-Aire" || window.SeriesName == "VistaLuxe Collection" || strUnitModel == "Complementary Forgent - Wood")
                {
                    GetDefaultLitePattern("GA", SourceGlass, ref dTypical);
                }
                else if (strUnitModel == "Viewport")
                {
                    GetDefaultLitePattern("VP", SourceGlass, ref dTypical);
                }
            }
            #endregion
            #region Units with Transoms
            else if (CallCustomConditionLibrary("IsDoubleSingleHungStudio", window) || CallCustomConditionLibrary("IsDoubleHungStudio", window)
                || CallCustomConditionLibrary("IsSingleHungStudio", window) || CallCustomConditionLibrary("IsSingleHungTransom", window)
                || CallCustomConditionLibrary("IsDoubleSingleHungTransom", window) || CallCustomConditionLibrary("IsDoubleHungTransom", window)
                || CallCustomConditionLibrary("IsSwingingDoorTransom", window) || CallCustomConditionLibrary("IsSlidingDoorTransom", window))
            {
                // As in the casement group, the ThreeLitesSixSections shape takes precedence over
                // the vinyl split.
                if (window.Shape == WindowTypes.ThreeLitesSixSections)
                {
                    GetDefaultLitePattern("3W3H", SourceGlass, ref dTypical);
                }
                else if (IsKDoor)
                {
                    if (window.SeriesName == "Windquest Series")
                    {
                        // Windquest transoms split on whether the transom sits over a swinging or
                        // sliding door; all other Windquest transom units fall to the DHS pattern.
                        if (CallCustomConditionLibrary("IsSwingingDoorTransom", window) || CallCustomConditionLibrary("IsSlidingDoorTransom", window))
                        {
                            GetDefaultLitePattern("Windquest Sliding Door Transom", SourceGlass, ref dTypical);
                        }
                        else
                        {
                            GetDefaultLitePattern("Windquest DHS", SourceGlass, ref dTypical);
                        }
                    }
                    else if (CallCustomConditionLibrary("IsSwingingDoorTransom", window) || CallCustomConditionLibrary("IsSlidingDoorTransom", window))
                    {
                        GetDefaultLitePattern("Vinyl SPT/XDT", SourceGlass, ref dTypical);
                    }
                    else if (strCallHeight.Contains("Klear-Vue") | strCallWidth.Contains("Klear-Vue"))
                    {
                        GetDefaultLitePattern("Klear-Vue", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Vinyl DH/SH", SourceGlass, ref dTypical);
                    }
                }
                else
                {
                    GetDefaultLitePattern("Non-Vinyl DH/SH", SourceGlass, ref dTypical);
                }
            }
            #endregion
            else if (CallCustomConditionLibrary("IsDoubleSlider", window) || CallCustomConditionLibrary("IsSingleSlider", window))
            {
                if (IsKDoor)
                {
                    if (window.SeriesName == "Windquest Series")
                    {
                        GetDefaultLitePattern("Windquest SL", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Vinyl SL", SourceGlass, ref dTypical);
                    }
                }
                else
                {
                    // A non-vinyl double or single slider whose Call Height or Call Width display
                    // name contains "Remod" takes the remodel slider pattern.
                    if (strCallHeight.Contains("Remod") || strCallWidth.Contains("Remod"))
                    {
                        GetDefaultLitePattern("Non-Vinyl SL Remod", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Non-Vinyl SL Non-Remod", SourceGlass, ref dTypical);
                    }
                }
            }
            else if (CallCustomConditionLibrary("IsTripleSlider", window) || CallCustomConditionLibrary("IsPictureSlider", window))
            {
                if (IsKDoor)
                {
                    if (window.SeriesName == "Windquest Series")
                    {
                        GetDefaultLitePattern("Windquest SL", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Vinyl SL", SourceGlass, ref dTypical);
                    }
                }

                else
                {
                    // Non-vinyl triple and picture sliders have no remodel split and always take
                    // the non-remodel slider pattern.
                    GetDefaultLitePattern("Non-Vinyl SL Non-Remod", SourceGlass, ref dTypical);
                }
            }
            else if (CallCustomConditionLibrary("IsCasementBay", window))
            {
                if (IsKDoor)
                {
                    if (window.SeriesName == "Windquest Series")
                    {
                        GetDefaultLitePattern("Windquest CS/AW", SourceGlass, ref dTypical);
                    }
                    else
                    {
                        GetDefaultLitePattern("Vinyl CS/AW", SourceGlass, ref dTypical);
                    }
                }
                else
                {
                    GetDefaultLitePattern("Non-Vinyl CS/AW", SourceGlass, ref dTypical);
                }
            }

            #region Typical 1
            // strThickness stays empty unless the checks below find a colonial panel style. The
            // empty string is what GetDefaultLitePattern1 receives for every other window.
            string strThickness = "";
            // Only IsExteriorDoor is tested here, not folding or pivot doors. IsKDoor is not
            // excluded, so a vinyl exterior door with fiberglass sash material can still pass its
            // colonial description on. Unlike the earlier fiberglass branch, this check also
            // requires the Panel Style question to be visible.
            if ((CallCustomConditionLibrary("IsExteriorDoor", window)) && (strUnitSashMaterial == "Fiberglass"))
            {
                QuestionGroup QGroup = window.QuestionGroups["Unit"];
                if (QGroup != null)
                {
                    Question QPanelStyleVal = QGroup.Questions["Panel Style"];
                    if (QPanelStyleVal != null)
                    {
                        if (QPanelStyleVal.Visible && QPanelStyleVal.CurrentAnswer != null && QPanelStyleVal.CurrentAnswer.HelpDescription != null && QPanelStyleVal.CurrentAnswer.HelpDescription.Contains("COLONIAL"))
                        {
                            strThickness = QPanelStyleVal.CurrentAnswer.HelpDescription;
                        }
                    }
                }
            }
            // Runs whether or not any category above matched, so the Typical 1 entry is always
            // handed to its routine when the key is present.
            GetDefaultLitePattern1(strThickness, SourceGlass, ref dTypical);
            #endregion
        }

        /// <summary>
        /// The two array elements are passed by ref, so the callee writes straight into the array
        /// stored in the dictionary; the dictionary entry itself is not replaced. An array shorter
        /// than two elements would throw IndexOutOfRangeException.
        /// </summary>
        private void GetDefaultLitePattern(string Pattern, Glass SourceGlass, ref Dictionary<string, int[]> dTypical)
        {
            if (dTypical.ContainsKey("Typical"))
            { GetDefaultLitePattern_Typical(Pattern, SourceGlass, ref dTypical["Typical"][0], ref dTypical["Typical"][1]); }
        }

        /// <summary>
        /// Works the same way as GetDefaultLitePattern but targets the "Typical 1" entry and its
        /// own routine, which receives the thickness string in place of a pattern name.
        /// </summary>
        private void GetDefaultLitePattern1(string Pattern, Glass SourceGlass, ref Dictionary<string, int[]> dTypical)
        {
            if (dTypical.ContainsKey("Typical 1"))
            { GetDefaultLitePattern_Typical1(Pattern, SourceGlass, ref dTypical["Typical 1"][0], ref dTypical["Typical 1"][1]); }
        }
    }
}
