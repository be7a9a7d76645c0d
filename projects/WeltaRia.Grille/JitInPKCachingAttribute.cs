using System;

namespace WeltaRia
{
    /// <summary>
    /// Marks a PK library method or constructor that the configurator compiles ahead of use when it
    /// caches the PK libraries.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Constructor, Inherited = false)]
    public sealed class JitInPKCachingAttribute : Attribute
    {
    }
}
