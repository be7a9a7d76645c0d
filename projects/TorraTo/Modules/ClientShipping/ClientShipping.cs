/*
 * A WinForms user control that shows one checkbox per delivery zone read from the database and
 * maps the client's assigned zones to and from a comma-separated string in
 * ClientShipData.ExtraFields[1]. Setting AppConfig builds the checkboxes and fills
 * m_lDeliveryZoneControls, the list that every other method reads, so it has to happen before
 * either region event fires. SubscribeEvents then hooks two handlers: InitialData ticks the boxes
 * whose text matches an entry in the stored string, and the validate handler writes the checked
 * names back before a save.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.AdministrativeUI.CustomUI;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using ZALDETIA.IDataAccess;
using GarbeLia;

namespace TorraTo.Modules.ClientShipping
{
    public partial class ClientShipping : UserControl, IClientShippingView
    {
        private string m_sViewName;
        /// <summary>
        /// Holds the checkboxes created by LoadDelivoryZones. It stays null until AppConfig is set,
        /// so the clear, assign and save paths that loop over it need AppConfig assigned first.
        /// </summary>
        private List<CheckBox> m_lDeliveryZoneControls;
        private clsApplicationConfiguration m_oAppConfig;
        private bool m_bLoading;

        #region IClientShippingView Members

        public IModule Module
        {
            get;
            set;
        }

        /// <summary>
        /// Falls back to the control's Name when no view name has been set, which covers both null
        /// and empty.
        /// </summary>
        public string ViewName
        {
            get
            {
                if (!string.IsNullOrEmpty(m_sViewName))
                {
                    return m_sViewName;
                }

                return this.Name;
            }
            set
            {
                m_sViewName = value;
            }
        }

        public ARemoteDataAccessSQL RemoteDataAccess
        {
            get;
            set;
        }

        public clsApplicationConfiguration AppConfig
        {
            get
            {
                return m_oAppConfig;
            }
            set
            {
                m_oAppConfig = value;
                // Assigning the configuration at once queries the zones through its SQL Server
                // connection string and adds their checkboxes to the panel.
                LoadDelivoryZones();
            }
        }

        public void SubscribeEvents()
        {
            // Module must be set before this call, because the region aggregator is read through
            // it.
            Module.RegionEventAggregator.GetEvent<InitialClientShippingCustomRegionEvent>().Subscribe(InitialData);
            Module.RegionEventAggregator.GetEvent<ValidateAndUpdateClientShippingDataEvent>().Subscribe(ValidateAndUpdateClientShippingData);
        }

        #endregion

        public ClientShipping()
        {
            InitializeComponent();

            m_bLoading = false;
        }

        #region Private Methods

        /// <summary>
        /// Initial Data
        /// </summary>
        /// <param name="args"></param>
        private void InitialData(InitialClientShippingCustomRegionEventArgs args)
        {
            if (args.ClientShipData != null)
            {
                // ExtraFields[1] holds the zone names as a comma-separated string. When
                // ClientShipData is null, the current checkbox states are left unchanged.
                AssignDeliveryZones(args.ClientShipData.ExtraFields[1]);
            }
        }

        private void LoadDelivoryZones()
        {
            m_lDeliveryZoneControls = new List<CheckBox>();
            List<PrineDex.DeliveryZone> deliveryZoneList = CustomRemoteDataAccess.GetAllDeliveryZones(AppConfig.SQLServerConnectionString);
            if (deliveryZoneList.Count > 0)
            {
                int itemCount = 0;
                foreach (PrineDex.DeliveryZone item in deliveryZoneList)
                {
                    itemCount++;
                    CheckBox chkDeliveryZone = new CheckBox();

                    // Worked example for the third zone: its name is chkDeliveryZone3, its
                    // location is (145, 10 + 2*25 = 60) and its TabIndex is 15, so the boxes stack
                    // 25 pixels apart.
                    chkDeliveryZone.Name = "chkDeliveryZone" + itemCount.ToString();
                    chkDeliveryZone.Text = item.Name;
                    // The ZoneID is kept in Tag, but both matching and saving use the displayed
                    // Text.
                    chkDeliveryZone.Tag = item.ZoneID;
                    chkDeliveryZone.AutoSize = true;
                    chkDeliveryZone.Location = new Point(145, 10 + (itemCount - 1) * 25);
                    chkDeliveryZone.Size = new Size(35, 17);
                    chkDeliveryZone.TabIndex = 12 + itemCount;
                    chkDeliveryZone.UseVisualStyleBackColor = true;
                    chkDeliveryZone.Visible = true;

                    pnDeliveryZone.Controls.Add(chkDeliveryZone);
                    m_lDeliveryZoneControls.Add(chkDeliveryZone);
                }
            }
        }

        /// <summary>
        /// Assign Delivery Zones
        /// </summary>
        /// <param name="assignedDelivoryZones"></param>
        private void AssignDeliveryZones(string assignedDelivoryZones)
        {
            // Clearing first stops boxes checked for a previously shown client from carrying over.
            ClearDeliveryZoneAssignment();

            if (!string.IsNullOrEmpty(assignedDelivoryZones))
            {
                // Each entry must equal a checkbox's Text exactly. Entries that match no checkbox
                // are ignored.
                foreach (string item in assignedDelivoryZones.Split(','))
                {
                    foreach (CheckBox checkBox in m_lDeliveryZoneControls)
                    {
                        if (checkBox.Text == item)
                        {
                            checkBox.Checked = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Clear Delivery Zone Assignment
        /// </summary>
        private void ClearDeliveryZoneAssignment()
        {
            foreach (CheckBox checkBox in m_lDeliveryZoneControls)
            {
                checkBox.Checked = false;
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Save Client Info before saving
        /// </summary>
        /// <param name="args"></param>
        private void ValidateAndUpdateClientShippingData(ValidateAndUpdateClientShippingDataEventArgs args)
        {
            // The handler never blocks the save. Its only job is to copy the selection into the
            // shipping data.
            args.ContinueSave = true;

            List<string> delivoryZone = new List<string>();

            foreach (CheckBox checkBox in m_lDeliveryZoneControls)
            {
                if (checkBox.Checked)
                {
                    delivoryZone.Add(checkBox.Text.ToString());
                }
            }
            if (delivoryZone.Count > 0)
            {
                // Names are joined in checkbox order. For example, checking "North" and "East"
                // gives "North,East", and checking nothing stores an empty string.
                args.ClientShipData.ExtraFields[1] = string.Join(",", delivoryZone);
            }
            else
            {
                args.ClientShipData.ExtraFields[1] = string.Empty;
            }
        }
        #endregion
    }
}
