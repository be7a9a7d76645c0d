namespace WeltaRia.GrillePattern
{
    public partial class GP12
    {
        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP12's).</summary>
        public JoineryInfo GetJoineryTypeForPattern(Glass oGlass)
        {
            return GetJoineryType(oGlass);
        }
    }
}
