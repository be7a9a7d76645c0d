/*
 * An ID-and-name pair for a ship method; a new instance has ID 0 and an empty name, and Clone
 * returns a separate POShipMethod holding the same two values.
 */
using System;
using System.Data.SqlClient;

namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Summary description for POShipMethod.
	/// </summary>
    public class POShipMethod : ICloneable
	{
		private int			i_ShipMethodID;
		private string		m_Name;

		
		public POShipMethod()
		{
			i_ShipMethodID = 0;
			m_Name  = "";

		}


        #region ICloneable Members

        public object Clone()
        {
            POShipMethod oClone = new POShipMethod();
            oClone.ShipMethodID = this.ShipMethodID;
            oClone.Name = this.Name;
            return oClone;
        }

        #endregion

        public int ShipMethodID
		{
			get{ return i_ShipMethodID;}
			set{ i_ShipMethodID = value;}
		}

		public string Name
		{
			get{ return m_Name;}
			set{ m_Name = value;}
		}
	}
}
