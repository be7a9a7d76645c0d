using System.Collections.Generic;
using System.Globalization;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    // What the condition control's pieces name and no project holds.
    public partial class StandardConditionControl
    {
        /// <summary>Separates the parts of a condition row's tag (path, column type, ID, name), as the rows write "^".</summary>
        private const string RuleContructDelimiter = "^";

        /// <summary>The field tree's node texts, as its nodes show them.</summary>
        private static readonly string NODETEXT_INTERNALUSER = Strings.InternalUser;
        private static readonly string NODETEXT_DISCOUNT = Strings.Discounts;
        private static readonly string NODETEXT_PROMOTION = Strings.Promotions;
        private static readonly string NODETEXT_CPCLIENTGROUPINGS = Strings.CatalogGroupings;
        private static readonly string NODETEXT_PKCLIENTGROUPINGS = Strings.BrabeRenGroupings;

        /// <summary>The grid's columns by position: a group row's text is in the first.</summary>
        private enum Columns
        {
            Condition
        }

        /// <summary>Cultures in the order of their names as shown.</summary>
        private class CultureComparer : IComparer<CultureInfo>
        {
            public int Compare(CultureInfo x, CultureInfo y)
            {
                return string.Compare(x.DisplayName, y.DisplayName, System.StringComparison.CurrentCulture);
            }
        }
    }
}
