using System;
using System.Collections.Generic;
namespace TormeVex
{
    /// <summary>A client's note; a list of notes sorts by entry date, the order both of the server's reads take.</summary>
    public class ClientNote : IComparable<ClientNote>
    {
        public int CompareTo(ClientNote other)
        {
            return EntryDate.CompareTo(other.EntryDate);
        }

        public ClientNoteType NoteType { get; set; }
        public DateTime EntryDate { get; set; }
        public Guid ID { get; set; }
        public string Note { get; set; }
        public string ExtraField1 { get; set; }

    }
}
