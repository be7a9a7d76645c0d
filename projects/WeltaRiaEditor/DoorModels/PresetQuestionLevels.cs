namespace WeltaRiaEditor.DoorModels
{
    /// <summary>
    /// Levels that group preset questions. Unlike most enums here, NotSet is only a placeholder for
    /// the default 0.
    /// </summary>
    public enum PresetQuestionLevels
    {
        /// <summary>
        /// I don't think should be used.  For some reason, 0 is default, 0 is NotSet in our other enums so thought 
        /// I'd add it in here in case it should be something
        /// </summary>
        NotSet = 0,

        /// <summary>
        /// Window Questions.  These are 'preset' basically that apply to all windows like fullframepab, top or bottom sash, etc.  
        /// So this doesn't need to be an exhaustive list of questions, they are defaulted 
        /// </summary>
        WindowQuestion = 1,

        /// <summary>
        /// This is 'questions' about the window size.  Like frame width, slab height, etc.  Could be used for checking Min/Max door sizes
        /// </summary>
        WindowDimension = 2,

        /// <summary>
        /// Similar to windowquestion for supporting questions for wrapping 
        /// </summary>
        WrappingQuestion = 3,

        /// <summary>
        /// Used as a parent only so there is a node for the "questions" about grilles
        /// </summary>
        GrilleType = 4,

        // the following are listed in order of when they would be asked, so it can all be dynamically done in code
        GrillePattern = 5,
        /// <summary>
        /// GrillePattern and GrilleAppQuestion follow GrilleType in asking order, so a new grille
        /// level must keep that ascending sequence.
        /// </summary>
        GrilleAppQuestion = 6


    }
}
