/*
 * Counts the panes that a grille divides a glass unit into, as a total, a radius-area count and a
 * rectangle-area count, using formulas chosen by glass shape, joinery references and the selected
 * bar or pattern options. One overload reads its inputs from the glass's question answers and
 * writes the three counts back into those questions, then hides and locks them. The other overload
 * takes plain integers and a configuration value and returns the counts through ref parameters.
 * Both overloads first store the joinery object from GetJoineryTypeForPattern in the JoineryI
 * field and branch on it, so that lookup must come before the formulas. A helper appends text to a
 * limitation question.
 */
using System;
using ZALDETIA.Language;
using ZALDETIA.GrillePatternPlugin;

namespace WeltaRia.GrillePattern
{
    public partial class GP12 : clsGrillePattern
    {
        /// <summary>
        /// Pattern Name: Residential or 6/0-3 or 6/0-4
        /// This method calculates the number of divided lites for the "Number of Lites" question in the PPQuestions table.
        /// </summary>
        private void CalcNumLites(Glass oGlass)
        {
            // Calculation variables
            float NumHigh = 0.0f;
            // The flow is: reset the answers, read width, rows and radius bars, then count by
            // shape, let a division type of None zero everything, and write the results. NumSpokes
            // starts at zero so that, when the glass has no spokes question, each radius bar
            // contributes (0 + 1) = 1 lite to the radial radius count.
            float NumSpokes = 0.0f;
            float NumWide;
            float NumRadiusBars;
            float HorzValue;
            float RadiusValue;
            float RectValue;
            // HubValue stays zero unless both the spokes and radius bar questions are visible, so
            // a hub configuration with either one hidden counts only the fixed hub addition on top
            // of the rectangle lites.
            float HubValue = 0.0f;
            // TotalValue starts at zero, and the radius and rectangle counts are zeroed further
            // down. A glass shape matched by none of the three branches therefore writes zero to
            // every result question.
            float TotalValue = 0.0f;

            // Nothing is computed or written unless the glass carries the total-lites question.
            // The other questions (number wide, number high, radius bars, and the horizontal and
            // vertical bar options) are read without null checks on the paths that use them, so
            // the glass must carry them whenever this one exists.
            if ((oGlass.Questions["Number of Lites"] != null))
            {
                // Get the joinery info object
                this.JoineryI = this.GetJoineryTypeForPattern(oGlass);

                // Set the Default values back 
                try
                {
                    // The three answers are cleared before the recount so a stale count cannot
                    // remain. The empty catch means an exception on one question silently skips
                    // the resets after it, and each answer that exists is written again at the
                    // end.
                    oGlass.Questions["Number of Lites"].CurrentFloatValue = 0.0f;
                    oGlass.Questions["Number of Rectangle Lites"].CurrentFloatValue= 0.0f;
                    oGlass.Questions["Number of Radius Lites"].CurrentFloatValue = 0.0f;
                }
                catch { }

                // HorzValue becomes the rectangle count and RadiusValue the radius count written
                // at the end. RectValue is a work value holding the columns between the radius
                // bars, which the bar options add to one area or remove from the other.
                HorzValue = 0.0f;
                RadiusValue = 0.0f;
                RectValue = 0.0f;

                // Get Values for NumWide, NumHigh...etc.
                NumRadiusBars = (int)Math.Round(oGlass.Questions["Number of Radius Bars"].CurrentFloatValue);
                // The radius bar count just above is rounded to a whole number. Math.Round uses
                // banker's rounding, so 1.6 becomes 2 but 2.5 becomes 2. Number wide is used as
                // entered.
                NumWide = oGlass.Questions["Number Wide"].CurrentFloatValue;

                // Handle the 'High' reference
                if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Center)
                {
                    // With the height measured at the center, the radius bars sit inside the
                    // entered number high and are subtracted. For example, a number high of 4 with
                    // 1 radius bar leaves 3 rows for the rectangle formulas.
                    NumHigh = oGlass.Questions["Number High"].CurrentFloatValue - oGlass.Questions["Number of Radius Bars"].CurrentFloatValue;
                }
                else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Side)
                {
                    // Measured at the side, the entered number high is already the row count and
                    // is used unchanged.
                    NumHigh = oGlass.Questions["Number High"].CurrentFloatValue;
                }
                else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHighByRectangle)
                {
                    // The rectangle-based reference counts one more row than entered, so 3 becomes
                    // 4. If none of the three references matches, NumHigh keeps its zero start
                    // value.
                    NumHigh = oGlass.Questions["Number High"].CurrentFloatValue + 1;
                }

                // Perform the calculations for the total # of lites, # radial, and # rectangular
                // Do this based on the WindowType
                if (oGlass.GlassShape == WindowTypes.wtRadial)
                {
                    // Handle the 'Wide' reference
                    if (this.JoineryI.WideHighReference == WideHighReference.Daylight_Opening)
                    {
                        if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Center)
                        {
                            TotalValue = oGlass.Questions["Number Wide"].CurrentFloatValue * oGlass.Questions["Number High"].CurrentFloatValue - 2;
                        }
                        else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Side)
                        {
                            TotalValue = oGlass.Questions["Number Wide"].CurrentFloatValue * (oGlass.Questions["Number High"].CurrentFloatValue + 1) - 2;
                        }
                        else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHighByRectangle)
                        {
                            TotalValue = (oGlass.Questions["Number Wide"].CurrentFloatValue + 1) * (oGlass.Questions["Number High"].CurrentFloatValue + 2) - 2;
                        }
                    }
                    else
                    {
                        if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Center)
                        {
                            TotalValue = (oGlass.Questions["Number Wide"].CurrentFloatValue + 1) * (oGlass.Questions["Number High"].CurrentFloatValue + 1) - 2;
                        }
                        else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Side)
                        {
                            TotalValue = (oGlass.Questions["Number Wide"].CurrentFloatValue + 1) * (oGlass.Questions["Number High"].CurrentFloatValue + 2) - 2;
                        }
                        else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHighByRectangle)
                        {
                            TotalValue = (oGlass.Questions["Number Wide"].CurrentFloatValue + 1) * (oGlass.Questions["Number High"].CurrentFloatValue + 2) - 2;
                        }
                    }     

                    // The spokes question is optional on the radial path. When it is absent,
                    // NumSpokes stays 0 and each radius bar adds exactly one lite to the radius
                    // count below.
                    if (oGlass.Questions["Number of Spokes"] != null)
                    {
                        NumSpokes = oGlass.Questions["Number of Spokes"].CurrentFloatValue;
                    }

                    // The detailed count by bar options runs only for more than two columns. With
                    // two or fewer, the glass is treated as a plain grid of entered width times
                    // entered height: 2 wide by 3 high gives 6 rectangle lites and no radius
                    // lites.
                    if (oGlass.Questions["Number Wide"].CurrentFloatValue > 2)
                    {
                        switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue) {
                            case "Standard": 		// No changes
                            break;
                            case "Verticals End at Horizontal": 
                                if (this.JoineryI.WideHighReference == WideHighReference.Daylight_Opening)
                                {
                                    TotalValue = TotalValue - (oGlass.Questions["Number Wide"].CurrentFloatValue - 2 - 1);
                                }
                                else
                                {
                                    TotalValue = TotalValue - (oGlass.Questions["Number Wide"].CurrentFloatValue + 1 - 2 - 1);
                                }
                            break;
                            case "Ladder": 
                            case "Border":
                            case "Ladder Prairie": 
                                if (this.JoineryI.WideHighReference == WideHighReference.Daylight_Opening)
                                {
                                    if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Center)
                                    {
                                        TotalValue = TotalValue - ((oGlass.Questions["Number Wide"].CurrentFloatValue - 2) * (oGlass.Questions["Number High"].CurrentFloatValue - 1) - 1);
                                    }
                                    else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Side)
                                    {
                                        TotalValue = TotalValue - ((oGlass.Questions["Number Wide"].CurrentFloatValue - 2) * oGlass.Questions["Number High"].CurrentFloatValue - 1);
                                    }
                                    else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHighByRectangle)
                                    {
                                        TotalValue = TotalValue - ((oGlass.Questions["Number Wide"].CurrentFloatValue - 2) * oGlass.Questions["Number High"].CurrentFloatValue - 1);
                                    }
                                }
                                else
                                {
                                    if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Center)
                                    {
                                        TotalValue = TotalValue - ((oGlass.Questions["Number Wide"].CurrentFloatValue + 1 - 2) * (oGlass.Questions["Number High"].CurrentFloatValue + 1 - 1) - 1);
                                    }
                                    else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Side)
                                    {
                                        TotalValue = TotalValue - ((oGlass.Questions["Number Wide"].CurrentFloatValue + 1 - 2) * (oGlass.Questions["Number High"].CurrentFloatValue + 1) - 1);
                                    }
                                    else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHighByRectangle)
                                    {
                                        TotalValue = TotalValue - ((oGlass.Questions["Number Wide"].CurrentFloatValue + 1 - 2) * (oGlass.Questions["Number High"].CurrentFloatValue + 1) - 1);
                                    }
                                }
                            break;
                            case "None": 
                                TotalValue = TotalValue - (oGlass.Questions["Number High"].CurrentFloatValue + 2);
                            break;
                        }
                        // Calc number of radial lites (do this before HorzValue to set the basis for if Horz = Run Through)
                        HorzValue = NumWide * (NumHigh - 1);
                        // The rectangle count just above is NumWide * (NumHigh - 1), so 5 wide and
                        // 3 rows give 10. Each radius bar area is cut by the spokes into spokes +
                        // 1 lites: 3 spokes with 1 radius bar give 4, and with 2 bars give 8.
                        RadiusValue = ((NumSpokes + 1) * NumRadiusBars);
                        // RectValue counts the columns left after removing one radius bar column
                        // at each edge: 5 wide with 1 radius bar gives 5 - 2 = 3. Ladder options
                        // remove these columns from the rectangle area, and vertical options can
                        // add them to the radius area.
                        RectValue = NumWide - (NumRadiusBars * 2);

                        // Calculate the UNSHIFTED (for verticals ending at horizontals) values 
                        // now account for the horizontals
                        switch (oGlass.Questions["Horizontal Bars"].CurrentStringValue)
                        {		// We don't add anything for the Run thru

                            // Run Through horizontals keep the full grid of rectangle lites, so
                            // HorzValue and RadiusValue pass unchanged to the vertical bar step.
                            case "Run Through": // = not affected
                                break;
                            case "Ladder":
                            case "Border":
                            case "Ladder Prairie":
                                // Ladder-type horizontals drop the inner columns from every
                                // rectangle row and add one lite to the radius area. With 5 wide
                                // and 3 rows the rectangle count falls from 10 to 10 - 3 * 2 = 4,
                                // and the radius count rises by one.
                                HorzValue = HorzValue - ((NumWide - 2) * (NumHigh - 1));
                                RadiusValue = RadiusValue + 1;
                                break;
                            // With no horizontal bar option, the pattern configuration decides
                            // instead, and only when that question exists. A configuration string
                            // matching no case leaves both counts unchanged.
                            case "N/A":
                                if ((oGlass.Questions["Pattern Configuration"] != null))
                                {
                                    switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                                    {
                                        case "Standard":
                                            // no effect
                                            break;
                                        case "Ladder":
                                        case "Ladder Prairie":
                                            // Ladder configurations remove RectValue inner columns
                                            // per row. With 5 wide, 1 radius bar and 3 rows, the
                                            // rectangle count goes from 10 to 10 - 3 * 2 = 4, plus
                                            // one radius lite.
                                            HorzValue = HorzValue - RectValue * (NumHigh - 1);
                                            RadiusValue = RadiusValue + 1;
                                            break;
                                        case "Top Horizontal Ladder":
                                            // A top horizontal ladder removes only one row of
                                            // inner columns, giving 10 - 3 = 7 rectangle lites,
                                            // and adds one radius lite.
                                            HorzValue = HorzValue - (RectValue * 1);
                                            RadiusValue = RadiusValue + 1;
                                            break;
                                        case "Border":
                                            RadiusValue = RadiusValue + 1;
                                            break;
                                        case "Verticals End at Horizontal":
                                            // No effect
                                            break;
                                    }
                                }
                                break;
                        }
                        // Now calculate the verticals
                        switch (oGlass.Questions["Vertical Bars"].CurrentStringValue)
                        {
                            // Verticals ending at the radius bar split the radius area once per
                            // inner column. The radius count becomes 4 + 3 = 7, so with
                            // run-through horizontals the total is 10 + 7 = 17.
                            case "End at Radius Bar":
                                RadiusValue = RadiusValue + RectValue;
                                break;
                            case "End at Horizontal Bar":
                            case "None":
                                // Verticals that end at the horizontal, or no verticals at all,
                                // leave the area above the top horizontal as one undivided lite,
                                // which is counted as one.
                                RadiusValue = RadiusValue + 1;
                                break;
                            // With no vertical option, the configuration decides. Ladder-type
                            // configurations add nothing here because their radius lite was
                            // already counted in the horizontal step, and an unmatched string adds
                            // nothing.
                            case "N/A":
                                if ((oGlass.Questions["Pattern Configuration"] != null))
                                {
                                    switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                                    {
                                        case "Standard":
                                            RadiusValue = RadiusValue + RectValue;
                                            break;
                                        case "Ladder":
                                        case "Border":
                                        case "Ladder Prairie":
                                            break;
                                        case "Verticals End at Horizontal":
                                            RadiusValue = RadiusValue + 1;
                                            break;

                                    }
                                }
                                break;
                        } //Case
                    }
                    else
                    {
                        TotalValue = oGlass.Questions["Number Wide"].CurrentFloatValue * oGlass.Questions["Number High"].CurrentFloatValue;
                        HorzValue = TotalValue;
                    }
                    // On the radial path the total is the sum of the rectangle and radius counts
                    // from the bar options. The hub step below may replace all three values.
                    TotalValue = HorzValue + RadiusValue;
                    if (oGlass.Questions["Pattern Configuration"] != null)
                    {
                        switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                        {
                            // Hub configurations override the earlier counts. The radius count
                            // becomes the hub count, and the rectangle count is recomputed as the
                            // raw number wide times (NumHigh - 1), ignoring any column reductions
                            // made by the bar options.
                            case "Closed Hub": case "Solid Hub": case "Split Hub":
                                // The single & on bools evaluates both sides, so both Visible
                                // properties are always read. The base hub count is set only when
                                // both questions are visible.
                                if ((oGlass.Questions["Number of Spokes"].Visible & oGlass.Questions["Number of Radius Bars"].Visible))
                                {
                                    if ((oGlass.GlassShape == WindowTypes.wtPrairie))
                                    {
                                        HubValue = oGlass.Questions["Number of Spokes"].CurrentFloatValue * oGlass.Questions["Number of Radius Bars"].CurrentFloatValue;
                                    }
                                    else
                                    {
                                        // On this radial path each radius bar area is cut into
                                        // spokes + 1 lites: 3 spokes with 2 radius bars give 4 * 2
                                        // = 8.
                                        HubValue = (oGlass.Questions["Number of Spokes"].CurrentFloatValue + 1) * oGlass.Questions["Number of Radius Bars"].CurrentFloatValue;
                                    }
                                }
                                switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                                {
                                    case "Closed Hub": case "Solid Hub":
                                        if (oGlass.GlassShape == WindowTypes.wtPrairie)
                                        {
                                            HubValue = HubValue + oGlass.Questions["Number of Spokes"].CurrentFloatValue;
                                        }
                                        else
                                        {
                                            // Closed and solid hubs add one more ring of spokes +
                                            // 1 lites, so 8 becomes 8 + 4 = 12.
                                            HubValue = HubValue + oGlass.Questions["Number of Spokes"].CurrentFloatValue + 1;
                                        }
                                        break;
                                    case "Open Hub":
                                        HubValue = HubValue + 1;
                                        break;
                                    case "Split Hub":
                                        // A split hub adds a fixed 4 lites on this radial path, on
                                        // top of the base hub count.
                                        HubValue = HubValue + 4;
                                        break;
                                }
                                // Continuing the example, 5 wide with 3 rows gives 10 rectangle
                                // lites, so a hub of 12 gives a total of 22 with 12 radius lites.
                                HorzValue = oGlass.Questions["Number Wide"].CurrentFloatValue * (NumHigh - 1);
                                TotalValue = HubValue + HorzValue;
                                RadiusValue = HubValue;
                                break;
                        }
                    }
                }
                else if (oGlass.GlassShape == WindowTypes.wtRadialPrairie)
                { // Radial Prairie Pattern 
                    // ==================
                    HorzValue = oGlass.Questions["Number Wide"].CurrentFloatValue * (NumHigh - 1);
                    // On the radial prairie path each radius bar area is cut into spokes + 1
                    // lites, using the rounded radius bar count. RectValue removes the radius bars
                    // from the width only once, so 5 wide with 1 bar leaves 4 columns.
                    RadiusValue = oGlass.Questions["Number of Spokes"].CurrentFloatValue + 1;
                    RadiusValue = RadiusValue * NumRadiusBars;
                    RectValue = oGlass.Questions["Number Wide"].CurrentFloatValue - NumRadiusBars;
                    // First count prairie bar if ladder
                    switch (oGlass.Questions["Horizontal Bars"].CurrentStringValue)
                    {
                        case "Run Through":
                            // No effect
                            break;
                        case "Ladder":
                        case "Ladder Prairie":
                            // Ladder horizontals subtract (wide - 2) columns per row: 5 wide and 3
                            // rows give 10 - 3 * 2 = 4, plus one radius lite. Border is not listed
                            // here, so a border horizontal option leaves both counts as they are.
                            HorzValue = HorzValue - ((oGlass.Questions["Number Wide"].CurrentFloatValue - 2) * (NumHigh - 1));
                            RadiusValue = RadiusValue + 1;
                            break;
                        case "N/A":
                            //  This Way, we are obviously under to top frame.
                            if ((oGlass.Questions["Pattern Configuration"] != null))
                            {
                                switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                                {
                                    case "Standard":
                                        // no effect
                                        break;
                                    case "Ladder": case "Ladder Prairie":
                                        // Under the ladder configurations the rectangle count is
                                        // set outright to radius bars per row rather than reduced.
                                        // For example, 1 bar and 3 rows give 1 * 2 = 2.
                                        HorzValue = NumRadiusBars * (NumHigh - 1);
                                        RadiusValue = RadiusValue + 1;
                                        break;
                                    case "Top Horizontal Ladder":
                                        // A top horizontal ladder removes one row of RectValue
                                        // columns, giving 10 - 4 = 6 rectangle lites, and adds one
                                        // radius lite.
                                        HorzValue = HorzValue - (RectValue * 1);
                                        RadiusValue = RadiusValue + 1;
                                        break;
                                    case "Verticals End at Horizontal":
                                        // No effect
                                        break;
                                }
                            }
                            break;
                    }
                    // Now calculate the verticals
                    switch (oGlass.Questions["Vertical Bars"].CurrentStringValue)
                    {
                        case "End at Radius Bar":
                            // Verticals ending at the radius bar add one radius lite per remaining
                            // column, giving 4 + 4 = 8 radius lites and 18 in total with
                            // run-through horizontals.
                            RadiusValue = RadiusValue + RectValue;
                            break;
                        case "End at Horizontal Bar":
                        case "None":
                            RadiusValue = RadiusValue + 1;
                            break;
                        case "N/A": 
                            if ((oGlass.Questions["Pattern Configuration"] != null))
                            {
                                switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                                {
                                    case "Standard":
                                        RadiusValue = RadiusValue + RectValue;
                                        break;
                                    case "Ladder": case "Ladder Prairie":
                                        break;
                                    case "Verticals End at Horizontal":
                                        RadiusValue = RadiusValue + 1;
                                        break;
                                }
                            }
                            break;
                    } //Case
                    // The total is rectangle plus radius lites. The hub step below replaces only
                    // the total and the radius count, keeping the rectangle count from the bar
                    // options.
                    TotalValue = HorzValue + RadiusValue;
                    if (oGlass.Questions["Pattern Configuration"] != null)
                    {
                        switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                        {
                            // The base hub count is worked out as on the radial path, but here a
                            // split hub adds 2 instead of 4. With 3 spokes and 2 radius bars, a
                            // closed hub gives 8 + 4 = 12 radius lites, and the total is 12 plus
                            // the rectangle count.
                            case "Closed Hub": case "Solid Hub": case "Split Hub":
                                if ((oGlass.Questions["Number of Spokes"].Visible & oGlass.Questions["Number of Radius Bars"].Visible))
                                {
                                    if ((oGlass.GlassShape == WindowTypes.wtPrairie))
                                    {
                                        HubValue = oGlass.Questions["Number of Spokes"].CurrentFloatValue * oGlass.Questions["Number of Radius Bars"].CurrentFloatValue;
                                    }
                                    else
                                    {
                                        HubValue = (oGlass.Questions["Number of Spokes"].CurrentFloatValue + 1) * oGlass.Questions["Number of Radius Bars"].CurrentFloatValue;
                                    }
                                }
                                switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
                                {
                                    case "Closed Hub": case "Solid Hub":
                                        if (oGlass.GlassShape == WindowTypes.wtPrairie)
                                        {
                                            HubValue = HubValue + oGlass.Questions["Number of Spokes"].CurrentFloatValue;
                                        }
                                        else
                                        {
                                            HubValue = HubValue + oGlass.Questions["Number of Spokes"].CurrentFloatValue + 1;
                                        }
                                        break;
                                    case "Open Hub":
                                        HubValue = HubValue + 1;
                                        break;
                                    case "Split Hub":
                                        HubValue = HubValue + 2;
                                        break;
                                }
                                TotalValue = HubValue + HorzValue;
                                RadiusValue = HubValue;
                                break;
                        }
                    }
                }
                else if (oGlass.GlassShape == WindowTypes.wtRectangle)
                { // Rectangluar Pattern

                    // Handle the 'Wide' reference
                    NumWide = oGlass.Questions["Number Wide"].CurrentFloatValue;
                    // The rectangle shape reads the entered width and height again, so the row
                    // adjustment made by the height reference above does not apply here.
                    NumHigh = oGlass.Questions["Number High"].CurrentFloatValue;

                    // With a bar-count width/height reference, one is subtracted in each
                    // direction: 4 wide and 3 high give 3 * 2 = 6 lites. All of them are rectangle
                    // lites, and the radius count stays zero.
                    if (this.JoineryI.WideHighReference == WideHighReference.Number_Of_Bars)
                    {
                        NumWide = NumWide - 1;
                        NumHigh = NumHigh - 1;
                    }

                    TotalValue = NumWide * NumHigh;
                    HorzValue = TotalValue;
                }

                // This check runs after every shape branch. A division type whose backend name is
                // None zeroes all three counts whatever the shape gave. A null answer or any other
                // backend name leaves the counts as computed.
                if (oGlass.Questions["Grille Division Type"] != null)
                {
                    if ((oGlass.Questions["Grille Division Type"].CurrentAnswer != null))
                    {
                        switch (oGlass.Questions["Grille Division Type"].CurrentAnswer.BackendName)
                        {
                            case "None":
                                TotalValue = 0;
                                RadiusValue = 0;
                                HorzValue = 0;
                                break;
                        }
                    }
                }

                // Fill in the questions
                if ((oGlass.Questions["Number of Lites"] != null))
                {
                    // Each result question that exists is written, hidden and locked. A missing
                    // one is simply skipped.
                    oGlass.Questions["Number of Lites"].CurrentFloatValue = TotalValue;
                    oGlass.Questions["Number of Lites"].Visible = false;
                    oGlass.Questions["Number of Lites"].Locked = true;
                }
                if ((oGlass.Questions["Number of Radius Lites"] != null))
                {
                    oGlass.Questions["Number of Radius Lites"].CurrentFloatValue = RadiusValue;
                    oGlass.Questions["Number of Radius Lites"].Visible = false;
                    oGlass.Questions["Number of Radius Lites"].Locked = true;
                }
                if ((oGlass.Questions["Number of Rectangle Lites"] != null))
                {
                    oGlass.Questions["Number of Rectangle Lites"].CurrentFloatValue = HorzValue;
                    oGlass.Questions["Number of Rectangle Lites"].Visible = false;
                    oGlass.Questions["Number of Rectangle Lites"].Locked = true;
                }
                // In debug mode the three results are shown again. An exception on one of them is
                // discarded, so any question after the failing one stays hidden.
                if (this.DebugMode)
                {
                    try
                    {
                        oGlass.Questions["Number of Lites"].Visible = true;
                        oGlass.Questions["Number of Radius Lites"].Visible = true;
                        oGlass.Questions["Number of Rectangle Lites"].Visible = true;
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }
        /// <summary>
        /// Pattern Name: Residential or 6/0-3 or 6/0-4
        /// This method calculates the number of divided lites for the "Number of Lites" question in the PPQuestions table.
        /// </summary>
        private void CalcNumLites(Glass oGlass, int NumWide, int NumHigh, int NumRadius, int NumSpokes, ref PatternConfiguration PatternConfiguration, ref int NumberOfLites, ref int NumberOfRectangleLites, ref int NumberOfRadiusLites)
        {

            // Get the joinery info object
            this.JoineryI = this.GetJoineryTypeForPattern(oGlass);

            // Set the Default values back 
            NumberOfRectangleLites = 0;
            // This overload follows the same steps as the question-driven one, but takes its
            // inputs as integers. A single configuration value stands in for the separate
            // horizontal and vertical bar options, and the counts are returned through the ref
            // outputs. The outputs are zeroed first, so a glass shape matching none of the
            // branches returns zero for all three.
            NumberOfRadiusLites = 0;

            // Set the Default values back 
            try
            {
                NumberOfLites = 0;
                NumberOfRectangleLites = 0;
                NumberOfRadiusLites = 0;
            }
            catch { }

            // Handle the 4/0-13 = wide // idividual part Left and Right spacer special case
            if (this.JoineryI.WideHighReference == WideHighReference.Number_Of_Bars)
            {
                // With a bar-count width reference the column count gains one here. The rectangle
                // branch subtracts it again, so there the width is used as passed, while the
                // radial branches use the extra column: a width of 4 becomes 5.
                NumWide = NumWide + 1;
            }

            // Handle the 'High' reference
            if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Center)
            {
                // With the center reference, the radius bars lie inside the given height and are
                // subtracted: 4 high with 1 radius bar leaves 3 rows.
                NumHigh = NumHigh - NumRadius;
            }
            else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHigh_At_Side)
            {
                NumHigh = NumHigh;
            }
            else if (this.JoineryI.HorizontalDivisionReference == HorizontalDivisionReference.NumberHighByRectangle)
            {
                // The rectangle-based reference adds one row, so 3 becomes 4. The side reference
                // keeps the value as passed.
                NumHigh = NumHigh + 1;
            }


            //Perform the calculations for the total # of lites, # radial, and # rectangular
            float HubValue;
            // HubValue and RectValue are floats, and Math.Round converts them back to whole
            // numbers for the int outputs. They are built only from integer sums and products, so
            // rounding returns the same whole values.
            float RectValue;
            //Perform the calculations for the total # of lites, # radial, and # rectangluar Based on the WindowType
            if (oGlass.GlassShape == WindowTypes.wtRadial)
            {
                NumberOfLites = NumWide * (NumHigh + 1) - 2;
                if (NumWide > 2)
                {
                    switch (PatternConfiguration)
                    {
                        case  GP12.PatternConfiguration.Standard:
                            // No changes 
                            break;
                        case GP12.PatternConfiguration.VerticalsEndAtHorizontal:
                            NumberOfLites = NumberOfLites - (NumWide - 2 - 1);
                            break;
                        case GP12.PatternConfiguration.Ladder:
                        case GP12.PatternConfiguration.Border:
                        case GP12.PatternConfiguration.Ladder_Prairie:
                            NumberOfLites = NumberOfLites - ((NumWide - 2) * NumHigh - 1);
                            break;
                    }

                    // Worked example with 5 wide, 3 rows, 1 radius bar and 3 spokes: 10 rectangle
                    // lites and 4 radius lites. The variable others is 5 - 2 = 3 columns between
                    // the radius bars at both edges.
                    NumberOfRectangleLites = NumWide * (NumHigh - 1);
                    NumberOfRadiusLites = (NumSpokes + 1) * NumRadius;
                    var others = NumWide - (NumRadius * 2);

                    // now account for the horizontals
                    switch (PatternConfiguration)	// We don't add anything for the Run thru
                    {
                        // The same configuration value drives both the horizontal pass here and
                        // the vertical pass below. A value matching no case, such as a hub, leaves
                        // the counts unchanged in that pass.
                        case GP12.PatternConfiguration.Standard:		// No effect
                            break;
                        case GP12.PatternConfiguration.Ladder:
                        case GP12.PatternConfiguration.Ladder_Prairie:
                            // Ladder configurations remove the inner columns from each row, giving
                            // 10 - 3 * 2 = 4 rectangle lites, and add one radius lite.
                            NumberOfRectangleLites = NumberOfRectangleLites - others * (NumHigh - 1);
                            NumberOfRadiusLites = NumberOfRadiusLites + 1;
                            break;
                        case GP12.PatternConfiguration.TopHorzLadder:
                            // A top horizontal ladder removes one row of inner columns, giving 10
                            // - 3 = 7 rectangle lites, and adds one radius lite.
                            NumberOfRectangleLites = NumberOfRectangleLites - others * 1;
                            NumberOfRadiusLites = NumberOfRadiusLites + 1;
                            break;
                        case GP12.PatternConfiguration.Border:
                            NumberOfRadiusLites = NumberOfRadiusLites + 1;
                            break;
                        case GP12.PatternConfiguration.VerticalsEndAtHorizontal:
                            break;
                    }

                    // Calculate the verticals
                    switch (PatternConfiguration)
                    {
                        case GP12.PatternConfiguration.Standard:
                            // The standard configuration splits the radius area once per inner
                            // column, giving 4 + 3 = 7 radius lites and a total of 10 + 7 = 17.
                            NumberOfRadiusLites = NumberOfRadiusLites + others;
                            break;
                        case GP12.PatternConfiguration.Ladder:
                        case GP12.PatternConfiguration.Border:
                        case GP12.PatternConfiguration.Ladder_Prairie:
                            break;
                        case GP12.PatternConfiguration.VerticalsEndAtHorizontal:
                            NumberOfRadiusLites = NumberOfRadiusLites + 1;
                            break;
                        case GP12.PatternConfiguration.ClosedHub:
                        case GP12.PatternConfiguration.SolidHub:
                        case GP12.PatternConfiguration.SplitHub:
                            break;
                    }
                }
                else
                {
                    // With two or fewer columns the glass is a plain grid of width times adjusted
                    // rows, for example 2 * 3 = 6. The radius count stays zero.
                    NumberOfLites = NumWide * NumHigh; // For 1 radius
                    NumberOfRectangleLites = NumberOfLites;
                }
                // The total is rectangle plus radius lites, and the hub step may replace it. The
                // hub step runs whatever the column count, because it comes after the width check.
                NumberOfLites = NumberOfRectangleLites + NumberOfRadiusLites;
                // Hub Determination
                switch (PatternConfiguration)
                {
                    case GP12.PatternConfiguration.ClosedHub:
                    case GP12.PatternConfiguration.SolidHub:
                    case GP12.PatternConfiguration.SplitHub:
                        // The hub count is (spokes + 1) * radius bars, plus one more ring of
                        // spokes + 1, which equals (spokes + 1) * (radius bars + 1). With 3 spokes
                        // and 2 bars this is 12, and with 5 wide and 3 rows the total is 12 + 10 =
                        // 22. This overload has no visibility check, and split hubs get no
                        // separate addition.
                        HubValue = (NumSpokes + 1) * NumRadius;
                        switch (PatternConfiguration)
                        {
                            case GP12.PatternConfiguration.ClosedHub:
                            case GP12.PatternConfiguration.SolidHub:
                            case GP12.PatternConfiguration.SplitHub:
                                HubValue = HubValue + (NumSpokes + 1);
                                break;
                        }
                        RectValue = NumWide * (NumHigh - 1);
                        NumberOfLites = (int)Math.Round(HubValue + RectValue);
                        NumberOfRadiusLites = (int)Math.Round(HubValue);
                        NumberOfRectangleLites = (int)Math.Round(RectValue);
                        break;
                }
            }
            else if (oGlass.GlassShape == WindowTypes.wtRadialPrairie)
            {
                // Radial Pairie Pattern

                NumberOfRectangleLites = NumWide * (NumHigh - 1);
                // On the radial prairie path, the variable others removes the radius bars from the
                // width only once, so 5 wide with 1 bar leaves 4 columns.
                NumberOfRadiusLites = NumSpokes + 1;
                NumberOfRadiusLites = NumberOfRadiusLites * NumRadius;
                var others = NumWide - (NumRadius * 1);
                // First count prairie bar if ladder
                switch (PatternConfiguration)
                {
                    case GP12.PatternConfiguration.Standard:
                        // No effect
                        break;
                    case GP12.PatternConfiguration.Ladder:
                    case GP12.PatternConfiguration.Ladder_Prairie:
                        // Ladder configurations set the rectangle count outright to radius bars
                        // per row: 1 bar and 3 rows give 2. They also add one radius lite.
                        NumberOfRectangleLites = NumRadius * (NumHigh - 1);
                        NumberOfRadiusLites = NumberOfRadiusLites + 1;
                        break;
                    case GP12.PatternConfiguration.TopHorzLadder:
                        // A top horizontal ladder removes one row of others columns, giving 10 - 4
                        // = 6 rectangle lites.
                        NumberOfRectangleLites = NumberOfRectangleLites - others * 1;
                        NumberOfRadiusLites = NumberOfRadiusLites + 1;
                        break;
                }
                // Now calculate the verticals
                switch (PatternConfiguration)
                {
                    case GP12.PatternConfiguration.Standard:
                        // The standard configuration adds one radius lite per remaining column,
                        // giving 4 + 4 = 8 radius lites and a total of 18.
                        NumberOfRadiusLites = NumberOfRadiusLites + others;
                        break;
                    case GP12.PatternConfiguration.Ladder:
                    case GP12.PatternConfiguration.Ladder_Prairie:
                        break;
                    case GP12.PatternConfiguration.VerticalsEndAtHorizontal:
                        NumberOfRadiusLites = NumberOfRadiusLites + 1;
                        break;
                }
                NumberOfLites = NumberOfRectangleLites + NumberOfRadiusLites;
                // Hub Determination
                switch (PatternConfiguration)
                {
                    case GP12.PatternConfiguration.ClosedHub:
                    case GP12.PatternConfiguration.SolidHub:
                    case GP12.PatternConfiguration.SplitHub:
                        HubValue = (NumSpokes + 1) * NumRadius;
                        switch (PatternConfiguration)
                        {
                            case GP12.PatternConfiguration.ClosedHub:
                            case GP12.PatternConfiguration.SolidHub:
                            case GP12.PatternConfiguration.SplitHub:
                                HubValue = HubValue + (NumSpokes + 1);
                                break;
                        }
                        // On the prairie path a hub replaces only the total and the radius count.
                        // The rectangle count set by the configuration steps is kept.
                        NumberOfLites = (int)Math.Round(HubValue + NumberOfRectangleLites);
                        NumberOfRadiusLites = (int)Math.Round(HubValue);
                        break;
                }
            }
            else if (oGlass.GlassShape == WindowTypes.wtRectangle)
            {
                // Rectangluar Pattern
                if (this.JoineryI.WideHighReference == WideHighReference.Number_Of_Bars)
                {
                    // The extra column added for the bar-count width reference is taken back here.
                    // The height still carries its reference adjustment before losing one: a
                    // passed 4 wide by 3 high with the side reference gives 4 * 2 = 8.
                    NumWide = NumWide - 1;
                    NumHigh = NumHigh - 1;
                }
                NumberOfLites = NumWide * NumHigh;
                NumberOfRectangleLites = NumberOfLites;
            }
        }

        /// <summary>
        /// This procedure adds the passed text to the PPQuestions limitation line if it exists.
        /// </summary>
        /// <param name="Text">Text to add to the Limitation Text</param>
        private void AddPatternLimitation(Glass oGlass, string Text)
        {
            // When the glass has no limitation question, the text is dropped without any error.
            if ((oGlass.Questions["Pattern Limitations"] != null))
            {
                var loQuestion = oGlass.Questions["Pattern Limitations"];
                // Each call appends the separator and then the text, so adding A and then B to an
                // existing value V gives V::A::B. In C# a null current value concatenates as
                // empty, which gives ::A for the first call.
                loQuestion.CurrentStringValue = loQuestion.CurrentStringValue + "::" + Text;
            }
        }
    }
}
