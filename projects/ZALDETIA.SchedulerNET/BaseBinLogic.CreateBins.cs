/*
 * Gives each view item a cart and bin number and writes them back one item at a time. A new cart
 * starts on the first item, and again each time m_nMaxBinNumber items have gone into the current
 * cart; ValidateSequence may change that choice.
 */
using System.Collections.Generic;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    public partial class BaseBinLogic
    {
        // This is the default implementation of building bins for non-PMS: the same cart and bin
        // numbering as CreateBinsPMS, written to the view items.
        public virtual bool CreateBins(List<IViewTag> viewItems)
        {
            // A null or empty list writes nothing and returns false. Any other list returns true,
            // even if every item fails validation.
            if (viewItems == null || viewItems.Count == 0)
                return false;

            int previousJobsInCurrentBin = 0;
            string strCart = string.Empty;
            string strBin = string.Empty;

            List<IViewTag> binItems = new List<IViewTag>();
            foreach (IViewTag viewItem in viewItems)
            {
                binItems.Clear();
                // With m_nMaxBinNumber 3, the items get reset, continue, continue, reset.
                // ValidateSequence sees this choice by ref and can replace it. Items it rejects
                // are skipped and are not counted.
                NumberResetAction resetAction = (previousJobsInCurrentBin > 0 && previousJobsInCurrentBin < m_nMaxBinNumber) ? NumberResetAction.Continue : NumberResetAction.ResetBin;
                if (ValidateSequence(viewItem.SequenceID, ref resetAction))
                {
                    if (resetAction == NumberResetAction.Continue)
                        strBin = GetNextBinNumber();
                    else
                    {
                        previousJobsInCurrentBin = 0;
                        ResetNumbers(resetAction);
                        strCart = GetNextCart();
                        strBin = GetNextBinNumber();
                    }

                    binItems.Add(viewItem);
                    // Each item is written alone, in a one-item list, with the current bin and
                    // cart.
                    m_oDataAccess.UpdateAssemblyViewItem(binItems, strBin, strCart);
                    previousJobsInCurrentBin++;
                }
            }

            return true;
        }
    }
}
