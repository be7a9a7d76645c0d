namespace WeltaRia
{
    public partial class AWindowset
    {
        /// <summary>Whether the set's mulls were placed by hand rather than by its standard layout.</summary>
        public bool CustomMulling { get; set; }
    }
}
