/*
 * Holds a product group's ID and name, set once by the constructor and then exposed only through
 * read-only properties, with no other behaviour.
 */
namespace TormeVex.ProductGroups
{
	public class clsProductGroupShell
	{
		#region " Private Variables "
		private int m_iProductGroupID;
		private string m_sProductGroupName;
		#endregion
		
		#region " Constructor "
		public clsProductGroupShell(int ID, string Name)
		{
			m_iProductGroupID = ID;
			m_sProductGroupName = Name;
		}
		#endregion

		#region " Public Properties "
		public int ID
		{
			get { return m_iProductGroupID; }
		}
		
		public string Name
		{
			get { return m_sProductGroupName; }
		}

		#endregion

	}
}
