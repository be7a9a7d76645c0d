/*
 * One named attribute value of a test, tagged with its line item number.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestAttribute
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public int LineItemNumber { get; set; }

    }
}
