namespace WeltaRia.Data 
{
	/// <summary>
	/// An enumeration representing backend SQL connections used by the application
	/// </summary>
	internal enum SQLConnectionTypes
	{
		/// <summary>
		/// Members have implicit values 0 to 4 in declaration order. Inserting or reordering
		/// renumbers every later member, which breaks any code that stores or casts these as
		/// integers.
		/// </summary>
		ParadigmPlus,
		Braberen,
		FENMEROSchema,
		Scheduler,
		Inventory
	}
	
	/// <summary>
	/// An enumeration of the types of stored NFRC ratings tables
	/// </summary>
	internal enum NFRCRatingsTableTypes
	{

	/// <summary>
	/// Implicit values 0, 1 and 2 follow declaration order. Adding a member anywhere but the end
	/// shifts the numbers of those after it.
	/// </summary>
	NFRCRatings ,

	NFRCRatingsStaging ,

	NFRCRatingsRelease ,

	None

	}  // NfrcRatingsTableTypes


    /// <summary>
    /// A enumeration to discern the type of AVSA Namespacing Level
    /// </summary>
    public enum QAPairQuestionLevel
    {
        /// <summary>
        /// Representing any generic system
        /// </summary>
        Unspecified = 0,

        /// <summary>
        /// Representing a Window-based system
        /// </summary>
        Window = 1,

        /// <summary>
        /// Representing a Wrapping-based system
        /// </summary>
        Wrapping = 2,

        /// <summary>
        /// Representing a Layout-based system
        /// </summary>
        Layout = 3,

        /// <summary>
        /// Representing a Grill Pattern-based system
        /// </summary>
        GrillePattern = 4,

        /// <summary>
        /// Representing a Grill App-based system
        /// </summary>
        GrilleApp = 5

    } //QAPairQuestionLevel

}
