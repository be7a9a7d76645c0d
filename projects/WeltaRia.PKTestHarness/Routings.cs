using System.Collections;
using System.Globalization;
using System.IO;
using System.Xml;
using TormeVex;
using TormeVex.Scheduling;
using WeltaRia;
using ZALDETIA.SchedulerNET;

namespace WeltaRia.PKTestHarness
{
    /// <summary>
    /// The routings of a mulled unit that the harness's "Calculate routings" shows: each assembly of the unit's bill of
    /// materials (as the brand's BOM library computes it) with the workstations of its route, as the scheduler's sub-assemblies.
    /// </summary>
    public static class Routings
    {
        /// <summary>The unit's bill of materials anew, then one sub-assembly for each assembly at every level (the common's, then each window's;
        /// each before the assemblies in it, such as WeltaRia.PKLibrary's RMA, Reship and marketing item under the unit), with its route's workstations.</summary>
        public static ArrayList CalculateRoutings(this AMullWindowGroup group)
        {
            group.GenerateBOM();
            ArrayList routings = new ArrayList();
            AddAssemblies(routings, group.CommonDLL.MultiLevelBOM);
            foreach (AWindow window in group.Windows)
                AddAssemblies(routings, window.MultiLevelBOM);
            return routings;
        }

        private static void AddAssemblies(ArrayList routings, ZALDETIAArrayList assemblies)
        {
            foreach (MultilevelBom assembly in assemblies)
            {
                SubAssembly subAssembly = new SubAssembly { Name = assembly.Name };
                foreach (object step in assembly.Routing)
                    if (step is Workstation workstation)
                        subAssembly.WorkCenterSteps.Add(workstation);
                routings.Add(subAssembly);
                AddAssemblies(routings, assembly);
            }
        }

        /// <summary>
        /// The sub-assembly as an Assembly element in the form ZALDETIA.SchedulerNET's scheduler reads a work order's routings in
        /// (LoadAssemblies: each value in its element's Value attribute): its name, report fields and each
        /// workstation of its route (ID, name, capacities).
        /// </summary>
        public static string GetSerialization(this SubAssembly subAssembly)
        {
            StringWriter text = new StringWriter();
            using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment }))
            {
                writer.WriteStartElement("Assembly");
                WriteValue(writer, "AssemblyName", subAssembly.Name);
                WriteValue(writer, "ReportField1", subAssembly.ReportField1);
                WriteValue(writer, "ReportField2", subAssembly.ReportField2);
                WriteValue(writer, "ReportField3", subAssembly.ReportField3);
                WriteValue(writer, "ReportField4", subAssembly.ReportField4);
                writer.WriteStartElement("Workcenters");
                foreach (Workstation workstation in subAssembly.WorkCenterSteps)
                {
                    writer.WriteStartElement("Workcenter");
                    WriteValue(writer, "WorkcenterID", workstation.ID.ToString(CultureInfo.InvariantCulture));
                    WriteValue(writer, "WorkcenterName", workstation.Name);
                    WriteValue(writer, "MaxCapacity", workstation.MaxCapacity.ToString(CultureInfo.InvariantCulture));
                    WriteValue(writer, "UsedCapacity", workstation.CapacityUsed.ToString(CultureInfo.InvariantCulture));
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            return text.ToString();
        }

        private static void WriteValue(XmlWriter writer, string name, string value)
        {
            writer.WriteStartElement(name);
            writer.WriteAttributeString("Value", value ?? string.Empty);
            writer.WriteEndElement();
        }
    }
}
