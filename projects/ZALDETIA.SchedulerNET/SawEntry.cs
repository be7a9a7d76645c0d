/*
 * Represents one cut piece as a fixed-width text record for the saw. The setters cut text fields
 * to their width. GetEntry then pads each field, parses the length and the optional offset as
 * decimals, and writes their sum in tenths. The eight-argument constructor writes the fields
 * directly, so the values it is given are not cut, and it leaves the offset empty.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
	public class SawEntry
	{
		private string OrderNumber = "";
		private string ProfileID = "";
		private string ColorCode = "";
		private string BinNumber = "";
		private string Quantity = "";
		private string FreeField = "";
		private string BarLength = "";
		private string Offset = "";
		
	
		private string DoneFlag = "0";
		private string ExtDimensions = "";

		private string EntryLine = "";
		private int index;
		private int delNumber;

		public SawEntry()
		{
		}

		public string orderNumber
		{
			get
			{
				return OrderNumber;
			}
			set
			{

				// Keeps the first 10 characters. The loop body runs at most once, since it removes
				// everything past the limit.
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

		/// <summary>
		/// Length and offset are stored unchecked and are only parsed when GetEntry runs.
		/// </summary>
		public string barLength
		{
			get
			{
				return BarLength;
			}
			set
			{
				BarLength = value;
			}
		}

		public string offsetValue
		{
			get
			{
				return Offset;
			}
			set
			{
				Offset = value;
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

		/// <summary>
		/// The record layout matches Bar.GetBarHeader, except that the length field comes from
		/// BarLength plus Offset rather than a stored text.
		/// </summary>
		public string GetEntry ()
		{
			EntryLine += "K";
			while ( OrderNumber.Length < 10 )
			{
				OrderNumber = OrderNumber.Insert ( OrderNumber.Length, " " );
			}
			EntryLine += OrderNumber;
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
			// The bin number is trimmed, then right-aligned with spaces, so " 12" becomes "  12".
			BinNumber = BinNumber.Trim ().PadLeft ( 4, ' ' );
			EntryLine = EntryLine + "N" + BinNumber;
			EntryLine = EntryLine + "A" + Quantity.PadLeft ( 3, Convert.ToChar ( " " ) );
			while ( FreeField.Length < 10 )
			{
				FreeField = FreeField.Insert ( FreeField.Length, " " );
			}
			EntryLine = EntryLine + "C" + FreeField;
			decimal barLength;
			decimal offsetValue = 0;
			// decimal.Parse uses the current culture and throws on an empty or non-numeric
			// BarLength. An empty Offset counts as zero.
			barLength = decimal.Parse( BarLength );
			if ( Offset != "" )
			{
				offsetValue = decimal.Parse( Offset );
			}

			// Rounds to one decimal, then scales to tenths: BarLength "250" with Offset "0.3"
			// gives 250.3, then 2503, written as " 2503". Math.Round on a decimal rounds halves to
			// even, so 250.25 becomes 250.2.
			double lenVal = Convert.ToDouble( Math.Round( barLength + offsetValue, 1 ) * 10 );
			EntryLine = EntryLine + "L" + lenVal.ToString().PadLeft( 5, Convert.ToChar( " " ) );
			EntryLine = EntryLine + "F" + DoneFlag;

			// The E section is written only when extra dimensions are set.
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


		public SawEntry ( string o, string p, string c, string b, string q, string f, string l, string e )
		{
			OrderNumber = o;
			ProfileID = p;
			ColorCode = c;
			BinNumber = b;
			Quantity = q;
			FreeField = f;
			BarLength = l;
			ExtDimensions = e;
		}
	}
}
