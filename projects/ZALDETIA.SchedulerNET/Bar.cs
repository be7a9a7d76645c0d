/*
 * Collects the saw entries for one stock bar and renders them as text records. Callers add
 * SawEntry objects with AddEntry. PrintBar then walks them in order, writing a header from
 * GetBarHeader before each entry's own GetEntry text and adding each entry's length to a total
 * passed by reference. Header fields are fixed-width: the setters cut values to their width, and
 * GetBarHeader pads the stored fields in place, so they stay padded afterwards.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
	public class Bar
	{
		/// <summary>
		/// GetEntries returns this list itself, so changes made through it show up in PrintBar.
		/// </summary>
		private List<SawEntry> Entries;
		
		
		private string OrderNumber = "";
		private string ProfileID = "";
		private string ColorCode = "";
		private string BinNumber = "";
		private string Quantity = "";
		private string FreeField = "";
		private string BarLength = "";
		
		
	
		private string DoneFlag = "0";
		private string ExtDimensions = "";
		private string EntryLine = "";
		private const string CarriageReturnNewLine = "\r\n"; //13+10
		private int index;
		private int delNumber;
		public bool Optimized;
		private float m_fBarLength;

		public Bar( float barLength )
		{
			Entries = new List<SawEntry>();
			m_fBarLength = barLength;
		}

		public string orderNumber
		{
			get
			{
				return OrderNumber;
			}
			set
			{

				// Keeps the first 10 characters: for "ABCDEFGHIJKL" delNumber is 2 and index is
				// 10, so Remove drops "KL" and the loop ends after one pass. A null value throws
				// on Length.
				while ( value.Length > 10 )
				{
					delNumber = value.Length - 10;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}
				OrderNumber = value;
			}

		}

		public string profileID
		{
			get
			{
				return ProfileID;
			}
			set
			{
				while ( value.Length > 5 )
				{
					delNumber = value.Length - 5;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}
				ProfileID = value;
			}
		}

		public string colorCode
		{
			get
			{
				return ColorCode;
			}
			set
			{
				while ( value.Length > 2 )
				{
					delNumber = value.Length - 2;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}
				ColorCode = value;
			}
		}

		public string binNumber
		{
			get
			{
				return BinNumber;
			}
			set
			{
				while ( value.Length > 4 )
				{
					delNumber = value.Length - 4;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}

				BinNumber = value;
			}
		}

		public string quantity
		{
			get
			{
				return Quantity;
			}
			set
			{
				while ( value.Length > 3 )
				{
					delNumber = value.Length - 3;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}
				Quantity = value;
			}
		}

		public string freeField
		{
			get
			{
				return FreeField;
			}
			set
			{
				while ( value.Length > 10 )
				{
					delNumber = value.Length - 10;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}
				FreeField = value;
			}
		}

		public string barLength
		{
			get
			{
				return BarLength;
			}
			set
			{
				while ( value.Length > 5 )
				{
					delNumber = value.Length - 5;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}

				BarLength = value;
			}
		}

		public string extDimensions
		{
			get
			{
				return ExtDimensions;
			}
			set
			{
				while ( value.Length > 5 )
				{
					delNumber = value.Length - 5;
					index = value.Length - delNumber;
					value = value.Remove ( index, delNumber );
				}
				ExtDimensions = value;
			}
		}

		//method to add a new Saw Entry to the bar
		public void AddEntry ( SawEntry e )
		{
			Entries.Add ( e );
		}

		//method to return all the entries on the bar
		public List<SawEntry> GetEntries ()
		{
			return Entries;
		}


		public string PrintBar ( ref float fLengthOfBarUsed, string BarQuantity )
		{
			string sBarToPrint = "";

			// With no entries the result is empty and the total is unchanged. Records are joined
			// by CR LF, with none at the end.
			foreach ( SawEntry sawEntry in Entries )
			{
				if ( sBarToPrint.Length > 0 )
				{
					sBarToPrint = sBarToPrint + CarriageReturnNewLine;
				}

				// A header is written before every entry, using the bar length from the
				// constructor and the quantity the caller passes.
				sBarToPrint =
				   sBarToPrint +
				   GetBarHeader( "NEWBAR", sawEntry.profileID, m_fBarLength.ToString(), BarQuantity ) + CarriageReturnNewLine;

				sBarToPrint = sBarToPrint + sawEntry.GetEntry();
				// Convert.ToDecimal throws on empty or non-numeric text. The total adds the raw
				// lengths, not the tenths that SawEntry.GetEntry writes.
				fLengthOfBarUsed = fLengthOfBarUsed + (float)Convert.ToDecimal( sawEntry.barLength );
			}

			return sBarToPrint;
		}


		/// <summary>
		/// Header layout is K, order (10), P profile (5), T color (2), N bin (4, right-aligned), A
		/// quantity (3, right-aligned), C free field (10), L length (5, right-aligned), F flag,
		/// then E and extra dimensions (5) only if set. That is 48 characters, or 54 with E, when
		/// no value overflows its width.
		/// </summary>
		public string GetBarHeader ( string OrderNumber, string ProfileID, string BarLength, string BarQuantity )
		{
			EntryLine = "K";
			// The order number passed in is replaced by the fixed text NEWBAR, padded to 10
			// characters.
			OrderNumber = "NEWBAR";


			while ( OrderNumber.Length < 10 )
			{
				OrderNumber = OrderNumber.Insert ( OrderNumber.Length, " " );
			}

			EntryLine = EntryLine + OrderNumber;

			// ProfileID and BarLength here are the parameters, which hide the fields of the same
			// name.
			while ( ProfileID.Length < 5 )
			{
				ProfileID = ProfileID.Insert ( ProfileID.Length, " " );
			}

			EntryLine = EntryLine + "P" + ProfileID;

			while ( ColorCode.Length < 2 )
			{
				ColorCode = ColorCode.Insert ( ColorCode.Length, " " );
			}

			EntryLine = EntryLine + "T" + ColorCode;
			BinNumber = BinNumber.Trim ().PadLeft ( 4, ' ' );
			EntryLine = EntryLine + "N" + BinNumber;
			// PadLeft only widens, so a longer quantity, or a bar length such as "6000.5", is
			// written whole and shifts the later fields.
			EntryLine = EntryLine + "A" + BarQuantity.PadLeft ( 3, Convert.ToChar ( " " ) );

			while ( FreeField.Length < 10 )
			{
				FreeField = FreeField.Insert ( FreeField.Length, " " );
			}

			EntryLine = EntryLine + "C" + FreeField;

			while ( BarLength.Length < 5 )
			{
				BarLength = " " + BarLength;
			}
			EntryLine = EntryLine + "L" + BarLength;
			EntryLine = EntryLine + "F" + DoneFlag;

			if ( ExtDimensions.Length > 0 )
			{
				while ( ExtDimensions.Length < 5 )
				{
					ExtDimensions = ExtDimensions.Insert ( ExtDimensions.Length, " " );
				}

				EntryLine = EntryLine + "E" + ExtDimensions;
			}
			
			return EntryLine;
		}
	}
}
