using System;

namespace TormeVex
{
    /// <summary>A configurator found no PK version (or none for the brand) to configure with.</summary>
    public class MissingPKException : Exception
    {
        public MissingPKException(string message) : base(message)
        {
        }
    }
}
