/*
 * Hides the "Mull Group Notes" and "Mull Group Notes Add-on" questions in a wrapping's
 * Miscellaneous group unless the "Additional Mull Group Notes" answer is exactly "Yes". The
 * override runs the base filtering first, then builds a WrapInfo_WRF, whose constructor resolves
 * the group, the three questions and the current answer by name. Each hide is logged to the QA
 * script history only when the app config allows viewing that history and debug mode is on.
 */
namespace WeltaRia.PKLibrary
{
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;


    public class GeneratedScript_WrappingQuestionFiltering : GeneratedScript_WindowQuestionFiltering
    {

        public GeneratedScript_WrappingQuestionFiltering()
            : base()
        {
        }

    
        /// <summary>
        /// Runs after the base class filtering, so these hides apply on top of it; a null wrapping
        /// stops right after the base call.
        /// </summary>
        [global::WeltaRia.JitInPKCachingAttribute()]
        public override void WrappingQuestionFiltering(WeltaRia.AVSAWrapping SourceWrap)
        {
            base.WrappingQuestionFiltering(SourceWrap);
            if (SourceWrap == null)
            {
                return;
            }

            WeltaRia.AGrilleApp GrilleApp1 = null;
            // Both the late-bound config property and DebugMode must convert to true; the property
            // is resolved by name at run time, so a missing member throws here rather than at
            // compile time.
            var createHistory = Conversions.ToBoolean(NewLateBinding.LateGet(this.ParadigmPlusAppConfig, null, "CanViewQAScriptHistory", new object[0], null, null, null)) && Conversions.ToBoolean(this.DebugMode);

            var WRAP = SourceWrap;
            WeltaRia.AWindow WIN1 = null;
            if (WRAP.Windows.Count > 0)
            {
                WIN1 = SourceWrap.Windows[0];
            }

            WeltaRia.AWindowGroup WindowGroup1 = null;
            if (WIN1 != null)
            {
                GrilleApp1 = WIN1.Grilleapp;
                var eWindowSet1_ParentWindowset = WIN1.ParentWindowset;
                if (eWindowSet1_ParentWindowset != null)
                {
                    WindowGroup1 = eWindowSet1_ParentWindowset.ParentWindowGroup;
                }
            }

            var Wrap1 = new WrapInfo_WRF(WRAP);
            {
                var q = Wrap1;
                // This is a binary, case-sensitive comparison, so "yes" differs from "Yes" and
                // hides the notes. A null answer also hides them, because VB string comparison
                // treats null as empty; the answer stays null when the group or trigger question
                // is not found.
                var hide = Operators.CompareString(q.QV2_Miscellaneous_AdditionalMullGroupNotesAnswer, "Yes", false) != 0;
                if (hide)
                {
                    // Each target question is checked on its own, so one missing question does not
                    // stop the other from being hidden.
                    if (q.Q3_Miscellaneous_MullGroupNotes != null)
                    {
                        q.Q3_Miscellaneous_MullGroupNotes.Visible = false;
                        if (createHistory)
                        {
                            // The history entry is written only after the question has actually
                            // been hidden, and it carries the wrapping.
                            SharedLibrary.AddQAScriptHistory(27396, "Miscellaneous", "Mull Group Notes", "", SharedLibrary.QAHistoryActions.Hide, "", WRAP);
                        }
                    }
                    if (q.Q4_Miscellaneous_MullGroupNotesAddon != null)
                    {
                        q.Q4_Miscellaneous_MullGroupNotesAddon.Visible = false;
                        if (createHistory)
                        {
                            SharedLibrary.AddQAScriptHistory(27397, "Miscellaneous", "Mull Group Notes Add-on", "", SharedLibrary.QAHistoryActions.Hide, "", WRAP);
                        }
                    }
                }
            }
        }

        private class WindowInfo_WRF
        {
            public WeltaRia.AWindow oWindow;

            [global::WeltaRia.JitInPKCachingAttribute()]
            public WindowInfo_WRF(WeltaRia.AWindow oWindow)
            {
                this.oWindow = oWindow;
            }
        }

        private class GrilleAppInfo_WRF
        {
            public WeltaRia.AGrilleApp ga;

            [global::WeltaRia.JitInPKCachingAttribute()]
            public GrilleAppInfo_WRF(WeltaRia.AGrilleApp ga)
            {
                this.ga = ga;
            }
        }

        /// <summary>
        /// Holds a snapshot of one wrapping's Miscellaneous questions, filled once by the
        /// constructor. A null field means the wrapping, group or question was not available.
        /// </summary>
        private class WrapInfo_WRF
        {
            public WeltaRia.AVSAWrapping oWrap;
            public WeltaRia.QuestionGroup Group1_Miscellaneous;

            public WeltaRia.Question Q2_Miscellaneous_AdditionalMullGroupNotes;
            public string QV2_Miscellaneous_AdditionalMullGroupNotesAnswer;
            public WeltaRia.Question Q3_Miscellaneous_MullGroupNotes;
            public WeltaRia.Question Q4_Miscellaneous_MullGroupNotesAddon;

            
            [global::WeltaRia.JitInPKCachingAttribute()]
            private void InitQuestions1()
            {
                if (oWrap == null)
                {
                    return;
                }

                // Lookups are by display name. If the group is null, all three question fields
                // stay null.
                Group1_Miscellaneous = oWrap.QuestionGroups["Miscellaneous"];
                if (Group1_Miscellaneous != null)
                {
                    Q2_Miscellaneous_AdditionalMullGroupNotes = Group1_Miscellaneous.Questions["Additional Mull Group Notes"];
                    Q3_Miscellaneous_MullGroupNotes = Group1_Miscellaneous.Questions["Mull Group Notes"];
                    Q4_Miscellaneous_MullGroupNotesAddon = Group1_Miscellaneous.Questions["Mull Group Notes Add-on"];
                }
                // The answer is read once here, so later changes to the question are not seen
                // through this snapshot.
                if (Q2_Miscellaneous_AdditionalMullGroupNotes != null)
                {
                    QV2_Miscellaneous_AdditionalMullGroupNotesAnswer = Q2_Miscellaneous_AdditionalMullGroupNotes.CurrentAnswerBackendName;
                }
            }
            
            [global::WeltaRia.JitInPKCachingAttribute()]
            public WrapInfo_WRF(WeltaRia.AVSAWrapping oWrap)
            {
                this.oWrap = oWrap;
                this.InitQuestions1();
            }
        }

        private class WindowSetInfo_WRF
        {
            public WeltaRia.AWindowset windowSet;

            [global::WeltaRia.JitInPKCachingAttribute()]
            public WindowSetInfo_WRF(WeltaRia.AWindowset windowSet)
            {
                this.windowSet = windowSet;
            }
        }
    }
}
