using System.Diagnostics;

namespace WeltaRia
{
    /// <summary>
    /// The debug trace of the window classes: each traced method writes its name on entry,
    /// indented by the depth of the traced calls it runs in, and unindents on its end.
    /// </summary>
    internal static class WindowClassLibTraceHelper
    {
        public static void AddDebugTrace(object source, string message)
        {
            Trace.WriteLine(source.GetType().Name + ": " + message);
            Trace.Indent();
        }

        public static void EndDebugTrace(object source)
        {
            Trace.Unindent();
        }
    }
}
