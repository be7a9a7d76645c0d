namespace WeltaRia
{
    /// <summary>The generic grille pattern, used when the PK has no class for one.</summary>
    public class clsGrillePattern : AGrillePattern
    {
        public override void Initialize()
        {
        }

        public override void ApplyLayout()
        {
        }
    }
}
