/*
 * Wraps one vendor data row and reads its columns by position: id, name, two address parts and a
 * fax/email method number. Address joins the two parts, and NameAddress and ToString put the name
 * in front of it, so a Vendor displays as "name - address". POFaxEmailMethod shows a message box
 * and falls back to 0 when its column does not parse.
 */
using System;
using System.Data;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
	public class Vendor
	{
        private BaseDataAccess m_oDA;
        private DataRow        m_dr;

		public Vendor( BaseDataAccess oDA, DataRow dr )
		{
            m_oDA = oDA;
            m_dr  = dr;
		}

        public string Name
        {
            get { return Convert.ToString( m_dr.ItemArray[1] ); }
        }

        public string VendorID
        {
            get { return Convert.ToString( m_dr.ItemArray[0] ); }
        }

        public string Address
        {
            get 
            {
                // Example: "12 Main" and "Suite 4" give "12 Main; Suite 4"; "12 Main" alone gives
                // "12 Main"; "Suite 4" alone gives "Suite 4"; two empty parts give "".
                string sAddress = "";
                if (Convert.ToString(m_dr.ItemArray[2]) != "")
                    sAddress = m_dr.ItemArray[2].ToString() + "; ";
                if (Convert.ToString(m_dr.ItemArray[3]) != "")
                {
                    if (sAddress == "")
                        sAddress = m_dr.ItemArray[3].ToString();
                    else
                        sAddress += m_dr.ItemArray[3].ToString();
                }
                else if (sAddress.Trim() != "")
                    sAddress = sAddress.Substring(0, sAddress.Length - 2 );
                    
                return sAddress;
            }
        }

        public string NameAddress
        {
            get { return Name + " - " + Address; }
        }

        public override string ToString()
        {
            return NameAddress;
        }

        public int POFaxEmailMethod
        {
            get
            {
                try
                {
                    // Empty, DBNull or non-numeric text makes int.Parse throw, which is handled
                    // below.
                    return int.Parse(m_dr.ItemArray[4].ToString());
                }
                catch (Exception)
                {
                    MessageBox.Show("POFaxEmailMethod column does not have a valid method number", "PO Method Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    // The dialog appears on every failed read, and callers get 0 in that case.
                    return 0;
                }
            }
        }
    }
}
