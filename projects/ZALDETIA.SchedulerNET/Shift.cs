/*
 * Holds a shift's ID, owner ID, start hour, start minute, duration and description as plain
 * settable values, with no validation or derived values.
 */
namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for Shift.
	/// </summary>


	public class Shift
	{
        #region MemberVariables

		private int		    iID;
		private int		    iOwnerID;
		/// <summary>
		/// The start hour and minute are doubles and are not range-checked, so fractional or
		/// out-of-range values such as 25 are stored as given.
		/// </summary>
		private double		fStartHour;
		private double		fStartMinute;
		private double		fDuration;
		/// <summary>
		/// The description stays null until it is set, because the constructor does not set it.
		/// </summary>
		private string		sDescription; 

        #endregion

        #region Constructor/Destructor

		public Shift()
		{   
		}
		#endregion

        #region Properties

		public int ID
		{
			get { return iID; }
			set { iID = value; }
		}
		public int OwnerID
		{
			get { return iOwnerID; }
			set { iOwnerID = value; }
		}
		public double StartHour
		{
			get { return fStartHour; }
			set { fStartHour = value; }
		}
		public double StartMinute
		{
			get { return fStartMinute; }
			set { fStartMinute = value; }
		}
		public double Duration
		{
			get { return fDuration; }
			set { fDuration = value; }
		}
		public string Description
		{
			get { return sDescription; }
			set { sDescription = value; }
		}

        #endregion

	}
}
