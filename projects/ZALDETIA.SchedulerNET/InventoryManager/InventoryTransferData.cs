using System;
using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Contains Inventory Transfer data, a header for ItemTransferData
    /// </summary>
    public class InventoryTransferData
    {
        /// <summary>
        /// The constructor sets every field except the two IsContainer flags, which start false by
        /// the language default.
        /// </summary>
        private int m_iInventoryTransferID;
        private int m_iInventoryTransferNumber;
        private InventoryTransferStatus m_enuStatus;
        private DateTime m_dtDateCreated;
        private int m_iBranchFrom;
        private int m_iLocationFrom;
        private int m_iBranchTo;
        private int m_iLocationTo;
        private int m_iContainer;
        private string m_sDescription;
        private bool m_bIsContainerFrom;
        private bool m_bIsContainerTo;

        //needed for load from db
        private string s_ContainerCodeTo;
        private string s_ContainerCodeFrom;


        /// <summary>
        /// Starts null rather than empty, so callers must check for null before iterating the
        /// lines.
        /// </summary>
        private List<ItemTransferData> m_aItemTransfer;

        /// <summary>
        /// Contructor - Always initilize these values
        /// </summary>
        public InventoryTransferData()
        {
            m_iInventoryTransferID = 0;
            m_iInventoryTransferNumber = 0;
            m_enuStatus = InventoryTransferStatus.New;
            // Only the date part is kept, so a new transfer carries midnight of the local day it
            // was created.
            m_dtDateCreated = DateTime.Now.Date;
            m_iBranchFrom = 0;
            m_iLocationFrom = 0;
            m_iBranchTo = 0;
            m_iLocationTo = 0;
            m_iContainer = 0;
            m_sDescription = string.Empty;
            // Left null on purpose; an empty list and no lines loaded are different states for
            // callers.
            m_aItemTransfer = null;

            // Container codes start empty rather than null so they can be shown or compared
            // without a null check.
            s_ContainerCodeTo = string.Empty;
            s_ContainerCodeFrom = string.Empty;
        }

        /// <summary>
        /// Primary Key
        /// </summary>
        public int InventoryTransferID
        {
            get { return m_iInventoryTransferID; }
            set { m_iInventoryTransferID = value; }
        }

        /// <summary>
        /// The human-readable inventory transfer ID
        /// </summary>
        public int InventoryTransferNumber
        {
            get { return m_iInventoryTransferNumber; }
            set { m_iInventoryTransferNumber = value; }
        }

        /// <summary>
        /// Status ENUM
        /// </summary>
        public InventoryTransferStatus Status
        {
            get { return m_enuStatus; }
            set { m_enuStatus = value; }
        }

        /// <summary>
        /// DateTime This Inventory Transfer Was Created
        /// </summary>
        public DateTime DateCreated
        {
            get { return m_dtDateCreated; }
            set { m_dtDateCreated = value; }
        }

        /// <summary>
        /// Branch Transfered From
        /// </summary>
        public int BranchFrom
        {
            get { return m_iBranchFrom; }
            set { m_iBranchFrom = value; }
        }

        /// <summary>
        /// Branch Transfered To
        /// </summary>
        public int BranchTo
        {
            get { return m_iBranchTo; }
            set { m_iBranchTo = value; }
        }

        /// <summary>
        /// Location Transfered From
        /// </summary>
        public int LocationFrom
        {
            get { return m_iLocationFrom; }
            set { m_iLocationFrom = value; }
        }
        /// <summary>
        /// Sub-location Transfered To
        /// </summary>
        public int? SubLocationTo { get; set; }

        /// <summary>
        /// Sub-location Transfered From
        /// </summary>
        public int? SubLocationFrom { get; set; }

        /// <summary>
        /// Location Transfered To
        /// </summary>
        public int LocationTo
        {
            get { return m_iLocationTo; }
            set { m_iLocationTo = value; }
        }

        /// <summary>
        /// Container
        /// </summary>
        public int Container
        {
            get { return m_iContainer; }
            set { m_iContainer = value; }
        }

        /// <summary>
        /// Description of Transfer
        /// </summary>
        public string Description
        {
            get { return m_sDescription; }
            set { m_sDescription = value; }
        }

        /// <summary>
        /// List of inventory transfer lines
        /// </summary>
        public List<ItemTransferData> ItemTransfer
        {
            get { return m_aItemTransfer; }
            set { m_aItemTransfer = value; }
        }

        /// <summary>
        /// Set when the source side of the transfer is a container rather than a plain location.
        /// </summary>
        public bool IsContainerFrom
        {
            get { return m_bIsContainerFrom; }
            set { m_bIsContainerFrom = value; }
        }

        /// <summary>
        /// Set when the destination side of the transfer is a container rather than a plain
        /// location.
        /// </summary>
        public bool IsContainerTo
        {
            get { return m_bIsContainerTo; }
            set { m_bIsContainerTo = value; }
        }


        /// <summary>
        /// Filled when the transfer is loaded from the database; not set by the constructor beyond
        /// an empty string.
        /// </summary>
        public string ContainerCodeFrom
        {
            get { return s_ContainerCodeFrom; }
            set { s_ContainerCodeFrom = value; }
        }

        public string ContainerCodeTo
        {
            get { return s_ContainerCodeTo; }
            set { s_ContainerCodeTo = value; }
        }
    }
}
