using System;
using System.Collections.Generic;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Object holding the configuration information for a
    /// New Quote Page question
    /// </summary>
    public class NewQuoteQuestion
    {
        #region XML Nodes and Values
        public const string KEY_NODE = "Key";
        public const string CONTROL_TYPE_NODE = "ControlType";
        public const string CAPTION_NODE = "Caption";
        public const string VALUES_ROOT = "Values";
        public const string VALUE_NODE = "Value";
        public const string REQUIRED_NODE = "Required";
        public const string ANSWER_NODE = "Answer";
        public const string CONTROL_SETTINGS_ROOT = "ControlSettings";
        public const string CONTROL_SETTING_NODE = "ControlSetting";
        public const string DEFAULT_ANSWER_NODE = "DefaultAnswer";
        #endregion
        /// <summary>
        /// Identification for the question.
        /// This is used to do something specific based on the question.
        /// (for example - the Installation Req Date)
        /// </summary>
        public string Key
        {
            get;
            private set;
        }

        /// <summary>
        /// The text label for the question on the new quote page.
        /// </summary>
        public string Caption
        {
            get;
            private set;
        }

        /// <summary>
        /// A value that is relevant to a control.
        /// This is how we can set the values in the control.
        /// For example, if the question is supposed to result in a 
        /// true or false question, we can put 'True' and false 'False'
        /// as the values. We could also put 'Yes' and 'No'.
        /// </summary>
        public IReadOnlyList<string> Values
        {
            get
            {
                return m_lstValues;
            } 
        }
        private List<string> m_lstValues;

        /// <summary>
        /// The type of control we should use to answer the question.
        /// </summary>
        public NewQuoteQuestionControlType ControlType
        {
            get;
            private set;
        }

        /// <summary>
        /// If true, the users will not be able to mark the quote
        /// as a favorite when the field is empty.
        /// </summary>
        public Boolean Required
        {
            get;
            private set;
        }

        /// <summary>
        /// One or more optional parameters to apply to the control value
        /// </summary>
        public IReadOnlyList<NewQuoteQuestionControlSettings> ControlSettings
        {
            get
            {
                return m_lstControlSettings;
            }
        }
        private List<NewQuoteQuestionControlSettings> m_lstControlSettings;

        /// <summary>
        /// The default value of a control to use in new quotes
        /// </summary>
        public string DefaultAnswer
        {
            get;
            private set;
        }

        /// <summary>
        /// Constructor to take the XML string and assemble the question
        /// </summary>
        /// <param name="XML">XML string defining the question settings</param>
        /// <exception cref="System.Xml.XmlException">XmlException</exception>
        public NewQuoteQuestion(string XML)
        {
            // These defaults stand when the XML has no Values, Required or DefaultAnswer node, so
            // a question always has empty lists and a non-null DefaultAnswer rather than null
            // ones.
            m_lstValues = new List<string>();
            m_lstControlSettings = new List<NewQuoteQuestionControlSettings>();
            Required = false;
            DefaultAnswer = String.Empty;
            LoadXML(XML);
        }

        private void LoadXML(string XML)
        {
            XmlDocument objDocument = new XmlDocument();
            // Throws XmlException on malformed input, and the constructor does not catch it, so
            // one bad question definition stops the whole question from being built.
            objDocument.LoadXml(XML);
            // Only direct children of the root are read; element names are matched
            // case-sensitively against the constants above, and unknown names are ignored. A
            // repeated node wins by order, the last one read replacing earlier scalar values while
            // list nodes append.
            foreach (XmlNode objChildNode in objDocument.DocumentElement.ChildNodes)
            {
                switch (objChildNode.Name)
                {
                    case KEY_NODE:
                        {
                            Key = objChildNode.InnerText;
                            break;
                        }
                    case CONTROL_TYPE_NODE:
                        {
                            ControlType = GetQuestionControlType(objChildNode.InnerText);
                            break;
                        }
                    case CAPTION_NODE:
                        {
                            Caption = objChildNode.InnerText;
                            break;
                        }
                    case VALUES_ROOT:
                        {
                            // The child's outer XML is parsed again as its own document, so the
                            // Values element itself becomes the root whose children are scanned.
                            GetQuestionValues(objChildNode.OuterXml);
                            break;
                        }
                    case REQUIRED_NODE:
                        {
                            // Boolean.Parse accepts only "True" or "False" in any case, with
                            // surrounding whitespace; any other text throws FormatException and
                            // aborts loading.
                            Required = Boolean.Parse(objChildNode.InnerText);
                            break;
                        }
                    case CONTROL_SETTINGS_ROOT:
                        {
                            GetControlSettingsValues(objChildNode.OuterXml);
                            break;
                        }
                    case DEFAULT_ANSWER_NODE:
                        {
                            DefaultAnswer = objChildNode.InnerText;
                            break;
                        }
                }
            }
        }

        private NewQuoteQuestionControlType GetQuestionControlType(string Type)
        {
            // The comparison is case-insensitive against the enum member names, so "date", "DATE"
            // and "Date" all give Date. Unrecognized text falls back to NoControl rather than
            // throwing.
            string sInput = Type.ToUpper();
            if (sInput == NewQuoteQuestionControlType.Date.ToString().ToUpper())
            {
                return NewQuoteQuestionControlType.Date;
            }
            else if (sInput == NewQuoteQuestionControlType.DropDown.ToString().ToUpper())
            {
                return NewQuoteQuestionControlType.DropDown;
            }
            else if (sInput == NewQuoteQuestionControlType.TextBox.ToString().ToUpper())
            {
                return NewQuoteQuestionControlType.TextBox;
            }
            else
            {
                return NewQuoteQuestionControlType.NoControl;
            }
        }

        private NewQuoteQuestionControlSettings GetControlSetting(string ControlSetting)
        {
            // Matches enum member names case-insensitively; anything else maps to NoSetting, which
            // the caller then drops.
            string sInput = ControlSetting.ToUpper();
            if (sInput == NewQuoteQuestionControlSettings.FutureOnly.ToString().ToUpper())
            {
                return NewQuoteQuestionControlSettings.FutureOnly;
            }
            else if (sInput == NewQuoteQuestionControlSettings.PastOnly.ToString().ToUpper())
            {
                return NewQuoteQuestionControlSettings.PastOnly;
            }
            else
            {
                return NewQuoteQuestionControlSettings.NoSetting;
            }
        }

        private void GetQuestionValues(string XML)
        {
            XmlDocument objDocument = new XmlDocument();
            objDocument.LoadXml(XML);
            foreach (XmlNode objNode in objDocument.DocumentElement.ChildNodes)
            {
                // Empty Value elements are skipped, but duplicates are kept and order follows the
                // document.
                if (objNode.Name == VALUE_NODE && objNode.InnerText != String.Empty)
                {
                    m_lstValues.Add(objNode.InnerText);
                }
            }
        }

        private void GetControlSettingsValues(string XML)
        {
            XmlDocument objDocument = new XmlDocument();
            objDocument.LoadXml(XML);
            foreach (XmlNode objNode in objDocument.DocumentElement.ChildNodes)
            {
                if (objNode.Name == CONTROL_SETTING_NODE && objNode.InnerText != String.Empty)
                {
                    NewQuoteQuestionControlSettings objReturn = GetControlSetting(objNode.InnerText);
                    // Unrecognized settings are discarded so the list only ever holds real
                    // settings; duplicates are not removed.
                    if (objReturn != NewQuoteQuestionControlSettings.NoSetting)
                    {
                        m_lstControlSettings.Add(objReturn);
                    }
                }
            }
        }
    }
}
