namespace WeltaRia
{
    /// <summary>The grille questions of a window.</summary>
    public class GrilleQuestionGroup
    {
    }
}
