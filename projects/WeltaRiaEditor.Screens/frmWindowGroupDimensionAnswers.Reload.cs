using System;

namespace WeltaRiaEditor
{
    public partial class frmWindowGroupDimensionAnswers
    {
        /// <summary>Reloads the window group's dimension answers after a save, the saved answer selected again.</summary>
        private void ReloadDimensionAnswers()
        {
            LoadDimensionAnswers(currentAnswer.AnswerID);
        }
    }
}
