using System;

namespace WeltaRiaEditor
{
    /// <summary>The checks a screen makes of what it is handed.</summary>
    internal static class PreConditionHelper
    {
        public static void ArgumentIsNull(object argument, string name)
        {
            if (argument == null)
                throw new ArgumentNullException(name);
        }
    }
}
