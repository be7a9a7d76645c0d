/*
 * Pairs an attachment's Guid with its hash code text.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AttachmentHashCode
    {
        public Guid AttachmentID { get; set; }
        public string HashCode { get; set; }


    }
}
