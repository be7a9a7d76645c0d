using System;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Marks a PK tool's entry class: the program may be handed its user name and password through
    /// the credentials pipe (argument credentialsserver:&lt;id&gt;) instead of its command line.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class SupportIPCCredentialsAttribute : Attribute
    {
    }
}
