using System;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    public static partial class LookupTableHelper
    {
        /// <summary>
        /// The type of a drawing parameter column's cells in a lookup grid: a number parameter holds
        /// a float (as a drawing rule's value does), any other a text (the rule builder's LookupTableUiHelper).
        /// </summary>
        public static Type GetDrawingParameterValueType(RuleLookupColumn lookupColumn)
        {
            switch (lookupColumn.ParametricParameterType)
            {
                case ParametricParameterValueTypes.Number:
                case ParametricParameterValueTypes.NumericValue:
                    return typeof(float);
                default:
                    return typeof(string);
            }
        }
    }
}
