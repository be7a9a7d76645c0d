namespace WeltaRia.BusinessLogic.SavedState
{
    /// <summary>
    /// The kind of a recorded configurator step; stored as its number in saved sessions.
    /// </summary>
    public enum RecordedActions
    {
        ApplyMultichoiceAnswer,
        ApplyTextAnswer,
        SetQuestionBreakoutMode,
        Custom,
        FinishAndCopy,
        FinishAndNew,
        FinishAndNext,
        ChangeQty,
        StartProductSelectionForMullUnit,
        FinishMullingSubsession,
        CopyAndMullUnit,
        DeleteUnit,
        ChangeUnitSelection,
        TryInitiateSessionFromWindowSetID,
        ApplyNewProductListTile,
        ConvertFavoriteToWindowGroup,
        NotSet,
    }
}
