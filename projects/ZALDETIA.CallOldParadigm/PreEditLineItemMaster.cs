using TormeVex.InventoryMgt;
using TormeVex.Quotation;

using TormeVex.Helpers;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// This class only used to encapsulate data that was obtained before starting
    /// a configurator edit.  After we run the configurator, this restores data that
    /// the configurator "resets" for us sake, or "Saves" data off that is complex
    /// and created by pure VB code.
    /// 
    /// Example: The OrderNumbers collection uses VB style sort route and would requrie
    /// quite a bit of work to handle correctly in C#. (I really don't even know if you
    /// can write a clsGenericCollection derrived step in C#.)
    /// 
    /// So instead we save a copy of it off, send it to PK for edit, then restore it.
    /// </summary>
    public class PreEditLineItemMaster
    {
        /// <summary>
        /// Holds a deep copy made through serialization, so later changes to the line's own list do
        /// not affect it.
        /// </summary>
        private clsOrderNumberList __OriginalOrderNumbers = null;
        private bool _askKeepPrices;
        private bool _askKeepPriceCustomer;

        /// <summary>
        /// A deep copy taken before the edit. It is handed back to the caller when the edit is
        /// cancelled or fails.
        /// </summary>
        private clsLineItemMaster _orginalLIM;
		private clsTandCBaseList __tandCBaseList = null;

        #region Constructor
        public PreEditLineItemMaster(clsLineItemMaster OriginalLIM, bool KeepDealerPrices, bool KeepCustomerPrices)
        {
            //Make a copy od the original line item master before it's modified.
            _orginalLIM = new clsLineItemMaster();
            // Serializing and reloading gives an independent copy, so the configurator cannot
            // change this snapshot.
            _orginalLIM.LoadSerialization(OriginalLIM.GetSerialization());

            //save off the order numbers that are attached. These are NOT resetta, but are 
            //simply removed and we have to restore these after a PK edit
            __OriginalOrderNumbers = new clsOrderNumberList();
            __OriginalOrderNumbers.LoadSerialization(OriginalLIM.OriginalOrderNumbers.GetSerialization());

			__tandCBaseList = new clsTandCBaseList();
			__tandCBaseList.LoadSerialization(OriginalLIM.TandCBaseList.GetSerialization());


            //keep toggles for pricing on pk edit
            _askKeepPrices = KeepDealerPrices;
            _askKeepPriceCustomer = KeepCustomerPrices;

        }

        #endregion

        #region Public Methods/Properties


        public clsOrderNumberList OriginalOrderNumbers
        {
            get
            {
                return __OriginalOrderNumbers;
            }
        }


        public clsTandCBaseList TandCBaseList
		{
			get
			{
				return __tandCBaseList;
			}
		}

		public clsLineItemMaster OriginalLIM
        {
            get
            {
                return _orginalLIM;
            }
        }
        
        /// <summary>
        /// Restore any data that PK resets.
        /// </summary>
        public void RestoreOnAcceptEdit(clsLineItemMaster UpdateLIM)
        {
            
            // The entries are appended to the lists on the updated line. Each restore is intended
            // to run once, because running it again would add the entries twice.
            foreach(clsOrderNumber oON in OriginalOrderNumbers)
                UpdateLIM.OriginalOrderNumbers.Append(oON);

			foreach (clsTandCBase tandCBase in TandCBaseList)
				UpdateLIM.TandCBaseList.Add(tandCBase);
		}

        /// <summary>
        /// The entries go back onto the live original line. OriginalLIM is only the snapshot copy.
        /// </summary>
        public void RestoreOnCancelEdit()
        {
            // This targets the snapshot returned by OriginalLIM, which is the object the caller
            // receives on cancel.
            foreach (clsOrderNumber oON in OriginalOrderNumbers)
                OriginalLIM.OriginalOrderNumbers.Append(oON);

			foreach (clsTandCBase tandCBase in TandCBaseList)
				OriginalLIM.TandCBaseList.Add(tandCBase);
		}  

        /// <summary>
        /// Get the Dealer keep price toggle
        /// </summary>
        public bool KeepPrices
        {
            get
            {
                return _askKeepPrices;
            }
        }

        /// <summary>
        /// Get the customer keep price toggle
        /// </summary>
        public bool KeepCustomerPrices
        {
            get
            {
                return _askKeepPriceCustomer;
            }
        }        
        
        #endregion



    }
}
