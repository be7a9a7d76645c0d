namespace ZALDETIA.NonConfiguredParts
{
	/// <summary>Unit of an item's length.</summary>
	public enum UnitOfMeasurement
	{
		inches
	}
}
