/*
 * Wraps TTrace.Debug so data-access code emits debug traces only when AppConfig is non-null,
 * tracing is on and the level is Debug. AddDebugTrace opens an indented section titled prefix plus
 * the calling member's name, filled in by CallerMemberName, and optionally sends caller and stack
 * details. EndDebugTrace closes that section, so each AddDebugTrace should be paired with one
 * EndDebugTrace under the same settings for the indentation to balance; SendDebugObject logs an
 * object inside the section.
 */
using System.Runtime.CompilerServices;
using TraceTool;

namespace WeltaRia.Data
{
    public class DataAccessTraceHelper
    {
        public static void AddDebugTrace(ParadigmPlusAppConfig AppConfig, string prefix, [CallerMemberName]string Name = "")
        {
            if (AppConfig != null && AppConfig.Trace && AppConfig.TraceLevel == TraceLevels.Debug)
            {
                TTrace.Debug.Indent(prefix + Name);
                
                if (AppConfig.TraceShowCaller)
                {
                    TTrace.Debug.SendCaller("Caller", 2);
                }

                if (AppConfig.TraceShowStack)
                {
                    TTrace.Debug.SendStack("Stack", 2);
                }
            }
        }

        public static void SendDebugObject(ParadigmPlusAppConfig AppConfig, string Message, object data)
        {
            if (AppConfig != null && AppConfig.Trace && AppConfig.TraceLevel == TraceLevels.Debug)
            {
                TTrace.Debug.SendObject(Message, data);
            }
        }

        public static void EndDebugTrace(ParadigmPlusAppConfig AppConfig)
        {
            if (AppConfig != null && AppConfig.Trace && AppConfig.TraceLevel == TraceLevels.Debug)
            {
                TTrace.Debug.UnIndent("End");
            }
        }
    }
}
