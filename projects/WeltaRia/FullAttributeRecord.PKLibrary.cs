namespace WeltaRia
{
    public partial class FullAttributeRecord
    {
        /// <summary>
        /// True: a data access hands out only the records in effect at its date (the older
        /// Attributes table is filtered by EffectiveDate; AttributesN has no dates).
        /// </summary>
        public bool Active => true;
    }
}
