namespace WeltaRia
{
    /// <summary>
    /// The part of an entry door a question is assigned to.
    /// </summary>
    public enum EntryDoorQuestionCategories
    {
        NotSet,
        Slab,
        MainGlass,
        SlabVisibilityQuestions,
        AdvanceKickPlate
    }
}
