/*
 * A special order status held as data, which SpecialOrderStatusList searches by name, finality and
 * default type.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class SpecialOrderStatusDynamic
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public bool IsFinal { get; set; }
        public SpecialOrderTypes DefaultFor { get; set; }


    }
}
