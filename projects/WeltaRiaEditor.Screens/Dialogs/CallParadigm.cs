using System;
using System.Collections;
using System.Data.SqlClient;
using System.Drawing;
using WeltaRia;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Starts the configurator for the editor's window standards, as 239's frmWindowStandards calls
    /// it: 172's `WindowAndDoorConfigurator` over the catalog (remote, debug mode, the editor's user,
    /// brand, client folder and icon), whose `NewWindowStandard`/`EditWindowStandard` show the product
    /// selection and drawing and save the standard. 239's EDIIntegration saves its EDI standards
    /// through `NewEDIStandard`/`EditEDIStandard` into the integration database's ParadigmEDI table;
    /// no part holds a configurator call that configures an EDI standard's product, so its WSID and
    /// XML are only kept as handed in. In no part; written from its callers.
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

        /// <summary>Saves the EDI standard's code, description and customer item number under ID (a new
        /// ID when empty), adding its row or changing the one there; true when a row was written.</summary>
        public bool NewEDIStandard(ref Guid ID, string EDICode, string Description, string ConnectionString, string CustomerItemNumber)
        {
            if (ID == Guid.Empty)
                ID = Guid.NewGuid();
            return SaveEDIStandard("if exists (select ID from ParadigmEDI where ID = @ID) " +
                "update ParadigmEDI set EDICode = @EDICode, Description = @Description, CustomerItemNum = @CustomerItemNum where ID = @ID " +
                "else insert into ParadigmEDI (ID, EDICode, Description, CustomerItemNum) values (@ID, @EDICode, @Description, @CustomerItemNum)",
                ConnectionString, ID, EDICode, Description, CustomerItemNumber, null);
        }

        /// <summary>Saves the EDI standard's fields with its product (WSID and XML) as handed in; true when its row was there.</summary>
        public bool EditEDIStandard(Guid ID, string EDICode, string Description, string ConnectionString, int WSID, string Serialization, string CustomerItemNumber)
        {
            return SaveEDIStandard("update ParadigmEDI set EDICode = @EDICode, Description = @Description, CustomerItemNum = @CustomerItemNum, " +
                "WSID = @WSID, XML = @XML where ID = @ID", ConnectionString, ID, EDICode, Description, CustomerItemNumber, cmd =>
                {
                    cmd.Parameters.AddWithValue("@WSID", WSID);
                    cmd.Parameters.AddWithValue("@XML", Serialization);
                });
        }

        private static bool SaveEDIStandard(string SQL, string ConnectionString, Guid ID, string EDICode, string Description, string CustomerItemNumber, Action<SqlCommand> addParameters)
        {
            using (SqlConnection cn = new SqlConnection(ConnectionString))
            {
                cn.Open();
                using (SqlCommand cmd = new SqlCommand(SQL, cn))
                {
                    cmd.Parameters.AddWithValue("@ID", ID);
                    cmd.Parameters.AddWithValue("@EDICode", EDICode);
                    cmd.Parameters.AddWithValue("@Description", Description);
                    cmd.Parameters.AddWithValue("@CustomerItemNum", CustomerItemNumber);
                    addParameters?.Invoke(cmd);
                    return cmd.ExecuteNonQuery() > 0;
                }
            }
        }
    }
}
