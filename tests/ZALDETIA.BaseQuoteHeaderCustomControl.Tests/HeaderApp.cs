/*
 * Builds an application object for the header tests. It writes CustomXML, wrapped in a Config
 * element, to a fresh temporary folder under the configuration's own file name. It then loads
 * clsApplicationConfiguration from that folder and deletes the folder. The user's SecurityXML is
 * made from a comma-separated list of rights, and one local data access serves as both
 * LocalDataAccess and DataAccess.
 */
using System;
using System.IO;
using System.Linq;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess.Tests;
using ZALDETIA.User;

namespace ZALDETIA.BaseQuoteHeaderCustomControl.Tests
{
    /// <summary>The application object as the client makes it: the configuration read from its file, the user, the local data access.</summary>
    static class HeaderApp
    {
        public const string CustomXML =
            "<CustomXML>" +
            "<PackagingOptions><Option>Crate</Option><Option>Pallet</Option></PackagingOptions>" +
            "<TakenByOptions><Option>Ann</Option><Option Security=\"CALRILIN_TakeOrders\">Bob</Option></TakenByOptions>" +
            "<LockoutOptions><Option>Released</Option><Option>Hold</Option></LockoutOptions>" +
            "<BrandsForLeadTime>3,7</BrandsForLeadTime>" +
            "<CustomQuoteHeader>" +
            "<Packaging><Visible>true</Visible><Name>Crating:</Name></Packaging>" +
            "<ERPNumber><Visible>true</Visible><Name>ERP #</Name><ReadOnly>false</ReadOnly><OverrideEditSecurity>CALRILIN_EditERP</OverrideEditSecurity></ERPNumber>" +
            "</CustomQuoteHeader>" +
            "</CustomXML>";

        public static clsApplicationObject Create(LocalDatabase db, string rights)
        {
            string folder = Path.Combine(Path.GetTempPath(), "QuoteHeaderTests-" + Guid.NewGuid());
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<Config>" + CustomXML + "</Config>");
            clsApplicationConfiguration config = new clsApplicationConfiguration(folder);
            // The folder is gone once the constructor returns, so the tests rely on the
            // configuration having been read during construction.
            Directory.Delete(folder, true);
            // Each right becomes an element with Value 1. For example, "CALRILIN_TakeOrders" gives
            // <Security><CALRILIN_TakeOrders Value="1" /></Security>, and an empty string gives an
            // empty Security element.
            string security = "<Security>" + string.Concat(rights.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(r => "<" + r + " Value=\"1\" />")) + "</Security>";
            ZALDETIA.LocalDataAccess.clsDataAccess local = db.Open();
            return new clsApplicationObject { AppConfig = config, User = new clsUser { UserID = db.UserID, SecurityXML = security }, LocalDataAccess = local, DataAccess = local };
        }
    }
}
