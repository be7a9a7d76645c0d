/*
 * Holds material, labor and overhead costs, an overhead percentage and a method that chooses which
 * cost base the percentage applies to. GetOverheadCost derives the overhead, CalculateOverheadCost
 * stores it in OverheadCost, and GetTotal adds it to material and labor.
 */
using System;

namespace ZALDETIA.InventoryManager
{
    public class clsLaborCosting
    {
        public clsLaborCosting()
        {
            Guid nGuid=System.Guid.Empty;
            Code = nGuid.ToString();
            MaterialCost = 0;
            LaborCost = 0;
            OverheadCost = 0;
            OverheadPercentage = 0;
            OverheadCostMethod = OverheadMethod.LaborOnly;
        }
        #region --- Public Methods ---

        public clsLaborCosting Clone()
        {
            // MemberwiseClone makes a shallow copy, and every property is a value type or a
            // string.
            return (clsLaborCosting)this.MemberwiseClone();
        }

        /// <summary>
        /// Copies the costs, method and percentage but not Code or OverheadCost, then recomputes
        /// OverheadCost. Under Manual that keeps this object's own previous overhead.
        /// </summary>
        public void Copy(clsLaborCosting other)
        {
            this.MaterialCost = other.MaterialCost;
            this.LaborCost = other.LaborCost;
            this.OverheadCostMethod = other.OverheadCostMethod;
            this.OverheadPercentage = other.OverheadPercentage;

            this.CalculateOverheadCost();
        }

        public void CalculateOverheadCost()
        {
            this.OverheadCost = this.GetOverheadCost();
        }

        public double GetOverheadCost()
        {
            double nTotal = 0;

            switch (this.OverheadCostMethod)
            {
                case OverheadMethod.LaborOnly:
                    nTotal = this.LaborCost;
                    break;

                case OverheadMethod.MaterialOnly:
                    nTotal = this.MaterialCost;
                    break;

                case OverheadMethod.Both:
                    nTotal = this.MaterialCost + this.LaborCost;
                    break;

                // Manual returns the stored OverheadCost unchanged and skips the percentage.
                case OverheadMethod.Manual:
                    return this.OverheadCost;

            }

            // Example: Both, with material 100, labor 200 and 10 percent, gives 300 * 0.1 = 30. A
            // method that matches no case leaves the base at 0 and returns 0.
            return nTotal * (this.OverheadPercentage / 100);
        }

        public double GetTotal()
        {
            // With the example above, the total is 30 + 100 + 200 = 330.
            return this.GetOverheadCost() + this.MaterialCost + this.LaborCost;
        }

        #endregion

        #region --- Properties ---

        public string Code { get; set; }

        public double MaterialCost { get; set; }

        public double LaborCost { get; set; }

        public double OverheadCost { get; set; }

        public double OverheadPercentage { get; set; }

        public OverheadMethod OverheadCostMethod { get; set; }

        #endregion
    }
}
