namespace WeltaRia
{
    public partial class Dimension
    {
        /// <summary>Leaves the dimension unanswered: no answer chosen and no value entered.</summary>
        public void ClearAnswer()
        {
            CurrentAnswer = null;
            Value = -1;
        }
    }
}
