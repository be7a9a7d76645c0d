using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientNote
    {
        public ClientNoteType NoteType { get; set; }
        public DateTime EntryDate { get; set; }
        public Guid ID { get; set; }
        public string Note { get; set; }
        public string ExtraField1 { get; set; }

    }
}
