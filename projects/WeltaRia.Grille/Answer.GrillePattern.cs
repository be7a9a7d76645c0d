namespace WeltaRia
{
    public partial class Answer
    {
        /// <summary>The answer's backend name, as the patterns name it.</summary>
        public string Name
        {
            get { return BackendName; }
        }
    }
}
