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

        /// <summary>The PK library's bill of materials hook: a brand's group class overrides it.</summary>
        public virtual void GenerateBOM()
        {
        }

        /// <summary>The mulled group's drawing for a drawing section: its drawing for any section, as the window group's.</summary>
        public ArrayList GetPrimeContainers(object drawingSection)
        {
            return GetPrimeContainers();
        }
    }
}
