using ZALDETIA.SchedulerNET;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace ZALDETIA.ItemMasterControl
{
	public partial class FormItemSubLocations : Form
	{
		//Prior to this method existing the upper and lower bounds were programmatically forced in OnShow; however, it'll only be 
		// activated when displaying the form and therefore prevent any immediate expand/shrink.  Can't be done at the Load
		// event, can't be set in the designer because it's the Form itself, can't be placed in the ctor (or InitializeComponent
		// because it forces the size off and therefore isn't kept), can't be done on paint event because it may loop, can't
		// be done from outside because you can't access it till it's shown when the statement is activated and since you can't
		// access it you can't set anchors.
		//
		//Marginally it would be nice to simply set a custom class to make a dynamic resizeable dialog; however, having
		// really customized things this is the only way I could find to really get predictable consistent results from it.
		private void FormItemSubLocations_Shown(Object sender, EventArgs e)
		{
			//Not doing it dynamically, but I suppose if the aspect of having to resize is desirable later then I could store
			// a global variable or something to perform the anchoring.  Presently though, this is the best minimum size that's
			// been visualized to still keep most of the content visible.
			this.MinimumSize = this.Size;
		}

		private List<SubLocationForItem> m_oItemInfo;
		private const string PREFERENCE_FILE_NAME = "SubLocationPreferences.xml";
		private string m_sPreferenceFile;
		Dictionary<int, string> m_oLocationMapping = new Dictionary<int, string>();

		private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
		private BaseDataAccess m_oBaseDataAccess;
		private int m_itemMasterId;

		public FormItemSubLocations(BaseDataAccess BaseDataAccess, int ItemMasterID, SchedulerConfiguration SchedulerConfiguration, ZALDETIA.ApplicationObject.clsApplicationObject clsAppObject)
		{
			InitializeComponent();
			
			//Check to be sure were not in a shared application space with TS running.
			if (SchedulerConfiguration.SharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
			{
				this.m_sPreferenceFile = clsAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + PREFERENCE_FILE_NAME;
			}
			else
			{				
				string sDirPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
				// Keeps the directory and drops the assembly file name.
				sDirPath = sDirPath.Substring(0, sDirPath.LastIndexOf("\\"));
				this.m_sPreferenceFile = sDirPath + "\\" + PREFERENCE_FILE_NAME;
			}
			
			m_oAppObject = clsAppObject;
			// m_oAppObject must be set before this. A saved preference refreshes the grid, and
			// that refresh checks the user's security. The combo is still empty then, so no rows
			// are built and m_oItemInfo is not read yet.
			LoadPreferences();

			this.m_oBaseDataAccess = BaseDataAccess;
			this.m_itemMasterId = ItemMasterID;

			foreach (Tuple<int, string> dictionaryMatch in BaseDataAccess.GetParentLocationsForSubLocationsForm())
			{
				this.m_oLocationMapping[dictionaryMatch.Item1] = dictionaryMatch.Item2;
			}

			List<ParentLocationInfo> parentLocations = new List<ParentLocationInfo>();
			// Entry with no ID and an empty name.
			parentLocations.Add(new ParentLocationInfo(null, string.Empty));
			HashSet<int> locationIDs = new HashSet<int>();

			m_oItemInfo = BaseDataAccess.GetSubLocationsForItem(ItemMasterID, true);
			foreach (var item in m_oItemInfo)
			{
				// Each parent location is added to the combo once, even when several sub-locations
				// share it.
				if (!locationIDs.Contains(item.LocationID))
				{
					locationIDs.Add(item.LocationID);

					string sLocationName;
					if (!m_oLocationMapping.TryGetValue(item.LocationID, out sLocationName))
					{
						// Unmapped IDs get a generated name, e.g. ID 12 gives "Location 12".
						sLocationName = "Location " + item.LocationID.ToString();
					}
					parentLocations.Add(new ParentLocationInfo(item.LocationID, sLocationName));
				}
			}

			parentLocations.Sort();
			foreach (ParentLocationInfo info in parentLocations)
			{
				cboParentLocation.Items.Add(info);
			}

			//If there is any data then defaults to someone other than "All Locations".
			cboParentLocation.SelectedIndex = ((this.cboParentLocation.Items.Count > 1) ? 1 : 0);

			this.dgvSubLocations.AlternatingRowsDefaultCellStyle.BackColor = SchedulerConfiguration.AlternateRowColor;
		}

		private void cboParentLocation_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.dgvSubLocations.Rows.Clear();
			// No selection leaves the grid empty; index 0 lists all locations.
			if (this.cboParentLocation.SelectedIndex >= 0)
			{
				ParentLocationInfo parentLoc = (ParentLocationInfo)this.cboParentLocation.SelectedItem;
				bool displayAll = parentLoc.ForAllLocations;

				foreach (var subLocation in m_oItemInfo)
				{
					// Zero quantities are shown only when Show Empty is checked. Any non-zero
					// quantity, including a negative one, is always listed.
					if (this.tsbShowEmpty.Checked || subLocation.Quantity != 0)
					{
						int LocID = subLocation.LocationID;
						//If it's one we should be displaying, then just display it.
						if (displayAll || subLocation.LocationID == parentLoc.ID.Value)
						{
							string sLocationName;
							if (!m_oLocationMapping.TryGetValue(LocID, out sLocationName))
							{
								sLocationName = "Location " + LocID.ToString();
							}
							int iIndex = this.dgvSubLocations.Rows.Add(new object[] { sLocationName, 
																				   subLocation.Name, 
																				   subLocation.Code, 
																				   subLocation.Quantity.ToString() });

							DataGridViewRow row = this.dgvSubLocations.Rows[iIndex];
							row.Tag = subLocation;
							if (subLocation.SubLocationIsDeleted)
							{
								// Red marks sub-locations flagged deleted that are still linked to
								// this item.
								row.DefaultCellStyle.BackColor = System.Drawing.Color.Red;
							}
						}
					}
				}
			}

			// Unlink is enabled only for users with the permission and only while at least one row
			// is visible.
			tsbUnlink.Enabled = m_oAppObject.User.ValidateSecurity("UnlinkItemSubLocations") && dgvSubLocations.Rows.Count > 0;
		}

		public Boolean HasSubLocations()
		{
			return this.m_oItemInfo.Count > 0;
		}

		private void tsbShowEmpty_Click(object sender, EventArgs e)
		{
			UpdateTsbShowEmptyCheckState(!this.tsbShowEmpty.Checked);
			SavePreferences();
		}

		private void UpdateTsbShowEmptyCheckState(bool state)
		{
			this.tsbShowEmpty.Checked = state;
			this.tsbShowEmpty.Text = state ? "Hide Empty Sub Locations" : "Show Empty Sub Locations";
			// Refreshes the grid so the new filter takes effect at once.
			cboParentLocation_SelectedIndexChanged(null, null);
		}

		private void SavePreferences()
		{
			try
			{
				// Rewriting an existing file keeps any other elements already in it and only
				// replaces this one setting.
				if (System.IO.File.Exists(this.m_sPreferenceFile))
				{
					XmlDocument xmlDoc = new XmlDocument();
					xmlDoc.XmlResolver = null;
					xmlDoc.Load(this.m_sPreferenceFile);
					// The file is hidden after each save, and creating a file over a hidden one
					// fails. So it is deleted once its contents are loaded into memory.
					System.IO.File.Delete(this.m_sPreferenceFile);

					XmlNode root = xmlDoc.DocumentElement;

					XmlNode showEmptyNode = root.SelectSingleNode("ShowSubLocationsWithZeroItems");
					if (showEmptyNode != null)
					{
						showEmptyNode.InnerXml = this.tsbShowEmpty.Checked.ToString();
					}
					else
					{
						XmlElement showEmpty = xmlDoc.CreateElement("ShowSubLocationsWithZeroItems");
						showEmpty.InnerText = this.tsbShowEmpty.Checked.ToString();
						root.AppendChild(showEmpty);
					}

					xmlDoc.Save(this.m_sPreferenceFile);
					System.IO.File.SetAttributes(this.m_sPreferenceFile, System.IO.FileAttributes.Hidden);
				}
				else
				{
					// UTF8Encoding(false) writes the file without a byte-order mark.
					XmlTextWriter xmltw = new XmlTextWriter(this.m_sPreferenceFile, new UTF8Encoding(false));
					xmltw.Formatting = System.Xml.Formatting.Indented;

					xmltw.WriteStartDocument();
					xmltw.WriteStartElement("SubLocationPreferences");
					xmltw.WriteElementString("ShowSubLocationsWithZeroItems", this.tsbShowEmpty.Checked.ToString());
					xmltw.WriteEndElement();
					xmltw.WriteEndDocument();
					xmltw.Close();

					System.IO.File.SetAttributes(this.m_sPreferenceFile, System.IO.FileAttributes.Hidden);
				}
			}
			catch (Exception ex)
			{
				Console.WriteLine(ex.Message);
			}
		}

		private void LoadPreferences()
		{
			// With no file, the toggle keeps its designer state: unchecked, labelled "Show Empty
			// Sub Locations".
			if (!System.IO.File.Exists(this.m_sPreferenceFile))
				return;

			XmlTextReader reader = null;
			try
			{
				reader = new XmlTextReader(this.m_sPreferenceFile);
				reader.DtdProcessing = DtdProcessing.Prohibit;
				XmlDocument xmlDoc = new XmlDocument();
				xmlDoc.Load(reader);
				XmlNode root = xmlDoc.DocumentElement;

				XmlNode showEmptyNode = root.SelectSingleNode("ShowSubLocationsWithZeroItems");
				if (showEmptyNode != null)
				{
					// bool.Parse accepts only true/false (any case), which matches what
					// Checked.ToString() writes. Anything else throws, is caught below, and the
					// toggle keeps its default.
					UpdateTsbShowEmptyCheckState(bool.Parse(showEmptyNode.InnerText));
				}

				reader.Close();
				reader = null;
			}
			catch (Exception ex)
			{
				Console.WriteLine(ex.Message);
			}
			finally
			{
				if (reader != null)
					reader.Close();
			}
		}

		private void tsbUnlink_Click(object sender, EventArgs e)
		{
			DataGridViewRow selectedDataGrid = this.dgvSubLocations.SelectedRows.Count == 0 ? null : this.dgvSubLocations.SelectedRows[0];
			if (selectedDataGrid == null)
			{
				System.Windows.Forms.MessageBox.Show("Please select a sub location to unlink.", "Select A Sub Location", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}

			// The row carries the sub-location it was built from in its Tag.
			SubLocationForItem selectedItem = (SubLocationForItem)selectedDataGrid.Tag;
			// Only Yes proceeds; No and Cancel both abort.
			if (System.Windows.Forms.MessageBox.Show((selectedItem.Quantity != 0 ? string.Format("A quantity of {0} still remains in the selected sub location. Are you sure you want to unlink this part from sub location {1}?", selectedItem.Quantity, selectedItem.Name) : string.Format("Are you sure you want to unlink this part from sub location {0}?", selectedItem.Name))
													 + Environment.NewLine + Environment.NewLine 
													 + string.Format("Unlinking a sub location from this part does not change the part's quantity for the parent location.")
													 , "Unlink Sub Location?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning) != DialogResult.Yes)
			{
				return;
			}

			// The database goes first, then the cached list, then the grid. If the remove call
			// throws, the list and grid are left as they were.
			m_oBaseDataAccess.RemoveItemFromSubLocation(m_itemMasterId, selectedItem.ID.Value);
			m_oItemInfo.Remove(selectedItem);
			this.dgvSubLocations.Rows.Remove(selectedDataGrid);

			tsbUnlink.Enabled = m_oAppObject.User.ValidateSecurity("UnlinkItemSubLocations") && dgvSubLocations.Rows.Count > 0;
		}
	}
}
