/*
 * Builds another fixed-width saw record with the same field letters as SawEntry, but with a wider
 * free field and zero-padded numbers. The setters cut each text field to its width. GetEntry trims
 * and pads every field into a new string on each call and leaves the stored values untouched.
 */
using System;
using System.Text;

namespace ZALDETIA.SchedulerNET
{
	public class SawEntry7000
	{
		private string m_sOrderNumber = "";
		private string m_sProfileID = "";
		private string m_sColorCode = "";
		private string m_sBinNumber = "";
		private string m_sQuantity = "";
		private string m_sFreeField = "";
		private string m_sBarLength = "";
		private string m_sOffset = "";
		private string m_sDoneFlag = "0";
		private string m_sExtDimensions = "";

		public SawEntry7000()
		{
		}

		public string OrderNumber
		{
			get
			{
				return m_sOrderNumber;
			}
			set
			{
				// Unlike the other setters, this one keeps the last 10 characters, so
				// "ORD-0001234567" becomes "0001234567".
				if(value.Length > 10)
				{
					value = value.Substring(value.Length - 10, 10);
				}

				m_sOrderNumber = value;
			}
		}

		public string ProfileID
		{
			get
			{
				return m_sProfileID;
			}
			set
			{
				if(value.Length > 5)
				{
					value = value.Substring(0, 5);
				}

				m_sProfileID = value;
			}
		}

		public string ColorCode
		{
			get
			{
				return m_sColorCode;
			}
			set
			{
				if(value.Length > 2)
				{
					value = value.Substring(0, 2);
				}

				m_sColorCode = value;
			}
		}

		public string BinNumber
		{
			get
			{
				return m_sBinNumber;
			}
			set
			{
				if(value.Length > 4)
				{
					value = value.Substring(0, 4);
				}

				m_sBinNumber = value;
			}
		}

		public string Quantity
		{
			get
			{
				return m_sQuantity;
			}
			set
			{
				if(value.Length > 3)
				{
					value = value.Substring(0, 3);
				}

				m_sQuantity = value;
			}
		}

		public string FreeField
		{
			get
			{
				return m_sFreeField;
			}
			set
			{
				if(value.Length > 80)
				{
					value = value.Substring(0, 80);
				}

				m_sFreeField = value;
			}
		}

		public string BarLength
		{
			get
			{
				return m_sBarLength;
			}
			// The length is stored as given and written without scaling or truncation.
			set
			{
				m_sBarLength = value;
			}
		}

		public string OffsetValue
		{
			get
			{
				return m_sOffset;
			}
			set
			{
				m_sOffset = value;
			}
		}

		public string ExtDimensions
		{
			get
			{
				return m_sExtDimensions;
			}
			set
			{
				if(value.Length > 5)
				{
					value = value.Substring(0, 5);
				}

				m_sExtDimensions = value;
			}
		}

		/// <summary>
		/// Layout is K, order (10), P profile (5), T color (2), N bin (4), A quantity (3), C free
		/// field (80), L length (5), F flag and an optional E (5), which is 118 characters when
		/// nothing overflows. Bin, quantity and length are zero-padded on the left, so bin "12"
		/// becomes "0012".
		/// </summary>
		public string GetEntry()
		{
			StringBuilder sbEntry = new StringBuilder();

			sbEntry.Append("K");

			sbEntry.Append(m_sOrderNumber.Trim().PadRight(10, ' '));
			sbEntry.Append("P");
			sbEntry.Append(m_sProfileID.Trim().PadRight(5, ' '));
			sbEntry.Append("T");
			sbEntry.Append(m_sColorCode.Trim().PadRight(2, ' '));
			sbEntry.Append("N");
			sbEntry.Append(m_sBinNumber.Trim().PadLeft(4, '0'));
			sbEntry.Append("A");
			sbEntry.Append(m_sQuantity.Trim().PadLeft(3, '0'));
			sbEntry.Append("C");
			sbEntry.Append(m_sFreeField.Trim().PadRight(80, ' '));
			sbEntry.Append("L");
			sbEntry.Append(m_sBarLength.Trim().PadLeft(5, '0'));
			sbEntry.Append("F");
			sbEntry.Append(m_sDoneFlag);

			// Checks the untrimmed length, so a value made only of spaces still emits E followed
			// by five spaces.
			if(m_sExtDimensions.Length > 0)
			{
				sbEntry.Append("E");
				sbEntry.Append(m_sExtDimensions.Trim().PadLeft(5, ' '));
			}

			return sbEntry.ToString();
		}
	}
}
