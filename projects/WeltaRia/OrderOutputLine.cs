/*
 * Holds one row of the order CSV, and GetData renders it as thirteen comma-separated fields in a
 * fixed order. For data rows, each setter with a length constant passes its value through FixData,
 * which turns line breaks and commas into spaces and cuts the text to that length. Header rows
 * store their labels unchanged. Tally, UnitPrice, Cost, Weight and PackageName are stored as given
 * for both kinds of row.
 */
using System;
using System.Linq;
using System.Text;

namespace WeltaRia
{
	public class OrderOutputLine
	{
		/// <summary>
		/// Maximum lengths applied to data rows only. For example, line number 1234 would be stored
		/// as "123".
		/// </summary>
		private const int cLineNoLength = 3;
		private const int cItemNumberLength = 25;
		private const int cDescriptionLength = 274;
		private const int cUOMLength = 3;
		private const int cQtyLength = 6;
		private const int cHdrCommentLength = 250;
		private const int cLineCommentsLength = 500;
		private const int cPackageNumberLength = 50;

		/// <summary>
		/// Fixed at construction. Without it, header labels such as "Line #" would be cut to three
		/// characters.
		/// </summary>
		private bool m_bIsHeader;
		private string m_sLineNumber;
		private string m_sItemNumber;
		private string m_sDescription;
		private string m_sUOM;
		private string m_sQTY;
		private string m_sHDRComments;
		private string m_sLineComments;
		private string m_sPackageNumber;

		public OrderOutputLine(bool isHeader)
		{
			m_bIsHeader = isHeader;
		}

		/// <summary>
		/// Fields are joined without quoting or escaping. A row keeps thirteen fields only while no
		/// value contains a comma.
		/// </summary>
		public string GetData()
		{
			StringBuilder sbReturn = new StringBuilder();

			sbReturn.Append(LineNumber);
			sbReturn.Append(@",");
			sbReturn.Append(ItemNumber);
			sbReturn.Append(@",");
			sbReturn.Append(Description);
			sbReturn.Append(@",");
			sbReturn.Append(Tally);
			sbReturn.Append(@",");
			sbReturn.Append(UnitPrice);
			sbReturn.Append(@",");
			sbReturn.Append(UOM);
			sbReturn.Append(@",");
			sbReturn.Append(QTY);
			sbReturn.Append(@",");
			sbReturn.Append(Cost);
			sbReturn.Append(@",");
			sbReturn.Append(Weight);
			sbReturn.Append(@",");
			sbReturn.Append(HDRComments);
			sbReturn.Append(@",");
			sbReturn.Append(LineComments);
			sbReturn.Append(@",");
			sbReturn.Append(PackageNumber);
			sbReturn.Append(@",");
			sbReturn.Append(PackageName);

			return sbReturn.ToString();
		}

		public string LineNumber
		{
			get
			{
				return m_sLineNumber;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sLineNumber = value;
				}
				else
				{
					m_sLineNumber = FixData(value, cLineNoLength);
				}
			}
		}

		public string ItemNumber
		{
			get
			{
				return m_sItemNumber;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sItemNumber = value;
				}
				else
				{
					m_sItemNumber = FixData(value, cItemNumberLength);
				}
			}
		}

		public string Description
		{
			get
			{
				return m_sDescription;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sDescription = value;
				}
				else
				{
					m_sDescription = FixData(value, cDescriptionLength);
				}
			}
		}

		public string Tally { get; set; }
		
		public string UnitPrice { get; set; }

		public string UOM
		{
			get
			{
				return m_sUOM;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sUOM = value;
				}
				else
				{
					m_sUOM = FixData(value, cUOMLength);
				}
			}
		}

		public string QTY
		{
			get
			{
				return m_sQTY;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sQTY = value;
				}
				else
				{
					m_sQTY = FixData(value, cQtyLength);
				}
			}
		}

		public string Cost { get; set; }

		public string Weight { get; set; }

		public string HDRComments
		{
			get
			{
				return m_sHDRComments;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sHDRComments = value;
				}
				else
				{
					m_sHDRComments = FixData(value, cHdrCommentLength);
				}
			}
		}

		public string LineComments
		{
			get
			{
				return m_sLineComments;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sLineComments = value;
				}
				else
				{
					m_sLineComments = FixData(value, cLineCommentsLength);
				}
			}
		}

		public string PackageNumber
		{
			get
			{
				return m_sPackageNumber;
			}
			set
			{
				if (m_bIsHeader)
				{
					m_sPackageNumber = value;
				}
				else
				{
					m_sPackageNumber = FixData(value, cPackageNumberLength);
				}
			}
		}

		public string PackageName { get; set; }

		/// <summary>
		/// For example, "A,B\r\nC" becomes "A B C". With maxLength 25, a 30-character item number
		/// keeps its first 25 characters. A maxLength of zero or less skips truncation.
		/// </summary>
		private string FixData(string data, int maxLength)
		{
			// Environment.NewLine and "\r\n" are replaced first, so each such pair becomes one
			// space. A lone CR or LF left over becomes one space of its own.
			string sResultString = data.Replace(Environment.NewLine, " ").Replace("\r\n", " ").Replace('\n', ' ').Replace('\r', ' ');
			sResultString = sResultString.Replace(",", " ");

			if (maxLength > 0 && sResultString.Length > maxLength)
			{
				sResultString = sResultString.Substring(0, maxLength);
			}

			return sResultString;
		}
	}
}
