namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>The name the question goes by across brands (build-more questions are matched by it).</summary>
        public string CommonDescriptor { get; set; }

        /// <summary>Whether the question has neither a chosen nor a typed answer.</summary>
        public bool IsNotAnswered()
        {
            return CurrentAnswer == null && string.IsNullOrEmpty(CurrentStringValue);
        }
    }
}
