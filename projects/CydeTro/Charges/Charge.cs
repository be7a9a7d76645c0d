/*
 * Charge definitions come from XML settings nodes or from question and answer names, and the code
 * matches them against the unit-configuration XML of each quote line. ValidateQuote records, for
 * every charge in the shared ChargeList, the numbers of the lines whose configuration satisfies
 * that charge's condition. AddChargeToQuote then either reuses the quote line whose Description
 * equals the charge Key or builds a new one through the window-and-door configurator. It writes
 * the charge's preset answers into that line's configuration, substituting the recorded line
 * numbers, description and price, and regenerates the line items. ValidateQuote should therefore
 * run before AddChargeToQuote, or the [[Lines]] wildcard uses whatever line numbers are still
 * stored.
 */
using ZALDETIA.CallOldParadigm;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Linq;
using EnumHelpers = VelveRel.EnumHelpers;

namespace CydeTro.Charges {
    /// <summary>
    /// A charge has a Key, a condition list, a line-item template and the numbers of the quote
    /// lines that matched during the last ValidateQuote.
    /// </summary>
    public class Charge {
        /// <summary>
        /// ValidateQuote walks every charge in this process-wide list and clears each one's
        /// ValidatedLines before matching.
        /// </summary>
        public static List<Charge> ChargeList = new List<Charge>();
        /// <summary>
        /// Line-item templates keyed by name. The name-based constructor indexes this dictionary
        /// directly, so its entries must exist first, or a KeyNotFoundException is thrown.
        /// </summary>
        public static Dictionary<string, LineItem> LineItems = new Dictionary<string, LineItem>();

        /// <summary>
        /// The settings node must have a Key attribute, or reading its Value throws a
        /// NullReferenceException. Only the first Condition child and the first LineItem child are
        /// read. ListPrice stays 0 and Description stays empty, so [[LISTPRICE]] becomes "0" for
        /// charges built this way.
        /// </summary>
        public Charge(XmlNode MilenixSettingsChargeNode) {
            Key = MilenixSettingsChargeNode.Attributes["Key"].Value;
            Conditions.Add(new Condition(MilenixSettingsChargeNode.SelectSingleNode("Condition")));
            lineItem = new LineItem(MilenixSettingsChargeNode.SelectSingleNode("LineItem"));
            ValidatedLines = new List<int>();
        }

        /// <summary>
        /// Key joins the three names with hyphens. For example, ("Color", "Red", "-") gives
        /// "Color-Red--", because the "-" check runs after Key is built. That "-" is then blanked,
        /// so Description is " Red" with a leading space. A null Additional formats as empty,
        /// giving "Color-Red-".
        /// </summary>
        public Charge(string QuestionName, string AnswerName, string Additional, decimal Price, string Description, string LineItemKey) {
            Key = string.Format("{0}-{1}-{2}", QuestionName, AnswerName, Additional);
            Conditions.Add(new Condition(QuestionName, AnswerName));
            lineItem = LineItems[LineItemKey];
            ListPrice = Price;
            if (Additional != null && Additional.Trim() == "-")
                Additional = string.Empty;
            this.Description = string.Format("{0} {1}", Additional, AnswerName);
            ValidatedLines = new List<int>();
        }

        public string Key { get; set; }
        /// <summary>
        /// Each constructor adds exactly one condition to this list.
        /// </summary>
        private List<Condition> Conditions = new List<Condition>();
        public LineItem lineItem = null;
        public List<int> ValidatedLines { get; set; }

        /// <summary>
        /// Returns the result of the first condition only, and false when the list is empty.
        /// </summary>
        public bool ValidateLIM(ref XmlDocument UnitConfig) {
            foreach (Condition condition in Conditions)
                return condition.Validate(ref UnitConfig);
            return false;
        }

        /// <summary>
        /// Returns true if at least one charge matched at least one line. LoadXml throws an
        /// XmlException on a malformed configuration, and the exception leaves this method
        /// uncaught. By then the charges have already been reset and partly filled.
        /// </summary>
        public static bool ValidateQuote(clsQuotation quote) {
            bool chargesPresent = false;
            XmlDocument LineItemMaster;
            List<string> QuoteChargeKeys = new List<string>();
            foreach (Charge charge in ChargeList) {
                charge.ValidatedLines = new List<int>();
                QuoteChargeKeys.Add(charge.Key.ToLower());
            }
            foreach (clsLineItemMaster LIM in quote.LineItemMasters) {
                // Lines without a configuration are skipped and are never recorded in
                // ValidatedLines.
                if (string.IsNullOrEmpty(LIM.UnitConfiguration))
                    continue;
                LineItemMaster = new XmlDocument();
                LineItemMaster.LoadXml(LIM.UnitConfiguration);
                foreach (Charge charge in ChargeList)
                    if (charge.ValidateLIM(ref LineItemMaster)) {
                        charge.ValidatedLines.Add(LIM.Number);
                        chargesPresent = true;
                    }
                LineItemMaster = null;
            }
            return chargesPresent;
        }

        /// <summary>
        /// A null input is returned unchanged. The tokens are replaced case-sensitively, and
        /// ListPrice uses the current culture's number format.
        /// </summary>
        public string ReplaceWildcards(string input) {
            string Lines = string.Empty;
            if (input == null)
                return input;
            // The list is sorted in place, so ValidatedLines stays sorted afterwards.
            ValidatedLines.Sort();
            // Each number is zero-padded to three digits and joined with ", ". For example, [12,
            // 3] gives "003, 012", while 1234 stays "1234". An empty list gives an empty string.
            foreach (int lines in ValidatedLines) {
                if (Lines == string.Empty)
                    Lines += string.Format("{0:000}", lines);
                else
                    Lines += string.Format(", {0:000}", lines);
            }
            input = input.Replace("[[Lines]]", Lines);
            input = input.Replace("[[DESCRIPTION]]", Description);
            input = input.Replace("[[LISTPRICE]]", ListPrice.ToString());
            return input;
        }

        private string Description = string.Empty;
        private decimal ListPrice = 0;

        /// <summary>
        /// Compares line descriptions with Key case-insensitively by lower-casing both. The Deleted
        /// flag is not checked.
        /// </summary>
        public bool QuoteContainsCharge(clsQuotation quote) {
            foreach (clsLineItemMaster LIM in quote.LineItemMasters)
                if (LIM.Description.ToLower() == this.Key.ToLower())
                    return true;
            return false;
        }

        /// <summary>
        /// Only the first matching line is flagged Deleted. The quote is renumbered, and the loop
        /// stops before the modified collection is enumerated again.
        /// </summary>
        public void RemoveChargeFromQuote(clsQuotation quote) {
            foreach (clsLineItemMaster LIM in quote.LineItemMasters) {
                if (LIM.Description.ToLower() == this.Key.ToLower()) {
                    LIM.Deleted = true;
                    quote.ResetLineItemMasterNumber();
                    break;
                }
            }
        }

        /// <summary>
        /// Every exception raised inside the try block is shown in a message box and not rethrown,
        /// so callers get no failure signal.
        /// </summary>
        public void AddChargeToQuote(clsQuotation Quote, ZALDETIA.ApplicationObject.clsApplicationObject AppObject) {
            clsLineItemMaster LineItemMaster = null;
            clsLineItem LineItem;
            bool NewLineItemMaster = false;
            // The newest version of the window-and-door configurator supplies the paths, types and
            // version numbers copied onto cwd below.
            ConfiguratorStruct cs = AppObject.LocalDataAccess.GetNewestVersion(AppObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.WindowAndDoor));
            WindowAndDoorConfigurator wac = new WindowAndDoorConfigurator();
            Dictionary<string, PKConversionErrorLevels> Result = new Dictionary<string, PKConversionErrorLevels>();
            IConfiguratorNoDomain cwd = wac;
            // This seed document carries only the template's WSID and is used only when a new line
            // has to be built.
            XElement xml = new XElement("root", new XElement("windowset", new XElement("windowsetid", this.lineItem.WSID)));

            try {
                // Find returns null when no branch has the fixed upper-cased name, and the
                // manufacturing branch is then left unset further down. The cast throws inside the
                // try if GetShippingBranches returns another collection type.
                ShippingBranch Shipping = ((List<ShippingBranch>)AppObject.LocalDataAccess.GetShippingBranches()).Find(Y => Y.Name.ToUpper() == "BRADEDOR");
                CallConfigurator.SetupBrandPKVersionsAndDLLList((IConfigurator)(object)cwd, cwd, cs, Quote.ClientID, 0, (ZALDETIA.IDataAccess.IDataAccess)AppObject.LocalDataAccess, AppObject, true, null);

                cwd.CompiledPKDLLType = cs.CompiledPKDLLType;
                cwd.ConfiguratorType = cs.ConfiguratorType;
                cwd.CurrentVersion = cs.Version;
                cwd.CurrentVersionNumber = cs.VersionNumber;
                cwd.ConfiguratorID = cs.ConfiguratorID;
                cwd.PrivatePath = cs.WorkingPath;
                // The working path is appended to the directory of the assembly holding
                // ProgrammingPoints, and the result serves as both the operating path and the PK
                // path.
                string OperatingPath = System.IO.Path.GetDirectoryName(typeof(ProgrammingPoints).Assembly.Location) + "\\" + cs.WorkingPath;
                cwd.OperatingPath = OperatingPath;
                cwd.PKPath = OperatingPath;
                cwd.DebugMode = false;
                cwd.PKVersionNumber = cs.PKVersion;
                cwd.LocalDataAccessType = LocalDataAccessTypes.DataAccess;
                cwd.NextMinorLineNumber = Quote.NextLineItemNumber;
                cwd.PricingVersion = (PricingVersions)Quote.GetSpecialHeaderDataInt("PricingVersion");
                cwd.TestMode = Quote.GetSpecialHeaderDataBool("TestMode");
                // Aggregates are computed before SmartClone so the configurator's copy of the
                // quote carries current totals.
                Quote.ComputeAggregateValues();
                cwd.QuoteNoDomain = Quote.SmartClone(false, false);
                cwd.QuoteNoDomain.QuoteTemplateID = Quote.QuoteTemplateID;
                cwd.Token = Quote.Token;
                cwd.BrandsAllowed = Quote.BrandsAllowed;
                cwd.CurrentBrandID = this.lineItem.BrandID;
                // Initialization comes after every property is set, so it sees the full
                // configuration copied above.
                cwd.InitializeNoDomain(null);
                // An existing line whose Description equals Key is reused. Otherwise a new one is
                // built from the seed XML and given the quote's next line number.
                foreach (clsLineItemMaster LIM in Quote.LineItemMasters)
                    if (LIM.Description.ToLower() == this.Key.ToLower()) {
                        LineItemMaster = LIM;
                        break;
                    }
                if (LineItemMaster == null) {
                    LineItemMaster = cwd.GetLineItemMasterFromXML(xml, out Result);
                    LineItemMaster.Number = Quote.NextLineItemMasterNumber;
                    NewLineItemMaster = true;
                }
                XmlDocument LIM_doc = new XmlDocument();
                LIM_doc.LoadXml(LineItemMaster.UnitConfiguration);

                // Each preset question locates its nodes by group ID and question ID. The Guids
                // are formatted in their default lower-case hyphenated form, so the stored id
                // values must use that same form to match.
                foreach (Question question in this.lineItem.Questions) {
                    foreach (XmlNode node in
                        LIM_doc.SelectNodes(
                            String.Format("//questiongroup[id/@Value='{0}']/questions/question[id/@Value='{1}']",
                                          question.GroupID, question.ID))) {
                        // Only Choice questions set currentanswerid, and only when the node
                        // already has it. It is never created.
                        if (question.Type == Question.QuestionType.Choice) {
                            XmlNode currentanswerid = node.SelectSingleNode("currentanswerid/@Value");
                            if (currentanswerid != null)
                                currentanswerid.InnerText = question.answer.ID.ToString();
                        }
                        XmlNode currentstringvalue = node.SelectSingleNode("currentstringvalue/@Value");
                        // If the node exists it is updated, even when the configured string is
                        // null; otherwise a new currentstringvalue element is appended.
                        if (currentstringvalue != null)
                            currentstringvalue.InnerText = ReplaceWildcards(question.answer.StringValue);
                        else {
                            // A new element with an empty Value attribute is appended, and that
                            // attribute is then filled.
                            currentstringvalue = node.AppendChild(LIM_doc.CreateElement("currentstringvalue"));
                            currentstringvalue.Attributes.Append(LIM_doc.CreateAttribute("Value"));
                            currentstringvalue.Attributes["Value"].Value = ReplaceWildcards(question.answer.StringValue);
                        }
                        XmlNode answername = node.SelectSingleNode("answername/@Value");
                        // The same holds for the answer name.
                        if (answername != null)
                            answername.InnerText = ReplaceWildcards(question.answer.AnswerName);
                        else {
                            answername = node.AppendChild(LIM_doc.CreateElement("answername"));
                            answername.Attributes.Append(LIM_doc.CreateAttribute("Value"));
                            answername.Attributes["Value"].Value = ReplaceWildcards(question.answer.AnswerName);
                        }
                    }
                }
                // The edited document replaces the line's configuration before line items are
                // regenerated from it.
                LineItemMaster.UnitConfiguration = LIM_doc.OuterXml;

                // Only the first regenerated line item gets customer prices equal to its list
                // price and the branch IDs. No line item is touched when none are produced.
                cwd.LoadNewLineItemMasterFromUnitConfig(ref LineItemMaster);
                if (LineItemMaster.LineItems.Count > 0) {
                    LineItem = (clsLineItem)LineItemMaster.LineItems[0];
                    LineItem.CustomerListPrice = LineItem.ListPrice;
                    LineItem.CustomerPrice = LineItem.ListPrice;
                    LineItem.CustomerExtendedPrice = LineItem.ListPrice;
                    if (Shipping != null)
                        LineItem.ManufacturingBranchID = Shipping.ShippingBranchID;
                    // The shipping branch always comes from the quote, while the manufacturing
                    // branch comes only from the branch found above.
                    LineItem.ShippingBranchID = Quote.ShippingBranchID;
                }
                // Setting Description to Key lets QuoteContainsCharge, RemoveChargeFromQuote and
                // the next call here find this line.
                LineItemMaster.Description = Key;
                // A reused line is already in the collection, so only a new one is appended.
                if (NewLineItemMaster)
                    Quote.LineItemMasters.Add(LineItemMaster);
            } catch (Exception e) {
                // Changes made before the failure stay in place, such as a rewritten
                // UnitConfiguration or a deleted flag set elsewhere.
                ProgrammingPoints.ShowMessageBox(
                    "Error adding charge to quote: \n\n" +
                    e.Message, "Error"
                    , MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                    MessageBoxDefaultButton.Button1);
            }
        }
    }

    /// <summary>
    /// A condition names one question, by ID or by display name, and holds the values tested
    /// against it.
    /// </summary>
    class Condition {
        /// <summary>
        /// A missing Question child or a bad ID is rethrown as a plain Exception that embeds the
        /// original message.
        /// </summary>
        public Condition(XmlNode ChargeConditionNode) {
            try {
                XmlNode Question = ChargeConditionNode.SelectSingleNode("Question");
                this.QuestionID = Guid.Parse(Question.Attributes["ID"].Value);
            }
            catch (Exception e) {
                throw new Exception("Question node not found or ID attribute is invalid/missing:\n\n" + e.Message);
            }
            // Values whose Type is not Text, Number or Choice are ignored. A Value without a Type
            // attribute throws a NullReferenceException.
            foreach (XmlNode value in ChargeConditionNode.SelectNodes("Values/Value")) {
                switch (value.Attributes["Type"].Value) {
                    case "Text":
                        _Values.Add(new TextValue(value));
                        break;
                    case "Number":
                        _Values.Add(new NumberValue(value));
                        break;
                    case "Choice":
                        _Values.Add(new ChoiceValue(value));
                        break;
                }
            }
        }

        /// <summary>
        /// QuestionID stays Guid.Empty here, so Validate matches questions by display name.
        /// </summary>
        public Condition(string Question, string Answer) {
            this.QuestionName = Question;
            this._Values.Add(new TextValue(Answer, ConditionValue.ExpressionType.Eq));
        }

        public Condition(Guid Question, string Answer) {
            this.QuestionID = Question;
            this._Values.Add(new TextValue(Answer, ConditionValue.ExpressionType.Eq));
        }

        public Guid QuestionID { get; set; }
        public string QuestionName { get; set; }
        private List<ConditionValue> _Values = new List<ConditionValue>();
        public List<ConditionValue> Values { get { return _Values; } set { _Values = value; } }

        /// <summary>
        /// A non-empty QuestionID selects questions by id, and otherwise by display name. The
        /// result comes from the first value tested against the first matched node. No nodes or no
        /// values gives false.
        /// </summary>
        public bool Validate(ref XmlDocument UnitConfig) {
            XmlNodeList Questions;
            if (QuestionID != Guid.Empty)
                Questions = UnitConfig.SelectNodes(string.Format("//question[id/@Value='{0}']", QuestionID));
            else
                Questions = UnitConfig.SelectNodes(string.Format("//question[displayname/@Value='{0}']", QuestionName));
            foreach (XmlNode Question in Questions)
                foreach (ConditionValue value in _Values)
                    return value.Validate(Question);
            return false;
        }
    }

    /// <summary>
    /// Each subclass reads a different answer attribute from a question node and compares it using
    /// Expression.
    /// </summary>
    public abstract class ConditionValue {
        public abstract bool Validate(XmlNode QuestionNode);
        public enum ValueType { Choice, Text, Number }
        public ValueType Type { get; set; }
        public enum ExpressionType { IsNull, IsNotNull, Eq, Neq, Gt, Lt }
        public ExpressionType Expression { get; set; }
    }

    class ChoiceValue : ConditionValue {
        public ChoiceValue(XmlNode ValueNode) {
            this.Type = ValueType.Choice;
            this.Expression = EnumHelpers.GetEnumObjectByKey<ExpressionType>(ValueNode.Attributes["Expression"].Value);
            this.Value = Guid.Parse(ValueNode.InnerText);
        }
        //Stores the AnswerID we are looking for.
        public Guid AnswerID { get; set; }
        //Stores the actual value of the node.  This is why we can accept non-guid values in the condition.
        public Guid Value { get; set; }
        /// <summary>
        /// A currentanswerid that is not a GUID makes Guid.Parse throw a FormatException, which is
        /// not caught here. Only Eq and Neq are handled, and every other expression returns false.
        /// </summary>
        public override bool Validate(XmlNode QuestionNode) {
            XmlNode value = QuestionNode.SelectSingleNode("currentanswerid/@Value");
            if (value != null) {
                Guid AnswerID = Guid.Parse(value.InnerText);
                switch (this.Expression) {
                    case ExpressionType.Eq:
                        return (this.Value == AnswerID);
                    case ExpressionType.Neq:
                        return (this.Value != AnswerID);
                    default:
                        break;
                }
            }
            return false;
        }
    }

    class TextValue : ConditionValue {
        public TextValue(XmlNode ValueNode) {
            this.Type = ValueType.Text;
            this.Expression = EnumHelpers.GetEnumObjectByKey<ExpressionType>(ValueNode.Attributes["Expression"].Value);
            this.Value = ValueNode.InnerText;
        }
        public TextValue(string Value, ExpressionType Type) {
            this.Type = ValueType.Text;
            this.Expression = Type;
            this.Value = Value;
        }
        public ExpressionType Condition { get; set; }
        public string Value { get; set; }
        /// <summary>
        /// answername is preferred over currentstringvalue. The node text is trimmed, the
        /// configured Value is not, and both are lower-cased. For example, a node " Red " with
        /// Value "red" satisfies Eq. IsNull is true for text that is empty after trimming.
        /// </summary>
        public override bool Validate(XmlNode QuestionNode) {
            XmlNode value = QuestionNode.SelectSingleNode("answername/@Value");
            if (value == null)
                value = QuestionNode.SelectSingleNode("currentstringvalue/@Value");
            if (value != null) {
                string Value = value.InnerText.Trim();
                switch (this.Expression) {
                    case ExpressionType.Eq:
                        return Value.ToLower() == this.Value.ToLower();
                    case ExpressionType.Neq:
                        return Value.ToLower() != this.Value.ToLower();
                    case ExpressionType.IsNull:
                        return string.IsNullOrEmpty(Value);
                    case ExpressionType.IsNotNull:
                        return !string.IsNullOrEmpty(Value);
                    default:
                        break;
                }
            }
            return false;
        }
    }

    class NumberValue : ConditionValue {
        public NumberValue(XmlNode ValueNode) {
            this.Type = ValueType.Number;
            this.Expression = EnumHelpers.GetEnumObjectByKey<ExpressionType>(ValueNode.Attributes["Expression"].Value);
            // float.Parse uses the current culture, so the decimal separator in the settings must
            // match it.
            this.Value = float.Parse(ValueNode.InnerText);
        }
        public ExpressionType Condition { get; set; }
        public float Value { get; set; }
        /// <summary>
        /// currentfloatvalue is preferred over answername, and text that does not parse gives
        /// false. Gt and Lt test the node value against the configured one. For example, a
        /// configured 10 with node text "12.5" satisfies Gt.
        /// </summary>
        public override bool Validate(XmlNode QuestionNode) {
            XmlNode value = QuestionNode.SelectSingleNode("currentfloatvalue/@Value");
            if (value == null)
                value = QuestionNode.SelectSingleNode("answername/@Value");
            if (value != null) {
                try {
                    float val = float.Parse(value.InnerText);
                    switch (this.Expression) {
                        case ExpressionType.Eq:
                            return Value == val;
                        case ExpressionType.Neq:
                            return Value != val;
                        case ExpressionType.Gt:
                            return val > Value;
                        case ExpressionType.Lt:
                            return val < Value;
                        default:
                            break;
                    }
                } catch { return false; }
            }
            return false;
        }
    }

    /// <summary>
    /// Key, WSID and BrandID attributes are required, and int.Parse throws on non-numeric text.
    /// Questions come from Configuration/Questions/Question in document order.
    /// </summary>
    public class LineItem {
        private List<Question> _Questions = new List<Question>();
        public LineItem(XmlNode LineItemNode) {
            Key = LineItemNode.Attributes["Key"].Value;
            WSID = int.Parse(LineItemNode.Attributes["WSID"].Value);
            BrandID = int.Parse(LineItemNode.Attributes["BrandID"].Value);
            foreach (XmlNode QuestionNode in LineItemNode.SelectNodes("Configuration/Questions/Question")) {
                _Questions.Add(new Question(QuestionNode));
            }
        }
        public int WSID { get; set; }
        public int BrandID { get; set; }
        public string Key { get; set; }
        public List<Question> Questions { get { return _Questions; } }
    }
    /// <summary>
    /// A preset question with its target group, ID and answer. ID, GroupID, Type and DisplayName
    /// are required attributes.
    /// </summary>
    public class Question {
        public enum QuestionType {
            Text = 2,
            Choice = 3
        }
        public Question(XmlNode QuestionNode) {
            _ID = Guid.Parse(QuestionNode.Attributes["ID"].Value);
            _GroupID = Guid.Parse(QuestionNode.Attributes["GroupID"].Value);
            // Type is looked up by its numeric value, 2 for Text and 3 for Choice.
            _Type = EnumHelpers.GetEnumObjectByValue<QuestionType>(int.Parse(QuestionNode.Attributes["Type"].Value));
            _DisplayName = QuestionNode.Attributes["DisplayName"].Value;
            answer = new Answer(QuestionNode.SelectSingleNode("Answer"), _Type);
        }
        private Guid _ID;
        private Guid _GroupID;
        private QuestionType _Type;
        private string _DisplayName;
        public Guid ID { get { return _ID; } }
        public Guid GroupID { get { return _GroupID; } }
        public string DisplayName { get { return _DisplayName; } }
        public QuestionType Type { get { return _Type; } }
        public Answer answer { get; set; }
    }
    public class Answer {
        /// <summary>
        /// Choice answers require currentanswerid, answername and currentstringvalue child
        /// elements, and a missing one throws a NullReferenceException. Text answers leave missing
        /// parts null. Any other type leaves both strings null and ID as Guid.Empty. These values
        /// come from element text, not from a Value attribute.
        /// </summary>
        public Answer(XmlNode AnswerNode, Question.QuestionType QuestionType) {
            switch (QuestionType) {
                case Question.QuestionType.Choice:
                    _ID = Guid.Parse(AnswerNode.SelectSingleNode("currentanswerid").InnerText);
                    _AnswerName = AnswerNode.SelectSingleNode("answername").InnerText;
                    _StringValue = AnswerNode.SelectSingleNode("currentstringvalue").InnerText;
                    break;
                case Question.QuestionType.Text:
                    XmlNode temp = AnswerNode.SelectSingleNode("answername");
                    if (temp != null) this._AnswerName = temp.InnerText;
                    temp = AnswerNode.SelectSingleNode("currentstringvalue");
                    if (temp != null) this._StringValue = temp.InnerText;
                    break;
                default:
                    break;
            }
        }
        private Guid _ID = Guid.Empty;
        private string _AnswerName;
        private string _StringValue;
        public Guid ID { get { return _ID; } }
        public string AnswerName { get { return _AnswerName; } }
        public string StringValue { get { return _StringValue; } }
    }
}
