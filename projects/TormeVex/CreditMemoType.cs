/*
 * A Guid identifier and a name, with no behaviour.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class CreditMemoType
    {
        public Guid ID { get; set; }
        public string Name { get; set; }

    }
}
