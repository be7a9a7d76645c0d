/*
 * Pairs a client Guid with a name and a ship state string. All three start as Guid.Empty or empty
 * strings, set at declaration and again in the constructor, so no getter returns null unless null
 * is assigned.
 */
using System;
using System.Data.SqlClient;

using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class ClientShipInfo
    {
        Guid m_gID = Guid.Empty;
        string m_sName = "";
        string m_sShipState = "";

        public ClientShipInfo()
        {
            m_gID = System.Guid.Empty;
            m_sName = "";
            m_sShipState = "";
        }

		public Guid ID
		{
			get {return m_gID;}
			set {m_gID = value;}
		}

		public string Name
		{
			get {return m_sName;}
			set {m_sName = value;}
		}

		public string ShipState
		{
			get {return m_sShipState;}
			set {m_sShipState = value;}
		}
    } // END class ClientShipInfo
}
