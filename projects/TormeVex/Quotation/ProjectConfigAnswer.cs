/*
 * An answer to a question; AnswerID may be null, leaving AnswerValue as its only answer data.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class ProjectConfigAnswer
    {
        public int QuestionID { get; set; }
        public int? AnswerID { get; set; }
        public string AnswerValue { get; set; }
        public bool Deleted { get; set; }


    }
}
