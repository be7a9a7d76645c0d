/*
 * A named security status with a level and the actions it accepts.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class LimitedActions
    {
        public string GroupName { get; set; }
        public string AssociatedSecurity { get; set; }
        public string StatusName { get; set; }
        public int StatusLevel { get; set; }
        /// <summary>
        /// Its enum type has no named members, so only 0 exists without casts.
        /// </summary>
        public LimitedActionsAcceptedActions AcceptedActions { get; set; }

    }
}
