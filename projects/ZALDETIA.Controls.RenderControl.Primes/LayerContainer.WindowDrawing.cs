using System.Collections.Generic;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    public partial class LayerContainer
    {
        /// <summary>What a drawing notes on the layer, by name (the unit's visual indicator, sub-unit name...).</summary>
        public Dictionary<string, object> CustomDrawingInformation { get; } = new Dictionary<string, object>();

        public void AddOrUpdateCustomDrawingInformation(string Name, object Value)
        {
            CustomDrawingInformation[Name] = Value;
        }
    }
}
