namespace ZALDETIA.WinControls.Data 
{
	#region Enums
	/// <summary>
	/// Specifies the type of work day
	/// </summary>
	public enum WorkDayType 
	{
		/// <summary>
		/// WorkDay
		/// </summary>
		WorkDay = 0,

		/// <summary>
		/// Weekend
		/// </summary>
		Weekend = 1,
	
		/// <summary>
		/// Holiday
		/// </summary>
		Holiday = 2, 

		/// <summary>
		/// FloatingHoliday
		/// </summary>
		FloatingHoliday = 3 
	}

	/// <summary>
	/// FloatingOfMonth
	/// </summary>
	public enum FloatingOfMonth
	{
		/// <summary>
		/// First
		/// </summary>
		First = 0,

		/// <summary>
		/// Second
		/// </summary>
		Second = 1, 

		/// <summary>
		/// Third
		/// </summary>
		Third = 2, 

		/// <summary>
		/// Fourth
		/// </summary>
		Fourth = 3, 

		/// <summary>
		/// Last
		/// </summary>
		Last = 4
	}

	#endregion
}
