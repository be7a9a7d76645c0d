/*
 * Converts between the local PartType and WeltaRia.ProgrammingPoints.PartConfiguratorPartType in
 * both directions, mapping Stock, NonStock and Custom one to one. Both methods are stateless
 * static lookups, and both send any value they do not recognise to Stock.
 */
using System.Xml.XPath;
using ZALDETIA.PartsConfigurator;

namespace ZALDETIA.PartsConfigurator
{
    public class PartTypeUtils
    {
        /// <summary>
        /// Starts from Stock, so any input outside the three named cases falls back to Stock.
        /// </summary>
        static public PartType PartConfiguratorPartTypeToPartType(WeltaRia.ProgrammingPoints.PartConfiguratorPartType inType)
        {
            PartType outType = PartType.Stock;
            switch(inType)
            {
                case WeltaRia.ProgrammingPoints.PartConfiguratorPartType.Stock :
                    outType = PartType.Stock;
                    break;
                case WeltaRia.ProgrammingPoints.PartConfiguratorPartType.NonStock :
                    outType = PartType.NonStock;
                    break;
                case WeltaRia.ProgrammingPoints.PartConfiguratorPartType.Custom :
                    outType = PartType.Custom;
                    break;
                default:
                    break;
            }
            return outType;
        }
        /// <summary>
        /// Same mapping in reverse, again defaulting to Stock; Part.GetProgrammingPointsPartType
        /// maps the same way.
        /// </summary>
        static public WeltaRia.ProgrammingPoints.PartConfiguratorPartType PartTypeToPartConfiguratorPartType(PartType inType)
        {
            WeltaRia.ProgrammingPoints.PartConfiguratorPartType outType = WeltaRia.ProgrammingPoints.PartConfiguratorPartType.Stock;
            switch(inType)
            {
                case PartType.Stock :
                    outType = WeltaRia.ProgrammingPoints.PartConfiguratorPartType.Stock;
                    break;
                case PartType.NonStock :
                    outType = WeltaRia.ProgrammingPoints.PartConfiguratorPartType.NonStock;
                    break;
                case PartType.Custom :
                    outType = WeltaRia.ProgrammingPoints.PartConfiguratorPartType.Custom;
                    break;
                default:
                    break;
            }
            return outType;
        }
    }
}
