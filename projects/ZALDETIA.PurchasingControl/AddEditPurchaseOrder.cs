/*
 * Edits one purchase order in a Windows Forms user control: the header fields (vendor, PO number,
 * status, shipping method, expected date) and a list of purchase lots with their vendor parts.
 * Initialize must be called first; it keeps the caller's order and works on a clone, which the
 * Save path validates, fills from the controls and hands back with the original through
 * SaveControl. Toolbar buttons route to add, edit, copy, delete and print handlers that change the
 * clone's PurchaseLots and VendorParts together with the lvItems rows, so all three must stay in
 * the same order. Edits raise DirtyInput, and Print writes a temporary XML file that a report form
 * reads.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Inventory;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.PurchasingControl
{
	/// <summary>
	/// Raised by Save(true) with the order passed to Initialize first and the edited clone second,
	/// so the handler can compare or persist them.
	/// </summary>
	public delegate void SavePurchaseOrderHandler(object sender, PurchaseOrder original, PurchaseOrder modified);
	/// <summary>
	/// Summary description for AddEditPurchaseOrder.
	/// </summary>
	public class AddEditPurchaseOrder : System.Windows.Forms.UserControl
	{
		public event SavePurchaseOrderHandler	SaveControl;
		public event EventHandler	            CloseControl;
		public event EventHandler	            DirtyInput;

		/// <summary>
		/// Sub-item positions in an lvItems row: 0 is the code, 1 the category, 2 the description,
		/// 3 the quantity ordered and 4 the quantity received; every row built here adds cells in
		/// that order so these indexes hit the right cells.
		/// </summary>
		public const int					QTY_ORDERED_INDEX = 3;
		public const int					QTY_RECEIVED_INDEX = 4;

		private bool						m_bIsEdit;
		/// <summary>
		/// True while an existing order is being loaded, so the text set by LoadInput isn't counted
		/// as an edit; a key press, key down, combo click or toolbar click clears it.
		/// </summary>
		private bool						m_bIsLoading;
		private bool						m_bIsValidated;
		private bool						m_bIsDirtyInput;
		private IBusinessLogic				m_oBusinessLogic;
		private ArrayList					m_alItemMasterGroups;
		private VendorLimitedInfoList		m_alVendors;
		/// <summary>
		/// The order as passed to Initialize; the handlers in this control read and write
		/// m_oPurchaseOrder instead.
		/// </summary>
		private PurchaseOrder				m_oOrigPurchaseOrder;
		/// <summary>
		/// Clone that every handler works on; its PurchaseLots and VendorParts are added to and
		/// removed from in step with the lvItems rows.
		/// </summary>
		private PurchaseOrder				m_oPurchaseOrder;
		private Label label1;
		private TextBox txtPurchaseOrder;
		private Button btnSave;
		private Button btnClose;
		private Label label3;
		private GroupBox gbxPurchaseOrder;
		private ComboBox cbxStatus;
		private Label label4;
		private ComboBox cbxVendor;
		private ToolBar toolBar1;
		private ToolBarButton btnNew;
		private ToolBarButton btnEdit;
		private ToolBarButton btnDelete;
		private ImageList imageList1;
		private ToolBarButton btnCopy;
		private ListView lvItems;
		private ColumnHeader colCode;
		private ColumnHeader colCategory;
		private ColumnHeader colDescription;
		private ColumnHeader colQtyAvailable;
		private ColumnHeader colQtyReceived;
		private ErrorProvider errorProvider1;
		private ToolBarButton btnPrint;
		private Label label2;
		private TextBox txtShipVIA;
		private Label label5;
		private DateTimePicker dtpDeliveryDate;
		private System.ComponentModel.IContainer components;

		public AddEditPurchaseOrder()
		{
			///
			/// Required for Windows Form Designer support
			///
			InitializeComponent();
			m_bIsLoading = false;
			m_bIsValidated = false;
			m_bIsDirtyInput = false;
		}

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
	
		/// <summary>
		/// In edit mode m_bIsLoading is set before LoadInput so assigning the PO number text
		/// doesn't raise DirtyInput; for a new order the flag stays false, no vendor is preselected
		/// and no lot rows are loaded.
		/// </summary>
		public void Initialize(bool editPurchaseOrder, IBusinessLogic BusinessLogic, PurchaseOrder order, ArrayList alItemMasterGroups, VendorLimitedInfoList alVendors)
		{
			m_bIsEdit = editPurchaseOrder;
			m_oBusinessLogic = BusinessLogic;
			m_alVendors = alVendors;
			m_alItemMasterGroups = alItemMasterGroups;
			m_oOrigPurchaseOrder = order;
			m_oPurchaseOrder = m_oOrigPurchaseOrder.Clone();

			InitializeControls();
			if (m_bIsEdit == false)
			{
                m_bIsLoading = false;
				LoadInput();
			}
			else
			{
				m_bIsLoading = true;
				LoadInput();
			}
		}
		/// <summary>
		/// Saves work done and passes the update PO to the calling class to handle
		/// </summary>
		public void Save() 
        {
            // Saves without raising SaveControl; only the Save button passes true.
            Save(false);
        }
		public void Save(bool sendEvent) 
		{
			try
			{
				// SaveInput returns false when validation fails, before any field is copied, so a
				// failed save changes nothing in the clone and raises nothing.
				if (SaveInput())
				{
					m_bIsDirtyInput = true;
					if (this.SaveControl != null)
                    {
                        if (sendEvent)
                        {
						    this.SaveControl(this, m_oOrigPurchaseOrder, m_oPurchaseOrder);
                        }
                    }
			    }
			}
			catch (Exception e)
			{
				// Any exception from validation, the field copy or a SaveControl handler is shown
				// in an error dialog instead of reaching the caller.
				ErrorHandler err = new ErrorHandler(e);
				err.ShowDialog(this);
			}
		}

		public bool IsNewItem
		{
			get
			{
				return (m_bIsEdit == false);
			}
			set
			{
				// Stores the inverse, so setting true switches the control to new-order mode.
				m_bIsEdit = (value != true);
			}
		}

		public bool IsDirty
		{
			get
			{
				return m_bIsDirtyInput;
			}
			set
			{
				m_bIsDirtyInput = value;
			}
		}

		public bool IsValidated
		{
			get
			{
				return m_bIsValidated;
			}
			set
			{
				m_bIsValidated = value;
			}
		}

		public PurchaseOrder OriginalPurchaseOrder
		{
			get
			{
				return m_oOrigPurchaseOrder;
			}
		}

		public PurchaseOrder ModifiedPurchaseOrder
		{
			get
			{
				return m_oPurchaseOrder;
			}
		}

		private void InitializeControls()
		{
			// Without both lists the vendor and status combos are not filled.
			if (m_alItemMasterGroups == null || m_alVendors == null)
			{
				return;
			}

			// Names are added in m_alVendors order, so a combo index doubles as an index into
			// m_alVendors in SaveInput and cbxVendor_SelectedIndexChanged.
			for (int i=0; i<m_alVendors.Count; i++)
			{
				VendorLimitedInfo vendor = m_alVendors[i];
				cbxVendor.Items.Add(vendor.Name);
			}
			RefreshPOStatus();
		}

		private void LoadInput()
		{
			// In edit mode the order's vendor is selected and locked; if no vendor ID matches, the
			// combo stays unselected and enabled.
			if (m_bIsEdit)
			{
				for (int i=0; i<m_alVendors.Count; i++)
				{
					VendorLimitedInfo vendor = m_alVendors[i];
					if (vendor.ID == m_oPurchaseOrder.VendorID)
					{
						cbxVendor.SelectedIndex = i;
						cbxVendor.Enabled = false;
						break;
					}
				}
			}
			txtPurchaseOrder.Text = m_oPurchaseOrder.PONumber;
			if (m_bIsEdit)
                txtPurchaseOrder.ReadOnly = true;
			txtShipVIA.Text = m_oPurchaseOrder.ShippingMethod;
			// MinValue marks an unset date; the picker then keeps its own default value, which
			// SaveInput later writes back into DateExpected.
			if (m_oPurchaseOrder.DateExpected != DateTime.MinValue)
			{
				dtpDeliveryDate.Value = m_oPurchaseOrder.DateExpected;
			}
	
			// Rows follow PurchaseLots order, each tagged with its lot so later handlers can read
			// it back from the row.
			if (m_bIsEdit)
			{
				PurchaseLotList	list = m_oPurchaseOrder.PurchaseLots;
			
				lvItems.Items.Clear();
				for (int i=0; i<list.Count; i++)
				{
					PurchaseLot lot = list[i];
					ListViewItem item = new ListViewItem();
					item.Tag = lot;
					item.Text = lot.LotItemInfo.Code;
					item.SubItems.Add(lot.LotItemInfo.Category);
					item.SubItems.Add(lot.LotItemInfo.Description);
					item.SubItems.Add(lot.QuantityOrdered.ToString());
					item.SubItems.Add(lot.QuantityReceived.ToString());
					lvItems.Items.Add(item);
				}
			}
		}

		/// <summary>
		/// Copies the controls into the clone only after ValidateInput passes, then rebuilds the
		/// status combo from the status just written.
		/// </summary>
		private bool SaveInput()
		{
			bool success = false;

			if (!ValidateInput())
			{
				m_bIsValidated = false;
				return success;
			}

			// Validation has already ensured SelectedIndex is not -1, and the combo holds names in
			// m_alVendors order.
			m_oPurchaseOrder.VendorID = m_alVendors[cbxVendor.SelectedIndex].ID;
			m_oPurchaseOrder.PONumber = txtPurchaseOrder.Text;
			m_oPurchaseOrder.Status = GetPOStatus();
			m_oPurchaseOrder.ShippingMethod = txtShipVIA.Text;
			m_oPurchaseOrder.DateExpected = dtpDeliveryDate.Value;
			
			// The rebuild must follow the Status assignment: a status past the first value drops
			// the first choice and disables New and Delete, so the first status can't be selected
			// again.
			RefreshPOStatus();

			// A newly saved order gets its vendor and PO number locked, the same as an order
			// opened for editing.
			if (!m_bIsEdit)
			{
				cbxVendor.Enabled = false;
				txtPurchaseOrder.ReadOnly = true;
			}

			m_bIsValidated = true;
			success = true;
			return success;
		}

		/// <summary>
		/// Reports at most one problem per call: the PO number is checked only when a vendor is
		/// selected, and the vendor-part message only shows when both fields passed. A field that
		/// isn't flagged has its error cleared, so with no vendor chosen the PO number box also
		/// loses any earlier error.
		/// </summary>
		private bool ValidateInput()
		{
			bool success = true;


			if (cbxVendor.SelectedIndex == -1)
			{
				success = false;
				errorProvider1.SetError(cbxVendor, "Vendor is a required field");
			}
			else
				errorProvider1.SetError(cbxVendor, "");
			if (txtPurchaseOrder.Text.Trim().Length == 0 && success != false)
			{
				success = false;
				errorProvider1.SetError(txtPurchaseOrder, "Purchase Order Number is a required field");
			}
			else
				errorProvider1.SetError(txtPurchaseOrder, "");
			// An order with no vendor parts fails here even when the message is suppressed because
			// an earlier field already failed.
			if(m_oPurchaseOrder.VendorParts.Count == 0)
			{
				if(success)
				{
					success = false;
					MessageBox.Show("Need to have at least 1 VendorPart!","Warning");
				}
			}


			return success;
		}

		/// <summary>
		/// Asks the item dialog for a new lot and vendor part, then appends them or merges them
		/// into an existing lot for the same item. The vendor ID holds the Guid.Empty string until
		/// cbxVendor_SelectedIndexChanged sets a real one, which is what the first check catches.
		/// </summary>
		private void NewPurchaseItem()
		{
			string				vendorID = m_oPurchaseOrder.VendorID;
			ZALDETIAMessageBox		message;

			if (vendorID == Guid.Empty.ToString())
			{
				message = new ZALDETIAMessageBox("Please select a Vendor.", "Warning", MessageBoxButtons.OK);
				message.ShowDialog(this);
				return;
			}

			// Fetched on demand; CreateDataSource later reads the vendor's name, contact and
			// address fields from VendorObj.
			if (m_oPurchaseOrder.VendorObj == null)
			{
				m_oPurchaseOrder.VendorObj = m_oBusinessLogic.GetVendor(m_oPurchaseOrder.VendorID);
			}
			VendorPartList parts = m_oBusinessLogic.GetVendorParts(m_oPurchaseOrder.VendorID);

			NewPurchaseItem dialog = new NewPurchaseItem();
			dialog.Initialize(m_alItemMasterGroups, m_oPurchaseOrder.PurchaseOrderID, m_oPurchaseOrder.VendorID, parts);
			DialogResult result = dialog.ShowDialog(this);

			if (result == DialogResult.Yes)
			{
				PurchaseLot lot = dialog.Lot;
				VendorPart part = dialog.Part;
				// Matches on ItemID only. Example: an existing lot with 5 ordered and 0 received
				// plus a new one with 3 ordered and 2 received becomes one row with 8 ordered and
				// 2 received.
				int duplicate = DuplicatePurchaseLot(lot);
			
				if (duplicate != -1)
				{
					ListViewItem item = FindListViewItem(lot);
					PurchaseLot foundLot = FindPurchaseLot(duplicate);
					VendorPart foundPart = FindVendorPart(part);

					// The merge needs all three lookups to succeed; FindVendorPart also compares
					// vendor part numbers, so a different part number from the dialog leaves the
					// row, lot and part as they were, though the control is still marked dirty.
					if (item != null && foundLot != null && foundPart != null)
					{
						foundLot.QuantityReceived += lot.QuantityReceived;
						foundLot.QuantityOrdered += lot.QuantityOrdered;
						foundPart.ProductCode = part.ProductCode;
						foundPart.VendorPartNumber = part.VendorPartNumber;
						foundPart.Cost = part.Cost;
						item.Tag = foundLot;
						item.SubItems[QTY_RECEIVED_INDEX].Text = foundLot.QuantityReceived.ToString();
						item.SubItems[QTY_ORDERED_INDEX].Text = foundLot.QuantityOrdered.ToString();
					}
				}
				else
				{
					ListViewItem newItem = new ListViewItem();
					newItem.Tag = lot;
					newItem.Text = lot.LotItemInfo.Code;
					newItem.SubItems.Add(lot.LotItemInfo.Category);
					newItem.SubItems.Add(lot.LotItemInfo.Description);
					newItem.SubItems.Add(lot.QuantityOrdered.ToString());
					newItem.SubItems.Add(lot.QuantityReceived.ToString());
					lvItems.Items.Add(newItem);
					// Lot and part are appended together so PurchaseLots, VendorParts and the rows
					// keep matching positions; the merge path appends neither, so their counts
					// stay equal.
					m_oPurchaseOrder.PurchaseLots.Add(lot);
					m_oPurchaseOrder.VendorParts.Add(part);
				}
				m_bIsDirtyInput = true;
				if (this.DirtyInput != null)
				{
					this.DirtyInput(this, new EventArgs());
				}
			} 
		}

		/// <summary>
		/// Opens the item dialog on the selected row's lot and, on Yes, refreshes the two quantity
		/// cells from that same lot object; VendorParts is not touched.
		/// </summary>
		private void EditPurchaseItem()
		{
			if (lvItems.SelectedItems.Count <= 0) return;

			ListViewItem	listItem = lvItems.SelectedItems[0];

			if (listItem != null)
			{
				PurchaseLot	lot = (PurchaseLot)listItem.Tag;
			
				AddEditPurchaseItem	dialog = new AddEditPurchaseItem();
				dialog.Initialize(true, m_oPurchaseOrder.Status, lot);
				DialogResult result = dialog.ShowDialog(this);

				if (result == DialogResult.Yes)
				{
					listItem.Tag = lot;
					listItem.SubItems[QTY_RECEIVED_INDEX].Text = lot.QuantityReceived.ToString();
					listItem.SubItems[QTY_ORDERED_INDEX].Text = lot.QuantityOrdered.ToString();

					m_bIsDirtyInput = true;
					if (this.DirtyInput != null)
					{
						this.DirtyInput(this, new EventArgs());
					}
				}
				lvItems.SelectedItems.Clear();
			}
		}

		/// <summary>
		/// Duplicates the selected row: the lot is cloned, and the vendor part is taken from
		/// VendorParts at the row's own index, which assumes rows and parts share positions. Both
		/// clones are appended only when the dialog returns Yes.
		/// </summary>
		private void CopyPurchaseItem()
		{
			if (lvItems.SelectedItems.Count <= 0) return;

			ListViewItem	listItem = lvItems.SelectedItems[0];

			if (listItem != null)
			{
				int				listIndex = lvItems.Items.IndexOf(listItem);
				PurchaseLot		outLot = (PurchaseLot)listItem.Tag;
				PurchaseLot		inLot = outLot.Clone();
				VendorPart		outPart = m_oPurchaseOrder.VendorParts[listIndex];
				VendorPart		inPart = outPart.Clone();
  
				AddEditPurchaseItem	dialog = new AddEditPurchaseItem();
				dialog.Initialize(false, m_oPurchaseOrder.Status, inLot);
				DialogResult result = dialog.ShowDialog(this);

				if (result == DialogResult.Yes)
				{
					ListViewItem	newItem = new ListViewItem();
					newItem.Tag = inLot;
					newItem.Text = inLot.LotItemInfo.Code;
					newItem.SubItems.Add(inLot.LotItemInfo.Category);
					newItem.SubItems.Add(inLot.LotItemInfo.Description);
					newItem.SubItems.Add(inLot.QuantityOrdered.ToString());
					newItem.SubItems.Add(inLot.QuantityReceived.ToString());
					lvItems.Items.Add(newItem);
					m_oPurchaseOrder.PurchaseLots.Add(inLot);
					m_oPurchaseOrder.VendorParts.Add(inPart);
					m_bIsDirtyInput = true;
					if (this.DirtyInput != null)
					{
						this.DirtyInput(this, new EventArgs());
					}
				}
				lvItems.SelectedItems.Clear();
			}
		}

		private void DeletePurchaseItem()
		{
			if (lvItems.SelectedItems.Count <= 0) return;

			ListViewItem	listItem = lvItems.SelectedItems[0];

			if (listItem != null)
			{
				// The index is read before the row is removed, since IndexOf would no longer find
				// it afterwards; the same index then removes the matching vendor part.
				int index = lvItems.Items.IndexOf(listItem);
				lvItems.Items.Remove(listItem);
				
				PurchaseLot	lot = (PurchaseLot)listItem.Tag;
				// The lot is removed by reference, the part by position.
				m_oPurchaseOrder.PurchaseLots.Remove(lot);
				m_oPurchaseOrder.VendorParts.RemoveAt(index);

				m_bIsDirtyInput = true;
				if (this.DirtyInput != null)
				{
					this.DirtyInput(this, new EventArgs());
				}
				lvItems.SelectedItems.Clear();
			}
		}

		private void PrintPurchaseOrder()
		{
            // Printing proceeds only when exactly one report comes back; any other count does
            // nothing.
            ArrayList  alReports = m_oBusinessLogic.GetPurchaseOrderReport();
            if(alReports.Count == 1)
            {
                ActiveReport activeReport = (ActiveReport)alReports[0];
                this.Cursor = Cursors.WaitCursor;

			    string temp = typeof(AddEditPurchaseOrder).Assembly.Location;
			    // A fresh GUID file name in the assembly's folder keeps each print's data file
			    // separate.
			    string reportPath = temp.Substring(0, temp.LastIndexOf("\\")) + "\\" + Guid.NewGuid() + ".xml";

			    // CreateDataSource! Creates the reporting xml file.
			    try
			    {
				    CreateDataSource(reportPath);
			    }
			    catch
			    {
				    // On failure the cursor is restored and any partial file deleted before the
				    // exception continues to the caller.
				    this.Cursor = Cursors.Default;
				    if (System.IO.File.Exists(reportPath))
					    System.IO.File.Delete(reportPath);
				    throw;
			    }

			    ZALDETIA.Reporting.Invoice reportForm = new ZALDETIA.Reporting.Invoice();
			    // The form gets the data file path, the chosen report's name, definition and
			    // record-set pattern, and the full list of purchase order reports.
			    reportForm.DisplayReport(reportPath, activeReport.Name, activeReport.Definition, activeReport.RecordSetPattern, new ActiveReportList(m_oBusinessLogic.GetAllPurchaseOrderReports().ToArray(typeof(ActiveReport)))); 
			    this.Cursor = Cursors.Default;
			    reportForm.ShowDialog(this);
			    reportForm.Dispose();
			    // delete report file since we don't need it anymore
			    System.IO.FileInfo fi = new System.IO.FileInfo(reportPath);
			    // The file is needed only while the form is open, so it is deleted once the dialog
			    // closes.
			    if(fi.Exists)
				    fi.Delete();
			    reportForm = null;
			    fi = null;
            }
		}

		/// <summary>
		/// Creates the XML file that is used to provide data for reports
		/// </summary>
		private void CreateDataSource(string Path)
		{
			// write out the information
			System.Xml.XmlTextWriter oXml = new System.Xml.XmlTextWriter(Path, null);
			// Output layout: a PurchaseOrder root with Version 1, an OrderInfo element holding one
			// Vendor element with the order header and vendor contact fields, then a Parts element
			// with one Part per vendor part; each value goes in a Value attribute.
			try
			{
			oXml.Formatting = System.Xml.Formatting.Indented;

			// Root Element
			oXml.WriteStartElement("PurchaseOrder");
			oXml.WriteAttributeString("Version", "1");

			// Header	
			oXml.WriteStartElement("OrderInfo");

			// vendor
			oXml.WriteStartElement("Vendor");
			oXml.WriteStartElement("PONumber");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.PONumber);
			oXml.WriteEndElement();
			oXml.WriteStartElement("Date");
			oXml.WriteAttributeString("Value", System.DateTime.Now.ToShortDateString());
			oXml.WriteEndElement();
			oXml.WriteStartElement("DateCreated");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.DateCreated.ToShortDateString());
			oXml.WriteEndElement();
			oXml.WriteStartElement("DateExpected");
            // Unset dates (MinValue) are written as an empty Value instead of a date string.
            if (m_oPurchaseOrder.DateExpected != DateTime.MinValue)
			    oXml.WriteAttributeString("Value", m_oPurchaseOrder.DateExpected.ToShortDateString());
            else
			    oXml.WriteAttributeString("Value", "");
			oXml.WriteEndElement();
			oXml.WriteStartElement("DateReceived");
            if (m_oPurchaseOrder.DateReceived != DateTime.MinValue)
			    oXml.WriteAttributeString("Value", m_oPurchaseOrder.DateReceived.ToShortDateString());
            else
			    oXml.WriteAttributeString("Value", "");
			oXml.WriteEndElement();
			oXml.WriteStartElement("ShipVIA");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.ShippingMethod);
			oXml.WriteEndElement();

			// vendor
			oXml.WriteStartElement("Name");
			// VendorObj must be loaded by now; within this control it is fetched only in
			// NewPurchaseItem when it was null.
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.Name);
			oXml.WriteEndElement();
			oXml.WriteStartElement("ContactName");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.ContactName);
			oXml.WriteEndElement();
			oXml.WriteStartElement("Address1");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.Address1);
			oXml.WriteEndElement();
			oXml.WriteStartElement("Address2");
            oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.Address2);
			oXml.WriteEndElement();
			oXml.WriteStartElement("City");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.City);
			oXml.WriteEndElement();
			oXml.WriteStartElement("State");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.State);
			oXml.WriteEndElement();
			oXml.WriteStartElement("Zip");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.Zip);
			oXml.WriteEndElement();
			oXml.WriteStartElement("Phone");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.Phone);
			oXml.WriteEndElement();
			oXml.WriteStartElement("Fax");
			oXml.WriteAttributeString("Value", m_oPurchaseOrder.VendorObj.Fax);
			oXml.WriteEndElement();
			// Closes Vendor; the next call closes OrderInfo.
			oXml.WriteEndElement();

			oXml.WriteEndElement();
			oXml.Flush();


			// end header

			// write out the parts and associated lots
			oXml.WriteStartElement("Parts");
			// Part i takes its quantity from the lot tagged on lvItems row i, so parts and rows
			// must be in the same order and there must be at least as many rows as parts.
			for (int i = 0; i < m_oPurchaseOrder.VendorParts.Count; i++)
			{
				VendorPart part = m_oPurchaseOrder.VendorParts[i];
				PurchaseLot lot = (PurchaseLot)lvItems.Items[i].Tag;

				oXml.WriteStartElement("Part");
				oXml.WriteStartElement("VendorPartNumber");
				oXml.WriteAttributeString("Value", part.VendorPartNumber);
				oXml.WriteEndElement();
				oXml.WriteStartElement("VendorPartDescription");
				oXml.WriteAttributeString("Value", part.VendorPartDescription);
				oXml.WriteEndElement();
				oXml.WriteStartElement("Cost");
				oXml.WriteAttributeString("Value", part.Cost.ToString());
				oXml.WriteEndElement();
				oXml.WriteStartElement("QuantityOrdered");
				oXml.WriteAttributeString("Value", lot.QuantityOrdered.ToString());
				oXml.WriteEndElement();

				// One inventory lookup per part supplies the item's unit of purchase for the UOM
				// element.
				InventoryItem itemInv = m_oBusinessLogic.GetInventoryItem(part.ItemID);
				string UOM = itemInv.UnitOfPurchase;
				oXml.WriteStartElement("UOM");
				oXml.WriteAttributeString("Value", UOM);
				oXml.WriteEndElement();
				
				oXml.WriteEndElement();
				oXml.Flush();
			}
			oXml.WriteEndElement();


			oXml.WriteEndElement();
      
			oXml.Flush();
			oXml.Close();
			// Cleared after a normal close so the finally block closes the writer only when an
			// exception interrupted writing.
			oXml = null;
			}
			finally
			{
				if (oXml != null)
					oXml.Close();
			}

		}

		/// <summary>
		/// Refills the combo with every PurchaseOrderStatus name, then trims it by the current
		/// status. With enum values numbered 0 upward in order, a status of 0 removes the RECEIVED
		/// and CANCELLED names and selects the first entry; a status of 2 removes the first name
		/// and selects index 1, which then shows the name for 2. Past the first status New and
		/// Delete are disabled, and a CANCELLED order also loses Edit.
		/// </summary>
		private void RefreshPOStatus()
		{
			cbxStatus.Items.Clear();
			foreach (PurchaseOrderStatus status in Enum.GetValues(typeof(PurchaseOrderStatus)))
			{
				cbxStatus.Items.Add(status.ToString());
			}
			int index = (int)m_oPurchaseOrder.Status;
			if (index > 0)
			{
				cbxStatus.Items.RemoveAt(0);
				cbxStatus.SelectedIndex = index-1;
				btnNew.Enabled = false;
				btnDelete.Enabled = false;
				if (m_oPurchaseOrder.Status == PurchaseOrderStatus.CANCELLED)
				{
					btnEdit.Enabled = false;
				}
			}
			else
			{
				cbxStatus.Items.Remove(PurchaseOrderStatus.RECEIVED.ToString());
				cbxStatus.Items.Remove(PurchaseOrderStatus.CANCELLED.ToString());
				cbxStatus.SelectedIndex = index;
			}
		}

		/// <summary>
		/// Undoes the offset from RefreshPOStatus: when the stored status isn't OPEN the combo
		/// lacks its first name, so the selected index is raised by one. Example: index 1 with a
		/// non-OPEN status gives status 2.
		/// </summary>
		private PurchaseOrderStatus GetPOStatus()
		{
			int index = cbxStatus.SelectedIndex;
			if (m_oPurchaseOrder.Status != PurchaseOrderStatus.OPEN)
			{
				index++;
			}
			return (PurchaseOrderStatus)index;
		}

		/// <summary>
		/// Returns the position in PurchaseLots of the first lot with the same ItemID, or -1 when
		/// none matches.
		/// </summary>
		private int DuplicatePurchaseLot(PurchaseLot lot)
		{
			int index=-1;
			for (int i=0; i<m_oPurchaseOrder.PurchaseLots.Count; i++)
			{
				PurchaseLot lotTmp = m_oPurchaseOrder.PurchaseLots[i];
				if (lotTmp.ItemID == lot.ItemID)
				{
					index = i;
					break;
				}
			}
			return index;
		}
		
		/// <summary>
		/// Returns the first row whose tagged lot has the same ItemID, or null; the cast expects
		/// every row's Tag to be a PurchaseLot.
		/// </summary>
		private ListViewItem FindListViewItem(PurchaseLot lot)
		{
			ListViewItem item=null;
			for (int i=0; i<lvItems.Items.Count; i++)
			{
				ListViewItem itemTmp = lvItems.Items[i]; 
				if (lot.ItemID == ((PurchaseLot)itemTmp.Tag).ItemID)
				{
					item = itemTmp;;
					break;
				}
			}
			return item;
		}

		private PurchaseLot FindPurchaseLot(int index)
		{
			PurchaseLot	lot = m_oPurchaseOrder.PurchaseLots[index];
			return lot;
		}
		
		/// <summary>
		/// A part counts as the same only when item, vendor and vendor part number all match; the
		/// first match wins, and null comes back when none does.
		/// </summary>
		private VendorPart FindVendorPart(VendorPart part)
		{
			VendorPart	findPart = null;
			for (int i=0; i<m_oPurchaseOrder.VendorParts.Count; i++)
			{
				VendorPart partTmp = m_oPurchaseOrder.VendorParts[i];
				if (partTmp.ItemID == part.ItemID && 
					partTmp.VendorID == part.VendorID &&
					partTmp.VendorPartNumber == part.VendorPartNumber)
				{
					findPart = partTmp;
					break;
				}
			}
			return findPart;
		}

        #region Component Designer generated code

        /// <summary>
        /// Builds and lays out the child controls and wires their events to the handlers below;
        /// btnCopy is created hidden, so CopyPurchaseItem has no visible toolbar button.
        /// </summary>
        private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AddEditPurchaseOrder));
			this.label1 = new System.Windows.Forms.Label();
			this.txtPurchaseOrder = new System.Windows.Forms.TextBox();
			this.gbxPurchaseOrder = new System.Windows.Forms.GroupBox();
			this.cbxVendor = new System.Windows.Forms.ComboBox();
			this.label4 = new System.Windows.Forms.Label();
			this.cbxStatus = new System.Windows.Forms.ComboBox();
			this.label3 = new System.Windows.Forms.Label();
			this.btnSave = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.btnNew = new System.Windows.Forms.ToolBarButton();
			this.btnEdit = new System.Windows.Forms.ToolBarButton();
			this.btnCopy = new System.Windows.Forms.ToolBarButton();
			this.btnDelete = new System.Windows.Forms.ToolBarButton();
			this.btnPrint = new System.Windows.Forms.ToolBarButton();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.lvItems = new System.Windows.Forms.ListView();
			this.colCode = new System.Windows.Forms.ColumnHeader();
			this.colCategory = new System.Windows.Forms.ColumnHeader();
			this.colDescription = new System.Windows.Forms.ColumnHeader();
			this.colQtyAvailable = new System.Windows.Forms.ColumnHeader();
			this.colQtyReceived = new System.Windows.Forms.ColumnHeader();
			this.errorProvider1 = new System.Windows.Forms.ErrorProvider();
			this.label2 = new System.Windows.Forms.Label();
			this.txtShipVIA = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.dtpDeliveryDate = new System.Windows.Forms.DateTimePicker();
			this.gbxPurchaseOrder.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 48);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(104, 16);
			this.label1.TabIndex = 2;
			this.label1.Text = "PO Number";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtPurchaseOrder
			// 
			this.txtPurchaseOrder.Location = new System.Drawing.Point(128, 48);
			this.txtPurchaseOrder.Name = "txtPurchaseOrder";
			this.txtPurchaseOrder.Size = new System.Drawing.Size(128, 20);
			this.txtPurchaseOrder.TabIndex = 3;
			this.txtPurchaseOrder.Text = "";
			this.txtPurchaseOrder.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnTextBoxKeyDown);
			this.txtPurchaseOrder.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
			this.txtPurchaseOrder.TextChanged += new System.EventHandler(this.OnTextBoxTextChanged);
			// 
			// gbxPurchaseOrder
			// 
			this.gbxPurchaseOrder.Controls.AddRange(new System.Windows.Forms.Control[] {
																						  this.dtpDeliveryDate,
																						  this.label5,
																						  this.label2,
																						  this.txtShipVIA,
																						  this.cbxVendor,
																						  this.label4,
																						  this.cbxStatus,
																						  this.label3,
																						  this.label1,
																						  this.txtPurchaseOrder});
			this.gbxPurchaseOrder.Location = new System.Drawing.Point(16, 48);
			this.gbxPurchaseOrder.Name = "gbxPurchaseOrder";
			this.gbxPurchaseOrder.Size = new System.Drawing.Size(592, 112);
			this.gbxPurchaseOrder.TabIndex = 0;
			this.gbxPurchaseOrder.TabStop = false;
			this.gbxPurchaseOrder.Text = "Purchase Order";
			// 
			// cbxVendor
			// 
			this.cbxVendor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxVendor.Location = new System.Drawing.Point(128, 24);
			this.cbxVendor.Name = "cbxVendor";
			this.cbxVendor.Size = new System.Drawing.Size(128, 21);
			this.cbxVendor.TabIndex = 1;
			this.cbxVendor.Click += new System.EventHandler(this.OnComboBoxClick);
			this.cbxVendor.SelectedIndexChanged += new System.EventHandler(this.cbxVendor_SelectedIndexChanged);
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 24);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(104, 16);
			this.label4.TabIndex = 0;
			this.label4.Text = "Vendor";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbxStatus
			// 
			this.cbxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxStatus.Location = new System.Drawing.Point(128, 72);
			this.cbxStatus.Name = "cbxStatus";
			this.cbxStatus.Size = new System.Drawing.Size(128, 21);
			this.cbxStatus.TabIndex = 5;
			this.cbxStatus.Click += new System.EventHandler(this.OnComboBoxClick);
			this.cbxStatus.SelectedIndexChanged += new System.EventHandler(this.cbxStatus_SelectedIndexChanged);
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 72);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(100, 16);
			this.label3.TabIndex = 4;
			this.label3.Text = "Status";
			// 
			// btnSave
			// 
			this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
			this.btnSave.Location = new System.Drawing.Point(440, 440);
			this.btnSave.Name = "btnSave";
			this.btnSave.TabIndex = 2;
			this.btnSave.Text = "Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
			this.btnClose.Location = new System.Drawing.Point(520, 440);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 3;
			this.btnClose.Text = "Close";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// toolBar1
			// 
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.btnNew,
																						this.btnEdit,
																						this.btnCopy,
																						this.btnDelete,
																						this.btnPrint});
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageList1;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(624, 39);
			this.toolBar1.TabIndex = 4;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// btnNew
			// 
			this.btnNew.ImageIndex = 0;
			this.btnNew.Text = "New";
			this.btnNew.ToolTipText = "New Item";
			// 
			// btnEdit
			// 
			this.btnEdit.ImageIndex = 1;
			this.btnEdit.Text = "Edit";
			this.btnEdit.ToolTipText = "Edit Item";
			// 
			// btnCopy
			// 
			this.btnCopy.ImageIndex = 2;
			this.btnCopy.Text = "Copy";
			this.btnCopy.ToolTipText = "Copy Item";
			this.btnCopy.Visible = false;
			// 
			// btnDelete
			// 
			this.btnDelete.ImageIndex = 3;
			this.btnDelete.Text = "Delete";
			this.btnDelete.ToolTipText = "Delete Item";
			// 
			// btnPrint
			// 
			this.btnPrint.ImageIndex = 4;
			this.btnPrint.Text = "Print";
			this.btnPrint.ToolTipText = "Print Purchase Order";
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// lvItems
			// 
			this.lvItems.Anchor = (((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lvItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																					  this.colCode,
																					  this.colCategory,
																					  this.colDescription,
																					  this.colQtyAvailable,
																					  this.colQtyReceived});
			this.lvItems.FullRowSelect = true;
			this.lvItems.Location = new System.Drawing.Point(16, 176);
			this.lvItems.MultiSelect = false;
			this.lvItems.Name = "lvItems";
			this.lvItems.Size = new System.Drawing.Size(592, 248);
			this.lvItems.TabIndex = 1;
			this.lvItems.View = System.Windows.Forms.View.Details;
			this.lvItems.ItemActivate += new System.EventHandler(this.lvItems_ItemActivate);
			// 
			// colCode
			// 
			this.colCode.Text = "Code";
			this.colCode.Width = 100;
			// 
			// colCategory
			// 
			this.colCategory.Text = "Category";
			this.colCategory.Width = 100;
			// 
			// colDescription
			// 
			this.colDescription.Text = "Description";
			this.colDescription.Width = 100;
			// 
			// colQtyAvailable
			// 
			this.colQtyAvailable.Text = "Qty Available";
			this.colQtyAvailable.Width = 100;
			// 
			// colQtyReceived
			// 
			this.colQtyReceived.Text = "Qty Received";
			this.colQtyReceived.Width = 100;
			// 
			// errorProvider1
			// 
			this.errorProvider1.DataMember = null;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(264, 24);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(104, 16);
			this.label2.TabIndex = 6;
			this.label2.Text = "Ship VIA";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtShipVIA
			// 
			this.txtShipVIA.Location = new System.Drawing.Point(376, 24);
			this.txtShipVIA.MaxLength = 50;
			this.txtShipVIA.Name = "txtShipVIA";
			this.txtShipVIA.Size = new System.Drawing.Size(200, 20);
			this.txtShipVIA.TabIndex = 7;
			this.txtShipVIA.Text = "";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(264, 48);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(104, 16);
			this.label5.TabIndex = 8;
			this.label5.Text = "Delivery Date";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// dtpDeliveryDate
			// 
			this.dtpDeliveryDate.Location = new System.Drawing.Point(376, 48);
			this.dtpDeliveryDate.Name = "dtpDeliveryDate";
			this.dtpDeliveryDate.TabIndex = 9;
			// 
			// AddEditPurchaseOrder
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.toolBar1,
																		  this.btnClose,
																		  this.btnSave,
																		  this.gbxPurchaseOrder,
																		  this.lvItems});
			this.Name = "AddEditPurchaseOrder";
			this.Size = new System.Drawing.Size(624, 472);
			this.Load += new System.EventHandler(this.AddEditPurchaseOrder_Load);
			this.gbxPurchaseOrder.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// Only the Save button raises SaveControl.
			Save(true);
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			// The control doesn't close itself; the host decides what CloseControl does.
			if (CloseControl != null)
			{
				CloseControl(this, new EventArgs());
			}

		}

		private void OnTextBoxTextChanged(object sender, System.EventArgs e)
		{
			// Only txtPurchaseOrder is wired here, so edits to the ship-via box or the date picker
			// don't raise DirtyInput by themselves.
			if (m_bIsLoading) return;
			m_bIsDirtyInput = true;
			if (this.DirtyInput != null)
			{
				this.DirtyInput(this, new EventArgs());
			}
		}

		private void OnTextBoxKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Any user input ends the loading phase so later text changes count as edits.
			m_bIsLoading = false;
		}

		private void OnTextBoxKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			m_bIsLoading = false;
		}

		private void OnComboBoxClick(object sender, System.EventArgs e)
		{
			m_bIsLoading = false;
		}

		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// Each button, Print included, marks the control dirty and raises DirtyInput after its
			// action, even when the dialog was cancelled or nothing was selected.
			m_bIsLoading = false;
			if (e.Button == btnNew)
			{
				NewPurchaseItem();
			}
			else if (e.Button == btnEdit)
			{
				EditPurchaseItem();
			}
			else if (e.Button == btnCopy)
			{
				CopyPurchaseItem();
			}
			else if (e.Button == btnDelete)
			{
				DeletePurchaseItem();
			}
			else if (e.Button == btnPrint)
			{
				PrintPurchaseOrder();
			}

			m_bIsDirtyInput = true;
			if (this.DirtyInput != null)
			{
				this.DirtyInput(this, new EventArgs());
			}
		}

		private void lvItems_ItemActivate(object sender, System.EventArgs e)
		{
			EditPurchaseItem();
		}

		private void cbxVendor_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Kept in sync on every selection so NewPurchaseItem can check for a vendor before the
			// order is saved; no selection stores the Guid.Empty string that it tests for.
			int index = cbxVendor.SelectedIndex;
			if (index >=0)
			{
				m_oPurchaseOrder.VendorID = m_alVendors[index].ID;
			}
			else
			{
				m_oPurchaseOrder.VendorID = Guid.Empty.ToString();
			}
		}

		private void cbxStatus_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// There is no m_bIsLoading check, so the SelectedIndex changes made in RefreshPOStatus
			// can also raise DirtyInput when a handler is attached.
			m_bIsDirtyInput = true;
			if (this.DirtyInput != null)
			{
				this.DirtyInput(this, new EventArgs());
			}
		}

		private void AddEditPurchaseOrder_Load(object sender, System.EventArgs e)
		{
		
		}
	}// end class
}// end namespace
