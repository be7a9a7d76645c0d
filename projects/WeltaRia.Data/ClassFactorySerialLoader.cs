using System;
using System.Runtime.Serialization;
using System.Reflection;

namespace WeltaRia.Data
{
    /// <summary>
    /// <para>The ClassFactorySerialLoader class will handle converting a string that
    /// describes an object from the ClassFactory into an actual instance of the object 
    /// which is necessary when deserializing objects</para>
    /// </summary>
    public class ClassFactorySerialLoader: SerializationBinder
    {
        private IASIClassFactory moClassFactory;

        public ClassFactorySerialLoader(IASIClassFactory classfactory)
        {
            moClassFactory = classfactory;
        }

        /// <summary>
        /// Overrides the implementation of the BindToType method that handles mapping a 
        /// string serialized object heading back to the actual type of the object. This 
        /// implementation only works for strings taht start with "com.asicode:" and then 
        /// specifies the dll in the ClassFactory and the struct name in the .NET Framework 
        /// or the ClassFactory.
        /// </summary>
        /// <param name="assemblyName">Name of the .NET Assembly to be loaded from</param>
        /// <param name="typeName">Name of the Type of Object to be loaded</param>
        /// <returns>Type object for creating instances of this type</returns>
        public sealed override Type BindToType(string assemblyName, string typeName)
        {
            // The prefix check is case-sensitive, while the kind checks below compare lowercased
            // text.
            if (assemblyName.StartsWith("com.asicode:"))
            {
                // Requiring an index above 0 is always met once the prefix matched, because the
                // kind word must follow "com.asicode:".
                if (assemblyName.ToLower().IndexOf("window") > 0)
                {
                    // This should be a window, fetch the window list and select the right window
                    // Window serialization header is: com.asicode:Window,WindowSetID[5]WID:blar
                    string sWindowID = typeName.Substring(typeName.IndexOf("WID") + 3);
                    // get assembly name
                    string sAssemblyName = assemblyName.Substring(0, assemblyName.IndexOf(","));
                    // The factory builds an instance, and only its runtime type is returned to the
                    // formatter.
                    return moClassFactory.GetObject("window", sWindowID, sAssemblyName, 0).GetType();
                }
                else if (assemblyName.ToLower().IndexOf("grilleapp") > 0)
                {
                    // Same scheme as windows, using the "GA" marker to find the key.
                    string sGrilleApp = typeName.Substring(typeName.IndexOf("GA") + 2);
                    string sAssemblyName = assemblyName.Substring(0, assemblyName.IndexOf(","));
                    return moClassFactory.GetObject("grilleapp", sGrilleApp, sAssemblyName, 0).GetType();
                }
                else if (assemblyName.ToLower().IndexOf("grillepattern") > 0)
                {
                    // Same scheme as windows, using the "GP" marker to find the key.
                    string sGP = typeName.Substring(typeName.IndexOf("GP") + 2);
                    string sAssemblyName = assemblyName.Substring(0, assemblyName.IndexOf(","));
                    return moClassFactory.GetObject("grillepattern", sGP, sAssemblyName, 0).GetType();
                }
                else
                {
                    // Prefixed names that match no known kind fall back to normal assembly
                    // loading. GetType returns null if the type is missing.
                    return Assembly.Load(assemblyName).GetType(typeName);
                }
            }
            else
            {
                return Assembly.Load(assemblyName).GetType(typeName);
            }
        }
    }
}
