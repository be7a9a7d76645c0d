using System;
using System.Runtime.Serialization;

namespace TormeVex
{
    /// <summary>A configurator found no PK version (or none for the brand) to configure with; it crosses from the configurator's AppDomain to CallOldParadigm's catch.</summary>
    [Serializable]
    public class MissingPKException : Exception
    {
        public MissingPKException(string message) : base(message)
        {
        }

        protected MissingPKException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
