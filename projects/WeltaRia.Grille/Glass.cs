namespace WeltaRia
{
    /// <summary>A pane of a window, with its own grille pattern questions.</summary>
    public class Glass
    {
        public QuestionList Questions { get; set; } = new QuestionList();
    }
}
