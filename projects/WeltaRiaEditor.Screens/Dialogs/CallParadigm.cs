using System;
using System.Collections;
using System.Drawing;
using WeltaRia;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Starts the configurator for the editor's window standards, as the editor's frmWindowStandards calls
    /// it: the client's `WindowAndDoorConfigurator` over the catalog (remote, debug mode, the editor's user,
    /// brand, client folder and icon), whose `NewWindowStandard`/`EditWindowStandard` show the product
    /// selection and drawing and save the standard; the editor's EDIIntegration's `NewEDIStandard`/`EditEDIStandard`
    /// go to its `NewWindowsetStandardEDI`/`EditWindowsetStandardEDI` the same way. Written from its
    /// callers.
    /// </summary>
    public class CallParadigm
    {
        private readonly WindowAndDoorConfigurator m_oConfigurator = new WindowAndDoorConfigurator();

        public CallParadigm(EditorAppObject appObject, Icon icon)
        {
            m_oConfigurator.RemoteMode = true;
            m_oConfigurator.DebugMode = true;
            m_oConfigurator.AppIcon = icon;
            m_oConfigurator.UserObj = appObject.User?.GetSerialization();
            m_oConfigurator.CurrentBrandID = appObject.CurrentBrand?.BrandID ?? 0;
            m_oConfigurator.OperatingPath = appObject.ApplicationPath;
            m_oConfigurator.PKPath = appObject.ApplicationPath;
            m_oConfigurator.Initialize(null);
        }

        public bool NewWindowStandard(int WID, int? Series, int? ProductType, int? Shape, int? BaseProductType, int? ProductConfig, ref Guid StandardID, ArrayList AllowedGuids, Guid GroupID)
        {
            return m_oConfigurator.NewWindowStandard(WID, Series, ProductType, Shape, BaseProductType, ProductConfig, ref StandardID, AllowedGuids, GroupID);
        }

        public bool EditWindowStandard(int WID, int? Series, int? ProductType, int? Shape, int? BaseProductType, int? ProductConfig, Guid StandardID, ArrayList AllowedGuids, string Name, Guid GroupID)
        {
            return m_oConfigurator.EditWindowStandard(WID, Series, ProductType, Shape, BaseProductType, ProductConfig, StandardID, AllowedGuids, Name, GroupID);
        }

        public bool NewEDIStandard(ref Guid ID, string EDICode, string Description, string ConnectionString, string CustomerItemNumber)
        {
            return m_oConfigurator.NewWindowsetStandardEDI(ref ID, EDICode, ConnectionString, Description, CustomerItemNumber);
        }

        public bool EditEDIStandard(Guid ID, string EDICode, string Description, string ConnectionString, int WSID, string Serialization, string CustomerItemNumber)
        {
            return m_oConfigurator.EditWindowsetStandardEDI(ID, EDICode, ConnectionString, Description, WSID, Serialization, CustomerItemNumber);
        }
    }
}
