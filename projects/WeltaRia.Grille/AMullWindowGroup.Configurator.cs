using System.Collections;
using System.Linq;

namespace WeltaRia
{
    public partial class AMullWindowGroup
    {
        /// <summary>The number of the line item the group becomes.</summary>
        public int LineNumber { get; set; }

        /// <summary>The group's lead time: the longest of its units'.</summary>
        public int LeadTime
        {
            get { return Windows.Count == 0 ? 0 : Windows.Cast<AWindow>().Max(w => w.LeadTime); }
        }

        /// <summary>The group's purchasing lead time: the longest of its units'.</summary>
        public int PurchasingLeadTime
        {
            get { return Windows.Count == 0 ? 0 : Windows.Cast<AWindow>().Max(w => w.PurchasingLeadTime); }
        }

        /// <summary>The group's drawing, as its wrapping and common objects last drew it.</summary>
        public ArrayList GetPrimeContainers()
        {
            ArrayList containers = new ArrayList();
            if (WrappingDLL != null)
                containers.Add(WrappingDLL.oPC);
            if (CommonDLL != null)
                containers.Add(CommonDLL.oPC);
            return containers;
        }

        /// <summary>The limitations the group's common object breaks, worked out again first when asked.</summary>
        public LimitationList CalcAllLimitations(bool Recalculate)
        {
            if (Recalculate)
                CommonDLL.CalcLimitations();
            LimitationList limitations = new LimitationList();
            limitations.AddRange(CommonDLL.LimitationErrors);
            return limitations;
        }

        /// <summary>
        /// The unit's bill of materials, anew, as the brand's bill of materials library (PK library 240's BillOfMaterials)
        /// computes it: each window's bill, then the common's, then the whole bill's closing step. A brand without that
        /// library leaves the bill empty.
        /// </summary>
        public virtual void GenerateBOM()
        {
            AVSALibrary library = CommonDLL.LibraryObject;
            CommonDLL.MultiLevelBOM.Clear();
            foreach (AWindow window in Windows)
                window.MultiLevelBOM.Clear();
            try
            {
                library.DataAccess.GetPKLibrary(BOMLibraryID, "BillOfMaterials");
            }
            catch (System.IO.FileNotFoundException)
            {
                return;
            }
            foreach (AWindow window in Windows)
                library.RunPKLibraryClassFunction(BOMLibraryID, "BillOfMaterials", "CSAfterWindowBOMCalculated", window);
            library.RunPKLibraryClassFunction(BOMLibraryID, "BillOfMaterials", "CSAfterCommonBOMCalculated", CommonDLL);
            library.RunPKLibraryClassFunction(BOMLibraryID, "BillOfMaterials", "CSAfterBOMCalculated");
        }

        /// <summary>The PK library of the brand's bill of materials, as its other library classes call it.</summary>
        private const int BOMLibraryID = 240;

        /// <summary>The mulled group's drawing for a drawing section: its drawing for any section, as the window group's.</summary>
        public ArrayList GetPrimeContainers(object drawingSection)
        {
            return GetPrimeContainers();
        }
    }
}
