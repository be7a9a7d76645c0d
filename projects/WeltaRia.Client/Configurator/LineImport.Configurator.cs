using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;

namespace WeltaRia
{
    /// <summary>
    /// A line given as units of name/value pairs (NewLineItemMasterFromNameValuePairs, WeltaRia.PKTestHarness's "my build"): a unit names
    /// its window set by the pair WindowsetID, and its other pairs answer its questions.
    /// </summary>
    public class FENMEROLineData
    {
        public const string WindowsetIDName = "WindowsetID";

        public bool EnableLogging { get; set; }
        public string LogMessages { get; set; }
        public List<FENMEROUnit> Units { get; } = new List<FENMEROUnit>();
        /// <summary>The line's own pairs, apart from its units'.</summary>
        public Dictionary<string, string> NameValues { get; } = new Dictionary<string, string>();

        /// <summary>The units and their pairs, one a line, for the import's log.</summary>
        public string GetDisplay()
        {
            var text = new StringBuilder();
            foreach (FENMEROUnit unit in Units)
            {
                text.AppendLine("Unit " + unit.Id);
                foreach (KeyValuePair<string, string> pair in unit.NameValues)
                    text.AppendLine("  " + pair.Key + " = " + pair.Value);
            }
            return text.ToString();
        }

        public string GetSerialization()
        {
            return new XElement("LineData", new XAttribute("EnableLogging", EnableLogging), new XAttribute("LogMessages", LogMessages ?? string.Empty),
                SerializeNameValues(NameValues), Units.Select(SerializeUnit)).ToString();
        }

        public void LoadSerialization(string xml)
        {
            XElement root = XElement.Parse(xml);
            EnableLogging = (bool?)root.Attribute("EnableLogging") ?? false;
            LogMessages = (string)root.Attribute("LogMessages");
            LoadNameValues(root, NameValues);
            foreach (XElement unitElement in root.Elements("Unit"))
                Units.Add(LoadUnit(unitElement));
        }

        private static IEnumerable<XElement> SerializeNameValues(Dictionary<string, string> nameValues)
        {
            return nameValues.Select(p => new XElement("NameValue", new XAttribute("Name", p.Key), new XAttribute("Value", p.Value ?? string.Empty)));
        }

        private static XElement SerializeUnit(FENMEROUnit unit)
        {
            return new XElement("Unit", new XAttribute("ID", unit.Id ?? string.Empty), SerializeNameValues(unit.NameValues),
                unit.MullLocations.Select(m => new XElement("MullLocation", new XAttribute("Location", m.TargetMullLocation), new XAttribute("Targets", string.Join(",", m.TargetMullIDs)))),
                unit.Units.OfType<FENMEROUnit>().Select(SerializeUnit));
        }

        private static void LoadNameValues(XElement element, Dictionary<string, string> nameValues)
        {
            foreach (XElement pair in element.Elements("NameValue"))
                nameValues[(string)pair.Attribute("Name")] = (string)pair.Attribute("Value");
        }

        private static FENMEROUnit LoadUnit(XElement unitElement)
        {
            var unit = new FENMEROUnit { Id = (string)unitElement.Attribute("ID") };
            LoadNameValues(unitElement, unit.NameValues);
            foreach (XElement mull in unitElement.Elements("MullLocation"))
            {
                var location = new FENMEROMullLocation { TargetMullLocation = (FENMEROMullingLocation)System.Enum.Parse(typeof(FENMEROMullingLocation), (string)mull.Attribute("Location")) };
                location.TargetMullIDs.AddRange(((string)mull.Attribute("Targets")).Split(','));
                unit.MullLocations.Add(location);
            }
            foreach (XElement subUnit in unitElement.Elements("Unit"))
                unit.Units.Add(LoadUnit(subUnit));
            return unit;
        }
    }

    /// <summary>A unit of an imported line: its ID and its name/value pairs.</summary>
    public class FENMEROBaseUnit
    {
        public string Id { get; set; }
        public Dictionary<string, string> NameValues { get; } = new Dictionary<string, string>();
    }

    /// <summary>A unit with the units mulled to it and where they mull.</summary>
    public class FENMEROUnit : FENMEROBaseUnit
    {
        public List<FENMEROMullLocation> MullLocations { get; } = new List<FENMEROMullLocation>();
        public List<FENMEROBaseUnit> Units { get; } = new List<FENMEROBaseUnit>();
    }

    /// <summary>The side of a unit another unit mulls to.</summary>
    public enum FENMEROMullingLocation
    {
        Left,
        Right
    }

    /// <summary>The units (by ID) mulled to one side of a unit.</summary>
    public class FENMEROMullLocation
    {
        public FENMEROMullingLocation TargetMullLocation { get; set; }
        public List<string> TargetMullIDs { get; } = new List<string>();
    }

    /// <summary>What an imported line maps to on one brand: its window sets, each with the pairs that answer it.</summary>
    public class FENMEROImport
    {
        public List<XMLLineParser.XMLLineItem> Windowsets { get; } = new List<XMLLineParser.XMLLineItem>();
    }
}

namespace WeltaRia.BusinessLogic
{
    /// <summary>Maps an imported line onto a brand.</summary>
    public class BusinessLogicLineImport
    {
        /// <summary>The units whose window set the brand holds, each with its other pairs as the attributes that answer it.</summary>
        public FENMEROImport GenerateImportScriptFromInput(FENMEROLineData lineData, IAppDataAccess dataAccess, FENMEROUnitImportLog log)
        {
            var import = new FENMEROImport();
            foreach (FENMEROUnit unit in lineData.Units)
            {
                string value;
                int windowsetID;
                if (!unit.NameValues.TryGetValue(FENMEROLineData.WindowsetIDName, out value) || !int.TryParse(value, out windowsetID)
                    || dataAccess.GetWindowSet(windowsetID, false) == null)
                {
                    log.AddMessage(() => string.Format("Unit {0}: brand {1} holds no window set {2}", unit.Id, dataAccess.CurrentBrandID, value));
                    continue;
                }
                var line = new XMLLineParser.XMLLineItem { WindowsetID = windowsetID };
                line.Attributes.AddRange(unit.NameValues.Where(p => p.Key != FENMEROLineData.WindowsetIDName)
                    .Select(p => new XMLLineParser.XMLLineAttribute { Name = p.Key, Value = p.Value }));
                import.Windowsets.Add(line);
            }
            return import;
        }
    }

    /// <summary>Makes a window group from an imported line.</summary>
    public static class CreateWindowGroupFromValues
    {
        /// <summary>
        /// A new group of the brand holding each mapped window set, laid out and filled, its questions answered by the
        /// set's pairs (ConfigurationAttributeMapper, as a line's XML is answered); a pair that maps to no question or
        /// answer is logged. Null when a window set can't be loaded. The sets are not mulled (no part shows how an
        /// import mulls); the session's parameters are not read.
        /// </summary>
        public static AWindowGroup CreateWindowGroupFromNameValues(FENMEROImport import, ConfigurationSessionParameters sessionParams, IAppDataAccess dataAccess, FENMEROUnitImportLog log)
        {
            var windowGroup = (AWindowGroup)dataAccess.GetWindowGroupStandardObject();
            windowGroup.Quantity = 1;
            foreach (XMLLineParser.XMLLineItem line in import.Windowsets)
            {
                var windowset = dataAccess.GetWindowSet(line.WindowsetID, false) as AWindowset;
                if (windowset == null)
                {
                    log.AddMessage(() => "Window set " + line.WindowsetID + " could not be loaded");
                    return null;
                }
                windowset.ParentWindowGroup = windowGroup;
                windowGroup.WindowSets.Add(windowset);
                windowset.ApplyLayoutChangesWrap();
                windowset.FillWindowsWrap();
                var singleSet = (AWindowGroup)dataAccess.GetWindowGroupStandardObject();
                singleSet.WindowSets.Add(windowset);
                foreach (AttributeMappingResult result in ConfigurationAttributeMapper.MapAttributes(line.Attributes, singleSet).Where(r => r.MappingResult != MappingResults.Pass))
                    log.AddMessage(result.GetErrorMessage);
            }
            return windowGroup;
        }
    }
}
