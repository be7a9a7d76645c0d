using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TemplateInfo
    {
        public List<TormeVex.TemplateInfo> Options { get; set; }
        public static string CompareTemplatesByQuoteName { get; set; }

        public clsTemplate Template { get; set; }
        public string QuoteName { get; set; }

    }
}
