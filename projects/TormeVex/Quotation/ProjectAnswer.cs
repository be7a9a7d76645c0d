/*
 * One answer to a project question; ProjectData.GetHashCode sorts answers by QuestionID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class ProjectAnswer
    {
        public int QuestionID { get; set; }
        public string Answer { get; set; }


    }
}
