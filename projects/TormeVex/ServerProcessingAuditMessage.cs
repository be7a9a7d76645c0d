/*
 * One audit message: a long ID, a parent Guid, its text, a Time held as a double, and a date.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ServerProcessingAuditMessage
    {
        public long ID { get; set; }
        public Guid ParentID { get; set; }
        public string Message { get; set; }
        public double Time { get; set; }
        public DateTime ProcessDate { get; set; }

    }
}
