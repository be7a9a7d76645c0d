/*
 * A project configuration question with its display order, flags, type and offered answers.
 * AvailableAnswers has no setter and starts empty, so callers fill it in place.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class ProjectConfigQuestion
    {
        public List<ProjectConfigAnswer> AvailableAnswers { get; } = new List<ProjectConfigAnswer>();

        public ProjectQuestionType QuestionType { get; set; }


        public int ID { get; set; }
        public int DisplayOrder { get; set; }
        public string Display { get; set; }
        public bool ReadOnly { get; set; }
        public int BusinessSegment { get; set; }
        public bool Required { get; set; }
        public bool Deleted { get; set; }

    }
}
