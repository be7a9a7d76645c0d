using System;
using System.Collections;
using System.Collections.Generic;

namespace TormeVex.NameValue
{
	/// <summary>
	/// A ModGroup consists of PriceMods and Discounts with the same Grouper.
	/// A ModGroup is an assumption that there is at least one Adjustment (i.e. Base); the PriceMods may have no Adjustment or a Custom Adjustment, but a new clsNameValueVisible is supplied to serve as the (custom) adjustmet in that case
	/// This fact will later be used to automatically provide support for GroupDiscounts.
	/// </summary>
	[Serializable]
	public class ModGroup
	{
		/// <summary>
		/// Every ModGroup has at least one PriceMod, because the constructor inserts a zero-valued
		/// custom Adjustment when none are given.
		/// </summary>
		public clsNameValueVisibleList PriceMods;
		public clsNameValueVisibleList Discounts;
		public string Grouper;

		/// <summary>
		/// The discount amount assigned to each PriceMod, keyed by object reference; the lookup
		/// methods throw KeyNotFoundException for a PriceMod not in this group.
		/// </summary>
		private Dictionary<clsNameValueVisible, double> m_PMod2DiscAmt;
		private double m_dDiscountPercent;
		private double m_dGroupListPrice;
		private bool m_HasNoPriceMod;
		private bool m_CreatedDiscount;

		/// <summary>Returns true iff there were no PriceMods in this group, but one had to be created.</summary>
		public bool HasNoPriceMod
		{
			get{ return m_HasNoPriceMod;}
		}

		/// <summary>Returns true iff there were no Discounts in this group, but one had to be created.</summary>
		public bool CreatedDiscount
		{
			get{ return m_CreatedDiscount; }
		}

		/// <summary>
		/// The discount percent for all PriceMods in the group.
		/// </summary>
		public double DiscountPercent
		{
			get{ return m_dDiscountPercent; }
			set
			{
				m_dDiscountPercent = value;
				// Setting the percent rewrites both the group's discounts and every PriceMod's
				// share.
				UpdatedDiscountPercent();
			}
		}

		/// <summary>
		/// The total list price of all PriceMods in the group.
		/// </summary>
		public double ListPrice
		{
			get{ return m_dGroupListPrice; }
		}


		/// <summary>
		/// Construct a new ModGroup with the provided PriceMods and Discounts.
		/// </summary>
		/// <param name="Grouper">Grouper</param>
		/// <param name="PriceMods">PriceMods in this group.</param>
		/// <param name="Discounts">Discounts in this group.</param>
		public ModGroup( string Grouper, clsNameValueVisibleList PriceMods, clsNameValueVisibleList Discounts)
		{
			this.Grouper = Grouper;
			this.PriceMods = PriceMods;
			this.Discounts = Discounts;

			// A null Discounts list is replaced with an empty one, so later code never has to test
			// it for null.
			if( Discounts == null ) this.Discounts = new clsNameValueVisibleList(1);

			//Handle guarenteed Adjustment
			if( PriceMods == null || PriceMods.Count == 0 )
			{
				//Add a custom adjustment to the group
				this.PriceMods = new clsNameValueVisibleList(1);
				// The placeholder Adjustment starts at 0, so a group made only of discounts has a
				// list price of 0 and its discount is split evenly across PriceMods.
				clsNameValueVisible custom = new clsNameValueVisible("Adjustment", "0", true, false, false);
				custom.Grouper = Grouper;
				this.PriceMods.Add( custom);
				m_HasNoPriceMod = true;
			}
			else
			{
				m_HasNoPriceMod = false;
			}
			// Handled later.
			m_CreatedDiscount = false;

			// Cached total; every method that changes a PriceMod's ValueD must keep this in step.
			m_dGroupListPrice = this.PriceMods.TotalAmount;

			m_PMod2DiscAmt = new Dictionary<clsNameValueVisible,double>( this.PriceMods.Count);
			// Builds the per-PriceMod discount split from whatever discounts came in.
			RebuildPricing(this.Discounts.TotalAmount);
		}

		/// <summary>
		/// Remove a PriceMod from this list and adjust the discounts accordingly.
		/// </summary>
		/// <param name="pmod"></param>
		public void RemovePriceMod( clsNameValueVisible pmod)
		{
			// Throws KeyNotFoundException if pmod is not in this group.
			double disc = m_PMod2DiscAmt[ pmod];
			
			// The total discount is reduced by this PriceMod's share before the PriceMod and its
			// list price are removed.
			UpdateDiscounts( this.Discounts.TotalAmount - disc);
			this.m_dGroupListPrice -= pmod.ValueD;
			this.m_PMod2DiscAmt.Remove( pmod);

			this.PriceMods.Remove( pmod);				
		}

		/// <summary>
		/// Recalculate all the discount amounts, assign them then to each pmod
		/// </summary>
		private void RebuildPricing( double GroupDiscAmt)
		{			
			// Cleared first because Add below throws on an existing key.
			m_PMod2DiscAmt.Clear();
			// Exact compare against 0: with no list price the discount cannot be a percent of it,
			// so it is split evenly; 30 over 3 PriceMods gives 10 each.
			if( m_dGroupListPrice == 0)
			{
				// Force cost up if no sticker price.
				double amt = GroupDiscAmt / this.PriceMods.Count;
				foreach( clsNameValueVisible pmod in this.PriceMods)
					m_PMod2DiscAmt.Add( pmod, amt );
			}
			else
			{
				// Example: a discount of 50 on a list price of 200 gives 0.25; a PriceMod listed
				// at 80 then carries 20.
				this.m_dDiscountPercent = GroupDiscAmt / this.m_dGroupListPrice;

				foreach( clsNameValueVisible pmod in this.PriceMods)
				{
					double amt = pmod.ValueD * this.m_dDiscountPercent ;
					m_PMod2DiscAmt.Add( pmod, amt );
				}
			}
		}

		/// <summary>
		/// Change the discount s.t. dealer cost <c>new Price</c>.
		///	A click on the list price means set cost := provided list price.
		///	The new cost will cause new delta to be generated.
		/// </summary>
		/// <param name="pmod">PriceMod to set list price on.</param>
		/// <param name="NewPrice">The new list price.</param>
		public void SetListPrice( clsNameValueVisible pmod, double NewPrice)
		{			
			// The first manual change to a standard PriceMod keeps its original Value so the
			// override can be traced back.
			if( !pmod.Custom && !pmod.Override)
			{
				pmod.Override = true;
				pmod.OriginalValue = pmod.Value;
				pmod.ModOverrideType = PriceModOverrideType.ManualOverride;
			}

			// Taken before the change, because the branches below depend on whether the list price
			// was or becomes zero.
			bool WasListPrice = (this.m_dGroupListPrice != 0 );
			
			/// 1. Update the group adjustment amounts
			double OldAmount = pmod.ValueD;
			pmod.ValueD = NewPrice;
			// Adjusts the cached total by the difference rather than summing all PriceMods again.
			this.m_dGroupListPrice = this.m_dGroupListPrice - OldAmount + NewPrice;
			bool IsListPrice = (this.m_dGroupListPrice != 0);
			
			/// 2. Update the group discount amounts
			if( WasListPrice)
				SetDiscountAmount( pmod, this.m_dDiscountPercent * NewPrice );
			else if( IsListPrice)
				this.DiscountPercent = Discounts.TotalAmount / this.m_dGroupListPrice;
		}

		/// <summary>
		/// Change the discount for the specified PriceMod to the new amount specified.
		/// </summary>
		/// <remarks>
		/// Click on the dealer cost (i.e. when the old cost was not zero) changes
		/// the discount % to match the click amount.  The new discount will cause
		/// the dealer cost to go to the amount clicked on.
		/// </remarks>
		/// <param name="pmod">PriceMod to set discount amount on.</param>
		/// <param name="NewAmt">The new discount amount: !Null_Value</param>
		public void SetDiscountAmount( clsNameValueVisible pmod, double NewAmt )
		{
			// Throws KeyNotFoundException if pmod is not in this group.
			double OldAmt = this.m_PMod2DiscAmt[ pmod];

			if( OldAmt == NewAmt ) return;
			if( m_dGroupListPrice == 0 || pmod.ValueD == 0)
			{
				//in this case the user has changed the cost of an item without a list price.
				//so the list price needs to increase and this item becomes the priciple component of list price,
				//and then the discount amount must go to zero.
				//Tests indicate that this wants to be per category and not per mod.												
				double discToDistribute = Discounts.TotalAmount - OldAmt + NewAmt;
				// The total discount shifts by the change to this PriceMod's share, then the split
				// is rebuilt over the group.
				UpdateDiscounts( discToDistribute);
				RebuildPricing(discToDistribute);
				return;
			}
			else
			{
				//The new discount amount will need to be turned into a new discount percent since any discount is unassociated with a 
				//specific Mod - unless of course it was the discount on the Adjustment, and then we just do it manually.
				DiscountPercent = NewAmt / pmod.ValueD;
				return;
			}
		}

		/// <summary>
		/// Returns the discount amount of the specified PriceMod.
		/// </summary>
		/// <param name="pmod"></param>
		/// <returns></returns>
		public double GetDiscountAmount( clsNameValueVisible pmod )
		{ return this.m_PMod2DiscAmt[ pmod];}

		/// <summary>
		/// Returns the dealer cost to the PriceMod.
		/// </summary>
		/// <param name="pmod"></param>
		/// <returns></returns>
		public double GetDealerPrice( clsNameValueVisible pmod )
		{ return pmod.ValueD - this.m_PMod2DiscAmt[ pmod];}

		/// <summary>
		/// Set DealerPrice of a PriceMod by changing its discount.
		/// NewAmt != 0;
		/// </summary>
		/// <param name="pmod"></param>
		/// <param name="NewAmt"></param>
		public void SetDealerAmount( clsNameValueVisible pmod, double NewAmt )
		{ SetDiscountAmount( pmod, pmod.ValueD - NewAmt ); }

		/// <summary>
		/// When the discount percent changes, so the discountamounts of the mods.
		/// </summary>
		private void UpdatedDiscountPercent()
		{
			// Cannot update Discount if list is 0.
			if( m_dGroupListPrice == 0 ) return;

			// Example: 0.1 of a 500 list price sets the group discount total to 50.
			double newDiscountAmt = m_dDiscountPercent * m_dGroupListPrice;

			UpdateDiscounts( newDiscountAmt);

			//Update discounts for all Pricemods
			foreach( clsNameValueVisible pmod in this.PriceMods)
				m_PMod2DiscAmt[ pmod] = pmod.ValueD * m_dDiscountPercent;
		}

		/// <summary>
		/// Set the discount(s) so that the total discount amount equals the specified amount.
		/// </summary>
		/// <param name="GroupDiscAmt">The new total discount amount for this group.</param>
		private void UpdateDiscounts( double GroupDiscAmt)
		{
			// Create a discount if there are none.
			if( this.Discounts.Count == 0 && GroupDiscAmt != 0)
			{
				clsNameValueVisible discount = new clsNameValueVisible();
				discount.Name = Pricing.ModNameCustom( this.Grouper);
				discount.Custom = true;
				discount.ValueD = 0 ;
				discount.Visible = this.PriceMods.SubsetVisible( true).Count != 0;
				discount.ModOverrideType = PriceModOverrideType.ManualOverride;
				discount.Grouper = this.Grouper;
				this.Discounts.Add( discount);
				m_CreatedDiscount = true;
			};

			// Update the value of each discount by distributing the new amount evenly.
			// If there is more than one discount, this may not make sense.
			double disc = GroupDiscAmt / this.Discounts.Count;
			foreach( clsNameValueVisible discount in this.Discounts)
				if( discount.ValueD != disc)
				{
					// Standard discounts keep their original Value and are marked as manually
					// overridden on their first change.
					if( !discount.Custom && !discount.Override)
					{
						discount.OriginalValue = discount.Value;
						discount.Override = true;
						discount.ModOverrideType = PriceModOverrideType.ManualOverride;
					}
					
					discount.ValueD = disc;
				}
		}

		/// <summary>
		/// This splits all mods and discounts into ModGroups.
		/// </summary>
		/// <param name="PriceMods">The list of all PriceMods</param>
		/// <param name="Discounts">The list of all Discounts.</param>
		/// <returns>A dictionary mapping Grouper to a ModGroup</returns>
		public static Dictionary < string, ModGroup> Split( ArrayList PriceMods, ArrayList Discounts, out clsNameValueVisible OverrideDiscount)
		{	return Split( new clsNameValueVisibleList( PriceMods ), new clsNameValueVisibleList( Discounts ), out OverrideDiscount);
		}

		/// <summary>
		/// This splits all mods and discounts into ModGroups.
		/// </summary>
		/// <param name="PriceMods">The list of all PriceMods</param>
		/// <param name="Discounts">The list of all Discounts.</param>
		/// <returns>A dictionary mapping Grouper to a ModGroup</returns>
		public static Dictionary < string, ModGroup> Split( clsNameValueVisibleList PriceMods, clsNameValueVisibleList Discounts, out clsNameValueVisible OverrideDiscount)
		{
			// Remove override discounts.
			OverrideDiscount = Pricing.FindOverriddenDiscount( Discounts);
		
			// The incoming list is copied before the override discount is removed, so the caller's
			// list is left unchanged.
			if( OverrideDiscount != null) 
			{
				Discounts = new clsNameValueVisibleList( Discounts);
				Discounts.Remove( OverrideDiscount);
			}

			if( PriceMods.Count == 0 && Discounts.Count == 0 )
				return new Dictionary<string,ModGroup>( 0);

			// Both indexes map null groupers to the empty string, so their keys match.
			Dictionary < string, clsNameValueVisibleList > GroupsOfMods = PriceMods.IndexByGroup();
			Dictionary < string, clsNameValueVisibleList > GroupsOfDiscounts = Discounts.IndexByGroup();
			Dictionary < string, ModGroup > GroupsOfModGroups = new Dictionary< string, ModGroup>( GroupsOfMods.Count );

			clsNameValueVisibleList groupDiscounts;
			foreach( string grouper in GroupsOfMods.Keys)
			{
				// Caputre the Discount if it is there.
				if( GroupsOfDiscounts.TryGetValue( grouper, out groupDiscounts))
					//Removed captured Discounts; remaining Discounts will be singular groups
					GroupsOfDiscounts.Remove( grouper);

				ModGroup mg = new ModGroup( grouper,
					GroupsOfMods[ grouper],
					groupDiscounts );
				
				GroupsOfModGroups.Add( grouper, mg);				
			}

			// Cannocialize remaining Discounts to their own groups.
			foreach( string grouper in GroupsOfDiscounts.Keys)
			{
				// Discounts with no PriceMods in their group get a group of their own with the
				// placeholder Adjustment.
				ModGroup mg = new ModGroup( grouper,
					null,
					GroupsOfDiscounts[ grouper] );

				GroupsOfModGroups.Add( grouper, mg);
			}
			return GroupsOfModGroups;
		}
	}
}
