/*
 * Carries a small subset of an item's fields, such as code, category, location and the purchase
 * flags, for use in lists. Nested IComparer classes order such lists by one field, either
 * ascending or descending. Each comparer casts both arguments to this type, so sorting a list that
 * holds other objects throws InvalidCastException. Several descending comparers reverse an
 * ascending string comparison through the private SortHelper.SwitchOrdering.
 */
using System;
using System.Collections;

namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Summary description for InventoryItemLimitedInfo.
	/// </summary>
	public class InventoryItemLimitedInfo
	{
		private int m_iItemID;
		private string m_sCode;
		private string m_sCategory;
		private string m_sDescription;
		private int m_iItemTypeID;
		private string m_sLocation;
		private bool m_bPurchasedItem;
		private bool m_bSpecialOrder;
		private bool m_bResell;
        private DateTime m_sObsoleteDate;

		/// <summary>
		/// Category is not set here and stays null. String.Compare orders a null before any string,
		/// so such items come first in an ascending category sort. ObsoleteDate starts at
		/// DateTime.MinValue.
		/// </summary>
		public InventoryItemLimitedInfo()
		{
			m_iItemID = 0;
			m_sCode = "";
			m_sDescription = "";
			m_sLocation = "";
			m_sObsoleteDate = DateTime.MinValue;
		}



		
		/// <summary>
		/// Copies all ten properties into a new instance. Each one is a string, number, boolean or
		/// date, so the copy holds no mutable object shared with the source.
		/// </summary>
		public InventoryItemLimitedInfo CloneMe()
		{
			return new InventoryItemLimitedInfo() 
			{
				ItemID = this.ItemID,
				Code = this.Code,
				Category = this.Category,
				Description = this.Description,
				ItemType = this.ItemType,
				Location = this.Location,
				PurchasedItem = this.PurchasedItem,
				SpecialOrder = this.SpecialOrder,
				Resell = this.Resell,
				ObsoleteDate = this.ObsoleteDate
			};
		}

		public int ItemID
		{
			get {return m_iItemID;}
			set {m_iItemID = value;}
		}

		public string Code
		{
			get {return m_sCode;}
			set {m_sCode = value;}
		}

		public string Category
		{
			get {return m_sCategory;}
			set {m_sCategory = value;}
		}

		public string Description
		{
			get {return m_sDescription;}
			set {m_sDescription = value;}
		}

		public int ItemType
		{
			get {return m_iItemTypeID;}
			set {m_iItemTypeID = value;}
		}

		public string Location
		{
			get {return m_sLocation;}
			set {m_sLocation = value;}
		}

		public bool PurchasedItem
		{
			get {return m_bPurchasedItem;}
			set {m_bPurchasedItem = value;}
		}

		public bool SpecialOrder
		{
			get {return m_bSpecialOrder;}
			set {m_bSpecialOrder = value;}
		}

		public bool Resell
		{
			get {return m_bResell;}
			set {m_bResell = value;}
		}


        public DateTime ObsoleteDate
		{
			get {return m_sObsoleteDate;}
			set {m_sObsoleteDate = value;}
		}

		/// <summary>
		/// Compares codes as numbers when both parse as Int32, so "9" sorts before "10".
		/// </summary>
		public class clsSortByCode : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				// Int32.Parse throws on a null, empty or non-numeric code or on one outside the
				// Int32 range, and the catch then falls back to comparing the codes as text.
				try
				{
					int code1 = Int32.Parse(s1.Code);
					int code2 = Int32.Parse(s2.Code);
					if (code1 < code2) result = -1;
					else if (code1 > code2) result = 1;
					else result = 0;
				}
				catch
				{
					// When either code is not numeric, for example "A1" against "10", the codes
					// are compared as culture-sensitive, case-sensitive text.
					result = String.Compare(s1.Code, s2.Code);
				}
				return result;
			}
		}

		/// <summary>
		/// Numeric codes are put largest first by swapping the -1 and 1 results directly.
		/// </summary>
		public class clsSortByCodeDesc : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				try
				{
					int code1 = Int32.Parse(s1.Code);
					int code2 = Int32.Parse(s2.Code);

					if (code1 < code2) result = 1;
					else if (code1 > code2) result = -1;
					else result = 0;
				}
				catch
				{
					// This text fallback ignores case, and SwitchOrdering reverses its result.
					result = SortHelper.SwitchOrdering(String.Compare(s1.Code, s2.Code, true));
				}
				return result;
			}
		}

		/// <summary>
		/// Compares categories ignoring case, so "bolts" and "Bolts" count as equal.
		/// </summary>
		public class clsSortByCategory : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				return String.Compare(s1.Category, s2.Category, true);
			}
		}

		public class clsSortByCategoryDesc : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				return SortHelper.SwitchOrdering(String.Compare(s1.Category, s2.Category, true));
			}
		}

		/// <summary>
		/// Compares locations ignoring case. The constructor sets Location to an empty string,
		/// which sorts before any non-empty location.
		/// </summary>
		public class clsSortByLocation : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				return String.Compare(s1.Location, s2.Location, true);
			}
		}

		public class clsSortByLocationDesc : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				return SortHelper.SwitchOrdering(String.Compare(s1.Location, s2.Location, true));
			}
		}

		/// <summary>
		/// Compares the type numbers as text, so type 10 sorts before type 9, and type 2 sorts
		/// after type 10.
		/// </summary>
		public class clsSortByItemType : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				return String.Compare(s1.ItemType.ToString(), s2.ItemType.ToString(), true);
			}
		}

		public class clsSortByItemTypeDesc : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;
				return SortHelper.SwitchOrdering(String.Compare(s1.ItemType.ToString(), s2.ItemType.ToString(), true));
			}
		}

		/// <summary>
		/// Items flagged as purchased sort before unflagged ones, and two items with the same flag
		/// compare as equal.
		/// </summary>
		public class clsSortByPurchasedItem : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;

				if (s1.PurchasedItem == true && s2.PurchasedItem == false)
				{
					result = -1;
				} 
				else if (s1.PurchasedItem == false && s2.PurchasedItem == true)
				{
					result = 1;
				}
				else
				{
					result = 0;
				}
				return result;
			}
		}

		public class clsSortByPurchasedItemDesc : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;

				if (s1.PurchasedItem == true && s2.PurchasedItem == false)
				{
					result = 1;
				} 
				else if (s1.PurchasedItem == false && s2.PurchasedItem == true)
				{
					result = -1;
				}
				else
				{
					result = 0;
				}
				return SortHelper.SwitchOrdering(result);
			}
		}


		/// <summary>
		/// Items flagged as special order sort first, and items with the same flag compare as
		/// equal.
		/// </summary>
		public class clsSortBySpecialOrder : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;

				if (s1.SpecialOrder == true && s2.SpecialOrder == false)
				{
					result = -1;
				} 
				else if (s1.SpecialOrder == false && s2.SpecialOrder == true)
				{
					result = 1;
				}
				else
				{
					result = 0;
				}
				return result;
			}
		}

		public class clsSortBySpecialOrderDesc : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;

				if (s1.SpecialOrder == true && s2.SpecialOrder == false)
				{
					result = 1;
				} 
				else if (s1.SpecialOrder == false && s2.SpecialOrder == true)
				{
					result = -1;
				}
				else
				{
					result = 0;
				}
				return SortHelper.SwitchOrdering(result);
			}
		}


		/// <summary>
		/// Items flagged for resale sort first, and items with the same flag compare as equal.
		/// </summary>
		public class clsSortByResell : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;

				if (s1.Resell == true && s2.Resell == false)
				{
					result = -1;
				} 
				else if (s1.Resell == false && s2.Resell == true)
				{
					result = 1;
				}
				else
				{
					result = 0;
				}
				return result;
			}
		}

		public class clsSortByResellDesc : IComparer
		{
			int IComparer.Compare( Object o1, Object o2 )
			{
				int result = 0;
			
				InventoryItemLimitedInfo s1;
				InventoryItemLimitedInfo s2;

				s1 = (InventoryItemLimitedInfo)o1;
				s2 = (InventoryItemLimitedInfo)o2;

				if (s1.Resell == true && s2.Resell == false)
				{
					result = 1;
				} 
				else if (s1.Resell == false && s2.Resell == true)
				{
					result = -1;
				}
				else
				{
					result = 0;
				}
				return SortHelper.SwitchOrdering(result);
			}
		}

		/// <summary>
		/// Turns an ascending comparison result into a descending one for the comparers above.
		/// </summary>
		private class SortHelper
		{
			public static int SwitchOrdering(int asc)
			{
				// Only the exact values -1 and 1 are swapped, and any other value is returned as
				// it is.
				switch(asc)
				{
					case -1:
						return 1;
					case 0:
						return 0;
					case 1:
						return -1;
					default:
						return asc;
				}
			}
		}

	}
}
