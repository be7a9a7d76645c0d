using System.Linq;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Carries a mull over to the mull that replaces it in a new group (a series change): the mull
    /// option of the same backend name, the mull's size and who answered them.
    /// </summary>
    public static class SyncMullObjects
    {
        /// <summary>False when the new mull offers no option of the existing mull's chosen one; the new mull then stays as it is.</summary>
        public static bool SyncMullData(AWindowGroup windowGroup, Mull existing, Mull newMull, bool fromSeriesChange)
        {
            if (existing == null || newMull == null)
            {
                return false;
            }

            var optionName = existing.SelectedMullOption != null ? existing.SelectedMullOption.BackendName : existing.SelectedMullOptionBackendName;
            if (!string.IsNullOrEmpty(optionName))
            {
                var option = (newMull.MullOptions ?? Enumerable.Empty<MullOption>().ToList()).FirstOrDefault(o => o.BackendName == optionName);
                if (option == null)
                {
                    return false;
                }

                newMull.SelectedMullOption = option;
                newMull.SelectedMullOptionBackendName = option.BackendName;
                newMull.MullTypeAnsweredBy = existing.MullTypeAnsweredBy;
            }

            newMull.Value = existing.Value;
            newMull.MullValueAnsweredBy = existing.MullValueAnsweredBy;
            return true;
        }
    }
}
