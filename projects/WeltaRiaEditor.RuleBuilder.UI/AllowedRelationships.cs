namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// Which relationships a condition row offers between its field and its value; the condition
    /// control builds one list of relationships for each (no project holds the type).
    /// </summary>
    public enum AllowedRelationships
    {
        Numerical,
        NumericalExceptModulus,
        EqualOnly,
        EqualOrNotEqual,
        EqualNotEqualLikeNotLike
    }
}
