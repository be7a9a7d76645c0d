using System;
using System.Diagnostics;

namespace ZALDETIA.PKError
{
    /// <summary>
    /// The error handling of PK code: an error the PK raised on purpose to be logged (its message
    /// starts "Log=") is written to the trace and reported as handled; any other is not handled.
    /// </summary>
    public static class clsPKError
    {
        public static bool HandleError(Exception ex)
        {
            Exception inner = ex;
            while (inner is System.Reflection.TargetInvocationException && inner.InnerException != null)
            {
                inner = inner.InnerException;
            }
            if (inner.Message != null && inner.Message.StartsWith("Log=", StringComparison.Ordinal))
            {
                Trace.WriteLine(inner.Message.Substring(4), "PK");
                return true;
            }
            return false;
        }
    }
}
