using System.Collections.Generic;

namespace WeltaRia.Grille
{
    /// <summary>
    /// The grille engine's steps, one for each pane to fill, and the position the wizard's
    /// buttons move through. The engine that derives from it lays the steps out.
    /// </summary>
    public abstract class AGrilleEngine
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
    }
}
