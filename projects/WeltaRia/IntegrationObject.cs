/*
 * Holds one agent's settings as plain settable properties, which IntegrationObjectList writes and
 * reads back by reflection under each property's own name, so renaming a property stops it
 * matching elements already written.
 */
using System;
using System.Threading;

namespace WeltaRia
{
    /// <summary>
    /// One integration agent of an <see cref="IntegrationConfiguration"/>: the class to load and how to run it.
    /// </summary>
    [Serializable]
    public class IntegrationObject
    {
        public string Assembly { get; set; }
        public string Class { get; set; }
        public string Name { get; set; }
        public string AssemblyLocation { get; set; }
        public ObjectTypes ObjectType { get; set; }
        public int Time { get; set; }
        /// <summary>
        /// Written in TimeSpan's invariant text form and read back with TimeSpan.Parse.
        /// </summary>
        public TimeSpan ScheduledTime { get; set; }
        public string RemotingServerName { get; set; }
        public int RemotingTCPPort { get; set; }
        public string WorkingPath { get; set; }
        public bool UseAppDomain { get; set; }
        public int LockID { get; set; }
        /// <summary>
        /// Starts true, so an agent whose written form has no Enabled element loads as enabled.
        /// </summary>
        public bool Enabled { get; set; } = true;
        public bool ResetObjectAfterCycle { get; set; }
        public int ResetObjectEveryXDays { get; set; }
        public TimeSpan ResetObjectAtHHMM { get; set; }
        /// <summary>
        /// Starts as MTA and round-trips through its enum name, like ObjectType.
        /// </summary>
        public ApartmentState ApartmentState { get; set; } = ApartmentState.MTA;
        public bool VerboseDebugging { get; set; }
        public bool Enable64Bit { get; set; }
    }
}
