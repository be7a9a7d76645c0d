namespace ZALDETIA.NonConfiguredParts
{
	/// <summary>How an item's length is rounded.</summary>
	public enum RoundingTypes
	{
		None
	}
}
