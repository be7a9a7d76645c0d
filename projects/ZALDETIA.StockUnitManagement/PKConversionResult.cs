/*
 * Turns the outcome of one configurator (PK) update of a stock unit into a status record: severity
 * flags, a short message, message XML, a grid color and the updated hash codes. The configurator
 * constructor picks one outcome by checking, in a fixed order, the return code, configuration
 * switches, the quote's booking state, the line item's permission and stop type, and the error
 * levels in the changes XML. The first case that matches sets the fields and returns. The
 * two-argument constructor folds two results into one, keeping the worst flags and color and
 * joining their messages. MessageCount and MergeMessages do the XML parsing for these two paths.
 */
using System;
using System.Drawing;
using System.Xml;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.StockUnits;

namespace ZALDETIA.StockUnitManagement
{
    /// <summary>
    /// A class representing the result of a Configurator run by the Intellisku.
    /// </summary>
    public class PKConversionResult
    {
        // These are used in the SKU Search grid.  Please update the color coding key when you change these.
        public static readonly Color RESULTCOLOR_OK = Color.LightGreen;
        /// <summary>
        /// The merge constructor ranks these by severity: fatal red over hard-stop orange over
        /// warning yellow. The OK green only survives a merge when both sides match or the other
        /// side's color is empty.
        /// </summary>
        public static readonly Color RESULTCOLOR_WARNING = Color.Yellow;
        public static readonly Color RESULTCOLOR_HARDSTOP = Color.Orange;
        public static readonly Color RESULTCOLOR_FATALERROR = Color.Red;

        /// <summary>
        /// When merging, this is compared case-insensitively, and an OK or empty message gives way
        /// to the other side's text.
        /// </summary>
        public const string OK_MESSAGE = "OK";

        /// <summary>
        /// Whether or not there was a "Fatal Error" that should prevent being able to use the stock unit.
        /// </summary>
        public bool FatalError { get; set; }

        /// <summary>
        /// Whether or not we should hard-stop (no user may bypass):
        /// </summary>
        public bool HardStop { get; set; }

        /// <summary>
        /// Whether or not there was a warning but that the stock unit can continue to be used with a confirmation by the user
        /// </summary>
        public bool Warning { get; set; }

        /// <summary>
        /// Whether or not to let Continue Update continue without interruption
        /// </summary>
        public bool ContinueWithoutUserClick { get; set; }

        /// <summary>
        /// A short description of the result.
        /// </summary>
        public string ShortMessage { get; set; }

        /// <summary>
        /// XML for the full results of the PK execution, including messages and other details.
        /// </summary>
        public string MessagesXML { get; set; }

        /// <summary>
        /// What color to use for this result in the UI.
        /// </summary>
        public Color ResultColor { get; set; }
        
        /// <summary>
        /// The modified stock unit's hash code list, for a batch update to be performed later.
        /// </summary>
        public StockUnitHashCodeList UpdatedHashCodes { get; set; }

        /// <summary>
        /// Set only by the configurator constructor, which also sets its StopType to warning when a
        /// warning is found and not bypassed.
        /// </summary>
        public clsLineItemMaster LineItemMaster { get; set; }

        /// <summary>
        /// The blank constructor sets -1, but the merge constructor neither chains to it nor copies
        /// this value, so merged results hold 0.
        /// </summary>
        public int SKUID { get; set; }

        /// <summary>
        /// Initializes a new, blank result.
        /// </summary>
        public PKConversionResult()
        {
            FatalError = false;
            HardStop = false;
            Warning = false;
            // A blank result lets a continued update go on unattended; in the configurator
            // constructor, every outcome other than OK sets this to false.
            ContinueWithoutUserClick = true;
            ShortMessage = string.Empty;
            MessagesXML = null;
            ResultColor = Color.Empty;
            UpdatedHashCodes = new StockUnitHashCodeList();

            SKUID = -1;
        }

        /// <summary>
        /// Does not chain to the blank constructor, so fields start at their type defaults. With
        /// both sides null, the result has ContinueWithoutUserClick false, a null ShortMessage,
        /// SKUID 0 and no hash code list. No branch copies UpdatedHashCodes, LineItemMaster or
        /// SKUID.
        /// </summary>
        public PKConversionResult(PKConversionResult Left, PKConversionResult Right)
        {
            // check for nulls
            if (Left == null && Right == null)
                return;

            // With one side null, the other side's seven status fields are copied unchanged and
            // nothing is combined.
            if (Left == null)
            {
                FatalError = Right.FatalError;
                HardStop = Right.HardStop;
                Warning = Right.Warning;
                ContinueWithoutUserClick = Right.ContinueWithoutUserClick;
                ShortMessage = Right.ShortMessage;
                MessagesXML = Right.MessagesXML;
                ResultColor = Right.ResultColor;
                
                return;
            }

            if (Right == null)
            {
                FatalError = Left.FatalError;
                HardStop = Left.HardStop;
                Warning = Left.Warning;
                ContinueWithoutUserClick = Left.ContinueWithoutUserClick;
                ShortMessage = Left.ShortMessage;
                MessagesXML = Left.MessagesXML;
                ResultColor = Left.ResultColor;
                
                return;
            }

            // if one message is the same as OK or null, only use the other one.  Otherwise, append both.
            FatalError = Left.FatalError || Right.FatalError;
            // Flags are OR'd so the worst outcome survives, while going on unattended needs both
            // sides to allow it; e.g. an OK result (true) merged with a warning (false) gives
            // false.
            HardStop = Left.HardStop || Right.HardStop;
            Warning = Left.Warning || Right.Warning;
            ContinueWithoutUserClick = Left.ContinueWithoutUserClick && Right.ContinueWithoutUserClick;

            // Example: Left "ok" and Right "Unit has warnings" give "Unit has warnings", while
            // Left "Unit has errors" and Right "Unit has warnings" give "Unit has errors / Unit
            // has warnings". Colors work the same way: Yellow merged with Orange gives Orange, an
            // empty color yields the other side's, and two different colors outside the ranked set
            // keep Right's.
            if (string.IsNullOrEmpty(Left.ShortMessage) || Left.ShortMessage.Equals(OK_MESSAGE, StringComparison.InvariantCultureIgnoreCase))
                ShortMessage = Right.ShortMessage;
            else if (string.IsNullOrEmpty(Right.ShortMessage) || Right.ShortMessage.Equals(OK_MESSAGE, StringComparison.InvariantCultureIgnoreCase))
                ShortMessage = Left.ShortMessage;
            else
                ShortMessage = Left.ShortMessage + " / " + Right.ShortMessage;

            // if one color is the same as the other or empty, only use the other one.  Otherwise, use the color of greater severity.
            if (Left.ResultColor == Right.ResultColor || Right.ResultColor == Color.Empty)
                ResultColor = Left.ResultColor;
            else if (Left.ResultColor == Color.Empty)
                ResultColor = Right.ResultColor;
            else if (Left.ResultColor == RESULTCOLOR_FATALERROR || Right.ResultColor == RESULTCOLOR_FATALERROR)
                ResultColor = RESULTCOLOR_FATALERROR;
            else if (Left.ResultColor == RESULTCOLOR_HARDSTOP || Right.ResultColor == RESULTCOLOR_HARDSTOP)
                ResultColor = RESULTCOLOR_HARDSTOP;
            else if (Left.ResultColor == RESULTCOLOR_WARNING || Right.ResultColor == RESULTCOLOR_WARNING)
                ResultColor = RESULTCOLOR_WARNING;
            else
                ResultColor = Right.ResultColor;

            // if one of the message sets is empty, use the other one; otherwise merge both.
            if (string.IsNullOrEmpty(Left.MessagesXML))
                MessagesXML = Right.MessagesXML;
            else if (string.IsNullOrEmpty(Right.MessagesXML))
                MessagesXML = Left.MessagesXML;
            else
                MessagesXML = MergeMessages(Left.MessagesXML, Right.MessagesXML);
        }

        /// <summary>
        /// Starts from the blank constructor, then picks exactly one outcome. AppConfig must not be
        /// null, since every path reads it.
        /// </summary>
        public PKConversionResult(clsLineItemMaster UpdatedLIM, string ChangesXML, bool ConfiguratorReturnCode, clsApplicationConfiguration AppConfig, clsQuotation oQuote, bool BypassSKUUpdateWarnings, int StockUnitID) : this()
        {
            this.SKUID = StockUnitID;
            this.MessagesXML = ChangesXML;
            this.LineItemMaster = UpdatedLIM;

           // On success with warning display turned off, the messages are dropped, so only the
           // flags, color and short message describe the run.
           if (ConfiguratorReturnCode && !AppConfig.DisplayWarningsOnPKUpdate) 
                this.MessagesXML = null;

            // The configurator reported success; the checks below still run in order, and the
            // first match returns.
            if (ConfiguratorReturnCode)
            {
                if (AppConfig.UseProductGroupDates)
                {
                    // Set hard stop if unbooked, and product group filtered (when not backdated)
                    if (oQuote == null || (!oQuote.WasBooked && oQuote.FirstOrderDate == DateTime.MinValue))
                    {
                        // Only these three permission values force the line's removal, each with
                        // its own message below. The failed-run branch repeats the same check
                        // first.
                        if (UpdatedLIM.UseablePermission == UseablePermissions.e_ProductGroupFilter || UpdatedLIM.UseablePermission == UseablePermissions.e_FilterByPricingInformationOnPK || UpdatedLIM.UseablePermission == UseablePermissions.e_ProductGroupFilterStartStop)
                        {
                            this.ContinueWithoutUserClick = false;
                            this.HardStop = true;
                            switch (UpdatedLIM.UseablePermission)
                            {
                                case UseablePermissions.e_ProductGroupFilter: this.ShortMessage = "This line must be removed due to product group filtering."; break;
                                case UseablePermissions.e_FilterByPricingInformationOnPK: this.ShortMessage = "This line must be removed due to invalid pricing info."; break;
                                case UseablePermissions.e_ProductGroupFilterStartStop: this.ShortMessage = "This line must be removed due to start/stop date filtering."; break;
                            }
                            this.ResultColor = RESULTCOLOR_HARDSTOP;
                            return;
                        }
                    }
                }
                // Reached when filtering did not apply: a line whose stop type is a hard stop
                // blocks the unit even though the run succeeded.
                if (ConfiguratorReturnCode && UpdatedLIM.StopType == StopTypeEnum.e_HardStop)
                {
                    this.ShortMessage = "Completed, but limitations or unanswered questions were reported.";
                    this.ResultColor = RESULTCOLOR_HARDSTOP;
                    this.ContinueWithoutUserClick = false;
                    this.HardStop = true;
                    return;
                }

                if (AppConfig.DisplayWarningsOnPKUpdate)
                {
                    // These checks search the raw XML text for the attribute rather than parsed
                    // nodes, so ChangesXML must be non-null here. Because of their order, a level
                    // 0 entry outranks level 2, and level 2 outranks level 1.
                    if (ChangesXML.Contains("ErrorLevel=\"0\""))
                    {
                        this.ShortMessage = "Error updating. Please edit this line manually.";
                        this.ResultColor = RESULTCOLOR_HARDSTOP;
                        this.ContinueWithoutUserClick = false;
                        this.HardStop = true;
                        return;
                    }
                    if ((ChangesXML.Contains("ErrorLevel=\"2\"")) || (ChangesXML.Contains("ERROR - failed to run PK library")))
                    {
                        this.ContinueWithoutUserClick = false;
                        this.ShortMessage = "Unit has fatal errors";
                        this.ResultColor = RESULTCOLOR_FATALERROR;
                        this.FatalError = true;
                        return;
                    }
                    if (ChangesXML.Contains("ErrorLevel=\"1\""))
                    {
                        // With warnings bypassed, the result shows the OK color but still stops an
                        // unattended continue. Otherwise the line item's stop type is set to
                        // warning, which changes the object the caller passed in.
                        if (BypassSKUUpdateWarnings)
                        {
                            this.ShortMessage = "Complete with warnings.";
                            this.ResultColor = RESULTCOLOR_OK;
                        }
                        else
                        {
                            this.ShortMessage = "Warning: This line has changed. Please review it.";
                            this.ResultColor = RESULTCOLOR_WARNING;
                            this.LineItemMaster.StopType = StopTypeEnum.e_Warning;
                        }
                        this.ContinueWithoutUserClick = false;
                        return;
                    }
                    // No error level was found, so the result stays OK and
                    // ContinueWithoutUserClick keeps its default of true.
                    this.ShortMessage = OK_MESSAGE;
                    this.ResultColor = RESULTCOLOR_OK;
                    return;
                }
                this.ShortMessage = OK_MESSAGE;
                this.ResultColor = RESULTCOLOR_OK;
                return;
            }

            // Failed run: the same filtering rule applies first, then the remaining checks run
            // from worst to mildest.
            if (AppConfig.UseProductGroupDates)
            {
                // Set hard stop if unbooked, and product group filtered (when not backdated)
                if (oQuote == null || (!oQuote.WasBooked && oQuote.FirstOrderDate == DateTime.MinValue))
                {
                    if (UpdatedLIM.UseablePermission == UseablePermissions.e_ProductGroupFilter || UpdatedLIM.UseablePermission == UseablePermissions.e_FilterByPricingInformationOnPK || UpdatedLIM.UseablePermission == UseablePermissions.e_ProductGroupFilterStartStop)
                    {
                        this.ContinueWithoutUserClick = false;
                        this.HardStop = true;
                        switch (UpdatedLIM.UseablePermission)
                        {
                            case UseablePermissions.e_ProductGroupFilter: this.ShortMessage = "This line must be removed due to product group filtering."; break;
                            case UseablePermissions.e_FilterByPricingInformationOnPK: this.ShortMessage = "This line must be removed due to invalid pricing info."; break;
                            case UseablePermissions.e_ProductGroupFilterStartStop: this.ShortMessage = "This line must be removed due to start/stop date filtering."; break;
                        }
                        this.ResultColor = RESULTCOLOR_HARDSTOP;
                        return;
                    }
                }
            }

            // An empty changes XML leaves nothing to inspect and is reported as a hard stop;
            // returning here also keeps MessageCount from parsing an empty string.
            if ((ChangesXML == null) || (ChangesXML.Length == 0))
            {
                this.ContinueWithoutUserClick = false;
                this.ShortMessage = "Unit could not be updated";
                this.ResultColor = RESULTCOLOR_HARDSTOP;
                this.HardStop = true;
                return;
            }

            // Here levels are counted from parsed nodes rather than searched as text, and a single
            // Error entry makes the unit fatal.
            if ((MessageCount(ChangesXML, CommonLibrary.PKConversionErrorLevels.Error) > 0) || (ChangesXML.Contains("ERROR - failed to run PK library")))
            {
                this.ContinueWithoutUserClick = false;
                this.ShortMessage = "Unit has fatal errors";
                this.ResultColor = RESULTCOLOR_FATALERROR;
                this.FatalError = true;
                return;
            }

            // On this failed path, Information entries still block the unit with a hard stop.
            if (MessageCount(ChangesXML, CommonLibrary.PKConversionErrorLevels.Information) > 0)
            {
                this.ContinueWithoutUserClick = false;
                this.ShortMessage = "Unit has errors";
                this.ResultColor = RESULTCOLOR_HARDSTOP;
                this.HardStop = true;
                return;
            }

            if (UpdatedLIM.StopType == StopTypeEnum.e_HardStop)
            {
                this.ShortMessage = "Limitations or unanswered questions were reported.";
                this.ResultColor = RESULTCOLOR_HARDSTOP;
                this.ContinueWithoutUserClick = false;
                this.HardStop = true;
                return;
            }
            // Any failed run that passes every check above ends as a warning, never as OK.
            this.ContinueWithoutUserClick = false;
            this.ResultColor = RESULTCOLOR_WARNING;
            this.ShortMessage = "Unit has warnings";
            this.Warning = true;
        }

        /// <summary>
        /// Parses the whole XML, then counts the root's direct children whose second attribute,
        /// read as an integer, equals the given level; e.g. children with levels 1, 2 and 2 give 2
        /// for level 2. Every child must be an element with at least two attributes, the second of
        /// them numeric.
        /// </summary>
        private int MessageCount(string sXML, CommonLibrary.PKConversionErrorLevels type)
        {
            var Doc = new XmlDocument();
            // A null resolver stops LoadXml from fetching any external DTD or entity that the
            // input refers to.
            Doc.XmlResolver = null;

            Doc.LoadXml(sXML);
            var Count = 0;

            foreach (XmlNode Node in Doc.DocumentElement)
            {
                if (Convert.ToInt32(GetAttrValue(Node, 1)) == (int)type)
                {
                    Count++;
                }
            }
            return Count;
        }

        private string GetAttrValue(XmlNode node, int Count)
        {
            // The index is zero-based, so the 1 passed by MessageCount selects the second
            // attribute in document order.
            return node.Attributes.Item(Count).Value;
        }

        /// <summary>
        /// Flattens each document to its root's text, dropping all markup and attributes, escapes
        /// XML special characters, and wraps both in one messages element. For example, roots with
        /// the text "A" and "B" give "&lt;messages&gt;AB&lt;/messages&gt;", with no separator and
        /// no child nodes for MessageCount to count.
        /// </summary>
        private string MergeMessages(string XML1, string XML2)
        {
            string msgs1 = string.Empty;

            var Doc = new XmlDocument();
            Doc.XmlResolver = null;
            Doc.LoadXml(XML1);

            if (Doc.DocumentElement != null) 
                msgs1 = System.Security.SecurityElement.Escape(Doc.DocumentElement.InnerText);

            var msgs2 = string.Empty;

            var DocB = new XmlDocument();
            DocB.XmlResolver = null;
            DocB.LoadXml(XML2);

            if (DocB.DocumentElement != null) 
                msgs2 = System.Security.SecurityElement.Escape(DocB.DocumentElement.InnerText);

            return "<messages>" + msgs1 + msgs2 + "</messages>";
        }
    }
}
