using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The editor's source code helper, as EditorRemoteDataAccess holds it. The data access's only
    /// calls (GenerateProject/GenerateScript) are private methods that nothing calls; the default
    /// project and source it would generate are in no given file, so these two bodies are the plainest
    /// that compile (README).
    /// </summary>
    public partial class SourceCodeHelper
    {
        public string GenerateDefaultProject(PKDLLTypes PKDLLType, int ID, ref List<GrillePatternRecord> matchingGrillePatterns)
        {
            throw new NotImplementedException();
        }

        public string GenerateDefaultSourceCode(PKDLLTypes PKDLLType, int ID, ref List<GrillePatternRecord> matchingGrillePatterns)
        {
            throw new NotImplementedException();
        }
    }
}
