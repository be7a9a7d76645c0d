using System;
using System.Collections.Generic;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// The items offered for a selection in a drawing (mulling sites, stacking points), which of
    /// them are selected, and whether that selection may be taken, or why not.
    /// </summary>
    public class ItemSelectionResults<T>
    {
        public List<T> AvailableItems { get; set; }
        public PrimeContainerList DrawingPrimes { get; set; }
        public List<int> SelectedIndexes { get; set; }
        public List<Guid> SelectedIds { get; set; }
        public List<T> SelectedItems { get; set; }
        public bool AllowMultiSelect { get; set; }
        public bool IsSelectionValid { get; set; }
        public string InvalidSelectionMessage { get; set; }
    }
}
