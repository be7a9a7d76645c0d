using System.Collections.Generic;
using TormeVex;
using WeltaRia.PhysicalModel;

namespace WeltaRia
{
    /// <summary>
    /// One mull of a window group as the configurator's mull questions change it: the types,
    /// options and value answers it allows, its locks, its mirror (the mull at the mirrored place
    /// among its window set's vertical mulls), and the changes of its type, option, value and extra
    /// questions, reported to the PK library as the window set reports them.
    /// </summary>
    public class MullHelper
    {
        private readonly AWindowGroup windowGroup;
        private readonly AWindowset newlyStackedWS;

        /// <summary>The window set the mull divides; null for a mull of the window group, between window sets.</summary>
        private readonly AWindowset windowSet;

        public MullHelper(Mull mull, AWindowGroup WindowGroup, AWindowset NewlyStackedWS = null)
        {
            Mull = mull;
            windowGroup = WindowGroup;
            newlyStackedWS = NewlyStackedWS;
            windowSet = WindowGroup.WindowSets.Find(ws => ws.mulls.Contains(mull));
        }

        public Mull Mull { get; private set; }

        /// <summary>
        /// A mull is locked when its question is locked, or, when the stacking lock counts, when
        /// it is one of the window group's mulls, which join the stacked window sets.
        /// </summary>
        public static bool IsMullLocked(Mull mull, AWindowGroup WindowGroup, bool IgnoreStackingLock)
        {
            return mull.Locked || (!IgnoreStackingLock && WindowGroup.mulls.Contains(mull));
        }

        /// <summary>As the static one; the mulls that join the window set being stacked are not stacking-locked.</summary>
        public bool IsMullLocked(bool IgnoreStackingLock)
        {
            bool joinsNewlyStacked = newlyStackedWS != null && (Mull.LeftWindowSets.Contains(newlyStackedWS) || Mull.RightWindowSets.Contains(newlyStackedWS)
                || Mull.TopWindowSets.Contains(newlyStackedWS) || Mull.BottomWindowSets.Contains(newlyStackedWS));
            return IsMullLocked(Mull, windowGroup, IgnoreStackingLock || joinsNewlyStacked);
        }

        /// <summary>The types of the mull's visible value answers; the mull's own type when it has none.</summary>
        public MullTypeList GetAllowedMullTypes()
        {
            MullTypeList types = new MullTypeList();
            foreach (Answer answer in Mull.Answers)
            {
                MullAnswer mullAnswer = answer as MullAnswer;
                if (mullAnswer != null && mullAnswer.Visible && !types.Contains(mullAnswer.mullType))
                    types.Add(mullAnswer.mullType);
            }
            if (types.Count == 0)
                types.Add(Mull.MullType);
            return types;
        }

        /// <summary>The mull's visible options, in a list of their own.</summary>
        public List<MullOption> GetAllowedMullOptions()
        {
            return Mull.MullOptions == null ? new List<MullOption>() : Mull.MullOptions.FindAll(o => o.Visible);
        }

        /// <summary>The mull's visible answers of its type and, with an option selected, of that option.</summary>
        public AnswerList GetAllowedValueAnswers()
        {
            AnswerList answers = new AnswerList();
            foreach (Answer answer in Mull.Answers)
            {
                MullAnswer mullAnswer = answer as MullAnswer;
                if (mullAnswer != null && mullAnswer.Visible && mullAnswer.mullType == Mull.MullType
                    && (Mull.SelectedMullOption == null || Mull.SelectedMullOption.MullValueIDs.Contains(mullAnswer.ID)))
                    answers.Add(mullAnswer);
            }
            return answers;
        }

        /// <summary>
        /// Sets what the mull holds that it no longer allows to the first it does allow: its type,
        /// option and value answer (or, for a typed value, the value within its range); true when
        /// all was valid. Called from the PK library's own mull filtering, the corrections are not
        /// reported back to the library.
        /// </summary>
        public bool EnsureValid(bool FromLibraryFiltering, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            bool report = !FromLibraryFiltering;
            bool valid = true;
            MullTypeList types = GetAllowedMullTypes();
            if (!types.Contains(Mull.MullType))
            {
                valid = false;
                SetType(Mull, types[0], answeredBy, report);
            }
            List<MullOption> options = GetAllowedMullOptions();
            if (options.Count > 0 && (Mull.SelectedMullOption == null || !options.Exists(o => o.MullID == Mull.SelectedMullOption.MullID)))
            {
                valid = false;
                SetOption(Mull, options[0].MullID, answeredBy);
            }
            if (Mull.IsCustom && Mull.AllowsCustomValue)
            {
                float bound = GeneralMath.BoundF(Mull.Value, Mull.MinValue, Mull.MaxValue);
                if (bound != Mull.Value)
                {
                    valid = false;
                    SetValue(Mull, bound, answeredBy, report);
                }
            }
            else
            {
                AnswerList answers = GetAllowedValueAnswers();
                if (answers.Count > 0 && (Mull.IsCustom || !answers.Contains(Mull.CurrentAnswer)))
                {
                    valid = false;
                    SetValue(Mull, (MullAnswer)answers[0], answeredBy, report);
                }
            }
            return valid;
        }

        /// <summary>
        /// The mull's mirror answer: Yes when its window set always mirrors its mulls (a mirror
        /// group, whose answer the user can't change) or when the user answered Yes; the user may
        /// answer only for a mull that has a mirror outside such a group.
        /// </summary>
        public bool GetMirrorSettings(out bool inMirrorGroup, out bool allowUserAnswer)
        {
            bool hasMirror = GetMirror() != null;
            inMirrorGroup = hasMirror && windowSet.AlwaysMirrorMulls;
            allowUserAnswer = hasMirror && !inMirrorGroup;
            return inMirrorGroup || (allowUserAnswer && Mull.MirrorUserAnswer == MirrorMullTypes.Yes);
        }

        /// <summary>The mulls a change of this one is mirrored to.</summary>
        public MullList GetMirroredMulls()
        {
            MullList mirrored = new MullList();
            Mull mirror = GetMirror();
            if (mirror != null)
                mirrored.Add(mirror);
            return mirrored;
        }

        /// <summary>
        /// The window sets to lay out again after the mull (and, with Mirror, its mirror, which
        /// divides the same set) changed: its window set, or those a window group's mull joins.
        /// </summary>
        public WindowsetList GetWindowSetsForFillWindows(bool Mirror)
        {
            WindowsetList windowSets = new WindowsetList();
            if (windowSet != null)
            {
                windowSets.Add(windowSet);
                return windowSets;
            }
            foreach (WindowsetList sides in new[] { Mull.LeftWindowSets, Mull.RightWindowSets, Mull.TopWindowSets, Mull.BottomWindowSets })
                windowSets.AddRange(sides.FindAll(ws => !windowSets.Contains(ws)));
            return windowSets;
        }

        public void ApplyMirrorUserAnswer(MirrorMullTypes Answer, AnsweredBy answeredBy)
        {
            Mull.MirrorUserAnswer = Answer;
            Mull.MullMirrorAnsweredBy = answeredBy;
        }

        /// <summary>Gives the mirror the mull's type, option and value.</summary>
        public void ApplyMirroring(bool SkipFillWindows)
        {
            Mull mirror = GetMirror();
            if (mirror == null)
                return;
            SetType(mirror, Mull.MullType, AnsweredBy.FLOW, true);
            if (Mull.SelectedMullOption != null)
                SetOption(mirror, Mull.SelectedMullOption.MullID, AnsweredBy.FLOW);
            if (Mull.IsCustom)
                SetValue(mirror, Mull.Value, AnsweredBy.FLOW, true);
            else
                SetValue(mirror, MirrorAnswer(mirror, (MullAnswer)Mull.CurrentAnswer), AnsweredBy.FLOW, true);
            mirror.MullMirrorAnsweredBy = AnsweredBy.FLOW;
            FillWindows(SkipFillWindows, true);
        }

        public void TrackMullTypeChange(MullTypes Type, bool Mirror, bool SkipFillWindows, AnsweredBy answeredBy)
        {
            foreach (Mull mull in Targets(Mirror))
            {
                SetType(mull, Type, By(mull, answeredBy), true);
                // The value answer follows the type: an answer of the old type gives way to the
                // first one allowed for the new type.
                if (!mull.IsCustom && mull.CurrentAnswer is MullAnswer && ((MullAnswer)mull.CurrentAnswer).mullType != Type)
                {
                    AnswerList allowed = new MullHelper(mull, windowGroup).GetAllowedValueAnswers();
                    SetValue(mull, allowed.Count > 0 ? (MullAnswer)allowed[0] : null, By(mull, answeredBy), true);
                }
            }
            FillWindows(SkipFillWindows, Mirror);
        }

        public void TrackMullOptionChange(int OptionID, bool Mirror, bool SkipFillWindows, AnsweredBy answeredBy)
        {
            foreach (Mull mull in Targets(Mirror))
                SetOption(mull, OptionID, By(mull, answeredBy));
            FillWindows(SkipFillWindows, Mirror);
        }

        /// <summary>Sets the mull's value answer; null makes its value a typed (custom) one.</summary>
        public void TrackMullValueChange(MullAnswer Answer, bool Mirror, bool SkipFillWindows, AnsweredBy answeredBy)
        {
            foreach (Mull mull in Targets(Mirror))
                SetValue(mull, mull == Mull ? Answer : MirrorAnswer(mull, Answer), By(mull, answeredBy), true);
            FillWindows(SkipFillWindows, Mirror);
        }

        /// <summary>Sets the mull's typed (custom) value.</summary>
        public void TrackMullValueChange(float Value, bool Mirror, bool SkipFillWindows, AnsweredBy answeredBy)
        {
            foreach (Mull mull in Targets(Mirror))
                SetValue(mull, Value, By(mull, answeredBy), true);
            FillWindows(SkipFillWindows, Mirror);
        }

        /// <summary>Answers one of the mull's extra questions through the mull's window set, or its window group.</summary>
        public void TrackMullQuestionChange(ExtensibleMullQuestion Question, float Value, AnsweredBy answeredBy)
        {
            Owner.TrackQuestionChange(Question, Value, answeredBy);
        }

        public void TrackMullQuestionChange(ExtensibleMullQuestion Question, string Value, AnsweredBy answeredBy)
        {
            Owner.TrackQuestionChange(Question, Value, answeredBy);
        }

        public void TrackMullQuestionChange(ExtensibleMullQuestion Question, ExtensibleMullAnswer Answer, AnsweredBy answeredBy)
        {
            Owner.TrackQuestionChange(Question, Answer, answeredBy);
        }

        private AVSAObject Owner
        {
            get { return windowSet ?? (AVSAObject)windowGroup; }
        }

        /// <summary>The vertical mull at the mirrored place in the mull's window set; null when it has none but itself.</summary>
        private Mull GetMirror()
        {
            if (windowSet == null)
                return null;
            MullList vertical = new MullList(windowSet.mulls.FindAll(m => m.Orientation == MullOrientations.Vertical));
            int index = vertical.IndexOf(Mull);
            if (index < 0 || vertical[vertical.Count - 1 - index] == Mull)
                return null;
            return vertical[vertical.Count - 1 - index];
        }

        private List<Mull> Targets(bool Mirror)
        {
            List<Mull> targets = new List<Mull> { Mull };
            if (Mirror)
                targets.AddRange(GetMirroredMulls());
            return targets;
        }

        /// <summary>A mirrored mull's changes are marked as made by the flow, as the window set marks them.</summary>
        private AnsweredBy By(Mull mull, AnsweredBy answeredBy)
        {
            if (mull == Mull)
                return answeredBy;
            mull.MullMirrorAnsweredBy = AnsweredBy.FLOW;
            return AnsweredBy.FLOW;
        }

        /// <summary>The mirror's own answer of the same type and name.</summary>
        private static MullAnswer MirrorAnswer(Mull mirror, MullAnswer answer)
        {
            return answer == null ? null : mirror.Answers.FindByMullTypeBackendName(answer.mullType, answer.BackendName);
        }

        private void FillWindows(bool SkipFillWindows, bool Mirror)
        {
            if (!SkipFillWindows)
            {
                foreach (AWindowset ws in GetWindowSetsForFillWindows(Mirror))
                    ws.FillWindowsWrap();
            }
        }

        private void SetType(Mull mull, MullTypes Type, AnsweredBy answeredBy, bool Report)
        {
            Mull old = (Mull)mull.Clone();
            mull.MullType = Type;
            mull.MullTypeAnsweredBy = answeredBy;
            mull.AnsweredBy = answeredBy;
            if (Report && Owner.LibraryObject != null)
                Owner.LibraryObject.BeforeChangeMullType(old, mull, windowGroup, windowSet);
        }

        /// <summary>Selects the option of that ID; its questions become the mull's questions for the selected option.</summary>
        private static void SetOption(Mull mull, int OptionID, AnsweredBy answeredBy)
        {
            MullOption option = mull.MullOptions.Find(o => o.MullID == OptionID);
            mull.SelectedMullOption = option;
            mull.SelectedMullOptionBackendName = option == null ? null : option.BackendName;
            mull.MullOptionAnsweredBy = answeredBy;
            ExtensibleMullQuestionList questions = new ExtensibleMullQuestionList();
            if (mull.Questions != null)
                questions.AddRange(mull.Questions.FindAll(q => q.MullOptionID == OptionID));
            mull.QuestionsForSelectedOption = questions;
        }

        private void SetValue(Mull mull, MullAnswer Answer, AnsweredBy answeredBy, bool Report)
        {
            ChangeValue(mull, m =>
            {
                m.CurrentAnswer = Answer;
                m.IsCustom = Answer == null;
                if (Answer != null)
                    m.Value = m.Width = Answer.FloatValue;
            }, answeredBy, Report);
        }

        private void SetValue(Mull mull, float Value, AnsweredBy answeredBy, bool Report)
        {
            ChangeValue(mull, m =>
            {
                m.CurrentAnswer = null;
                m.IsCustom = true;
                m.Value = Value;
                m.Width = Value;
            }, answeredBy, Report);
        }

        private void ChangeValue(Mull mull, System.Action<Mull> Change, AnsweredBy answeredBy, bool Report)
        {
            Mull old = (Mull)mull.Clone();
            Change(mull);
            mull.MullValueAnsweredBy = answeredBy;
            mull.AnsweredBy = answeredBy;
            if (Report && Owner.LibraryObject != null)
                Owner.LibraryObject.BeforeChangeMullWidth(old, mull, windowGroup, windowSet);
        }
    }
}
