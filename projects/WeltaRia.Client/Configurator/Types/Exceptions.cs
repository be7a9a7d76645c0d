using System;

namespace TormeVex
{
    /// <summary>The window set a line names is not in the brand's data (172 catches it beside FilteredWindowsetException and shows its message).</summary>
    public class MissingWindowsetException : Exception
    {
        public MissingWindowsetException(string message) : base(message)
        {
        }
    }

    /// <summary>The series a line names is not in the brand's data.</summary>
    public class MissingSeriesException : Exception
    {
        public MissingSeriesException(string message) : base(message)
        {
        }
    }

    /// <summary>The test harness's local brand database is not where its setup says.</summary>
    public class MissingTestHarnessLocalDBException : Exception
    {
        public MissingTestHarnessLocalDBException(string message) : base(message)
        {
        }
    }
}
