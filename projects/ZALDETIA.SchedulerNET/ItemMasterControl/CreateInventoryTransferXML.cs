/*
 * Builds a printable XML document for one inventory transfer and saves it to a new file, returning
 * that file's path. CreateReportXml times the call to GenerateReportXml, then writes the resulting
 * string to a GUID-named file under the given directory. GenerateReportXml takes the header fields
 * from a row fetched by transfer ID through the data access object, and the item lines from the
 * transfer's in-memory ItemTransfers collection, so the two parts come from different sources. The
 * output has an InventoryTransferXML root holding an InventoryTransfer header element and an
 * InventoryItems list.
 */
using System;
using System.Data;
using System.Xml;
using System.IO;
using System.Text;

using ZALDETIA.SchedulerNET;
using ZALDETIA.InventoryManager;
using TormeVex;

using ZALDETIA.View;

namespace ZALDETIA.ItemMasterControl
{

	public class CreateInventoryTransferXML
	{

		public static String CreateReportXml(InventoryTransfer inventoryTransfer, BaseDataAccess DataAccess, String path)
		{
			// Starts empty so the variable is definitely assigned when it is read after the timing
			// block.
			String strReportXml = "";
			// Only the XML generation sits inside the timer's scope; the file write below falls
			// outside it.
			using (new ViewPerformanceTimer("CreateReportXml", "Finished generating report XML for inventory transfer"))
			{
				strReportXml = GenerateReportXml(inventoryTransfer, DataAccess);
			}

			// A fresh GUID per call gives each report its own file, so printing the same transfer
			// twice yields two files.
			String sGuid = System.Guid.NewGuid().ToString();

			// The directory is joined with a literal backslash, e.g. a path of Reports gives
			// Reports\<guid>.xml.
			String fileName = path + "\\" + sGuid + ".xml";

			// With append set to false, the writer creates the file or replaces an existing one.
			using (System.IO.StreamWriter writer = new System.IO.StreamWriter(fileName, false))
			{
				writer.Write(strReportXml);
				writer.Flush();
				writer.Close();
			}
			// The caller receives the full file path, not the XML text.
			return fileName;
		}

		private static String GenerateReportXml(InventoryTransfer inventoryTransfer, BaseDataAccess DataAccess)
		{

			StringBuilder strXml = new StringBuilder();
			// The writer fills the StringBuilder, which holds the finished text only after the
			// Flush at the end.
			XmlWriter xWriter = XmlWriter.Create(strXml, XmlSettingHelper.GetSettings());

			xWriter.WriteStartElement("InventoryTransferXML");

			//write to Inventory Transfer Form XML
			xWriter.WriteStartElement("InventoryTransfer");

			// If no row comes back, the InventoryTransfer element is written empty and the item
			// list is still produced.
			DataTable dtInventoryTransfer = DataAccess.GetInventoryTransferForPrinting(inventoryTransfer.InventoryTransferID);
			if (dtInventoryTransfer.Rows.Count > 0)
			{
				// Only the first row is used; any further rows are ignored.
				DataRow drInventoryTransfer = dtInventoryTransfer.Rows[0];

				//Inventory transfer #
				xWriter.WriteStartElement("InventoryTransferNumber");
				// Convert.ToString turns DBNull into an empty string, so this field needs no null
				// check.
				xWriter.WriteString(Convert.ToString(drInventoryTransfer["InventoryTransferNumber"]));
				xWriter.WriteEndElement();

				//DateCreated
				xWriter.WriteStartElement("DateCreated");
				// Each header element is written even when its column is DBNull, leaving an empty
				// element, so every document has the same set of elements.
				if (drInventoryTransfer["DateCreated"] != DBNull.Value)
				{
					// The time of day is dropped and the date is formatted in the current
					// culture's short date pattern.
					xWriter.WriteString(((DateTime)drInventoryTransfer["DateCreated"]).Date.ToShortDateString());
				}
				xWriter.WriteEndElement();

				//Description
				xWriter.WriteStartElement("Description");
				if (drInventoryTransfer["Description"] != DBNull.Value)
				{
					xWriter.WriteString(drInventoryTransfer["Description"].ToString());
				}
				xWriter.WriteEndElement();

				//Status
				xWriter.WriteStartElement("Status");
				if (drInventoryTransfer["Status"] != DBNull.Value)
				{
					// The stored number is parsed to Int16 and cast to InventoryTransferStatus so
					// the member name is written; a value matching no member prints as its digits,
					// e.g. "7".
					Int16 iStatusId = Convert.ToInt16(drInventoryTransfer["Status"].ToString());
					xWriter.WriteString(((InventoryTransferStatus)iStatusId).ToString());
				}
				xWriter.WriteEndElement();

				//From Branch
				xWriter.WriteStartElement("BranchFrom");
				xWriter.WriteStartElement("Name");
				if (drInventoryTransfer["BranchFromName"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["BranchFromName"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteEndElement();


				//From Location
				xWriter.WriteStartElement("LocationFrom");
				xWriter.WriteStartElement("Name");
				if (drInventoryTransfer["LocationFromName"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationFromName"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("Address1");
				if (drInventoryTransfer["LocationFromAddress1"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationFromAddress1"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("Address2");
				if (drInventoryTransfer["LocationFromAddress2"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationFromAddress2"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("City");
				if (drInventoryTransfer["LocationFromCity"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationFromCity"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("State");
				if (drInventoryTransfer["LocationFromState"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationFromState"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("ZIP");
				if (drInventoryTransfer["LocationFromZIP"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationFromZIP"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteEndElement();


				//To branch
				xWriter.WriteStartElement("BranchTo");
				xWriter.WriteStartElement("Name");
				if (drInventoryTransfer["BranchToName"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["BranchToName"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteEndElement();


				//To Location
				xWriter.WriteStartElement("LocationTo");
				xWriter.WriteStartElement("Name");
				if (drInventoryTransfer["LocationToName"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationToName"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("Address1");
				if (drInventoryTransfer["LocationToAddress1"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationToAddress1"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("Address2");
				if (drInventoryTransfer["LocationToAddress2"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationToAddress2"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("City");
				if (drInventoryTransfer["LocationToCity"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationToCity"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("State");
				if (drInventoryTransfer["LocationToState"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationToState"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteStartElement("ZIP");
				if (drInventoryTransfer["LocationToZIP"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["LocationToZIP"]));
				}
				xWriter.WriteEndElement();
				xWriter.WriteEndElement();


				// The container code sits directly under the header, beside the branch and
				// location groups.
				xWriter.WriteStartElement("Container");
				if (drInventoryTransfer["ContainerCode"] != DBNull.Value)
				{
					xWriter.WriteString(Convert.ToString(drInventoryTransfer["ContainerCode"]));
				}
				xWriter.WriteEndElement();

			}

			// Closes the InventoryTransfer header before the item list opens as its sibling.
			xWriter.WriteEndElement();

			xWriter.WriteStartElement("InventoryItems");


			// An empty collection leaves InventoryItems as an empty element.
			if (inventoryTransfer.ItemTransfers.Count > 0)
			{
				foreach (ItemTransfer itemTransfer in inventoryTransfer.ItemTransfers)
				{
					//write xml for inventory items
					xWriter.WriteStartElement("InventoryItem");

					//InventoryItem Code
					xWriter.WriteStartElement("Code");
					// Text fields are compared with string.Empty; a null value also passes, and
					// WriteString with null writes no content, so both cases give an empty
					// element.
					if (itemTransfer.ItemCode != string.Empty)
					{
						xWriter.WriteString(itemTransfer.ItemCode);
					}
					xWriter.WriteEndElement();

					//InventoryItem Description
					xWriter.WriteStartElement("Description");
					if (itemTransfer.ItemDescription != string.Empty)
					{
						xWriter.WriteString(itemTransfer.ItemDescription);
					}
					xWriter.WriteEndElement();


					// Quantity
					xWriter.WriteStartElement("Quantity");
					// A quantity of zero is written as an empty element rather than "0".
					if (itemTransfer.Quantity != 0)
					{
						xWriter.WriteString(itemTransfer.Quantity.ToString());
					}
					xWriter.WriteEndElement();

					// Notes
					xWriter.WriteStartElement("Notes");
					if (itemTransfer.Notes != string.Empty)
					{
						xWriter.WriteString(itemTransfer.Notes);
					}
					xWriter.WriteEndElement();

					// LotId
					xWriter.WriteStartElement("LotNumber");
					// PurchaseLotID is nullable; when present, its value is written as text under
					// LotNumber.
					if (itemTransfer.PurchaseLotID != null)
					{
						xWriter.WriteString(itemTransfer.PurchaseLotID.Value.ToString());
					}
					xWriter.WriteEndElement();

					// Stock UoM
					xWriter.WriteStartElement("StockUoM");
					if (itemTransfer.StockUoM != null)
					{
						xWriter.WriteString(itemTransfer.StockUoM);
					}
					xWriter.WriteEndElement();

					// Item UoM
					xWriter.WriteStartElement("UoM");
					if (itemTransfer.UnitOfMeasure != null)
					{
						xWriter.WriteString(itemTransfer.UnitOfMeasure);
					}
					xWriter.WriteEndElement();

					// Conversion Factor
					xWriter.WriteStartElement("ConversionFactor");

					// Unlike the other item fields, the conversion factor is always written,
					// including zero, using the current culture's number format.
					xWriter.WriteString(itemTransfer.ConversionFactor.ToString());

					xWriter.WriteEndElement();

					xWriter.WriteEndElement();

				}
			}

			// Closes InventoryItems, then the root element.
			xWriter.WriteEndElement();
			xWriter.WriteEndElement();

			// Flushing moves any buffered output into the StringBuilder before it is read.
			xWriter.Flush();
			xWriter.Close();

			return strXml.ToString();
		}

	}
}
