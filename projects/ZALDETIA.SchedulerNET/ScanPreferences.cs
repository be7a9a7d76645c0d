/*
 * A name/value pair of strings, each starting empty, so readers get an empty string rather than
 * null until a value is set.
 */
namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// ECO 528
    /// </summary>
    public class ScanPreferences
    {
        private string gValue = string.Empty;
        private string gName = string.Empty;

        public string Value
        {
            get { return gValue; }
            set { gValue = value; }
        }
        public string Name
        {
            get { return gName; }
            set { gName = value; }
        }
    }
}
