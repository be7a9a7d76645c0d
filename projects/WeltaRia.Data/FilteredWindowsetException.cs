using System;

namespace WeltaRia.Data
{
    /// <summary>The window set the user asked for is hidden by the product filters.</summary>
    public class FilteredWindowsetException : System.Exception
    {
        public FilteredWindowsetException(string message) : base(message)
        {
        }
    }
}
