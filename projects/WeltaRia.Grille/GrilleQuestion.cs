namespace WeltaRia
{
    /// <summary>A grille question.</summary>
    public class GrilleQuestion
    {
    }
}
