using System;
using System.Collections.Generic;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The purchasing lists' calls: free-on-board points and purchase order ship methods.</summary>
    public partial class BaseDataAccess
    {
        public virtual List<FreeOnBoard> GetAllFreeOnBoard()
        {
            return FillList<FreeOnBoard>(Query("GetAllFreeOnBoard"));
        }

        /// <summary>Adds the entry (FOBID 0, which then takes the new ID) or renames it.</summary>
        public virtual bool SaveFreeOnBoard(FreeOnBoard FOB)
        {
            object id = Scalar("SaveFreeOnBoard", "@FOBID", FOB.FOBID, "@Name", FOB.Name);
            if (id != null && id != DBNull.Value)
                FOB.FOBID = Convert.ToInt32(id);
            return true;
        }

        /// <summary>Whether purchase orders name the entry.</summary>
        public virtual bool IsExistFreeOnBoard(int FOBID)
        {
            return Convert.ToInt32(Scalar("IsExistFreeOnBoard", "@FOBID", FOBID) ?? 0) > 0;
        }

        public virtual bool DeleteFreeOnBoard(FreeOnBoard FOB)
        {
            Execute("DeleteFreeOnBoard", "@FOBID", FOB.FOBID);
            return true;
        }

        public virtual List<POShipMethod> GetAllPOShipMethod()
        {
            return FillList<POShipMethod>(Query("GetAllPOShipMethod"));
        }

        /// <summary>Adds the ship method (ShipMethodID 0, which then takes the new ID) or renames it.</summary>
        public virtual bool SavePOShipMethod(POShipMethod ShipMethod)
        {
            object id = Scalar("SavePOShipMethod", "@ShipMethodID", ShipMethod.ShipMethodID, "@Name", ShipMethod.Name);
            if (id != null && id != DBNull.Value)
                ShipMethod.ShipMethodID = Convert.ToInt32(id);
            return true;
        }

        public virtual bool DeletePOShipMethod(POShipMethod ShipMethod)
        {
            Execute("DeletePOShipMethod", "@ShipMethodID", ShipMethod.ShipMethodID);
            return true;
        }
    }
}
