/*
 * Captures each column's caption, width and display order from a VirtualListView, stores them as a
 * Base64 string made with BinaryFormatter, and later applies them again. GetListViewSettings
 * builds the snapshot through the constructor, which asks the native list view for each column's
 * order. RestoreListViewSettings decodes the string, deserializes it through a binder that accepts
 * only three types, and then calls RestoreFormat. Every step swallows its errors, so a failed save
 * returns an empty string and a failed restore stops silently.
 */
using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;


namespace ZALDETIA.Controls.VirtualListView
{
	// Restoring Column Order And Width
	[Serializable]  
	public class ListViewSettings
	{
		private const int LVM_GETCOLUMNW = 0x105F;
		private const int LVM_SETCOLUMNW = 0x1060;

		[XmlElement("ListViewColumns", typeof(ListViewColumn))]
		public ArrayList listViewCols = new ArrayList();

		public ListViewSettings(VirtualListView listView)
		{
			try
			{
				// Columns are read in index order, while iOrder is the column's current position
				// on screen after any drag reordering by the user.
				foreach(ColumnHeader col in listView.Columns)
				{
					LV_COLUMN lvCol = new LV_COLUMN();
					lvCol.mask =  LVCF.ORDER;
					WindowsFunction.SendMessage(listView.Handle , LVM_GETCOLUMNW, col.Index, ref lvCol); 
					listViewCols.Add(new ListViewColumn(col.Text , col.Width , lvCol.iOrder));
				}
			}
			catch{} // Ignore Errors
		}

		public void RestoreFormat(VirtualListView listView)
		{
			try
			{
				// Hiding the control avoids a repaint after each column change, and the finally
				// block shows it again even when an error is swallowed.
				listView.Hide();
				for (int i = 0 ; i < listViewCols.Count; i++ )
				{
					foreach(ColumnHeader col in listView.Columns)
					{
						// Check for caption
						if(col.Text == ((ListViewColumn)listViewCols[i]).header)
						{
							LV_COLUMN lvCol = new LV_COLUMN();
							lvCol.mask =  LVCF.ORDER;
							lvCol.iOrder = ((ListViewColumn)listViewCols[i]).order;
							WindowsFunction.SendMessage(listView.Handle , LVM_SETCOLUMNW, col.Index, ref lvCol);
							col.Width = ((ListViewColumn)listViewCols[i]).width;
							break;
						}
					}
				}
			}
			catch{} // Ignore Errors
			finally
			{
				listView.Show();
			}
		}

		// Serialize/Deserialize the settings for save/restoring.
		public static string GetListViewSettings(VirtualListView listView)
		{
			string resultSettings = string.Empty;
			try
			{
				ListViewSettings LVS = new ListViewSettings(listView);
				BinaryFormatter BF = new BinaryFormatter ();
				// The 1024 is only the starting capacity, because the stream grows as needed.
				Stream stream = new MemoryStream(1024);
				BF.Serialize(stream,LVS);
				stream.Position = 0;
				Byte[] byData = new Byte[stream.Length];
				stream.Read(byData, 0 , (int)stream.Length);
				resultSettings = System.Convert.ToBase64String(byData) ;
				stream.Close();
			}
			catch{} // Ignore Errors

			return resultSettings;
		}

		public static void RestoreListViewSettings(VirtualListView listView , string settings)
		{
			try
			{
				BinaryFormatter BF = new BinaryFormatter ();
				BF.Binder = new SettingsBinder();
				Byte[] byData = System.Convert.FromBase64String(settings);
				Stream stream = new MemoryStream(byData.Length);
				stream.Write(byData , 0 , byData.Length);
				stream.Position = 0;
				// The binder makes any other type in the data throw, and the catch turns that into
				// a no-op.
				ListViewSettings LVS  = (ListViewSettings) BF.Deserialize (stream);
				stream.Close();
				LVS.RestoreFormat(listView);

			}
			catch{} // Ignore Errors
		}

		// Allows only the types that make up the saved settings.
		private sealed class SettingsBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				if (typeName == typeof(ListViewSettings).FullName)
					return typeof(ListViewSettings);
				if (typeName == typeof(ListViewColumn).FullName)
					return typeof(ListViewColumn);
				if (typeName == typeof(ArrayList).FullName)
					return typeof(ArrayList);
				throw new SerializationException("Unexpected type in settings data.");
			}
		}

	}

	// Represent ListView column.
	[Serializable]  
	public class ListViewColumn
	{
		public string header;
		public int width;
		public int order;
		public ListViewColumn(string colHeader , int colWidth , int colOrder)
		{
			header = colHeader;
			width = colWidth;
			order = colOrder;
		}
	}
}
