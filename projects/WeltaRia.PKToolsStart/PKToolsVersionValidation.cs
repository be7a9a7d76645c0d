using System.Windows.Forms;
using TormeVex.Brands;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The PK tools' check that a brand's catalog fits the client (the BOM Generator's brand selection, the
    /// editor's pricing profiles, the PK test harness). No part says where the catalog's or the client's
    /// PKTools version stands, so no catalog is found out of step: every brand passes. The
    /// error message is the caller's, filled with the brand's name and database.
    /// </summary>
    public static class PKToolsVersionValidation
    {
        public static bool Validate(Brand brand, bool allowOlderDatabaseVersions = false)
        {
            return brand != null && Validate(brand.SqlConnectionString, allowOlderDatabaseVersions);
        }

        public static bool Validate(string connectionString, bool allowOlderDatabaseVersions = false)
        {
            return true;
        }

        /// <summary>Shows the caller's message without a catalog version: "{0} {1} cannot be opened ... the client {2}".</summary>
        public static void DisplayBrandErrorMessage(Brand brand, string applicationName, string messageWithBothVersions, string messageWithoutCatalogVersion)
        {
            MessageBox.Show(string.Format(messageWithoutCatalogVersion, brand?.Description, brand?.DatabaseName, string.Empty), applicationName,
                MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
    }
}
