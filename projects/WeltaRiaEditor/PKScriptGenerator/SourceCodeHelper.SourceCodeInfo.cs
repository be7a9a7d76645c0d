using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The PK library entries of the brand's PK database that CompileVBNETPK compiles: each kind's
    /// table and key (as the conformance rules read them), its entries' source (Script) and project
    /// (Project), and what a source read from a file is given before it is compiled.
    /// </summary>
    public partial class SourceCodeHelper
    {
        private sealed class PKTable
        {
            public string Table, Key, AssemblyPrefix;
            public bool Numbered;
        }

        private static readonly Dictionary<PKDLLTypes, PKTable> PKTables = new Dictionary<PKDLLTypes, PKTable>
        {
            { PKDLLTypes.PKLibrary, new PKTable { Table = "PKLibrary", Key = "ID", AssemblyPrefix = "PK", Numbered = true } },
            { PKDLLTypes.Window, new PKTable { Table = "Windows", Key = "WindowID", AssemblyPrefix = "W", Numbered = true } },
            { PKDLLTypes.WindowSet, new PKTable { Table = "WindowSets", Key = "WindowSetID", AssemblyPrefix = "WS", Numbered = true } },
            { PKDLLTypes.GrillePattern, new PKTable { Table = "GrillePattern", Key = "GPI", AssemblyPrefix = "GP", Numbered = true } },
            { PKDLLTypes.GrilleApp, new PKTable { Table = "GrilleApp", Key = "GAI", AssemblyPrefix = "GA", Numbered = true } },
            { PKDLLTypes.Parametric, new PKTable { Table = "Parametrics", Key = "ID", AssemblyPrefix = "P", Numbered = true } },
            { PKDLLTypes.Wrap, new PKTable { Table = "Wrapping", Key = "WrapID", AssemblyPrefix = "WRAP", Numbered = true } },
            { PKDLLTypes.GrilleEngine, new PKTable { Table = "GrilleEngine", Key = "ID", AssemblyPrefix = "GrilleEngine" } },
            { PKDLLTypes.Library, new PKTable { Table = "Library", Key = "ID", AssemblyPrefix = "Library" } },
            { PKDLLTypes.Common, new PKTable { Table = "Common", Key = "ID", AssemblyPrefix = "Common" } },
            { PKDLLTypes.WindowGroup, new PKTable { Table = "WindowGroup", Key = "ID", AssemblyPrefix = "WindowGroup" } },
        };

        /// <summary>The framework assemblies and namespaces every PK source is compiled with.</summary>
        private static readonly string[] RequiredReferences = { "System", "Microsoft.VisualBasic" };

        public SourceCodeInfoList GetPKLibrarySourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.PKLibrary, sourceCodePath); }
        public SourceCodeInfoList GetWindowsSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.Window, sourceCodePath); }
        public SourceCodeInfoList GetWindowsetsSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.WindowSet, sourceCodePath); }
        public SourceCodeInfoList GetGrilleAppsSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.GrilleApp, sourceCodePath); }
        public SourceCodeInfoList GetParametricSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.Parametric, sourceCodePath); }
        public SourceCodeInfoList GetWrappingSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.Wrap, sourceCodePath); }

        /// <summary>
        /// The grille patterns in the source code folder given. The entries are always those of this
        /// folder (this helper looks in no other brand's folder), which is what the compile asks for.
        /// </summary>
        public SourceCodeInfoList GetGrillePatternsSourceCodeInfo(string sourceCodePath, bool sourceCodePathOnly)
        {
            return GetSourceCodeInfos(PKDLLTypes.GrillePattern, sourceCodePath);
        }

        public SourceCodeInfo GetGrilleEngineSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.GrilleEngine, sourceCodePath).First(); }
        public SourceCodeInfo GetLibrarySourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.Library, sourceCodePath).First(); }
        public SourceCodeInfo GetCommonSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.Common, sourceCodePath).First(); }
        public SourceCodeInfo GetWindowGroupSourceCodeInfo(string sourceCodePath) { return GetSourceCodeInfos(PKDLLTypes.WindowGroup, sourceCodePath).First(); }

        public string GetSourceCodeFromDB(SourceCodeInfo ssi) { return ReadEntryColumn(ssi, "Script"); }
        public string GetProjectFromDB(SourceCodeInfo ssi) { return ReadEntryColumn(ssi, "Project"); }

        /// <summary>A project read from a file gets the framework references it lacks.</summary>
        public static void AddRequiredReferences(ref string project)
        {
            string[] references = GetReferencesFromProject(project);
            string missing = string.Concat(RequiredReferences.Where(r => !references.Contains(r + ".dll", StringComparer.OrdinalIgnoreCase))
                .Select(r => "<ItemGroup><Reference Include=\"" + r + "\" /></ItemGroup>"));
            int end = project.LastIndexOf("</Project>", StringComparison.OrdinalIgnoreCase);
            if (missing.Length > 0 && end >= 0)
                project = project.Insert(end, missing);
        }

        /// <summary>A source read from a file gets the Imports of the framework namespaces it lacks, first.</summary>
        public static string AddRequiredImports(string script)
        {
            string imports = string.Concat(RequiredReferences
                .Where(n => !System.Text.RegularExpressions.Regex.IsMatch(script, @"^[ \t]*Imports[ \t]+" + n.Replace(".", @"\.") + @"[ \t]*\r?$", System.Text.RegularExpressions.RegexOptions.Multiline | System.Text.RegularExpressions.RegexOptions.IgnoreCase))
                .Select(n => "Imports " + n + Environment.NewLine));
            return imports + script;
        }

        /// <summary>
        /// The entries of a kind, by key. A kind with a single entry (Library, Common, WindowGroup,
        /// GrilleEngine) gives one, with ID 0 and no source when its table holds none.
        /// </summary>
        private SourceCodeInfoList GetSourceCodeInfos(PKDLLTypes type, string sourceCodePath)
        {
            PKTable table = PKTables[type];
            SourceCodeInfoList ssis = new SourceCodeInfoList();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT " + table.Key + " FROM " + table.Table + " ORDER BY " + table.Key, conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        int id = Convert.ToInt32(reader[0]);
                        ssis.Add(new SourceCodeInfo(id, type, table.Numbered ? table.AssemblyPrefix + id : table.AssemblyPrefix, sourceCodePath));
                    }
                }
            }
            if (!table.Numbered && ssis.Count == 0)
                ssis.Add(new SourceCodeInfo(0, type, table.AssemblyPrefix, sourceCodePath));
            return ssis;
        }

        private string ReadEntryColumn(SourceCodeInfo ssi, string column)
        {
            PKTable table = PKTables[ssi.PKDLLType];
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT " + column + " FROM " + table.Table + " WHERE " + table.Key + " = @ID", conn))
                {
                    cmd.Parameters.AddWithValue("@ID", ssi.ID);
                    object value = cmd.ExecuteScalar();
                    return value == null || value == DBNull.Value ? string.Empty : value.ToString();
                }
            }
        }
    }
}
