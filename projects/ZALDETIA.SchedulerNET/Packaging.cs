/*
 * Holds a packaging record's ID, name and weight, which default to 0, an empty string and 0.
 */
namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for Packaging.
	/// </summary>
	public class Packaging
	{
		private int m_PackagingID = 0;
		private string m_Name = "";
		private double m_Weight = 0;
		
		public Packaging()
		{}

		public int PackagingID
		{
			get { return m_PackagingID; }
			set { m_PackagingID = value; }
		}

		public string Name
		{
			get { return m_Name; }
			set { m_Name = value; }
		}

		public double Weight
		{
			get { return m_Weight; }
			set { m_Weight = value; }
		}

		/// <summary>
		/// Returns the name, so string formatting and display of a Packaging show its name and not
		/// its type.
		/// </summary>
		public override string ToString()
		{
			return this.m_Name;
		}
	}
}
