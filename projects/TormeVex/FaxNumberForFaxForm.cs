/*
 * Holds one fax choice: a name and role, the fax number, its type and whether it is the default.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class FaxNumberForFaxForm
    {
        public string Name { get; set; }
        public string Role { get; set; }

        public string FaxNumber { get; set; }
        public FaxNumberForFaxFormType Type { get; set; }
        public bool DefaultFax { get; set; }

    }
}
