/*
 * Holds the settings of one quote header field, read from a configuration XML element, and offers
 * an editable subclass for changing a few of them afterwards. The parameterless constructor sets
 * every default, the (internalName, order) constructor then fills in the identity, and
 * LoadStandardField or LoadConfigurableField overwrites values from the child elements of the
 * field's node. Every property has a protected setter, so outside code can change values only
 * through the public Set methods of BaseQuoteHeaderFieldWriteable, which is usually built from an
 * existing field by the copy constructor and CopyFrom. CompareTo sorts fields by Order alone.
 */
using System;
using System.Linq;
using System.Xml;
using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// This class represents an individual Quote header field.
    /// </summary>
    public class BaseQuoteHeaderField : IComparable
    {
        /// <summary>
        /// These four flags start false. DefaultUnanswered and RequiredOnSave are assigned in the
        /// parameterless constructor, while RequiredOnCertify and RequiredOnCashDeposit keep the
        /// language default. Both Load methods read all four, and CopyFrom copies them.
        /// </summary>
        public bool DefaultUnanswered { get; protected set; }
        public bool RequiredOnSave { get; protected set; }
        public bool RequiredOnCertify { get; protected set; }
        public bool RequiredOnCashDeposit { get; protected set; }

        #region Constructors
        /// <summary>
        /// Default Constructor
        /// </summary>
        public BaseQuoteHeaderField()
        {
            // Strings start empty rather than null. Any property whose element is absent from the
            // field's node keeps the value set here.
            Name = "";
            Visible = false;
            Order = 0;
            InternalName = "";
            Required = false;
            CheckForDuplicate = false;
            AllowCustom = false;
            Multiplier = false;
            // VisibleToAllUsers is the only bool flag that starts as true.
            VisibleToAllUsers = true;
            LockIfOrdered = false;
            ReadOnly = false;
            ReadOnlyExternal = false;
            ReadOnlySecurity = "";
            OverrideEditSecurity = "";
            DatabaseFieldName = "";
            DefaultAnswer = "";
            VisibleSecurity = "";
            LabelText = string.Empty;
            // MaxLength starts at int.MaxValue and stays there unless a MaxLength element parses
            // as an integer.
            MaxLength = int.MaxValue;
            // DealerClientTypes starts at All, which is also the value kept when a
            // DealerClientTypes element is empty.
            DealerClientTypes = DealerClientTypeFlags.All;
            VisibleForQuoteTypes = string.Empty;
            ControlType = BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.Text;
            ConfigurableList = string.Empty;
            RunProgrammingPoint = false;
            ValidationRegEx = string.Empty;
            // The default error message comes from the Strings resource rather than being empty. A
            // field with a ValidationRegEx element but no ValidationRegExErrorMessage element
            // therefore still has a message.
            ValidationRegExErrorMessage = Strings.DefaultPOValidationRegExFailErrorMessage;
            DuplicateCheckIsHardStop = false;
            DefaultUnanswered = false;
            RequiredOnSave = false;
        }

        /// <summary>
        /// Constructor that takes the Internal Name as a parameter
        /// </summary>
        /// <param name="internalName">InternalName to set</param>
        public BaseQuoteHeaderField(string internalName, int order)
            : this()
        {
            // This runs after the parameterless constructor via this(), so every default is
            // already in place. The InternalName set here is the one the Load methods put into
            // their exception messages.
            InternalName = internalName;
            Order = order;
        }

        /// <summary>
        /// Copy Constructor
        /// </summary>
        /// <param name="copyFrom"></param>
        public BaseQuoteHeaderField(BaseQuoteHeaderField copyFrom)
        {
            // This does not chain to the parameterless constructor. CopyFrom assigns every
            // property the base class declares, so none is left at a language default. A null
            // copyFrom throws NullReferenceException on its first read.
            CopyFrom(copyFrom);
        }
        #endregion

        #region Properties

        public string VisibleSecurity { get; protected set; }
        /// <summary>
        /// Field Name
        /// </summary>
        public string Name { get; protected set; }
        /// <summary>
        /// Visible
        /// </summary>
        public bool Visible { get; protected set; }
        /// <summary>
        /// Order
        /// </summary>
        public int Order { get; protected set; }
        /// <summary>
        /// Friendly Name
        /// </summary>
        public string InternalName { get; protected set; }
        /// <summary>
        /// Required
        /// </summary>
        public bool Required { get; protected set; }
        /// <summary>
        /// IsVisibleToAllUsers
        /// </summary>
        public bool VisibleToAllUsers { get; protected set; }
        /// <summary>
        /// CheckForDuplicate
        /// </summary>
        public bool CheckForDuplicate { get; protected set; }
        /// <summary>
        /// DuplicateCheckIsHardStop
        /// </summary>
        public bool DuplicateCheckIsHardStop { get; protected set; }
        /// <summary>
        /// AllowCustom
        /// </summary>
        public bool AllowCustom { get; protected set; }
        /// <summary>
        /// Multiplier
        /// </summary>
        public bool Multiplier { get; protected set; }
        /// <summary>
        /// ReadOnly
        /// </summary>
        public bool ReadOnly { get; protected set; }
        /// <summary>
        /// ReadOnlyExternal
        /// </summary>
        public bool ReadOnlyExternal { get; protected set; }
        /// <summary>
        /// ReadOnlySecurity
        /// </summary>
        public string ReadOnlySecurity { get; protected set; }
        /// <summary>
        /// OverrideEditSecurity
        /// </summary>
        public string OverrideEditSecurity { get; protected set; }
        /// <summary>
        /// LockIfOrdered
        /// </summary>
        public bool LockIfOrdered { get; protected set; }
        /// <summary>
        /// DatabaseFieldName
        /// </summary>
        public string DatabaseFieldName { get; protected set; }
        /// <summary>
        /// DefaultAnswer for questions and programming points
        /// </summary>
        public string DefaultAnswer { get; protected set; }

        /// <summary>
        /// The label that should be used by the application when there is a grid with no heading.
        /// </summary>
        public string LabelText { get; protected set; }

        /// <summary>
        /// Maximum Length.  Can be set to 0 if not applicable.
        /// </summary>
        public int MaxLength { get; protected set; }

        /// <summary>
        /// Type of dealers that can see this field
        /// </summary>
        public DealerClientTypeFlags DealerClientTypes { get; protected set; }

        /// <summary>
        /// Orders fields by ascending Order. For example, with this.Order 3 and obj.Order 5 it
        /// returns -1, so this field sorts first. Equal Order values return 0, so a sort leaves the
        /// relative position of tied fields unspecified. obj must be a BaseQuoteHeaderField:
        /// another type makes the cast throw InvalidCastException, and null throws
        /// NullReferenceException when Order is read.
        /// </summary>
        public int CompareTo(object obj)
        {
            BaseQuoteHeaderField temp = (BaseQuoteHeaderField)obj;
            if (temp.Order < this.Order)
            {
                return 1;
            }
            else if (temp.Order > this.Order)
            {
                return -1;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// String representation of the type of quote types this can be used for.
        /// </summary>
        public string VisibleForQuoteTypes { get; protected set; }

        /// <summary>
        /// Control Type
        /// </summary>
        public BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes ControlType { get; protected set; }

        /// <summary>
        /// String representation of the configurable list for the configurable field
        /// </summary>
        public string ConfigurableList { get; protected set; }

        /// <summary>
        /// Whether to run the programming point for populating this field after a default has been loaded
        /// </summary>
        public bool RunProgrammingPoint { get; protected set; }

        /// <summary>
        /// Regular expression to use for validating the field value
        /// </summary>
        public string ValidationRegEx { get; protected set; }

        /// <summary>
        /// Error message to use if validation fails
        /// </summary>
        public string ValidationRegExErrorMessage { get; protected set; }
        #endregion
        #region Methods


        /// <summary>
        /// Copy lets you turn a ReadOnly object Writeable
        /// </summary>
        /// <param name="copyFrom"></param>
        protected void CopyFrom(BaseQuoteHeaderField copyFrom)
        {
            // Assigns all 31 properties declared on BaseQuoteHeaderField. A property added to the
            // class must be added here too, or copies keep the language default for it.
            // ShowControlToUser is declared on the subclass and is not copied, so a new writeable
            // copy starts with it false.
            AllowCustom = copyFrom.AllowCustom;
            CheckForDuplicate = copyFrom.CheckForDuplicate;
            ConfigurableList = copyFrom.ConfigurableList;
            ControlType = copyFrom.ControlType;
            DatabaseFieldName = copyFrom.DatabaseFieldName;
            DealerClientTypes = copyFrom.DealerClientTypes;
            DefaultAnswer = copyFrom.DefaultAnswer;
            DefaultUnanswered = copyFrom.DefaultUnanswered;
            DuplicateCheckIsHardStop = copyFrom.DuplicateCheckIsHardStop;
            InternalName = copyFrom.InternalName;
            LabelText = copyFrom.LabelText;
            LockIfOrdered = copyFrom.LockIfOrdered;
            MaxLength = copyFrom.MaxLength;
            Multiplier = copyFrom.Multiplier;
            Name = copyFrom.Name;
            Order = copyFrom.Order;
            OverrideEditSecurity = copyFrom.OverrideEditSecurity;
            ReadOnly = copyFrom.ReadOnly;
            ReadOnlyExternal = copyFrom.ReadOnlyExternal;
            ReadOnlySecurity = copyFrom.ReadOnlySecurity;
            Required = copyFrom.Required;
            RequiredOnCashDeposit = copyFrom.RequiredOnCashDeposit;
            RequiredOnCertify = copyFrom.RequiredOnCertify;
            RequiredOnSave = copyFrom.RequiredOnSave;
            RunProgrammingPoint = copyFrom.RunProgrammingPoint;
            ValidationRegEx = copyFrom.ValidationRegEx;
            ValidationRegExErrorMessage = copyFrom.ValidationRegExErrorMessage;
            Visible = copyFrom.Visible;
            VisibleForQuoteTypes = copyFrom.VisibleForQuoteTypes;
            VisibleSecurity = copyFrom.VisibleSecurity;
            VisibleToAllUsers = copyFrom.VisibleToAllUsers;
        }

        /// <summary>
        /// public method to read node of configuration file 
        /// </summary>
        /// 
        /// <param name="node"></param>
        internal void LoadStandardField(XmlNode node)
        {
            // visiblePropSet records whether a Visible element appeared at all. A false Visible
            // value alone cannot tell a missing element from an explicit false.
            bool visiblePropSet = false;
            string sName = null;

            // Only element children are read, so comment and text nodes are skipped. Element names
            // match case-sensitively, unknown names are ignored, and a repeated element overwrites
            // the earlier value. This method reads the duplicate-check, custom, multiplier, lock,
            // database-name and validation elements, but not ControlType, ConfigurableList or
            // RunProgrammingPoint.
            foreach (XmlNode fieldNode in node.ChildNodes)
            {
                if (fieldNode.NodeType == XmlNodeType.Element)
                {
                    switch (fieldNode.Name)
                    {
                        case "Visible":
                            // bool.Parse accepts only "true" or "false" in any letter case, with
                            // surrounding whitespace allowed. Any other text, including an empty
                            // element, throws FormatException and stops the load.
                            this.Visible = bool.Parse(fieldNode.InnerText);
                            visiblePropSet = true;
                            break;
                        case "Name":
                            // Name is kept as written, without Trim, and sName is checked after
                            // the loop. An empty Name element counts as missing.
                            sName = fieldNode.InnerText;
                            this.Name = sName;
                            break;
                        case "Required":
                            this.Required = bool.Parse(fieldNode.InnerText);
                            break;
                        case "VisibleToAllUsers":
                            this.VisibleToAllUsers = bool.Parse(fieldNode.InnerText);
                            break;
                        case "CheckForDuplicate":
                            this.CheckForDuplicate = bool.Parse(fieldNode.InnerText);
                            break;
                        case "DuplicateCheckIsHardStop":
                            this.DuplicateCheckIsHardStop = bool.Parse(fieldNode.InnerText);
                            break;
                        case "AllowCustom":
                            this.AllowCustom = bool.Parse(fieldNode.InnerText);
                            break;
                        case "Multiplier":
                            this.Multiplier = bool.Parse(fieldNode.InnerText);
                            break;
                        case "LockIfOrdered":
                            this.LockIfOrdered = bool.Parse(fieldNode.InnerText);
                            break;
                        case "ReadOnly":
                            this.ReadOnly = bool.Parse(fieldNode.InnerText);
                            break;
                        case "ReadOnlyExternal":
                            this.ReadOnlyExternal = bool.Parse(fieldNode.InnerText);
                            break;
                        case "ReadOnlySecurity":
                            this.ReadOnlySecurity = fieldNode.InnerText.Trim();
                            break;
                        case "OverrideEditSecurity":
                            this.OverrideEditSecurity = fieldNode.InnerText.Trim();
                            break;
                        case "DatabaseFieldName":
                            // DatabaseFieldName is stored untrimmed, unlike the security and label
                            // strings read around it.
                            this.DatabaseFieldName = fieldNode.InnerText.ToString();
                            break;
                        case "DefaultAnswer":
                            this.DefaultAnswer = fieldNode.InnerText.Trim();
                            break;
                        case "VisibleSecurity":
                            this.VisibleSecurity = fieldNode.InnerText.Trim();
                            break;
                        case "LabelText":
                            this.LabelText = fieldNode.InnerText.Trim();
                            break;
                        case "MaxLength":
                            int max = 0;
                            // A value that does not parse, such as "abc" or an empty element,
                            // leaves MaxLength unchanged, which is int.MaxValue by default. "0"
                            // and negative numbers are stored as given.
                            if (int.TryParse(fieldNode.InnerText.Trim(), out max))
                            {
                                this.MaxLength = max;
                            }
                            break;
                        case "DealerClientTypes":
                            // An empty value is ignored, and DealerClientTypes keeps its earlier
                            // value, DealerClientTypeFlags.All by default. An unknown flag name throws.
                            // Enum.Parse accepts comma-separated names for a flags enum, e.g. "A,
                            // B".
                            try
                            {
                                this.DealerClientTypes = (DealerClientTypeFlags)Enum.Parse(typeof(DealerClientTypeFlags), fieldNode.InnerText);
                            }
                            catch (Exception ex)
                            {
                                // The catch covers any exception from Enum.Parse, including the
                                // ArgumentException raised for empty or whitespace text. That is
                                // how an empty value gets ignored while a non-empty bad value is
                                // rethrown with the field's InternalName.
                                if (!string.IsNullOrWhiteSpace(fieldNode.InnerText))
                                    throw new Exception("Invalid DealerClientTypes value '" + fieldNode.InnerText + "' for the " + InternalName + " Base Quote Header field", ex);
                            }
                            break;
                        case "VisibleForQuoteTypes":
                            this.VisibleForQuoteTypes = fieldNode.InnerText.Trim();
                            // Replace works on substrings, so every occurrence of "Normal" becomes
                            // "None". For example, "Normal,Rush" is stored as "None,Rush". The
                            // value is trimmed first but otherwise not checked.
                            this.VisibleForQuoteTypes = this.VisibleForQuoteTypes.Replace("Normal", "None");
                            break;
                        case "ValidationRegEx":
                            this.ValidationRegEx = fieldNode.InnerText.Trim();
                            break;
                        case "ValidationRegExErrorMessage":
                            this.ValidationRegExErrorMessage = fieldNode.InnerText.Trim();
                            break;
                        case "DefaultUnanswered":
                            this.DefaultUnanswered = bool.Parse(fieldNode.InnerText);
                            break;
                        case "RequiredOnSave":
                            this.RequiredOnSave = bool.Parse(fieldNode.InnerText);
                            break;
                        case "RequiredOnCertify":
                            this.RequiredOnCertify = bool.Parse(fieldNode.InnerText);
                            break;
                        case "RequiredOnCashDeposit":
                            this.RequiredOnCashDeposit = bool.Parse(fieldNode.InnerText);
                            break;

                    }
                }
            }

            // Both checks run only after every child is read, so element order does not matter.
            // The messages include InternalName, which is empty unless it was set before loading.
            if (visiblePropSet == false)
            {
                throw new Exception("Visible field not specified for the " + InternalName + " Base Quote Header field");
            }

            // The check uses IsNullOrEmpty, so a Name holding only spaces passes.
            if (string.IsNullOrEmpty(sName))
            {
                throw new Exception("Name field not specified for the " + InternalName + " Base Quote Header field");
            }
        }

        /// <summary>
        /// public method to read node of configuration file 
        /// </summary>
        /// 
        /// <param name="node"></param>
        internal void LoadConfigurableField(XmlNode node)
        {
            // Follows the same validation flow as LoadStandardField but reads a different set of
            // elements. It adds ControlType, ConfigurableList and RunProgrammingPoint, and has no
            // cases for CheckForDuplicate, DuplicateCheckIsHardStop, AllowCustom, Multiplier,
            // LockIfOrdered, DatabaseFieldName, ValidationRegEx or ValidationRegExErrorMessage.
            // Those keep their constructor or earlier values.
            bool visiblePropSet = false;
            string sName = null;

            foreach (XmlNode fieldNode in node.ChildNodes)
            {
                if (fieldNode.NodeType == XmlNodeType.Element)
                {
                    switch (fieldNode.Name)
                    {
                        case "Visible":
                            this.Visible = bool.Parse(fieldNode.InnerText);
                            visiblePropSet = true;
                            break;
                        case "Name":
                            sName = fieldNode.InnerText;
                            this.Name = sName;
                            break;
                        case "Required":
                            this.Required = bool.Parse(fieldNode.InnerText);
                            break;
                        case "VisibleToAllUsers":
                            this.VisibleToAllUsers = bool.Parse(fieldNode.InnerText);
                            break;
                        case "ReadOnly":
                            this.ReadOnly = bool.Parse(fieldNode.InnerText);
                            break;
                        case "ReadOnlyExternal":
                            this.ReadOnlyExternal = bool.Parse(fieldNode.InnerText);
                            break;
                        case "ReadOnlySecurity":
                            this.ReadOnlySecurity = fieldNode.InnerText.Trim();
                            break;
                        case "OverrideEditSecurity":
                            this.OverrideEditSecurity = fieldNode.InnerText.Trim();
                            break;
                        case "DefaultAnswer":
                            this.DefaultAnswer = fieldNode.InnerText.Trim();
                            break;
                        case "VisibleSecurity":
                            this.VisibleSecurity = fieldNode.InnerText.Trim();
                            break;
                        case "LabelText":
                            this.LabelText = fieldNode.InnerText.Trim();
                            break;
                        case "MaxLength":
                            int max = 0;
                            if (int.TryParse(fieldNode.InnerText.Trim(), out max))
                            {
                                this.MaxLength = max;
                            }
                            break;
                        case "DealerClientTypes":
                            try
                            {
                                // Handled the same way as in LoadStandardField: an empty value
                                // keeps the previous DealerClientTypes, and an unknown flag name
                                // throws with the field's InternalName.
                                this.DealerClientTypes = (DealerClientTypeFlags)Enum.Parse(typeof(DealerClientTypeFlags), fieldNode.InnerText);
                            }
                            catch (Exception ex)
                            {
                                if (!string.IsNullOrWhiteSpace(fieldNode.InnerText))
                                    throw new Exception("Invalid DealerClientTypes value '" + fieldNode.InnerText + "' for the " + InternalName + " Base Quote Header field", ex);
                            }
                            break;
                        case "ControlType":
                            // The text is trimmed and matched case-sensitively against six names.
                            // Anything else, such as "CheckBox" or "checkbox", leaves ControlType
                            // at its previous value, Text by default, and raises no error.
                            switch (fieldNode.InnerText.Trim())
                            {
                                case "Text":
                                    this.ControlType = BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.Text;
                                    break;
                                case "ComboBox":
                                    this.ControlType = BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.ComboBox;
                                    break;
                                case "DatePicker":
                                    this.ControlType = BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.DatePicker;
                                    break;
                                case "Currency":
                                    this.ControlType = BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.Currency;
                                    break;
                                case "Checkbox":
                                    this.ControlType = BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.Checkbox;
                                    break;
                                case "Button":
                                    this.ControlType = BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.Button;
                                    break;
                            }
                            break;
                        case "ConfigurableList":
                            this.ConfigurableList = fieldNode.InnerText.Trim();
                            break;
                        case "VisibleForQuoteTypes":
                            this.VisibleForQuoteTypes = fieldNode.InnerText.Trim();
                            this.VisibleForQuoteTypes = this.VisibleForQuoteTypes.Replace("Normal", "None");
                            break;
                        case "RunProgrammingPoint":
                            this.RunProgrammingPoint = bool.Parse(fieldNode.InnerText);
                            break;
                        case "DefaultUnanswered":
                            this.DefaultUnanswered = bool.Parse(fieldNode.InnerText);
                            break;
                        case "RequiredOnSave":
                            this.RequiredOnSave = bool.Parse(fieldNode.InnerText);
                            break;
                        case "RequiredOnCertify":
                            this.RequiredOnCertify = bool.Parse(fieldNode.InnerText);
                            break;
                        case "RequiredOnCashDeposit":
                            this.RequiredOnCashDeposit = bool.Parse(fieldNode.InnerText);
                            break;

                    }
                }
            }

            // Configurable fields also require Visible and a non-empty Name; all other elements
            // are optional.
            if (visiblePropSet == false)
            {
                throw new Exception("Visible field not specified for the " + InternalName + " Base Quote Header field");
            }

            if (string.IsNullOrEmpty(sName))
            {
                throw new Exception("Name field not specified for the " + InternalName + " Base Quote Header field");
            }
        }

        #endregion
    }

    /// <summary>
    /// Class to allow field to be written and not be read only
    /// </summary>
    public class BaseQuoteHeaderFieldWriteable : BaseQuoteHeaderField
    {

        /// <summary>
        /// Constructor that takes the Internal Name as a parameter
        /// </summary>
        /// <param name="internalName">InternalName to set</param>
        public BaseQuoteHeaderFieldWriteable(string internalName, int order)
            : base(internalName, order)
        { }

        /// <summary>
        /// Copy Constructor
        /// </summary>
        /// <param name="copyFrom"></param>
        public BaseQuoteHeaderFieldWriteable(BaseQuoteHeaderField copyFrom)
            : base(copyFrom)
        { }


        /// <summary>
        /// This will be toggled by UI so that incorrectly configured fields don't crash the app.
        /// </summary>
        public bool ShowControlToUser { get; set; }

        /// <summary>
        /// set the Visible Boolean
        /// </summary>
        /// <param name="value">value of boolean to set</param>
        public void SetVisible(bool value)
        {
            // Only Visible, VisibleToAllUsers, ReadOnly, ReadOnlyExternal, Required,
            // OverrideEditSecurity, Name, ConfigurableList and DefaultAnswer have public setters
            // here. Every other property stays as loaded or copied. When this object came from the
            // copy constructor, these setters change only the copy, never the source field.
            this.Visible = value;
        }

        public void SetVisibleToAllUsers(bool value)
        {
            VisibleToAllUsers = value;
        }
        /// <summary>
        /// set the ReadOnly Boolean
        /// </summary>
        /// <param name="value">value of boolean to set</param>
        public void SetReadOnly(bool value)
        {
            this.ReadOnly = value;
        }

        /// <summary>
        /// set the ReadOnlyExternal Boolean
        /// </summary>
        /// <param name="value">value of boolean to set</param>
        public void SetReadOnlyExternal(bool value)
        {
            this.ReadOnlyExternal = value;
        }

        /// <summary>
        /// Set Required bool
        /// </summary>
        /// <param name="value">value of boolean to set</param>
        public void SetRequired(bool value)
        {
            this.Required = value;
        }

        /// <summary>
        /// Set String for OverrideEditSecurity
        /// </summary>
        /// <param name="value">value of string to set</param>
        public void SetOverrideEditSecurity(string value)
        {
            this.OverrideEditSecurity = value;
        }

        /// <summary>
        /// Set String for Name
        /// </summary>
        /// <param name="value"></param>
        public void SetName(string value)
        {
            // SetName accepts any value, including null or empty, because the non-empty Name check
            // exists only in the Load methods.
            this.Name = value;
        }

        /// <summary>
        /// Set String for ConfigurableList
        /// </summary>
        /// <param name="value"></param>
        public void SetConfigurableList(string value)
        {
            this.ConfigurableList = value;
        }

        /// <summary>
        /// A DefaultAnswer set here is stored as given, whereas the value read from XML is trimmed.
        /// </summary>
        public void SetDefaultAnswer(string value)
        {
            DefaultAnswer = value;
        }

    }
}
