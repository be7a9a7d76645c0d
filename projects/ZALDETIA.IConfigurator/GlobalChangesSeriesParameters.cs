/*
 * Holds the line item master, the change and the series list or single windowset it applies to,
 * along with flags for how the change runs. The error, result XML and PK messages come back in the
 * same object. The XML round trip lets ApplyGlobalChangesSeries(ref String) pass it all as one
 * string.
 */
using TormeVex.Quotation;

namespace WeltaRia
{
    /// <summary>A change applied to the lines of a series (or one window set) of a line item master, and its results.</summary>
    public partial class GlobalChangesSeriesParameters
    {
        public clsLineItemMaster LIM { get; set; }
        public string Change { get; set; }
        public string SeriesList { get; set; }
        public int SpecificWSID { get; set; }
        public bool DoUpdateLinesLogic { get; set; }
        public bool ShowAdditionalInfo { get; set; }
        public string ErrorMessage { get; set; }
        public string ResultXml { get; set; }
        public string PKUpdateMessages { get; set; }

        public GlobalChangesSeriesParameters()
        {
        }

        /// <summary>
        /// Fills only the inputs. ErrorMessage, ResultXml and PKUpdateMessages stay null, and
        /// SynchronizationContextInt stays 0, until something sets them.
        /// </summary>
        public GlobalChangesSeriesParameters(clsLineItemMaster lim, string change, string seriesList, int specificWSID,
            bool doUpdateLinesLogic, bool showAdditionalInfo)
        {
            LIM = lim;
            Change = change;
            SeriesList = seriesList;
            SpecificWSID = specificWSID;
            DoUpdateLinesLogic = doUpdateLinesLogic;
            ShowAdditionalInfo = showAdditionalInfo;
        }

        public string GetSerialization()
        {
            return TormeVex.ConfiguratorParameterSerialization.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            TormeVex.ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
