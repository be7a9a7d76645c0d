/*
 * Declares a marker attribute for classes, usable once per class and not inherited, with four
 * boolean flags that start false and can be set by name when applied.
 */
using System;

namespace WeltaRia
{
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public sealed class Certified64Bit : Attribute
    {
        public Certified64Bit()
        {
            LoadsPK = false;
            UsesProgrammingPoints = false;
            UsesServerLogic = false;
            UsesReports = false;
        }
        public bool LoadsPK { get; set; }
        public bool UsesProgrammingPoints { get; set; }
        public bool UsesServerLogic { get; set; }
        public bool UsesReports { get; set; }
    }
}
