/*
 * Exposes each message of the appointment form as a static property that looks up the same-named
 * key in the embedded Strings resource at the moment it is read.
 */
namespace ResourceSchedulingResource
{
    /// <summary>The appointment form's messages (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// Created once when the type initializes; the base name must match the embedded resource's
        /// name, or every lookup throws MissingManifestResourceException.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ResourceSchedulingResource.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Left null, lookups use the thread's current UI culture; because it is static, setting it
        /// changes every later read for all callers.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string Appointment { get { return resourceManager.GetString("Appointment", Culture); } }

        public static string AppointmentWarning { get { return resourceManager.GetString("AppointmentWarning", Culture); } }

        public static string ContinueAnyway { get { return resourceManager.GetString("ContinueAnyway", Culture); } }

        public static string PleaseAssociateAContactWithThisAppointment { get { return resourceManager.GetString("PleaseAssociateAContactWithThisAppointment", Culture); } }

        public static string PleaseFillInASubjectForThisAppointment { get { return resourceManager.GetString("PleaseFillInASubjectForThisAppointment", Culture); } }

        public static string PleaseFillInDetailsForThisAppointment { get { return resourceManager.GetString("PleaseFillInDetailsForThisAppointment", Culture); } }

        public static string TheEndDateHasToBeAfterTheStartDate { get { return resourceManager.GetString("TheEndDateHasToBeAfterTheStartDate", Culture); } }

        public static string TheEndTimeHasToBeAfterTheStartTime { get { return resourceManager.GetString("TheEndTimeHasToBeAfterTheStartTime", Culture); } }
    }
}
