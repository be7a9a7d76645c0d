/*
 * Declares two enums whose values are numbered in declaration order from zero: thirteen node types
 * and three script backup types.
 */
using System.Xml.Serialization;
using System.Windows;

namespace WeltaRiaEditor.Data
{
    public enum NodeType
    {
        Window,
        Windowset,
        Common,
        GrilleApp,
        GrillePattern,
        Library,
        Parametric,
        WindowGroup,
        Wrap,
        PKLibrary,
        GrilleEngine,
        WorkStation,
        /// <summary>
        /// Root is declared last, so its underlying value is 12, the highest.
        /// </summary>
        Root
    }

    public enum ScriptBackupTypes
    {
        ScriptFile,
        ProjectFile,
        ScriptNotes,
    }
}
