namespace WeltaRiaEditor.PPEditorConformanceRules
{
	/// <summary>
	/// Specifies the types of ParadigmPlus table scripts.
	/// </summary>
	public enum PKScriptDevelopmentTypes
	{ 
		/// <summary>
		/// Indicates none of the specific script types.
		/// </summary>
		Undetermined = 0,
		/// <summary>
		/// Indicates a PK script.
		/// </summary>
		Standard = 1,
		/// <summary>
		/// Indicates a custom script.
		/// </summary>
		Custom = 2,
		/// <summary>
		/// Indicates all scripts.
		/// </summary>
		All = 3
	}
}
