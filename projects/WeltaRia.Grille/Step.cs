namespace WeltaRia
{
    /// <summary>One wizard step: a pane (glass) of a window.</summary>
    public class Step
    {
        public AWindow window;
        public Glass glass;

        public Step(AWindow window, Glass glass)
        {
            this.window = window;
            this.glass = glass;
        }
    }
}
