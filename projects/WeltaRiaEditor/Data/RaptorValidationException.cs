/*
 * An exception type that adds no data of its own to Exception and offers the usual constructors,
 * including one for serialization.
 */
using System;
using System.Runtime.Serialization;

namespace WeltaRiaEditor.Data
{
    public class RaptorValidationException : 
        Exception, 
        ISerializable
    {
        public RaptorValidationException()
        {
        }

        public RaptorValidationException(string message) : base(message)
        {
        }

        public RaptorValidationException(string message, Exception inner) : base(message, inner)
        {
        }

        /// <summary>
        /// With no added fields, the base constructor restores all serialized state.
        /// </summary>
        protected RaptorValidationException(SerializationInfo Info, StreamingContext Context) : base(Info, Context)
        {
        }
    }
}
