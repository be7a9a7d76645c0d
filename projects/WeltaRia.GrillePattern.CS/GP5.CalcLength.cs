using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using System.Diagnostics;
using System.Collections;
using System.Drawing;
using Microsoft.Win32;
using TormeVex;

namespace WeltaRia.GrillePattern
{
    public partial class GP5:clsGrillePattern
    {
        private float CalcLength(float sx1, float sy1, float sx2, float sy2)
        {
            // Euclidean distance. For example, (0,0) to (3,4) gives sqrt(9 + 16) = 5.
            return (float)Math.Sqrt(Math.Pow(sx1 - sx2, 2) + Math.Pow(sy1 - sy2, 2));
        }
        private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
        {
            try
            {
                // A vertical line makes the denominator zero. Float division does not throw, so dM
                // becomes infinity or NaN and the catch never runs. Callers must test for a
                // vertical line before calling, as Calculate_Perpendicular_Distance does.
                dM = (sStarty - sEndY) / (sStartx - sEndX);
                dB = sStarty - dM * sStartx;
            }
            catch (Exception ex)
            {
            }
        }
        private double Calculate_Perpendicular_Distance(double dLineStartX, double dLineStartY, double dLineEndX, double dLineEndY, double sX, double sY)
        {
            double dB = default(double);
            double dM = default(double);
            double dDistance;
            // The 0.001 tolerance routes near-vertical lines to the plain X distance and away from
            // the slope form, which would divide by a difference close to zero.
            if (Math.Abs(dLineStartX - dLineEndX) < 0.001)
            {
                //vertical line give the X distance
                dDistance = Math.Abs(sX - dLineStartX);
            }
            else
            {
                // The coordinates are cast to float here, so slope and intercept carry float
                // precision even though the result is a double.
                Calculate_m_b((float)dLineStartX, (float)dLineStartY, (float)dLineEndX, (float)dLineEndY, ref dM, ref dB);
    
                // Distance from a point to the line y = m·x + b is |y - m·x - b| / sqrt(m² + 1).
                // For example, with m = 1, b = 0 and the point (0, 2), this gives 2 / 1.414 =
                // 1.414.
                dDistance = Math.Abs(sY - dM * sX - dB) / Math.Sqrt(Math.Pow(dM, 2) + 1);
            }
            return dDistance;
        }
        /// <summary>
        /// Always returns false, and it leaves all of its ref arguments as they were passed in.
        /// </summary>
        private bool GetStandardNum(int GlassNum, ref int[] StdNumWide, ref int[] StdNumHigh, ref LadderSegs LadderCount, ref string HorizontalBars, ref string VerticalBars)
        {
            bool result = default(bool);



    
            return result;
          }
        private JoineryInfo GetJoineryType(Glass oGlassRef)
        {
            //Obtains all the standard universal construction info for All Glass types

            JoineryInfo JoineryI = default(JoineryInfo);
            string strBarSize;
            string strSecondBarSize;
            string strCustomBarSize;
            string strCustomSecondBarSize;
            string strSpacerCheck;
            // A single buffer is shared by all five lookups below. Each call overwrites it, so
            // after the block it holds only the "Internal Spacers" answer, and only when that
            // question exists.
            string strStringValue = "";


            //GlassCustomQuestionGathering
            //-------------------------

                            
             strBarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Bar Size"], true, ref strStringValue);
             strSecondBarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Second Bar Size"], true, ref strStringValue);
             strCustomBarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Custom Bar Size"], true, ref strStringValue);
             strCustomSecondBarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Custom Second Bar Size"], true, ref strStringValue);
             strSpacerCheck = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Internal Spacers"], true, ref strStringValue);
            
            

            // Any spacer answer other than "None" or empty sets the maximum DLO size, 48 for the
            // 5/8" bar and 68 for every other bar size. The spacer branch runs before the GAI
            // check, so a check rail glass with spacers takes its limit from the bar size, not
            // from the "Profile" test.
            if ((strSpacerCheck != "None") && (strSpacerCheck != ""))
            {
                if (strBarSize == "5/8\"")
                {
                    JoineryI.MaxDLODistance = 48;
                }
                else
                {
                    JoineryI.MaxDLODistance = 68;
                }
            }
            else if (Grilleapp.GAI == 10)
            {
                //Check Rail - where an interior min DLO of 3/4 needs to be impacted on top of exterior 1/2 min DLO
                if (strBarSize.Contains("Profile"))
                {
                    JoineryI.MaxDLODistance = 68;
                }
                else
                {
                    JoineryI.MaxDLODistance = 48;
                }
            }

          

            // Custom specify stays allowed for every glass type this pattern handles.
            JoineryI.CustomSpecifyValid = true;

            // The same 0.34375 value is used for all three surround offsets, all three surround
            // widths and both lightspeed offsets. Change the head offset and every one of them
            // follows.
            if (Grilleapp.GAI == 5)
            {
                //Transom
                JoineryI.SurroundSettings.HasSurround = true;
                JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO = .34375f;
                JoineryI.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
                JoineryI.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
                JoineryI.SurroundSettings.SurroundHeadWidth = JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
                JoineryI.SurroundSettings.SurroundSideWidth = JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
                JoineryI.SurroundSettings.SurroundSillWidth = JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
                //Lightspeed
                JoineryI.LightSpeedHeightOffset = JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
                JoineryI.LightSpeedWidthOffset = JoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
            }

            // Relabelling is done on every glass in the window each time joinery info is
            // requested. The Contains checks below stop the labels from growing on repeat calls.
            foreach (Glass g in glass)
            {

                g.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";
                g.Questions["Grille Division Type"].Answers["Custom Specify"].DisplayName = "Specify Division & Bar Placement";
              




                string strDebugOnly = "Debug Only: ";

                Question qNumber;
                qNumber = g.Questions["Number of Lites"];
                if (qNumber != null)
                {
                    // The prefix is added only once, so repeated runs leave the label unchanged.
                    // Locking is applied every time.
                    if (!(qNumber.DisplayName.Contains(strDebugOnly)))
                    {
                        qNumber.DisplayName = strDebugOnly + qNumber.DisplayName;

                    }
                    qNumber.Locked = true;
                    qNumber.CommonLocked = CommonLock.Locked;
                }
                qNumber = g.Questions["Number of Rectangle Lites"];
                if (qNumber != null)
                {
                    if (!(qNumber.DisplayName.Contains(strDebugOnly)))
                    {
                        qNumber.DisplayName = strDebugOnly + qNumber.DisplayName;

                    }
                    qNumber.Locked = true;
                    qNumber.CommonLocked = CommonLock.Locked;
                }
                qNumber = g.Questions["Number of Radius Lites"];
                if (qNumber != null)
                {
                    if (!(qNumber.DisplayName.Contains(strDebugOnly)))
                    {
                        qNumber.DisplayName = strDebugOnly + qNumber.DisplayName;

                    }
                    qNumber.Locked = true;
                    qNumber.CommonLocked = CommonLock.Locked;
                }
                foreach (Question q in g.Questions)
                {

                    // Any question whose backend name contains "Applied" is treated as the bar
                    // choice. Its "Yes" answer comes to mean the second bar size and its "No"
                    // answer the main bar size.
                    if (q.BackendName.Contains("Applied"))
                    {


                        string strPrefix;

                        // The glass description is looked up for each matching question, and it
                        // also receives this.JoineryI by reference. That is the instance field,
                        // not the local JoineryI this method returns.
                        strPrefix = GetGlassDescription(g, window.glass, window, ref this.JoineryI);
                        // The prefix is skipped when it is already in the label, which keeps
                        // repeat calls from stacking it.
                        if (strPrefix != null && strPrefix != "" && !(q.DisplayName.Contains(strPrefix)))
                        {
                            q.DisplayName = strPrefix + " " + q.DisplayName;
                        }
                        // The rename runs every time. Once "Applied" has been replaced it has no
                        // further effect.
                        q.DisplayName = q.DisplayName.Replace("Applied", "Bar");
                        // Unlocked so the user can choose between the two bar sizes, while the
                        // lite-count questions above stay locked.
                        q.Locked = false;
                        foreach (Answer a in q.Answers)
                        {
                            if (a.BackendName == "Yes")
                            {
                                a.DisplayName = strSecondBarSize;
                                // A "Custom" backend value is not a size, so the typed custom size
                                // is shown in its place.
                                if (a.DisplayName == "Custom")
                                {
                                    a.DisplayName = strCustomSecondBarSize;
                                }
                                // The Order values 10 and 20 put the main bar size before the
                                // second bar size.
                                a.Order = 20;
                                // Both the question and its current answer are tested, because
                                // either can be null before the help image is copied.
                                if (Grilleapp.Questions["Second Bar Size"] != null)
                                {
                                    if (Grilleapp.Questions["Second Bar Size"].CurrentAnswer != null)
                                    {
                                        a.HelpImage = Grilleapp.Questions["Second Bar Size"].CurrentAnswer.HelpImage;
                                    }
                                }
                                
                            }
                            else if (a.BackendName == "No")
                            {
                                a.DisplayName = strBarSize;
                                if (a.DisplayName == "Custom")
                                {
                                    a.DisplayName = strCustomBarSize;
                                }
                                a.Order = 10;
                                if (Grilleapp.Questions["Bar Size"] != null && Grilleapp.Questions["Bar Size"].CurrentAnswer != null)
                                {
                                    a.HelpImage = Grilleapp.Questions["Bar Size"].CurrentAnswer.HelpImage;
                                }

                            }


                        }


                    }

                }
            }

            // Only a real second bar size, neither "None" nor empty, turns on the per-bar check
            // rail, with its thickness taken from the chosen size.
            if (!(strSecondBarSize == "None") && !(strSecondBarSize == ""))
            {
                float SBarThickness;
                SBarThickness = Grilleapp.Questions["Second Bar Size"].CurrentFloatValue;
                // For "Custom", the float on the second bar question is not a thickness, so the
                // custom size question supplies it.
                if (strSecondBarSize == "Custom")
                {
                    SBarThickness = Grilleapp.Questions["Custom Second Bar Size"].CurrentFloatValue;
                }
                // SelectperBar makes each check rail stop at the bar ends rather than run across
                // the sash.
                JoineryI.CheckRailSetup = CheckRailSetups.SelectperBar;
                JoineryI.CraftsmanCheckRailThickness = SBarThickness;
                JoineryI.CraftsmanCheckRail = true;
            }

          



            return JoineryI;

        }
        private void ValidateGAIandGlass(ref bool[] Valid)
        {
           

      


        }
          /// <summary>
          /// Defaults: 4 wide by 4 high, and every "Applied" bar question set to "No", which means
          /// the main bar size.
          /// </summary>
          private void SetCompanyDefaults(Glass oGlass)
        {
            
            // By default sets the number of lites to 4x4
         
            oGlass.Questions["Number Wide"].CurrentAnswer = oGlass.Questions["Number Wide"].Answers["4"];
            oGlass.Questions["Number High"].CurrentAnswer = oGlass.Questions["Number High"].Answers["4"];


            foreach (Question q in oGlass.Questions)
            {
                if (q.BackendName.Contains("Applied"))
                {
                    // The loop does not break, so if several answers carried the "No" backend
                    // name, the last one would win.
                    foreach (Answer a in q.Answers)
                    {
                        //Set to "No"
                        if (a.BackendName == "No")
                        {
                            q.CurrentAnswer = a;

                        }
                    }
                }
            }

        }

        //Called after all Glass have been brought into the window - 
        //1. Once at the very end of CustomValidate - window load or regeneration
        //2. When Glass have been ordered here - otherwise event flow does not respond to returning from ReorderGlass()
        private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
        {
            


            // Returns null, so the caller receives no reorder result from this method.
            object ReturnValue = default(object);
       
           

   
            return ReturnValue;

        }
       
        //called from OnCustomPrepareGlassForDrawing before each segment is converted from 2D to 3D
        private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
        {

            object CustomizePreviousBars = default(object);


            return CustomizePreviousBars;


        }

        /// <summary>
        /// Returns null, and the passed limits are not used.
        /// </summary>
        private object GetCompanyMinMaximums(Glass oGlass, float sMinWide, float sMaxWide, float sMinHigh, float sMaxHigh)
        {



            return null;
        }

        //This function is called whenever a question is changed in any window (not grille question)
        //if the question was disabled because of a sash range issue then if the sash range is changed
        // this function would not be called (unless the questions was changed to a different answer)
        //so any custom logic that needs to be changed if the sash range is changed has to be handled here.
        private object CustomerSpecificQuestionChangeLogic(Question changedquestion, Question origquestion)
        {
            return null;
        }

        /// <summary>
        /// Returns "" when the window or the question group is missing, so callers cannot tell a
        /// missing question from an empty answer.
        /// </summary>
        public string GetQuestionCurrentBackEndValue(AWindow oW, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
        {
            if (oW != null)
            {
                QuestionGroup oQG = oW.QuestionGroups[strQG];
                if (oQG != null)
                {
                    Question oQ = oQG.Questions[strQ];
                    return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
                }
            }
            return "";
        }

        public string GetQuestionCurrentBackEndValue(VSAWrapping oWrap, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
        {
            if (oWrap != null)
            {
                QuestionGroup oQG = oWrap.QuestionGroups[strQG];
                if (oQG != null)
                {
                    Question oQ = oQG.Questions[strQ];
                    return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
                }
            }
            return "";
        }

        public string GetQuestionCurrentBackEndValue(AGrilleApp oGrilleApp, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
        {
            // A grille app with no questions returns "" without any lookup.
            if (oGrilleApp != null && oGrilleApp.Questions.Count > 0)
            {
                Question oQ = oGrilleApp.Questions[strQ];
                return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
            }
            return "";
        }

        /// <summary>
        /// The current answer is checked for visibility first, so the backend name read here may
        /// come from a replacement answer.
        /// </summary>
        public string GetQuestionCurrentBackEndValue(Question oQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
        {
            if (oQ != null)
            {
                // This can change CurrentAnswer as a side effect before the name is read.
                ValidateCurrentAnswer2(oQ);
                strStringValue = oQ.CurrentAnswerBackendName;
                if (bCheckVisiblity)
                {
                    // The question counts as shown if it is visible itself or if common logic
                    // marks it visible.
                    if (oQ.Visible || oQ.CommonLogicValue == CommonLogicValues.Visible)
                    {
                        return strStringValue;
                    }
                }
                else
                {
                    return strStringValue;
                }
            }
            // "" is returned for a null question and for a hidden one when visibility is checked.
            // strStringValue still holds the real answer when the question was hidden.
            return "";
        }

        //if the current answer is hidden, the first visible answer becomes the current one
        private void ValidateCurrentAnswer2(Question oQ)
        {
            foreach (Answer a in oQ.Answers)
            {
                // An answer matches by reference when a current answer is set, otherwise by string
                // value, with null string values treated as "". Only the first match is examined,
                // because the method returns after it.
                if (oQ.CurrentAnswer != null ? oQ.CurrentAnswer == a : (oQ.CurrentStringValue ?? "") == (a.StringValue ?? ""))
                {
                    if (!a.Visible)
                    {
                        // When no answer is visible, the current answer is left unchanged.
                        foreach (Answer b in oQ.Answers)
                        {
                            if (b.Visible)
                            {
                                oQ.CurrentAnswer = b;
                                break;
                            }
                        }
                    }
                    return;
                }
            }
        }

        /// <summary>
        /// Holds one bar's index, its thickness and its position.
        /// </summary>
        private class BarToThickness
        {
            public int BarNum;
            public float BarThickness;
            public float BarLocation;
        }

        public enum CenterValidTypes
        {

            /// <summary>
            /// Always ,regardless of the other dimensions
            /// </summary>
            Always = 1,
            /// <summary>
            /// Is Valid only if both widths and highs are not valid
            /// </summary>
            Only_When_Both_are_Not = 5
        }
        public enum CustomSpecifyDirections
        {
            /// <summary>
            /// Left to Right & Bottom to Top only
            /// </summary>
            LeftToRight_BottomToTop_Only = 0,
            /// <summary>
            /// Left to Right & Top to Bottom only
            /// </summary>
            LeftToRight_TopToBottom_Only = 1,
            /// <summary>
            /// Both Directions
            /// </summary>
            All = 2
        }
        /// <summary>
        /// Structure containing Joinery Info.  These are what effect PPV division and Digi approved drawing construction.  To ensure that a quote and drawing are in sync, the info must be set based on user answer
        ///Shared to copies of the GP, so really only good to pass info
        /// </summary>
        public struct JoineryInfo
        {
            /// <summary>
            ///  Field containing if all Daylights are the same size or not.  GP5 has no use for this but is left here if future GP will need it.
            /// </summary>
            public bool AllDOsSame;
            /// <summary>
            /// Field which controls whether standard subdivision should be applied or custom subdivision.
            /// As of 2/28/2006, actually no longer used by Standard subdividison.  Set standardprairieoption instead.
            /// </summary>
            public bool DoSizing;
            /// <summary>
            /// Field which controls whether standard subdivison should look like Prairie or Perimeter design.  Does nothing to Custom subdivision.  Set to StandardPrairieOption.Perimeter to turn off checkrails
            /// </summary>
            public StandardPrairieOptions StandardType;
            /// <summary>
            /// Field which controls whether standard subdivision should take Daylight Openings of Lites in consideration of resize.  Not used for Custom Specification
            /// </summary>
            public DivisionType DivisionType;
            /// <summary>
            /// Field which controls whether standard subdivision should use an glass, The frame or the daylight opening as a starting point for subdivison,
            /// also used by digitizer for segments for ladder type constructions.
            /// </summary>
            public DivisionStartPointEnum DivisionStartPoint;
            /// <summary>
            /// Field which controls whether standard subdivision for octagon should move daylight openings to fit the corners, or if three divisions should start at Daylight opening to the corners
            /// (based on entity and company).
            /// </summary>
            public OctagonDivisionType OctagonDivision;
            /// <summary>
            /// Field which controls the size of the internal bars for equal sizing, for radius segments.
            /// </summary>
            public float EqualDivisionBarThickness;
            /// <summary>
            /// Field which controls the size of the internal bars for prairie style layout and ladder type constructions.
            /// </summary>
            public float InternalBarThickness;
            /// <summary>
            /// Field which controls the size of the internal bars for prairie style layout and ladder type constructions based on the exterior grille being wider then the sash interior opening.
            /// Normally 7/8 Profile
            /// if = 0, use InternalBarThickness
            /// </summary>
            public float InternalBarThickness_WideCheckRail;
            /// <summary>
            /// Field which controls whether Internal spacer is applied?  If so, than the glass unit is being drawn to the center of the spacer.  Only used in subdivison.
            /// </summary>
            public bool InternalDrawn2InsideSpacer;
            /// <summary>
            /// Field which controls the offset from daylight opening or glass edge an internal spacer will be applied at.  Only used in subdvison
            /// </summary>
            public float InternalInsideSpacerOffset;
            /// <summary>
            /// Field which controls if the Internal Spacer position.  either daylight opening or glass edge.
            /// </summary>
            public InternalStartPointEnum InternalSpacerOffsetPoint;
            /// <summary>
            /// Structure which controls the Exterior Grilles Appearance/Construction, used to create Glass List for Glass profiling/pricing.
            ///ExteriorGrilles.DrawGrilleBars = false for Cottage for example.
            ///Interior grilles are not checked at this time, but would need check for drawgrillebars=true before using the interiorgrilles.
            /// </summary>
            public baseGrilleStructure ExteriorGrilles;

            /// <summary>
            /// Structure which controls the Interior Grilles Appearance/Construction, used to create Glass List for Glass profiling/pricing.
            ///interiorgrilles is not currently used externally to the GP.
            /// </summary>
            public baseGrilleStructure InteriorGrilles;

            /// <summary>
            /// Structure which controls the internal grilles group ie checkrail/ladder bars appearance/construction, used to for glass profiling/pricing.
            /// </summary>
            public baseGrilleStructure InternalGrilles;
            /// <summary>
            /// Field which controls if InternalBarThickness Checkrail should be drawn on glass as a checkrail.  Resize subdivison and digi construction
            /// does not look at the bar being a checkrail.  Just the thickness
            /// </summary>
            public bool CraftsmanCheckRail;
            /// <summary>
            /// Field which controls the thickness of any checkrail being applied by GP.
            /// </summary>
            public float CraftsmanCheckRailThickness;
            /// <summary>
            /// Field which controls where interior checkrail should be applied only if craftsman check rail is true.
            /// </summary>
            public CheckRailSetups CheckRailSetup;
            /// <summary>
            /// GP dependent, But if prairie style, then where the checkrail starts as a percentage of the D.O.  NA otherwise
            /// </summary>
            public float CraftsmanCheckRailThickness_ForDivision;
            /// <summary>
            /// Field which controls the style of ladder type contructions.  Has nothing to do with the checkrail.
            /// </summary>
            public LadderType LadderType;
            /// <summary>
            /// Field which controls the standard pattern to use in ladder type construction (had frank, empress, and flw)
            /// </summary>
            public FLWType FrankType;
            /// <summary>
            /// Field which controls the minimum subdivison size for standard prairie style/revised craftsman divisions.
            /// Only under nessecity should you override this field.
            /// </summary>
            public float Prairie_Craftsman_Size;
            /// <summary>
            /// Field which controls the maximum checkrail size, skipped if too big, so GP needs to know how much extra space there is for checkrails destined for ladders
            /// </summary>
            public float StandardCheckrailSpace;
            /// <summary>
            /// Field which controls where GP will start and end standard prairie subdivison
            /// </summary>
            public Prairie_Craftsman_StartEndPoints Prairie_Craftsman_StartEndPoint;
            /// <summary>
            /// > 3 if Craftsman Middle is needed.  Middle: has an vertical or horizontal line up the middle (width/2), revised craftsman in windows and double hung, the middle bar is craftsman.
            /// </summary>
            public bool CraftsmanMiddle;
            /// <summary>
            /// Field which controls whether standard prarie will use the daylight opening or the number of lites to get proper measurement?
            /// </summary>
            public WideHighReference NumberWideReference;

            /// <summary>
            /// Field which controls whether standard prarie will use the daylight opening or the number of lites to get proper measurement?
            /// </summary>
            public WideHighReference NumberHighReference;
            /// <summary>
            /// Field which controls offset from daylight opening of the top of window the lightspeed hardware will installed at.
            /// </summary>
            public float LightSpeedHeightOffset;
            /// <summary>
            /// field which controls offset from daylight opening on side of window the lightspeed hardware will be installed at.
            /// </summary>
            public float LightSpeedWidthOffset;
            /// <summary>
            /// Field which controls if GP wants a surround at the specified positions from daylight opening.
            /// </summary>
            public SurroundSettings SurroundSettings;
            /// <summary>
            /// Field which controls if full custom specification is valid.  If this is false then full custom specification will never be allowed
            ///even if daylight openings are not even regardless of company setting.
            /// </summary>
            public bool CustomSpecifyValid;
            /// <summary>
            /// Field which controls if GP will always use custom specification.
            /// </summary>
            public bool AlwaysUseCustomSpecify;
            /// <summary>
            /// Field which controls if custom specify will round values when applied
            /// </summary>
            public RoundEnum CustomSpecifyRounding;
            /// <summary>
            /// Field which specifies in which directions custom specification are applicable?
            /// </summary>
            public CustomSpecifyDirections CustomSpecifyDirectionApplicable;
            /// <summary>
            /// Field which controls if custom specification can be used for a perfectly center application regardless of width or height.
            /// </summary>
            public CenterValidTypes CenterValid;
            /// <summary>
            /// Field which controls if GP should reorder Glass based on set logic
            /// </summary>
            public bool ReorderGlass;
            /// <summary>
            /// Field which control if GP should show corner DLO bars ie daylight openings, should only be off for specs which have a FMBO awning windows.
            /// </summary>
            public bool ShowCornerDLO;
            /// <summary>
            /// Field which controls if GP should check for valid ratios in standard prairie corners ie minimumprairiecraftsmansize must fit when validating in corners.
            /// </summary>
            public bool ValidateCorner;
            /// <summary>
            /// This represents the smallest prairie size available in standard prairie format. If prairie size is smaller.,
            /// The GP should not resize the entity.
            /// </summary>
            public float MinPrairieCraftsmanSize;
            /// <summary>
            /// This represents the smallest center horizontal daylight opening size available as a standard prairie format or from window limitations.
            /// </summary>
            public float MinCenterHorizontalDLO;
            /// <summary>
            /// This represents the smallest center vertical daylight opening size available.
            /// </summary>
            public float MinCenterVerticalDLO;
            /// <summary>
            /// This represents the Minimumspacing which needs to be between grille bars, used to determine pattern and divisions
            /// </summary>
            public float MinGrilleBarSpacing;
            /// <summary>
            /// Minimum Distance between DOs - PPV will not divide a glass into bars beyond this
            /// </summary>
            public float MinDLODistance;
            /// <summary>
            /// Maximum DLO size - PPV will divide a glass into bars beyond this ignoring number of bars
            /// </summary>
            public float MaxDLODistance;
            /// <summary>
            /// This represents how PPV will distribute the glass when oversized for 7/8 using the Maximum Grille space
            /// </summary>
            public float MaxGrilleBarSpacingLimitationValue;
            /// <summary>
            /// controls if GP should round the bar locations to the glass edge.  ie if glass is 24.999 and a standard prairie pattern is used
            /// the digitizer needs either an exact location or within a tolerance to make note that the location is at the glass.
            /// </summary>
            public bool RoundBarXLocationsfromGlass;
            /// <summary>
            /// same type of tolerance as the GP5.RoundXLocationsfromGlas, but deals with the YLocations
            /// </summary>
            public bool RoundBarYLocationsfromGlass;
            /// <summary>
            /// this represents the amount the GP5 can offset from an X or Y location from the glass edge an make a true statement.
            /// </summary>
            public float RoundBarLocationsTolerance;
            /// <summary>
            /// This controls if corner daylight openings should be rounded and if so, what type of tolerance/rounding should a value be brought to if it is close to the Default value.
            /// </summary>
            public RoundTypes RoundCornerDLO;
            /// <summary>
            /// This controls the tolerance the GP should snap the corner DLOs too
            /// </summary>
            public float RoundCornerDLOTol;
            /// <summary>
            /// This controls if the perimeter validation should consider the grille/checkrails in the sash as an obstruction and should not divide by the daylight openings.
            ///Basically, if the window is equal daylights, and the checkrail isnt spliting the D.O. Perimeter valid, if the checkrail is causing the D.O. to change, or the
            ///window is not equal daylights, no other constraints will override perimeterValid.
            /// </summary>
            public bool PerimeterValid;
            /// <summary>
            /// Structure which controls if there is a TDL Lite in the window.
            /// </summary>
            public TDLSettingsStructure TDLSettings;

            /// <summary>
            /// 2/22/2007: Added to account for a-symetric check rails, primarily used for drawing marker only (fieldwiring)
            /// </summary>
            public float CheckrailThickness;
            /// <summary>
            /// 2/22/2007: Added to account for a-symetric check rails, primarily used for drawing marker only (fieldwiring)
            ///used in cases like doublehung where lineal of glass under the checkrail should not be included in computation
            /// </summary>
            public bool HasCheckrail;

            /// <summary>
            /// same as InternalBarThickness unless hasCheckRail is true, where the size will be the thickness of the checkrail in.
            /// </summary>
            public float InternalBarThickness_Checkrail;
            /// <summary>
            /// used to check if dlos less then 0 are allowed.  For headjamb glass types, some companies allow a seam.
            /// </summary>
            public bool CustomSpecifyAllowZeroDLO;
        }



        /// <summary>
        /// This set of 2 structures contains the grille info which mimics the glass lists from window, the main difference being that the glass list holds
        /// and starts at the glass, these structures will to the center daylight, outside glass,frame, or actual daylight size.
        /// </summary>
        public struct baseGrilleStructure
        {
            //this controls if this glass group should be drawn in solidworks, as a group, be on the floorplan for pricing if a zero value, and gp5 drawing
            public bool DrawGrilleBars;
            //this is the bar thickness, if zero and the drawgrillebars is true, the glass will not be on the profiling list in solidworks or the drawings in gp5or window specs
            public float BarThickness;
            //for prairie style checkrail construciton, checkrailbarthickness is all the way around the glass, bar thickness in center area
            public float CheckRailBarThickness;
            //this is used in solidworks for perimeter valids so the dlo is larger then the diamond grid size, lets the pricing to be more precise
            public bool DrawToCutLength;
            //this is used for surrounds, inset to center of bar, or any additional coping, ie frame, double delta cleaning, etc.
            public float CopingOffset;
            //this refines the copingoffset and gives a copingoffset on a single side
            public float CopingOffsetSide;
            //this refines the copingoffset and gives a copingoffset on a single side
            public float CopingOffsetSill;
            //this refines the copingoffset and gives a copingoffset on a single side
            public float CopingOffsetHead;
            //this controls at which of 3 start points the the drawing should start.   glass, daylightopening, or frame.
            public DivisionStartPointEnum CopingStartPoint;
            //this is a reference to the top level glass created from the window object, it should be used often in gp5 so the dimensions and segment construction all match
            public Glass Glass;
            //an alternative glass list which can be manipulated or drawn, the visible items can be found
            //by items.visible always true, or items.dodraw.
            //this does mean that out of up to 3 glasses which can be on a single window obj only the fist is filled out
            //Digitizer needs to account for this
            public GrilleBarList GBList;
            //Structure which hold Surround Settings at each frame independantly, it is complicated
            ////Also includes parapet wall information for cottage
            public SurroundSettings SurroundSettings;

        }
        /// <summary>
        /// structure which contains the surround dimensions at each frame.
        /// </summary>
        public struct SurroundSettings
        {
            //controls if GP will be creating the surround bars on this glass list
            public bool HasSurround;
            /// <summary>
            /// the y distance offset between the daylight opening and where the surround bar will be drawn
            /// </summary>
            public float SurroundSillOffsetfromDLO;
            /// <summary>
            /// controls the same as sillOffset except its at the actual side, the head/sill must only include the daylight and should not be created
            /// </summary>
            public float SurroundSideOffsetfromDLO;
            /// <summary>
            /// controls the same as sillOffset except its at the actual head, the sill/side must only include the daylight and should not be created
            /// </summary>
            public float SurroundHeadOffsetfromDLO;
            /// <summary>
            /// the y distance of the surround bar, if Zero, and SurroundSillOffsetFromDLO is Nonzero, then no surround bar should be created, because what is the point.
            /// </summary>
            public float SurroundSillWidth;
            /// <summary>
            /// controls the same as sillwidth except its at the actual side, the head/sill must only include the daylight and should not be created
            /// </summary>
            public float SurroundSideWidth;
            /// <summary>
            /// controls the same as sillwidth except its at the actual head, the sill/side must only include the daylight and should not be created
            /// </summary>
            public float SurroundHeadWidth;
            /// <summary>
            /// if framethickness is non zero, this should be to the external edge of the bar, Basically, is the surround offset measured from the daylightopening.
            /// </summary>
            public DivisionStartPointEnum StartPoint;
        }
        /// <summary>
        /// A structure that contains all the variables desccribing the construction of the segment glass list.  these
        /// nodes and lists will be the basis for digitizer construction and field wiring
        /// </summary>
        public struct CompSegment
        {
            /// <summary>
            /// 04/26/2006: Organized list (directly from window) which control all the positions of dlos, glass, surrounds, for a single arc
            /// </summary>
            public SegmentList SegList;
            /// <summary>
            /// 04/26/2006:Iseg is an interface describing the absolute center line for constructing construction diagrams (CuttingListReport),
            ///individual piece lengths, and digital pastes from the optimization engine.
            /// </summary>
            public ISegment Seg;
            /// <summary>
            /// 04/26/2006: field which controls what arc the seg list represents, is it the sill, a side, or the head?
            /// </summary>
            public CSOrientation Orientation;
            /// <summary>
            /// 04/26/2006:  thius is the complete absolute list holding all the optimized segment lengths and numbers for GP5 and digitizer and the field wire needs these numbers
            /// before they can be creating the grilles/alumero lists.
            /// </summary>
            public LineSegment LineSeg;
            /// <summary>
            /// 04/26/2006: needed to work with radius segments, some numbers need to be saved for calculations
            /// </summary>
            public RadiusSegment RadSeg;
            /// <summary>
            /// 04/06/2006: the angle sill makes relative to the next segment
            ///if the value is zero and its nonterminut node 1 degree is used
            /// </summary>
            public double JoineryStartAngle;
            /// <summary>
            /// 04/06/2006: the angle the next segment makes relative to this segment
            ///if the value is zero and its nonterminus node 1degree is used.
            /// </summary>
            public double JoineryEndAngle;
            /// <summary>
            /// 04/06/2006: joinerystart and joineryend control this angle, if the values are zero, 1degree is used, if they are nonzero, and the terminus nodes also non zero.
            /// 0degree is used.  Controls the angle aluminum/vinyl extruders need to create the front face of a window frame.
            /// </summary>
            public double StartCutAngle;
            /// <summary>
            /// 04/06/2006: same except for the end side
            /// </summary>
            public double EndCutAngle;
            /// <summary>
            /// 04/6/2006: Lite Ordering StartPoint.
            /// </summary>
            public Point StartPoint;
            /// <summary>
            /// 04/06/2006: Lite Ordering End Point
            /// </summary>
            public Point EndPoint;
            /// <summary>
            /// 04/06/2006: Optimized length for field wire and paste.
            /// </summary>
            public double CompLength;
            /// <summary>
            /// 04/06/2006: specific to radius construction.
            /// </summary>
            public float OSRadius;
            /// <summary>
            /// 04/06/2006: specific to radius construction
            /// </summary>
            public float ISRadius;
            /// <summary>
            /// 04/06/2006: specific to radius construction, the angle to the next segoutside edge to this segoutside edge,ie max radiusabove
            /// </summary>
            public double RadiusStartAngle;
            /// <summary>
            /// 04/06/2006: specific to radius construction, the angle to the next segoutside edge to this segoutside edge,ie max radiusabove
            /// </summary>
            public double RadiusEndAngle;
            /// <summary>
            /// 04/06/2006: specific to radius construction, the angle to the next segoutside edge to this segoutside edge,ie max radiusabove
            /// </summary>
            public double RadiusSweepAngle;
            /// <summary>
            /// 04/06/2006: Controls the overall width of the window from des glass edge to des glass edge when viewed from the front.
            /// </summary>
            public float OAWidth;
            /// <summary>
            /// 04/06/2006: Controls the overall height of the window from node to node when viewed from the front
            /// </summary>
            public float OAHeight;
            /// <summary>
            /// 04/06/2006: the x reference point about which the arc rotates when glass is stood up
            /// </summary>
            public float OAStartX;
            /// <summary>
            /// 04/06/2006: the y reference point about which the arc rotates when glass is stood up
            /// </summary>
            public float OAStartY;
            /// <summary>
            /// 04/06/2006: a rectangle bounding area, now only for eyebrows..
            /// </summary>
            public RadiusBox RadiusBox;
        }
        public struct RadiusBox
        {
            public Point StartPoint;
            public Point EndPoint;
        }
        /// <summary>
        /// Struct containing computed network values for sill, head and side calculations
        /// 
        /// basically all the values that need to be saved to create the cuttinglistreport, and construction properties
        /// </summary>
        public struct CompSettings
        {
            /// <summary>
            /// The O and T suffixes stand for paired values for each side of the frame. Left and
            /// right are kept apart from the generic side value.
            /// </summary>
            public float SillO;
            public float SideO;
            public float LeftSideO;
            public float RightSideO;
            public float HeadO;
            public float SillT;
            public float SideT;
            public float LeftSideT;
            public float RightSideT;
            public float HeadT;
            public ConstructionType RectSill;
            public ConstructionType RectHead;
            public ConstructionType PolyPointHead;
            public ConstructionType PolyPointSill;
            public ConstructionType PolyTrapSSide;
            public ConstructionType PolyTrapTSide;
            public ConstructionType PolyClipHead;
            public ConstructionType PolyParaSill;
            public ConstructionType PolyParaHead;
            public ConstructionType RadSill;
            public ConstructionType RadEyeSill;
            public ConstructionType RadQEyeTSide;
            public ConstructionType RadExtEyeSide;
            public ConstructionType RadGothicHead;
        }
        public struct AnswerStructure
        {
            public string Name;
            public bool Visible;
            public float FloatValue;
        };
        public struct QuestionStructure
        {
            public string Name;
            public QuestionTypes QuestionType;
            public bool Visible;
            public ArrayList Answers;
        }
        public enum StandardPrairieOptions
        {
            /// <summary>
            /// Prairie Styling - has checkrails and proper spacings
            /// </summary>
            Prairie = 0,
            /// <summary>
            /// Perimeter- A boring Look - unless ladder construction.
            /// </summary>
            Perimeter = 1
        }
        public enum ConstructionType
        {
            /// <summary>
            /// Seems pretty straight forward
            /// </summary>
            Miter = 0,
            /// <summary>
            /// When a segment is going on top of a 180 seg
            /// </summary>
            LapSillThrough = 1,
            /// <summary>
            /// When a segment is going on top of a 180 seg
            /// </summary>
            LapHeadThrough = 2,
            /// <summary>
            /// When a segment is going on top of a 180 seg
            /// </summary>
            LapSideThrough = 3
        }

        public enum CSOrientation
        {
            /// <summary>
            /// No orientation
            /// </summary>
            None = 0,
            /// <summary>
            /// Seg simulates a sill
            /// </summary>
            Sill = 1,
            /// <summary>
            /// Seg simulates a left side
            /// </summary>
            LeftSide = 2,
            /// <summary>
            /// Seg simulates a head
            /// </summary>
            Head = 3,
            /// <summary>
            /// Seg simulates a right side
            /// </summary>
            RightSide = 4,
            /// <summary>
            /// Seg simulates a left step hip
            /// </summary>
            LeftStepHead = 5,
            /// <summary>
            /// Seg simulates a right step hip
            /// </summary>
            RightStepHead = 6,
            /// <summary>
            /// Seg simulates an octagon head
            /// </summary>
            OctagonHead = 7,
        }

        /// <summary>
        /// The numbering is not sequential: Glass is 0 and Daylight_Opening is 5. Compare by name,
        /// not by order.
        /// </summary>
        public enum InternalStartPointEnum
        {
            /// <summary>
            /// start from dlos for internal spacer offsets, making concentric checkrails
            /// </summary>
            Daylight_Opening = 5,
            /// <summary>
            ///  Start from actual glass to apply an internal spacer.
            ///Since its applied internally, it still must remain concentric
            /// </summary>
            Glass = 0
        }
        /// <summary>
        /// controls where the water jet will extend to, Daylight opening, item (glass) or frame.
        /// </summary>
        public enum DivisionStartPointEnum
        {
            /// <summary>
            /// Start from Daylight Opening
            /// </summary>
            Daylight_Opening = 0,
            /// <summary>
            /// Start from outside Edge of glass unit
            /// </summary>
            Glass = 1,
            /// <summary>
            /// Start from outside Edge of frame unit
            /// </summary>
            Frame = 5
        }
        /// <summary>
        /// Controls which type of prairie style checkrail to apply in standard division.  It should be nice and even all over if this type
        /// is set correctly, otherwise the checkrail sizes in corners will larger then in centers.
        /// </summary>
        public enum DivisionType
        {
            /// <summary>
            ///  Down Clear Openings/Dlos are evenly spaced in resized/subdivided entities
            /// </summary>
            Equal_Daylights = 0,
            /// <summary>
            /// The bar center lines are evenly spaced.  As a result the dlos all vary slightly when divided.
            /// </summary>
            Equal_CenterLines = 1,
            /// <summary>
            /// Field which controls which the subdivsion style start and end points.  Prairie subdivison is from center of bar to center of bar
            /// revised craftsman division is daylight opening to daylight opening.  Generally this is only ISS entities.  See internal start point
            /// for more info.
            /// </summary>
            Prairie = 2
        }
        public enum CheckRailSetups
        {
            /// <summary>
            /// When Checkrails are applied, they can continue across the sash openings.
            /// </summary>
            Horizontal = 0,
            /// <summary>
            /// When the different checkrails are applied, they must come to the bar ends, ie scalloped or split bar
            /// </summary>
            SelectperBar = 1
        }
        /// <summary>
        /// Field which controls the type of divison the standard subdivision wants on octagons -
        /// do 3 divisions, or adjust daylight openings, the percentage ratio the daylights make up.
        /// </summary>
        public enum OctagonDivisionType
        {
            /// <summary>
            /// Divsion Type should be applied from horizontal too
            /// </summary>
            FollowDivisionType = 0,
            /// <summary>
            /// ignore divisontype and go three horizontal divisions to corners
            /// </summary>
            ThreeDivsionToCorners = 1,
            /// <summary>
            /// Do divisions from corners to horizontal, adjust daylights at corners
            /// </summary>
            DivisionFromCorners = 2
        }
        public enum Prairie_Craftsman_StartEndPoints
        {
            /// <summary>
            /// Subdivison start and end points should be derived from center of bar on outside edges
            /// </summary>
            OutsideUnit_CenterOfBar = 0,
            /// <summary>
            /// Subdivison start and end points should be derived from daylight opening
            /// </summary>
            DaylightOpening_DaylightOpening = 5,
            /// <summary>
            /// Subdivison start and end points should be derived from daylight opening to center of Bar
            /// </summary>
            DaylightOpening_CenterOfBar = 10,
            /// <summary>
            /// Subdivison start and end points should be derived from actual glass edge to center of (original) bar
            /// </summary>
            ActualGlass_CenterOfBar = 15, //revised craftsman Flanker
            /// <summary>
            /// Subdivison start and end points should be derived from actual glass edge to center of
            ///daylight opening
            /// </summary>
            ActualGlass_DaylightOpening = 20, 
            /// <summary>
            ///Subdivison start and end points should be derived from center of D.O. to center of Bar
            ///Check Rail in this case is actually scalloped, GP does not draw it, blocks subdivision
            /// </summary>
            DaylightOpening_TopOfBar = 25
        }
        /// <summary>
        /// Controls what dlo tolerances we should round to if close to 0
        /// </summary>
        public enum RoundTypes
        {
            /// <summary>
            /// dlo rounding disabled, or company should use default setting
            /// </summary>
            None = 0,

            /// <summary>
            /// Custom Specify relies on both sides matching in order to place the corner bar properly.
            /// current tolerance for a debug window is .0625"
            /// this is perhaps currently the most basic but actually the best for custom windows so that numbers dont get thrown off either way.
            /// </summary>
            DecimalPlaces = 5,
            /// <summary>
            /// Values are rounded based on an incremented or decremented amount dependant on their size.
            /// Currently 1/16'th,1/8'th,1/4'th,.1'th,1'th by comparison
            /// Description=Tolerance
            /// </summary>
            Tolerance = 10
        }
        public enum LadderType
        {
            /// <summary>
            /// The Traditional Ladder Construction - go to edge
            /// </summary>
            Ladder = 0,
            /// <summary>
            /// Doesnt Adjust the sill bar or ends
            /// </summary>
            TopOnly = 1, 
            /// <summary>
            /// Technically doesnt adjust the top, only adjusts bars between.
            /// </summary>
            Empress = 2,
            /// <summary>
            /// 17,18,19,29 are patterns used in FLW with checkrails on outtake, interior styling
            /// </summary>
            Frank = 3, 
            /// <summary>
            /// Reverses the checkrail locations
            /// </summary>
            Inverted = 4,             
            /// <summary>
            /// Values 5 to 7 have no description in the shown code, so keep their numbers stable if
            /// other code stores them.
            /// </summary>
            UpperSashPrairie = 5,
            NewEngland = 6,
            TopOnly_Prairie = 7
        }
        /// <summary>
        /// Controls the type of pattern the frank/flw construction is duplicating.  A 13 will always have a split bar option.
        /// there are some rare instances in 14.
        /// </summary>
        public enum FLWType
        {
            LitePattern13 = 1,
            LitePattern14 = 2
        }
        /// <summary>
        /// The LadderCount field has the same name as the struct's usual variable, so qualify it to
        /// avoid confusion.
        /// </summary>
        public struct LadderSegs  
        {
            public int LadderCount;
            public int Head;
            public int LeftSide;
            public int RightSide;
            public int Sill;
        }
        /// <summary>
        /// Structure which Controls if TDL Glass are being included in the window.  If they exist, else the flags are false.
        /// </summary>
        public struct TDLSettingsStructure
        {
            /// <summary>
            /// TDL Glass type exists in window
            /// </summary>
            public bool HasTDLGlass;
            /// <summary>
            /// the Offset from Glass Edge.
            /// </summary>
            public float TDLGlassOffsetfromGlass;
            /// <summary>
            /// The Offset from the Midpoint of the grille in the lite.  TDL Glass should always be a matching pair.
            /// </summary>
            public float TDLGlassOffsetfromCLGrille;
        }

        public struct QtsQuestionList
        {
            /// <summary>
            /// 2/19/2007: New Standard construct for GrilleGenerators which process the Quotes/Optimization (Digitizer) This is a TDLOnly bool
            ///used to output the TDL segment Validity.
            /// </summary>
            public ArrayList alQTS;
        }
        /// <summary>
        /// Controls whether standard prairie uses the daylight opening or the number of bars as reference
        /// </summary>
        public enum WideHighReference
        {
            Daylight_Opening = 0,
            Number_Of_Bars = 1
        }
        /// <summary>
        /// Controls If Custom Specify Rounding is part of the Custom Specify Process or if all values should be overrided, or even
        ///restricted values should be rounded
        /// </summary>
        public enum RoundEnum
        {
            /// <summary>
            /// The integer values may be stored or compared, so do not renumber them.
            /// </summary>
            RoundAllValues = 0, //items retain their old rounding
            OnlyRoundUnchangedValues = 1, //some questions have an attached round, values which have not been changed will be set to their default rounding value.
            NoRound = 2 //no values have any affect on the rounding, start from company defaults.
}
    }
}
