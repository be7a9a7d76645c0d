namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>A question of that name (262 adds one so to a glass).</summary>
        public Question(string Name)
        {
            BackendName = Name;
            DisplayName = Name;
        }
    }
}
