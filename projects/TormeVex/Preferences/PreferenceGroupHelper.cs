/*
 * Parses preference XML back into groups, headers, questions and answers, using the element names
 * the writers use: Group, Header, Question and Answer. LoadAllDataFromXml chooses between the
 * grouped and ungrouped layouts, and LoadHeaders then walks the elements below each group element
 * or below the root. A missing attribute comes back as an empty string, so names and values are
 * never null; a bad brand or type keeps its default.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Xml;
using TormeVex.Brands;
using TormeVex.ProductGroups;
using WeltaRia;
using WeltaRia.Data;

namespace TormeVex
{
    /// <summary>Reads the preference or global change XML that PreferenceGroupList.WriteXML and clsPrefHeaderList.WriteXML write.</summary>
    public static class PreferenceGroupHelper
    {
        /// <summary>
        /// The groups of the XML: one per Group element, or, where the XML holds its headers with no
        /// group around them (or is empty), one unnamed group holding them. The editor hands no
        /// client, connection, brands or product groups: every group and answer is loaded as written.
        /// </summary>
        public static PreferenceGroupList LoadAllDataFromXml(string xml, Guid clientID, SqlConnection connection, BrandList brands,
            List<clsProductGroup> productGroups, Guid parentClientID, bool useProductGroupDates)
        {
            PreferenceGroupList groups = new PreferenceGroupList();
            XmlDocument document = new XmlDocument();
            // A null or empty string leaves the document without a root, which the next lines
            // treat as having no groups.
            if (!string.IsNullOrEmpty(xml))
                document.LoadXml(xml);
            XmlElement root = document.DocumentElement;
            XmlNodeList groupNodes = root == null ? null : root.SelectNodes("Group");
            // Example: "<Prefs><Header Name="A"/></Prefs>" has no Group children, so it yields one
            // group named "" whose header A is read straight from the root.
            if (groupNodes == null || groupNodes.Count == 0)
            {
                PreferenceGroup group = new PreferenceGroup { GroupName = string.Empty };
                if (root != null)
                    LoadHeaders(root, group.Headers);
                groups.Add(group);
                return groups;
            }
            foreach (XmlElement groupNode in groupNodes)
            {
                PreferenceGroup group = new PreferenceGroup { GroupName = groupNode.GetAttribute("Name") };
                int brandID;
                // A missing or non-numeric BrandID makes TryParse fail, and TryParse then sets
                // brandID to 0.
                int.TryParse(groupNode.GetAttribute("BrandID"), out brandID);
                group.BrandID = brandID;
                LoadHeaders(groupNode, group.Headers);
                groups.Add(group);
            }
            return groups;
        }

        private static void LoadHeaders(XmlElement parent, clsPrefHeaderList headers)
        {
            foreach (XmlElement headerNode in parent.SelectNodes("Header"))
            {
                clsPrefHeader header = new clsPrefHeader { Name = headerNode.GetAttribute("Name") };
                foreach (XmlElement questionNode in headerNode.SelectNodes("Question"))
                {
                    clsPrefQuestion question = new clsPrefQuestion { Name = questionNode.GetAttribute("Name") };
                    QuestionTypes type;
                    // A Type text that does not parse as a QuestionTypes value leaves QuestionType
                    // at its default.
                    if (Enum.TryParse(questionNode.GetAttribute("Type"), out type))
                        question.QuestionType = type;
                    foreach (XmlElement answerNode in questionNode.SelectNodes("Answer"))
                    {
                        // Visible is false only for the exact text "False" that bool.ToString
                        // writes, so a missing attribute or any other text reads as visible.
                        // Product groups are not in the XML, so each answer gets an empty list.
                        question.AddAnswer(new clsPrefAnswer
                        {
                            Name = answerNode.GetAttribute("Name"),
                            Value = answerNode.GetAttribute("Value"),
                            Visible = answerNode.GetAttribute("Visible") != bool.FalseString,
                            ProductGroups = new List<clsProductGroup>()
                        });
                    }
                    header.AddQuestion(question);
                }
                headers.Add(header);
            }
        }
    }
}
