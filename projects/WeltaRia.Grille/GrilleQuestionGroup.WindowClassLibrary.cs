namespace WeltaRia
{
    public partial class GrilleQuestionGroup
    {
        /// <summary>Whether the grille questions are shown (a window's serialization notes a hidden group).</summary>
        public bool Visible { get; set; } = true;
    }
}
