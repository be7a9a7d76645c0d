namespace WeltaRia
{
    /// <summary>An answer of a mull.</summary>
    public partial class MullAnswer : Answer
    {



        public MullTypes mullType { get; set; }







    }
}
