/*
 * Holds the criteria for searching inventory transfers: transfer number, status, creation date,
 * branches, locations, container and container flags. All but one property are plain get and set.
 * Setting Status also records that a status was chosen, and SearchStatusSpecified exposes that
 * record read-only, because the enum value alone cannot show whether it was ever set.
 */
using System;

namespace ZALDETIA.InventoryManager
{
    public class InventoryTransferSearchData
    {
        private string m_sInventoryTransferNumber;
        private InventoryTransferStatus m_enuStatus;
        private DateTime m_dtDateCreated;
        private int m_iBranchFrom;
        private int m_iLocationFrom;
        private int m_iBranchTo;
        private int m_iLocationTo;
        private int m_iContainer;

        private bool m_bIsContainerFrom;
        private bool m_bIsContainerTo;

        /// <summary>
        /// Only the Status setter sets this, and nothing clears it. Once Status is assigned, even
        /// to its default value, the instance reports a status criterion for the rest of its
        /// lifetime.
        /// </summary>
        private bool m_bSearchStatusSpecified;

        /// <summary>
        /// Numeric criteria start at zero, the date at DateTime.MinValue and the number at an empty
        /// string. Status keeps the enum's default value, and SearchStatusSpecified stays false
        /// until Status is assigned.
        /// </summary>
        public InventoryTransferSearchData()
        {
            m_iBranchFrom = 0;
            m_iLocationFrom = 0;
            m_iBranchTo = 0;
            m_iLocationTo = 0;
            m_iContainer = 0;
            m_dtDateCreated = DateTime.MinValue;
            m_sInventoryTransferNumber = string.Empty;
            m_bIsContainerFrom = false;
            m_bIsContainerTo = false;
        }

        /// <summary>
        /// Inventory Transfer Number
        /// </summary>
        public string InventoryTransferNumber
        {
            // The number is held as a string here, while InventoryTransferData stores it as an
            // int.
            get { return m_sInventoryTransferNumber; }
            set { m_sInventoryTransferNumber = value; }
        }

        /// <summary>
        /// Status
        /// </summary>
        public InventoryTransferStatus Status
        {
            get { return m_enuStatus; }
            set 
            {
                m_enuStatus = value;
                m_bSearchStatusSpecified = true;
            }
        }

        /// <summary>
        /// Date Created
        /// </summary>
        public DateTime DateCreated
        {
            get { return m_dtDateCreated; }
            set { m_dtDateCreated = value; }
        }

        /// <summary>
        /// Branch From
        /// </summary>
        public int BranchFrom
        {
            get { return m_iBranchFrom; }
            set { m_iBranchFrom = value; }
        }

        /// <summary>
        /// Location From
        /// </summary>
        public int LocationFrom
        {
            get { return m_iLocationFrom; }
            set { m_iLocationFrom = value; }
        }

        /// <summary>
        /// Branch To
        /// </summary>
        public int BranchTo
        {
            get { return m_iBranchTo; }
            set { m_iBranchTo = value; }
        }

        /// <summary>
        /// Location To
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
        /// There is no setter. Only assigning Status turns this on, and only a new instance starts
        /// it at false again.
        /// </summary>
        public bool SearchStatusSpecified
        {
            get { return m_bSearchStatusSpecified; }
        }

        public bool IsContainerFrom
        {
            get { return m_bIsContainerFrom; }
            set { m_bIsContainerFrom = value; }
        }

        public bool IsContainerTo
        {
            get { return m_bIsContainerTo; }
            set { m_bIsContainerTo = value; }
        }


    }
}
