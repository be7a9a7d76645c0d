namespace WeltaRia.Data
{
    /// <summary>The kinds of question attribute list.</summary>
    public enum QuestionAttributeTypes
    {
        PKAttribute
    }
}
