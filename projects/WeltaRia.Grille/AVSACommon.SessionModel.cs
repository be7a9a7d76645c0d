namespace WeltaRia
{
    public abstract partial class AVSACommon
    {
        /// <summary>Whether the custom process the unit needs (a special order) is approved, and complete.</summary>
        public bool CustomProcessApproved { get; set; }
        public bool CustomProcessComplete { get; set; }
    }
}
