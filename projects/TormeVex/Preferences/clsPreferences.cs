using System;
using System.Collections.Generic;
namespace TormeVex.Preferences
{
    public class clsPreferences
    {
        public string Name { get; set; }
        public string AnswerName { get; set; }
        public string AnswerValue { get; set; }
        public string GroupName { get; set; }
        public int BrandID { get; set; }
        public string BackendGroupName { get; set; }
        public string HeaderName { get; set; }


    }
}
