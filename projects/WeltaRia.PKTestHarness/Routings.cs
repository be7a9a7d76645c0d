using System.Collections;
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
        /// <summary>The unit's bill of materials anew, then one sub-assembly for each assembly (the common's, then each window's), with its route's workstations.</summary>
        public static ArrayList CalculateRoutings(this AMullWindowGroup group)
        {
            group.GenerateBOM();
            ArrayList routings = new ArrayList();
            AddAssemblies(routings, group.CommonDLL.MultiLevelBOM);
            foreach (AWindow window in group.Windows)
                AddAssemblies(routings, window.MultiLevelBOM);
            return routings;
        }

        private static void AddAssemblies(ArrayList routings, MultilevelBomList assemblies)
        {
            foreach (MultilevelBom assembly in assemblies)
            {
                SubAssembly subAssembly = new SubAssembly { Name = assembly.Name };
                foreach (object step in assembly.Routing)
                    if (step is Workstation workstation)
                        subAssembly.WorkCenterSteps.Add(workstation);
                routings.Add(subAssembly);
            }
        }

        /// <summary>The sub-assembly as an Assembly element: its name and each workstation of its route (ID, name, department, sequence).</summary>
        public static string GetSerialization(this SubAssembly subAssembly)
        {
            StringWriter text = new StringWriter();
            using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment }))
            {
                writer.WriteStartElement("Assembly");
                writer.WriteAttributeString("Name", subAssembly.Name ?? string.Empty);
                foreach (Workstation workstation in subAssembly.WorkCenterSteps)
                {
                    writer.WriteStartElement("Workstation");
                    writer.WriteAttributeString("ID", workstation.ID.ToString());
                    writer.WriteAttributeString("Name", workstation.Name ?? string.Empty);
                    writer.WriteAttributeString("Dept", workstation.Dept ?? string.Empty);
                    writer.WriteAttributeString("Sequence", workstation.Sequence ?? string.Empty);
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            return text.ToString();
        }
    }
}
