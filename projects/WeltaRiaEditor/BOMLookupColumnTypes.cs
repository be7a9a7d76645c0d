/*
 * Kinds of column a BOM lookup table can hold, numbered by list order from 0.
 */
namespace WeltaRiaEditor
{
    public enum BOMLookupColumnTypes
    {
        CustomCalculation,
        Dimension,
        GrilleApp,
        GrillePattern,
        MullLength,
        MullOption,
        MullOrientation,
        MullThickness,
        MullType,
        /// <summary>
        /// NotSet is 9, not 0, so an unassigned field of this type defaults to CustomCalculation.
        /// </summary>
        NotSet,
        SecondaryTarget,
        SimpleRuleQuestion,
        TableLookup,
        Template,
        WindowGroupHeight,
        WindowGroupWidth,
        WindowSetTemplate,
        WrappingHeight,
        WrappingWidth
    }
}
