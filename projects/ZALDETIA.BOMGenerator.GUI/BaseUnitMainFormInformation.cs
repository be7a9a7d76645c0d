using ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.GUI
{
    /// <summary>What a form tracks for one base unit type: the units of that type and the selector that shows them.</summary>
    public class BaseUnitMainFormInformation
    {
        public BaseUnitMainFormInformation(BaseUnitList baseUnitList, BaseUnitSelector baseUnitSelector)
        {
            BaseUnitList = baseUnitList;
            BaseUnitSelector = baseUnitSelector;
        }

        public BaseUnitList BaseUnitList { get; set; }
        public BaseUnitSelector BaseUnitSelector { get; set; }
    }
}
