/*
 * Creates the customer's programming points from a DLL in the PK folder when one exists, otherwise
 * hands off to the overload that loads by assembly name.
 */
using System.IO;
using System.Reflection;
using ZALDETIA.ApplicationConfiguration;

namespace WeltaRia.ProgrammingPoints
{
    public static partial class ProgrammingPointsHelper
    {
        /// <summary>The customer's programming points, their assembly taken from the PK folder where it stands there (the configurator's AppDomain).</summary>
        public static AProgrammingPoints CreateProgrammingPoints(clsApplicationConfiguration AppConfig, string PKPath)
        {
            string sAssembly = string.IsNullOrEmpty(AppConfig.ProgrammingPointAssembly) ? "ProgrammingPoints" : AppConfig.ProgrammingPointAssembly;
            // Example: with no assembly configured and PKPath "PK", this gives
            // "PK\ProgrammingPoints.dll" on Windows; an empty PKPath yields null.
            string sFile = string.IsNullOrEmpty(PKPath) ? null : Path.Combine(PKPath, sAssembly + ".dll");
            if (sFile == null || !File.Exists(sFile))
            {
                return CreateProgrammingPoints(AppConfig);
            }
            string sClassName = string.IsNullOrEmpty(AppConfig.ProgrammingPointClass) ? "WeltaRia.ProgrammingPoints.ProgrammingPoints" : AppConfig.ProgrammingPointClass;
            // LoadFrom loads by file path. CreateInstance ignores case and returns null when the
            // class is not found, and the cast throws if the object is not an AProgrammingPoints.
            AProgrammingPoints oProgrammingPoints = (AProgrammingPoints)Assembly.LoadFrom(sFile).CreateInstance(sClassName, true);
            if (oProgrammingPoints == null)
                throw new System.ApplicationException("Could not create Programming Point object " + sAssembly + "." + sClassName);
            return oProgrammingPoints;
        }
    }
}
