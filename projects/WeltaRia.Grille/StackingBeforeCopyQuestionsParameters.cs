namespace WeltaRia
{
    /// <summary>What the configurator hands a PK library's script hook (see its overrides).</summary>
    public partial class StackingBeforeCopyQuestionsParameters
    {
    }
}
