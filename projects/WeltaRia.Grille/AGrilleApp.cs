using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System;

namespace WeltaRia
{
    /// <summary>A grille application (grille type) and its questions.</summary>
    public abstract class AGrilleApp : AVSAObject, TormeVex.ProductGroups.ProductGroupInterface
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public int GAI { get; set; }
        public string DisplayName { get; set; }
        public bool Visible { get; set; } = true;
        public QuestionList Questions { get; set; } = new QuestionList();

        /// <summary>Sets the application up for the window it was picked for.</summary>
        public abstract void Initialize();

        public void TrackQuestionChange(Question question, float value)
        {
            question.CurrentFloatValue = value;
        }

        public void TrackQuestionChange(Question question, string value)
        {
            question.CurrentStringValue = value;
        }

        public void TrackQuestionChange(Question question, Answer answer)
        {
            question.CurrentAnswer = answer;
        }

        public string Moniker { get; set; }

        public float BarThickness { get; set; }

        public float ExteriorOffset { get; set; }

        public float InteriorOffset { get; set; }

        public float InternalOffset { get; set; }

        public float LightSpeedOffsetHead { get; set; }

        public float LightSpeedOffsetSide { get; set; }

        public float MinDistance { get; set; }

        public bool TDL { get; set; }

        public int Order { get; set; }

        public string HelpImage { get; set; }

        public string HelpDescription { get; set; }

        public string HoverText { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public FilteringTypes FilterType { get; set; }

        /// <summary>A copy of the grille application for another data access, with questions of its own (140 filters and answers the copy, not the PK cache's).</summary>
        public virtual AGrilleApp Clone(WeltaRia.Data.IDataAccess dataAccess)
        {
            AGrilleApp copy = (AGrilleApp)MemberwiseClone();
            copy.DataAccess = dataAccess;
            copy.Questions = (QuestionList)Questions?.Clone();
            return copy;
        }

        /// <summary>Sets up what the PK grille application reads from the database for window WID; a PK class adds its own.</summary>
        public virtual void InitDatabaseObjects(int WID)
        {
        }

        public AGrilleApp Clone()
        {
            return Clone(DataAccess);
        }

        /// <summary>The unit the grille application is on.</summary>
        public AWindow window { get; set; }

        /// <summary>Runs when a question of the grille application changes; a PK grille application answers those that follow.</summary>
        public virtual void QuestionChangeLogic(Question ChangedQuestion, Question OriginalQuestion)
        {
        }
    }
}
