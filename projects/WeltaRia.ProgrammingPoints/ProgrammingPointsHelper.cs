/*
 * Creates the customer's programming points by loading an assembly by name, falling back to
 * default assembly and class names when the configuration leaves them empty.
 */
using System;
using System.Reflection;
using ZALDETIA.ApplicationConfiguration;

namespace WeltaRia.ProgrammingPoints
{
    public static partial class ProgrammingPointsHelper
    {
        /// <summary>
        /// The customer's programming points: class ProgrammingPointClass of assembly
        /// ProgrammingPointAssembly, else the default ones (WeltaRia.ProgrammingPoints.ProgrammingPoints
        /// of assembly ProgrammingPoints).
        /// </summary>
        public static AProgrammingPoints CreateProgrammingPoints(clsApplicationConfiguration AppConfig)
        {
            string sAssembly = string.IsNullOrEmpty(AppConfig.ProgrammingPointAssembly) ? "ProgrammingPoints" : AppConfig.ProgrammingPointAssembly;
            string sClassName = string.IsNullOrEmpty(AppConfig.ProgrammingPointClass) ? "WeltaRia.ProgrammingPoints.ProgrammingPoints" : AppConfig.ProgrammingPointClass;
            // Assembly.Load resolves by name and throws if the assembly is not found.
            // CreateInstance ignores case and returns null for an unknown class, which the check
            // below turns into an ApplicationException.
            AProgrammingPoints oProgrammingPoints = (AProgrammingPoints)Assembly.Load(sAssembly).CreateInstance(sClassName, true);
            if (oProgrammingPoints == null)
                throw new ApplicationException("Could not create Programming Point object " + sAssembly + "." + sClassName);
            return oProgrammingPoints;
        }
    }
}
