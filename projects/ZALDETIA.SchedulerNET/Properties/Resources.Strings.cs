namespace ZALDETIA.SchedulerNET.Properties
{
    internal partial class Resources
    {
        /// <summary>The purchase order approval texts.</summary>
        internal class Strings
        {
            private static global::System.Resources.ResourceManager resourceMan;

            internal static global::System.Resources.ResourceManager ResourceManager
            {
                get
                {
                    if (object.ReferenceEquals(resourceMan, null))
                        resourceMan = new global::System.Resources.ResourceManager("ZALDETIA.SchedulerNET.Properties.Strings", typeof(Strings).Assembly);
                    return resourceMan;
                }
            }

            internal static string POApprovalTooltip
            {
                get { return ResourceManager.GetString("POApprovalTooltip"); }
            }

            internal static string POApprovalWarningMessage
            {
                get { return ResourceManager.GetString("POApprovalWarningMessage"); }
            }

            internal static string POApprovalEmailSubject
            {
                get { return ResourceManager.GetString("POApprovalEmailSubject"); }
            }

            internal static string POApprovalEmailMessage
            {
                get { return ResourceManager.GetString("POApprovalEmailMessage"); }
            }

            internal static string POApprovedOrUnApprovedEmailSubject
            {
                get { return ResourceManager.GetString("POApprovedOrUnApprovedEmailSubject"); }
            }

            internal static string POApprovedOrUnApprovedEmailMessage
            {
                get { return ResourceManager.GetString("POApprovedOrUnApprovedEmailMessage"); }
            }
        }
    }
}
