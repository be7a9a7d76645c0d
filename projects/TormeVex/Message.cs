using System;

namespace TormeVex
{
    /// <summary>A message queued for a user on a machine: shown to the user, or processed in the background.</summary>
    public class Message
    {
        public Guid MessageID { get; set; }
        public Guid UserID { get; set; }
        public string MessageName { get; set; }
        public string MessageText { get; set; }
        public DateTime MessageDate { get; set; }
        public bool BackGroundProcessing { get; set; }
        public bool DisplayMessageToUser { get; set; }
        public bool ProcessingFinished { get; set; }
        public bool MessageRead { get; set; }
        public bool ErrorOccurred { get; set; }
        public string ErrorMessage { get; set; }

        /// <summary>Why the message was queued; the local messages of one reason are deleted together.</summary>
        public int ReasonCode { get; set; }
    }
}
