/*
 * Holds one catalogue item as plain properties. LocalDataAccess.GetItem fills them from the first
 * matching row and leaves a property at its default where the column is null; when no row matches,
 * every property keeps its default.
 */
using System;
using System.Drawing;

namespace ZALDETIA.NonConfiguredParts
{
	/// <summary>
	/// One catalogue item that is sold as it is, without configuration.
	/// </summary>
	public class NonConfigItem
	{
		public Guid ID { get; set; }
		public string ItemNumber { get; set; }
		public string Class { get; set; }
		public string Description { get; set; }
		public string ExtraData { get; set; }
		public float Price { get; set; }
		public string UOM { get; set; }
		public bool QuantityCanHaveDecimal { get; set; }
		/// <summary>
		/// If any length column can't be read, all six length settings are reset together to false,
		/// 0, None and inches.
		/// </summary>
		public bool CanHaveLength { get; set; }
		public float MinLength { get; set; }
		public float MaxLength { get; set; }
		public bool CanRoundLength { get; set; }
		public UnitOfMeasurement LengthUOM { get; set; }
		public RoundingTypes RoundingType { get; set; }
		public Image Image { get; set; }
		public Guid DiscountID { get; set; }
		public bool Taxable { get; set; }
	}
}
