/*
 * Two data holders with no logic beyond their defaults. VarianceType carries an ID, a name, a
 * description and three flags: AdjustScrap, VendorFault and IsIncludedInWeeklyUsageCalc.
 * POVariance records a line number, part ID, code, ordered and default quantities, variance text,
 * purchase and stock units of measure, a conversion factor, stock and new-item flags and a status,
 * and points at a VarianceType through Variance. Both constructors start strings empty, numbers at
 * zero and flags false, except for the conversion factor.
 */
using System;
using TormeVex.Scheduling;


namespace ZALDETIA.InventoryManager
{

    public class VarianceType
    {
        private int i_VarianceTypeID;
        private string s_Name;
        private string s_Description;
        private bool b_AdjustScrap;

        /// <summary>
        /// A new instance has ID 0, an empty name and description, and every flag false, including
        /// the two auto-properties set here.
        /// </summary>
        public VarianceType()
        {
            i_VarianceTypeID = 0;
            s_Name = string.Empty;
            s_Description = string.Empty;
            b_AdjustScrap = false;
            VendorFault = false;
            IsIncludedInWeeklyUsageCalc = false;
        }

        public bool VendorFault { get; set; }

        public int VarianceTypeID
        {
            get { return i_VarianceTypeID; }
            set { i_VarianceTypeID = value; }
        }

        public string VarianceName
        {
            get { return s_Name; }
            set { s_Name = value; }
        }

        public string Description
        {
            get { return s_Description; }
            set { s_Description = value; }
        }

        public bool AdjustScrap
        {
            get { return b_AdjustScrap; }
            set { b_AdjustScrap = value; }
        }

        public bool IsIncludedInWeeklyUsageCalc { get; set; }    
    }


    public class POVariance
    {
        private String s_LineNumber;
        private int i_PurchasedPartID;
        private string s_Code;
        /// <summary>
        /// Kept as text rather than a number and started as an empty string, so any arithmetic on
        /// it needs a parse that copes with empty text.
        /// </summary>
        private string s_QtyVariance;
        private double f_QtyOrdered;
        private double f_QtyDefault;
        private VarianceType o_Variance;
        private PurchasedPartStatusEnum m_eStatus;
        private string s_PurchaseUoM;
        private string s_StockUoM;
        private double f_ConvFactor;
        private bool b_isStock;
       
        /// <summary>
        /// The constructor does not set this field, so it starts at the bool default of false.
        /// </summary>
        private bool m_isNewItem;

        /// <summary>
        /// QtyVariance and QtyOrdered are set through their properties and the rest through fields.
        /// Variance starts null, so code reading its name or flags must check for null first.
        /// </summary>
        public POVariance()
        {
            i_PurchasedPartID = 0;
            s_LineNumber = String.Empty;
            s_Code = String.Empty;
            QtyVariance = String.Empty;
            QtyOrdered = 0;
            o_Variance = null;
            f_QtyDefault = 0.00;
            m_eStatus = PurchasedPartStatusEnum.New;
            s_PurchaseUoM = String.Empty;
            s_StockUoM = string.Empty;
            // Starts at 1 rather than 0, the identity value for a scaling factor.
            f_ConvFactor = 1;
            b_isStock = false;
        }

        public string LineNumber
        {
            get { return s_LineNumber; }
            set { s_LineNumber = value; }
        }

        public int PurchasedPartID
        {
            get { return i_PurchasedPartID; }
            set { i_PurchasedPartID = value; }
        }

        public string Code
        {
            get { return s_Code; }
            set { s_Code = value; }
        }

        public string QtyVariance
        {
            get { return s_QtyVariance; }
            set { s_QtyVariance = value; }
        }

        public double QtyOrdered
        {
            get { return f_QtyOrdered; }
            set { f_QtyOrdered = value; }
        }

        public double QtyDefault
        {
            get { return f_QtyDefault; }
            set { f_QtyDefault = value; }
        }

        public VarianceType Variance
        {
            get { return o_Variance; }
            set { o_Variance = value; }
        }

        public PurchasedPartStatusEnum Status
        {
            get { return m_eStatus; }
            set { m_eStatus = value; }
        }

        public bool IsNewItem
        {
            get { return m_isNewItem; }
            set { m_isNewItem = value; }
        }

        public string PurchaseUoM
        {
            get { return s_PurchaseUoM; }
            set { s_PurchaseUoM = value; }
        }

        public string StockUoM
        {
            get { return s_StockUoM; }
            set { s_StockUoM = value; }
        }

        public double ConversionFactor
        {
            get { return f_ConvFactor; }
            set { f_ConvFactor = value; }
        }

        public bool isStock
        {
            get { return b_isStock; }
            set { b_isStock = value; }
        }
    }
}
