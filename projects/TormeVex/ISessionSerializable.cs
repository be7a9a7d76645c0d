/*
 * Pairs a session Guid with a method that returns the object's bytes.
 */
using System;

namespace TormeVex
{
    public interface ISessionSerializable
    {
        Guid SessionID { get; set; }
        byte[] GetBinarySerialization();
    }
}
