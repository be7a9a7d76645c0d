using System.Collections.Generic;
using System.IO;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// One PK library entry to compile (CompileVBNETPK): its ID and kind, the assembly it is
    /// compiled into (named as the class factory loads it: PK12, W12, WS4, GP3...), the folder the
    /// library is written to, and its source and project files in the source code folder.
    /// </summary>
    public class SourceCodeInfo
    {
        public SourceCodeInfo(int id, PKDLLTypes pkDLLType, string assemblyName, string sourceCodePath)
        {
            ID = id;
            PKDLLType = pkDLLType;
            AssemblyName = assemblyName;
            DLLPath = sourceCodePath;
            SourceFilePath = Path.Combine(sourceCodePath, assemblyName + ".vb");
            ProjectFilePath = Path.Combine(sourceCodePath, assemblyName + ".vbproj");
        }

        public int ID { get; private set; }
        public PKDLLTypes PKDLLType { get; private set; }
        public string AssemblyName { get; private set; }
        public string DLLPath { get; set; }
        public string SourceFilePath { get; private set; }
        public string ProjectFilePath { get; private set; }

        /// <summary>Both the source and its project are in the source code folder.</summary>
        public bool SourceCodeFileExists()
        {
            return File.Exists(SourceFilePath) && File.Exists(ProjectFilePath);
        }

        public string GetSourceFromFile()
        {
            return File.ReadAllText(SourceFilePath, SourceCodeHelper.PreferredFileEncoding);
        }

        public string GetProjectFromFile()
        {
            return File.ReadAllText(ProjectFilePath, SourceCodeHelper.PreferredFileEncoding);
        }
    }

    public class SourceCodeInfoList : List<SourceCodeInfo>
    {
    }
}
