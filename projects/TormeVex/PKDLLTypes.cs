/*
 * Lists twenty-four kinds of PK library, numbered from zero in the order declared;
 * PKDLLInfoByVersionList builds its lookup keys from that number.
 */
namespace TormeVex
{
    /// <summary>The kinds of PK library the client loads.</summary>
    public enum PKDLLTypes
    {
        /// <summary>
        /// Inserting or reordering members changes the numbers held in lookup keys and in binary
        /// DLL lists.
        /// </summary>
        Common,
        Library,
        PKLibrary,
        Window,
        WindowGroup,
        WindowSet,
        GrilleApp,
        GrilleEngine,
        GrillePattern,
        Parametric,
        Wrap,
        VBNET,
        Advantage,
        Attributes,
        ProductLine,
        MullWindowGroup,
        Class_Math,
        CombineText,
        Constant,
        Interface,
        Part,
        Text,
        VSA,
        QFormPlugIn,
    }
}
