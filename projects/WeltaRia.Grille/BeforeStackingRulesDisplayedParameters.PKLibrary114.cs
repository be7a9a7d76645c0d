namespace WeltaRia
{
    public partial class BeforeStackingRulesDisplayedParameters
    {
        /// <summary>The mull the new window set is stacked with, whose type, answer and option the PK may change.</summary>
        public Mull NewMull { get; set; }
        /// <summary>The mulls offered for the stacking, the first of which holds the options the PK may hide.</summary>
        public MullList NewMulls { get; set; } = new MullList();
    }
}
