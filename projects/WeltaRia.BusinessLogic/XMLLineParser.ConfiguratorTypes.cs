using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Reads a line given as XML in the form CydeTro's charges hand it: <c>&lt;root&gt;&lt;windowset&gt;&lt;windowsetid&gt;n&lt;/windowsetid&gt;
    /// &lt;attribute name="question" value="answer"/&gt;...&lt;/windowset&gt;&lt;/root&gt;</c> (no part shows a line's
    /// attributes: they are the window set's attribute elements).
    /// </summary>
    public static class XMLLineParser
    {
        public class XMLLineAttribute
        {
            public string Name { get; set; }
            public string Value { get; set; }
        }

        public class XMLLineItem
        {
            public int WindowsetID { get; set; }
            public List<XMLLineAttribute> Attributes { get; } = new List<XMLLineAttribute>();
        }

        public static XMLLineItem ParseXMLForLine(XElement lineElem)
        {
            XElement windowset = lineElem.Element("windowset") ?? new XElement("windowset");
            var line = new XMLLineItem { WindowsetID = (int?)windowset.Element("windowsetid") ?? 0 };
            foreach (XElement attribute in windowset.Elements("attribute"))
            {
                line.Attributes.Add(new XMLLineAttribute { Name = (string)attribute.Attribute("name"), Value = (string)attribute.Attribute("value") });
            }
            return line;
        }
    }

    /// <summary>How an attribute of a line mapped onto the window group's questions.</summary>
    public enum MappingResults
    {
        Pass,
        QuestionNotFound,
        AnswerNotFound,
        NotMapped
    }

    public class AttributeMappingResult
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public MappingResults MappingResult { get; set; }

        public string GetErrorMessage()
        {
            switch (MappingResult)
            {
                case MappingResults.QuestionNotFound: return String.Format("No question {0} for the value {1}.", Name, Value);
                case MappingResults.AnswerNotFound: return String.Format("The question {0} has no answer {1}.", Name, Value);
                case MappingResults.NotMapped: return String.Format("The question {0} was not given.", Name);
                default: return string.Empty;
            }
        }
    }

    /// <summary>
    /// Answers a window group's questions from a line's attributes: an attribute names a question of a
    /// window by its backend name, and its value an answer by backend name or value (tracked as the code's).
    /// </summary>
    public static class ConfigurationAttributeMapper
    {
        public static List<AttributeMappingResult> MapAttributes(List<XMLLineParser.XMLLineAttribute> attributes, AWindowGroup windowGroup)
        {
            var results = new List<AttributeMappingResult>();
            foreach (XMLLineParser.XMLLineAttribute attribute in attributes)
            {
                var result = new AttributeMappingResult { Name = attribute.Name, Value = attribute.Value, MappingResult = MappingResults.QuestionNotFound };
                foreach (AWindow window in windowGroup.GetAllWindows())
                {
                    foreach (Question question in window.QuestionGroups.SelectMany(g => g.Questions).Where(q => q.BackendName == attribute.Name))
                    {
                        Answer answer = question.Answers.Cast<Answer>().FirstOrDefault(a => a.BackendName == attribute.Value || a.StringValue == attribute.Value);
                        if (answer == null)
                        {
                            result.MappingResult = MappingResults.AnswerNotFound;
                            continue;
                        }
                        window.TrackQuestionChange(question, answer);
                        result.MappingResult = MappingResults.Pass;
                    }
                }
                results.Add(result);
            }
            return results;
        }

        /// <summary>The visible questions of the group that no attribute named.</summary>
        public static List<AttributeMappingResult> GetAttributesNotMapped(List<AttributeMappingResult> mapped, AWindowGroup windowGroup)
        {
            var named = new HashSet<string>(mapped.Select(m => m.Name));
            var notMapped = new List<AttributeMappingResult>();
            foreach (AWindow window in windowGroup.GetAllWindows())
            {
                foreach (Question question in window.QuestionGroups.SelectMany(g => g.Questions).Where(q => q.Visible && !named.Contains(q.BackendName)))
                {
                    named.Add(question.BackendName);
                    notMapped.Add(new AttributeMappingResult { Name = question.BackendName, MappingResult = MappingResults.NotMapped });
                }
            }
            return notMapped;
        }
    }
}
