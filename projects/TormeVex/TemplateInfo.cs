using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TemplateInfo
    {
        public clsTemplate Template { get; set; }
        public string QuoteName { get; set; }

    }
}
