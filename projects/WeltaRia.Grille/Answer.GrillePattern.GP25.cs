namespace WeltaRia
{
    public partial class Answer
    {
        public Answer()
        {
        }

        /// <summary>An answer of that backend and display name (WeltaRia.GrillePattern's GP25 builds its pane answers so).</summary>
        public Answer(string Name)
        {
            BackendName = Name;
            DisplayName = Name;
        }
    }
}
