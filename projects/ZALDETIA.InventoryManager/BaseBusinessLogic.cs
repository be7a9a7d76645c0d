using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Xml;
using Vendor = TormeVex.Inventory.Vendor;
using ZALDETIA.SchedulerNET;
using TormeVex.Inventory;
using TormeVex.Scheduling;
using WeltaRia.WebCommon;

namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// BaseBusinessLogic is the class that should provide all of 
	/// the Business Logic Layer in the Inventory Management System.
	/// 
	/// No pages should call RemoteDataAccess directly.  
	/// Instead, this class should be the access point for the
	/// remote data access layer.
	/// </summary>
	public class BaseBusinessLogic : IBusinessLogic
	{
		/// <summary>
		/// Set only by Initialize. Until Initialize is called, every method that uses the data
		/// layer fails on a null reference.
		/// </summary>
		private string m_sConnectionString = null;
		private ZALDETIA.InventoryManager.RemoteDataAccess m_oRDA = null;
		/// <summary>
		/// Stamped on every transaction built here, except where a caller asks for Calnovio
		/// explicitly.
		/// </summary>
		private TransactionSources m_eTransactionSource;

		/// <summary>
		/// Its UseFENMEROSchema flag is passed to every transaction and ItemLocation built here, so
		/// journals and locations use the same schema as the data layer.
		/// </summary>
		private ZALDETIA.SchedulerNET.SchedulerConfiguration m_oSchedulerConfig;
		/// <summary>
		/// Just defaults transaction source.
		/// </summary>
		public BaseBusinessLogic()
		{
			// Default holds only until Initialize supplies the real source.
			m_eTransactionSource=TransactionSources.Default;
		}

		/// <summary>
		/// Get the remote data access for certain functions
		/// </summary>
		protected RemoteDataAccess DataAccess
		{
			get{return m_oRDA;}
		}

		//--------------BaseBusinessLogic functions--------------
		public virtual void Initialize(string SqlConnectionString, 
			string SchedulerConnString, string SchedulerDatabase, 
			string BraberenConnString, string BraberenDatabase,
			ZALDETIA.InventoryManager.TransactionSources TransactionSource,
			ZALDETIA.SchedulerNET.SchedulerConfiguration oSchedulerConfig)
		{
			//save off our scheduler configuration object for use by the transactions.
			m_oSchedulerConfig = oSchedulerConfig;
			// Keep this before the RemoteDataAccess is built, because the data layer receives the
			// source at construction.
			m_eTransactionSource = TransactionSource;

			m_sConnectionString = SqlConnectionString;
			m_oRDA = new RemoteDataAccess(m_sConnectionString,
				SchedulerConnString, SchedulerDatabase, 
				BraberenConnString, BraberenDatabase, m_eTransactionSource,
				oSchedulerConfig);
		}

		/// <summary>
		/// Begins a Sql Transaction to be used on all processes called
		/// after this point.  Depending on the new IsolationLevel of the transaction 
		/// Requires that Initialize have already been called.  Do not nest BeginTransaction 
		/// and CommitTransaction.
		/// </summary>
		public virtual void BeginTransaction()
		{
			// Every data call made after this point joins the transaction until it is committed or
			// rolled back. Nesting is not supported.
			m_oRDA.BeginTransaction();
		}

		/// <summary>
		/// Same as the overload above, but with an explicit isolation level.
		/// </summary>
		public virtual void BeginTransaction(IsolationLevel iso)
		{
			m_oRDA.BeginTransaction(iso);
		}

		/// <summary>
		/// Commits the Sql Transaction that was already initiated.
		/// </summary>
		public virtual void CommitTransaction()
		{			
			m_oRDA.CommitTransaction();
		}			

		/// <summary>
		/// Undoes every data call made since BeginTransaction.
		/// </summary>
		public virtual void RollBackTransaction()
		{
			m_oRDA.RollbackTransaction();
		}

		//--------------Parts on Testing Functions--------------
		public virtual DataSet SearchForSpecialOrderPart(String sSQL)
		{
			return m_oRDA.SearchForSpecialOrderPart(sSQL);
		}

		//--------------VendorPart Functions--------------
		public virtual VendorPartList GetVendorPartBasedOnVendorAndItem(String itemID, String vendorID)
		{
			return m_oRDA.GetVendorPartBasedOnVendorAndItem(itemID, vendorID);
		}

		/// <summary>
		/// Return the GL Account Number
		/// </summary>
		/// <param name="ItemID"></param>
		/// <param name="BranchName"></param>
		/// <returns></returns>
		public string GetGLAccountNumber(string ItemID, string BranchName)
		{
			return m_oRDA.GetGLAccountNumber(ItemID, BranchName);
		}

		public virtual VendorLimitedInfoList GetAllVendorsLimitedInfo(string VendorID)
		{
			return m_oRDA.GetAllVendorsLimitedInfo(VendorID);
		}
		
		public virtual VendorSearchViewList SearchVendor(VendorSearchData data)
		{
			return m_oRDA.SearchVendor(data);
		}

		//--------------Job Functions--------------
		/// <summary>
		/// Create Journal for WO Not Yet Release.
		/// </summary>
		/// <param name="ItemID">ItemMasterID</param>
		public virtual void CreateJournalForWONotYetRelease(string ItemID)
		{
			InventoryItem itemMaster = m_oRDA.GetInventoryItem(ItemID);
			if(itemMaster != null)
			{
				ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
				transaction.TransactionSource = TransactionSources.Calnovio;
				transaction.RunCompare(itemMaster,itemMaster);
				m_oRDA.CreateJournalForWONotYetRelease(transaction);
			}
		}

		//--------------PurchaseOrder Functions--------------
		/// <summary>
		/// Saves all the changes to the Original PurchaseOrder to
		/// the Modified PurchaseOrder in the database.
		/// 
		/// If the PurchaseOrder is in an Open Status, then all references
		/// of the PurchaseOrder are removed from the Original Items, so
		/// that they may possibly be added to another Open PurchaseOrder
		/// in the future.
		/// 
		/// If the PurchaseOrder is Closed or Cancelled, then you can
		/// still edit the Freight Cost and Comment.
		/// 
		/// Adding / Deleting PurchaseLots is not allowed in a Closed PurchaseOrder.
		/// Adding / Deleting PurchaseLots is not allowed in a Cancelled PurchaseOrder.
		/// Editing the Vendor is not allowed in a Closed PurchaseOrder.
		/// Editing the Vendor is not allowed in a Cancelled PurchaseOrder.
		/// </summary>
		/// <param name="OriginalPO"></param>
		/// <param name="ModifiedPO"></param>
		public virtual void SavePurchaseOrder(PurchaseOrder OriginalPO, PurchaseOrder ModifiedPO)
		{

			// A closing save skips the item snapshots and the per-item journaling below, and only
			// the purchase order is written.
			if(ModifiedPO.Status == PurchaseOrderStatus.Closed)
			{
				//no journaling if the po is just being closed
				m_oRDA.SavePurchaseOrder(OriginalPO, ModifiedPO, false);
				return;
			}
			
			//store the original items in these arrays so that
			//you can run comparisons after the fact
			ArrayList alOriginalItems = new ArrayList();
			ArrayList alModifiedItems = new ArrayList();

			//first, get all of the cloned copies of the original items.
			for (int i=0;i< OriginalPO.PurchaseLots.Count;i++)
			{
				InventoryItem oItem = m_oRDA.GetInventoryItem(OriginalPO.PurchaseLots[i].ItemID);
				if (oItem!=null)
				{
					alOriginalItems.Add(oItem);
				}
			}

			//do the save
			m_oRDA.SavePurchaseOrder(OriginalPO, ModifiedPO, true);

			//now get the modified copies
			for (int i=0;i< ModifiedPO.PurchaseLots.Count;i++)
			{
				InventoryItem oItem = m_oRDA.GetInventoryItem(ModifiedPO.PurchaseLots[i].ItemID);
				if (oItem != null)
				{
					alModifiedItems.Add(oItem);
				}
			}			

			//go through the modified items to do the comparisons
			for (int i=0;i<alModifiedItems.Count;i++)
			{
				//get both copies to compare
				InventoryItem modItem = (InventoryItem)alModifiedItems[i];
				InventoryItem origItem = (InventoryItem)alOriginalItems[i];
				
				//do the compare and save the changes 
				ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
				transaction.TransactionSource = m_eTransactionSource;
				transaction.RunCompare(origItem, modItem);
				
				// Persists the modified item with its journal transaction.
				m_oRDA.SaveInventoryItem(origItem, modItem, transaction);
			}	
		}

		/// <summary>
		/// Saves all the changes to the Original PurchaseOrder to
		/// the Modified PurchaseOrder in the database.
		/// 
		/// If the PurchaseOrder is in an Open Status, then all references
		/// of the PurchaseOrder are removed from the Original Items, so
		/// that they may possibly be added to another Open PurchaseOrder
		/// in the future.
		/// 
		/// If the PurchaseOrder is Closed or Cancelled, then you can
		/// still edit the Freight Cost and Comment.
		/// 
		/// Adding / Deleting PurchaseLots is not allowed in a Closed PurchaseOrder.
		/// Adding / Deleting PurchaseLots is not allowed in a Cancelled PurchaseOrder.
		/// Editing the Vendor is not allowed in a Closed PurchaseOrder.
		/// Editing the Vendor is not allowed in a Cancelled PurchaseOrder.
		/// </summary>
		/// <param name="OriginalPO"></param>
		/// <param name="ModifiedPO"></param>
		public virtual void SavePurchaseOrder(PurchaseOrder OriginalPO, PurchaseOrder ModifiedPO, ItemLocation itemLoc)
		{

			// Same closing shortcut as the overload without a location.
			if(ModifiedPO.Status == PurchaseOrderStatus.Closed)
			{
				//no journaling if the po is just being closed
				m_oRDA.SavePurchaseOrder(OriginalPO, ModifiedPO,itemLoc, false);
				return;
			}
			
			//store the original items in these arrays so that
			//you can run comparisons after the fact
			ArrayList alOriginalItems = new ArrayList();
			ArrayList alModifiedItems = new ArrayList();

			// These location lists run parallel to the item lists. An entry is added only when the
			// item is found, so the index i lines up across all four lists.
			ItemLocationList OriginalLocations = new ItemLocationList();
			ItemLocationList ModifiedLocations = new ItemLocationList();

			//first, get all of the cloned copies of the original items.
			for (int i=0;i< OriginalPO.PurchaseLots.Count;i++)
			{
				InventoryItem oItem = m_oRDA.GetInventoryItem(OriginalPO.PurchaseLots[i].ItemID);
				if (oItem!=null)
				{
					alOriginalItems.Add(oItem);
					
					// The location is read per lot branch, so the journal can record quantities
					// for that branch rather than for the item as a whole.
					ItemLocation loc = m_oRDA.GetItemLocation(oItem.ItemID, OriginalPO.PurchaseLots[i].BranchID);
					OriginalLocations.Add(loc);
				}
			}

			//do the save
			m_oRDA.SavePurchaseOrder(OriginalPO, ModifiedPO, itemLoc, true);

			//now get the modified copies
			for (int i=0;i< ModifiedPO.PurchaseLots.Count;i++)
			{
				InventoryItem oItem = m_oRDA.GetInventoryItem(ModifiedPO.PurchaseLots[i].ItemID);
				if (oItem != null)
				{
					alModifiedItems.Add(oItem);
					
					ItemLocation loc = m_oRDA.GetItemLocation(oItem.ItemID, ModifiedPO.PurchaseLots[i].BranchID);
					ModifiedLocations.Add(loc);
				}
			}			

			//go through the modified items to do the comparisons
			for (int i=0;i<alModifiedItems.Count;i++)
			{
				//get both copies to compare
				InventoryItem modItem = (InventoryItem)alModifiedItems[i];
				InventoryItem origItem = (InventoryItem)alOriginalItems[i];

				ItemLocation modLoc = ModifiedLocations[i];
				ItemLocation origLoc = OriginalLocations[i];
				
				//do the compare and save the changes 
				ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
				transaction.TransactionSource = m_eTransactionSource;
				// The four-argument compare records location-level differences as well as
				// item-level ones.
				transaction.RunCompare(origItem, modItem, origLoc, modLoc);
				
				// Only the transaction is saved here. The purchase order save above has already
				// written the item changes.
				m_oRDA.SaveTransaction(transaction);
			}	
		}

		/// <summary>
		/// Returns a PurchaseOrder that has each of the PurchaseLots.
		/// </summary>
		/// <param name="PurchaseOrderID"></param>
		/// <returns></returns>
		public virtual PurchaseOrder GetPurchaseOrder(String PurchaseOrderID)
		{
			return m_oRDA.GetPurchaseOrder(PurchaseOrderID);
		}

		public virtual string GetActivePurchaseOrderID()
		{
			return m_oRDA.GetActivePurchaseOrderID();
		}

		public ArrayList GetActivePurchaseOrders()
		{
			return m_oRDA.GetActivePurchaseOrders();
		}

		/// <summary>
		/// Fills the items, location and requisition number for a requisition through the ref
		/// parameters.
		/// </summary>
		public virtual void GetInventoryItem(String InternalRequisitionID, 
			ref ArrayList InventoryItems, ref String Location, ref String RequisitionNumber)
		{
			m_oRDA.GetInventoryItem(InternalRequisitionID, ref InventoryItems, 
				ref Location, ref RequisitionNumber);
		}

		//------------Vendor Functions----------------
		public virtual VendorLimitedInfoList GetAllVendorsLimitedInfo()
		{
			return m_oRDA.GetAllVendorsLimitedInfo();
		}

		/// <summary>
		/// Gets all of the Data for a Vendor and all is VendorParts
		/// </summary>
		/// <param name="VendorID"></param>
		/// <returns></returns>
		public virtual Vendor GetVendor(String VendorID)
		{
			return m_oRDA.GetVendor(VendorID);
		}

		/// <summary>
		/// Only gets the VendorParts for a Vendor
		/// </summary>
		/// <param name="VendorID"></param>
		/// <returns></returns>
		public virtual VendorPartList GetVendorParts(string VendorID)
		{
			return m_oRDA.GetVendorParts(VendorID);
		}

		/// <summary>
		/// Deletes the Purchase Order but also removes any references
		/// made to the original items
		/// </summary>
		/// <param name="PurchaseOrderID"></param>
		public virtual void DeletePurchaseOrder(string PurchaseOrderID)
		{
			m_oRDA.DeletePurchaseOrder(PurchaseOrderID);
		}

		/// <summary>
		/// Saves all changes made to the vendor to the database
		/// </summary>
		/// <param name="OriginalVendor"></param>
		/// <param name="ModifiedVendor"></param>
		/// <returns></returns>
		public virtual string SaveVendor(Vendor OriginalVendor, Vendor ModifiedVendor, VendorPartList alVendorParts)
		{
			return m_oRDA.SaveVendor(OriginalVendor, ModifiedVendor, alVendorParts);
		}

		public virtual void DeleteVendor(string VendorID)
		{
			m_oRDA.DeleteVendor(VendorID);
		}

		//------------Item Location------------
		public virtual void SaveInventoryItem(InventoryItem OriginalItem, 
			InventoryItem ModifiedItem, string WorkOrderID, string PurchaseOrderID,
			string locationID)
		{
			// Defaults: the document is treated as a work order, the configured source is kept,
			// there is no reason, and the user is the empty Guid string, which leaves UserID
			// unset.
			SaveInventoryItem(OriginalItem,ModifiedItem,WorkOrderID, PurchaseOrderID,locationID,true,false,string.Empty,Guid.Empty.ToString());
		}

		/// <summary>
		/// Work order, assembly or purchase order save. The empty Guid string, or "0", means that
		/// document is absent.
		/// </summary>
		public virtual void SaveInventoryItem(InventoryItem OriginalItem, 
			InventoryItem ModifiedItem, string WoAssID, string PurchaseOrderID,
			string locationID, bool isWO, bool isForceTransactionSourceAsCalnovio, string reason, string UserID)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			// Forcing Calnovio lets server-side allocation journal under that source whatever
			// source this instance was initialized with.
			transaction.TransactionSource = (isForceTransactionSourceAsCalnovio)? TransactionSources.Calnovio: m_eTransactionSource;
			// The empty Guid string is the "no user" sentinel, and the transaction's own UserID is
			// kept in that case.
			if(UserID != Guid.Empty.ToString())
			{
				transaction.UserID=UserID;
			}
			if (reason != string.Empty)
			{
				transaction.Reason = reason;
			}

			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem, locationID);

			//if a work order is defined
			if (WoAssID != Guid.Empty.ToString() && WoAssID != "0")
			{
				transaction.DocumentType = (isWO)? 
					InventoryTransactionDocType.WorkOrder: InventoryTransactionDocType.Assembly;
				transaction.DocumentID = WoAssID;
			}
			
			//if a po is defined
			if (PurchaseOrderID != Guid.Empty.ToString() && PurchaseOrderID != "0")
			{
				transaction.DocumentType = InventoryTransactionDocType.PurchaseOrder;
				transaction.DocumentID = PurchaseOrderID;
			}
			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		/// <summary>
		/// Transfer save. An empty Guid transfer ID leaves the document type at its default.
		/// </summary>
		public virtual void SaveInventoryItem(InventoryItem OriginalItem, 
			InventoryItem ModifiedItem, string inventoryTransferID,
			string locationID)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;
			
			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem,locationID);

			//if a transfer is defined
			if (inventoryTransferID != Guid.Empty.ToString())
			{
				transaction.DocumentType = InventoryTransactionDocType.InventoryTransfer;
				transaction.DocumentID = inventoryTransferID;
			}
			
			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		/// <summary>
		/// Save inventory item changed through InventoryItemDetailsForm
		/// </summary>
		/// <param name="OriginalItem"></param>
		/// <param name="ModifiedItem"></param>
		public virtual void SaveInventoryItem(InventoryItem OriginalItem,
			InventoryItem ModifiedItem, string locationID)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;
			
			//adjustment
			transaction.DocumentType = InventoryTransactionDocType.Adjustment;
			
			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem, locationID);
			// The branch is assigned after RunCompare, so this value is what gets stored, whatever
			// the compare filled in.
			transaction.BranchID = locationID;

			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		/// <summary>
		/// Save inventory item, given a LineItemID
		/// </summary>
		/// <param name="OriginalItem"></param>
		/// <param name="ModifiedItem"></param>
		/// <param name="LineItemID"></param>
		public virtual void SaveInventoryItem(InventoryItem OriginalItem,
			InventoryItem ModifiedItem, string locationID, string LineItemID, bool FromServerProcessing)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;
			
			//set the document properties
			transaction.DocumentID = LineItemID;
			transaction.DocumentType = InventoryTransactionDocType.DeleteLineItem;
			
			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem, locationID);
			// Set after the compare, as in the adjustment overload.
			transaction.BranchID = locationID;

			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		public virtual void SaveInventoryItem(InventoryItem OriginalItem,
			InventoryItem ModifiedItem, string ContainerID, string locationID, string UserID, bool flagContainer, bool inventory)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;

			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem, locationID);

			//set the document properties
			if (!inventory)
			{
				if (flagContainer)
					transaction.DocumentType = InventoryTransactionDocType.ContainerToItem;
				else
					transaction.DocumentType = InventoryTransactionDocType.ItemToContainer;
			}
			else
				transaction.DocumentType = InventoryTransactionDocType.InventoryTransfer;
			
			// The container ID is stored as the document in every case, even for a transfer.
			transaction.DocumentID = ContainerID;
			transaction.UserID = UserID;
			
			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		/// <summary>
		/// Manual adjustment that carries a user reason.
		/// </summary>
		public virtual void SaveInventoryItemByReason(InventoryItem OriginalItem,
			InventoryItem ModifiedItem, string Reason, string locationID, string UserID)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;
			transaction.Reason = Reason;
			transaction.UserID = UserID;
			transaction.DocumentType = InventoryTransactionDocType.Manual;
			
			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem, locationID);

			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		/// <summary>
		/// The overload with isRecon journals as CycleCount. The flag only selects this overload,
		/// and its value is not read.
		/// </summary>
		public virtual void SaveInventoryItemByReason(InventoryItem OriginalItem,
			InventoryItem ModifiedItem, string Reason, string locationID, string UserID, bool isRecon)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;
			transaction.Reason = Reason;
			transaction.UserID = UserID;
			transaction.DocumentType = InventoryTransactionDocType.CycleCount;
			
			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem,locationID);

			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		public virtual void SaveInventoryItem(InventoryItem OriginalItem, InventoryItem ModifiedItem, 
			string WorkOrderID, string PurchaseOrderID, string locationID, bool autoCommit)
		{
			// Defaults are the same as the first work order overload, except autoCommit is passed
			// through.
			SaveInventoryItem(OriginalItem,ModifiedItem,WorkOrderID, PurchaseOrderID,locationID, autoCommit,true,false,string.Empty, Guid.Empty.ToString());
		}

		public virtual void SaveInventoryItem(InventoryItem OriginalItem, 
			InventoryItem ModifiedItem, string WoAssID, string PurchaseOrderID,
			string locationID, bool autoCommit,bool isWO, bool isForceTransactionSourceAsCalnovio, string reason, string UserID)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = (isForceTransactionSourceAsCalnovio)? TransactionSources.Calnovio: m_eTransactionSource;

			if (reason != string.Empty)
			{
				transaction.Reason = reason;
			}

			if(UserID != Guid.Empty.ToString())
			{
				transaction.UserID=UserID;
			}

			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem, locationID);

			//if a work order is defined
			if (WoAssID != Guid.Empty.ToString() && WoAssID != "0")
			{
				transaction.DocumentType = (isWO)? 
					InventoryTransactionDocType.WorkOrder: InventoryTransactionDocType.Assembly;
				transaction.DocumentID = WoAssID;
			}
			
			//if a po filed is defined
			if (PurchaseOrderID != Guid.Empty.ToString() && PurchaseOrderID != "0")
			{
				transaction.DocumentType = InventoryTransactionDocType.PurchaseOrder;
				transaction.DocumentID = PurchaseOrderID;
			}
			// autoCommit is passed to the data layer so the caller can keep this save inside an
			// outer transaction.
			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction, autoCommit);
		}

		//works for PDSetup
		public virtual void SaveInventoryItem(InventoryItem OriginalItem, InventoryItem ModifiedItem)
		{
			// A null user leaves the transaction's UserID unset.
			SaveInventoryItem(OriginalItem, ModifiedItem, null);
		}

		//works for GxDataSetup
		public virtual void SaveInventoryItem(InventoryItem OriginalItem, InventoryItem ModifiedItem, Object UserId)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;

			//GxDataSetup documentType
			transaction.DocumentType = InventoryTransactionDocType.Adjustment;

			if (UserId != null)
			{
				// Convert.ToString accepts a Guid, a string or any other object type the caller
				// passes.
				transaction.UserID = System.Convert.ToString(UserId);
			}

			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem);

			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}

		public virtual void SaveInventoryItemGroup(InventoryItemGroup Group)
		{
			m_oRDA.SaveInventoryItemGroup(Group);
		}

		public virtual void DeleteInventoryItem(string ItemID)
		{
			m_oRDA.DeleteInventoryItem(ItemID);
		}

		//works for PDSetup
		public virtual InventoryItem GetInventoryItem(string ItemID)
		{
			return m_oRDA.GetInventoryItem(ItemID);
		}

		//works for main screen
		public virtual ArrayList GetInventoryItems(string Code)
		{
			return m_oRDA.GetInventoryItems(Code);
		}

		public virtual ItemLocation GetItemLocation(string itemID, string branchID)
		{
			return m_oRDA.GetItemLocation(itemID, branchID);
		}

		public virtual ItemLocationList GetItemLocation(string itemID)
		{
			return m_oRDA.GetItemLocation(itemID);
		}

		/// <summary>
		/// Get location
		/// </summary>
		/// <returns></returns>
		public virtual BranchList GetAllLocation()
		{
			return m_oRDA.GetAllLocation();
		}

		public virtual ArrayList GetInventoryItems(string BranchID, string GroupID, string Category, string ProductCode)
		{
			return m_oRDA.GetInventoryItems(BranchID, GroupID, Category, ProductCode);
		}

		//works for main screen
		public virtual ArrayList GetAllInventoryItemGroupsComboBox()
		{
			return m_oRDA.GetAllInventoryItemGroupsComboBox();
		}

		//works for main screen
		public virtual ArrayList GetAllInventoryItemGroupsTreeView()
		{
			return m_oRDA.GetAllInventoryItemGroupsTreeView();
		}
        //works for main screen
		public virtual ArrayList GetDemoInventoryItemGroupsTreeView()
		{
			return m_oRDA.GetDemoInventoryItemGroupsTreeView();
		}

		//works for the group form
		public virtual ArrayList GetAllInventoryItemGroupsInfo()
		{
			return m_oRDA.GetAllInventoryItemGroupsInfo();
		}

		public virtual ArrayList GetAllInventoryItemGroups()
		{
			return m_oRDA.GetAllInventoryItemGroups();
		}

		//works for PDSetup
		public virtual ArrayList GetAllJournalEntries(String ItemID)
		{
			return m_oRDA.GetAllJournalEntries(ItemID);
		}

		public virtual ArrayList GetAllJournalEntries(String ItemID,string branchID)
		{
			return m_oRDA.GetAllJournalEntries(ItemID,branchID);
		}

		//works for PDSetup
		public virtual VendorPartList GetVendorsForPart(String ItemID)
		{
			return m_oRDA.GetVendorsForPart(ItemID);
		}
		
		//works for main screen
		public virtual PurchaseOrderList GetAllPurchaseOrders(bool FillPurchaseLots)
		{
			return m_oRDA.GetAllPurchaseOrders(FillPurchaseLots);
		}

		//works for main screen
		public virtual ArrayList GetAllInventoryItemsBelowReorderPoint(string BranchID, string GroupID, string Category, 
			string ProductCode, string vendorID, string planner, string Class, string Type, 
			InventoryMethods stockType, ushort percentTolerance, DateTime dateFrom, DateTime dateTo)
		{
			return m_oRDA.GetAllInventoryItemsBelowReorderPoint(BranchID, GroupID, Category, 
			ProductCode, vendorID, planner, Class, Type, stockType, percentTolerance, dateFrom, dateTo);
		}

		//works for GroupForm
		public virtual InventoryItemGroup GetInventoryItemGroup(string GroupID, bool FillInventoryItems)
		{
			return m_oRDA.GetInventoryItemGroup(GroupID, FillInventoryItems);
		}

		//works for ReportTabControl form
		public virtual ArrayList GetAllActiveReports()
		{
			return m_oRDA.GetAllActiveReports();
		}

		//works for ReportPrintForm
		public virtual ArrayList GetPurchaseOrderReport() 
		{
			return m_oRDA.GetPurchaseOrderReport();
		}

		//works for ReportTabControl form
		public virtual ArrayList GetAllPurchaseOrderReports()
		{
			return m_oRDA.GetAllPurchaseOrderReports();
		}

		/// <summary>
		/// Vendor Part
		/// </summary>
		/// <param name="VendorPart"></param>
		public virtual void AddVendorPartForItem(VendorPart part)
		{
			m_oRDA.AddVendorPartForItem(part);
		}
		public void SaveItemLocation(ItemLocation itemLocation)
		{
			m_oRDA.SaveItemLocation(itemLocation);
		}
		public virtual void EditVendorPartForItem(VendorPart part)
		{
			m_oRDA.EditVendorPartForItem(part);

		}

		public virtual void DeleteVendorPartForItem(string itemID, string vendorID)
		{
			m_oRDA.DeleteVendorPartForItem(itemID, vendorID);
		}

		public virtual DataSet SearchForPart(string sSQL)
		{
			return m_oRDA.SearchForPart(sSQL);
		}
		/// <summary>
		/// Would describe this function as "Reserve" inventory items for a line item
		/// based on the receipt of a LineItemUpdate from Master Point.
		/// 
		/// Committed quantity is increased by the quantity retrieved from the LineItemUpdate.
		/// Available quantity is decreased by the quantity retrieved from the LineItemUpdate.
		/// ItemName is not used.
		/// ItemCode is used to search for InventoryItem(s).
		/// If one ore more are found, the first InventoryItem in the array list is used for the quantity adjustment.
		/// </summary>
		/// <param name="LineItemID">id of line item that caused the adjustment or reservation</param>
		/// <param name="InventoryXml">xml string that contains either the quantity and item number for an item.</param>
		public virtual void AllocateInventory(string LineItemID, string InventoryXml)
		{
			//iterate through the InventoryXml
			InventoryContainer ic;
			double qty=0;
			// Declared outside the loop, so a container whose item has no location reuses the
			// branch chosen for an earlier container, or the empty Guid on the first container.
			string locationID = Guid.Empty.ToString();

			ArrayList containers = InventoryContainer.LoadSerialization(InventoryXml);
			for (int i=0;i < containers.Count;i++)
			{
				//get inventory item qty and code from container
				ic = (InventoryContainer)containers[i];
				qty = Convert.ToDouble(ic.Quantity);

				//get inventory item
				ArrayList alItems = this.GetInventoryItems(ic.Code);
				// A code with no match is skipped without an audit entry. When several items
				// match, only the first is used.
				if(alItems.Count > 0)
				{
					//get clone
					InventoryItem origItem = m_oRDA.GetInventoryItem(((InventoryItem)alItems[0]).ItemID);
					//only allocate perpetual parts.
					if(origItem.Perpetual)
					{
						//get actual
						InventoryItem newItem = m_oRDA.GetInventoryItem(((InventoryItem)alItems[0]).ItemID);

						//modify appropriate values;
						newItem.CommittedQuantity = origItem.CommittedQuantity + qty;
						// Available can go negative. The code does not check it.
						newItem.AvailableQuantity = origItem.AvailableQuantity - qty;
				
						ItemLocation loc = null;
						// The first location is the fallback, and a location flagged
						// DefaultLocation replaces it.
						if (newItem.ItemLocations.Count>0)
						{
							loc = newItem.ItemLocations[0];
						}
					
						//set default location if available. 
						foreach (ItemLocation itemLoc in newItem.ItemLocations)
						{
							if (itemLoc.DefaultLocation)
							{
								loc = itemLoc;
								break;
							}
						}
					
						//do item location
						if (loc != null)
						{
							loc.CommittedQuantity = loc.CommittedQuantity + qty;
							loc.AvailableQuantity = loc.AvailableQuantity - qty;
							locationID = loc.BranchID;
						}
						//save item
						SaveInventoryItem(origItem,newItem,locationID,LineItemID,true);
					}
				}
			}
		}

		/// <summary>
		/// Assembly variant. Reuse and assembly status choose which location quantities move.
		/// Statuses other than Inventoried or OpenWIP change nothing but are still journaled.
		/// </summary>
		public virtual void AllocateInventory(string AssemblyID, string InventoryXml,AssemblyStatus AssStatus,  bool reusePart, string UserID)
		{
			//iterate through the InventoryXml
			InventoryContainer ic;
			double qty=0;
			string locationID = Guid.Empty.ToString();

			ArrayList containers = InventoryContainer.LoadSerialization(InventoryXml);
			for (int i=0;i < containers.Count;i++)
			{
				//get inventory item qty and code from container
				ic = (InventoryContainer)containers[i];
				qty = Convert.ToDouble(ic.Quantity);
			
				//get inventory item
				ArrayList alItems = this.GetInventoryItems(ic.Code);
				if(alItems.Count > 0)
				{
					//get clone
					InventoryItem origItem = m_oRDA.GetInventoryItem(((InventoryItem)alItems[0]).ItemID);

					//only allocate perpetual parts.
					if(origItem.Perpetual)
					{
						//get actual
						InventoryItem newItem = m_oRDA.GetInventoryItem(((InventoryItem)alItems[0]).ItemID);

						// Only the location is changed here. Item-level totals are left as read,
						// unlike the line item overload above.
						ItemLocation loc = null;
						if (newItem.ItemLocations.Count>0)
						{
							loc = newItem.ItemLocations[0];
						}
					
						//set default location if available. 
						foreach (ItemLocation itemLoc in newItem.ItemLocations)
						{
							if (itemLoc.DefaultLocation)
							{
								loc = itemLoc;
								break;
							}
						}
					
						//do item location
						if (loc != null)
						{
							// A reused part goes back into stock, so on-hand rises instead of
							// available falling.
							if(reusePart)
							{
								if(AssStatus == AssemblyStatus.Inventoried)
								{
									loc.QuantityOnHand += qty;
									loc.CommittedQuantity += qty;
								}
								else if(AssStatus == AssemblyStatus.OpenWIP)
								{
									//Assembly sits in WIP area and verifies that no more parts are need.  Then inventories.  Reuse is checked and 
									//parts are released for reuse.  logic taken from PartDetailsForm.cs
									loc.WIPQuantity -= qty;
									loc.CommittedQuantity += qty;
								}
							}
							else
							{				
								// A new part is taken from available stock and committed.
								if(AssStatus == AssemblyStatus.Inventoried)
								{
									//Note: Do not touch OnHandQty when user Add To Stock And WIP
									loc.AvailableQuantity -= qty;
									loc.CommittedQuantity += qty;
								}
								else if(AssStatus == AssemblyStatus.OpenWIP)
								{
									//Assembly sits in WIP area and verifies that no more parts are need.  Then inventories.  Reuse is checked and 
									//parts are released for reuse.  logic taken from PartDetailsForm.cs
									loc.WIPQuantity -= qty;

									// OpenWIP without reuse takes the part out of WIP, on-hand and
									// available, and commits it. For example, with qty 3, WIP 5,
									// on-hand 10, available 8 and committed 1, the result is 2, 7,
									// 5 and 4.
									loc.QuantityOnHand -= qty;
									loc.AvailableQuantity -= qty;

									loc.CommittedQuantity += qty;	//committing all parts related to the WO
								}
							}
							locationID = loc.BranchID;
						}

						//save item
						SaveInventoryItem(origItem, newItem, AssemblyID, Guid.Empty.ToString(), locationID, false, true, "Rework",UserID);
					}
				}
			}
		}

		/// <summary>
		/// Inventory the Parts
		/// </summary>
		/// <param name="LineItemID"></param>
		/// <param name="InventoryXml"></param>
		public virtual void RelieveInventory(string LineItemID, string InventoryXml)
		{
			//iterate through the InventoryXml
			InventoryContainer ic;
			InventoryItem origItem;

			ArrayList containers = InventoryContainer.LoadSerialization(InventoryXml);
			for (int i=0;i< containers.Count;i++)
			{
				ic = (InventoryContainer)containers[i];

				//get inventory item
				ArrayList alItems = m_oRDA.GetInventoryItems(ic.Code);
				// An unknown code is recorded in the audit log instead of failing the batch.
				if (alItems.Count==0)
				{
					//create an audit entry for not found.
					m_oRDA.AddAuditEntry("Could not find item " + ic.Code + ".  Should have relieved " + ic.Quantity + " for LineItemID " + LineItemID.ToString() + ".",m_eTransactionSource);
				}
				else
				{
					//foreach InventoryItem that is returned: 
					//only concerned about ItemID.
					foreach (InventoryItem ii in alItems)
					{
						// A failure on one item is written to the audit log, and the loop
						// continues with the next item and container.
						try
						{
							//stored procedure messed up because of reserved word on id.
							ic.ID = ii.ItemID;

							//find item locations
							ItemLocation itemLoc = new ItemLocation(m_oSchedulerConfig.UseFENMEROSchema);
							ItemLocationList locations = GetItemLocation(ic.ID);

							// With no location rows, a location is built from the item totals, so
							// BranchID stays at its default.
							if (locations.Count == 0)
							{
								itemLoc.ItemMasterID = ic.ID;
								itemLoc.QuantityAllocated = ii.AllocatedQuantity;
								itemLoc.QuantityOnHand = ii.OnHandQuantity;
								itemLoc.QuantityOnOrdered = ii.OrderedQuantity;
							}
							else
							{
								// Only the first location is relieved, even when the item has
								// several.
								itemLoc = locations[0];
							}

							//update application table ApplicationLineItemParts.
							m_oRDA.RelieveInventory(LineItemID, ic, itemLoc);

							//for journaling, get copy after the update
							origItem = GetInventoryItem(ic.ID);
							ItemLocation origLoc = GetItemLocation(itemLoc.ItemMasterID,itemLoc.BranchID);

							ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
							transaction.TransactionSource = m_eTransactionSource;
							//run comparison
							transaction.RunCompare(ii,origItem,itemLoc,origLoc);

							//New call to save Transaction
							m_oRDA.SaveTransaction(transaction);
						}
						catch(Exception ex)
						{
							//create an audit entry 
							m_oRDA.AddAuditEntry(ex.Message,m_eTransactionSource);
						}
					}
				}
			}
		}
		/// <summary>
		/// Generates the Usage DataSet for an Item.  Holds both Sales and Purchase Usage.
		/// The two tables are Table0 and Table1
		/// </summary>
		/// <param name="ItemID"></param>
		/// <returns></returns>
		public virtual DataSet GenerateUsageDataSet(string ItemID)
		{
			return DataAccess.GenerateUsageDataSet(ItemID);
		}
		public virtual DataSet GenerateUsageDataSet(string ItemID, string BranchID, ChartTypes type)
		{
			return DataAccess.GenerateUsageDataSet(ItemID,BranchID,type);
		}

		/// <summary>
		/// Get all inventory item groups + count of items
		/// </summary>
		/// <returns></returns>
		public ArrayList GetAllInventoryItemGroupsInfoWithItemCount()
		{
			return m_oRDA.GetAllInventoryItemGroupsInfoWithItemCount();
		}

		public void DeleteInventoryItemGroup(string GroupID)
		{
			m_oRDA.DeleteInventoryItemGroup(GroupID);
		}

		public void DeleteInventoryItemGroupAndMoveItemsToNewGroup(string DeleteGroupID, string ReplaceGroupID)
		{
			m_oRDA.DeleteInventoryItemGroupAndMoveItemsToNewGroup(DeleteGroupID,ReplaceGroupID);
		}

		public virtual VendorTermsList GetAllVendorTermsComboBox()
		{
			return DataAccess.GetAllVendorTermsComboBox();
		}

		public virtual ArrayList GetAllVendorTerms()
		{
			return DataAccess.GetAllVendorTerms();
		}

		public virtual void SaveVendorTerms(VendorTerms Term)
		{
			DataAccess.SaveVendorTerms(Term);
		}

		public virtual void DeleteVendorTerms(string VendorTermsID)
		{
			DataAccess.DeleteVendorTerms(VendorTermsID);
		}
		
		/// <summary>
		/// The empty Guid for GroupID and BranchID leaves the group and branch unfiltered.
		/// </summary>
		public virtual bool GenerateReportInventoryWIPXml(ref string Path,int ResolutionWidth,int ResolutionHeight)
		{
			return GenerateReportInventoryWIPXml(ref Path,ResolutionWidth,ResolutionHeight,Guid.Empty.ToString(),Guid.Empty.ToString());
		}

		/// <summary>
		/// Writes one WO element per run of consecutive rows with the same WorkOrderNumber. The
		/// rows must arrive sorted by that number, or one work order is split into several
		/// elements. Returns false and writes no file when there are no rows.
		/// </summary>
		public virtual bool GenerateReportInventoryWIPXml(ref string Path,int ResolutionWidth,int ResolutionHeight,string GroupID,string BranchID)
		{
			DataTable dt = DataAccess.GenerateReportInventoryWIP(GroupID,BranchID);
			
			bool isGenerated = false;
			if (dt.Rows.Count !=0) 
			{
				isGenerated = true;
			}
			if(isGenerated)
			{
				// A null encoding makes the writer emit UTF-8. Any existing file at Path is
				// overwritten.
				XmlTextWriter writer = new XmlTextWriter(Path, null);
				try
				{
				writer.Formatting = Formatting.Indented;
				// Write the Root Element
				writer.WriteStartElement("WOs", null);

				for(int i=0;i<dt.Rows.Count;i++)
				{
					// The first row always opens a WO element with its header, Image and Items.
					if(i==0)
					{
						writer.WriteStartElement("WO", null);

						writer.WriteStartElement("WONumber", null);
						writer.WriteString(Convert.ToString(dt.Rows[i]["WorkOrderNumber"]));
						writer.WriteEndElement();

						writer.WriteStartElement("WODescription", null);
						writer.WriteString(Convert.ToString(dt.Rows[i]["Description"]));
						writer.WriteEndElement();

						writer.WriteStartElement("Image", null);
						// Image is written empty when the row has no line item.
						if (dt.Rows[i]["LineItemID"] != System.DBNull.Value)
						{
							string lineItemID = Convert.ToString(dt.Rows[i]["LineItemID"]);
							writer.WriteString(DataAccess.GetImageForWorkOrder(lineItemID,ResolutionWidth,ResolutionHeight));
						}
						writer.WriteEndElement();

						writer.WriteStartElement("Items", null);
					}
					else
					{
						// A new WO element opens only when the number differs from the previous
						// row.
						if(!Convert.ToString(dt.Rows[i]["WorkOrderNumber"]).Equals(Convert.ToString(dt.Rows[i-1]["WorkOrderNumber"])))
						{
							writer.WriteStartElement("WO", null);

							writer.WriteStartElement("WONumber", null);
							writer.WriteString(Convert.ToString(dt.Rows[i]["WorkOrderNumber"]));
							writer.WriteEndElement();

							writer.WriteStartElement("WODescription", null);
							writer.WriteString(Convert.ToString(dt.Rows[i]["Description"]));
							writer.WriteEndElement();

							writer.WriteStartElement("Image", null);
							if (dt.Rows[i]["LineItemID"] != System.DBNull.Value)
							{
								string lineItemID = Convert.ToString(dt.Rows[i]["LineItemID"]);
								writer.WriteString(DataAccess.GetImageForWorkOrder(lineItemID,ResolutionWidth,ResolutionHeight));
							}
							writer.WriteEndElement();

							writer.WriteStartElement("Items", null);
						}
					}

					writer.WriteStartElement("Item", null);

					writer.WriteStartElement("Code", null);
					writer.WriteString(Convert.ToString(dt.Rows[i]["Code"]));
					writer.WriteEndElement();

					writer.WriteStartElement("QuantityWIPTiedToWO", null);
					// PartValue is rounded to two decimals. For example, 12.345 becomes 12.34
					// under the default banker's rounding.
					writer.WriteString(Convert.ToString(Math.Round(System.Convert.ToDecimal(dt.Rows[i]["PartValue"]), 2)));
					writer.WriteEndElement();

					writer.WriteStartElement("QuantityWIP", null);
					writer.WriteString(Convert.ToString(dt.Rows[i]["WIPQuantity"]));
					writer.WriteEndElement();

					writer.WriteStartElement("BranchName", null);
					writer.WriteString(Convert.ToString(dt.Rows[i]["Name"]));
					writer.WriteEndElement();

					writer.WriteEndElement();

					// The Items and WO elements close when the next row belongs to another work
					// order. The last group is closed after the loop.
					if(i < dt.Rows.Count - 1)
					{
						if(!Convert.ToString(dt.Rows[i]["WorkOrderNumber"]).Equals(Convert.ToString(dt.Rows[i+1]["WorkOrderNumber"])))
						{
							writer.WriteEndElement();
							writer.WriteEndElement();
						}
					}
				}
				// Ends the "Items" root element
				writer.WriteEndElement();
				// Ends the "WO" root element
				writer.WriteEndElement();
				// Ends the "WOs" root element
				writer.WriteEndElement();


				// Close the XmlTextWriter
				writer.Flush();
				}
				finally
				{
					writer.Close();
				}
			}
			return isGenerated;
		}
		
		/// <summary>
		/// The empty Guid for GroupID and BranchID leaves the group and branch unfiltered. status
		/// is passed to the data layer unchanged.
		/// </summary>
		public virtual bool GenerateReportInventoryCommittedXml(ref string Path,byte status,int ResolutionWidth,int ResolutionHeight)
		{
			return GenerateReportInventoryCommittedXml(ref Path, status, ResolutionWidth, ResolutionHeight,Guid.Empty.ToString(),Guid.Empty.ToString());
		}

		/// <summary>
		/// Same grouping rules as the WIP report: rows sorted by WorkOrderNumber, and no file is
		/// written when the table is empty.
		/// </summary>
		public virtual bool GenerateReportInventoryCommittedXml(ref string Path,byte status,int ResolutionWidth,int ResolutionHeight,string GroupID,string BranchID)
		{
			DataTable dt = DataAccess.GenerateReportInventoryCommitted(status,GroupID, BranchID);
			
			bool isGenerated = false;
			if (dt.Rows.Count !=0) 
			{
				isGenerated = true;
			}

			if(isGenerated)
			{
				XmlTextWriter writer = new XmlTextWriter(Path, null);
				try
				{
				writer.Formatting = Formatting.Indented;
				// Write the Root Element
				writer.WriteStartElement("WOs", null);

				for(int i=0;i<dt.Rows.Count;i++)
				{
					if(i==0)
					{
						writer.WriteStartElement("WO", null);

						writer.WriteStartElement("WONumber", null);
						writer.WriteString(Convert.ToString(dt.Rows[i]["WorkOrderNumber"]));
						writer.WriteEndElement();

						writer.WriteStartElement("WODescription", null);
						writer.WriteString(Convert.ToString(dt.Rows[i]["Description"]));
						writer.WriteEndElement();
					
						writer.WriteStartElement("Image", null);
						if (dt.Rows[i]["LineItemID"] != System.DBNull.Value)
						{
							string lineItemID = Convert.ToString(dt.Rows[i]["LineItemID"]);
							writer.WriteString(DataAccess.GetImageForWorkOrder(lineItemID,ResolutionWidth,ResolutionHeight));
						}
						writer.WriteEndElement();

						writer.WriteStartElement("Items", null);
					}
					else
					{
						if(!Convert.ToString(dt.Rows[i]["WorkOrderNumber"]).Equals(Convert.ToString(dt.Rows[i-1]["WorkOrderNumber"])))
						{
							writer.WriteStartElement("WO", null);

							writer.WriteStartElement("WONumber", null);
							writer.WriteString(Convert.ToString(dt.Rows[i]["WorkOrderNumber"]));
							writer.WriteEndElement();

							writer.WriteStartElement("WODescription", null);
							writer.WriteString(Convert.ToString(dt.Rows[i]["Description"]));
							writer.WriteEndElement();
						
							writer.WriteStartElement("Image", null);
							if (dt.Rows[i]["LineItemID"] != System.DBNull.Value)
							{
								string lineItemID = Convert.ToString(dt.Rows[i]["LineItemID"]);
								writer.WriteString(DataAccess.GetImageForWorkOrder(lineItemID,ResolutionWidth,ResolutionHeight));
							}
							writer.WriteEndElement();

							writer.WriteStartElement("Items", null);
						}
					}

					writer.WriteStartElement("Item", null);

					writer.WriteStartElement("Code", null);
					writer.WriteString(Convert.ToString(dt.Rows[i]["Code"]));
					writer.WriteEndElement();

					writer.WriteStartElement("QuantityCommitedTiedWO", null);
					// Rounded to two decimals, as in the WIP report.
					writer.WriteString(Convert.ToString(Math.Round(System.Convert.ToDecimal(dt.Rows[i]["PartValue"]), 2)));
					writer.WriteEndElement();

					writer.WriteStartElement("QuantityCommitted", null);
					// The column name is spelled CommitedQuantity and must match the data layer's
					// result.
					writer.WriteString(Convert.ToString(dt.Rows[i]["CommitedQuantity"]));
					writer.WriteEndElement();

					writer.WriteStartElement("BranchName", null);
					writer.WriteString(Convert.ToString(dt.Rows[i]["Name"]));
					writer.WriteEndElement();

					writer.WriteEndElement();

					// Closes Items and WO when the next row belongs to another work order.
					if(i < dt.Rows.Count - 1)
					{
						if(!Convert.ToString(dt.Rows[i]["WorkOrderNumber"]).Equals(Convert.ToString(dt.Rows[i+1]["WorkOrderNumber"])))
						{
							writer.WriteEndElement();
							writer.WriteEndElement();
						}
					}
				}
				// Ends the "Items" root element
				writer.WriteEndElement();
				// Ends the "WO" root element
				writer.WriteEndElement();
				// Ends the "WOs" root element
				writer.WriteEndElement();


				// Close the XmlTextWriter
				writer.Flush();
				}
				finally
				{
					writer.Close();
				}
			}
			return isGenerated;
		}

		#region Container for Inventory Mgt.

		public virtual ArrayList GetAllContainers()
		{
			return DataAccess.GetAllContainers();
		}

		public virtual bool SaveContainer(Container container)
		{
			return DataAccess.SaveContainer(container);
		}

		public virtual bool SaveContainer(Container container, bool isDoCircularChecking)
		{
			return DataAccess.SaveContainer(container, isDoCircularChecking);
		}

		public ArrayList GetChildContainer(string ParentContainerID)
		{
			return DataAccess.GetChildContainer(ParentContainerID);
		}

		public void UpdateContainerItemID(string fromOrgParentContainerID, string fromOrgChildContainerID, string fromOrgChildContainerCode, string toContainerID)
		{
			DataAccess.UpdateContainerItemID(fromOrgParentContainerID, fromOrgChildContainerID, fromOrgChildContainerCode, toContainerID);
		}

		public virtual bool DeleteContainer(string containerID)
		{		
			return DataAccess.DeleteContainer(containerID);
		}

		public Container GetContainerByCode(string containerCode)
		{
			return DataAccess.GetContainerByCode(containerCode);
		}

		#endregion

		#region Inventory Transfer

		public virtual int GetNextInventoryTransferNumber()
		{
			return DataAccess.GetNextInventoryTransferNumber();
		}

		public virtual DataTable GetInventoryTransfer(string inventoryTransferID)
		{
			return DataAccess.GetInventoryTransfer(inventoryTransferID);
		}

		public virtual DataTable  GetItemTransfers(string inventoryTransferID)
		{
			return DataAccess.GetItemTransfer(inventoryTransferID);
		}

		public virtual DataTable SearchForInventoryTransfer(InventoryTransferSearchData data)
		{
			return DataAccess.SearchForInventoryTransfer(data);
		}

		public virtual void SaveInventoryTransfer(InventoryTransferData data)
		{
			DataAccess.SaveInventoryTransfer(data);
		}

		public virtual void DeleteItemTransfer(string inventoryTransferID, ItemTransferData itemTransferData)
		{
			DataAccess.DeleteItemTransfer(inventoryTransferID, itemTransferData);
		}

		public virtual void SaveItemTransfer(string inventoryTransferID, ItemTransferData itemTransferData)
		{
			DataAccess.SaveItemTransfer(inventoryTransferID, itemTransferData);
		}

		public virtual BranchList GetAllLocation(bool parentBranch)
		{
			return DataAccess.GetAllLocation(parentBranch);
		}

		public virtual BranchList GetAllLocation(string branchID)
		{
			return DataAccess.GetAllLocation(branchID);
		}

		public virtual DataTable GetInventoryTransferByNumber(string inventoryTransferNumber)
		{
			return DataAccess.GetInventoryTransferByNumber(inventoryTransferNumber);
		}

		public virtual DataTable GetPartForInventoryTransfer(string locationID, string partCode)
		{
			return DataAccess.GetPartForInventoryTransfer(locationID, partCode);
		}

		public virtual DataTable VerifyLocation(string locationName)
		{
			return DataAccess.VerifyLocation(locationName);
		}

		public virtual DataTable VerifyContainer(string containerCode)
		{
			return DataAccess.VerifyContainer(containerCode);
		}

		public virtual DataTable GetInventoryTransferForPrinting(string inventoryTransferID)
		{
			return DataAccess.GetInventoryTransferForPrinting(inventoryTransferID);
		}

		#endregion

		#region QxD Operations

		public bool IsPartCodeExist(string partCode)
		{
			return DataAccess.IsPartCodeExist(partCode);
		}

		public bool IsPartCodeDeleted(string partCode)
		{
			return DataAccess.IsPartCodeDeleted(partCode);
		}

		public clsLaborCosting GetLaborCosting(string ItemMasterID)
		{
			return DataAccess.GetLaborCosting(ItemMasterID);
		}

		public void SaveLaborCosting(clsLaborCosting pLaborCosting, string ItemMasterID)
		{
			DataAccess.SaveLaborCosting(pLaborCosting, ItemMasterID);
		}

		public DataTable GetRouteCode()
		{
			return DataAccess.GetRouteCode();
		}

		public DataTable GetPart2Operations(string RouteCode)
		{
			return DataAccess.GetPart2Operations(RouteCode);
		}

		public void SavePart2Operations(DataTable pDS, string ItemID)
		{
			DataAccess.SavePart2Operations(pDS, ItemID);
		}

		public DataTable GetItemMasterToOperations(string ItemID)
		{
			return DataAccess.GetItemMasterToOperations(ItemID);
		}

		public void DeleteItemMasterToOperations(string ItemID)
		{
			DataAccess.DeleteItemMasterToOperations(ItemID);
		}

		#endregion

		#region FOB

		public FreeOnBoardList GetAllFreeOnBoard()
		{
			return DataAccess.GetAllFreeOnBoard();
		}

		public FreeOnBoardList GetAllFreeOnBoard(bool ShowEmpty)
		{
			return DataAccess.GetAllFreeOnBoard(ShowEmpty);
		}

		public bool SaveFreeOnBoard(FreeOnBoard oFreeOnBoard)
		{
			return DataAccess.SaveFreeOnBoard(oFreeOnBoard);
		}

		public bool DeleteFreeOnBoard(FreeOnBoard oFreeOnBoard)
		{
			return DataAccess.DeleteFreeOnBoard(oFreeOnBoard);
		}

		public bool IsExistFreeOnBoard(String FOBID)
		{
			return DataAccess.IsExistFreeOnBoard(FOBID);
		}

		#endregion

		#region POShipMethod

		public POShipMethodList GetAllPOShipMethod()
		{
			return DataAccess.GetAllPOShipMethod();
		}

		public bool SavePOShipMethod(POShipMethod oPOShipMethod)
		{
			return DataAccess.SavePOShipMethod(oPOShipMethod);
		}

		public bool DeletePOShipMethod(POShipMethod oPOShipMethod)
		{
			return DataAccess.DeletePOShipMethod(oPOShipMethod);
		}

		#endregion

		public DateTime GetDateAndTime()
		{
			return DataAccess.GetDateAndTime();
		}

		#region ContainerType
		public virtual ContainerTypeList GetAllContainerType()
		{
			return DataAccess.GetAllContainerType();
		}
		#endregion

		#region Parent
		public virtual ParentList GetAllParent()
		{
			return DataAccess.GetAllParent();
		}
		#endregion

		#region SaveContainerType
		public virtual void SaveContainerType(ContainerType containertype)
		{
			DataAccess.SaveContainerType(containertype);
		}
		#endregion

		#region DeleteContainerType
		public virtual void DeleteContainerType(string containertypeID)
		{
			DataAccess.DeleteContainerType(containertypeID);
		}
		#endregion	

		#region GetContainerList
		public ContainerList GetContainerList(string usedContainer, bool flagExist)
		{
			return DataAccess.GetContainerList(usedContainer, flagExist);
		}

		public ContainerList GetContainerList(string usedContainer, bool flagExist, bool isActiveOnly)
		{
			return DataAccess.GetContainerList(usedContainer, flagExist, isActiveOnly);
		}

		#endregion

		#region Save Container To Item
		public void SaveContainerToItem(string ItemID, string ContainerID, Int32 Type, double QtyOnHand, string LocationID)
		{
			DataAccess.SaveContainerToItem(ItemID, ContainerID, Type, QtyOnHand, LocationID);
		}
		#endregion

		#region GetAllItemContainers
		public void GetAllContainers(ref ContainerList pContainerList, string itemID)
		{
			DataAccess.GetAllContainers(ref pContainerList, itemID);
		}
		#endregion

		#region GetAllContainersToItems 9/18/2004
		public void GetAllContainersToItems(ref ContainerList pContainerList, string itemID)
		{
			DataAccess.GetAllContainersToItems(ref pContainerList, itemID);
		}
		#endregion

		#region DeleteContainerItem
		public void DeleteContainerItem(string ContainerID, string ItemID, string LocationID)
		{
			DataAccess.DeleteContainerItem(ContainerID, ItemID, LocationID);
		}
		public void DeleteContainerItem(string ContainerID, string ItemID, string LocationID, bool Remove)
		{
			DataAccess.DeleteContainerItem(ContainerID, ItemID, LocationID, Remove);
		}

		public void DeleteContainerItem(string ContainerID, string ItemID, string LocationID, bool Remove, string sLocation)
		{
			DataAccess.DeleteContainerItem(ContainerID, ItemID, LocationID, Remove, sLocation);
		}

		#endregion
		
		public InventoryItem GetInventoryItem(string ItemID, bool bContainer)
		{
			return DataAccess.GetInventoryItem(ItemID, bContainer);
		}

		public void UpdateAddContainerToItems(InventoryItem NewItem, string LocationID, Container Cont)
		{
			DataAccess.UpdateAddContainerToItems(NewItem, LocationID, Cont);
		}

		public void UpdateAddContainerToItems(ItemContainer NewItemContainer)
		{
			DataAccess.UpdateAddContainerToItems(NewItemContainer);
		}

		public void GetItemContainers(ref ArrayList alItemContainer, string ContainerID)
		{
			DataAccess.GetItemContainers(ref alItemContainer, ContainerID);
		}

		public void SaveItemContainer(ArrayList alItemContainer, string ContainerID)
		{
			DataAccess.SaveItemContainer(alItemContainer, ContainerID);
		}

		public void SaveItemContainer(ArrayList alItemContainer, string ContainerID, string sLocation)
		{
			DataAccess.SaveItemContainer(alItemContainer, ContainerID, sLocation);
		}

		public InventoryItem GetInventoryItemByCode(string ItemCode)
		{
			return DataAccess.GetInventoryItemByCode(ItemCode);
		}

		/// <summary>
		/// Get the Name of a Location or a Container
		/// </summary>
		/// <param name="Name"></param>
		/// <param name="isLocation"></param>
		/// <returns></returns>
		public string GetLocationOrContainer(string Name, bool isLocation, bool flag)
		{
			return DataAccess.GetLocationOrContainer(Name, isLocation, flag);
		}

		/// <summary>
		/// Get InventoryItem
		/// </summary>
		/// <param name="ItemCode"></param>
		/// <param name="ID"></param>
		/// <param name="isLocation"></param>
		/// <returns></returns>
		public InventoryItem GetInventoryItem(string ItemCode, string ID, bool isLocation, string ToID)
		{
			return DataAccess.GetInventoryItem(ItemCode, ID, isLocation, ToID);
		}

		public string GetParentBranchID(string ID, bool isLocation)
		{
			return DataAccess.GetParentBranchID(ID, isLocation);
		}

		public void SaveContainerTransaction(ContainerTransaction pTransaction)
		{
			DataAccess.SaveContainerTransaction(pTransaction);
		}

		public ArrayList GetAssembly(string AssemblySequenceIDs, string ContainerID, bool flagExist, bool flagContainer, bool flagScan)
		{
			return DataAccess.GetAssembly(AssemblySequenceIDs, ContainerID, flagExist, flagContainer, flagScan);
		}

		public ArrayList GetWorkorder(string WorkorderIDs, string ContainerID, bool flagExist, bool flagContainer, bool flagScan)
		{
			return DataAccess.GetWorkorder(WorkorderIDs, ContainerID, flagExist, flagContainer, flagScan);
		}

		public ArrayList GetAllItemContainers(string ContainerID)
		{
			return DataAccess.GetAllItemContainers(ContainerID);
		}

		#region GetContainer
		public Container GetContainer(string ContainerID)
		{
			return DataAccess.GetContainer(ContainerID);
		}

		public Container GetContainer(string ContainerID, bool isCalculateTotalQtyOnHandOfContainer)
		{
			return DataAccess.GetContainer(ContainerID, isCalculateTotalQtyOnHandOfContainer);
		}
		#endregion

		public ArrayList GetContainerTransaction(string ContainerID, string order)
		{
			return DataAccess.GetContainerTransaction(ContainerID, order);
		}

		#region UpdateParentContainer
		public void UpdateParentContainer(Container pContainer)
		{
			DataAccess.UpdateParentContainer(pContainer);
		}
		#endregion

		public ArrayList SearchAssemblyWO(string strLike, string IDs, string ContainerID,
			ItemTypeInventoryTransfer Type, bool Exist)
		{
			return DataAccess.SearchAssemblyWO(strLike, IDs, ContainerID, Type, Exist);
		}

		public Branch GetParentBranchByName(string BranchName, bool isLocation)
		{
			return DataAccess.GetParentBranchByName(BranchName, isLocation);
		}

		public ArrayList GetContainerToItem(string ContainerID, string ItemID)
		{
			return DataAccess.GetContainerToItem(ContainerID, ItemID);
		}

		public Branch GetParentBranch(string ParentBranchID, bool isLocation)
		{
			return DataAccess.GetParentBranch(ParentBranchID, isLocation);
		}

		#region GetAllReason
		public ArrayList  GetAllReason()
		{
			return DataAccess.GetAllReason();
		}
		#endregion


		public ArrayList GetCostHistory(DateTime StartDate, DateTime EndDate, string ItemID)
		{
			return DataAccess.GetCostHistory(StartDate, EndDate, ItemID);
		}


		public ArrayList GetInventoryForDelayedPO(string BranchID, 
			string GroupID, string Category, string ProductCode, string vendorID, string planner, string Class, string Type, 
			InventoryMethods stockType, DateTime dateFrom, DateTime dateTo)
		{
			return DataAccess.GetInventoryForDelayedPO(BranchID, 
				GroupID, Category, ProductCode, vendorID, planner, Class, Type, 
				stockType, dateFrom, dateTo);
		}

		public Branch GetLocationBasedOnCode(string Code)
		{
			return DataAccess.GetLocationBasedOnCode(Code);
		}

		public ArrayList GetChildContainerItems(string ParentContainerID, bool isContainerTo, bool isIncludedChildContent)
		{
			return DataAccess.GetChildContainerItems(ParentContainerID, isContainerTo, isIncludedChildContent);
		}

		/// <summary>
		/// Resets Scrap Quantity to zero across all locations. Server side processing only
		/// </summary>
		public void ResetAllScrapQuantity()
		{
			string sSql = "SELECT     ID FROM         ItemMaster " +
				"WHERE     (ID NOT IN " +
				"(SELECT     ID FROM          ITEMMASTER " +
				"WHERE      isDeleted = 1))";

			DataTable oTable = DataAccess.ExecuteRecord(sSql);

			if (oTable.Rows.Count >0)
			{
				foreach(DataRow oRow in oTable.Rows)
				{ 
					InventoryItem originalItem = this.GetInventoryItem(Convert.ToString(oRow["ID"]));
                    InventoryItem modifiedItem = (InventoryItem) originalItem.Clone();

					// Saves once per location. Each save compares the untouched original with the
					// clone so far, scoped by that location's branch.
					foreach (ItemLocation oItemLocation in modifiedItem.ItemLocations)
					{
						oItemLocation.ScrapQuantity = 0.0;
					
						this.SaveInventoryItem(originalItem, modifiedItem, oItemLocation.BranchID);				
					}				
				}
			}
		}

		/// <summary>
		/// Resets Scrap Quantity 
		/// </summary>
		/// <param name="alItem"></param>
		public void ResetScrapQuantity(ArrayList alItem)
		{
			if(alItem.Count > 0)
			{
				for(int iIndex = 0; iIndex < alItem.Count; iIndex++)
				{
					InventoryItem originalItem = this.GetInventoryItem(((InventoryItem)alItem[iIndex]).ItemID);
                    InventoryItem modifiedItem = (InventoryItem) originalItem.Clone();

					foreach(ItemLocation oItemLocation in modifiedItem.ItemLocations)
					{
						oItemLocation.ScrapQuantity = 0.0;
					
						this.SaveInventoryItem(originalItem, modifiedItem, oItemLocation.BranchID);				
					}				
				}
			}
		}

		public bool IsExcludedDate(DateTime pDate)
		{
			return DataAccess.IsExcludedDate(pDate);
		}

		public VendorList GetAllVendors()
		{
			return DataAccess.GetAllVendors();
		}

		public void DeleteVendorPartForItem(string itemID, string vendorID, string PartNumber)
		{
			DataAccess.DeleteVendorPartForItem(itemID, vendorID, PartNumber);
		}

		public VarianceType GetReason (string reason)
		{
			return DataAccess.GetReason (reason);
		}

		public DataTable GetExcludedDates()
		{
			return DataAccess.GetExcludedDates();
		}

		#region New SaveInventoryItem to Save Transaction
		public void SaveInventoryItemByReason(InventoryItem OriginalItem,
			InventoryItem ModifiedItem, string Reason, string locationID, string UserID, InventoryTransactionDocType docType)
		{
			ITransaction transaction = new InventoryTransaction(m_oSchedulerConfig.UseFENMEROSchema);
			transaction.TransactionSource = m_eTransactionSource;
			transaction.Reason = Reason;
			transaction.UserID = UserID;
			transaction.DocumentType = docType;

			//run the comparison to get notes
			transaction.RunCompare(OriginalItem, ModifiedItem, locationID);

			m_oRDA.SaveInventoryItem(OriginalItem, ModifiedItem, transaction);
		}
		#endregion

		#region GetAllJournalEntry With Filter Information By LocationID
		public ArrayList GetAllJournalEntries(string ItemID, string branchID, ArrayList docType)
		{
			// Fixed paging: page size 100, current page 1, and no extra filters. The paging
			// outputs are discarded.
			bool isPrevButtonActive=false;
			bool isNextButtonActive=false;
			int PageNumLoaded=0;
			DataSet orgDataSet=new DataSet();
			return m_oRDA.GetAllJournalEntries(ItemID, branchID, docType, 
				null, 100, ref PageNumLoaded, 1,orgDataSet,  ref isPrevButtonActive, ref isNextButtonActive);
		}

        public ArrayList GetAllJournalEntries(String ItemID, String branchID, ArrayList docType, Hashtable addFilterInfo, int PAGE_SIZE, ref int PageNumLoaded, int CurPage, DataSet oDataSet, ref bool isPrevButtonActive, ref bool isNextButtonActive)
		{
			return m_oRDA.GetAllJournalEntries(ItemID,branchID, docType, addFilterInfo, PAGE_SIZE, ref PageNumLoaded, CurPage, oDataSet, ref isPrevButtonActive, ref isNextButtonActive);
		}
		#endregion

		#region GetInventoryItems() with ID Key as string
		public ArrayList GetInventoryItems(ArrayList alItemID)
		{
			return m_oRDA.GetInventoryItems(alItemID);
		}
		#endregion

		public ArrayList GetAllContainerChildren(string ParentContainerID)
		{
			return m_oRDA.GetAllContainerChildren(ParentContainerID);
		}
		public void RemoveItemContainers(ArrayList alItemContainer, string sLocation)
		{
			m_oRDA.RemoveItemContainers(alItemContainer, sLocation);
		}
		public string GetPartInstructionValue(string partID, string instructionName)
		{
			return DataAccess.GetPartInstructionValue(partID,instructionName);
		}

		/// <summary>
		/// Appends the ancestors nearest first, up to the top. The empty Guid string or "0" marks
		/// the top. A cycle in the parent links would recurse without end.
		/// </summary>
		public void GetAllParentContainer(string containerID, ArrayList alParentContainer, bool isCalculateTotalQtyOnHandOfContainer)
		{
			Container pContainer = this.GetContainer(containerID, isCalculateTotalQtyOnHandOfContainer);
			if (pContainer.ParentContainerID != Guid.Empty.ToString() && pContainer.ParentContainerID != "0")
			{
				alParentContainer.Add(this.GetContainer(pContainer.ParentContainerID, isCalculateTotalQtyOnHandOfContainer));
				GetAllParentContainer(pContainer.ParentContainerID, alParentContainer, isCalculateTotalQtyOnHandOfContainer);
			}

		}

		/// <summary>
		/// to get history from a container to the top parent
		/// </summary>
		/// <param name="containerID"></param>
		/// <param name="alParentContainer"></param>
		public void GetAllParentContainer(string containerID, ArrayList alParentContainer)
		{
			this.GetAllParentContainer(containerID, alParentContainer, false);
		}

		public double GetTotalQuantityOnHandOfContainer(string containerId)
		{
			return DataAccess.GetTotalQuantityOnHandOfContainer(containerId);
		}

		#region BubbleUpContainerTransaction
		/// <summary>
		/// Writes a container transaction for each ancestor present in both the old and the new
		/// ancestor lists, except the container itself, recording its quantity, location and parent
		/// before and after.
		/// </summary>
		public void BubbleUpContainerTransaction(string containerID, string CodeName, ArrayList alOrgParentContainer, ArrayList alCurrParentContainer, string userId)
		{
			ContainerTransaction transaction;
			foreach(Container orgContainer in alOrgParentContainer)
			{
				foreach(Container currContainer in alCurrParentContainer)
				{
					if (orgContainer.ContainerID == currContainer.ContainerID && orgContainer.ContainerID != containerID)
					{
						transaction = new ContainerTransaction(m_oSchedulerConfig);
						transaction.DateCreated = this.GetDateAndTime();
						transaction.UserID = userId;
						// A fresh Guid is used as the machine ID for every transaction.
						transaction.MachineID = System.Guid.NewGuid ().ToString ();
						transaction.ContainerID = orgContainer.ContainerID;
						transaction.ContainerType = orgContainer.ContainerTypeID;
						transaction.Title = CodeName;
						transaction.Message = "";
						transaction.PrevOnHandQuantity = orgContainer.TotalQtyOnHandOfContainer;
						transaction.OnHandQuantity = currContainer.TotalQtyOnHandOfContainer;
						transaction.PrevParentBranchID = orgContainer.LocationID;
						transaction.ParentBranchID = currContainer.LocationID;
						transaction.PrevParentContainerID = orgContainer.ParentID;
						transaction.ParentContainerID = currContainer.ParentID;
						// An empty CodeName means nothing is saved.
						if (transaction.Title != "")
						{
							this.SaveContainerTransaction(transaction);
						}
						// Only the first match is handled for each original ancestor.
						break;
					}
				}
			}
		}
		#endregion

		public List<WeeklyUsage> GetOnHandQtyWeeklyUsage(string PartCode, DateTime startDate, DateTime endDate)
		{
			return DataAccess.GetOnHandQtyWeeklyUsage(PartCode, startDate, endDate);
		}

		public DateTime GetMondayDate(DateTime startDate)
		{
			return DataAccess.GetMondayDate(startDate);
		}

		public void SaveWeeklyUsage(string PartCode, string BranchID, double weeklyUsage)
		{
			DataAccess.SaveWeeklyUsage(PartCode, BranchID, weeklyUsage);
		}

		public List<WeeklyUsage> ModifyWeeklyUsageObject(List<WeeklyUsage> listWeeklyUsage, 
			DateTime startDate, DateTime endDate)
		{
			return DataAccess.ModifyWeeklyUsageObject(listWeeklyUsage, startDate, endDate);
		}

		#region Vendor Part Location Methods
		public void SaveVendorPartLocations(System.Data.DataTable dtVendorPartLocations)
		{
			DataAccess.SaveVendorPartLocations(dtVendorPartLocations);
		}

		public void SaveItemLocationDefaultVendor(ItemLocation oItemLocation)
		{
			DataAccess.SaveItemLocationDefaultVendor(oItemLocation);
		}

		public void GetVendorPartLocations(ItemLocation oItemLocation)
		{
			DataAccess.GetVendorPartLocations(oItemLocation);
		}

		public int GetVendorPartLocationLeadTime(String sItemMasterID, String sBranchID, String sVendorID, String sVendorPartNumber)
		{
			return DataAccess.GetVendorPartLocationLeadTime(sItemMasterID, sBranchID, sVendorID, sVendorPartNumber);
		}		
		#endregion
	}
}
