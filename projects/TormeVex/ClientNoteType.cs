/*
 * A note type record pairing an ID and a name with a ClientNoteTypes value; the parameterless
 * constructor leaves every property at its default.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientNoteType
    {
        public ClientNoteType()
        {
        }

        public ClientNoteType(int id, string name, ClientNoteTypes noteType)
        {
            ID = id;
            Name = name;
            NoteType = noteType;
        }

        public int ID { get; set; }
        public string Name { get; set; }
        public ClientNoteTypes NoteType { get; set; }

    }
}
