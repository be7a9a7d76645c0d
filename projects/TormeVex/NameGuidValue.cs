/*
 * Declares NameGuidValue's settable properties: a Guid ID, a name and a value.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class NameGuidValue
    {
        public Guid ID { get; set; }
        public string Name { get; set; }
        public string Value { get; set; }

    }
}
