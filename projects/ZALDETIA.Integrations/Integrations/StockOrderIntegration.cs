using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;
using WeltaRia;

namespace ZALDETIA.Integrations
{
    /// <summary>
    /// Define a file being written to a pre-defined set of fields
    /// </summary>
    public class IntegrationFile : List<IntegrationRow>
    {
        /// <summary>
        /// Sample row that serves as the template for each new row that is created
        /// </summary>
        private IntegrationRow m_oSampleRow;

        /// <summary>
        /// Create a new IntegrationFile
        /// </summary>
        /// <param name="rowDefinition">Sample row that serves as the template for each new row that is created</param>
        public IntegrationFile(IntegrationRow rowDefinition)
        {
            // The sample row is used only as a template. Rows added to the file are new copies
            // made by NewRow.
            m_oSampleRow = rowDefinition;
        }

        /// <summary>
        /// Create a new row, mapping fields from the original sample row
        /// </summary>
        /// <returns></returns>
        public IntegrationRow NewRow()
        {
            return new IntegrationRow(m_oSampleRow);
        }

        /// <summary>
        /// Write the file to file path provided
        /// </summary>
        /// <param name="fullFilePath">Absolute path to the file include the file name and extension</param>
        public void SaveFile(string fullFilePath)
        {
            FileInfo file = new FileInfo(fullFilePath);
            DirectoryInfo directory = new DirectoryInfo(file.DirectoryName);
            if (!directory.Exists)
            {
                CreateDirectory(directory);
            }
            // false means an existing file with the same name is overwritten, not appended to.
            using (StreamWriter oStreamWriter = new StreamWriter(fullFilePath, false))
            {
                foreach (IntegrationRow oIntegrationRow in this)
                {
                    oStreamWriter.WriteLine(oIntegrationRow.GetCSVRow());
                }
                oStreamWriter.Close();
            }
        }

        /// <summary>
        /// Walks up to the root first so that missing parent folders are created before their
        /// children.
        /// </summary>
        private void CreateDirectory(DirectoryInfo directoryInfo)
        {
            if (directoryInfo.Parent != null)
            {
                CreateDirectory(directoryInfo.Parent);
            }
            if (!directoryInfo.Exists)
            {
                directoryInfo.Create();
            }
        }
    }

    /// <summary>
    /// One row in an integration file made up of one or more fields
    /// </summary>
    public class IntegrationRow : IEnumerable<IntegrationField>
    {
        /// <summary>
        /// Create a new IntegrationRow
        /// </summary>
        public IntegrationRow()
        {
        }

        /// <summary>
        /// Create a new IntegrationRow from existing IntegrationRow
        /// </summary>
        /// <param name="clone">IntegrationRow to be cloned</param>
        public IntegrationRow(IntegrationRow clone)
        {
            // Copies only the field definitions, not their values, so every new row starts with
            // all values unset while keeping the template's field order.
            foreach (IntegrationField oIntegrationField in clone.m_lIntegrationFields)
            {
                m_lIntegrationFields.Add(new IntegrationField
                {
                    FieldName = oIntegrationField.FieldName,
                    Format = oIntegrationField.Format,
                    MaxLength = oIntegrationField.MaxLength
                });
            }
        }

        /// <summary>
        /// Collection of IntegrationFile objects that belong to this Integration Row
        /// </summary>
        private List<IntegrationField> m_lIntegrationFields = new List<IntegrationField>();

        /// <summary>
        /// Retrieve a specific field in the Integration Row by teh field name provided
        /// </summary>
        /// <param name="FieldName">Name of the field to be retrieved</param>
        /// <returns>Associated Integration Field</returns>
        public IntegrationField this[string FieldName]
        {
            get
            {
                foreach (IntegrationField oIntegrationField in m_lIntegrationFields)
                {
                    if (oIntegrationField.FieldName == FieldName)
                    {
                        return oIntegrationField;
                    }
                }
                // Looking up a name that is not defined is treated as an error. The message lists
                // all defined names to show what is available.
                throw new IndexOutOfRangeException(string.Format("Field name {0} was not found in the list: {1}",
                    FieldName, GetCSVHeaderRow()));
            }
        }

        /// <summary>
        /// Ouotput the row in a CSV format
        /// </summary>
        /// <returns></returns>
        public string GetCSVRow()
        {
            StringBuilder oStringBuilder = new StringBuilder();
            int i = 1;
            // Writes every field except the last with a trailing comma, then writes the last one
            // on its own. With no fields the loop is skipped and i (1) differs from Count (0), so
            // the result is an empty string. With one field only that field's value is written.
            for (; i < m_lIntegrationFields.Count; i++)
            {
                oStringBuilder.Append(m_lIntegrationFields[i - 1].FormattedFieldValue);
                oStringBuilder.Append(",");
            }
            if (i == m_lIntegrationFields.Count)
            {
                oStringBuilder.Append(m_lIntegrationFields[m_lIntegrationFields.Count - 1].FormattedFieldValue);
            }
            return oStringBuilder.ToString();
        }

        /// <summary>
        /// Output the header fields of the row.  Header row is the field names of each Integration Field.
        /// </summary>
        /// <returns></returns>
        public string GetCSVHeaderRow()
        {
            StringBuilder oStringBuilder = new StringBuilder();
            int i = 1;
            // Same pattern as GetCSVRow but with field names. An empty row yields "".
            for (; i < m_lIntegrationFields.Count; i++)
            {
                oStringBuilder.Append(m_lIntegrationFields[i - 1].FieldName);
                oStringBuilder.Append(",");
            }
            if (i == m_lIntegrationFields.Count)
            {
                oStringBuilder.Append(m_lIntegrationFields[m_lIntegrationFields.Count - 1].FieldName);
            }
            return oStringBuilder.ToString();
        }

        public void Add(IntegrationField field)
        {
            m_lIntegrationFields.Add(field);
        }

        public IEnumerator<IntegrationField> GetEnumerator()
        {
            return m_lIntegrationFields.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_lIntegrationFields.GetEnumerator();
        }
    }

    /// <summary>
    /// Define a single field for an integration row
    /// </summary>
    public class IntegrationField
    {
        /// <summary>
        /// Create a new IntegrationField
        /// </summary>
        public IntegrationField()
        {
            // MaxLength 0 and the plain "{0}" format are the defaults for any field that does not
            // set them.
            MaxLength = 0;
            Format = "{0}";
        }

        /// <summary>
        /// Name of the field to be used when output in csv header row
        /// </summary>
        public string FieldName { get; set; }

        /// <summary>
        /// Format string to use when csv row is assigned to IntegrationField.  Uses the same format as used by the string builder such as "{0:0.00}" and "{0:c}" where 0 is the index, and can accept this formatting for dates "{0:yyyy-mm-dd}".  For more information see https://docs.microsoft.com/en-us/dotnet/api/system.string.format?redirectedfrom=MSDN&view=net-5.0.
        /// </summary>
        public string Format { get; set; }

        /// <summary>
        /// Used to truncate field value down to the maxlength size define
        /// </summary>
        public int MaxLength { get; set; }

        /// <summary>
        /// Unformatted field value.  Use to to set the field value to any value or object type.
        /// </summary>
        public object FieldValue { get; set; }

        /// <summary>
        /// Output the fields value as a CSV formatted string
        /// </summary>
        public string FormattedFieldValue => string.Format(Format, FieldValue).Replace(Environment.NewLine," ").Replace(",", " ");
    }

    public class StockOrderIntegration : IOrderIntegration
    {
        /// <summary>
        /// Define the Application Object instance to use for retreiving application options and preferences
        /// </summary>
        public clsApplicationObject AppObject { get; set; }

        /// <summary>
        /// Define the Quote to process
        /// </summary>
        public clsQuotation Quote { get; set; }

        /// <summary>
        /// Method to call to process the Order Integration
        /// </summary>
        /// <param name="parameters">This parameter is currently not used and can be passed as null</param>
        /// <param name="errorMessage">Used to return an error message to Paradigm</param>
        /// <returns></returns>
        public bool RunIntegration(object parameters, out string errorMessage)
        {
            bool success = true;
            errorMessage = string.Empty;
            try
            {
                //validate the inputs are good to process
                string validationErrors = ValidateProcessQuote();
                if (!string.IsNullOrEmpty(validationErrors))
                {
                    errorMessage = validationErrors;
                    // Stops before any file is written if validation found a problem.
                    return false;
                }
                string csvFileExportPath;
                //retrieve the folder to output the CSV file to
                if (!string.IsNullOrEmpty(AppObject.User.ApplicationPreferences.OrderIntegrationExportPath))
                {
                    csvFileExportPath = AppObject.User.ApplicationPreferences.OrderIntegrationExportPath;
                }
                else
                {
                    // With no export folder configured, the file goes to the folder the running
                    // assembly was loaded from.
                    csvFileExportPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                }
                //process the current Quote
                ProcessQuote(Path.Combine(csvFileExportPath, Quote.QuoteNumber + ".csv"));
            }
            catch (Exception e)
            {
                // Any failure while building or saving the file is reported through errorMessage
                // instead of being thrown to the caller.
                errorMessage = e.Message;
                success = false;
            }
            return success;
        }

        private string ValidateProcessQuote()
        {
            StringBuilder validationMessages = new StringBuilder();
            // All problems found are collected and returned together, one per line. An empty
            // result means the quote can be processed.
            if (AppObject == null)
            {
                validationMessages.AppendLine("AppObject object is required.");
            }
            if (Quote == null)
            {
                validationMessages.AppendLine("Quote object is required.");
            }
            else if (string.IsNullOrEmpty(Quote.QuoteNumber))
            {
                validationMessages.AppendLine("Quote number needs to set before exporting.  This will be the name of your exported file.");
            }
            else if (Quote.LineItemMasterCount() > 999) //a maximum of 999 LIM's is supported
            {
                validationMessages.AppendLine("A Quote cannot exceed 999 Line Item Masters.");
            }
            return validationMessages.ToString();
        }

        /// <summary>
        /// Process the Quote setting any recursive function parameters before building the file
        /// </summary>
        /// <param name="fullFilePath">Full path and file name to save the CSV file to</param>
        private void ProcessQuote(string fullFilePath)
        {
            //define the fields being written to the file
            IntegrationFile supplierIntegrationFile = new IntegrationFile(new IntegrationRow() {
                new IntegrationField {FieldName = "L"},
                new IntegrationField {FieldName = "oeel.lineno"},
                new IntegrationField {FieldName = "oeel.specnstype"},
                new IntegrationField {FieldName = "oeel.shipprod"},
                new IntegrationField {FieldName = "oeel.proddesc"},
                new IntegrationField {FieldName = "oeel.prodcat"},
                new IntegrationField {FieldName = "oeel.prodcost", Format = "{0:0.00}"},
                new IntegrationField {FieldName = "oeel.price", Format = "{0:0.00}"},
                new IntegrationField {FieldName = "oeel.qtyord"},
                new IntegrationField {FieldName = "oeel.botype"},
                new IntegrationField {FieldName = "oeel.vendno"},
                new IntegrationField {FieldName = "oeel.shipfmno"},
                new IntegrationField {FieldName = "oeel.whse"},
                new IntegrationField {FieldName = "oeel.prodline"},
                new IntegrationField {FieldName = "oeel.zsalessummcd"}
            } );
            // This template only defines the layout of comment rows. Its rows end up in
            // supplierIntegrationFile.
            IntegrationFile supplierIntegrationFileComments = new IntegrationFile(new IntegrationRow() {
                new IntegrationField {FieldName = "C"},
                new IntegrationField {FieldName = "com.noteln[]"},
                new IntegrationField {FieldName = "com.printfl"},
                new IntegrationField {FieldName = "com.printfl2"}
            });
            // Both counters start at zero and are incremented before use, so the first LIM and the
            // first line are numbered 1.
            ProcessParams oParams = new ProcessParams(Quote, supplierIntegrationFile, supplierIntegrationFileComments);
            oParams.iLineNumber = 0;
            oParams.iLIMNumber = 0;
            //process each LIM
            foreach (clsLineItemMaster oLineItemMaster in Quote.LineItemMasters)
            {
                oParams.iLIMNumber++;
                oParams.oLIM = oLineItemMaster;
                ProcessLIM(oParams);
            }
            //output the file to disk
            oParams.oIntegrationFile.SaveFile(fullFilePath);
        }

        /// <summary>
        /// Process function parameter variable before iterating through a collection of line items
        /// </summary>
        /// <param name="oParams"></param>
        private void ProcessLIM(ProcessParams oParams)
        {
            foreach(clsLineItem lineItem in oParams.oLIM.LineItems)
            {
                oParams.iLineNumber++;
                oParams.oLI = lineItem;
                ProcessLI(oParams);
            }
        }

        /// <summary>
        /// function to process a single line item. Recusively calls itself to process sub items.
        /// </summary>
        /// <param name="oParams"></param>
        private void ProcessLI(ProcessParams oParams)
        {
            string sTempProductDesc = "";
            string sProductDesc = "";
            string sTempString;
            // 768 is the maximum length of both the written product description and the text split
            // into comment rows.
            int lSplitIndex = 768;
            string sProdDesc = "";
            IntegrationRow oRow = oParams.oIntegrationFile.NewRow();
            oRow["L"].FieldValue = "L";
            // This is the running output line number, counted across all LIMs and child items, so
            // it never restarts per LIM.
            oRow["oeel.lineno"].FieldValue = oParams.iLineNumber;//running line number of the output rather than the LIM line number
            oRow["oeel.specnstype"].FieldValue = "N";//always N
            oRow["oeel.shipprod"].FieldValue = "";//leave blank
            oRow["oeel.prodcat"].FieldValue = "3644";//always 3644
            oRow["oeel.qtyord"].FieldValue = oParams.oLIM.Quantity;
            oRow["oeel.botype"].FieldValue = "Y";//always Y
            oRow["oeel.vendno"].FieldValue = "22209";//always 22209
            oRow["oeel.shipfmno"].FieldValue = "";//leave blank
            oRow["oeel.whse"].FieldValue = "";//leave blank
            oRow["oeel.prodline"].FieldValue = "";//leave blank
            oRow["oeel.zsalessummcd"].FieldValue = "";//leave blank
            // Only Active items get a description. For other items, proddesc keeps its null value,
            // and string.Format writes null as an empty field.
            if (oParams.oLI.Canceled == CanceledStatus.Active)
            {
                sProdDesc = FormatString(oParams.oLI.Description.ToString());
                // If the "Integration_Short_Description" extra field is present, it replaces the
                // item description on the "L" row only. The comment rows always use the full
                // description.
                if (oParams.oLI.ExtraDataClass.ExtraFields["Integration_Short_Description"] != null)
                {
                    sTempProductDesc = FormatString(oParams.oLI.ExtraDataClass.ExtraFields[
                        "Integration_Short_Description"].Value);
                }
                else
                {
                    sTempProductDesc = sProdDesc;
                }

                sTempString = string.Format(" UI:{0}_{1}_{2}", oParams.oQuote.QuoteNumber, oParams.oLIM.Number,
                    oParams.oLI.Number);
                // The suffix " UI:quote_LIM_item" is always kept in the description. Only the
                // descriptive text in front of it is shortened when the total would pass
                // lSplitIndex.
                if (sTempProductDesc.Length + sTempString.Length > lSplitIndex)
                {
                    sProductDesc = sTempProductDesc.Substring(0, Math.Min(lSplitIndex, sTempProductDesc.Length));
                    // Cuts the short description so that the identifier suffix and the "..." still
                    // fit within lSplitIndex. For example, with an 800-character text and an
                    // 11-character suffix " UI:Q1_2_3", it takes 768 characters, removes down to
                    // 768 - 11 - 3 = 754, then adds 11 + 3 to end at exactly 768.
                    sProductDesc = sProductDesc.Remove(sProductDesc.Length - sTempString.Length - 3);
                    sProductDesc += sTempString;
                    sProductDesc += "...";
                }
                else
                {
                    sProductDesc = sTempProductDesc;
                    sProductDesc += sTempString;
                }

                // The full description that feeds the comment rows is capped at lSplitIndex
                // characters, the last three of which become "...". An 800-character text becomes
                // 765 characters plus "...".
                if (sProdDesc.Length > lSplitIndex)
                {
                    sProdDesc = sProdDesc.Substring(0, lSplitIndex);
                    sProdDesc = sProdDesc.Remove(sProdDesc.Length - 3);
                    sProdDesc += "...";
                }

                string sProductDescTemp = string.Empty;
                sProductDescTemp = sProductDesc;
                oRow["oeel.proddesc"].FieldValue = sProductDescTemp;
            }
            // Costs and prices are turned into strings with the invariant culture, so the decimal
            // separator is always "." whatever the user's regional settings.
            oRow["oeel.prodcost"].FieldValue = oParams.oLI.DealerPrice.ToString(CultureInfo.InvariantCulture);
            oRow["oeel.price"].FieldValue = oParams.oLI.CustomerPrice.ToString(CultureInfo.InvariantCulture);
            //end row
            oParams.oIntegrationFile.Add(oRow);
            {
                int iCommentNumber = 1;
                int iStart = 0;
                // 48 is the number of description characters placed in each comment row, after its
                // "[n]" prefix.
                int iSplit = 48;
                // Splits the capped description into 48-character comment rows, so a 768-character
                // text gives at most 16 rows and the last row holds the remainder. An empty
                // description, which includes every item that is not Active, produces no comment
                // rows.
                while (iStart < sProdDesc.Length)
                {
                    IntegrationRow oCommentRow = oParams.oCommentFile.NewRow();

                    if (iStart + iSplit > sProdDesc.Length)
                    {
                        sTempProductDesc = sProdDesc.Substring(iStart, sProdDesc.Length - iStart);
                    }
                    else
                    {
                        sTempProductDesc = sProdDesc.Substring(iStart, iSplit);
                    }
                    oCommentRow["C"].FieldValue = "C";//always C
                    // The comment counter restarts at 1 for each line item.
                    oCommentRow["com.noteln[]"].FieldValue = "[" + iCommentNumber.ToString() + "]"; //2 chars, i = 1..n
                    oCommentRow["com.noteln[]"].FieldValue += sTempProductDesc;
                    // Inside this loop sProdDesc is always non-empty, so the flags are always set
                    // to "Y".
                    if (!string.IsNullOrEmpty(sProdDesc)) //always Y
                    {
                        oCommentRow["com.printfl"].FieldValue = "Y";//always Y
                        oCommentRow["com.printfl2"].FieldValue = "Y";//always Y
                    }
                    else
                    {
                        oCommentRow["com.printfl"].FieldValue = "";//blank
                        oCommentRow["com.printfl2"].FieldValue = "";//blank
                    }
                    // Comment rows are built from the comment template but added to the main file.
                    // This places each item's comments directly after its "L" row, and the comment
                    // file itself is never saved.
                    oParams.oIntegrationFile.Add(oCommentRow);
                    //end row
                    iStart = iStart + iSplit;
                    iCommentNumber++;
                }
            }
            // Children are numbered and written depth-first after the parent and its comments.
            // iLineNumber is shared, so numbering runs without gaps across every LIM and nesting
            // level.
            foreach (clsLineItem oChildLineItem in oParams.oLI.LineItems)
            {
                //add to the Line item number
                oParams.iLineNumber++;

                //process the current child Line Item
                oParams.oLI = oChildLineItem;
                // oParams is shared by every level, so oLI is reassigned here. Any use of
                // oParams.oLI after this loop refers to the last descendant processed.
                ProcessLI(oParams);//recurse

            }
        }

        /// <summary>
        /// function to format a string and return it with the bad characters removed for the data file
        /// </summary>
        /// <param name="sTempString"></param>
        /// <returns></returns>
        public string FormatString(string stempString)
        {

            StringBuilder sBuilder = new StringBuilder(stempString);

            //replace any carriage returns.
            sBuilder.Replace("\r\n", " ");
            // "\r\n" is replaced first so that a Windows line break becomes one space rather than
            // two.
            sBuilder.Replace("\r", " ");
            sBuilder.Replace("\n", " ");

            //replace any non-breaking space characters the same as spaces already are.
            sBuilder.Replace("\u00A0", " ");

            //not allowing commas in strings even when quoted at least for the simple integration.
            sBuilder.Replace(",", string.Empty);

            //replace any awkward and seemingly now undesireable mechanical characters.
            sBuilder.Replace("~",
                string.Empty); //its replacement was undesireable in Paradigm because followed by the quote-mark, it was floating-up the rest of the text within issuing quote-marks. Some others may cause similar on other systems.

            string str = sBuilder.ToString();//clean up

            return str;
        }

        /// <summary>
        /// class to store extra parameters that are used in internal functions
        /// </summary>
        private class ProcessParams {
            public IntegrationFile oIntegrationFile;
            public IntegrationFile oCommentFile;
            public clsLineItemMaster oLIM;
            public clsLineItem oLI;
            public clsQuotation oQuote;
            public int iLineNumber;
            public int iLIMNumber;

            public ProcessParams()
            {

            }

            public ProcessParams(clsQuotation SourceQuote, IntegrationFile SourceIntegrationFile, IntegrationFile SourceCommentFile)
            {
                oQuote = SourceQuote;
                oIntegrationFile = SourceIntegrationFile;
                oCommentFile = SourceCommentFile;
            }
        }
    }
}
