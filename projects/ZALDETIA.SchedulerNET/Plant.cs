/*
 * Holds a plant's ID, name and value, and PlantList adds a copy method. CloneMe builds a new
 * object field by field, so a cloned list shares no Plant instances with its source.
 */
using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for Plant.
	/// </summary>
	public class Plant
	{
		private int m_ID = 0;
		private string m_Name = "";
		private int m_Value = 0;

		public Plant()
		{}

		public int ID
		{
			get { return m_ID; }
			set { m_ID = value; }
		}

		public string Name
		{
			get { return m_Name; }
			set { m_Name = value; }
		}

		public int Value
		{
			get { return m_Value; }
			set { m_Value = value; }
		}

		public Plant CloneMe()
		{
			Plant newOne = new Plant();

			newOne.ID = this.ID;
			newOne.Name = this.Name;
			newOne.Value = this.Value;

			return newOne;
		}
	}

	public class PlantList : System.Collections.Generic.List<Plant>
	{
		/// <summary>
		/// Copies the list in order; an empty list gives an empty clone. A null element would throw
		/// when its CloneMe is called.
		/// </summary>
		public PlantList CloneMe()
		{
			PlantList l = new PlantList();

            foreach (Plant e in this)
			{
				l.Add( e.CloneMe() );
			}

			return l;
		}
	}
}
