using System.Reflection;

namespace TormeVex
{
    /// <summary>What the unit-test tools' ConfiguratorStructPP (a configurator version as the unit-test tools show it) adds.</summary>
    public partial class ConfiguratorStruct
    {
        public int PKType { get; set; }

        /// <summary>Copies this version's fields into the clone.</summary>
        protected void FillClone(ConfiguratorStruct clone)
        {
            foreach (FieldInfo field in typeof(ConfiguratorStruct).GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
                field.SetValue(clone, field.GetValue(this));
        }
    }
}
