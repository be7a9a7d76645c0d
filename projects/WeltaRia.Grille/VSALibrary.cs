using System;
using System.Linq;
using System.Reflection;

namespace WeltaRia
{
    /// <summary>The generic PK library, made when the PK has none: it runs its own public functions by name.</summary>
    public partial class VSALibrary : AVSALibrary
    {
        public override object RunFunction(string FunctionName, params object[] Parameters)
        {
            MethodInfo method = GetType().GetMethod(FunctionName);
            if (method == null)
            {
                throw new MissingMethodException(GetType().FullName, FunctionName);
            }
            return method.Invoke(this, Parameters);
        }

        /// <summary>
        /// Runs a function of class ClassName of PK library LibraryID as the data access's class factory
        /// loads it, handed this library and its settings; with no data access, of a class of this
        /// library's assembly, made with no arguments.
        /// </summary>
        public override object RunPKLibraryClassFunction(int LibraryID, string ClassName, string FunctionName, params object[] Parameters)
        {
            AVSAObject instance = DataAccess == null ? null : DataAccess.GetPKLibrary(LibraryID, ClassName) as AVSAObject;
            if (instance != null)
            {
                instance.LibraryObject = this;
                instance.DataAccess = DataAccess;
                instance.DebugMode = DebugMode;
                instance.RemoteMode = RemoteMode;
                instance.clientInfo = clientInfo;
                instance.UserObject = UserObject;
                instance.ParadigmPlusAppConfig = ParadigmPlusAppConfig;
                instance.PropertyBag = PropertyBag;
            }
            Type type = instance != null ? instance.GetType() : GetType().Assembly.GetType(ClassName) ?? GetType().Assembly.GetType(GetType().Namespace + "." + ClassName);
            if (type == null)
            {
                throw new TypeLoadException(ClassName);
            }
            MethodInfo method;
            try
            {
                method = type.GetMethod(FunctionName);
            }
            catch (AmbiguousMatchException)
            {
                // A class's function of the name a base's hook also has (CSSharedFunctions' shared
                // CustomMullValue beside VSAPKLibrary's): the one taking the arguments given.
                method = type.GetMethods().FirstOrDefault(m => m.Name == FunctionName && m.GetParameters().Length == Parameters.Length);
            }
            if (method == null)
            {
                throw new MissingMethodException(ClassName, FunctionName);
            }
            return method.Invoke(method.IsStatic ? null : instance ?? Activator.CreateInstance(type), Parameters);
        }
    }
}
