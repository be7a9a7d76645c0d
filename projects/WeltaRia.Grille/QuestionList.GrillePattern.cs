namespace WeltaRia
{
    public partial class QuestionList
    {
        /// <summary>The question of that backend name; null when there is none.</summary>
        public Question ItemByName(string BackendName)
        {
            return this[BackendName];
        }
    }
}
