using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientNoteType
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public ClientNoteTypes NoteType { get; set; }

    }
}
