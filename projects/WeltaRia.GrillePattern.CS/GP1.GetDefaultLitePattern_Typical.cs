/*
 * Works out the default number of grille lites across and down for one glass pane, from a pattern
 * name, and writes the two counts back through ref parameters. A name that contains "COLONIAL" is
 * parsed for counts written into the name itself; every other name goes through an exact-match
 * switch. Most switch cases round the pane's width and height with RoundNearest and walk an
 * ordered chain of inclusive upper bounds. A few cases instead find the sub-unit of the window
 * field that holds the pane and band that sub-unit's size, and two read the unit's "Panel Style"
 * answer. Any path that writes nothing leaves the caller's values in place, so the caller's preset
 * values act as the fallback.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Linq;

namespace WeltaRia.GrillePattern
{
    /// <summary>
    /// Grille pattern rules for this product range. Given a pattern name and a glass pane, works
    /// out the default number of lites across and down.
    /// </summary>
    public partial class GP1 : clsGrillePattern
    {
        /// <summary>
        /// Sets iStdNumWide and iStdNumHigh by ref. A pattern that matches no case, and "3W2",
        /// leaves both as the caller passed them. Each table is an ordered chain of upper bounds,
        /// so the first bound that is at least the rounded size wins. Sizes are compared after
        /// RoundNearest, so float noise just above a bound does not push a pane into the next band.
        /// Several chains give the same count in neighbouring bands, and a few counts go down as
        /// the size goes up (for example Vinyl DH/SH width 7 then 6). These are table values and
        /// must be kept in order when bands are edited.
        /// </summary>
        private void GetDefaultLitePattern_Typical(string Pattern, Glass SourceGlass, ref int iStdNumWide, ref int iStdNumHigh)
        {
            // A "COLONIAL" pattern carries its own counts in the name, in the form
            // "COLONIAL<wide>W<high>H". For example "COLONIAL4W3H" splits to "4W3H", then to "4"
            // and "3H", and the "H" is dropped, giving 4 across and 3 down.
            if (Pattern.Contains("COLONIAL"))
            {
                // Strings.Split returns the text around each occurrence of "COLONIAL", so index 1
                // holds what follows the first occurrence. For "COLONIAL4W3H" the array is an
                // empty string and then "4W3H". Text before the word lands in index 0 and is
                // ignored, and a second "COLONIAL" would cut index 1 short at that point.
                string[] strarr = Strings.Split(Pattern, "COLONIAL");
                // UBound is above zero only when "COLONIAL" was found with text after the split
                // point. Otherwise nothing is changed.
                if (Information.UBound(strarr, 1) > 0)
                {
                    // Splitting on "W" cuts at every W in the text, so "4W3H" gives "4" and "3H".
                    // An extra W, as in "4W3HW", adds a third element that is never read.
                    // Strings.Split compares in binary mode by default, so a lowercase "w" does
                    // not split the text.
                    string[] strarr2 = Strings.Split(strarr[1], "W");
                    // Without a "W" the split gives a single element. In that case the "H" strip
                    // is skipped.
                    if (Information.UBound(strarr2, 1) > 0)
                    {
                        // Replace removes every "H", not only a trailing one, so "3H" becomes "3"
                        // and "H3" also becomes "3". The cleaned text is written back into the
                        // array so that the IsNumeric test further down sees it.
                        strarr2[1] = strarr2[1].Replace("H", "");
                    }
                    // A part that is not numeric leaves that count unchanged, so a malformed name
                    // keeps the caller's defaults. Conversions.ToSingle allows decimals, which are
                    // rounded to the nearest whole lite. checked makes a value beyond the int
                    // range throw instead of wrapping.
                    if (Versioned.IsNumeric(strarr2[0]))
                    {
                        // The float is widened to double for Math.Round, which rounds halves to
                        // even. So "2.5" gives 2, "3.5" gives 4, and "4" gives 4 directly. An
                        // empty first part, as in "COLONIALW3H", fails IsNumeric and the width
                        // keeps the caller's value.
                        iStdNumWide = checked((int)Math.Round(Conversions.ToSingle(strarr2[0])));
                    }
                    // This index is read only when the "W" split gave more than one element. Keep
                    // that in mind when changing the guard above.
                    if (Information.UBound(strarr2, 1) > 0 && Versioned.IsNumeric(strarr2[1]))
                    {
                        // This is the same parse for the height, applied to the text already
                        // stripped of "H": "3H" became "3" and gives 3. For "COLONIAL4W" the
                        // second part is empty, which is not numeric, so only the width changes.
                        iStdNumHigh = checked((int)Math.Round(Conversions.ToSingle(strarr2[1])));
                    }
                }
            }
            else
            {
                // Pattern names are compared exactly and are case-sensitive. A null pattern is
                // treated as empty and matches no case.
                switch (Pattern ?? "")
                {
                    // The first three names are fixed results. They never read SourceGlass or the
                    // window, so their outcome does not depend on the pane at all.
                    case var @case when @case == "3W3H":
                        {
                            // Both ref values are overwritten here whatever the caller passed,
                            // giving a 3 by 3 layout.
                            iStdNumWide = 3;
                            iStdNumHigh = 3;
                            break;
                        }
                    // This name has the same width count as "3W3H" but only one lite down.
                    case var case1 when case1 == "3W1H":
                        {
                            iStdNumWide = 3;
                            iStdNumHigh = 1;
                            break;
                        }
                    // "3W2" is matched on purpose and leaves the counts untouched.
                    case var case2 when case2 == "3W2":
                        {
                            break;
                        }

                    // In this case and the ones below that read SourceGlass, the glass size itself
                    // picks the band. Each sets both counts, unless noted.
                    case var case3 when case3 == "Non-Vinyl DH/SH":
                        {
                            // Rounds to 0.0001 so that a width such as 16.50001 from earlier
                            // arithmetic still falls in the 16.5 band.
                            float width3 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Bounds are tested in ascending order and the first one that holds
                            // wins. A rounded width of 40 fails 16.5 and 32.5 and stops at 44.5,
                            // giving 4. Each test is inclusive, so exactly 16.5 still gives 2.
                            if (width3 <= 16.5f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width3 <= 32.5f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width3 <= 44.5f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width3 <= 48.5f)
                            {
                                // The count jumps from 4 to 6 here and no band gives 5, so a
                                // rounded width of 45 gets 6 across.
                                iStdNumWide = 6;
                            }
                            else if (width3 <= 56.5f)
                            {
                                iStdNumWide = 7;
                            }
                            else if (width3 <= 64.5f)
                            {
                                iStdNumWide = 8;
                            }
                            else if (width3 <= 80.5f)
                            {
                                // Above 64.5 the band widens to 16 units, so 70 and 80 both give
                                // 9.
                                iStdNumWide = 9;
                            }
                            else if (width3 <= 96.5f)
                            {
                                iStdNumWide = 10;
                            }
                            else
                            {
                                // Any width over 96.5 gets 11 across. There is no upper limit.
                                iStdNumWide = 11;
                            }
                            // Height is rounded and banded on its own, with no link to the width
                            // result. A pane of 40 by 40 gets 4 across and 4 down.
                            float height3 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // A rounded height of exactly 12 gives one lite down, while 12.0001
                            // moves to 2.
                            if (height3 <= 12f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height3 <= 32f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height3 <= 36f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height3 <= 65.25f)
                            {
                                // Heights from just over 36 up to 65.25 share 4, the widest band
                                // in this chain, so 40 and 60 both give 4.
                                iStdNumHigh = 4;
                            }
                            else if (height3 <= 73.25f)
                            {
                                // As in the width chain, 5 is skipped: a height just over 65.25
                                // goes straight to 6.
                                iStdNumHigh = 6;
                            }
                            else
                            {
                                // Every height above 73.25 gives 7 down; there are no further
                                // bands.
                                iStdNumHigh = 7;
                            }
                            break;
                        }

                    case var case4 when case4 == "Vinyl DH/SH":
                        {
                            // Worked through the chain below, a rounded width of 56 passes 53.125
                            // and stops at 59.4375, giving 7. A width of 62 gives 6, and 85 gives
                            // 8.
                            float width4 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Bands are not monotonic here. 53.125 to 59.4375 gives 7, then up to
                            // 65.125 gives 6, and 79.4375 to 89.125 drops back to 8.
                            if (width4 <= 19.4375f)
                            {
                                // The narrowest panes, up to 19.4375, get 2 across; this table
                                // never gives a single lite across.
                                iStdNumWide = 2;
                            }
                            else if (width4 <= 31.4375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width4 <= 53.125f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width4 <= 59.4375f)
                            {
                                iStdNumWide = 7;
                            }
                            else if (width4 <= 65.125f)
                            {
                                iStdNumWide = 6;
                            }
                            else if (width4 <= 67.4375f)
                            {
                                // Between 65.125 and 67.4375 the count rises again to 8, in a band
                                // only 2.3125 units wide.
                                iStdNumWide = 8;
                            }
                            else if (width4 <= 79.4375f)
                            {
                                iStdNumWide = 9;
                            }
                            else if (width4 <= 89.125f)
                            {
                                iStdNumWide = 8;
                            }
                            else if (width4 <= 91.4375f)
                            {
                                // Only widths above 89.125 and up to 91.4375 give 10, so 90 gives
                                // 10 and 92 gives 11.
                                iStdNumWide = 10;
                            }
                            else
                            {
                                iStdNumWide = 11;
                            }
                            // A rounded height of 30 passes 27.25 and stops at 30.25, giving 3.
                            float height4 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Heights also go 2, 3, 4, 3, 4 across the 27.25 to 55.4375 range. A
                            // pane at 31.0 gets 4 and one at 32.0 gets 3.
                            if (height4 <= 13.4375f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height4 <= 27.25f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height4 <= 30.25f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height4 <= 31.4375f)
                            {
                                iStdNumHigh = 4;
                            }
                            else if (height4 <= 33.25f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height4 <= 55.4375f)
                            {
                                // Heights above 33.25 and up to 55.4375 return to 4, so 45 gives
                                // 4.
                                iStdNumHigh = 4;
                            }
                            else if (height4 <= 67.4375f)
                            {
                                // The next band skips 5 and gives 6 for heights up to 67.4375.
                                iStdNumHigh = 6;
                            }
                            else
                            {
                                iStdNumHigh = 7;
                            }

                            break;
                        }

                    case var case5 when case5 == "Non-Vinyl CS/AW":
                        {
                            // Unlike the DH/SH tables, this chain rises one lite per band from 1
                            // to 13. A rounded width of 50 passes 49.25 and stops at 55.25, giving
                            // 6; 70 gives 8.
                            float width5 = RoundNearest(SourceGlass.Width, 0.0001f);
                            if (width5 <= 11.25f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width5 <= 23.25f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width5 <= 31.25f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width5 <= 37.25f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width5 <= 49.25f)
                            {
                                iStdNumWide = 5;
                            }
                            else if (width5 <= 55.25f)
                            {
                                iStdNumWide = 6;
                            }
                            else if (width5 <= 67.25f)
                            {
                                iStdNumWide = 7;
                            }
                            else if (width5 <= 75f)
                            {
                                iStdNumWide = 8;
                            }
                            else if (width5 <= 85f)
                            {
                                iStdNumWide = 9;
                            }
                            else if (width5 <= 94f)
                            {
                                iStdNumWide = 10;
                            }
                            else if (width5 <= 104f)
                            {
                                iStdNumWide = 11;
                            }
                            else if (width5 <= 114f)
                            {
                                iStdNumWide = 12;
                            }
                            else
                            {
                                // Every width above 114 gives 13, the highest across count in any
                                // table here.
                                iStdNumWide = 13;
                            }
                            // A rounded height of 30 passes 25.25 and stops at 37.25, giving 3; 90
                            // gives 8.
                            float height5 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // 61.25 to 73 gives 6 in two bands, so both 67.25 and 73 lead to the
                            // same count.
                            if (height5 <= 11.25f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height5 <= 25.25f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height5 <= 37.25f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height5 <= 49.25f)
                            {
                                iStdNumHigh = 4;
                            }
                            else if (height5 <= 61.25f)
                            {
                                iStdNumHigh = 5;
                            }
                            else if (height5 <= 67.25f)
                            {
                                iStdNumHigh = 6;
                            }
                            else if (height5 <= 73f)
                            {
                                iStdNumHigh = 6;
                            }
                            else if (height5 <= 85f)
                            {
                                iStdNumHigh = 7;
                            }
                            else if (height5 <= 97f)
                            {
                                iStdNumHigh = 8;
                            }
                            else if (height5 <= 109f)
                            {
                                iStdNumHigh = 9;
                            }
                            else
                            {
                                // Every height above 109 gives 10 down, with no upper limit.
                                iStdNumHigh = 10;
                            }

                            break;
                        }

                    case var case6 when case6 == "Vinyl CS/AW":
                        {
                            // A rounded width of 45 falls in the band from 42.4375 to 48.4375 and
                            // gets 4, while 40 gets 5 and 50 gets 6.
                            float width6 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // 42.4375 to 48.4375 gives 4, below the 5 of the band before it.
                            if (width6 <= 6.4375f)
                            {
                                // Only panes up to 6.4375 wide get a single lite across.
                                iStdNumWide = 1;
                            }
                            else if (width6 <= 18.4375f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width6 <= 30.4375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width6 <= 36.4375f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width6 <= 42.4375f)
                            {
                                iStdNumWide = 5;
                            }
                            else if (width6 <= 48.4375f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width6 <= 60.4375f)
                            {
                                iStdNumWide = 6;
                            }
                            else if (width6 <= 66.4375f)
                            {
                                iStdNumWide = 7;
                            }
                            else
                            {
                                // Above 66.4375 the count stays at 8 with no upper limit.
                                iStdNumWide = 8;
                            }
                            // The height bounds step by 12 units from 12.4375 to 60.4375 and the
                            // count goes up by one at each step. So 30 gives 3 and 50 gives 5.
                            float height6 = RoundNearest(SourceGlass.Height, 0.0001f);
                            if (height6 <= 12.4375f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height6 <= 24.4375f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height6 <= 36.4375f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height6 <= 48.4375f)
                            {
                                iStdNumHigh = 4;
                            }
                            else if (height6 <= 60.4375f)
                            {
                                iStdNumHigh = 5;
                            }
                            else if (height6 <= 66.4375f)
                            {
                                // The last bounded band is only 6 units wide: 64 gives 6 and 70
                                // gives 7.
                                iStdNumHigh = 6;
                            }
                            else
                            {
                                iStdNumHigh = 7;
                            }

                            break;
                        }

                    // This pattern sizes by the sub-unit that holds the pane, not by the glass
                    // itself. The scan walks every glass of every sub-unit and matches by
                    // reference equality. The last matching sub-unit wins.
                    case var case7 when case7 == "XD Non-Vinyl":
                        {
                            // If the pane is not found in any sub-unit, width and height stay 0,
                            // which falls into the smallest bands (1 across, 5 down).
                            float width = default;
                            float height = default;
                            var is_more_glass = default(bool);
                            // window is not a parameter but comes from the surrounding class. The
                            // result therefore depends on it holding the sub-units that contain
                            // SourceGlass. Both loops run to the end even after a match, so every
                            // glass of every sub-unit is visited.
                            foreach (Window sub_unit in window.SubUnits)
                            {
                                foreach (Glass sub_glass in sub_unit.glass)
                                {
                                    if (sub_glass == SourceGlass)
                                    {
                                        // The sub-unit's own Width and Height are captured, not
                                        // the pane's. A glass 20 wide inside a sub-unit 30 wide is
                                        // banded as 30.
                                        width = sub_unit.Width;
                                        height = sub_unit.Height;
                                        // A sub-unit holding more than one glass gets no default
                                        // grille. Both counts become 0.
                                        if (sub_unit.glass.Count > 1)
                                        {
                                            // The flag is only ever set and never cleared. One
                                            // matching sub-unit with several glasses zeroes the
                                            // result even if another matching sub-unit holds the
                                            // pane alone.
                                            is_more_glass = true;
                                        }
                                    }
                                }
                            }
                            // Only a single-glass sub-unit, or a pane found nowhere, reaches the
                            // banding below. The else branch writes 0 and 0.
                            if (!is_more_glass)
                            {
                                // A sub-unit 25 wide passes 18 and stops at 31.875, giving 2
                                // across. A width of 0 from an unmatched pane gives 1.
                                float width7 = RoundNearest(width, 0.0001f);
                                if (width7 <= 18f)
                                {
                                    iStdNumWide = 1;
                                }
                                else if (width7 <= 31.875f)
                                {
                                    iStdNumWide = 2;
                                }
                                else if (width7 <= 35.875f)
                                {
                                    // Widths over 31.875 give 3 whether or not they pass 35.875.
                                    // The two branches agree.
                                    iStdNumWide = 3;
                                }
                                else
                                {
                                    iStdNumWide = 3;
                                }
                                float height7 = RoundNearest(height, 0.0001f);
                                // A height up to 84, including 0 from an unmatched pane, gives 5
                                // down.
                                if (height7 <= 84f)
                                {
                                    iStdNumHigh = 5;
                                }
                                else if (height7 <= 96f)
                                {
                                    // Above 84 the heights step by 12 units: 90 gives 6, 100 gives
                                    // 7 and 110 gives 8.
                                    iStdNumHigh = 6;
                                }
                                else if (height7 <= 108f)
                                {
                                    iStdNumHigh = 7;
                                }
                                else
                                {
                                    iStdNumHigh = 8;
                                }
                            }
                            else
                            {
                                // Zero is written as an explicit result, overriding whatever
                                // values the caller passed in.
                                iStdNumWide = 0;
                                iStdNumHigh = 0;
                            }

                            break;
                        }

                    case var case8 when case8 == "XD Vinyl":
                        {
                            // Width 36.25 to 58.125 jumps straight from 3 to 5. There is no 4
                            // band.
                            float width8 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // A rounded width of 30 passes 24.125 and stops at 36.25, giving 3. A
                            // width of 50 gives 5 and 60 gives 6.
                            if (width8 <= 12.125f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width8 <= 24.125f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width8 <= 36.25f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width8 <= 58.125f)
                            {
                                iStdNumWide = 5;
                            }
                            else
                            {
                                iStdNumWide = 6;
                            }
                            float height8 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Any height from just over 12.125 to 80.125 gives 5.
                            if (height8 <= 12.125f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height8 <= 80.125f)
                            {
                                iStdNumHigh = 5;
                            }
                            else
                            {
                                // Only heights above 80.125 reach 6 down.
                                iStdNumHigh = 6;
                            }

                            break;
                        }

                    // GA picks a table by stile type. VistaLuxe Collection units always use the
                    // combined table in the last branch, even when the stile checks pass.
                    case var case9 when case9 == "GA":
                        {
                            // Both checks run against the whole window, not the pane. Regular
                            // stiles are tested first, so a window that reports both uses the
                            // regular table.
                            bool is_ga = CallCustomConditionLibrary("IsRegularStiles", window);
                            // Both condition results are fetched up front, even on the path where
                            // only the first one is used.
                            bool is_ga_wide_stiles = CallCustomConditionLibrary("IsWideStiles", window);
                            // SeriesName is compared with !=, which is ordinal and case-sensitive,
                            // so a value that differs only in case does not send the window to the
                            // combined table. A window for which neither stile check is true also
                            // lands in the combined table.
                            if (is_ga && window.SeriesName != "VistaLuxe Collection")
                            {
                                float width9 = RoundNearest(SourceGlass.Width, 0.0001f);
                                // The first two width bands both give 3, so any width up to 34.25
                                // gets 3 across. A width of 40 gives 4 and 50 gives 5.
                                if (width9 <= 25.25f)
                                {
                                    iStdNumWide = 3;
                                }
                                else if (width9 <= 34.25f)
                                {
                                    iStdNumWide = 3;
                                }
                                else if (width9 <= 43.25f)
                                {
                                    iStdNumWide = 4;
                                }
                                else
                                {
                                    iStdNumWide = 5;
                                }
                                float height9 = RoundNearest(SourceGlass.Height, 0.0001f);
                                // Heights up to 75 give 6 across two bands, 80 gives 7 and 95
                                // gives 8. This table gives nothing below 6 down.
                                if (height9 <= 72.5f)
                                {
                                    iStdNumHigh = 6;
                                }
                                else if (height9 <= 75f)
                                {
                                    iStdNumHigh = 6;
                                }
                                else if (height9 <= 91f)
                                {
                                    iStdNumHigh = 7;
                                }
                                else
                                {
                                    iStdNumHigh = 8;
                                }
                            }
                            else if (is_ga_wide_stiles && window.SeriesName != "VistaLuxe Collection")
                            {
                                float width10 = RoundNearest(SourceGlass.Width, 0.0001f);
                                // Wide-stile widths step by 9 units from 22: 25 gives 3, 35 gives
                                // 4 and 45 gives 5.
                                if (width10 <= 22f)
                                {
                                    iStdNumWide = 2;
                                }
                                else if (width10 <= 31f)
                                {
                                    iStdNumWide = 3;
                                }
                                else if (width10 <= 40f)
                                {
                                    iStdNumWide = 4;
                                }
                                else
                                {
                                    iStdNumWide = 5;
                                }
                                // Rounds to 0.00001 rather than 0.0001, so that bounds such as
                                // 65.96875 (five decimal places) compare exactly.
                                float height10 = RoundNearest(SourceGlass.Height, 0.00001f);
                                // Both bands up to 68.46875 give 5, so 67 gives 5 and 70 gives 6.
                                if (height10 <= 65.96875f)
                                {
                                    iStdNumHigh = 5;
                                }
                                else if (height10 <= 68.46875f)
                                {
                                    iStdNumHigh = 5;
                                }
                                else if (height10 <= 84.46875f)
                                {
                                    iStdNumHigh = 6;
                                }
                                else
                                {
                                    // Heights above 84.46875 get 7 down, one fewer than the top
                                    // count of 8 in the regular stile table.
                                    iStdNumHigh = 7;
                                }
                            }
                            else
                            {
                                // This combined table merges the regular and wide stile bounds.
                                // Adjacent bands repeat counts, so a width of 30 gives 3 and 42
                                // gives 4.
                                float width11 = RoundNearest(SourceGlass.Width, 0.0001f);
                                // Every width bound from both stile tables appears in this chain.
                                // At 20 it gives 2, like the wide table, where the regular table
                                // gives 3. At 42 it gives 4, like the regular table, where the
                                // wide table gives 5.
                                if (width11 <= 22f)
                                {
                                    iStdNumWide = 2;
                                }
                                else if (width11 <= 25.25f)
                                {
                                    iStdNumWide = 3;
                                }
                                else if (width11 <= 31f)
                                {
                                    iStdNumWide = 3;
                                }
                                else if (width11 <= 34.25f)
                                {
                                    iStdNumWide = 3;
                                }
                                else if (width11 <= 40f)
                                {
                                    iStdNumWide = 4;
                                }
                                else if (width11 <= 43.25f)
                                {
                                    iStdNumWide = 4;
                                }
                                else
                                {
                                    iStdNumWide = 5;
                                }
                                float height11 = RoundNearest(SourceGlass.Height, 0.0001f);
                                // This branch rounds height to 0.0001, while the wide-stile branch
                                // rounds to 0.00001. A height within 0.00005 of 65.96875 can fall
                                // differently between the two.
                                if (height11 <= 65.96875f)
                                {
                                    // A height of 60 gives 5 here, where the regular table gives
                                    // 6. A height of 80 gives 6 here, where the regular table
                                    // gives 7.
                                    iStdNumHigh = 5;
                                }
                                else if (height11 <= 68.46875f)
                                {
                                    iStdNumHigh = 5;
                                }
                                else if (height11 <= 72.5f)
                                {
                                    iStdNumHigh = 6;
                                }
                                else if (height11 <= 75f)
                                {
                                    iStdNumHigh = 6;
                                }
                                else if (height11 <= 84.46875f)
                                {
                                    iStdNumHigh = 6;
                                }
                                else if (height11 <= 91f)
                                {
                                    iStdNumHigh = 7;
                                }
                                else
                                {
                                    // Above 91 this table reaches 8, matching the top of the
                                    // regular table.
                                    iStdNumHigh = 8;
                                }
                            }

                            break;
                        }

                    case var case10 when case10 == "VP":
                        {
                            float width12 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // A rounded width of 30 gives 3, 40 gives 4 and 50 gives 5. The bounds
                            // step by 9.25 and then by 12.
                            if (width12 <= 24.75f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width12 <= 34f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width12 <= 46f)
                            {
                                iStdNumWide = 4;
                            }
                            else
                            {
                                iStdNumWide = 5;
                            }
                            float height12 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Only two height bands. Anything above 75.5625 gets 7 down.
                            if (height12 <= 75.5625f)
                            {
                                iStdNumHigh = 6;
                            }
                            else
                            {
                                iStdNumHigh = 7;
                            }

                            break;
                        }

                    case var case11 when case11 == "SP Vinyl":
                        {
                            float width13 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Width 43.625 to 65.125 jumps from 4 to 6 across.
                            if (width13 <= 25.625f)
                            {
                                // Up to 25.625 gives 2. A rounded width of 30 gives 3 and 40 gives
                                // 4.
                                iStdNumWide = 2;
                            }
                            else if (width13 <= 34.625f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width13 <= 43.625f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width13 <= 65.125f)
                            {
                                // A single band covers 43.625 to 65.125, so 50 and 65 both get 6.
                                iStdNumWide = 6;
                            }
                            else
                            {
                                iStdNumWide = 7;
                            }
                            float height13 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // A rounded height of 70 gives 5, 80 gives 6 and 95 gives 7.
                            if (height13 <= 76.25f)
                            {
                                iStdNumHigh = 5;
                            }
                            else if (height13 <= 89.25f)
                            {
                                iStdNumHigh = 6;
                            }
                            else
                            {
                                iStdNumHigh = 7;
                            }

                            break;
                        }

                    case var case12 when case12 == "Non-Vinyl SL Non-Remod":
                        {
                            float width14 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // The width and height chains use round bounds. A pane of 30 by 45
                            // gets 3 across, since 30 passes 24 and stops at 32, and 4 down, since
                            // 45 passes 40.625 and stops at 52.625.
                            if (width14 <= 24f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width14 <= 32f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width14 <= 48f)
                            {
                                iStdNumWide = 4;
                            }
                            else
                            {
                                iStdNumWide = 5;
                            }
                            float height14 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Heights up to 24 give 2 down; this table never gives a single lite
                            // down.
                            if (height14 <= 24f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height14 <= 40.625f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height14 <= 52.625f)
                            {
                                iStdNumHigh = 4;
                            }
                            else
                            {
                                iStdNumHigh = 5;
                            }
                            break;
                        }

                    case var case13 when case13 == "Non-Vinyl SL Remod":
                        {
                            float width15 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Widths up to 8.5 give a single lite across. The non-remodel table
                            // starts at 2.
                            if (width15 <= 8.5f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width15 <= 20.5f)
                            {
                                // The remodel width bounds sit below the non-remodel ones. A width
                                // of 22 gives 3 here but 2 in the non-remodel table.
                                iStdNumWide = 2;
                            }
                            else if (width15 <= 32.5f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width15 <= 47.5f)
                            {
                                iStdNumWide = 4;
                            }
                            else
                            {
                                iStdNumWide = 5;
                            }
                            float height15 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Only the first height bound differs from the non-remodel table. A
                            // height of 20 gives 3 here and 2 there, while 16.625 and below gives
                            // 2 in both.
                            if (height15 <= 16.625f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height15 <= 40.625f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height15 <= 52.625f)
                            {
                                iStdNumHigh = 4;
                            }
                            else
                            {
                                iStdNumHigh = 5;
                            }
                            break;
                        }

                    case var case14 when case14 == "Vinyl SL":
                        {
                            // Rounds to 0.000001 so that bounds in 1/64ths, such as 12.328125,
                            // compare exactly.
                            float width16 = RoundNearest(SourceGlass.Width, 0.000001f);
                            if (width16 <= 12.328125f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width16 <= 27.328125f)
                            {
                                // A rounded width of 20 gives 2 and 30 gives 3.
                                iStdNumWide = 2;
                            }
                            else if (width16 <= 33.328125f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width16 <= 47.328125f)
                            {
                                // 47.328125 to 47.46875 still gives 4, so 5 starts only above
                                // 47.46875.
                                iStdNumWide = 4;
                            }
                            else if (width16 <= 47.46875f)
                            {
                                iStdNumWide = 4;
                            }
                            else
                            {
                                iStdNumWide = 5;
                            }
                            // Height goes back to the 0.0001 step used by most tables here, unlike
                            // the finer step used for width above. A height of 40 gives 4.
                            float height16 = RoundNearest(SourceGlass.Height, 0.0001f);
                            if (height16 <= 19.4375f)
                            {
                                // Heights up to 19.4375 give 2; this table never gives a single
                                // lite down.
                                iStdNumHigh = 2;
                            }
                            else if (height16 <= 31.4375f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height16 <= 49.4375f)
                            {
                                iStdNumHigh = 4;
                            }
                            else if (height16 <= 55.4375f)
                            {
                                // Heights above 49.4375 all give 5 down.
                                iStdNumHigh = 5;
                            }
                            else
                            {
                                iStdNumHigh = 5;
                            }

                            break;
                        }

                    case var case15 when case15 == "Magnum":
                        {
                            float width17 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Even the narrowest pane starts at 3 across. A rounded width of 38
                            // gives 4, 45 gives 5 and 55 gives 6.
                            if (width17 <= 33.5625f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width17 <= 41.5625f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width17 <= 49.5625f)
                            {
                                iStdNumWide = 5;
                            }
                            else
                            {
                                iStdNumWide = 6;
                            }
                            float height17 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // The height bounds end in .5625, like the width ones. A height of 45
                            // gives 4, 60 gives 5 and 80 gives 6.
                            if (height17 <= 39.5625f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height17 <= 51.5625f)
                            {
                                iStdNumHigh = 4;
                            }
                            else if (height17 <= 71.5625f)
                            {
                                iStdNumHigh = 5;
                            }
                            else
                            {
                                iStdNumHigh = 6;
                            }

                            break;
                        }

                    case var case16 when case16 == "Klear-Vue":
                        {
                            float width18 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // A rounded width of 20 gives 2 and 28 gives 3.
                            if (width18 <= 25.625f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width18 <= 31.625f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width18 <= 43.625f)
                            {
                                iStdNumWide = 4;
                            }
                            else
                            {
                                // Any width over 31.625 gives 4 across.
                                iStdNumWide = 4;
                            }
                            float height18 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Height has one split here: 70 gives 5 and 80 gives 6.
                            if (height18 <= 75.25f)
                            {
                                iStdNumHigh = 5;
                            }
                            else
                            {
                                iStdNumHigh = 6;
                            }
                            break;
                        }

                    case var case17 when case17 == "Vinyl SPT/XDT":
                        {
                            float width19 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Widths up to 28.375 give 2 and up to 36.25 give 3. Only the upper
                            // bands change the count.
                            if (width19 <= 18.125f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width19 <= 21.4375f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width19 <= 24.125f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width19 <= 28.375f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width19 <= 29.375f)
                            {
                                // A rounded width of 29 is the first to pass 28.375 and get 3.
                                iStdNumWide = 3;
                            }
                            else if (width19 <= 32.25f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width19 <= 34.375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width19 <= 36.25f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width19 <= 58.125f)
                            {
                                // Above 36.25 the bands are wide: 50 gives 4 and 65 gives 6.
                                iStdNumWide = 4;
                            }
                            else if (width19 <= 70.125f)
                            {
                                iStdNumWide = 6;
                            }
                            else
                            {
                                // Every width over 70.125, such as 80, gives 8, so 7 is skipped.
                                iStdNumWide = 8;
                            }
                            // This pattern is always one lite high, whatever the height.
                            iStdNumHigh = 1;
                            break;
                        }

                    // Counts come from the unit's "Panel Style" answer, not from a size. A pane in
                    // a sub-unit with more than one glass gets 0 by 0.
                    case var case18 when case18 == "Craftsman Non-Sidelite":
                        {
                            string default_value = "";
                            // default_value is passed by ref and may be changed by the call. It is
                            // not read afterwards.
                            string panel_style = GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", true, ref default_value);
                            var is_more_glass = default(bool);
                            // Unlike the XD scans, this loop records no size. It only checks
                            // whether a sub-unit holding SourceGlass has more than one glass. If
                            // SourceGlass is in no sub-unit the flag stays false and the panel
                            // style alone decides.
                            foreach (Window sub_unit in window.SubUnits)
                            {
                                foreach (Glass sub_glass in sub_unit.glass)
                                {
                                    if (sub_glass == SourceGlass)
                                    {
                                        if (sub_unit.glass.Count > 1)
                                        {
                                            is_more_glass = true;
                                        }
                                    }
                                }
                            }
                            // A panel style not listed, or empty or null, matches no case and
                            // leaves the counts unchanged.
                            if (!is_more_glass)
                            {
                                // Panel style strings are matched exactly and case-sensitively. An
                                // "PA" code and the "PR" code with the same digits give the same
                                // counts, so both "PA 4661" and "PR 4661" give 3 by 2.
                                switch (panel_style ?? "")
                                {
                                    case var case19 when case19 == "PA 4661":
                                        {
                                            // Every listed style gives 3 across; only the count
                                            // down differs.
                                            iStdNumWide = 3;
                                            iStdNumHigh = 2;
                                            break;
                                        }

                                    case var case20 when case20 == "PA 4662":
                                        {
                                            iStdNumWide = 3;
                                            iStdNumHigh = 2;
                                            break;
                                        }

                                    case var case21 when case21 == "PA 4982":
                                        {
                                            iStdNumWide = 3;
                                            iStdNumHigh = 3;
                                            break;
                                        }

                                    case var case22 when case22 == "PL 4082":
                                        {
                                            // This is the only style in the list that gives 4
                                            // down.
                                            iStdNumWide = 3;
                                            iStdNumHigh = 4;
                                            break;
                                        }

                                    case var case23 when case23 == "PR 4661":
                                        {
                                            iStdNumWide = 3;
                                            iStdNumHigh = 2;
                                            break;
                                        }

                                    case var case24 when case24 == "PR 4662":
                                        {
                                            iStdNumWide = 3;
                                            iStdNumHigh = 2;
                                            break;
                                        }

                                    case var case25 when case25 == "PR 4982":
                                        {
                                            iStdNumWide = 3;
                                            iStdNumHigh = 3;
                                            break;
                                        }

                                    case var case26 when case26 == "Full Lite":
                                        {
                                            // "Full Lite" gives the tallest layout in this list, 3
                                            // by 5.
                                            iStdNumWide = 3;
                                            iStdNumHigh = 5;
                                            break;
                                        }
                                }
                            }
                            else
                            {
                                iStdNumWide = 0;
                                iStdNumHigh = 0;
                            }

                            break;
                        }

                    // Uses the sub-unit width in the same way as "XD Non-Vinyl", but widths over
                    // 35.875 give 4 here. Height is fixed at 3.
                    case var case27 when case27 == "XD Non-Vinyl Raised Panel":
                        {
                            // Only the sub-unit width is captured. Height is not needed because
                            // the count down is fixed.
                            float width = default;
                            var is_more_glass = default(bool);
                            foreach (Window sub_unit in window.SubUnits)
                            {
                                foreach (Glass sub_glass in sub_unit.glass)
                                {
                                    if (sub_glass == SourceGlass)
                                    {
                                        // As in the other scans, a later matching sub-unit
                                        // overwrites the width captured from an earlier one.
                                        width = sub_unit.Width;
                                        if (sub_unit.glass.Count > 1)
                                        {
                                            is_more_glass = true;
                                        }
                                    }
                                }
                            }
                            // The width chain runs when the flag is false, whether the pane sits
                            // alone or was never found. An unmatched pane has width 0 and gets 1
                            // across.
                            if (!is_more_glass)
                            {
                                // A sub-unit 40 wide gives 4 here, where "XD Non-Vinyl" gives 3
                                // for the same width. Up to 35.875 the two cases agree.
                                float width21 = RoundNearest(width, 0.0001f);
                                if (width21 <= 18f)
                                {
                                    iStdNumWide = 1;
                                }
                                else if (width21 <= 31.875f)
                                {
                                    iStdNumWide = 2;
                                }
                                else if (width21 <= 35.875f)
                                {
                                    iStdNumWide = 3;
                                }
                                else
                                {
                                    iStdNumWide = 4;
                                }
                                // Always 3 down for a single-glass sub-unit. The sub-unit height
                                // is not read.
                                iStdNumHigh = 3;
                            }
                            else
                            {
                                // Writing 0 replaces the caller's values, as in the other sub-unit
                                // cases.
                                iStdNumWide = 0;
                                iStdNumHigh = 0;
                            }

                            break;
                        }

                    // The only difference from the 8 inch variant is the height counts. Here 4 up
                    // to 84 and 5 above. The 8 inch variant gives 3 and 4.
                    case var case28 when case28 == "XD Extruded Raised Panel - Non-8 inch":
                        {
                            // Width and height both come from the last matching sub-unit, as in
                            // "XD Non-Vinyl".
                            float width = default;
                            float height = default;
                            var is_more_glass = default(bool);
                            foreach (Window sub_unit in window.SubUnits)
                            {
                                foreach (Glass sub_glass in sub_unit.glass)
                                {
                                    if (sub_glass == SourceGlass)
                                    {
                                        width = sub_unit.Width;
                                        height = sub_unit.Height;
                                        if (sub_unit.glass.Count > 1)
                                        {
                                            is_more_glass = true;
                                        }
                                    }
                                }
                            }
                            if (!is_more_glass)
                            {
                                // The width bands match the raised panel case: 18, 31.875 and
                                // 35.875, with 4 above. A sub-unit of 33 by 90 gives 3 across and
                                // 5 down.
                                float width22 = RoundNearest(width, 0.0001f);
                                if (width22 <= 18f)
                                {
                                    iStdNumWide = 1;
                                }
                                else if (width22 <= 31.875f)
                                {
                                    iStdNumWide = 2;
                                }
                                else if (width22 <= 35.875f)
                                {
                                    iStdNumWide = 3;
                                }
                                else
                                {
                                    iStdNumWide = 4;
                                }
                                float height22 = RoundNearest(height, 0.0001f);
                                // A pane found in no sub-unit has height 0, lands in this first
                                // band and gets 4 down, with 1 across from width 0.
                                if (height22 <= 84f)
                                {
                                    iStdNumHigh = 4;
                                }
                                else
                                {
                                    iStdNumHigh = 5;
                                }
                            }
                            else
                            {
                                // Multi-glass sub-units get 0 by 0, overwriting the caller's
                                // values.
                                iStdNumWide = 0;
                                iStdNumHigh = 0;
                            }

                            break;
                        }

                    case var case29 when case29 == "XD Extruded Raised Panel - 8 inch":
                        {
                            float width = default;
                            float height = default;
                            var is_more_glass = default(bool);
                            foreach (Window sub_unit in window.SubUnits)
                            {
                                foreach (Glass sub_glass in sub_unit.glass)
                                {
                                    if (sub_glass == SourceGlass)
                                    {
                                        width = sub_unit.Width;
                                        height = sub_unit.Height;
                                        if (sub_unit.glass.Count > 1)
                                        {
                                            is_more_glass = true;
                                        }
                                    }
                                }
                            }
                            if (!is_more_glass)
                            {
                                // A sub-unit of 33 by 90 gives 3 across and 4 down here, against 3
                                // and 5 in the non-8 inch case.
                                float width23 = RoundNearest(width, 0.0001f);
                                if (width23 <= 18f)
                                {
                                    iStdNumWide = 1;
                                }
                                else if (width23 <= 31.875f)
                                {
                                    iStdNumWide = 2;
                                }
                                else if (width23 <= 35.875f)
                                {
                                    iStdNumWide = 3;
                                }
                                else
                                {
                                    iStdNumWide = 4;
                                }
                                float height23 = RoundNearest(height, 0.0001f);
                                // A pane found in no sub-unit has height 0 and gets 3 down, with 1
                                // across from width 0.
                                if (height23 <= 84f)
                                {
                                    iStdNumHigh = 3;
                                }
                                else
                                {
                                    iStdNumHigh = 4;
                                }
                            }
                            else
                            {
                                iStdNumWide = 0;
                                iStdNumHigh = 0;
                            }

                            break;
                        }

                    case var case30 when case30 == "Windquest CS/AW":
                        {
                            // The width bounds step by 12 units, except a 6-unit band from 30.375
                            // to 36.375. A rounded width of 20 gives 3, 33 gives 4 and 40 gives 5.
                            float width24 = RoundNearest(SourceGlass.Width, 0.0001f);
                            if (width24 <= 18.375f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width24 <= 30.375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width24 <= 36.375f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width24 <= 48.375f)
                            {
                                iStdNumWide = 5;
                            }
                            else if (width24 <= 60.375f)
                            {
                                iStdNumWide = 6;
                            }
                            else
                            {
                                iStdNumWide = 7;
                            }
                            float height24 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Each 12 inch step adds one lite, from 12.375 up to 60.375.
                            if (height24 <= 12.375f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height24 <= 24.375f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height24 <= 36.375f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height24 <= 48.375f)
                            {
                                iStdNumHigh = 4;
                            }
                            else if (height24 <= 60.375f)
                            {
                                iStdNumHigh = 5;
                            }
                            else
                            {
                                // Every height above 60.375 gives 6.
                                iStdNumHigh = 6;
                            }
                            break;
                        }

                    case var case31 when case31 == "Windquest SH/DH":
                        {
                            float width25 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // A rounded width of 25 gives 3, 40 gives 4 and 50 gives 5; this table
                            // gives no count below 2.
                            if (width25 <= 19.625f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width25 <= 31.625f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width25 <= 47.625f)
                            {
                                iStdNumWide = 4;
                            }
                            else
                            {
                                iStdNumWide = 5;
                            }
                            float height25 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // There are only three height counts: 20 gives 2, 35 gives 3, and
                            // anything above 45.375 gives 4.
                            if (height25 <= 27.375f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height25 <= 45.375f)
                            {
                                iStdNumHigh = 3;
                            }
                            else
                            {
                                iStdNumHigh = 4;
                            }

                            break;
                        }

                    case var case32 when case32 == "Windquest Sliding Door Transom":
                        {
                            // Widths above 30.375 and up to 54.375 share 4, and the count then
                            // jumps to 6 and 8, skipping 5 and 7. A rounded width of 60 gives 6
                            // and 80 gives 8.
                            float width26 = RoundNearest(SourceGlass.Width, 0.0001f);
                            if (width26 <= 24.375f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width26 <= 30.375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width26 <= 54.375f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width26 <= 72.375f)
                            {
                                iStdNumWide = 6;
                            }
                            else
                            {
                                iStdNumWide = 8;
                            }
                            float height26 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Heights step by 12 units up to 48.375, then one band reaches 75.5.
                            // So 60 gives 5 and 80 gives 6.
                            if (height26 <= 12.375f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height26 <= 24.375f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height26 <= 36.375f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height26 <= 48.375f)
                            {
                                iStdNumHigh = 4;
                            }
                            else if (height26 <= 75.5f)
                            {
                                iStdNumHigh = 5;
                            }
                            else
                            {
                                iStdNumHigh = 6;
                            }
                            break;
                        }

                    case var case33 when case33 == "Windquest SL":
                        {
                            float width27 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Width has three counts: 25 gives 2, 30 gives 3, and anything over
                            // 33.25 gives 4.
                            if (width27 <= 27.25f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width27 <= 33.25f)
                            {
                                iStdNumWide = 3;
                            }
                            else
                            {
                                iStdNumWide = 4;
                            }
                            float height27 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // A rounded height of 25 gives 3, 40 gives 4 and 50 gives 5; the
                            // lowest count is 2.
                            if (height27 <= 19.625f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height27 <= 31.625f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height27 <= 46.625f)
                            {
                                iStdNumHigh = 4;
                            }
                            else
                            {
                                iStdNumHigh = 5;
                            }

                            break;
                        }

                    case var case34 when case34 == "Windquest DHS":
                        {
                            float width28 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // The second and third bands both give 3, so widths from just over
                            // 18.375 up to 30.375 all get 3. A width of 40 gives 5, 50 gives 6, 70
                            // gives 8 and 85 gives 9.
                            if (width28 <= 18.375f)
                            {
                                iStdNumWide = 2;
                            }
                            else if (width28 <= 24.375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width28 <= 30.375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width28 <= 36.375f)
                            {
                                iStdNumWide = 4;
                            }
                            else if (width28 <= 43.125f)
                            {
                                iStdNumWide = 5;
                            }
                            else if (width28 <= 59.125f)
                            {
                                iStdNumWide = 6;
                            }
                            else if (width28 <= 67.125f)
                            {
                                iStdNumWide = 7;
                            }
                            else if (width28 <= 79.375f)
                            {
                                iStdNumWide = 8;
                            }
                            else
                            {
                                iStdNumWide = 9;
                            }
                            float height28 = RoundNearest(SourceGlass.Height, 0.0001f);
                            if (height28 <= 12.375f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height28 <= 24.375f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height28 <= 54.375f)
                            {
                                // 24.375 to 54.375 jumps from 2 to 4 down. There is no 3 band.
                                iStdNumHigh = 4;
                            }
                            else
                            {
                                // Heights above 54.375 get 6, so 5 is skipped as well.
                                iStdNumHigh = 6;
                            }

                            break;
                        }

                    // This is the sidelite version of the Craftsman lookup. It is always one lite
                    // across, and only height varies with panel style.
                    case var case35 when case35 == "Craftsman Sidelite":
                        {
                            string default_value = "";
                            // The same "Unit" level "Panel Style" answer is read as in the
                            // non-sidelite case. The style names matched here start with "PAS", so
                            // only "Full Lite" overlaps with that list.
                            string panel_style = GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", true, ref default_value);
                            var is_more_glass = default(bool);
                            // This scan only sets the multi-glass flag. A pane found in no
                            // sub-unit still goes on to the panel style switch.
                            foreach (Window sub_unit in window.SubUnits)
                            {
                                foreach (Glass sub_glass in sub_unit.glass)
                                {
                                    if (sub_glass == SourceGlass)
                                    {
                                        if (sub_unit.glass.Count > 1)
                                        {
                                            is_more_glass = true;
                                        }
                                    }
                                }
                            }
                            if (!is_more_glass)
                            {
                                switch (panel_style ?? "")
                                {
                                    case var case36 when case36 == "PAS 4661":
                                        {
                                            // Every listed style gives 1 across; "PAS 4661" and
                                            // "PAS 4662" both give 2 down.
                                            iStdNumWide = 1;
                                            iStdNumHigh = 2;
                                            break;
                                        }

                                    case var case37 when case37 == "PAS 4662":
                                        {
                                            iStdNumWide = 1;
                                            iStdNumHigh = 2;
                                            break;
                                        }

                                    case var case38 when case38 == "PAS 4982":
                                        {
                                            iStdNumWide = 1;
                                            iStdNumHigh = 3;
                                            break;
                                        }

                                    case var case39 when case39 == "Full Lite":
                                        {
                                            // "Full Lite" gives 1 by 5 here, against 3 by 5 in the
                                            // non-sidelite case.
                                            iStdNumWide = 1;
                                            iStdNumHigh = 5;
                                            break;
                                        }
                                }
                            }
                            else
                            {
                                iStdNumWide = 0;
                                iStdNumHigh = 0;
                            }
                            break;
                        }

                    // A width over 27.3125 matches no band and leaves iStdNumWide unchanged. A
                    // height over 95.3125 does the same for iStdNumHigh.
                    case var case40 when case40 == "K-Door Std":
                        {
                            float width29 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Widths up to 13.875 all give 1 and up to 27.3125 all give 3. There
                            // is no 2 band.
                            if (width29 <= 7f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width29 <= 8f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width29 <= 11.875f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width29 <= 13.875f)
                            {
                                iStdNumWide = 1;
                            }
                            else if (width29 <= 20f)
                            {
                                // A rounded width of 15 or 27 gives 3.
                                iStdNumWide = 3;
                            }
                            else if (width29 <= 21.3125f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width29 <= 22f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width29 <= 22.3125f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width29 <= 26f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width29 <= 27.3125f)
                            {
                                iStdNumWide = 3;
                            }
                            // Height is banded even when the width chain wrote nothing, so a wide
                            // pane can still get a new count down.
                            float height29 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // Height jumps to 2 only in the narrow 15.25 to 16 band, then 3 up to
                            // 36.
                            if (height29 <= 15.25f)
                            {
                                iStdNumHigh = 1;
                            }
                            else if (height29 <= 16f)
                            {
                                iStdNumHigh = 2;
                            }
                            else if (height29 <= 36f)
                            {
                                iStdNumHigh = 3;
                            }
                            else if (height29 <= 48f)
                            {
                                // A rounded height of 40 gives 4. Heights of 50 or 70, and any
                                // height up to 79.4375, give 5 across three bands.
                                iStdNumHigh = 4;
                            }
                            else if (height29 <= 64f)
                            {
                                iStdNumHigh = 5;
                            }
                            else if (height29 <= 79.3125f)
                            {
                                iStdNumHigh = 5;
                            }
                            else if (height29 <= 79.4375f)
                            {
                                iStdNumHigh = 5;
                            }
                            else if (height29 <= 80f)
                            {
                                // Heights above 79.4375 and up to 95.3125 give 6, so 90 gives 6
                                // while 100 writes nothing.
                                iStdNumHigh = 6;
                            }
                            else if (height29 <= 95.3125f)
                            {
                                iStdNumHigh = 6;
                            }

                            break;
                        }

                    case var case41 when case41 == "KVW Oversized SH Reverse Cottage":
                        {
                            float width30 = RoundNearest(SourceGlass.Width, 0.0001f);
                            // Widths over 31.4375 give 4, whether above or below 43.4375.
                            if (width30 <= 19.4375f)
                            {
                                // A rounded width of 15 gives 2 and 25 gives 3.
                                iStdNumWide = 2;
                            }
                            else if (width30 <= 31.4375f)
                            {
                                iStdNumWide = 3;
                            }
                            else if (width30 <= 43.4375f)
                            {
                                iStdNumWide = 4;
                            }
                            else
                            {
                                iStdNumWide = 4;
                            }
                            float height30 = RoundNearest(SourceGlass.Height, 0.0001f);
                            // This pattern uses a single height split. Up to 30.1875 gives 2, and
                            // above gives 4.
                            if (height30 <= 30.1875f)
                            {
                                iStdNumHigh = 2;
                            }
                            else
                            {
                                iStdNumHigh = 4;
                            }

                            break;
                        }
                }
            }
        }
    }
}
