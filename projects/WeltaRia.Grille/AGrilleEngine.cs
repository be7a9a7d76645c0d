using System.Collections.Generic;

namespace WeltaRia.Grille
{
    /// <summary>
    /// The grille engine's steps, one for each pane to fill, and the position the wizard's
    /// buttons move through. The engine that derives from it lays the steps out.
    /// </summary>
    public abstract partial class AGrilleEngine : WeltaRia.AVSAObject
    {
        private int currentIndex;

        public List<Step> Steps { get; } = new List<Step>();

        public Step CurrentStep
        {
            get { return Steps[currentIndex]; }
        }

        public bool IsFirstStep()
        {
            return currentIndex == 0;
        }

        public bool IsLastStep()
        {
            return currentIndex >= Steps.Count - 1;
        }

        public Step GetNextStep()
        {
            if (!IsLastStep())
                currentIndex++;
            return CurrentStep;
        }

        public Step GetPreviousStep()
        {
            if (!IsFirstStep())
                currentIndex--;
            return CurrentStep;
        }

        /// <summary>Sets up the engine's steps for the window; a PK engine adds its own.</summary>
        public virtual void SetupSteps()
        {
        }

        public virtual void ApplyGrilles()
        {
        }

        /// <summary>Makes the grille application the window's current one.</summary>
        public virtual void ApplyGrilleAppToWindow(AWindow window, AGrilleApp grilleApp)
        {
            window.Grilleapp = grilleApp;
        }

        /// <summary>Makes the grille pattern the window's current one, laid out over that window's glass (one list, as WeltaRia.GrillePattern's ReorderGlass keeps them).</summary>
        public virtual void ApplyGrillePatternToWindow(AWindow window, AGrillePattern grillePattern)
        {
            window.Grillepattern = grillePattern;
            grillePattern.window = window;
            grillePattern.glass = window.glass;
        }
    }
}
