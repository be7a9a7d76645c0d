namespace WeltaRia
{
    public abstract partial class AVSALibrary
    {
        /// <summary>Runs PK library 210's question filtering before a unit's question changes (as a library class calls it by its IDs).</summary>
        public virtual void BeforeWindowQuestionChangeLogic(Question NewQuestion, Question OldQuestion, AWindow SourceWindow)
        {
            RunPKLibraryClassFunction(210, "WindowQuestionFiltering", "BeforeWindowQuestionChangeLogic", NewQuestion, OldQuestion, SourceWindow);
        }

        /// <summary>Runs PK library 210's question filtering after a unit's question changed.</summary>
        public virtual void AfterWindowQuestionChangeLogic(Question NewQuestion, Question OldQuestion, AWindow SourceWindow)
        {
            RunPKLibraryClassFunction(210, "WindowQuestionFiltering", "AfterWindowQuestionChangeLogic", NewQuestion, OldQuestion, SourceWindow);
        }
    }
}
