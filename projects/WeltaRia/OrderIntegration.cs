/*
 * Exports a quotation as a comma-separated order file. RunIntegration checks its inputs and
 * resolves a quote number, then hands the export path to ProcessQuote. ProcessQuote turns every
 * line item of every line item master into an OrderOutputLine and saves the set through
 * OrderOutputFile. Header comments come from the line's XML notes via ParseNotes.
 */
using System;
using System.Linq;

using TormeVex.Quotation;
using System.Xml;
using TormeVex;

namespace WeltaRia
{
	public class OrderIntegration : IOrderIntegration 
	{
		/// <summary>
		/// Set only when the quote has no number and the user is a manufacturer. A non-empty value
		/// is used ahead of Quote.QuoteNumber to name the output file.
		/// </summary>
		private string m_sQuoteNumber;
		
		public ZALDETIA.ApplicationObject.clsApplicationObject AppObject { get; set; }
		public clsQuotation Quote { get; set; }

		/// <summary>
		/// Returns true once the file is written. A failed check, or an exception from
		/// ProcessQuote, returns false with errorMessage set. parameters must be the export
		/// directory as a string, because ProcessQuote casts it.
		/// </summary>
		public bool RunIntegration(object parameters, out string errorMessage)
		{
			bool bResult = true;
			errorMessage = string.Empty;
			
			if (parameters == null)
			{
				errorMessage = "Export path is not set";
				return false;
			}

			if (Quote == null )
			{
				errorMessage = "Quote is not set";
					return false;
			}

			if (AppObject == null)
			{
				errorMessage = "AppObject is not set";
				return false;
			}

			// A quote without a number can be exported only by a manufacturer user, whose number
			// is looked up by quotation ID.
			if (Quote.QuoteNumber == null || Quote.QuoteNumber.Length == 0)
			{
				if (AppObject.User.Manufacturer)
				{
					// We have to try the STP
					m_sQuoteNumber = AppObject.RemoteDataAccessSQL.GetQuoteNumber(Quote.QuotationID);

                    if (m_sQuoteNumber == null || m_sQuoteNumber.Length == 0)
					{
						// It hasnt been saved to STP yet..no luck
						errorMessage = "Must save quote to server before exporting.";
						return false;
					}
				}
				else
				{
					errorMessage = "Must save quote to server before exporting.";
					return false;
				}
			}

			try
			{
				ProcessQuote((string)parameters);
			}
			catch(Exception ex)
			{
				bResult = false;
				errorMessage = ex.Message;
			}

			return bResult;
		}

		private void ProcessQuote(string outputPath)
		{
			// Setup our output file
			OrderOutputFile oOutput;

			if (m_sQuoteNumber != null && m_sQuoteNumber.Length > 0)
			{
				oOutput = new OrderOutputFile(m_sQuoteNumber + ".csv");
			}
			else
			{
				oOutput = new OrderOutputFile(Quote.QuoteNumber + ".csv");
			}

			int iLineCounter = 1;

			foreach (clsLineItemMaster lim in Quote.LineItemMasters)
			{
				foreach (clsLineItem oLine in lim.LineItems)
				{
					OrderOutputLine oOutputLine = new OrderOutputLine(false);

					// Dealer price gets three decimals, so 12.5 becomes "12.500". Customer price
					// below gets two, so 0.5 becomes "0.50".
					oOutputLine.Cost = oLine.DealerPrice.ToString("#0.000");

					oOutputLine.Description = oLine.Description;
					oOutputLine.HDRComments = ParseNotes(oLine.LINotes, 1); // Notes are in item 1
					oOutputLine.ItemNumber = oLine.ProductCode;
					oOutputLine.LineComments = oLine.Room;
					oOutputLine.LineNumber = iLineCounter.ToString();
					oOutputLine.PackageNumber = lim.Number.ToString();
					oOutputLine.QTY = oLine.Quantity.ToString();
					oOutputLine.UnitPrice = oLine.CustomerPrice.ToString("#0.00");

					// UOM comes from the Custom Product Entry form
					if (oLine.ConfiguratorType == ConfiguratorTypes.CustomLineItem 
						&& ((string)oLine.ExtraFields[0]).Length > 0)
					{
						oOutputLine.UOM = (string)oLine.ExtraFields[0];
					}
					else
					{
						oOutputLine.UOM = "EA";
					}

					oOutput.Add(oOutputLine);

					iLineCounter++;
				}
			}

			oOutput.SaveFile(outputPath);
		}

		/// <summary>
		/// Returns an empty string when the XML is empty or unparsable, or when it lacks the
		/// notes/note{indexToReturn} node. An unparsable string leaves the document empty, so the
		/// lookup finds nothing.
		/// </summary>
		private string ParseNotes(string noteXML, int indexToReturn)
		{
			string sReturnString = string.Empty;

			XmlDocument nodeDoc = new XmlDocument();

            if (noteXML != null && noteXML.Length > 0)
			{
				try
				{
					nodeDoc.LoadXml(noteXML);
				}
				catch
				{
					// Dont do anything
				}
			}

			if (nodeDoc != null)
			{
				NoteStructureVersion eVersion = NotesHelper.GetDataStructure(nodeDoc);

                XmlNode nodeText = nodeDoc.SelectSingleNode("notes/note" + indexToReturn.ToString());  
                if (nodeText == null)
				{
					return string.Empty;
				}

				switch (eVersion)
				{
					case NoteStructureVersion.v1:
						sReturnString = nodeText.InnerText;
						break;

					// Joins the text child of each sub-node, each followed by a space, so texts
					// "a" and "b" give "a b ".
					case NoteStructureVersion.v2:
						foreach (XmlNode subNode in nodeText.ChildNodes)
						{
							XmlNode stringNode = subNode.SelectSingleNode("text");

							if (stringNode != null)
							{
								sReturnString = sReturnString + stringNode.InnerText + @" ";
							}
						}
						break;
				}
			}

			return sReturnString;
		}
	}
}
