/*
 * Two public fields, not properties, hold the BackendName and Email strings.
 */
using ZALDETIA.DataServices;

namespace WeltaRiaEditor {
    public class PKVendors {
        public string BackendName;
        public string Email;

        public PKVendors() {
        }
    }
}
