/*
 * Describes one audit record from the discount manager: its ID, the action, when it happened and
 * which user did it, the discount, client and company involved, a description, and before and
 * after values as text.
 */
using System;
using TormeVex;

namespace PrineDex
{
    /// <summary>
    /// Class for handling audits done in discount manager
    /// </summary>
    public class DiscountEditorAuditLog
    {
        public int ID { get; set; }
        public AuditLogStatus Action { get; set; }
        public DateTime Timestamp { get; set; }
        public Guid UserID { get; set; }
        public Guid DiscountID { get; set; }
        public Guid ClientID { get; set; }
        public Guid CompanyID { get; set; }
        public string Description { get; set; }
        public string BeforeValue { get; set; }
        public string AfterValue { get; set; }
    }
}
