namespace WeltaRia
{
    public partial class Answer
    {
        /// <summary>Whether this is the blank answer: one whose display name is empty.</summary>
        public bool IsBlankAnswer()
        {
            return DisplayName == null || DisplayName.Trim().Length == 0;
        }
    }
}
