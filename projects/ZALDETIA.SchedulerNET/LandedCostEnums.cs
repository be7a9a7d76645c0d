/*
 * Defines enumerations for how landed cost is typed, distributed, filtered and rated, with
 * Description labels on members whose names run several words together.
 */
using System;
using System.ComponentModel;

namespace ZALDETIA.SchedulerNET
{
	public enum LandedCostCostType
	{
		Auto,
		Fixed,
		Manual
	}
	
	public enum LandedCostDistributionMethod
	{
		[Description("Base and Landed Cost")]
		BaseAndLandedCost,
		[Description("Base Cost")]
		BaseCost,
		Quantity,
		Volume,
		Weight,
		[Description("Not Distributed")]
		NotDistributed,
		Part
	}

	public enum LandedCostFilterType
	{
		Item,
		Range,
		PurchasedPartsGroup,
		AllItemsTrue,
		/// <summary>
		/// ItemFilter and ItemPriceRangeFilter are aliases that reuse the values of Item (0) and
		/// Range (1), so they compare equal to those members.
		/// </summary>
		ItemFilter = Item,
		ItemPriceRangeFilter = Range
	}

	public enum LandedCostItemFilterType
	{
		Category,
		Class,
		Group
	}

	public enum LandedCostRangeFilterMethod
	{
		[Description("Base and Landed Cost")]
		BaseAndLandedCost,
		[Description("Base Cost")]
		BaseCost,
		Quantity,
		Volume,
		Weight
	}

	public enum LandedCostRateType
	{
		[Description("Base and Landed Cost")]
		BaseAndLandedCost,
		[Description("Base Cost")]
		BaseCost,
		Quantity,
		Volume,
		Weight,
		None,
		Part
	}
}
