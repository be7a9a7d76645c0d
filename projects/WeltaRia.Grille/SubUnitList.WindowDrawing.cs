namespace WeltaRia
{
    public partial class SubUnitList
    {
        /// <summary>The sub-units at every depth, each before its own sub-units (the order they are drawn in).</summary>
        public WindowList GetAllSubUnits()
        {
            WindowList all = new WindowList();
            foreach (AWindow subUnit in this)
            {
                all.Add(subUnit);
                all.AddRange(subUnit.SubUnits.GetAllSubUnits());
            }
            return all;
        }
    }
}
