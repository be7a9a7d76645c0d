namespace WeltaRia
{
    public partial class AWindowset
    {
        /// <summary>Whether the user may delete the window set from its group.</summary>
        public bool AllowUserDelete { get; set; } = true;
        /// <summary>Whether the layout questions are asked when the window set is added.</summary>
        public bool ShowLayoutQuestions { get; set; } = true;

        /// <summary>How many of the layout questions are visible (hidden ones too when asked).</summary>
        public int VisibleLayoutQuestions(bool includeHidden)
        {
            int count = 0;
            foreach (Question question in LayoutQuestions)
            {
                if (includeHidden || question.Visible)
                    count++;
            }
            return count;
        }
    }
}
