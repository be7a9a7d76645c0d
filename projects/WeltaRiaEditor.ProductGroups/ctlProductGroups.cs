using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using TormeVex.ProductGroups;
using ZALDETIA.Data;


namespace WeltaRiaEditor.ProductGroups
{
    public partial class ctlProductGroups : UserControl
    {
        #region MemberVariables

             
        // Main Editor Application Object
        private EditorAppObject _appObject = null;

        // The object types that can be linked VS the object types that can be
        // a member of a product group because an activity could be linked only to an
        // activity product group
        private LinkedObjectsForProductGroups m_eLinkedObjectType;

        private Guid m_gObjectID;
        private int m_iObjectID;
        private bool m_IDisGuid;
        private bool m_ControlIsDirty = false;

        private const string MBOX_CAPTION = @"Product Groups";

        #endregion MemberVariables

        // delegate to be called to verify if control has been modified from database
        public delegate void DirtyControlHandler();

        /// <summary>
        /// Fires off when the checked state of a product group is changed by the user (after the control has loaded)
        /// Only anticipated listener is the parent (of dynamic editor this is the PageHolder which in turns updates the pages - managing save of data)
        /// </summary>
        public event DirtyControlHandler DirtyControl;

        private bool m_IsLoading = false;
        private bool m_HasLoaded = false;
        private Dictionary<int,ListViewItem> m_oHashList= null;
        #region Public Properties

        // returns a boolean to indicate whether the control is dirty or not
        public bool ControlDirty
        {
            get
            {
                return m_ControlIsDirty;
            }
        }

        // Assign primary key object ID (unique ID with ObjectType - Both are part of PK requirement for Object ID)
        public Guid ObjectIDGuid
        {
            set
            {
                // Setting either ID switches which column the later load and save use.
                m_gObjectID = value;
                m_IDisGuid = true;
            }
        }

        // Assign primary key object ID
        public int ObjectIDInt
        {
            set
            {
                m_iObjectID = value;
                m_IDisGuid = false;
            }
        }
         private ProductGroupTypes m_eProductGroupType;
      
        #endregion Public Properties
        public ctlProductGroups()
        {
            InitializeComponent();
            m_oHashList = new Dictionary<int, ListViewItem>();
        }

        #region Public Methods

        /// <summary>
        /// Uses the ObjectIDInt column for both the link lookup and the save.
        /// </summary>
        public void Initialize(EditorAppObject appObject, LinkedObjectsForProductGroups eObjectType,int ObjectID,ProductGroupTypes type)
        {
            //Initialize Member Variables
            m_IDisGuid = false;
            m_iObjectID = ObjectID;
            m_eProductGroupType = type;
              
           Initialize(appObject, eObjectType); 
        }
        /// <summary>
        /// Uses the ObjectIDGuid column for both the link lookup and the save.
        /// </summary>
        public void Initialize(EditorAppObject appObject,  LinkedObjectsForProductGroups eObjectType, Guid ObjectID,ProductGroupTypes type)
        {
            m_IDisGuid = true;
            m_gObjectID = ObjectID;
            m_eProductGroupType = type;
           
            Initialize(appObject, eObjectType);  
        }

        // calls the appropriate method to save the data
        public bool SaveData()
        {
            // Any failure is shown to the user and reported as false rather than thrown. Links
            // deleted before the failure are not restored here.
            bool bSuccess = true;
            try
            {
                // All existing links for this object and link type are removed first, so the saved
                // set is exactly the ticked items. With nothing ticked, the object ends up with no
                // links.
                if (m_IDisGuid)
                {
                    _appObject.DataAccess.DeleteProductGroupLinks(m_eLinkedObjectType, m_gObjectID);
                }
                else
                {
                    _appObject.DataAccess.DeleteProductGroupLinks(m_eLinkedObjectType, m_iObjectID);
                }

                // Tag holds the ProductGroupID key set in LoadData, so the cast to int matches it.
                foreach (System.Windows.Forms.ListViewItem oLvwItem in lvwProductGroups.CheckedItems)
                {
                    if (m_IDisGuid)
                    {
                        // Exactly one of the Guid and int IDs is passed, and the other is null,
                        // following m_IDisGuid.
                        _appObject.DataAccess.AddProductGroupLinks(((int)oLvwItem.Tag), m_eLinkedObjectType, m_gObjectID, null);
                    }
                    else
                    {
                        _appObject.DataAccess.AddProductGroupLinks(((int)oLvwItem.Tag), m_eLinkedObjectType, null, m_iObjectID);
                    }
                }
                m_ControlIsDirty = false;
            }
            catch (Exception ex)
            {
                string sMsg = "There was an error saving product group information.\n";
                sMsg += ex.Message;

                sMsg += "\n\nIf the problem persists please contact your system administrator.";
                MessageBox.Show(sMsg, MBOX_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Error);

                bSuccess = false;
            }
            return bSuccess;
        }

        /// <summary>
        /// Unticks every group and disables the list until the next load.
        /// </summary>
        public void Clear()
        {
            // Clear the checked items
            foreach (System.Windows.Forms.ListViewItem oLvwItem in this.lvwProductGroups.CheckedItems)
            {
                oLvwItem.Checked = false;
            }

            // Disable the list view
            this.lvwProductGroups.Enabled = false;
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// The object ID and group type must already be set, because LoadData uses them straight
        /// away.
        /// </summary>
        private void Initialize(EditorAppObject appObject, LinkedObjectsForProductGroups eObjectType)
        {
            _appObject = appObject;
            m_ControlIsDirty = false;
            m_eLinkedObjectType = eObjectType; 
          
            LoadData();
        }


        // Retrieves information to fill in the data.
        private void LoadData()
        {
            // Set before any item is ticked, and cleared only after EndUpdate, so the whole load
            // counts as loading.
            m_IsLoading = true;

            lvwProductGroups.BeginUpdate();
            // The group list is built only on the first load, because a second pass would Add
            // duplicate keys to m_oHashList and throw. Later loads only re-apply the ticks.
            if (m_HasLoaded == false)
            {
                foreach (KeyValuePair<int, string> oProdGroup in _appObject.DataAccess.GetProductGroups(m_eProductGroupType))
                {
                    ListViewItem lvwItem = new ListViewItem(oProdGroup.Value);
                    lvwItem.Tag = oProdGroup.Key;
                    // Maps each ProductGroupID to its item so stored links can be ticked by ID.
                    // Each key must be unique.
                    m_oHashList.Add(oProdGroup.Key, lvwItem);
                    lvwProductGroups.Items.Add(lvwItem);
                }
            }
            
            //Checking linked items
            string strSQL;
            if (m_IDisGuid)
            {
                strSQL = "select ProductGroupID from ProductGroupLinks where ObjectIDGuid = @ObjectID and LinkType = @LinkType";
            }
            else
            {
                strSQL = "select ProductGroupID from ProductGroupLinks where ObjectIDInt = @ObjectID and LinkType = @LinkType";
            }

            using (System.Data.SqlClient.SqlConnection oConn = _appObject.GetOpenBrandPPConnection())
            {
               using(System.Data.SqlClient.SqlCommand oCmd = new System.Data.SqlClient.SqlCommand(strSQL, oConn))
               {
                   if (m_IDisGuid)
                   {
                       oCmd.Parameters.AddWithValue("@ObjectID", m_gObjectID);
                   }
                   else
                   {
                       oCmd.Parameters.AddWithValue("@ObjectID", m_iObjectID);
                   }
                   oCmd.Parameters.AddWithValue("@LinkType", (int)m_eLinkedObjectType);

                   using (System.Data.SqlClient.SqlDataAdapter oDataAdapter = new System.Data.SqlClient.SqlDataAdapter(oCmd))
                    {
                        using (DataSet oDataSet = new DataSet())
                        {
                            oDataAdapter.Fill(oDataSet, "ProductGroupLinks");

                            foreach (System.Data.DataRow dr in oDataSet.Tables[0].Rows)
                            {
                                // A stored link whose ProductGroupID is not in the listed groups
                                // makes the dictionary indexer throw KeyNotFoundException.
                                m_oHashList[((int)dr["ProductGroupID"])].Checked = true;
                            }
                            
                        }
                    }
                }
            }
            // Re-enables the list in case Clear disabled it.
            lvwProductGroups.Enabled = true;
            lvwProductGroups.EndUpdate();
            m_IsLoading = false;
            m_HasLoaded = true;
        }

        #endregion Private Methods

        #region EventHandlers

        /// <summary>
        /// ItemCheck fires before the Checked value changes and also for programmatic changes, so
        /// the m_IsLoading test keeps LoadData's own ticking from marking the control dirty.
        /// Unticking in Clear does raise DirtyControl.
        /// </summary>
        private void lvwProductGroups_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if(m_IsLoading == false)
            {
                m_ControlIsDirty = true;

                // call the delegate - raising the event
                if (DirtyControl != null)
                {
                    DirtyControl();
                }
            }
        }

        #endregion EventHandlers
      
    
    }
}
