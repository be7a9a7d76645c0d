/*
 * Models a cost breakdown as nested lists: a quote holds lines, each line holds assemblies, and
 * each assembly holds parts. Costs roll up on each read: an assembly totals its parts'
 * ExtendedCost and a line totals its assemblies, with a null or empty list counting as zero.
 */
using System.Collections.Generic;

namespace PrineDex
{
    public class QuoteBomCost
    {
        public string QuoteNumber { get; set; }
        public List<LineBom> LineBomList { get; set; }
    }

    public class LineBom
    {
        public string LineNumber { get; set; }
        public string LineDescription { get; set; }
        public double ListPrice { get; set; }
        public double DealerPrice { get; set; }
        public double CustomerPrice { get; set; }
        public string PKVersion { get; set; }
        public string BomPKVersion { get; set; }

        /// <summary>
        /// Float assembly totals are summed into a double, and the price fields are not part of it.
        /// Example: assemblies of 3.75 and 1 give 4.75.
        /// </summary>
        public double TotalLineCost
        {
            get
            {
                double dblTotal = 0;

                if (AssebmlyBomList != null && AssebmlyBomList.Count > 0)
                {
                    foreach (AssebmlyBom oBom in AssebmlyBomList)
                    {
                        dblTotal = dblTotal + oBom.TotalAssebmlyCost;
                    }
                }

                return dblTotal;
            }
        }

        public List<AssebmlyBom> AssebmlyBomList { get; set; }
    }

    public class AssebmlyBom
    {
        public string Assembly { get; set; }
        /// <summary>
        /// The sum is kept in float. Example: parts with ExtendedCost 1.5 and 2.25 give 3.75.
        /// </summary>
        public float TotalAssebmlyCost
        {
            get
            {
                float iTotal = 0;

                if (PartBomList != null && PartBomList.Count > 0)
                {
                    foreach (PartBom oBom in PartBomList)
                    {
                        iTotal = iTotal + oBom.ExtendedCost;
                    }
                }

                return iTotal;
            }
        }
        public List<PartBom> PartBomList { get; set; }
    }

    public class PartBom
    {
        public string PartName { get; set; }
        public string ItemDescription { get; set; }
        public string ItemNumber { get; set; }
        public float ItemQuantity { get; set; }
        public float ItemCost { get; set; }
        public string UoM { get; set; }
        /// <summary>
        /// This is stored as given; nothing here computes it from ItemQuantity and ItemCost.
        /// </summary>
        public float ExtendedCost { get; set; }
    }
}
