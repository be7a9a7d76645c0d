/*
 * Keeps a list of purchase lots, each paired with a row of a "PurchaseLots" table in a DataSet.
 * Assigning the DataSet rebuilds the list from that table, copying each row's columns into a new
 * lot. Adding a lot while a DataSet is held appends an empty row and links it to the lot.
 * SyncListAndDataSet applies each lot's pending received-quantity change and writes every field
 * back to its row. The expected order is: assign the data, create or edit lots, then sync.
 */
using System;
using System.Collections.Generic;
using System.Data;

using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Add is hidden with new, not overridden, so lots added through a List&lt;PurchaseLot&gt;
    /// reference, AddRange or Insert get no linked row and later make SyncListAndDataSet throw.
    /// </summary>
    public class PurchaseLotList : List<PurchaseLot>
    {
        #region vars and constants

        /// <summary>
        /// These names must match the DataSet schema, because the DataRow indexer throws
        /// ArgumentException for a column name it does not find.
        /// </summary>
        private const string PURCHASE_LOT_TABLE = "PurchaseLots";
        private const string PURCHASE_LOT_COL_ID = "ID";
        private const string PURCHASE_LOT_COL_ITEMID = "ItemID";
        private const string PURCHASE_LOT_COL_POID = "PurchaseOrderID";
        private const string PURCHASE_LOT_COL_REC_QTY = "ReceivedQty";
        private const string PURCHASE_LOT_COL_REC_COST = "ReceivedCost";
        private const string PURCHASE_LOT_COL_REC_DATETIME = "DateTimeReceived";
        private const string PURCHASE_LOT_COL_CUR_ONHAND_QTY = "CurrentOnHandQty";
        private const string PURCHASE_LOT_COL_CUR_AVG_COST = "CurrentAvgCost";
        private const string PURCHASE_LOT_COL_NEW_AVG_COST = "NewAvgCost";
        private const string PURCHASE_LOT_COL_LANDED_COST = "LandedCost";
        private const string PURCHASE_LOT_COL_PPG_ID = "PurchasedPartsGroupsID";
                
        /// <summary>
        /// While this is null, Add creates no rows and SyncListAndDataSet does nothing.
        /// </summary>
        private DataSet m_dsPurchaseLots = null;
        private string m_sPurchaseOrderID = null;
        #endregion
       
        #region props

        /// <summary>
        /// This dataset stores all data for purchase lots
        /// in a data table.  Can be null if none exists.
        /// </summary>
        public DataSet PurchaseLotsData
        {
            get { return m_dsPurchaseLots; }
            set 
            { 
                m_dsPurchaseLots = value;
                // The current lots are replaced only when the new DataSet contains the
                // PurchaseLots table; otherwise the list is kept as it was.
                PopulatePurchasePartsFromData();
            }
        }

        public string PurchaseOrderID
        {
            get { return m_sPurchaseOrderID; }
            set 
            { 
                m_sPurchaseOrderID = value;
                // Only lots already in the list are updated; lots added later keep whatever order
                // ID they were given.
                foreach (PurchaseLot pl in this)
                {
                    pl.PurchaseOrderID = m_sPurchaseOrderID;
                }
            }
        }

        #endregion
              
        #region methods
        /// <summary>
        /// Only these four fields are set; ReceivedQuantity, the costs and the group ID stay at
        /// zero. The lot goes through Add, so it gets a row when a DataSet is held, but that row
        /// stays empty until SyncListAndDataSet writes it.
        /// </summary>
        public PurchaseLot Create(string PurchaseOrderID,
            string ItemID,
            double CurrentOnHandQty,
            DateTime ReceptionDateTime)
        {
            PurchaseLot pl = new PurchaseLot();
            pl.PurchaseOrderID = PurchaseOrderID;
            pl.ItemID = ItemID;
            pl.OnHandQuantityAtReception = CurrentOnHandQty;
            pl.ReceivedDateTime = ReceptionDateTime;
            this.Add(pl);
            return pl;
        }
        new public void Add(PurchaseLot pl)
        {
            base.Add(pl);
            if (m_dsPurchaseLots != null)
            {
                // An empty value array leaves every column at its default value or DBNull, so the
                // row holds no lot data until the next sync.
                pl.LotDataRow = m_dsPurchaseLots.Tables[PURCHASE_LOT_TABLE].Rows.Add( new object[] {} );
            }
        }

        private void PopulatePurchasePartsFromData()
        {
            if (m_dsPurchaseLots.Tables.Contains(PURCHASE_LOT_TABLE))
            {
                // base.Add is used instead of this.Add, which would append a new row to the same
                // Rows collection being enumerated and so throw.
                this.Clear();
                foreach (DataRow dr in m_dsPurchaseLots.Tables[PURCHASE_LOT_TABLE].Rows)
                {
                    PurchaseLot pl = new PurchaseLot();                    
                    pl.LotDataRow = dr;
                    SyncRowToPurchaseLot(pl);
                    base.Add(pl);
                }
            }
        }

        /// <summary>
        /// The result is a new list holding the same lot objects, so edits to them show in this
        /// list. Matching uses ordinal string equality, and lots never given a group keep group ID
        /// 0.
        /// </summary>
        public List<PurchaseLot> FilteredList(string ItemID, int iPurchasedPartsGroupsID)
        {
            List<PurchaseLot> NewPurchasedLotList = new List<PurchaseLot>();
            foreach (PurchaseLot pl in this)
            {
                if (pl.ItemID == ItemID && pl.PurchasedPartsGroupsID == iPurchasedPartsGroupsID)
                {
                    NewPurchasedLotList.Add(pl);
                }
            }
            return NewPurchasedLotList;
        }

        /// <summary>
        /// This method syncs all Purchase Lots in the list with
        /// the dataset of purchase lots, if it exists.
        /// </summary>
        public void SyncListAndDataSet()
        {
            if (m_dsPurchaseLots != null)
            {
                foreach (PurchaseLot pl in this)
                {
                    // The change is not cleared here, so each call adds it again. For example, a
                    // quantity of 10 with a change of 2.5 is written as 12.5 on the first call and
                    // 15 on the second.
                    pl.ReceivedQuantity += pl.ReceivedQuantityChange;
                    if (pl.LotDataRow != null)
                    {
                        SyncPurchaseLotToRow(pl); ;
                    }
                    else
                    {
                        // This is reached for a lot that has no row, for example one added before
                        // the DataSet was assigned. Lots earlier in the list have already been
                        // written to their rows by then.
                        throw new Exception("Purchase lot data could not be synced");
                    }
                }
            }
        }

        private void SyncRowToPurchaseLot(PurchaseLot pl)
        {
            DataRow dr = pl.LotDataRow;
            // The ID is cast directly, with no DBNull check, so a null or non-int ID column throws
            // InvalidCastException.
            pl.ID = (int)dr[PURCHASE_LOT_COL_ID];
            // A DBNull item or order ID becomes an empty string through ToString.
            pl.ItemID = dr[PURCHASE_LOT_COL_ITEMID].ToString();
            pl.PurchaseOrderID = dr[PURCHASE_LOT_COL_POID].ToString();
            // For each null-checked column, DBNull leaves the lot's existing value, normally its
            // constructor default.
            if (dr[PURCHASE_LOT_COL_REC_COST] != System.DBNull.Value)
            {
                pl.ReceivedCost = Convert.ToDouble(dr[PURCHASE_LOT_COL_REC_COST]);
            }
            if (dr[PURCHASE_LOT_COL_REC_QTY] != System.DBNull.Value)
            {
                pl.ReceivedQuantity = Convert.ToDouble(dr[PURCHASE_LOT_COL_REC_QTY]);
            }
            if (dr[PURCHASE_LOT_COL_REC_DATETIME] != System.DBNull.Value)
            {
                // The direct cast requires the column to hold a DateTime value.
                pl.ReceivedDateTime = (DateTime)dr[PURCHASE_LOT_COL_REC_DATETIME]; ;
            }
            if (dr[PURCHASE_LOT_COL_CUR_ONHAND_QTY] != System.DBNull.Value)
            {
                pl.OnHandQuantityAtReception = Convert.ToDouble(dr[PURCHASE_LOT_COL_CUR_ONHAND_QTY]);
            }
            if (dr[PURCHASE_LOT_COL_CUR_AVG_COST] != System.DBNull.Value)
            {
                pl.PreviousAverageCost = Convert.ToDouble(dr[PURCHASE_LOT_COL_CUR_AVG_COST]);
            }
            if (dr[PURCHASE_LOT_COL_NEW_AVG_COST] != System.DBNull.Value)
            {
                pl.NewAverageCost = Convert.ToDouble(dr[PURCHASE_LOT_COL_NEW_AVG_COST]);
            }
            if (dr[PURCHASE_LOT_COL_LANDED_COST] != System.DBNull.Value)
            {
                // The value passes through double before becoming decimal, so it keeps only double
                // precision.
                pl.LandedCost = (decimal)Convert.ToDouble(dr[PURCHASE_LOT_COL_LANDED_COST]);
            }
            if (dr[PURCHASE_LOT_COL_PPG_ID] != System.DBNull.Value)
            {
                pl.PurchasedPartsGroupsID = Convert.ToInt32(dr[PURCHASE_LOT_COL_PPG_ID]);
            }
        }

        private void SyncPurchaseLotToRow(PurchaseLot pl)
        {
            DataRow dr = pl.LotDataRow;
            // An ID of zero or below is stored as DBNull, while IsNew treats only exactly 0 as
            // new.
            if (pl.ID > 0)
            {
                dr[PURCHASE_LOT_COL_ID] = pl.ID;
            }
            else
            {
                dr[PURCHASE_LOT_COL_ID] = System.DBNull.Value;
            }
            dr[PURCHASE_LOT_COL_ITEMID] = pl.ItemID;
            dr[PURCHASE_LOT_COL_POID] = pl.PurchaseOrderID;
            // Every column is overwritten, so a column that was DBNull when loaded is written back
            // as the lot's default, such as 0.
            dr[PURCHASE_LOT_COL_REC_COST] = pl.ReceivedCost;
            dr[PURCHASE_LOT_COL_REC_QTY] = pl.ReceivedQuantity;
            dr[PURCHASE_LOT_COL_REC_DATETIME] = pl.ReceivedDateTime;
            dr[PURCHASE_LOT_COL_CUR_ONHAND_QTY] = pl.OnHandQuantityAtReception;
            dr[PURCHASE_LOT_COL_CUR_AVG_COST] = pl.PreviousAverageCost;
            dr[PURCHASE_LOT_COL_NEW_AVG_COST] = pl.NewAverageCost;
            dr[PURCHASE_LOT_COL_LANDED_COST] = pl.LandedCost;
            dr[PURCHASE_LOT_COL_PPG_ID] = pl.PurchasedPartsGroupsID;
        }
        #endregion
    }

    /// <summary>
    /// Holds the values of one lot in memory, with a link to its DataSet row; nothing here writes
    /// to the row, which is left to PurchaseLotList.
    /// </summary>
    public class PurchaseLot
    {
        #region variables and properties

        // these properties are saved into a dataset as data
        private int m_iID = 0;
        private string m_sItemID = "";
        private string m_sPurchaseOrderID = "";        
        private string m_sPurchasePartGroupID = "";
        private string m_sPurchasePartID = "";
        /// <summary>
        /// A lot that never gets a reception time keeps the moment it was constructed.
        /// </summary>
        private DateTime m_dtLotCreationDate = DateTime.Now;
        private double m_fReceivedQuantity = 0;
        private double m_fReceivedCost = 0;
        private double m_fOnHandQuantityAtReception = 0;
        private double m_fPreviousAverageCost = 0;
        private double m_fNewAverageCost = 0;
        /// <summary>
        /// Set by PurchaseLotList when the lot is loaded or added with a DataSet, and required
        /// before that list can sync the lot.
        /// </summary>
        private DataRow m_drPurchaseLotRow = null;
        private double m_fOriginalReceivedQuantity = 0;
        private bool m_LoadedReceivedQuantity = false;
        private double m_fReceivedQuantityChange = 0;
        private decimal m_fLandedCost = 0;
        private int m_iPurchasedPartsGroupsID = 0;
        #endregion

        #region methods

        public PurchaseLot()
        {
        }

        #endregion

        #region properties

        public int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }
        public string ItemID
        {
            get { return m_sItemID; }
            set { m_sItemID = value; }
        }
        public string PurchaseOrderID
        {
            get { return m_sPurchaseOrderID; }
            set { m_sPurchaseOrderID = value; }
        }
        public DataRow LotDataRow
        {
            get { return m_drPurchaseLotRow; }
            set { m_drPurchaseLotRow = value; }
        }
        public bool IsNew()
        {
            // Only an ID of exactly 0 counts as new, which is the default for lots not loaded from
            // a row.
            return (m_iID == 0);
        }
        public double ReceivedQuantity
        {
            get { return m_fReceivedQuantity; }
            set { m_fReceivedQuantity = value; }
        }
        public double ReceivedCost
        {
            get { return m_fReceivedCost; }
            set { m_fReceivedCost = value; }
        }
        public System.DateTime ReceivedDateTime
        {
            get { return m_dtLotCreationDate; }
            set { m_dtLotCreationDate = value; }
        }
        /// <summary>
        /// The pending amount that SyncListAndDataSet adds to ReceivedQuantity on every call.
        /// </summary>
        public double ReceivedQuantityChange
        {
            get { return m_fReceivedQuantityChange; }
            set { m_fReceivedQuantityChange = value; }
        }
        public double OriginalReceivedQuantity
        {
            get { return m_fOriginalReceivedQuantity; }
            set { m_fOriginalReceivedQuantity = value; }
        }
        public double OnHandQuantityAtReception
        {
            get { return m_fOnHandQuantityAtReception; }
            set { m_fOnHandQuantityAtReception = value; }
        }
        public double PreviousAverageCost
        {
            get { return m_fPreviousAverageCost; }
            set { m_fPreviousAverageCost = value; }
        }
        public double NewAverageCost
        {
            get { return m_fNewAverageCost; }
            set { m_fNewAverageCost = value; }
        }
        public decimal LandedCost
        {
            get { return m_fLandedCost; }
            set { m_fLandedCost = value; }
        }
        public int PurchasedPartsGroupsID
        {
            get { return m_iPurchasedPartsGroupsID; }
            set { m_iPurchasedPartsGroupsID = value; }
        }

        #endregion
    }
}
