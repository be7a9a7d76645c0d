/*
 * Holds one queued fax entry: the payload bytes and a zipped flag, its type, source and status,
 * the queue, send and hold dates, a try count, parent references, numbers and addresses, a header,
 * and a list of secondary entries. It has no logic.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class FaxQueueData
    {
        public string FileAndPath { get; set; }
        public string EmailBody { get; set; }
        /// <summary>
        /// Starts as an empty list, so callers can add entries without first checking for null.
        /// </summary>
        public FaxQueueSecondaryList FaxQueueSecondaryList { get; set; } = new FaxQueueSecondaryList();

        public Guid ID { get; set; }
        public byte[] FaxData { get; set; }
        public bool FaxDataIsZipped { get; set; }
        public FaxDataTypes FaxDataType { get; set; }
        public FaxDataSources FaxDataSource { get; set; }
        public FaxStatuses FaxStatus { get; set; }
        public DateTime QueueDate { get; set; }
        public Guid SubmitterUserID { get; set; }
        public int TryCount { get; set; }
        public Guid ParentID { get; set; }
        public int ParentIntID { get; set; }
        public FaxDataParentIDTypes FaxDataParentIDType { get; set; }
        /// <summary>
        /// SentDate and HoldDate are DateTime.MinValue until they are set.
        /// </summary>
        public DateTime SentDate { get; set; }
        public string ErrorMessage { get; set; }
        public string IntegrationID { get; set; }
        public string FaxNumber { get; set; }
        public string FaxNumberFrom { get; set; }
        public string EmailAddressFrom { get; set; }
        public string Email { get; set; }
        public string Header { get; set; }
        public DateTime HoldDate { get; set; }

    }
}
