namespace WeltaRia.BusinessLogic
{
    public partial class BuildMoreParameters
    {
        /// <summary>Whether the unit may be built more times (the PK library's GetBuildMoreInfo says).</summary>
        public bool AllowBuildMore { get; set; }
    }
}
