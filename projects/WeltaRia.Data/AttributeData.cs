using System;

namespace WeltaRia.Data
{
    /// <summary>
    /// One attribute row as a RaptorDB attribute store keeps it under its key: the value and the
    /// date it takes effect (DateTime.MinValue when the row has none).
    /// </summary>
    public class AttributeData
    {
        public DateTime EffectiveDate { get; set; }

        public string Value { get; set; }
    }
}
