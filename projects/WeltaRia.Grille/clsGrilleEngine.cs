namespace WeltaRia.Grille
{
    /// <summary>The generic grille engine, used when the PK has no class for one.</summary>
    public class clsGrilleEngine : AGrilleEngine
    {
    }
}
