namespace WeltaRia
{
    public abstract partial class AGrillePattern
    {
        /// <summary>The window and grille app the pattern is laid out for: the window's app unless set on the pattern.</summary>
        public AWindow window { get; set; }
        private AGrilleApp grilleapp;
        public AGrilleApp Grilleapp { get { return grilleapp ?? window?.Grilleapp; } set { grilleapp = value; } }

        /// <summary>The primes the pattern draws (its bars, its image).</summary>
        public ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPC { get; set; } = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();

        /// <summary>The grille engine of that window, or null.</summary>
        public WeltaRia.Grille.AGrilleEngine grilleEngine => window?.GrilleEngine;

        /// <summary>Answers a changed question of the pattern; a PK grille pattern lays its bars out again.</summary>
        public virtual void QuestionChangeLogic(Question ChangedQuestion, Question OriginalQuestion)
        {
        }
    }
}
