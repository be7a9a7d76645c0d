using System;
using System.Resources;
using WeltaRia.GrillePattern;
using TormeVex;
using Microsoft.VisualBasic;

namespace WeltaRia.GrillePattern
{
    public partial class GP12 : clsGrillePattern
    {


        //-- Specific Grille State Variables
        //---------------------------------


        //-- END Specific Grille State Variables
        //-------------------------------------


        public GlassList OrigWindowGlassList;

        private bool blnFlankerPAOverwritten;

        private bool m_Validate_Questions_Called;


        public GP12()
        {

        }


        public override void Initialize()
        {

            // Finish initializing by doing any graphical calculations.

            // Now, we need to calculate the window.glass bars and grille questions (and check to see if bars fit), and 

            Glass oGlass = null;

            // DrawMe is called only when there is no glass; if the list is still empty afterwards
            // there is nothing to set up.
            if (this.glass.Count <= 0)
                window.DrawMe();
            if (this.glass.Count == 0)
                return;

            Validate_Questions();

            if (this.glass.Count > 0)
                JoineryI = GetJoineryTypeForPattern(window.glass[0]);  //GetJoineryTypeForPattern may need one of the window.glass Objects not every window has a window.glass object

            // Captured before ReorderGlass so that ReorderGlass(true) at the end restores the pane
            // order the window had; capturing it after the reorder would keep the reordered list.
            OrigWindowGlassList = AsGlassList(glass);

            if (JoineryI.ReorderGlass)
                ReorderGlass();  //leave false so that it reorders to the new logic instead of using the original. The statement is here in the event the original logic which was set when the window is created is incorrect

            foreach (Glass oGlass_loopVariable in this.glass)
            {
                oGlass = oGlass_loopVariable;
                // Panes without a shape take the window's type, so the shape tests below always
                // have a value to compare.
                if (oGlass.GlassShape == WindowTypes.WTNone)
                    oGlass.GlassShape = window.WindowType;
            }

            Question Currentquestion;

            if (window.glass.Count > 1)
            {
                int firstglass = 0; // Left
                int secondglass = 1; // Right

                // Only the first two panes are compared. The pane that the other one starts beyond
                // becomes an arch; when neither starts beyond the other's height, no shape
                // changes.
                if (window.glass[firstglass].StartY > window.glass[secondglass].Height)
                {
                    firstglass = 1;
                    secondglass = 0;
                }
                else if (window.glass[secondglass].StartY > window.glass[firstglass].Height)
                {
                }
                else
                {
                    firstglass = -1;
                }

                if (firstglass >= 0 & secondglass >= 0)
                {
                    window.glass[firstglass].GlassShape = WindowTypes.wtArch;
                }

                firstglass = 0;
                secondglass = 1;

                // The same test runs along X. The pane that the other starts beyond faces Left and
                // the other faces Right; overlapping panes keep their facing.
                if (window.glass[firstglass].StartX > window.glass[secondglass].Width)
                {
                    firstglass = 1;
                    secondglass = 0;
                }
                else if (window.glass[secondglass].StartX > window.glass[firstglass].Width)
                {
                }
                else
                {
                    firstglass = -1;
                }

                if (firstglass >= 0 & secondglass >= 0)
                {
                    window.glass[firstglass].GlassFacing = FacingTypes.Left;
                    window.glass[secondglass].GlassFacing = FacingTypes.Right;
                }

            }

            foreach (Glass oGlass_loopVariable in this.glass)
            {
                oGlass = oGlass_loopVariable;
                // set some Questions to N/A
                foreach (Question Currentquestion_loopVariable in oGlass.Questions)
                {
                    Currentquestion = Currentquestion_loopVariable;
                    // Each option question starts on its first visible answer; one with no visible
                    // answer keeps its current answer.
                    if ((Currentquestion.QuestionType == QuestionTypes.Option | Currentquestion.QuestionType == QuestionTypes.MutuallyExclusiveOption) && Currentquestion.Answers.Count > 0)
                    {
                        foreach (Answer Currentanswer in Currentquestion.Answers)
                        {
                            if (Currentanswer.Visible == true)
                            {
                                Currentquestion.CurrentAnswer = Currentanswer;
                                break;
                            }
                        }
                    }
                }

                // Fixed defaults are 1 radius bar, 5 spokes, 6 wide, 3 high, N/A straight bars and
                // the Typical division. SetCompanyDefaults runs after them, so it can override any
                // of these.
                oGlass.Questions["Number of Radius Bars"].CurrentAnswer = oGlass.Questions["Number of Radius Bars"].Answers[Convert.ToString(1)];
                oGlass.Questions["Number of Spokes"].CurrentAnswer = oGlass.Questions["Number of Spokes"].Answers[Convert.ToString(5)];
                oGlass.Questions["Number Wide"].CurrentAnswer = oGlass.Questions["Number Wide"].Answers[Convert.ToString(6)];
                oGlass.Questions["Number High"].CurrentAnswer = oGlass.Questions["Number High"].Answers[Convert.ToString(3)];

                oGlass.Questions["Horizontal Bars"].CurrentAnswer = oGlass.Questions["Horizontal Bars"].Answers[("N/A")];
                oGlass.Questions["Vertical Bars"].CurrentAnswer = oGlass.Questions["Vertical Bars"].Answers[("N/A")];
                oGlass.Questions["Pattern Configuration"].CurrentAnswer = oGlass.Questions["Pattern Configuration"].Answers[0];
                Currentquestion = oGlass.Questions["Grille Division Type"];
                Currentquestion.CurrentAnswer = Currentquestion.Answers[("Typical")];

                SetCompanyDefaults(oGlass);

            }

            // Recomputed from glass[0] after the reorder above, which can be a different pane from
            // the one used at the start.
            if (this.glass.Count > 0)
                    JoineryI = GetJoineryTypeForPattern(glass[0]);  //GetJoineryTypeForPattern may need one of the window.glass Objects not every window has a window.glass object


            foreach (Glass oGlass_loopVariable in this.glass)
            {
                oGlass = oGlass_loopVariable;
                // Just to make sure, try to set all the visibilities
                SetVisibility(oGlass);
            }

            if (JoineryI.ReorderGlass)
                ReorderGlass(true);

        }


        public override void QuestionChangeLogic(Question changedquestion, Question origquestion)
        {

            Glass thisGlass = null;
            Glass changedGlass = null;
            float iCount = 0; // Integers not used, This should be OK. Assume this function loops through the Glasses Questions Collection in the same manner.

            // try not to run the quest change before initialize
            if (this.glass.Count == 0)
                return;

            Validate_Questions();

            foreach (Glass thisGlass_loopVariable in this.glass)
            {
                thisGlass = thisGlass_loopVariable;
                // The match is by reference, so only the pane holding this exact Question object
                // counts; changedGlass stays null when none does.
                if (thisGlass.Questions[changedquestion.BackendName] == changedquestion)
                {
                    changedGlass = thisGlass;
                    break;
                }
            }

            if (this.glass.Count > 0)
                JoineryI = GetJoineryTypeForPattern(glass[0]);  //GetJoineryTypeForPattern may need one of the window.glass Objects not every window has a window.glass object

            // Captured before the reorder below so that ReorderGlass(true) at the end can put this
            // list back. Each nested QuestionChangeLogic call reassigns it from the list current
            // at that time.
            OrigWindowGlassList = AsGlassList(glass);

            if (JoineryI.ReorderGlass)
                ReorderGlass(false); //leave false so that it reorders to the new logic instead of using the original. The statement is here in the event the original logic which was set when the window is created is incorrect
            

            bool blnChangedQuestionUsed;

            if (String.CompareOrdinal(changedquestion.BackendName, "Number Wide") == 0 | String.CompareOrdinal(changedquestion.BackendName, "Number of Radius Bars") == 0)
            {
                string strSpokePattern = thisGlass.Questions["Pattern Configuration"].CurrentStringValue;
                // The listed hub, ladder and border layouts keep their spoke count; every other
                // configuration gets spokes defaulted from Number Wide rounded to an integer.
                switch (strSpokePattern)
                {
                    case "Closed Hub":
                    case "Solid Hub":
                    case "Ladder":
                    case "Border":
                    case "Split Hub":
                        {
                            break;
                        }

                    default:
                        {
                            DefaultNumSpokes(thisGlass, (int)Math.Round(thisGlass.Questions["Number Wide"].CurrentFloatValue)); // Else --> "Open Hub", "Closed Hub and Straights", "Open Hub and Straights", "Concentric"; and the Radius Bar Pattern case-statements.
                            break;
                        }
                }

            }

            // The flag stays true only when the changed question belongs to glass[0] of the
            // current list; a change on a later pane, or on no pane, turns it off and nothing is
            // passed on.
            blnChangedQuestionUsed = true;
            foreach (Glass thisGlass_loopVariable in this.glass)
            {
                thisGlass = thisGlass_loopVariable;
                if (thisGlass.Questions[changedquestion.BackendName] == changedquestion)
                {
                    break;
                }
                else
                {
                    blnChangedQuestionUsed = false;
                }

                iCount++;
            }

            if (blnChangedQuestionUsed)
            {
                switch (changedquestion.BackendName)
                {
                    case "Grille Division Type":
                    case "Number Wide":
                    case "Number High":
                        {
                            string grilleDivQ;
                            Question q;
                            Answer ai;
                            Answer ai2 = null;

                            foreach (Glass thisGlass_loopVariable in this.glass)
                            {
                                thisGlass = thisGlass_loopVariable;
                                if (!blnChangedQuestionUsed)
                                {
                                    grilleDivQ = changedquestion.BackendName;
                                    q = thisGlass.Questions[grilleDivQ];
                                    if (!Information.IsNothing(q))
                                    {
                                        ai = q.Answers[changedquestion.CurrentAnswer.BackendName];
                                        // When Number High is copied from a non-arch first pane to
                                        // an arch pane, the arch answer can be the number high
                                        // plus one plus the first pane's radius bars: 3 high with
                                        // 1 radius bar selects answer "5". The answer BackendName
                                        // must parse as an integer here.
                                        if (String.CompareOrdinal(changedquestion.BackendName, "Number High") == 0 & !(this.glass[0].GlassShape == WindowTypes.wtArch) & thisGlass.GlassShape == WindowTypes.wtArch)
                                        {
                                            ai2 = null;
                                            if (JoineryI.HorizontalDivisionReference == GP12.HorizontalDivisionReference.NumberHighByRectangle && JoineryI.WideHighReference == GP12.WideHighReference.Daylight_Opening)
                                                ai2 = q.Answers[Convert.ToString(Convert.ToInt32(changedquestion.CurrentAnswer.BackendName) + 1 + (int)Math.Round(this.glass[0].Questions["Number Of Radius Bars"].CurrentFloatValue))];
                                            if (ai2 != null)
                                                ai = ai2;
                                        }
                                        // Unlocked panes rerun the change logic even when no
                                        // matching answer was found; locked panes follow only a
                                        // Grille Division Type change that is not "None".
                                        if (q.Locked == false)
                                        {
                                            if ((ai != null))
                                                q.CurrentAnswer = ai;
                                            QuestionChangeLogic(q, q); // q is used for the changedquestion AND origquestion
                                        }
                                        else
                                        {
                                            switch (changedquestion.BackendName)
                                            {
                                                case "Grille Division Type":
                                                    {
                                                        if (String.CompareOrdinal(changedquestion.CurrentAnswer.BackendName, "None") != 0)
                                                        {
                                                            if ((ai != null))
                                                            {
                                                                q.CurrentAnswer = ai;
                                                                QuestionChangeLogic(q, q);
                                                            }
                                                        }

                                                        break;
                                                    }
                                            }
                                        }

                                    }
                                }

                                // The first glass is skipped; every following glass takes the changed answer.
                                blnChangedQuestionUsed = false;
                            }

                            break;
                        }
                    case "Bring Vertical Bars Through":
                        {
                            break;
                        }
                    case "Bring Horizontal Bars Through":
                        {
                            break;
                        }
                }
            }

            // thisGlass is the last pane if the propagation loop above ran, otherwise the pane
            // owning the changed question, or the last pane if none owns it.
            switch (changedquestion.BackendName)
            {
                case "Grille Division Type":
                case "Custom Specify Type":
                case "Pattern Configuration":
                case "Lower Rectangle Specify Type":
                    {
                        SetSpecifyVisibility(thisGlass);
                        SetSpecifyValues(thisGlass);
                        break;
                    }
            }

            // This parses as (A | B) && C, because | binds tighter than &&, so only a Specify
            // question whose value did not change takes the plain validation.
            if (Strings.InStr(changedquestion.BackendName, "Horizontal Specify ", Microsoft.VisualBasic.Constants.vbBinaryCompare) > 0 | Strings.InStr(changedquestion.BackendName, "Vertical Specify ", Microsoft.VisualBasic.Constants.vbBinaryCompare) > 0 && Math.Abs((changedquestion.CurrentFloatValue - origquestion.CurrentFloatValue)) <= 0.00001d)
            {
                ValidateSpecifyOptions(changedGlass);
            }
            else
            {
               ValidateSpecifyOptions(changedGlass, changedquestion, origquestion);
            }

            if (JoineryI.ReorderGlass)
                ReorderGlass(true); //make the original object = the renaissance glass logic again.  Not sure that this will be needed here


        }
       
        public override void ApplyLayout()
        {
            int blnValidRequest;
            int Number_Wide = 0;
            int Number_High = 0;
            int rd = 0;
            int sp = 0;
            bool blnRenaissance;
            GP12.PatternConfiguration nPatternConfiguration = default(GP12.PatternConfiguration);
            bool CustomStandards;
            int Number_Lites = 0;
            int th = 0;
            int tv = 0;

            // blnValidRequest is an int so that it can be combined bitwise with the grilleEngine
            // test below.
            if ((Grilleapp != null) && String.CompareOrdinal(Grilleapp.DisplayName, "None") != 0)
                blnValidRequest = 1;
            else
                blnValidRequest = 0;

            if ((blnValidRequest & (grilleEngine != null ? 1 : 0)) != 0)
            {
                if (glass.Count == 0)
                    return;


                // This code is repeated in at least 3 other places
                if (glass[0].Questions.Count == 0)
                    Initialize();
                else
                    Validate_Questions();

                if (this.glass.Count > 0)
                    JoineryI = GetJoineryTypeForPattern(glass[0]);  //GetJoineryTypeForPattern may need one of the window.glass Objects not every window has a window.glass object

                OrigWindowGlassList = AsGlassList(glass);

                if (JoineryI.ReorderGlass)
                    ReorderGlass();  

                ValidateGAIandGlass();

                foreach (Glass arch in this.glass)
                {
                    if (Strings.InStr(arch.Questions["Grille Division Type"].CurrentStringValue, "Typical", Microsoft.VisualBasic.Constants.vbBinaryCompare) > 0)
                        SetStandards(arch);
                }

                // Bars are rebuilt from scratch for every pane below.
                GrilleBars.Clear();

                blnRenaissance = false;
                if (((Grilleapp != null) && glass.Count > 0 && String.CompareOrdinal(Grilleapp.DisplayName, "None") != 0))
                    blnRenaissance = true;

                if (blnRenaissance)
                {
                    foreach (Glass thisGlass in this.glass)
                    {
                        // Each pane's TDL glass is cleared before its pattern is applied again.
                        thisGlass.TDLGlass.Clear();

                        // This code is here in the event they want to change the type of grille.  This will set all of the requesites.  Marketing had issues after a round robin from standard to concentric, but i havent had issues able to be reproduces
                        JoineryI = GetJoineryTypeForPattern(thisGlass);  //GetJoineryTypeForPattern may need one of the window.glass Objects not every window has a window.glass object
                        ValidateSpecifyOptions(thisGlass);
                        SetVisibility(thisGlass);

                        if (String.CompareOrdinal(thisGlass.Questions["Grille Division Type"].CurrentStringValue, "None") != 0)
                        {
                            // default thickness requirement

                            if (Grilleapp.BarThickness == 0 & Grilleapp.Questions.Count > 0) //thickness needs to be defaulted
                                Grilleapp.BarThickness = 0.25f;


                            ApplyRenaissancePattern(thisGlass);

                            SetSpecifyValues(thisGlass); //set the special values like the pfR2 dimensions


                            CustomStandards = SetRenaissanceStandards(thisGlass, ref Number_Wide, ref Number_High, ref rd, ref sp, ref nPatternConfiguration);

                            // Defaults for Grille Standards 
                            // Normagily, we would just call ApplyTemplateStandards()

                            if (CustomStandards)
                            {
                                if (thisGlass.Questions["Standard Number Wide"] != null)
                                    thisGlass.Questions["Standard Number Wide"].CurrentFloatValue = Number_Wide;

                                if (thisGlass.Questions["Standard Number High"] != null)
                                    thisGlass.Questions["Standard Number High"].CurrentFloatValue = Number_High;

                                if (thisGlass.Questions["Standard Number of Radius Bars"] != null)
                                {
                                    // The stored standard is at least one radius bar, whatever
                                    // SetRenaissanceStandards returned.
                                    if (rd < 1)
                                        rd = 1;
                                    thisGlass.Questions["Standard Number of Radius Bars"].CurrentFloatValue = rd;
                                }

                                if (thisGlass.Questions["Standard Number of Spokes"] != null)
                                    thisGlass.Questions["Standard Number of Spokes"].CurrentFloatValue = sp;

                                if (thisGlass.Questions["Standard Number of Lites"] != null)
                                {
                                    // This uses the standards just computed. The CalcNumLites call
                                    // further down then runs for every pane, whether or not custom
                                    // standards were set.
                                    CalcNumLites(thisGlass, Number_Wide, Number_High, rd, sp, ref nPatternConfiguration, ref Number_Lites, ref th, ref tv);
                                    thisGlass.Questions["Standard Number of Lites"].CurrentFloatValue = Number_Lites;
                                }

                            }

                            CalcNumLites(thisGlass);
                        }
                    }
                }
            }

            // JoineryI here comes from the last pane processed in the loop above. When no layout
            // was applied, OrigWindowGlassList is whatever an earlier call captured.
            if (JoineryI.ReorderGlass)
                ReorderGlass(true);
        }
        

        //-- SPECIFY FUNCTIONS
        //----------------------

        public bool FlankerPAOverwritten { 
            get { return blnFlankerPAOverwritten; } 
            set { 
                blnFlankerPAOverwritten = value;
                // Setting true forces the spoke to meet above the corner and turns a spoke mitered
                // to the centre into a plain tri-corner; setting false restores neither value.
                if (this.blnFlankerPAOverwritten)
                {
                    //remove anything that goes below the spoke, because this is an override
                    JoineryI.CornerSpokeIntersection = GP12.CornerSpokeIntersectionType.AboveCorner;
                    switch (JoineryI.TriCornerType)
                    {
                        case GP12.TriCornerConstruction.HeadSideMitered_SpokeMiteredToCenter:
                            JoineryI.TriCornerType = GP12.TriCornerConstruction.Tri_Corner;
                            break;
                        case GP12.TriCornerConstruction.SideSpokeMitered_HeadLappedToSpoke:
                        default:
                            break;
                    }
                }
            }
        }

        private void setFlankerSpokeAngle(double FlankerPA)
        {
            if (glass[0].Questions["Flanker Spoke Angle"] != null)
                glass[0].Questions["Flanker Spoke Angle"].CurrentFloatValue = (float)(FlankerPA * 180 / Math.PI);
        }
        private double getFlankerSpokeAngle(double FlankerPA)
        {
            //before we set the flanker, we may need to reset it temporarily so the TDL.GP12 can be clalled again

            double orig_PA = FlankerPA;
            try
            {
                if (glass[0].Questions["Flanker Spoke Angle"] != null && glass[0].Questions["Flanker Spoke Angle"].Visible)
                {
                    // A visible question clears the override first. Only a positive angle counts
                    // as entered, so 0 keeps the computed angle; an entered 30 becomes about
                    // 0.5236 radians.
                    FlankerPAOverwritten = false;

                    if ((glass[0].Questions["Flanker Spoke Angle"].CurrentFloatValue > 0))
                    {
                        FlankerPA = glass[0].Questions["Flanker Spoke Angle"].CurrentFloatValue;
                        FlankerPA = (FlankerPA * Math.PI) / 180;
                        FlankerPAOverwritten = true;
                    }
                }


            }
            catch
            {
            }
            finally
            {
                // This runs even when the lookup throws, so the question is written back with the
                // angle returned. After an exception, that is the angle passed in.
                setFlankerSpokeAngle(FlankerPA);
            }

            
            return (FlankerPA);
        }
        private double GetSetFlankerSpokeAngle(ref GP12.JoineryInfo JoineryI, double FlankerPA)
        {
            if (this.JoineryI.SpecifySpokeAngle)
            {
                // Below the corner, an entered positive angle replaces the computed one outright.
                if (this.JoineryI.SpecifySpokeAngleBelowCorner)
                    FlankerPA = getFlankerSpokeAngle(FlankerPA);

                else  //SpecifySpokeAngle_AboveCorner
                {
                    double newFlankerPA = getFlankerSpokeAngle(FlankerPA);
                    // Above the corner, an entered angle is taken only when it is larger than the
                    // computed one; otherwise the computed angle is written back over it.
                    if (newFlankerPA > FlankerPA)
                        FlankerPA = newFlankerPA;
                    else
                        setFlankerSpokeAngle(FlankerPA);
                }
            }
            else
            {
                setFlankerSpokeAngle(FlankerPA);
            }

            return FlankerPA;
        }

        //-- END SPECIFY FUNCTIONS
        //--------------------------

        private void RoundBarLocsFromGlass(ref double[] BarLoc, Glass oGlass, string VertHoriz)
        {


            int i = 0;


            float rndnum = JoineryI.RoundBarLocationsTolerance;
            if (rndnum <= 0)
                rndnum = 0.03125f;
            // Rounding below runs only when the tolerance rounds to zero, that is at or below 0.5;
            // a tolerance such as 1 leaves BarLoc untouched.
            i = (int)Math.Round(rndnum);



            if (i == 0) //guard against a developer trying to mathmatically calc this with a 0 base
            {

                double[] BarSize;
                double totalspace;


                //first we need to calculate the individual bar sizes relative to the glass
                //we dont want our bar loc to be an absolute number but a the distance from one location and the next, so lets just temporarily convert it for these calcs.
                BarSize = new double[Information.UBound(BarLoc) + 1 + 1];

                for (i = 0; i <= Information.UBound(BarLoc); i++)
                {
                    if (i == 0)
                    {
                        // A VertHoriz holding an upper-case "H" measures along StartY and Height;
                        // anything else measures along StartX and Width.
                        if (Strings.InStr(VertHoriz, "H", Microsoft.VisualBasic.Constants.vbBinaryCompare) > 0)
                            BarSize[i] = BarLoc[i] - oGlass.StartY;//convert location to a size
                        else
                            BarSize[i] = BarLoc[i] - oGlass.StartX; //convert location to a size
                    }
                    else
                        BarSize[i] = BarLoc[i] - BarLoc[i - 1];//convert location to a size

                    if (i == Information.UBound(BarLoc))
                    {
                        if (Strings.InStr(VertHoriz, "H", Microsoft.VisualBasic.Constants.vbBinaryCompare) > 0)
                            BarSize[i + 1] = (oGlass.StartY + oGlass.Height) - BarLoc[i];//get the remaining space after make the barlocs relative

                        else
                            BarSize[i + 1] = (oGlass.StartX + oGlass.Width) - BarLoc[i];//get the remaining space after make the barlocs relative
                    }

                }
                // this is kind of redundant because it is effectively stating width - (location + space after location)
                totalspace = 0;
                // Only the inner gaps are rounded, to the nearest multiple of rndnum, and the
                // difference is split over the first and last gaps. With rndnum 0.25, gap 3.4
                // becomes 3.5, totalspace is -0.1, both outer gaps become 3.25 and the bars move
                // to 3.25 and 6.75.
                for (i = 1; i <= Information.UBound(BarSize) - 1; i++)//from the 2nd to 2nd to last barsize
                {
                    totalspace = totalspace + BarSize[i] - ((long)Math.Round(BarSize[i] / rndnum) * rndnum);//this section sets up the spacing to be equal after rounding the bars down (there remainder is added to the First and Last bar Margin). modding by the 0 space after glass would cause an error
                    BarSize[i] = (long)Math.Round(BarSize[i] / rndnum) * rndnum;//and this rounds all the other bars down
                }

                BarSize[0] = BarSize[0] + totalspace / 2; //split the spacing up on the first and last bar
                BarSize[Information.UBound(BarSize)] = BarSize[Information.UBound(BarSize)] + totalspace / 2; //split the spacing up on the first and last bar


                //now we need to redo the barlocs with the new bar sizes
                for (i = 0; i <= Information.UBound(BarLoc); i++)
                {
                    if (i == 0)
                    {
                        if (Strings.InStr(VertHoriz, "H", Microsoft.VisualBasic.Constants.vbBinaryCompare) > 0)
                            BarLoc[i] = oGlass.StartY + BarSize[i];
                        else
                            BarLoc[i] = oGlass.StartX + BarSize[i];
                    }
                    else
                        BarLoc[i] = BarLoc[i - 1] + BarSize[i];
                }

            }
        }

        private double GetSpokeAngle_ProportionedAngles(double FlankerAngle, float FlankerX, float SpokeX, float DivStartX)
        {
            // The angle is worked as a tilt from vertical. A spoke at the flanker keeps the
            // flanker's full tilt and a spoke at the far end of the span is vertical, scaling
            // linearly between. With a 45° flanker, a spoke halfway across tilts 22.5°, returned
            // as 112.5° on the left.
            FlankerAngle = 1.5707963267948966d - FlankerAngle;

            double SpokeAngle;
            if (this.window.WindowType == WindowTypes.WTTrapezoidCircle)  //Left
            {
                // For this window type the span runs from the flanker to the window's centre.
                SpokeAngle = FlankerAngle - (FlankerAngle * ((SpokeX - FlankerX) / (window.Width / 2 - (FlankerX - window.StartX))));
                SpokeAngle = 1.5707963267948966d + SpokeAngle;
            }
            else if (this.window.Facing == FacingTypes.Left) //Left
            {
                // On the left the span runs from the flanker to window.Width less DivStartX,
                // measured from the window start.
                SpokeAngle = FlankerAngle - (FlankerAngle * ((SpokeX - FlankerX) / (window.Width - DivStartX - (FlankerX - window.StartX))));
                SpokeAngle = 1.5707963267948966d + SpokeAngle;
            }
            else  //Right
            {
                // On the right the span runs from the flanker back to the division start, and the
                // tilt is subtracted from vertical instead of added.
                SpokeAngle = FlankerAngle - (FlankerAngle * ((FlankerX - SpokeX) / (FlankerX - window.StartX - DivStartX)));
                SpokeAngle = 1.5707963267948966d - SpokeAngle;

            }
            return SpokeAngle;
        }

        public void ReorderGlass(bool ResetToOriginal = false)
        {
            GlassList newglass = new GlassList();
            newglass = ReorderGlass(AsGlassList(this.glass), ResetToOriginal);
            // A null result leaves both lists as they were; otherwise the window and this pattern
            // hold the same reordered list.
            if (!Information.IsNothing(newglass))
            {
                this.glass = newglass;
                this.window.glass = newglass;
            }
        }
        public GlassList ReorderGlass(GlassList FullGlassList, bool ResetToOriginal = false)
        {
            GlassList newGlassList;
            if (ResetToOriginal)
            {
                newGlassList = new GlassList();
                // This returns the captured list, which is null if OrigWindowGlassList was never
                // set, and the caller then keeps its current order.
                newGlassList = OrigWindowGlassList;
            }
            else
            {
                GlassList newglass = FullGlassList;
                newGlassList = (GlassList)CustomReorderGlass((Window)window, newglass);
                if (Information.IsNothing(newGlassList))
                {
                    int count = FullGlassList.Count;
                    // Without a custom order, two panes are swapped and any other count keeps its
                    // order. Two calls in a row without reset therefore bring two panes back where
                    // they started.
                    if (count == 2)
                    {
                        newGlassList = new GlassList();
                        newGlassList.Add(FullGlassList[1]);
                        newGlassList.Add(FullGlassList[0]);
                    }
                    else
                        newGlassList = newglass;
                }
            }
            return newGlassList;
        }


        public void GetCutLengthGlass(Glass oGlass, ref GP12.baseGrilleStructure GBStructure)
        {

            SegmentList newSegmentList = new SegmentList();
            // Only cut-length drawing with a positive bar thickness rebuilds GBList and the glass;
            // otherwise GBStructure is left unchanged.
            if (GBStructure.DrawToCutLength & GBStructure.BarThickness > 0)
            {

                newSegmentList = new SegmentList();
                GBStructure.GBList = new GrilleBarList();
                // ' Draw glass horizontal bar to cut length

                GP12.DivisionStartPointEnum copingStart = GBStructure.CopingStartPoint;
                // The surround is offset by CopingOffset from either the glass outline or the
                // daylight opening, depending on the coping start point.
                if (copingStart == GP12.DivisionStartPointEnum.Glass)
                {
                    GBStructure.GBList = DrawSurround(oGlass.GlassSegments, oGlass.GlassShape, GBStructure.CopingOffset, GBStructure.CopingOffset, GBStructure.CopingOffset, 0, 0, 0, ref newSegmentList);
                }
                else
                {
                    GBStructure.GBList = DrawSurround(oGlass.DOSegments, oGlass.GlassShape, GBStructure.CopingOffset, GBStructure.CopingOffset, GBStructure.CopingOffset, 0, 0, 0, ref newSegmentList);
                }

                // GBStructure.Glass is replaced only when the surround produced segments. The new
                // glass keeps oGlass's outline, but its daylight opening extents and segments come
                // from the surround.
                if (newSegmentList.Count > 0)
                {
                    GBStructure.Glass = new Glass();
                    float doStartX = GBStructure.Glass.DOStartX;
                    float doStartY = GBStructure.Glass.DOStartY;
                    float doWidth = GBStructure.Glass.DOWidth;
                    float doHeight = GBStructure.Glass.DOHeight;
                    GetOAValues(newSegmentList, ref doStartX, ref doStartY, ref doWidth, ref doHeight);
                    GBStructure.Glass.DOHeight = doHeight;
                    GBStructure.Glass.DOWidth = doWidth;
                    GBStructure.Glass.DOStartY = doStartY;
                    GBStructure.Glass.DOStartX = doStartX;
                    GBStructure.Glass.GlassFacing = oGlass.GlassFacing;
                    GBStructure.Glass.GlassSegments = oGlass.GlassSegments;
                    GBStructure.Glass.GlassShape = oGlass.GlassShape;
                    GBStructure.Glass.Height = oGlass.Height;
                    GBStructure.Glass.StartX = oGlass.StartX;
                    GBStructure.Glass.StartY = oGlass.StartY;
                    GBStructure.Glass.Width = oGlass.Width;
                    GBStructure.Glass.DOSegments = newSegmentList;

                }


            }

        }

    }
}
