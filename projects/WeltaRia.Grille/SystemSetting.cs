using System;

namespace WeltaRia
{
    /// <summary>A system setting of a window set: its name and value.</summary>
    [Serializable]
    public class SystemSetting
    {

        public Guid ID { get; set; }

        public float Value { get; set; }

        public string Name { get; set; }
    }
}
