/*
 * Collects the rows of one CSV file. The constructor adds the header row first, so rows added
 * later follow it. SaveFile writes one line per row into the given directory, creating the
 * directory if needed.
 */
using System.Collections.Generic;
using System.Text;
using System.IO;

namespace WeltaRia
{
	public class OrderOutputFile : List<OrderOutputLine>
	{
		public OrderOutputFile(string fileName)
		{
			FileName = fileName;
			CreateHeader();
		}

		public string FileName { get; set; }

		public void SaveFile(string outPutPath)
		{
			if (!Directory.Exists(outPutPath))
			{
				Directory.CreateDirectory(outPutPath);
			}

			// Joins directory and file name with a backslash and overwrites any existing file.
			StreamWriter file = new StreamWriter(outPutPath + @"\" + this.FileName, false);

			file.Write(GetData());

			file.Close();
		}

		private string GetData()
		{
			StringBuilder sbReturn = new StringBuilder();

			foreach (OrderOutputLine line in this)
			{
				sbReturn.AppendLine(line.GetData());	
			}

			return sbReturn.ToString();
		}

		private void CreateHeader()
		{
			OrderOutputLine header = new OrderOutputLine(true);

			header.LineNumber = "Line #";
			header.ItemNumber = "Item #";
			header.Description = "Description";
			header.Tally = "Tally";
			header.UnitPrice = "Unit Price";
			header.UOM = "UM";
			header.QTY = "Qty";
			header.Cost = "Cost";
			header.Weight = "Weight";
			header.HDRComments = "Header Comments";
			header.LineComments = "Line Comments";
			header.PackageNumber = "Package #";
			header.PackageName = "Package Name";

			Add(header);
		}
	}
}
