/*
 * Kinds of column name transformation, numbered 0 to 14 in list order.
 */
namespace WeltaRiaEditor
{
    public enum ColumnNameTransformationType
    {
        /// <summary>
        /// No member has an explicit value, so inserting a name mid-list renumbers every later
        /// member.
        /// </summary>
        AddPrefix,
        AddSuffix,
        ContainsStopProcessing,
        ExactReplacement,
        ExactStopProcessing,
        RemovePrefix,
        RemoveSqlCharacters,
        RemoveSuffix,
        Rename,
        StartsWithReplacement,
        StartsWithStopProcessing,
        StringReplace,
        StringReplacement,
        ToDisplayValue,
        ToNonConfigValue
    }
}
