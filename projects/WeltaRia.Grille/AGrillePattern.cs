using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System;

namespace WeltaRia
{
    /// <summary>A grille pattern and its questions, which each pane answers on its own copy.</summary>
    public abstract partial class AGrillePattern : AVSAObject, TormeVex.ProductGroups.ProductGroupInterface
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public int GPI { get; set; }
        public string DisplayName { get; set; }
        public bool Visible { get; set; } = true;
        public QuestionList Questions { get; set; } = new QuestionList();

        /// <summary>Sets the pattern up for the window it was picked for.</summary>
        public abstract void Initialize();

        /// <summary>Lays the bars out again from the answers.</summary>
        public abstract void ApplyLayout();

        public void TrackQuestionChange(Question question, float value)
        {
            question.CurrentFloatValue = value;
        }

        public void TrackQuestionChange(Question question, string value)
        {
            question.CurrentStringValue = value;
        }

        /// <summary>A picked answer, also as the question's text and, when it names a number, its value (the counts a layout reads).</summary>
        public void TrackQuestionChange(Question question, Answer answer)
        {
            question.SetCurrentAnswerAndAnsweredBy(answer, question.AnsweredBy);
        }

        /// <summary>The same, as the configurator answers a pattern's question (WeltaRia.BusinessLogic, WindowAndDoorConfigurator), recording who answered.</summary>
        public override void TrackQuestionChange(Question question, Answer answer, AnsweredBy answeredBy = AnsweredBy.Code)
        {
            question.SetCurrentAnswerAndAnsweredBy(answer, answeredBy);
        }

        public string Moniker { get; set; }

        public int Order { get; set; }

        public bool IsStandardGrillePattern { get; set; }

        public int ParentGrillePatternID { get; set; }

        public string HelpImage { get; set; }

        public string HelpDescription { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public FilteringTypes FilterType { get; set; }

        public string BackendName { get; set; }

        /// <summary>A copy of the grille pattern for another data access, with questions, bars and glass of its own (140 filters and answers the copy, not the PK cache's).</summary>
        public virtual AGrillePattern Clone(WeltaRia.Data.IDataAccess dataAccess)
        {
            AGrillePattern copy = (AGrillePattern)MemberwiseClone();
            copy.DataAccess = dataAccess;
            copy.Questions = (QuestionList)Questions?.Clone();
            copy.GrilleBars = new GrilleBarList();
            copy.GrilleBars.AddRange(GrilleBars);
            copy.glass = (List<Glass>)Activator.CreateInstance(glass.GetType());
            copy.glass.AddRange(glass);
            return copy;
        }

        /// <summary>Sets up what the PK grille pattern reads from the database for window WID; a PK class adds its own.</summary>
        public virtual void InitDatabaseObjects(int WID)
        {
        }

        public AGrillePattern Clone()
        {
            return Clone(DataAccess);
        }

        /// <summary>The bars the pattern lays out, and the glass it lays them over.</summary>
        public GrilleBarList GrilleBars { get; set; } = new GrilleBarList();
        public List<Glass> glass { get; set; } = new List<Glass>();

        /// <summary>Draws the pattern; a PK grille pattern draws its bars.</summary>
        public virtual void DrawMe()
        {
        }
    }
}
