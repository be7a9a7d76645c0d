using System.Collections;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// A window of a product selection: its question groups, its panes and its grille
    /// application and pattern.
    /// </summary>
    public abstract class AWindow : AVSAObject
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public QuestionGroupList QuestionGroups { get; set; } = new QuestionGroupList();
        public List<Glass> glass { get; } = new List<Glass>();
        public AGrilleApp Grilleapp { get; set; }
        public AGrillePattern Grillepattern { get; set; }
        public List<AGrilleApp> AllGrilleApps { get; set; } = new List<AGrilleApp>();
        public List<AGrillePattern> AllGrillePatterns { get; set; } = new List<AGrillePattern>();

        public AGrilleApp GetGrilleApp(int GAI)
        {
            return AllGrilleApps.Find(app => app.GAI == GAI);
        }

        public AGrillePattern GetGrillePattern(int GPI)
        {
            return AllGrillePatterns.Find(pattern => pattern.GPI == GPI);
        }

        /// <summary>Applies the current grille application to the window.</summary>
        public abstract void GrilleAppChange();

        /// <summary>Applies the current grille pattern to the window.</summary>
        public abstract void GrillePatternChange();

        public DetachedAnswerList DetachedAnswers { get; set; }

        public AWindowset ParentWindowset { get; set; }

        public int WID { get; set; }

        public WeltaRia.DimensionList Dimensions { get; set; }

        public AnsweredBy GrillePatternAnsweredBy { get; set; }

        public WindowObjectTypes ObjectType { get; set; }

        public int WrapID { get; set; }

        public SystemSettingList SystemSettings { get; set; }

        public string Moniker { get; set; }

        public ZALDETIAArrayList3 Standards { get; set; }

        /// <summary>Lets the PK window draw itself; a PK class draws.</summary>
        public virtual void DrawMe()
        {
        }

        public List<ASubUnit> SubUnits { get; } = new List<ASubUnit>();

        public int SeriesID { get; set; }

        public int ProductTypeID { get; set; }

        public int ShapeID { get; set; }

        public int BaseProductTypeID { get; set; }

        public int ProductConfigurationID { get; set; }

        public int EntryDoorGroupID { get; set; }

        /// <summary>The answer of that backend name of the window's dimension of the given kind; null when there is none.</summary>
        public virtual Answer GetCallSizeAnswer(MeasurementTypes measurementType, string answerBackendName)
        {
            Dimension dimension = Dimensions == null ? null : Dimensions.FindByType(measurementType);
            return dimension == null ? null : dimension.Answers.Find(a => a.BackendName == answerBackendName);
        }

        public WeltaRia.Grille.AGrilleEngine GrilleEngine { get; set; }

        /// <summary>Answers a grille question with the answer of that name and records who answered it.</summary>
        public virtual bool SetGrilleQuestionToAnswer(Question question, string answerName, bool redraw, bool track, AnsweredBy answeredBy)
        {
            Answer answer = question.Answers.Find(a => a.BackendName == answerName);
            if (answer == null)
            {
                return false;
            }
            question.CurrentAnswer = answer;
            question.AnsweredBy = answeredBy;
            return true;
        }

        public WrappingQAGroup WrappingQAGroup { get; set; }

        public virtual void InitDatabaseObjects()
        {
        }

        public virtual object Clone()
        {
            return MemberwiseClone();
        }

        /// <summary>A copy of the window for another data access; deep is kept for the PK classes that copy more.</summary>
        public virtual AWindow Clone(bool deep, WeltaRia.Data.IDataAccess dataAccess)
        {
            AWindow copy = (AWindow)MemberwiseClone();
            copy.DataAccess = dataAccess;
            return copy;
        }

        public DimensionGroup DimensionGroup { get; set; }

        public bool IsSubUnit { get; set; }

        public StandardList StandardsCouldBeNull { get; set; }

        public GrilleQuestionGroup GrilleQuestionGroup { get; set; }

        /// <summary>Sets up the window before its answers are loaded; a PK class adds its own.</summary>
        public virtual void InitializeWindow()
        {
        }

        /// <summary>Sets up the window after its answers are loaded; a PK class adds its own.</summary>
        public virtual void InitializeWindowAfterLoad()
        {
        }

        /// <summary>Takes the answers of the given templates; a PK class applies them.</summary>
        public virtual void LoadFromTemplates(object templates)
        {
        }

        /// <summary>Lets the PK window react to a change of its answers; a PK class adds its own.</summary>
        public virtual void TrackQuestionChange()
        {
        }
    }
}
