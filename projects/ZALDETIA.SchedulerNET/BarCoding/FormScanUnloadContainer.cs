/*
 * Runs a two-step barcode scan that detaches a container from its parent container and moves it to
 * a branch, then can transfer its contents to a location under that branch. Key presses build up
 * in m_sInput until a carriage return, and m_iCtrSequence decides whether the buffer is read as a
 * container code (0) or a branch name (1). A good branch scan logs a container transaction, saves
 * the container with no parent and fills cboLocation. btnOK_Click then posts one received
 * inventory transfer for each container in the group and removes the items left in them, logging a
 * transaction for each change. Initialize must run before any scan, because every lookup goes
 * through m_oDataAccess.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET.BarCoding
{
	public partial class FormScanUnloadContainer : System.Windows.Forms.Form
	{
		private HelpProvider hpHelpProvider;
        /// <summary>
        /// The constructor binds this help file and topic to the form through hpHelpProvider.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Barcoding_Module/Scan_to_Unload_Container_Form.htm";

		private SchedulerConfiguration m_oConfig;
		/// <summary>
		/// Characters typed or scanned since the last carriage return; cleared after every
		/// processed scan, whether it succeeded or failed.
		/// </summary>
		private string m_sInput;
        /// <summary>
        /// 0 while waiting for a container code and 1 while waiting for a branch name; a new form
        /// starts at 0 by default.
        /// </summary>
        private int m_iCtrSequence;
		private ZALDETIA.InventoryManager.Branch m_oBranch;
        /// <summary>
        /// Set by a good container scan; the branch step changes and saves it, and btnOK_Click does
        /// nothing while it is null.
        /// </summary>
        private ZALDETIA.InventoryManager.ContainerWithQuantity m_oContainer;

        /// <summary>
        /// Parent chain of the container before it was detached, with the direct parent last;
        /// btnOK_Click passes it to BubbleUpContainerTransaction against alCurrParentContainerFrom.
        /// Both lists are replaced with empty ones at each branch scan, so they stay empty when the
        /// container had no parent.
        /// </summary>
        private List<ContainerWithQuantity> alOrgParentContainerFrom = new List<ContainerWithQuantity>();
        private List<ContainerWithQuantity> alCurrParentContainerFrom = new List<ContainerWithQuantity>();
        /// <summary>
        /// Snapshot of the container and its child containers taken before the branch move, so
        /// transactions written later in btnOK_Click can report values from before the detach.
        /// </summary>
        private List<ContainerWithQuantity> lOrgChildrenContainers = new List<ContainerWithQuantity>();

        /// <summary>
        /// Parent container ID kept from before the detach, because the saved container's own
        /// ParentContainerID is set to 0.
        /// </summary>
        private int parentContainerId;
        private ZALDETIA.InventoryManager.ContainerWithQuantity oOrgCon;

		public FormScanUnloadContainer()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            //setup form for help system
            hpHelpProvider = new HelpProvider();
            // WinForms shows the caption help button only when MaximizeBox and MinimizeBox are
            // both false, as they are on this form.
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;

            // With the Topic navigator, the keyword is opened as a page inside the help file when
            // help is asked for on the form.
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);	
		}

        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Must be called after construction and before scanning; it clears the input buffer but
        /// leaves m_iCtrSequence as it was.
        /// </summary>
        public void Initialize(SchedulerConfiguration config, BaseDataAccess dataAccess)
		{
			m_oConfig = config;
			m_sInput = string.Empty;
            m_oDataAccess = dataAccess;

			InitializeCustomEvents();
			this.Focus();
		}

		private void InitializeCustomEvents()
		{
			scanStatusControl1.GrabFocus += new OnGrabFocusHandler(OnGrabFocus);				// when click on the panels in the scanStatusControl,
																								// focus back to this form automatically
		}

		/// <summary>
		/// Focus is kept on scanStatusControl1 because both of its key events are routed to
		/// FormScanUnloadContainer_KeyPress, so scans keep reaching the handler.
		/// </summary>
		private void OnGrabFocus()
		{
			scanStatusControl1.Focus();
		}

		/// <summary>
		/// The status text follows m_iCtrSequence, so coming back to the form shows which scan is
		/// expected next.
		/// </summary>
		private void FormScanUnloadContainer_Activated(object sender, System.EventArgs e)
		{
			scanStatusControl1.UpdateInputLabel("Ready to entry");
            if (m_iCtrSequence == 0)
                scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
            else
                scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Branch");
			scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
		}

		/// <summary>
		/// Shown in red because key presses no longer reach this form while it is inactive.
		/// </summary>
		private void FormScanUnloadContainer_Deactivate(object sender, System.EventArgs e)
		{
			scanStatusControl1.UpdateFormStatusLabel("Unable to scan, click on form to activate");
			scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
		}

		/// <summary>
		/// Each key press either adds to m_sInput or, on a carriage return, ends one scan and
		/// processes the whole buffer according to the current step.
		/// </summary>
		private void FormScanUnloadContainer_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (e.KeyChar == '\r')															// carriage return is received
			{
				// The wait cursor is reset at the end of this branch and also at the early return
				// for an inactive container.
				this.Cursor = Cursors.WaitCursor;
				scanStatusControl1.UpdateInputLabel(m_sInput);

                switch (m_iCtrSequence)
                {
                    case 0:     // container code
                        {
                            // An inactive container is rejected before the location lookup; the
                            // early return leaves the step at 0, so the next scan is again read as
                            // a container code.
                            ZALDETIA.InventoryManager.Container inactiveCon = m_oDataAccess.GetContainerByCode(m_sInput);

                            if (inactiveCon != null && !inactiveCon.IsActive)
                            {
                                scanStatusControl1.UpdateScanStatusLabel("Container " + m_sInput + " has been inactive");
                                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                                pictureBox1.Image = imageList1.Images[0];

                                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);

                                m_sInput = string.Empty;
                                this.Cursor = Cursors.Default;
                                return;
                            }

                            // A nonzero result is loaded as the container, and 0 is treated as an
                            // unknown code.
                            int locationid = m_oDataAccess.GetLocationOrContainer(Convert.ToString(SQLHelper.MakeSQLStatementSafeQuotesAllowed(m_sInput)), false, false);
                            
                            if (locationid!= 0)
                            {
                                m_oContainer = m_oDataAccess.GetContainer(locationid);

                                txtContainerCode.Text = m_oContainer.ContainerCode;
                                scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Branch");
                                scanStatusControl1.UpdateInputLabel("Ready to entry");
                                scanStatusControl1.UpdateScanStatusLabel("Reading input...");
                                pictureBox1.Image = null;
                                m_sInput = string.Empty;
                                // Moves to the branch step; the now visible linkName lets the
                                // operator drop this container and start over.
                                m_iCtrSequence++;
                                linkName.Visible = true;    // show New button
                                groupBox1.Visible = false;  // hide location
                            }
                            else
                            {
                                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                                scanStatusControl1.UpdateScanStatusLabel("Container Code " + m_sInput + " does not exist");
                                m_sInput = string.Empty;

                                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                                    Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);

                                scanStatusControl1.UpdateInputLabel("Ready to entry");
                                pictureBox1.Image = imageList1.Images[0];
                                scanStatusControl1.Focus();
                            }

                            break;
                        }
                    case 1:     // branch name
                        {
                            // The lookup uses the trimmed input, while the error message below
                            // shows the input as scanned.
                            m_oBranch = m_oDataAccess.GetParentBranchByName(Convert.ToString(SQLHelper.MakeSQLStatementSafeQuotesAllowed(m_sInput.Trim())), false);

						    if (m_oBranch != null)
						    {
                                txtNewBranch.Text = m_oBranch.BranchName;
								// Reset before the work below, so the next scan is read as a
								// container code whatever happens next.
								m_iCtrSequence = 0;

                                // get the childrens of container in effect of this processing
                                List<int> ids = m_oDataAccess.GetChildContainerIDs(m_oContainer.ContainerID);
                                // The container itself is added so the snapshot covers it as well
                                // as its children; each entry is loaded before any change is
                                // saved.
                                ids.Add(m_oContainer.ContainerID);
                                lOrgChildrenContainers.Clear();
                                foreach (int ID in ids)
                                {
                                    lOrgChildrenContainers.Add(m_oDataAccess.GetContainer(ID, true));
                                }

                                // Must run before LocationID and ParentContainerID are overwritten
                                // below, because the transaction takes its previous values from
                                // m_oContainer.
                                CreateContainerTransaction();


                                m_oContainer.LocationID = Convert.ToInt32(m_oBranch.BranchID);

                                // Captured before ParentContainerID is set to 0 further down.
                                parentContainerId = m_oContainer.ParentContainerID;
                                alOrgParentContainerFrom = new List<ContainerWithQuantity>();
                                alCurrParentContainerFrom = new List<ContainerWithQuantity>();
                                // get the original parent containers of the container in effect of this processing
                                if (parentContainerId > 0)
                                {
                                    // The chain is built from the old parent's ancestors with the
                                    // old parent added last, so it lists the whole path above the
                                    // container before the detach.
                                    oOrgCon = m_oDataAccess.GetContainer(parentContainerId, true);

                                    alOrgParentContainerFrom = m_oDataAccess.GetContainerAndAllParents(oOrgCon.ParentContainerID);
                                    alOrgParentContainerFrom.Add(oOrgCon);

                                    int iItemID = 0;
                                    m_oDataAccess.UpdateContainerItemID(m_oContainer.ParentContainerID, m_oContainer.ContainerID, m_oContainer.ContainerCode, iItemID);
                                }

                                // Saving with parent 0 detaches the container, so it now sits
                                // directly in the new branch.
                                m_oContainer.ParentContainerID = 0;
                                m_oDataAccess.SaveContainer(m_oContainer);
						        // The location group is shown only if the branch has locations,
						        // which makes btnOK_Click reachable only after a good branch scan.
						        SetupComboLocation(m_oBranch.BranchID);
								scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
                                scanStatusControl1.UpdateInputLabel("Ready to entry");
                                scanStatusControl1.UpdateScanStatusLabel("Reading input...");
                                pictureBox1.Image = null;
                                m_sInput = string.Empty;
                                scanStatusControl1.Focus();
						  }
						  else
						  {
                                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
							scanStatusControl1.UpdateScanStatusLabel("Branch name " + m_sInput + " does not exist");

							if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
								Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);

							m_sInput = string.Empty;
							scanStatusControl1.UpdateInputLabel("Ready to entry");
							pictureBox1.Image = imageList1.Images[0];
							scanStatusControl1.Focus();
						}

                        break;
                    }
                }
                
                this.Cursor = Cursors.Default;
            }	// if bar code received
            else
            {
                // Control characters other than backspace are dropped from the buffer.
                if (char.IsControl(e.KeyChar))								// contral characters, it might be backspace
                {
                    if (e.KeyChar == (char)Keys.Back && m_sInput.Length > 0) // if it is backspace
                    {
                        // remove the last character
                        m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                    }
                }
                else															// characters
                {
                    m_sInput += e.KeyChar.ToString();
                }

            
			    scanStatusControl1.UpdateScanStatusLabel("Reading input...");
                // Typing the first character of a new container code clears the text boxes from
                // the last container; in the branch step they stay.
                if (m_iCtrSequence == 0)
                {
                    scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
                    txtContainerCode.Text = "";
                    txtNewBranch.Text = "";
                }
                else
                    scanStatusControl1.UpdateFormStatusLabel("Ready to scan New Branch");

				// user may scan red color after green color
				scanStatusControl1.UpdateScanStatusPanelColor(Color.White);

                pictureBox1.Image = null;

                // Any key press hides the location group, so the transfer option is lost once a
                // new scan begins.
                groupBox1.Visible = false;      // hide location
			}
		}

        /// <summary>
        /// Fills cboLocation with the Branch objects from GetAllLocation and selects the first, so
        /// OK always has a selection; btnOK_Click casts the selected item back to Branch.
        /// </summary>
        private void SetupComboLocation(int branchID)
        {
            BranchList branchList = m_oDataAccess.GetAllLocation(branchID);

            // With no locations the group stays hidden, and the container stays in the branch
            // without a transfer step.
            if (branchList.Count > 0)
            {
                groupBox1.Visible = true;
				cboLocation.Items.Clear();
                cboLocation.DisplayMember = "BranchName";

                for (int i = 0; i < branchList.Count; i++)
                {
                    cboLocation.Items.Add(branchList[i]);
                }

                if (cboLocation.Items.Count > 0)
                {
                    cboLocation.SelectedIndex = 0;
                }
            }
            else
            {
                groupBox1.Visible = false;  // hide location
            }
        }

        /// <summary>
        /// Logs the detach of m_oContainer from its current state: the quantity before and after is
        /// the same count, the parent changes to 0 and the branch changes from LocationID to the
        /// scanned branch. For example, LocationID 5 with branch 7 gives the branch transfer title,
        /// and 5 with branch 5 gives the parent-only title.
        /// </summary>
        private void CreateContainerTransaction()
        {
            ContainerTransaction oContainerTransaction = new ContainerTransaction();
            oContainerTransaction.UserID = m_oDataAccess.User.UserID;
            oContainerTransaction.MachineID = m_oDataAccess.User.MachineID;
            oContainerTransaction.ContainerID = m_oContainer.ContainerID;
            oContainerTransaction.ContainerType = m_oContainer.ContainerTypeID;
            oContainerTransaction.Message = "";

            // menghitung jumlah dari on hand qty
            oContainerTransaction.PrevOnHandQuantity = CountOnHandQuantity(m_oDataAccess.GetAllItemsForContainer(m_oContainer.ContainerID));
            oContainerTransaction.OnHandQuantity = oContainerTransaction.PrevOnHandQuantity;
            oContainerTransaction.PrevParentContainerID = m_oContainer.ParentContainerID;
            oContainerTransaction.ParentContainerID = 0;

            oContainerTransaction.PrevParentBranchID = m_oContainer.LocationID;
            oContainerTransaction.ParentBranchID = m_oBranch.BranchID;

            if (oContainerTransaction.PrevParentBranchID != oContainerTransaction.ParentBranchID)
                oContainerTransaction.Title = "Parent Container and Branch Transfer (Scan)";
            else
                oContainerTransaction.Title = "Parent Container Transfer (Scan)";

            m_oDataAccess.SaveContainerTransaction(oContainerTransaction);
        }


        /// <summary>
        /// Previous values come from the snapshot entry whose ContainerID matches oConAfter,
        /// falling back to oConBefore when none matches; the current quantity is counted again. For
        /// example, a child with parent 4 in the snapshot records PrevParentContainerID 4 even if
        /// it has since been detached.
        /// </summary>
        private void CreateContainerTransaction(List<ContainerWithQuantity> orgChildrenContainers, ContainerWithQuantity oConBefore, ContainerWithQuantity oConAfter, string codeName)
        {
            ContainerTransaction oContainerTransaction = new ContainerTransaction();
            ContainerWithQuantity oConTrans = null;
            foreach (ContainerWithQuantity con in orgChildrenContainers)
            {
                if (con.ContainerID == oConAfter.ContainerID)
                {
                    oConTrans = con;
                    break;
                }
            }

            oContainerTransaction.UserID = m_oDataAccess.User.UserID;
            oContainerTransaction.MachineID = m_oDataAccess.User.MachineID;
            oContainerTransaction.ContainerID = oConAfter.ContainerID;
            oContainerTransaction.ContainerType = oConAfter.ContainerTypeID;
            oContainerTransaction.Title = codeName;
            oContainerTransaction.Message = "";

            // menghitung jumlah dari on hand qty
            oContainerTransaction.PrevOnHandQuantity = oConTrans != null ? oConTrans.TotalQtyOnHandOfContainer : oConBefore.TotalQtyOnHandOfContainer;
            oContainerTransaction.OnHandQuantity = CountOnHandQuantity(m_oDataAccess.GetAllItemsForContainer(oConAfter.ContainerID));
            oContainerTransaction.PrevParentContainerID = oConTrans != null ? oConTrans.ParentContainerID : oConBefore.ParentContainerID;
            oContainerTransaction.ParentContainerID = oConAfter.ParentContainerID;

            oContainerTransaction.PrevParentBranchID = oConTrans != null ? oConTrans.LocationID : oConBefore.LocationID;
            oContainerTransaction.ParentBranchID = oConAfter.LocationID;

            // Only saved when there is a title; btnOK_Click always passes a title that is not
            // empty.
            if (oContainerTransaction.Title != "")
                m_oDataAccess.SaveContainerTransaction(oContainerTransaction);
        }

        /// <summary>
        /// Sums the on-hand quantity of a list of container items; container entries add the total
        /// from GetTotalQuantityOnHandOfContainer instead of their own QtyOnHand. For example, a
        /// part with 3 on hand plus a nested container totalling 10 gives 13, and an empty list
        /// gives 0.
        /// </summary>
        private double CountOnHandQuantity(List<ItemContainer> ItemContainers)
        {
            double totalQty = 0;
            for (int i = 0; i < ItemContainers.Count; i++)
            {
                ItemContainer ic = ItemContainers[i];

                if (ic.ItemType == ItemTypeInventoryTransfer.Container)
                {
                    // jika container, yang perlu dihitung adalah semua part non container di dalam container tersebut dan di dalam
                    // child containernya

                    totalQty += m_oDataAccess.GetTotalQuantityOnHandOfContainer(ic.ItemID);
                }
                else
                    totalQty += ic.QtyOnHand;
            }

            return totalQty;
        }

		/// <summary>
		/// The code text boxes are read-only, and entering them sends focus back so scans keep
		/// reaching the key handler.
		/// </summary>
		private void txtContainerCode_Enter(object sender, EventArgs e)
		{
			scanStatusControl1.Focus();
		}

		/// <summary>
		/// Same as for txtContainerCode: focus goes back to scanStatusControl1.
		/// </summary>
		private void txtNewBranch_Enter(object sender, EventArgs e)
		{
			scanStatusControl1.Focus();
		}

        /// <summary>
        /// Starts over at the container step and forgets the container and branch; nothing already
        /// saved is undone.
        /// </summary>
        private void linkName_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            linkName.Visible = false;
            txtContainerCode.Text = "";
            txtNewBranch.Text = "";
    
            m_iCtrSequence = 0;

            m_oContainer = null;
            m_oBranch = null;
            m_sInput = "";
            scanStatusControl1.UpdateInputLabel("Ready to entry");
            scanStatusControl1.UpdateScanStatusLabel("Reading input...");
           
            scanStatusControl1.UpdateFormStatusLabel("Ready to scan Container Code");
            
            scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
            
            scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
            
            pictureBox1.Image = null;
            groupBox1.Visible = false;  // hide location
        }

        /// <summary>
        /// For the container and each child ID, posts a received inventory transfer from the
        /// container to the selected location and logs a transaction comparing the snapshot with
        /// the reloaded container. It then logs one transaction for the old parent chain and
        /// unloads, one by one, the items still in each container.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            if (cboLocation.SelectedIndex >= 0 && m_oContainer != null)
            {
                this.Cursor = Cursors.WaitCursor;

                // The transfer's BranchTo is this location's ParentBranchID and its LocationTo is
                // the location's own BranchID.
                ZALDETIA.InventoryManager.Branch branch = (ZALDETIA.InventoryManager.Branch)cboLocation.SelectedItem;

                // get the childrens of container in effect of this processing
                List<int> ids = m_oDataAccess.GetChildContainerIDs(m_oContainer.ContainerID);
                ids.Add(m_oContainer.ContainerID);
                List<ContainerWithQuantity> lAfterContainers = new List<ContainerWithQuantity>();
                string codeName = string.Empty;

                // save data in each segment
                foreach (int ID in ids)
                {
                    ContainerWithQuantity oConBefore = m_oDataAccess.GetContainer(ID, true);
                    
                    InventoryTransfer oInventoryTransfer = new InventoryTransfer(m_oConfig);
                    oInventoryTransfer.Initialize(m_oDataAccess);
                    oInventoryTransfer.InventoryTransferID = 0;
                    oInventoryTransfer.DateCreated = m_oDataAccess.GetDateAndTime();
                    oInventoryTransfer.BranchFrom = oConBefore.LocationID;
                    oInventoryTransfer.BranchTo = branch.ParentBranchID;
                    oInventoryTransfer.LocationFrom = oConBefore.ContainerID;
                    oInventoryTransfer.LocationTo = branch.BranchID; // location
                    oInventoryTransfer.ItemTransfers = GetItemTransfer(oConBefore.ContainerID);
                    oInventoryTransfer.IsContainerFrom = true;
                    oInventoryTransfer.IsContainerTo = false;
                    oInventoryTransfer.ContainerCodeFrom = oConBefore.ContainerCode;
                    oInventoryTransfer.ContainerCodeTo = string.Empty;

                    // Assembly and work order entries are collected before the transfer is saved
                    // and removed from the container after it, using the selected location's name.
                    List<ItemContainer> lItemCon = m_oDataAccess.GetAllItemsForContainer(oConBefore.ContainerID);
                    List<ItemContainer> lItemConUnload = new List<ItemContainer>();
                    for (int i = 0; i < lItemCon.Count; i++)
                    {
                        if (lItemCon[i].ItemType == ItemTypeInventoryTransfer.Assembly ||
                            lItemCon[i].ItemType == ItemTypeInventoryTransfer.WorkOrder)
                        {
                            lItemConUnload.Add(lItemCon[i]);
                        }
                    }

                    oInventoryTransfer.Save(oInventoryTransfer, InventoryTransferStatus.Received);

                    if (lItemConUnload.Count > 0)
                        m_oDataAccess.RemoveItemContainers(lItemConUnload, cboLocation.Text);

                    ContainerWithQuantity oConAfter = m_oDataAccess.GetContainer(ID, true);

                    lAfterContainers.Add(oConAfter);

                    // The title uses InventoryTransferNumber as read after Save.
                    CreateContainerTransaction(lOrgChildrenContainers, oConBefore, oConAfter, "Unload Container with Inventory Transfer #" + oInventoryTransfer.InventoryTransferNumber.ToString() + " (Scan)");

                    // Builds a comma list of the codes, for example "C1,C2", for the summary
                    // message below.
                    if (codeName.Length > 0)
                        codeName += "," + oConAfter.ContainerCode;
                    else
                        codeName += oConAfter.ContainerCode;
                }

                // The old parent is loaded again after the transfers, so its current chain can be
                // compared with the chain captured at the branch scan.
                oOrgCon = m_oDataAccess.GetContainer(parentContainerId, true);
                if (oOrgCon != null)
                {
                    alCurrParentContainerFrom = m_oDataAccess.GetContainerAndAllParents(oOrgCon.ParentContainerID);
                    alCurrParentContainerFrom.Add(oOrgCon);
                }

                string msg = "Unload Container with Inventory Transfer on container " + codeName + " (Scan)";
                // Called with container ID 0 and " (Out)" appended to the message; when the
                // container had no parent both lists may be empty.
                m_oDataAccess.BubbleUpContainerTransaction(0, msg + " (Out)", alOrgParentContainerFrom, alCurrParentContainerFrom);

                // Items are queried again for each container, so only what is left after the
                // transfers and removals gets unloaded here.
                foreach (ContainerWithQuantity con in lAfterContainers)
                {
                    foreach (ItemContainer ic in m_oDataAccess.GetAllItemsForContainer(con.ContainerID))
                    {
                        UnloadItemContainer(ic);
                    }
                }
                
                this.Cursor = Cursors.Default;
				groupBox1.Visible = false;  // hide location
            }
        }


        /// <summary>
        /// Deletes one item from its container and logs the change in quantity, then logs the
        /// effect on the parent containers by comparing the chain before and after the delete. The
        /// local chain lists have the same names as the fields, which they hide here. For example,
        /// items A with 2 and B with 5, unloading B, give a previous quantity of 7 and a current
        /// quantity of 2.
        /// </summary>
        private void UnloadItemContainer(ItemContainer oItemCon)
        {
            // sebelum dihapus, dicatat terlebih dahulu
            List<ItemContainer> lOrg = m_oDataAccess.GetAllItemsForContainer(oItemCon.ContainerID);
            // A copy, so that lOrg keeps the state before the delete while lCurr drops the first
            // entry with the same ItemID.
            List<ItemContainer> lCurr = new List<ItemContainer>(lOrg);
            for (int i = 0; i < lCurr.Count; i++)
            {
                if (lCurr[i].ItemID == oItemCon.ItemID)
                {
                    lCurr.RemoveAt(i);
                    break;
                }
            }

            string trans = string.Empty;

            // Types other than these three leave the title empty, so no container transaction is
            // saved, but the item is still deleted.
            if (oItemCon.ItemType == ItemTypeInventoryTransfer.Assembly)
            {
                trans = "Unload Sequence #" + oItemCon.Code;
            }
            else if (oItemCon.ItemType == ItemTypeInventoryTransfer.WorkOrder)
            {
                trans = "Unload Workorder #" + oItemCon.Code;
            }
            else if (oItemCon.ItemType == ItemTypeInventoryTransfer.Container)
            {
                trans = "Unload Container " + oItemCon.Code;
            }

            List<ContainerWithQuantity> alOrgParentContainerFrom = m_oDataAccess.GetContainerAndAllParents(m_oDataAccess.GetContainer(oItemCon.ContainerID).ParentContainerID);
            
            CreateContainerTransaction(m_oDataAccess.GetContainer(oItemCon.ContainerID), trans, lOrg, lCurr);


            m_oDataAccess.DeleteContainerItem(oItemCon.ContainerID, oItemCon.ItemID, oItemCon.LocationID, null, oItemCon.ItemType);

            List<ContainerWithQuantity> alCurrParentContainerFrom = m_oDataAccess.GetContainerAndAllParents(m_oDataAccess.GetContainer(oItemCon.ContainerID).ParentContainerID);
            m_oDataAccess.BubbleUpContainerTransaction(oItemCon.ContainerID, trans + " in container " + m_oDataAccess.GetContainer(oItemCon.ContainerID).ContainerCode, alOrgParentContainerFrom, alCurrParentContainerFrom);

            // The OK sound is played only when the ErrorBeep setting is on.
            if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Ok);
        }


        /// <summary>
        /// Logs only the change in quantity between the two item lists, without parent or branch
        /// fields, and returns the title; an empty title is returned without saving.
        /// </summary>
        private string CreateContainerTransaction(ContainerWithQuantity oCon, string CodeName, List<ItemContainer> alOrg, List<ItemContainer> alCurr)
        {
            ContainerTransaction oContainerTransaction = new ContainerTransaction();
            oContainerTransaction.UserID = m_oDataAccess.User.UserID;
            oContainerTransaction.MachineID = m_oDataAccess.User.MachineID;
            oContainerTransaction.ContainerID = oCon.ContainerID;
            oContainerTransaction.ContainerType = oCon.ContainerTypeID;
            oContainerTransaction.Message = "";

            // menghitung jumlah dari on hand qty
            oContainerTransaction.PrevOnHandQuantity = CountOnHandQuantity(alOrg);
            oContainerTransaction.OnHandQuantity = CountOnHandQuantity(alCurr);

            oContainerTransaction.Title = CodeName;

            if (oContainerTransaction.Title != "")
                m_oDataAccess.SaveContainerTransaction(oContainerTransaction);

            return oContainerTransaction.Title;

        }

        /// <summary>
        /// Turns every entry from GetPartsInContainer into a part transfer whose quantity is its
        /// full on-hand amount, so the whole stock moves; an empty container gives an empty list.
        /// </summary>
        private List<ItemTransfer> GetItemTransfer(int ContainerID)
        {
            List<ItemContainer> itemsInContainer = m_oDataAccess.GetPartsInContainer(ContainerID);
            List<ItemTransfer> items = new List<ItemTransfer>();

            for (int i = 0; i < itemsInContainer.Count; i++)
            {
                ItemContainer ic = itemsInContainer[i];

					ItemTransfer newItem = new ItemTransfer();
					newItem.ItemMasterID = ic.ItemID;
					newItem.ItemCode = ic.Code;
					newItem.ItemDescription = ic.Description;
					newItem.ItemType = ItemTypeInventoryTransfer.Part;
					newItem.OnHandQty = ic.QtyOnHand;
					newItem.Quantity = ic.QtyOnHand;
					newItem.LocationName = ic.LocationName;
					items.Add(newItem);
			}

            return items;
        }
	}
}
