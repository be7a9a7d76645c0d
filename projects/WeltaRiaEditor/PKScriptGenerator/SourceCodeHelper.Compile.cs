using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// What the PK compile's VBNETCompile reads of a PK source's project (its .vbproj text): the root namespace,
    /// the framework references and the PK's own assemblies it references, named for the PK version.
    /// </summary>
    public partial class SourceCodeHelper
    {
        /// <summary>The VB language version the PK sources are compiled with.</summary>
        public const string LangVersion = "12";
        /// <summary>The .NET Framework whose reference assemblies the compile searches.</summary>
        public static readonly Version TargetFrameworkVersion = new Version(4, 8);
        /// <summary>The encoding the PK sources are written and parsed in.</summary>
        public static readonly Encoding PreferredFileEncoding = Encoding.UTF8;

        /// <summary>An assembly of the PK named for the PK version (PKLibrary for 1020: PKLibrary_1020).</summary>
        public static string ApplyPkVersionToAssemblyName(string assemblyName, int pkVersion)
        {
            return assemblyName + "_" + pkVersion.ToString();
        }

        public static string GetNameSpaceFromProject(string project)
        {
            XElement rootNamespace = ProjectElements(project, "RootNamespace").FirstOrDefault();
            return rootNamespace == null ? string.Empty : rootNamespace.Value.Trim();
        }

        /// <summary>The framework assemblies the project references, as file names (System.Data.dll).</summary>
        public static string[] GetReferencesFromProject(string project)
        {
            return ProjectElements(project, "Reference")
                .Select(r => ((string)r.Attribute("Include") ?? string.Empty).Split(',')[0].Trim())
                .Where(name => name.Length > 0)
                .Select(name => name.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) ? name : name + ".dll")
                .ToArray();
        }

        /// <summary>The PK's own assemblies the project references, in path, named for the PK version.</summary>
        public static string[] GetDynamicReferencesFromProject(string path, string project, int pkVersion)
        {
            return ProjectElements(project, "ProjectReference")
                .Select(r => Path.GetFileNameWithoutExtension(((string)r.Attribute("Include") ?? string.Empty).Replace('\\', '/')))
                .Where(name => name.Length > 0)
                .Select(name => Path.Combine(path, ApplyPkVersionToAssemblyName(name, pkVersion) + ".dll"))
                .ToArray();
        }

        private static IEnumerable<XElement> ProjectElements(string project, string name)
        {
            if (string.IsNullOrEmpty(project))
                return Enumerable.Empty<XElement>();
            return XDocument.Parse(project).Descendants().Where(e => e.Name.LocalName == name);
        }
    }
}
