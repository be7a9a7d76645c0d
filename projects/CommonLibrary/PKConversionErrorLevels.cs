namespace CommonLibrary
{
	/// <summary>
	/// The level of a message in a configurator's changes XML (its ErrorLevel attribute). Level 1
	/// is a warning: PKConversionResult finds it by text search.
	/// </summary>
	public enum PKConversionErrorLevels
	{
		/// <summary>Ends a stock unit update as a hard stop.</summary>
		Information = 0,
		/// <summary>Ends a stock unit update as a fatal error.</summary>
		Error = 2,
	}
}
