namespace WeltaRia
{
    public partial class StackingBeforeCopyQuestionsParameters
    {
        // What WeltaRia.PKLibrary.Derived's grille rating script reads before a stacked window set takes its questions:
        // the new window set and the ones it is stacked on and under.
        public AWindowset NewWindowSet { get; set; }
        public AWindowset UpperWindowset { get; set; }
        public AWindowset LowerWindowset { get; set; }
    }
}
