/*
 * Lists the shared-logic values a question or dimension can take part in. Their integer values
 * follow declaration order from None = 0, so inserting a member shifts every later value.
 */
namespace WeltaRia
{
    /// <summary>The shared logic a question or dimension takes part in.</summary>
    public enum CommonLogicValues
    {
        None,
        Empty,
        AlwaysOn,
        Call,
        DoNotSet,
        Enabled,
        Hidden,
        Hide,
        Individual_Actual,
        IsLineItem,
        IsRequiredValue,
        NotOnPath,
        Qex,
        ReadOnly,
        Required,
        Show,
        Shown,
        ShowOnlyWhenDifferent,
        txLogicFalse,
        Unknown,
        User,
        Visibility_Executed,
        Visible,
        AlwaysDisplay,
        Yes,
        SkipValidationContinueLogic,
        ufPercentP,
        Normal,
        Unlocked,
        Forced,
        CriteriaGroupLocked,
        // WeltaRia.GrillePattern.CS's GP15
        SystemVisible,
        // WeltaRia.GrillePattern.CS's GP2
        eCV_Visible
    }
}
