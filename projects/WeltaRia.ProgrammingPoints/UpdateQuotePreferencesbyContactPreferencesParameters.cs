/*
 * Parameter object that forwards the application object and quotation to its base and adds a
 * settable preferences list and contact.
 */
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Preferences;

namespace WeltaRia.ProgrammingPoints
{
    public class UpdateQuotePreferencesbyContactPreferencesParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// The constructor sets neither this property nor Contact, so both keep their default
        /// values until assigned.
        /// </summary>
        public clsPreferencesList ConfiguratorPreferences { get; set; }

        public ClientsStruct Contact { get; set; }

        public UpdateQuotePreferencesbyContactPreferencesParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
}
