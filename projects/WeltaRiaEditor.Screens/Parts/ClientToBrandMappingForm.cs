using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using System.Text;
using System.Xml;
using TormeVex;

namespace WeltaRiaEditor.Parts
{
    /// <summary>
    /// Provides the user with a form that allows them to associate 
    /// Paradigm Part Brands with a client or client group
    /// </summary>
    public class ClientToBrandMappingForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Fixed in the constructor. It decides between clients and client groups for the form's
        /// whole lifetime.
        /// </summary>
        bool _inClientMode = true;
        string _partConnString;
        string _brabeRenConnString;
        /// <summary>
        /// Together with the next field, holds the raw Configurators and ConfiguratorNameValues
        /// elements of the client on screen. Both are reset on every parse.
        /// </summary>
        string _configuratorXML;
        string _configuratorNameValueXML;
        List<SecurityAttribute> _currentClientSecurity;
        /// <summary>
        /// Maps a client ID (Guid) to its pending security XML. It holds only clients whose
        /// serialized XML differed from what they were shown with, and is written on Accept.
        /// </summary>
        Hashtable _clientToSecurityXMLMapping;
        ClientInfo _currentClient;
        /// <summary>
        /// Baseline XML of the client on screen, used to detect edits.
        /// </summary>
        string _originalClientSecurityXML;
        List<BrandInfo> _allBrands;
        List<ClientInfo> _availableClients;
        Dictionary<int, ClientGroupInfo> _availableClientGroups = new Dictionary<int, ClientGroupInfo>();
        /// <summary>
        /// Null until a group is selected, and always null in client mode.
        /// </summary>
        ClientGroupInfo _selectedGroup;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblAvailableBrands;
        private System.Windows.Forms.Label lblAssociatedBrands;
        private System.Windows.Forms.Button btnAccept;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnAdd;		
        private System.Windows.Forms.Button btnRemove;
        private System.Windows.Forms.ListBox listBox_ClientsBrands;
        private System.Windows.Forms.ListBox listBox_AvailableBrands;
        private System.Windows.Forms.ListBox listBox_Clients;
        private System.Windows.Forms.Label lblClients;
        private System.Windows.Forms.Button btnAddAllBrands;
        private System.Windows.Forms.Button btnRemoveAllBrands;

        public ClientToBrandMappingForm(string partConnectionString, string brabeRenConnectionString, bool inClientMode)
        {
            InitializeComponent();
            
            _inClientMode = inClientMode;
            _partConnString = partConnectionString;
            _brabeRenConnString = brabeRenConnectionString;
            _clientToSecurityXMLMapping = new Hashtable();
            _allBrands = new List<BrandInfo>();
        }
  
        #region GUI Event Handlers

        /// <summary>
        /// Loads the brands and the clients or client groups and
        /// selects the first entry of the list
        /// </summary>
        private void ClientToBrandMappingForm_Load(object sender, EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            PopulateAvailableBrands();

            if (_inClientMode)
            {
                PopulateClientList();
            }
            else
            {
                PopulateClientGroupList();
            }

            RefreshClientOrClientGroupsList();
            RefreshAvailableBrandsListBox();
            UpdateLabels();

            // For the client view, default it to the first group
            if (listBox_Clients.Items.Count > 0)
            {
                // Setting SelectedItem raises SelectedIndexChanged, which fills both brand lists
                // for that entry.
                listBox_Clients.SelectedItem = listBox_Clients.Items[0];
            }
            else
            {
                // With no clients or groups there is nothing to map, so every control except
                // Cancel is disabled.
                EnableDisableBrandSelection(false);
                lblClients.Enabled = false;
                listBox_Clients.Enabled = false;
                btnAccept.Enabled = false;
            }

            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Refreshes the list box of clients or client groups
        /// </summary>
        private void RefreshClientOrClientGroupsList()
        {
            listBox_Clients.Items.Clear();

            if (_inClientMode)
            {
                foreach (ClientInfo client in _availableClients)
                {
                    listBox_Clients.Items.Add(client);
                }
            }
            else
            {
                // Dictionary order is not defined and the query has no ORDER BY, so groups are
                // sorted by name for display.
                foreach (ClientGroupInfo group in _availableClientGroups.Values.OrderBy(x => x.Name).ToList())
                {
                    listBox_Clients.Items.Add(group);
                }               
            }
            
            listBox_ClientsBrands.Items.Clear();
            RefreshAvailableBrandsListBox();
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            if (listBox_AvailableBrands.SelectedItems.Count == 0)
            {
                return;
            }
            
            List<BrandInfo> movedItems = new List<BrandInfo>();
            
            // Moved items are collected first and removed after the loop. Removing inside the loop
            // would change SelectedItems while it is being indexed.
            for (int i = 0; i < listBox_AvailableBrands.SelectedItems.Count; i++)
            {
                BrandInfo selectedBrand = (BrandInfo)listBox_AvailableBrands.SelectedItems[i];
                listBox_ClientsBrands.Items.Add((BrandInfo)selectedBrand);
                movedItems.Add(selectedBrand);

                // If we are editing a group, go ahead and update this selected group's brands list
                // to include this new brand and mark it as modifed
                if (!_inClientMode && _selectedGroup != null)
                {
                    // The group object is edited in place and flagged. It stays in
                    // _availableClientGroups, so edits survive switching groups and are written
                    // only on Accept.
                    _selectedGroup.BrandIds.Add(selectedBrand.ID);
                    _selectedGroup.HasChanges = true;
                }
            }

            // Remove the moved items from the available list
            foreach (BrandInfo item in movedItems)
            {
                listBox_AvailableBrands.Items.Remove(item);
            }
           
            if(_inClientMode)
            {
                // Runs after both list boxes are updated, because it reads listBox_ClientsBrands.
                // It only rewrites _configuratorXML. The change reaches the pending table when
                // HandleCurrentClientSelection serializes it, on the next client switch or on
                // Accept.
                UpdateConfiguratorXML();
            }
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            if (listBox_ClientsBrands.SelectedItems.Count == 0)
            {
                return;
            }

            List<BrandInfo> movedItems = new List<BrandInfo>();
            for(int i = 0;i<listBox_ClientsBrands.SelectedItems.Count;i++)
            {
                BrandInfo checkBox = (BrandInfo)listBox_ClientsBrands.SelectedItems[i];
                listBox_AvailableBrands.Items.Add((BrandInfo)checkBox);
                movedItems.Add((BrandInfo)checkBox);

                // If we are editing a group, go ahead and update this selected group's brands list
                // to remove this new brand and mark it as modifed
                if (!_inClientMode && _selectedGroup != null)
                {
                    _selectedGroup.BrandIds.Remove(checkBox.ID);
                    _selectedGroup.HasChanges = true;
                }
            }

            foreach (BrandInfo item in movedItems)
            {
                listBox_ClientsBrands.Items.Remove(item);
             }

            if(_inClientMode)
            {
                UpdateConfiguratorXML();				
            }
        }
        #endregion

        #region Private Helper Functions

        /// <summary>
        /// Builds a list of SecurityAttributes from an XML string based on the ZALDETIASecurity schema layout
        /// The reason for this is that the child element XML might change bc of the part brand association
        /// </summary>
        private List<SecurityAttribute> ParseClientSecurityXML(string xml)
        {
            // Cleared first so that a client without Configurators or ConfiguratorNameValues nodes
            // does not inherit those of the client shown before.
            _configuratorXML = null;
            _configuratorNameValueXML = null;
            if (xml == "")
            {
                // An empty string becomes an empty root, so an unset security XML parses to an
                // empty list.
                xml = "<ZALDETIASecurity />";
            }
            List<SecurityAttribute> secList = new List<SecurityAttribute>();

            try
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(xml);
                foreach (XmlNode att in doc.DocumentElement)
                {
                    SecurityAttribute sec = new SecurityAttribute();
                    sec.Name = att.Name;
                    switch (att.Name)
                    {
                        case "Configurators":
                            // These two nodes are kept as raw XML rather than as flags, so
                            // continue keeps them out of the list.
                            _configuratorXML = att.OuterXml;
                            continue;
                        case "ConfiguratorNameValues":
                            _configuratorNameValueXML = att.OuterXml;
                            continue;
                        default:
                            try
                            {
                                // Only the first attribute is read, whatever its name. "1" gives
                                // true, "0" gives false, and any other whole number in the Int16
                                // range gives true. Some children throw here and are skipped, so
                                // they are not written back. This covers an element whose first
                                // attribute is missing or not parsable as Int16, such as "70000",
                                // and a child with no attribute collection, such as a comment.
                                sec.Value = Convert.ToBoolean(Convert.ToInt16(att.Attributes[0].Value));
                            }
                            catch
                            {
                                //just skip it as it was probably some kind of blank attribute or something.
                                continue;
                            }
                            break;
                    }

                    secList.Add(sec);
                }
            }
            catch (Exception x)
            {
                // The returned list holds whatever was parsed before the failure. The configurator
                // fields may still be null.
                System.Windows.Forms.MessageBox.Show(this, "Failed to read this client's security XML. Accepting the form will overwrite the client's security XML and thus may impact more than just part brand availability." + System.Environment.NewLine + System.Environment.NewLine + x.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return secList;
        }

        /// <summary>
        /// Builds an xml string that follows the ZALDETIASecurity schema
        /// </summary>
        /// <returns></returns>
        private string CreateClientSecurityXML(List<SecurityAttribute> secList)
        {
            StringBuilder result = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(result, XmlSettingHelper.GetSettings()))
            {
                writer.WriteStartElement("ZALDETIASecurity");
                foreach (SecurityAttribute sec in secList)
                {
                    writer.WriteStartElement(sec.Name);
                    // Flags are stored as value="1" or value="0".
                    writer.WriteAttributeString("value", Convert.ToInt16(sec.Value).ToString());
                    writer.WriteEndElement();
                }

                //write the configurator node if we found one
                if (_configuratorXML != null)
                {
                    // Written verbatim after the flag elements. WriteRaw does not check the text,
                    // so each of these strings must be one well-formed element.
                    writer.WriteRaw(_configuratorXML);
                }
                //write the configuratorname/value pair node if we found one
                if (_configuratorNameValueXML != null)
                {
                    writer.WriteRaw(_configuratorNameValueXML);
                }
                writer.WriteEndElement();
                writer.Flush();
                writer.Close();
            }

            return result.ToString();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Nothing has been written to either database yet, so all pending edits are discarded.
            this.DialogResult = DialogResult.Cancel;
        }

        private SqlConnection GetOpenPartsConn()
        {
            SqlConnection conn = new SqlConnection(_partConnString);
            // The caller owns the open connection and must dispose of it.
            conn.Open();
            return conn;
        }

        private SqlConnection GetOpenCPConn()
        {
            SqlConnection conn = new SqlConnection(_brabeRenConnString);
            conn.Open();
            return conn;
        }
        
        private void PopulateAvailableBrands()
        {
            SqlConnection conn = GetOpenPartsConn();

            using (conn)
            {
                // NOLOCK reads can include uncommitted rows.
                string selectString = "SELECT ID,BrandName FROM Brands WITH (NOLOCK) ORDER BY BrandName";
                SqlCommand comm = new SqlCommand(selectString, conn);
                // 900 seconds, or fifteen minutes.
                comm.CommandTimeout = 900;
                comm.CommandType = CommandType.Text;

                using (SqlDataReader reader = comm.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        BrandInfo info = new BrandInfo();
                        info.ID = Convert.ToInt32(reader["ID"]);
                        info.Name = (string)reader["BrandName"];
                        _allBrands.Add(info);
                    }
                }
            }            
        }

        private void PopulateClientList()
        {
            _availableClients = new List<ClientInfo>();

            SqlConnection conn = GetOpenCPConn();

            using (conn)
            {
                string selectString = "SELECT ClientID,ClientName,clientSecurityXML FROM Clients WITH (NOLOCK) ORDER BY ClientName";
                SqlCommand comm = new SqlCommand(selectString, conn);
                comm.CommandTimeout = 900;
                comm.CommandType = CommandType.Text;

                using (SqlDataReader reader = comm.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        ClientInfo info = new ClientInfo();
                        // ClientID must not be null. A null name or security XML leaves that
                        // member unset.
                        info.ID = (Guid)reader["ClientID"];

                        if (reader["ClientName"] != System.DBNull.Value)
                        {
                            info.Name = (string)reader["ClientName"];
                        }
                        if (reader["clientSecurityXML"] != System.DBNull.Value)
                        {
                            info.SecurityXML = (string)reader["clientSecurityXML"];
                        }
                        
                        // Add this to our list of available clients
                        _availableClients.Add(info);
                    }
                }
            }
        }

        /// <summary>
        /// First loads the client groups then updates the brands available for their selections
        /// </summary>
        private void PopulateClientGroupList()
        {
            // Create the selection of client groups
            _availableClientGroups = new Dictionary<int, ClientGroupInfo>();

            using (SqlConnection conn = GetOpenPartsConn())
            {
                string selectString = "SELECT ID, GroupBackendName, GroupType FROM PartClientGroupings WITH (NOLOCK)";
                using (SqlCommand getPartClientGroups = new SqlCommand(selectString, conn))
                {
                    getPartClientGroups.CommandTimeout = 900;
                    getPartClientGroups.CommandType = CommandType.Text;

                    using (SqlDataReader reader = getPartClientGroups.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id = (int)reader["ID"];                        
                            // DBNull.ToString() returns an empty string, so a null GroupType gives
                            // "Name - ".
                            string name = reader["GroupBackendName"].ToString() + " - " + reader["GroupType"].ToString();
                           
                            // Dictionary.Add throws if the table returns the same ID twice.
                            _availableClientGroups.Add(id, new ClientGroupInfo(id, name));
                        }
                    }
                }
            }

            // Create the selection of brands and add it to the available client groops
            using (SqlConnection conn = GetOpenPartsConn())
            {
                string selectString = "SELECT PartClientGroupingID, BrandID FROM PartClientGroupingsToBrands WITH (NOLOCK)";
                using (SqlCommand getPartClientGroupToBrands = new SqlCommand(selectString, conn))
                {
                    getPartClientGroupToBrands.CommandTimeout = 900;
                    getPartClientGroupToBrands.CommandType = CommandType.Text;

                    using (SqlDataReader reader = getPartClientGroupToBrands.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id = (int)reader["PartClientGroupingID"];
                            int brandId = (int)reader["BrandID"];
                            // Mapping rows for groupings not loaded above are ignored. They are
                            // never deleted either, since saving only touches loaded groups.
                            if (_availableClientGroups.ContainsKey(id))
                            {
                                _availableClientGroups[id].BrandIds.Add(brandId);
                            }
                        }
                    }
                }
            } 
        }

        /// <summary>
        /// Update all users' LastUpdated field so they can pick up client changes at logon
        /// </summary>
        private void UpdateUsersLastUpdated()
        {
            using (SqlConnection conn = GetOpenCPConn())
            {
                string updateString = "UPDATE Users SET LastUpdated=GETDATE()";
                using (SqlCommand loginMakeFormsPanesUC = new SqlCommand(updateString, conn))
                {
                    loginMakeFormsPanesUC.CommandTimeout = 900;
                    loginMakeFormsPanesUC.CommandType = CommandType.Text;
                    loginMakeFormsPanesUC.ExecuteNonQuery();
                }
            }
        }  
        
        /// <summary>
        /// Updates the security XML of a single client in the database
        /// </summary>
        /// <param name="clientID">ID of client to update</param>
        /// <param name="securityXML">The new security XML</param>
        private void SaveClientSecurityXML(Guid clientID, string securityXML)
        {
            using (SqlConnection conn = GetOpenCPConn())
            {
                string updateString = "UPDATE Clients SET clientSecurityXML=@securityXml WHERE ClientID=@clientId";
                using (SqlCommand comm = new SqlCommand(updateString, conn))
                {
                    comm.Parameters.AddWithValue("@securityXml", securityXML);
                    comm.Parameters.AddWithValue("@clientId", clientID);
                    comm.CommandTimeout = 900;
                    comm.CommandType = CommandType.Text;
                    comm.ExecuteNonQuery();                    
                }
            }
        }

        /// <summary>
        /// Saves the selected brand mapping to the client group. This is done by deleting all
        /// mapping for a particular client grouping and then adding back what is in the UI
        /// </summary>        
        private void SaveClientGroupMapping(ClientGroupInfo clientGroup)
        {
            if (clientGroup.HasChanges)
            {
                using (SqlConnection conn = GetOpenPartsConn())
                {
                    // First, clear out the existing mapping
                    using (SqlCommand deleteGroup = new SqlCommand("DELETE FROM PartClientGroupingsToBrands WHERE PartClientGroupingID = @clientGroupingId", conn))
                    {
                        deleteGroup.Parameters.AddWithValue("@clientGroupingId", clientGroup.Id);                        
                        // The delete and the insert batch below are separate commands with no
                        // transaction around them. If the insert fails, the group is left with no
                        // mapping rows.
                        deleteGroup.ExecuteNonQuery();
                    }

                    // Then, recreate the mapping
                    StringBuilder sb = new StringBuilder();
                    // Parameters are numbered from 1. Three brands give @brandId1 to @brandId3,
                    // plus @clientGroupingId, four in all. SQL Server accepts at most 2100
                    // parameters per command, so one batch can carry at most 2099 brands.
                    int count = 1;

                    using (SqlCommand insertCommand = new SqlCommand())
                    {
                        insertCommand.Connection = conn;
                        insertCommand.Parameters.AddWithValue("@clientGroupingId", clientGroup.Id);

                        foreach (int brandId in clientGroup.BrandIds)
                        {
                            sb.AppendLine("INSERT INTO PartClientGroupingsToBrands(PartClientGroupingID, BrandID)");
                            sb.AppendLine("VALUES(@clientGroupingId, @brandId" + count.ToString() + ")");
                            insertCommand.Parameters.AddWithValue("@brandId" + count.ToString(), brandId);  
                            count++;
                        }

                        // A group with no brands gets only the delete and ends up with no rows.
                        if (sb.Length > 0)
                        {
                            insertCommand.CommandText = sb.ToString();                            
                            insertCommand.ExecuteNonQuery();
                        }
                    }
                }
            }           
        }

        #endregion

        #region Client list selection events

        private void listBox_Clients_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Try to get the currently selected item from the client list
            if (listBox_Clients.SelectedItem == null)
            {
                EnableDisableBrandSelection(false);
                return;
            }

            EnableDisableBrandSelection(true);

            if (_inClientMode)
            {
                HandleClientSelection((ClientInfo)listBox_Clients.SelectedItem);
            }
            else
            {
                // Must be set before the refresh, which reads this group's BrandIds.
                _selectedGroup = (ClientGroupInfo)listBox_Clients.SelectedItem;
                HandleClientGroupSelection();
            }
        }

        /// <summary>
        /// Based on the passed in boolean, enables or disables the
        /// available and selected brand list boxes along with the four
        /// buttons that control brand selection
        /// </summary>        
        private void EnableDisableBrandSelection(bool Enable)
        {
            lblAssociatedBrands.Enabled = Enable;
            lblAvailableBrands.Enabled = Enable;
            listBox_ClientsBrands.Enabled = Enable;
            listBox_AvailableBrands.Enabled = Enable;
            btnAdd.Enabled = Enable;
            btnRemove.Enabled = Enable;
            btnAddAllBrands.Enabled = Enable;
            btnRemoveAllBrands.Enabled = Enable;
        }

        /// <summary>
        /// Handles all of the processing when a client is selected
        /// </summary>        
        private void HandleClientSelection(ClientInfo oSelectedClient)
        {
            //update the security stuff for the client
            HandleCurrentClientSelection();
            // The edits of the client shown before are serialized just above, while _currentClient
            // and _configuratorXML still belong to it. The parse below overwrites those fields, so
            // this order must hold. A client already in the pending table is reloaded from its
            // edited XML rather than the database copy, so revisiting it shows the unsaved
            // assignment.
            if (_clientToSecurityXMLMapping.ContainsKey(oSelectedClient.ID) == true)
            {
                _originalClientSecurityXML = (string)_clientToSecurityXMLMapping[oSelectedClient.ID];
            }
            else
            {
                _originalClientSecurityXML = oSelectedClient.SecurityXML;
            }

            // Update the current available brands and the associated brands for the currently selected client          
            _currentClientSecurity = ParseClientSecurityXML(_originalClientSecurityXML);
            // The available list must be full before the assigned list is built, since
            // RefreshClientsBrandsListBox moves entries out of it.
            RefreshAvailableBrandsListBox();
            RefreshClientsBrandsListBox();

            // Set last, because HandleCurrentClientSelection above must still see the previous
            // client.
            _currentClient = oSelectedClient;
        }

        /// <summary>
        /// When we are using the client group, refreshes the
        /// available and assocated brand lists
        /// </summary>
        private void HandleClientGroupSelection()
        {           
            // Just update the available brands and the associated brands for this client            
            RefreshAvailableBrandsListBox();
            RefreshClientsBrandsListBox();
        }

        /// <summary>
        /// Updates the available brands list box - available brands are all brands
        /// </summary>
        private void RefreshAvailableBrandsListBox()
        {
            listBox_AvailableBrands.Items.Clear();
            foreach (BrandInfo brand in _allBrands)
            {
                listBox_AvailableBrands.Items.Add(brand);
            }
        }

        /// <summary>
        /// Updates the associated (selected) brands list box
        /// </summary>
        private void RefreshClientsBrandsListBox()
        {
            listBox_ClientsBrands.Items.Clear();

            // Move the associated brands from the available list into the selected list
            List<int> selectedBrands = null;

            if (_inClientMode)
            {
                selectedBrands = RetrieveAssociatedBrandIDsForClient();
            }
            else
            {
               // A group with no brands leaves the assigned list empty.
               if (_selectedGroup != null && _selectedGroup.BrandIds.Count > 0)
               {
                   selectedBrands = _selectedGroup.BrandIds.ToList();
               }
            }
           
            if (selectedBrands != null && selectedBrands.Count > 0)
            {
                List<BrandInfo> movedItems = new List<BrandInfo>();
                // Walks the available brands rather than the ID list, so duplicate IDs and IDs
                // with no loaded brand add nothing. In client mode such IDs are not shown. They
                // are dropped once UpdateConfiguratorXML rebuilds the Brands node from the list
                // box.
                for (int i = 0; i < listBox_AvailableBrands.Items.Count; i++)
                {
                    BrandInfo availableBrand = (BrandInfo)listBox_AvailableBrands.Items[i];
                    if (selectedBrands.Contains(availableBrand.ID))
                    {
                        listBox_ClientsBrands.Items.Add((BrandInfo)availableBrand);
                        movedItems.Add((BrandInfo)availableBrand);
                    }
                }

                // Cleanup related to the transfer from one to the other 
                foreach (BrandInfo item in movedItems)
                {
                    listBox_AvailableBrands.Items.Remove(item);
                }
            } 
        }
        #endregion

        #region Button Click Event Handlers

        private void btnAccept_Click(object sender, EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;

            // First do any remaining updates based on what we're working on
            if (_inClientMode)
            {
                // Serializes the edits of the client still on screen. Without this, that client's
                // changes would never reach the pending table.
                HandleCurrentClientSelection();

                // True when at least one client has pending XML.
                bool bForceGroupRedistribution = Convert.ToBoolean(_clientToSecurityXMLMapping.Keys.Count > 0);
                // iterate through hashtable - updating the security off each client based on the new associated brands
                foreach (Guid clientId in _clientToSecurityXMLMapping.Keys)
                {
                    SaveClientSecurityXML(clientId, (string)_clientToSecurityXMLMapping[clientId]);
                }

                // finally, if we did anything, update the users so they pull in all the client updates
                if (bForceGroupRedistribution)
                {
                    // Updates every row of Users, not only users of the changed clients. Runs only
                    // when at least one client XML was saved.
                    UpdateUsersLastUpdated();
                }              
            }
            else
            {
                // Just save off any client groups with changes to the brands and update the client grouping to brand mapping
                foreach (ClientGroupInfo clientGroup in _availableClientGroups.Values)
                {
                    if (clientGroup.HasChanges)
                    {
                        SaveClientGroupMapping(clientGroup);
                    }
                }
            }

            // Close the form
            this.DialogResult = DialogResult.OK;
            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Updates the security XMl in the hash where we stored our changes if the currently selected client
        /// has changed
        /// </summary>
        private void HandleCurrentClientSelection()
        {
            // Have they changed a brand mapping for this client?
            if (_currentClient != null)
            {
                string newSecurityXML = CreateClientSecurityXML(_currentClientSecurity);
                // The comparison is textual, against the XML this client was shown from. A stored
                // string that serializes differently counts as changed even when no brand moved.
                // Examples are other formatting, flag values other than 0 or 1, and skipped
                // elements.
                if (newSecurityXML != _originalClientSecurityXML)
                {
                    // If so, put it in our hash so we can commit it back to the database upon Accept click.
                    if (_clientToSecurityXMLMapping.ContainsKey(_currentClient.ID))
                    {
                        _clientToSecurityXMLMapping.Remove(_currentClient.ID);
                    }

                    // Hashtable.Add throws on an existing key, hence the removal above. The table
                    // holds only the latest XML per client ID.
                    _clientToSecurityXMLMapping.Add(_currentClient.ID, newSecurityXML);
                }
            }
        }
        #endregion

        #region config XML handling methods
        
        /// <summary>
        /// Appends to the stored XML the visible brands from the listbox
        /// </summary>
        private void UpdateConfiguratorXML()
        {
            // A client with no configurator XML gets an empty Configurators root before the brands
            // node is added.
            if (_configuratorXML == null || _configuratorXML.Length == 0)
            {
                _configuratorXML = "<Configurators />";
            }
            
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(_configuratorXML);
            XmlNode root = doc.DocumentElement;
            
            XmlNode configNode = null;
            if (root != null)
            {
                foreach (XmlNode node in root.ChildNodes)
                {
                    string attValue = GetAttrValue(node, 0);
                    if (attValue == "ParadigmPlusParts")
                    {
                        configNode = node;
                        break;
                    }
                }
                if (configNode == null)
                {
                    configNode = doc.CreateElement("Configurator");
                }
                XmlAttribute att = doc.CreateAttribute("value");
                att.Value = "ParadigmPlusParts";
                // XmlAttributeCollection.Append replaces an existing attribute of the same name,
                // so a node that was found keeps a single value attribute.
                configNode.Attributes.Append(att);
                // Replaces every child of the ParadigmPlusParts configurator with a fresh Brands
                // element built from the associated list box. That list box is therefore the only
                // source of the brand IDs saved for the client.
                configNode.InnerXml = CreateParadigmPlusPartsNode();
                // AppendChild on a node already under root moves it, so the ParadigmPlusParts
                // configurator always ends up as the last child.
                root.AppendChild(configNode);
                // Only the root is kept, leaving a string with no declaration or other top-level
                // nodes. This matters because CreateClientSecurityXML writes the string raw inside
                // ZALDETIASecurity.
                doc.RemoveAll();
                doc.AppendChild(root);
                _configuratorXML = doc.OuterXml;
            }
        }

        /// <summary>
        /// Writes out a new XML blob for the brands from the list
        /// </summary>
        private string CreateParadigmPlusPartsNode()
        {
            StringBuilder result = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(result, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("Brands");

            // Brand IDs are written in list box order.
            foreach (BrandInfo brand in listBox_ClientsBrands.Items)
            {
                writer.WriteElementString("Brand", brand.ID.ToString());
            }

            writer.WriteEndElement();
            writer.Flush();
            writer.Close();

            return result.ToString();
        }

        private string GetAttrValue(XmlNode node, int Count)
        {
            XmlNamedNodeMap map = node.Attributes;
            if (map != null)
            {
                return map.Item(Count).Value;
            }
            return "";
        }

        /// <summary>
        /// Build a list of brands that the user should have access to
        /// </summary>        
        private List<int> RetrieveAssociatedBrandIDsForClient()
        {
            List<int> brands = new List<int>();

            // Pull the brand IDs from the doc
            if (_configuratorXML == null || _configuratorXML.Length == 0)
            {
                return brands;
            }

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(_configuratorXML);
            XmlNode root = doc.DocumentElement;

            if (root != null)
            {
                foreach (XmlNode node in root.ChildNodes)
                {
                    string attValue = GetAttrValue(node, 0);
                    // Only the first configurator whose first attribute is ParadigmPlusParts is
                    // read.
                    if (attValue == "ParadigmPlusParts")
                    {
                        XmlNode brandsNode = node.SelectSingleNode("Brands");
                        foreach (XmlNode brandNode in brandsNode.ChildNodes)
                        {
                            brands.Add(Convert.ToInt32(brandNode.InnerText));
                        }

                        break;
                    }
                }
            }

            return brands;
        }

        #endregion

        #region Brand Button Click handlers - Add all, remove all
        /// <summary>
        /// Moves all available brands to the selected brands list
        /// </summary>        
        private void btnAddAllBrands_Click(object sender, EventArgs e)
        {
            List<BrandInfo> movedItems = new List<BrandInfo>();

            for (int i = 0; i < listBox_AvailableBrands.Items.Count; i++)
            {
                BrandInfo selectedBrand = (BrandInfo)listBox_AvailableBrands.Items[i];
                listBox_ClientsBrands.Items.Add((BrandInfo)selectedBrand);
                movedItems.Add(selectedBrand);

                // If we are editing a group, go ahead and update this selected group's brands list
                // to include this new brand and mark it as modifed
                if (!_inClientMode && _selectedGroup != null)
                {
                    _selectedGroup.BrandIds.Add(selectedBrand.ID);
                    _selectedGroup.HasChanges = true;
                }
            }

            // Remove the moved items from the available list
            foreach (BrandInfo item in movedItems)
            {
                listBox_AvailableBrands.Items.Remove(item);
            }

            if (_inClientMode)
            {
                UpdateConfiguratorXML();
            }
        }

        private void btnRemoveAllBrands_Click(object sender, EventArgs e)
        {
            List<BrandInfo> movedItems = new List<BrandInfo>();
            for (int i = 0; i < listBox_ClientsBrands.Items.Count; i++)
            {
                BrandInfo selectedBrand = (BrandInfo)listBox_ClientsBrands.Items[i];
                listBox_AvailableBrands.Items.Add((BrandInfo)selectedBrand);
                movedItems.Add((BrandInfo)selectedBrand);

                if (!_inClientMode && _selectedGroup != null)
                {
                    _selectedGroup.BrandIds.Remove(selectedBrand.ID);
                    _selectedGroup.HasChanges = true;
                }
            }

            foreach (BrandInfo item in movedItems)
            {
                listBox_ClientsBrands.Items.Remove(item);
            }

            if (_inClientMode)
            {
                UpdateConfiguratorXML();
            }
        }
        #endregion

        #region Show Client or Client Group specific labels
        /// <summary>
        /// Updates the labels on the form to display Client or Client Group, based on
        /// which mode we are operating in
        /// </summary>
        private void UpdateLabels()
        {
            if (_inClientMode)
            {
                lblClients.Text = WeltaRiaEditor.Strings.Clients;
                lblAssociatedBrands.Text = WeltaRiaEditor.Strings.AssociatedBrands;
            }
            else
            {
                lblClients.Text = WeltaRiaEditor.Strings.ClientGroups;
                lblAssociatedBrands.Text = WeltaRiaEditor.Strings.ExcludedBrands;
            }
        }
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ClientToBrandMappingForm));
            this.lblAvailableBrands = new System.Windows.Forms.Label();
            this.lblAssociatedBrands = new System.Windows.Forms.Label();
            this.btnAccept = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.listBox_ClientsBrands = new System.Windows.Forms.ListBox();
            this.listBox_AvailableBrands = new System.Windows.Forms.ListBox();
            this.listBox_Clients = new System.Windows.Forms.ListBox();
            this.lblClients = new System.Windows.Forms.Label();
            this.btnAddAllBrands = new System.Windows.Forms.Button();
            this.btnRemoveAllBrands = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblAvailableBrands
            // 
            resources.ApplyResources(this.lblAvailableBrands, "lblAvailableBrands");
            this.lblAvailableBrands.Name = "lblAvailableBrands";
            // 
            // lblAssociatedBrands
            // 
            resources.ApplyResources(this.lblAssociatedBrands, "lblAssociatedBrands");
            this.lblAssociatedBrands.Name = "lblAssociatedBrands";
            // 
            // btnAccept
            // 
            resources.ApplyResources(this.btnAccept, "btnAccept");
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnRemove
            // 
            resources.ApplyResources(this.btnRemove, "btnRemove");
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // listBox_ClientsBrands
            // 
            resources.ApplyResources(this.listBox_ClientsBrands, "listBox_ClientsBrands");
            this.listBox_ClientsBrands.Name = "listBox_ClientsBrands";
            this.listBox_ClientsBrands.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            // 
            // listBox_AvailableBrands
            // 
            resources.ApplyResources(this.listBox_AvailableBrands, "listBox_AvailableBrands");
            this.listBox_AvailableBrands.Name = "listBox_AvailableBrands";
            this.listBox_AvailableBrands.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            // 
            // listBox_Clients
            // 
            resources.ApplyResources(this.listBox_Clients, "listBox_Clients");
            this.listBox_Clients.Name = "listBox_Clients";
            this.listBox_Clients.SelectedIndexChanged += new System.EventHandler(this.listBox_Clients_SelectedIndexChanged);
            // 
            // lblClients
            // 
            resources.ApplyResources(this.lblClients, "lblClients");
            this.lblClients.Name = "lblClients";
            // 
            // btnAddAllBrands
            // 
            resources.ApplyResources(this.btnAddAllBrands, "btnAddAllBrands");
            this.btnAddAllBrands.Name = "btnAddAllBrands";
            this.btnAddAllBrands.Click += new System.EventHandler(this.btnAddAllBrands_Click);
            // 
            // btnRemoveAllBrands
            // 
            resources.ApplyResources(this.btnRemoveAllBrands, "btnRemoveAllBrands");
            this.btnRemoveAllBrands.Name = "btnRemoveAllBrands";
            this.btnRemoveAllBrands.Click += new System.EventHandler(this.btnRemoveAllBrands_Click);
            // 
            // ClientToBrandMappingForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnRemoveAllBrands);
            this.Controls.Add(this.btnAddAllBrands);
            this.Controls.Add(this.lblClients);
            this.Controls.Add(this.listBox_Clients);
            this.Controls.Add(this.lblAvailableBrands);
            this.Controls.Add(this.lblAssociatedBrands);
            this.Controls.Add(this.btnAccept);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.listBox_ClientsBrands);
            this.Controls.Add(this.listBox_AvailableBrands);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ClientToBrandMappingForm";
            this.Load += new System.EventHandler(this.ClientToBrandMappingForm_Load);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion

    }
}
