/*
 * Contract for a container of multi-selectable items that selects them by mode, clears the
 * selection and enumerates the selected items.
 */
using System.Collections.Generic;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    public interface IMultiSelector<T> where T : IMultiSelectable
    {
        void MultiSelect(SelectionTypes selectionType, bool forceSelect);
        void ClearMultiSelection();
        IEnumerable<T> GetMultiSelectedItems();
    }
}
