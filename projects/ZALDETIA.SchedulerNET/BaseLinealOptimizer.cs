/*
 * Packs parts into bars using a list of remaining room that runs parallel to the result list, so
 * one index names the same bar in both. A new bar is opened only when no open bar has room, and
 * each stock entry's use is counted against its quantity.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Lays cut parts onto stock bars (first fit, longest part first). Each bar keeps BarWaste
    /// unused; each cut takes its length plus the kerf. A bar quantity of -1 is unlimited. Results
    /// and problems come back through the parameters' Out fields.
    /// </summary>
    public class BaseLinealOptimizer
    {
        public SchedulerConfiguration Config { get; set; }

        public MaterialCutList Optimize(CutPartsList parts, ref LinealOptimizationParameters parameters)
        {
            MaterialCutList bars = new MaterialCutList();
            List<double> remaining = new List<double>();
            Dictionary<StockBar, int> used = new Dictionary<StockBar, int>();
            List<CutPart> sorted = new List<CutPart>(parts);
            sorted.Sort((a, b) => b.Length.CompareTo(a.Length));

            foreach (CutPart part in sorted)
            {
                double need = part.Length + parameters.KerfThickness;
                // Open bars are tried in the order they were opened, and the first with room for
                // length plus kerf wins. For example, a bar with 1000 left and a 300 part with a 5
                // kerf needs 305, which leaves 695.
                int index = remaining.FindIndex(r => r >= need);
                if (index < 0)
                {
                    double barWaste = parameters.BarWaste;
                    // Stock entries are tried in list order, so the first entry that fits and
                    // still has quantity left is used.
                    StockBar stock = parameters.StockBars.Find(s => s.Length - barWaste >= need &&
                        (s.Quantity < 0 || (used.ContainsKey(s) ? used[s] : 0) < s.Quantity));
                    if (stock == null)
                    {
                        parameters.OutErrorMessage = "No stock bar is left for part " + part.IDNumber + " (" + part.Length + ").";
                        parameters.OutOptimizationSuccess = false;
                        // The bars built so far are still returned, and the scrap amount is left
                        // unset.
                        return bars;
                    }
                    used[stock] = (used.ContainsKey(stock) ? used[stock] : 0) + 1;
                    MaterialCut bar = new MaterialCut(stock.Length);
                    bar.ProfileID = part.ProfileID;
                    bars.Add(bar);
                    remaining.Add(stock.Length - parameters.BarWaste);
                    // The new bar is last in both lists, so Count - 1 points to it.
                    index = bars.Count - 1;
                }
                bars[index].Cuts.Add(part);
                remaining[index] -= need;
            }

            parameters.OutCalculatedScrapAmount = 0;
            foreach (MaterialCut bar in bars)
                parameters.OutCalculatedScrapAmount += bar.MaterialLength - bar.CalculateTotalLength();
            parameters.OutOptimizationSuccess = true;
            return bars;
        }
    }
}
