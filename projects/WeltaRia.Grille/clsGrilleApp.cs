namespace WeltaRia
{
    /// <summary>The generic grille application, used when the PK has no class for one.</summary>
    public class clsGrilleApp : AGrilleApp
    {
        public override void Initialize()
        {
        }
    }
}
