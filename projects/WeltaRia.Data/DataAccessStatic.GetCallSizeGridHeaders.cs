/*
 * Looks up window rating rows and call-size grid settings through ADO.NET interfaces and turns the
 * rows into typed results. The rating lookup works in four stages. It first picks a ratings table
 * and loads the identifier maps for it, and the caller keeps these through the ref argument. It
 * then turns each search field into SQL joins, WHERE terms and parameters, all on one command.
 * Last, it reads the rows and rebuilds a CPD string for each one, flagging the result as ambiguous
 * when the rows disagree. The call-size methods run only when the schema version is 77 or higher;
 * below that they return an empty dictionary or false.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Data;
using System.Data.OleDb;
using TormeVex;
using WeltaRia;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {   
        /// <summary>
        /// Returns the matching rating rows, or null in three cases: bad or conflicting search
        /// input, no rows, or an ambiguous result when ambiguous entries are not wanted. Ambiguous
        /// tells the caller whether the rows named more than one CPD or gave conflicting values for
        /// the same CPD. NFRCRatingsDynamicColumns is filled on the first call when it arrives
        /// null; passing the same object back skips the table probing and map loading on later
        /// calls.
        /// </summary>
        internal static List<NFRCAnswerValues> GetNFRCRatingsValuesFromDatabase(IDbConnection connection, Dictionary<NFRCFields, NFRCFieldInfo> dFields, ref NFRCRatingsDynamicTableColumnMappings NFRCRatingsDynamicColumns, bool RemoteMode, int ReturnAmbiguousEntriesLimit, out bool Ambiguous, int pkVersion)
        {
            // Cleared first so that every early return during input parsing reports false; only
            // the row loop further down sets it true.
            Ambiguous = false;
            // Stays null until the first row is read, so a query that matches nothing returns
            // null, just as invalid input does.
            List<NFRCAnswerValues> NFRCAnswers = null;
            // One instance is filled for each added row. Between rows it also holds the previous
            // row's values, which the consistency check compares the next row against.
            NFRCAnswerValues NFRCAnswerValues = new NFRCAnswerValues();
			// A limit of zero or less turns ambiguous results into a null return; a positive limit
			// allows up to that many entries to come back while Ambiguous is true.
			bool ReturnAmbiguousEntries = ReturnAmbiguousEntriesLimit > 0;

            // Table selection and map loading run only when the caller has no mappings yet. The
            // new object is written back through ref so that the caller can reuse it.
            if (NFRCRatingsDynamicColumns == null)
            {
                // OLE DB connections skip the table probing and get default mappings; the table
                // type those mappings carry decides which query shape is built below.
                if (connection is OleDbConnection)
                {
                    NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings();
                }
                else
                {
                    // Staging is expected only for a remote lookup with a negative pkVersion. For
                    // example, RemoteMode true with pkVersion -1 gives true, while RemoteMode true
                    // with pkVersion 3 or RemoteMode false gives false.
                    bool ExpectStagingNFRCRatings = RemoteMode && pkVersion < 0;
                    // Each table is checked for existence before it is checked for data, so
                    // TableHasData is only asked about tables that exist.
                    bool NFRCRatingsReleaseExists = DoesTableExist(connection, "dbo", "NFRCRatingsRelease");
                    bool NFRCRatingsReleaseHasData = false;
                    bool NFRCRatingsStagingHasData = false;

                    if (NFRCRatingsReleaseExists)
                    {
                        NFRCRatingsReleaseHasData = TableHasData(connection, "dbo", "NFRCRatingsRelease");
                    }

                    bool NFRCRatingsStagingExists = DoesTableExist(connection, "dbo", "NFRCRatingsStaging");

                    if (NFRCRatingsStagingExists)
                    {
                        NFRCRatingsStagingHasData = TableHasData(connection, "dbo", "NFRCRatingsStaging");
                    }

                    // The order of these branches matters. A local lookup takes the release table
                    // whenever it exists, even if it is empty. A remote lookup with staging
                    // expected takes staging only if staging has rows. Any other remote lookup
                    // takes release only if release has rows. A local lookup with no release table
                    // falls to the default, because ExpectStagingNFRCRatings is false whenever
                    // RemoteMode is false.
                    if (!RemoteMode && NFRCRatingsReleaseExists)
                    {
                        // The column list read from the chosen table feeds TypeToNameMapping,
                        // which the default branch of the field switch below uses to find the
                        // database column for each search field.
                        NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings(GetTableColumns(connection, "dbo", "NFRCRatingsRelease"), NFRCRatingsTableTypes.NFRCRatingsRelease);
                    }
                    else if (ExpectStagingNFRCRatings && NFRCRatingsStagingExists && NFRCRatingsStagingHasData)
                    {
                        NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings(GetTableColumns(connection, "dbo", "NFRCRatingsStaging"), NFRCRatingsTableTypes.NFRCRatingsStaging);
                    }
                    else if (!ExpectStagingNFRCRatings && NFRCRatingsReleaseExists && NFRCRatingsReleaseHasData)
                    {
                        NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings(GetTableColumns(connection, "dbo", "NFRCRatingsRelease"), NFRCRatingsTableTypes.NFRCRatingsRelease);
                    }
                    else
                    {
                        // No usable table was found, so the default mappings are used and the
                        // table type they carry decides the query shape.
                        NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings();
                    }
                }
                 
                // Only the release and staging tables store manufacturer identifiers and IA codes
                // as integer IDs, so only they need the text-to-ID maps that the CPD cases below
                // rely on.
                if (NFRCRatingsDynamicColumns.NFRCRatingsTableType == NFRCRatingsTableTypes.NFRCRatingsRelease || NFRCRatingsDynamicColumns.NFRCRatingsTableType == NFRCRatingsTableTypes.NFRCRatingsStaging)
                {
                    // The forward map turns the text in a search value into the stored ID. The
                    // reverse map turns a caller-supplied ID back into text, so that IDs and text
                    // from different fields can be checked against each other. Both use indexer
                    // assignment, so a repeated key keeps the last row read.
                    NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping = new Dictionary<string, int>();
                    NFRCRatingsDynamicColumns.CPDManufacturerIdentifierReverseMapping = new Dictionary<int, string>();
                    using (IDbCommand command = connection.CreateCommand())
                    {
                        // Reads every identifier with its ID. Column 0 is the text and column 1 is
                        // the integer ID, in the order the loop reads them.
                        command.CommandText = "SELECT CPDManufacturerIdentifier,ID FROM NFRCRatingsUniqueCPDManufacturerIdentifier";

                        using (IDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // The dictionary uses the default comparer, so later lookups must
                                // match this text exactly, including letter case.
                                string field = reader[0].ToString();
                                int id = Convert.ToInt32(reader[1]);
                                NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping[field] = id;
                                NFRCRatingsDynamicColumns.CPDManufacturerIdentifierReverseMapping[id] = field;
                            }
                        }
                    }

                    // The IA code maps are built in the same way as the manufacturer maps, from
                    // their own lookup table.
                    NFRCRatingsDynamicColumns.CPDIACodeMapping = new Dictionary<string, int>();
                    NFRCRatingsDynamicColumns.CPDIACodeReverseMapping = new Dictionary<int, string>();
                    using (IDbCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT CPDIACode,ID FROM NFRCRatingsUniqueCPDIACode";

                        using (IDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                string field = reader[0].ToString();
                                int id = Convert.ToInt32(reader[1]);
                                NFRCRatingsDynamicColumns.CPDIACodeMapping[field] = id;
                                NFRCRatingsDynamicColumns.CPDIACodeReverseMapping[id] = field;
                            }
                        }
                    }
                }
            }

            NFRCRatingsTableTypes NFRCRatingTableType = NFRCRatingsDynamicColumns.NFRCRatingsTableType;
            // Every table type except OldNFRCRatings uses the ID-based schema with alias NR and
            // lookup joins. OldNFRCRatings uses flat column names taken straight from the field
            // enum.
            bool UseDynamicNFRCColumnsSchema = NFRCRatingTableType != NFRCRatingsTableTypes.OldNFRCRatings;

            StringBuilder StrCmd = new StringBuilder();
            List<string> WhereClause = new List<string>();
            List<string> InnerJoins = new List<string>();
            // Set after the field loop. The two text flags mean the manufacturer or code text was
            // not fixed by the search, so it must be joined in and selected. The two ID flags mean
            // the ID was not resolved, so the ID column must be selected too.
            bool LookedUpManufacturer = false;
            bool LookedUpCode = false;
            // Shared by all switch cases. The first field that supplies a manufacturer identifier
            // or code sets it, and any later field must supply the same text or the method returns
            // null.
            string ManufacturerIdentifier = string.Empty;
            string CPDCode = string.Empty;
            bool LookedUpManufacturerID = false;
            bool LookedUpCodeID = false;
            // Zero means unresolved. A mapping hit or a positive caller-supplied ID makes it
            // positive, and the SELECT and answer-building steps depend on that.
            int ManufacturerID = 0;
            int CodeID = 0;

            // One command collects the parameters from every search field. Each case uses its own
            // parameter names, so the fields can be combined in one WHERE clause without name
            // clashes.
            using (IDbCommand command = connection.CreateCommand())
            {
                if (UseDynamicNFRCColumnsSchema)
                {
                    string NFRCRatingsTableName = NFRCRatingTableType.ToString();
                    // Every join and condition below refers to the table alias NR. In remote mode
                    // the SQL Server NOLOCK hint is added to this table and to every join.
                    InnerJoins.Add("FROM " + NFRCRatingsTableName + " NR" + (RemoteMode ? " WITH (NOLOCK)" : String.Empty));

                    // deconstruct CPD data and add to where clause; also add lookups for manufacturer and code
                    foreach (var searchAttribute in dFields)
                    {
                        // Dictionary keys are unique, so each case in the switch runs at most once
                        // per call.
                        NFRCFields field = searchAttribute.Key;

                        NFRCFieldInfo fi = searchAttribute.Value;
                        // A non-empty ID must be an integer, or the method returns null. An empty
                        // or null ID leaves fiIDValue at 0, which the cases treat as "no ID
                        // given".
                        string fiID = fi.ID;
                        int fiIDValue = 0;
                        if (!String.IsNullOrEmpty(fiID))
                        {
                            if (!Int32.TryParse(fiID, out fiIDValue))
                            {
                                // preserve old behavior
                                return null;
                            }
                        }
                        string value = fi.Value;

                        // A full CPD number has four or five dash-separated parts; the fifth part,
                        // the product index, is optional.
                        const int numCPDInfoFields = 5;
                        switch (field)
                        {
                            // parse CPD into LookupValues in the order they occur in the original CPD:
                            // [0]- Manufacturer Identifier
                            // [1]- IA Code
                            // [2]- Product Line Number
                            // [3]- Product Number
                            // [4]- (optional) Product Index
                            case NFRCFields.CPDNumber:
                                {
                                    const int cpdManufacturerIdentifierIndex = 0, cpdCodeIndex = 1, cpdProductLineIndex = 2, cpdProductIndex = 3, cpdGRPIdx = 4;
                                    string[] LookupValues = value.Split(new char[] { '-' });
                                    // With numCPDInfoFields = 5, only lengths 4 and 5 pass. A
                                    // three-part value such as "M1-C2-12" or a six-part value
                                    // returns null.
                                    if (LookupValues.Length < (numCPDInfoFields - 1) || LookupValues.Length > numCPDInfoFields)
                                    {
                                        return null; // indicate that invalid state data was passed into this routine
                                    }

                                    int LookedUpGRPID;
                                    // The product line and product number must parse as integers.
                                    // Leading zeros are fine, so "00345" parses to 345.
                                    if (!int.TryParse(LookupValues[cpdProductLineIndex], out int LookedUpProductLine))
                                    {
                                        return null;
                                    }
                                    if (!int.TryParse(LookupValues[cpdProductIndex], out int LookedUpProduct))
                                    {
                                        return null;
                                    }

                                    if (LookupValues.Length == numCPDInfoFields)
                                    {
                                        if (!int.TryParse(LookupValues[cpdGRPIdx], out LookedUpGRPID))
                                        {
                                            return null;
                                        }
                                    }
                                    else
                                    {
                                        // A four-part CPD is searched with product index 0. The
                                        // rows built later append an index only when it is above
                                        // 0, so this keeps the built CPD in step with the input.
                                        LookedUpGRPID = 0;
                                    }

                                    // get ManufacturerIdentifier and CPDIACode by mapping
                                    string NewManufacturerID = LookupValues[cpdManufacturerIdentifierIndex];
                                    // set, or require it to match the one already given
                                    if (string.IsNullOrEmpty(ManufacturerIdentifier))
                                    {
                                        ManufacturerIdentifier = NewManufacturerID;
                                    }
                                    else if (!string.Equals(NewManufacturerID, ManufacturerIdentifier))
                                    {
                                        return null;
                                    }
                                    // The manufacturer text must exist in the forward map loaded
                                    // above, or nothing can match and the method returns null.
                                    if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping.TryGetValue(ManufacturerIdentifier, out ManufacturerID))
                                    {
                                        return null;
                                    }
                                    string NewCode = LookupValues[cpdCodeIndex];
                                    if (string.IsNullOrEmpty(CPDCode))
                                    {
                                        CPDCode = NewCode;
                                    }
                                    else if (!string.Equals(NewCode, CPDCode))
                                    {
                                        return null;
                                    }

                                    // The IA code text must also be present in its map; the lookup
                                    // is an exact string match.
                                    if (!NFRCRatingsDynamicColumns.CPDIACodeMapping.TryGetValue(CPDCode, out CodeID))
                                    {
                                        return null;
                                    }

                                    // The manufacturer and code go into the query as their integer
                                    // IDs. The other three parts go in as the parsed integers.
                                    IDbDataParameter manufacturerParam = command.CreateParameter();
                                    manufacturerParam.ParameterName = "@CPDNumberCPDManufacturerIdentifierID";
                                    manufacturerParam.Value = ManufacturerID;
                                    command.Parameters.Add(manufacturerParam);

                                    IDbDataParameter codeParam = command.CreateParameter();
                                    codeParam.ParameterName = "@CPDNumberCPDIACodeID";
                                    codeParam.Value = CodeID;
                                    command.Parameters.Add(codeParam);

                                    IDbDataParameter productLineParam = command.CreateParameter();
                                    productLineParam.ParameterName = "@CPDNumberCPDProductLineNumber";
                                    productLineParam.Value = LookedUpProductLine;
                                    command.Parameters.Add(productLineParam);

                                    IDbDataParameter productParam = command.CreateParameter();
                                    productParam.ParameterName = "@CPDNumberCPDProductNumber";
                                    productParam.Value = LookedUpProduct;
                                    command.Parameters.Add(productParam);

                                    IDbDataParameter grpidParam = command.CreateParameter();
                                    grpidParam.ParameterName = "@CPDNumberCPDProductIndex";
                                    grpidParam.Value = LookedUpGRPID;
                                    command.Parameters.Add(grpidParam);

                                    // All five parts form one grouped condition, so a CPD number
                                    // matches only rows equal in all five, with product index 0
                                    // for a four-part input.
                                    WhereClause.Add("(NR.CPDManufacturerIdentifierID = @CPDNumberCPDManufacturerIdentifierID AND NR.CPDIACodeID = @CPDNumberCPDIACodeID AND NR.CPDProductLineNumber = @CPDNumberCPDProductLineNumber AND NR.CPDProductNumber = @CPDNumberCPDProductNumber AND NR.CPDProductIndex = @CPDNumberCPDProductIndex)");

                                    break;
                                }
                            case NFRCFields.CPDProductLine:
                                {
                                    const int cpdManufacturerIdentifierIndex = 0, cpdCodeIndex = 1, cpdProductLineIndex = 2;
                                    const int numiFields = cpdProductLineIndex + 1;
                                    string[] LookupValues = value.Split(new char[] { '-' });
                                    // A product line value has exactly three parts, such as
                                    // "M1-C2-12"; any other count returns null.
                                    if (LookupValues.Length != numiFields)
                                    {
                                        return null; // indicate that invalid state data was passed into this routine
                                    }

                                    int LookedUpProductLine;
                                    // Only the third part is numeric here; the first two parts go
                                    // through the same shared-identifier checks and map lookups as
                                    // in the CPD number case.
                                    if (!int.TryParse(LookupValues[cpdProductLineIndex], out LookedUpProductLine))
                                    {
                                        return null;
                                    }

                                    // get CPDManufacturerIdentifierID and CPDIACodeID by mapping
                                    string NewManufacturerID = LookupValues[cpdManufacturerIdentifierIndex];
                                    // set, or require it to match the one already given
                                    if (string.IsNullOrEmpty(ManufacturerIdentifier))
                                    {
                                        ManufacturerIdentifier = NewManufacturerID;
                                    }
                                    else if (!string.Equals(NewManufacturerID, ManufacturerIdentifier))
                                    {
                                        return null;
                                    }
                                    if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping.TryGetValue(ManufacturerIdentifier, out ManufacturerID))
                                    {
                                        return null;
                                    }
                                    string NewCode = LookupValues[cpdCodeIndex];
                                    if (string.IsNullOrEmpty(CPDCode))
                                    {
                                        CPDCode = NewCode;
                                    }
                                    else if (!string.Equals(NewCode, CPDCode))
                                    {
                                        return null;
                                    }

                                    if (!NFRCRatingsDynamicColumns.CPDIACodeMapping.TryGetValue(CPDCode, out CodeID))
                                    {
                                        return null;
                                    }

                                    
                                    IDbDataParameter manufacturerParam = command.CreateParameter();
                                    manufacturerParam.ParameterName = "@CPDProductLineCPDManufacturerIdentifierID";
                                    manufacturerParam.Value = ManufacturerID;
                                    command.Parameters.Add(manufacturerParam);

                                    IDbDataParameter codeParam = command.CreateParameter();
                                    codeParam.ParameterName = "@CPDProductLineCPDIACodeID";
                                    codeParam.Value = CodeID;
                                    command.Parameters.Add(codeParam);

                                    IDbDataParameter productLineParam = command.CreateParameter();
                                    productLineParam.ParameterName = "@CPDProductLineCPDProductLineNumber";
                                    productLineParam.Value = LookedUpProductLine;
                                    command.Parameters.Add(productLineParam);

                                    // Restricts rows to one manufacturer, one code and one product
                                    // line, leaving the product number and index open.
                                    WhereClause.Add("(NR.CPDManufacturerIdentifierID = @CPDProductLineCPDManufacturerIdentifierID AND NR.CPDIACodeID = @CPDProductLineCPDIACodeID AND NR.CPDProductLineNumber = @CPDProductLineCPDProductLineNumber)");

                                    break;
                                }
                            case NFRCFields.CPDManufacturerIdentifier:
                                {
                                    // value is string, id is int
                                    bool IDPresent = fiIDValue > 0;
                                    string newfValue;
                                    // When an ID above 0 is given, it wins over the text value.
                                    // The ID is used directly and mapped back to text only so that
                                    // it can be checked against identifiers set by other fields.
                                    if (IDPresent)
                                    {
                                        ManufacturerID = fiIDValue;
                                        // An ID missing from the reverse map cannot match any
                                        // known manufacturer, so the method returns null.
                                        if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierReverseMapping.TryGetValue(fiIDValue, out newfValue))
                                        {
                                            return null;
                                        }
                                    }
                                    else
                                    {
                                        // With no ID given, the text is mapped to its ID. A text
                                        // value that is not in the map returns null.
                                        if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping.TryGetValue(value, out ManufacturerID))
                                        {
                                            return null;
                                        }
                                        newfValue = value;
                                    }

                                    // For example, a CPD number "M1-C2-12-345" together with a
                                    // manufacturer identifier "M2" reaches this check with
                                    // different text and returns null.
                                    if (string.IsNullOrEmpty(ManufacturerIdentifier))
                                    {
                                        ManufacturerIdentifier = newfValue;
                                    }
                                    else if (!string.Equals(ManufacturerIdentifier, newfValue))
                                    {
                                        return null;
                                    }

                                    IDbDataParameter manufacturerParam = command.CreateParameter();
                                    manufacturerParam.ParameterName = "@CPDManufacturerIdentifierID";
                                    manufacturerParam.Value = ManufacturerID;
                                    command.Parameters.Add(manufacturerParam);

                                    WhereClause.Add("(NR.CPDManufacturerIdentifierID = @CPDManufacturerIdentifierID)");


                                    break;
                                }
                            case NFRCFields.CPDIACode:
                                {
                                    // value is string, id is int
                                    bool IDPresent = fiIDValue > 0;
                                    string newfValue;
                                    // Same rule as the manufacturer case: a positive ID is used as
                                    // given and reverse-mapped for the cross-field check.
                                    if (IDPresent)
                                    {
                                        CodeID = fiIDValue;
                                        if (!NFRCRatingsDynamicColumns.CPDIACodeReverseMapping.TryGetValue(fiIDValue, out newfValue))
                                        {
                                            return null;
                                        }
                                    }
                                    else
                                    {
                                        if (!NFRCRatingsDynamicColumns.CPDIACodeMapping.TryGetValue(value, out CodeID))
                                        {
                                            return null;
                                        }
                                        newfValue = value;
                                    }

                                    // Keeps the code consistent with any code taken from a CPD
                                    // number or product line field.
                                    if (string.IsNullOrEmpty(CPDCode))
                                    {
                                        CPDCode = newfValue;
                                    }
                                    else if (!string.Equals(CPDCode, newfValue))
                                    {
                                        return null;
                                    }

                                    IDbDataParameter codeParam = command.CreateParameter();
                                    codeParam.ParameterName = "@CPDIACodeID";
                                    codeParam.Value = CodeID;
                                    command.Parameters.Add(codeParam);

                                    WhereClause.Add("(NR.CPDIACodeID = @CPDIACodeID)");


                                    break;
                                }

                            case NFRCFields.CPDProductLineNumber:
                                {
                                    // The single-part CPD fields must parse as integers, or the
                                    // method returns null.
                                    if (!int.TryParse(value, out int ProductLineNumber))
                                    {
                                        return null;
                                    }

                                    IDbDataParameter productLineParam = command.CreateParameter();
                                    productLineParam.ParameterName = "@CPDProductLineNumber";
                                    productLineParam.Value = ProductLineNumber;
                                    command.Parameters.Add(productLineParam);

                                    WhereClause.Add("(NR.CPDProductLineNumber = @CPDProductLineNumber)");


                                    break;
                                }
                            case NFRCFields.CPDProductNumber:
                                {
                                    // Product number is matched as an integer, so "00345" and
                                    // "345" select the same rows.
                                    if (!int.TryParse(value, out int ProductNumber))
                                    {
                                        return null;
                                    }

                                    IDbDataParameter productParam = command.CreateParameter();
                                    productParam.ParameterName = "@CPDProductNumber";
                                    productParam.Value = ProductNumber;
                                    command.Parameters.Add(productParam);

                                    WhereClause.Add("(NR.CPDProductNumber = @CPDProductNumber)");


                                    break;
                                }

                            case NFRCFields.CPDProductIndex:
                                {
                                    // Product index 0 is what a four-part CPD number searches for.
                                    // A caller passing "0" here gets the same rows.
                                    if (!int.TryParse(value, out int ProductIndex))
                                    {
                                        return null;
                                    }

                                    IDbDataParameter indexParam = command.CreateParameter();
                                    indexParam.ParameterName = "@CPDProductIndex";
                                    indexParam.Value = ProductIndex;
                                    command.Parameters.Add(indexParam);

                                    WhereClause.Add("(NR.CPDProductIndex = @CPDProductIndex)");


                                    break;
                                }
                            case NFRCFields.CPDGRPID:
                                {
                                    // The GRPID search parameter is named @GRPID and matches
                                    // column NR.GRPID.
                                    if (!int.TryParse(value, out int GRPID))
                                    {
                                        return null;
                                    }

                                    IDbDataParameter grpIdParam = command.CreateParameter();
                                    grpIdParam.ParameterName = "@GRPID";
                                    grpIdParam.Value = GRPID;
                                    command.Parameters.Add(grpIdParam);

                                    WhereClause.Add("(NR.GRPID = @GRPID)");

                                    break;
                                }
                            // the rest of the search attributes
                            default:
                                // Every other field is resolved through the column mappings. The
                                // column name's prefix or suffix decides how its value is typed
                                // and compared.
                                if (NFRCRatingsDynamicColumns.TypeToNameMapping.TryGetValue(field, out string DBColumn))
                                {
                                    // Columns whose names start with OUTPUT hold results, not
                                    // search keys. Searching on one returns null rather than
                                    // querying.
                                    if (DBColumn.StartsWith("OUTPUT"))
                                    {
                                        return null; // do not query this table from these columns
                                    }
                                    // A field given with neither ID nor value matches rows where
                                    // that column is NULL. An empty string is not null, so it goes
                                    // down the typed branches instead.
                                    if (fiID == null && value == null)
                                    {
                                        WhereClause.Add("(NR." + DBColumn + " IS NULL)");
                                    }
                                    else
                                    {
                                        // Columns ending in DEC store decimals as integers scaled
                                        // by 100,000,000, and the read side below divides by the
                                        // same factor. For example, "0.30" becomes 30000000.
                                        if (DBColumn.EndsWith("DEC") )
                                        {
                                            // The value is parsed with the invariant culture and
                                            // float number style, so "0.30" and "3E-1" are
                                            // accepted regardless of the machine's culture.
                                            if (decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out decimal decTemp))
                                            {
                                                IDbDataParameter sortAttributeParam = command.CreateParameter();
                                                sortAttributeParam.ParameterName = "@" + DBColumn;
                                                long intTemp;
                                                try
                                                {
                                                    // Convert.ToInt64 rounds to the nearest whole
                                                    // number. A product too large for a long throws, and
                                                    // the catch turns that into a null return.
                                                    intTemp = Convert.ToInt64(decTemp * 100000000);
                                                }
                                                catch
                                                {
                                                    return null;
                                                }
                                                sortAttributeParam.Value = intTemp;
                                                command.Parameters.Add(sortAttributeParam);
                                                WhereClause.Add("(NR." + DBColumn + " = @" + DBColumn + ")");
                                            }
                                            else
                                            {
                                                return null;
                                            }
                                        }
                                        else if (DBColumn.EndsWith("ID"))
                                        {
                                            // A caller-supplied ID above 0 is compared directly
                                            // against the ID column, so no lookup join is needed.
                                            if (fiIDValue > 0)
                                            {
                                                IDbDataParameter lookupParam = command.CreateParameter();
                                                lookupParam.ParameterName = "@" + DBColumn;
                                                lookupParam.Value = fiIDValue;
                                                command.Parameters.Add(lookupParam);
                                                WhereClause.Add("(NR." + DBColumn + " = @" + DBColumn + ")");
                                            }
                                            else
                                            {
                                                // Example: for column XYZ2ID, the table part is XYZ2
                                                // and the trailing digits are stripped to give
                                                // column XYZ. The join is then to
                                                // NFRCRatingsUniqueXYZ, aliased UnqXYZ2, and the
                                                // condition is UnqXYZ2.XYZ = @XYZ2.
                                                string LookupTableName = DBColumn.Substring(0, DBColumn.Length - 2);
                                                string LookupColumnName = LookupTableName;
                                                // Columns starting with EXTRACODE keep their digits,
                                                // so each of them joins its own numbered lookup
                                                // table.
                                                if (!LookupColumnName.StartsWith("EXTRACODE"))
                                                {
                                                    while (Char.IsDigit(LookupColumnName[LookupColumnName.Length - 1]))
                                                    {
                                                        LookupColumnName = LookupColumnName.Substring(0, LookupColumnName.Length - 1);
                                                    }
                                                }
                                                string LookupTableAlias = "Unq" + LookupTableName;
                                                // The alias includes the digits, so two numbered
                                                // columns that share a lookup table still get
                                                // separate joins.
                                                InnerJoins.Add("INNER JOIN NFRCRatingsUnique" + LookupColumnName + " " + LookupTableAlias + (RemoteMode ? " WITH (NOLOCK)" : String.Empty) + " ON NR." + DBColumn + " = " + LookupTableAlias + ".ID");
                                                IDbDataParameter lookupParam = command.CreateParameter();
                                                lookupParam.ParameterName = "@" + LookupTableName;
                                                lookupParam.Value = value;
                                                command.Parameters.Add(lookupParam);
                                                WhereClause.Add("(" + LookupTableAlias + "." + LookupColumnName + " = @" + LookupTableName + ")");
                                            }
                                        }
                                        else if (DBColumn.StartsWith("PANE") && DBColumn.Length == 5)
                                        {
                                            // PANE columns are five characters long and hold
                                            // integers; a value that does not parse returns null.
                                            if (!int.TryParse(value, out int paneColumn))
                                            {
                                                return null;
                                            }
                                            IDbDataParameter lookupParam = command.CreateParameter();
                                            lookupParam.ParameterName = "@" + DBColumn;
                                            lookupParam.Value = paneColumn;
                                            command.Parameters.Add(lookupParam);
                                            WhereClause.Add("(NR." + DBColumn + " = @" + DBColumn + ")");
                                        }
                                        else
                                        {
                                            // A mapped column that fits none of the DEC, ID or
                                            // PANE patterns throws instead of returning null.
                                            throw new Exception("Invalid NFRC column");
                                        }
                                    }

                                }
                                else
                                {
                                    // preserve old behavior
                                    if (value != null || fiID != null)
                                    {
                                        // A field with no mapped column is ignored when it carries
                                        // neither value nor ID. If it carries either one, the
                                        // method returns null.
                                        return null;
                                    }
                                }

                                break;
                        }
                    }

                    // Flags are true when the search did not fix the manufacturer or code. In that
                    // case the text and ID have to come from joins and selected columns, for
                    // example when only the product line number was given.
                    LookedUpManufacturer = string.IsNullOrEmpty(ManufacturerIdentifier);
                    LookedUpManufacturerID = ManufacturerID <= 0;
                    LookedUpCode = string.IsNullOrEmpty(CPDCode);
                    LookedUpCodeID = CodeID <= 0;
                    // The manufacturer lookup table is joined whenever either its text or its ID
                    // must be read from the row.
                    if (LookedUpManufacturer || LookedUpManufacturerID)
                    {
                        InnerJoins.Add("INNER JOIN NFRCRatingsUniqueCPDManufacturerIdentifier CPDMI" + (RemoteMode ? " WITH (NOLOCK)" : String.Empty) + " ON NR.CPDManufacturerIdentifierID = CPDMI.ID");
                    }
                    if (LookedUpCode || LookedUpCodeID)
                    {
                        InnerJoins.Add("INNER JOIN NFRCRatingsUniqueCPDIACode CPDIAC" + (RemoteMode ? " WITH (NOLOCK)" : String.Empty) + " ON NR.CPDIACodeID = CPDIAC.ID");
                    }
                }
                else
                {
                    // The old table is queried without an alias or lookup joins.
                    InnerJoins.Add("FROM NFRCRatings" + (RemoteMode ? " WITH (NOLOCK)" : String.Empty));
                    foreach (var fieldInfo in dFields)
                    {
                        NFRCFields field = fieldInfo.Key;
                        NFRCFieldInfo fi = fieldInfo.Value;
                        // Fields whose enum value lies inside this range after
                        // CPDManufacturerIdentifier add no condition on the old table. Every other
                        // field becomes an equality test on a column with the same name as the
                        // enum member.
                        if (field < NFRCFields.CPDManufacturerIdentifier || field > NFRCFields.CPDManufacturerIdentifier + 17)
                        {
                            string Column = field.ToString();
                            WhereClause.Add("(" + Column + " = @" + Column + ")");
                            IDbDataParameter sortAttributeParam = command.CreateParameter();
                            // The parameter name is the bare column name, taken from the enum
                            // member's name.
                            sortAttributeParam.ParameterName = Column;
                            sortAttributeParam.Value = fi.Value;
                            command.Parameters.Add(sortAttributeParam);
                        }
                    }
                }

                // The column order here must match the order the reader loop consumes them. First
                // come the optional manufacturer text and code text, then line, product, index,
                // GRPID, UFactor, CR, SHGC and VT, then optional extra fields, and last the
                // optional manufacturer ID and code ID.
                if (UseDynamicNFRCColumnsSchema)
                {
                    StringBuilder SelectCmd = new StringBuilder();
                    SelectCmd.Append("SELECT ");
                    if (LookedUpManufacturer)
                    {
                        SelectCmd.Append("CPDMI.CPDManufacturerIdentifier,");
                    }
                    if (LookedUpCode)
                    {
                        SelectCmd.Append("CPDIAC.CPDIACode,");
                    }
                    SelectCmd.Append("NR.CPDProductLineNumber,NR.CPDProductNumber,NR.CPDProductIndex,NR.GRPID,NR.OutputUFactorDec,NR.OutputCR,NR.OutputSHGCDec,NR.OutputVTDec");
                    // The extra fields column is selected only when the mappings know it. The
                    // reader checks the same condition before it reads that column.
                    if (NFRCRatingsDynamicColumns.TypeToNameMapping.ContainsKey(NFRCFields.ExtraFields))
                    {
                        SelectCmd.Append(",NR.OutputExtraFields");
                    }
                    // The ID columns are appended after all other columns, so the answer-building
                    // step reads them last, after the output values.
                    if (LookedUpManufacturerID)
                    {
                        SelectCmd.AppendLine(",CPDMI.ID");
                    }
                    if (LookedUpCodeID)
                    {
                        SelectCmd.AppendLine(",CPDIAC.ID");
                    }
                    StrCmd.Append(SelectCmd.ToString());
                }
                else
                {
                    // The old table's columns are read by fixed position 0 to 5 further down.
                    StrCmd.Append("SELECT UFactor, CR, SHGC, VT, ExtraFields, CPDNumber");
                }

                // append inner joins and where clause
                StrCmd.Append(" " + string.Join(" ", InnerJoins.ToArray()));

                // With no search fields, no WHERE clause is added and every row of the table is
                // read.
                if (WhereClause.Count > 0)
                {
                    StrCmd.Append(" WHERE " + string.Join(" AND ", WhereClause.ToArray()));
                }

                command.CommandText = StrCmd.ToString();

                // Counts every row read, including rows that are not added, so the limit checks
                // below compare against the position in the result set rather than the list size.
                int NFRCRatingsRowCounter = 0;
                Ambiguous = false;
                // Holds the CPD built from the first row. Later rows are compared against it to
                // detect a second product.
                string cpdMemory = string.Empty;
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        NFRCRatingsRowCounter++;
                        if (UseDynamicNFRCColumnsSchema)
                        {
                            // Tracks the read position, because the number of leading and trailing
                            // columns depends on the lookup flags.
                            int IndexOfPostProcessedFields = 0;
                            if (LookedUpManufacturer)
                            {
                                // Text read from the lookup tables is uppercased. Text supplied by
                                // the search is used as given.
                                ManufacturerIdentifier = reader[IndexOfPostProcessedFields++].ToString().ToUpper();
                            }
                            if (LookedUpCode)
                            {
                                CPDCode = reader[IndexOfPostProcessedFields++].ToString().ToUpper();
                            }
                            int ProductLineNumber = Convert.ToInt32(reader[IndexOfPostProcessedFields++]);
                            int ProductNumber = Convert.ToInt32(reader[IndexOfPostProcessedFields++]);
                            string LookedUpProduct = ProductNumber.ToString().PadLeft(5, '0');
                            StringBuilder CPDBuilder = new StringBuilder();
                            CPDBuilder.Append(ManufacturerIdentifier);
                            CPDBuilder.Append("-");
                            CPDBuilder.Append(CPDCode);
                            CPDBuilder.Append("-");
                            CPDBuilder.Append(ProductLineNumber);
                            CPDBuilder.Append("-");
                            CPDBuilder.Append(LookedUpProduct);
                            int dbProductIndex = Convert.ToInt32(reader[IndexOfPostProcessedFields++]);
                            // An index of 0 leaves the CPD at four parts, matching the four-part
                            // input form above.
                            if (dbProductIndex > 0)
                            {
                                CPDBuilder.Append("-");
                                CPDBuilder.Append(dbProductIndex.ToString().PadLeft(5, '0'));
                            }
                            string cpd = CPDBuilder.ToString();
                            int GRPID = Convert.ToInt32(reader[IndexOfPostProcessedFields++]);

                            
                            bool cpdAdded = false;
                            bool consistencyCheck = false;
                            bool limitReached = false;
                            // The first row always starts the list and sets the CPD that later
                            // rows are compared against.
                            if (NFRCRatingsRowCounter == 1)
                            {
                                cpdAdded = true;
                                NFRCAnswers = new List<NFRCAnswerValues>();
                                cpdMemory = cpd;
                            }  
                            else
                            {
                                // once a row's CPD differs from the first row's CPD, the result is ambiguous
                                if (!Ambiguous)
                                {
                                    // Once a different CPD has been seen, the flag is not
                                    // recomputed, so every later row takes the ambiguous branch.
                                    Ambiguous = !cpdMemory.Equals(cpd);   
                                }
                                if (Ambiguous)
                                {
                                    // Example with a limit of 3 and rows A, B, C, D. A is added. B
                                    // sets Ambiguous and is added as row 2. C is added as row 3
                                    // and reaches the limit, so three entries are returned and D
                                    // is never read.
                                    if (ReturnAmbiguousEntries)
                                    {
                                        cpdAdded = NFRCRatingsRowCounter <= ReturnAmbiguousEntriesLimit;
                                        limitReached = NFRCRatingsRowCounter == ReturnAmbiguousEntriesLimit;   
                                    }
                                    else
                                    {
                                        // With no limit set, the second distinct CPD ends the
                                        // lookup with null and Ambiguous true.
                                        return null;
                                    }           
                                }
                                else
                                {
                                    // A row with the same CPD as the first row is added only after
                                    // its values are checked against the previous row.
                                    cpdAdded = true;
                                    consistencyCheck = true;
                                }
                            }

                            // Rows past the limit are not added; their output columns are skipped
                            // without being read.
                            if (cpdAdded)
                            {
                                // add to entries
                                object colValue = reader[IndexOfPostProcessedFields++];
                                // Decimal outputs are divided back by 100,000,000, so a stored
                                // 30000000 reads as 0.3. CR is used as stored, and a NULL in any
                                // of these columns becomes -1.
                                float UFactor = colValue == DBNull.Value ? -1 : Convert.ToSingle(colValue) / 100000000;
                                colValue = reader[IndexOfPostProcessedFields++];
                                float CR = colValue == DBNull.Value ? -1 : Convert.ToSingle(colValue);
                                colValue = reader[IndexOfPostProcessedFields++];
                                float SHGC = colValue == DBNull.Value ? -1 : Convert.ToSingle(colValue) / 100000000;
                                colValue = reader[IndexOfPostProcessedFields++];
                                float VT = colValue == DBNull.Value ? -1 : Convert.ToSingle(colValue) / 100000000;
                                string extraFields = string.Empty;
                                // Must mirror the SELECT condition, or the positions of the ID
                                // columns read below would shift.
                                if (NFRCRatingsDynamicColumns.TypeToNameMapping.ContainsKey(NFRCFields.ExtraFields))
                                {
                                    colValue = reader[IndexOfPostProcessedFields++];
                                    if (colValue != DBNull.Value)
                                    {
                                        extraFields = colValue.ToString();
                                    }
                                }

                                if (consistencyCheck)
                                {
                                    // the same CPD must yield the same values as the previous row
                                    if (UFactor != NFRCAnswerValues.UFactor || CR != NFRCAnswerValues.CR || SHGC != NFRCAnswerValues.SHGC || VT != NFRCAnswerValues.VT || !string.Equals(extraFields, NFRCAnswerValues.extraFields))
                                    {
                                        // Same CPD with different values, for example a U-factor
                                        // of 0.3 on one row and 0.32 on the next, makes the result
                                        // ambiguous just as a second CPD does.
                                        Ambiguous = true;

                                        if (!ReturnAmbiguousEntries)
                                        {
                                            return null;
                                        }
                                        else
                                        { 
                                            // Once the row counter passes the limit, the lookup
                                            // stops and returns what it has, trimmed to at most
                                            // the limit.
                                            if (NFRCRatingsRowCounter > ReturnAmbiguousEntriesLimit)
                                            {
                                                // Copies only the first ReturnAmbiguousEntriesLimit
                                                // entries when the list has grown beyond the limit.
                                                if (NFRCAnswers.Count > ReturnAmbiguousEntriesLimit)
                                                {
                                                    var NFRCAnswersCopy = new List<NFRCAnswerValues>();
                                                    for (int i = 0; i < ReturnAmbiguousEntriesLimit; i++)
                                                    {
                                                        NFRCAnswersCopy.Add(NFRCAnswers[i]);
                                                    }
                                                    NFRCAnswers = NFRCAnswersCopy;
                                                }
                                                return NFRCAnswers;
                                            }
                                            else
                                            {
                                                // When the conflict appears exactly at the limit
                                                // row, the row is still added below and then the
                                                // lookup returns.
                                                if (NFRCRatingsRowCounter == ReturnAmbiguousEntriesLimit)
                                                {
                                                    limitReached = true;
                                                }
                                            }
                                        }
                                    }
                                }
                                
                                // memorize values so far
                                NFRCAnswerValues.UFactor = UFactor;
                                // These values are stored on the shared instance and become the
                                // "previous row" for the next consistency check.
                                NFRCAnswerValues.CR = CR;
                                NFRCAnswerValues.SHGC = SHGC;
                                NFRCAnswerValues.VT = VT;
                                NFRCAnswerValues.extraFields = extraFields;
                                NFRCAnswerValues.CPD = cpd;
                                NFRCAnswerValues.GRPID = GRPID;
                                // When the search fixed the ID, the resolved value is used;
                                // otherwise the ID is read from the trailing selected columns,
                                // manufacturer before code, in SELECT order.
                                NFRCAnswerValues.CPDManufacturerID = LookedUpManufacturerID ? Convert.ToInt32(reader[IndexOfPostProcessedFields++]) : ManufacturerID;
                                NFRCAnswerValues.CPDIACodeID = LookedUpCodeID ? Convert.ToInt32(reader[IndexOfPostProcessedFields++]) : CodeID;
                                NFRCAnswerValues.CPDProductIndex = dbProductIndex;
                                NFRCAnswerValues.CPDProductLineNumber = ProductLineNumber;
                                NFRCAnswerValues.CPDProductNumber = ProductNumber;
                                NFRCAnswers.Add(NFRCAnswerValues);
                            }

                            // Returns straight after the row at the limit has been handled,
                            // without reading further rows.
                            if (limitReached)
                            {
                                return NFRCAnswers;
                            }
                        }
                        else
                        {
                            bool cpdAdded = false;
                            bool limitReached = false;
                            if (NFRCRatingsRowCounter == 1)
                            {
                                cpdAdded = true;
                                NFRCAnswers = new List<NFRCAnswerValues>();
                            }
                            else
                            {
                                // On the old table, any second row counts as ambiguous, without
                                // comparing CPDs or values.
                                Ambiguous = true;
                                if (ReturnAmbiguousEntries)
                                {
                                    cpdAdded = NFRCRatingsRowCounter <= ReturnAmbiguousEntriesLimit;
                                    limitReached = NFRCRatingsRowCounter == ReturnAmbiguousEntriesLimit;
                                }
                                else
                                {
                                    return null;
                                }
                            }

                            if (cpdAdded)
                            {
                                // Old-table values are read by fixed position and are not
                                // rescaled; NULL numeric values become -1 and NULL text becomes
                                // empty.
                                NFRCAnswerValues.UFactor = reader.IsDBNull(0) ? -1 : Convert.ToSingle(reader[0]);
                                NFRCAnswerValues.CR = reader.IsDBNull(1) ? -1 : Convert.ToSingle(reader[1]);
                                NFRCAnswerValues.SHGC = reader.IsDBNull(2) ? -1 : Convert.ToSingle(reader[2]);
                                NFRCAnswerValues.VT = reader.IsDBNull(3) ? -1 : Convert.ToSingle(reader[3]);
                                NFRCAnswerValues.extraFields = reader.IsDBNull(4) ? string.Empty : reader[4].ToString();
                                NFRCAnswerValues.CPD = reader.IsDBNull(5) ? string.Empty : reader[5].ToString();
                                // The old table has no GRPID column, so every old-table answer
                                // carries 1.
                                NFRCAnswerValues.GRPID = 1;
                                NFRCAnswers.Add(NFRCAnswerValues);
                            }

                            if (limitReached)
                            {
                                return NFRCAnswers;
                            }
                        }
                    }
                }

                // Reached after all rows have been read without an early return; null here means
                // no row matched.
                return NFRCAnswers;
            }
        }
        
        /// <summary>
        /// Returns the selected call-size grid headers, keyed by the enum value cast from each
        /// header ID, with display text that may be translated. Below schema version 77 the
        /// dictionary comes back empty.
        /// </summary>
        public static Dictionary<TipToTipTypes, string> GetCallSizeGridHeaders(DBSchemaVersions schemaVersion, IDbConnection connection, bool enableTranslator, Translator translator)
        {
            Dictionary<TipToTipTypes, string> grid = new Dictionary<TipToTipTypes, string>();

            if ((int)schemaVersion >= 77)
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    // Only headers with a non-zero selected flag are read, in OrderNumber order.
                    // The order is not kept by the returned dictionary.
                    command.CommandText = "SELECT CallSizeGridHeaderID, DisplayText FROM CallSizeGridHeaders WHERE selected <> 0 ORDER BY OrderNumber";
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int id = Convert.ToInt32(reader[0]);
                            // The integer ID is cast straight to the enum, so an ID with no named
                            // member still becomes a key.
                            TipToTipTypes type = (TipToTipTypes)id;
                            string displayText = reader[1].ToString();
                            // The header's ID as a string and the DisplayText column name identify
                            // the text to Translate; its return value replaces the database text.
                            displayText = Translate(displayText, TranslationTables.CallSizeGridHeaders, id.ToString(), "DisplayText", enableTranslator, translator);
                            // Dictionary.Add throws on a repeated key, so two rows with the same
                            // ID stop the read with an exception.
                            grid.Add(type, displayText);
                        }
                    }
                }
            }
            return grid;
        }

        /// <summary>
        /// Reads the UsesCallSizeGrid flag for one window short description. It returns false below
        /// schema version 77, when no row matches, or when the flag is NULL.
        /// </summary>
        public static bool UsesCallSizeGridForWindow(DataProviderType? providerType, DBSchemaVersions schemaVersion, IDbConnection connection, string shortDescription)
        {
            bool value = false;
            if ((int)schemaVersion >= 77)
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    bool isMySQL = false;

                    // A null provider type is treated as non-MySQL, so the query uses TOP 1.
                    if (providerType.HasValue)
                    {
                        if (providerType == DataProviderType.MySql)
                        {
                            isMySQL = true;
                        }
                    }

                    // MySQL gets "SELECT  UsesCallSizeGrid FROM WindowCallSizeAnswers WHERE
                    // ShortDescription = @ShortDescription LIMIT 1". Other providers put TOP 1
                    // after SELECT instead.
                    string WhereClause = "SELECT ";
                    if (!isMySQL)
                    {
                        WhereClause += " TOP 1 ";
                    }
                    WhereClause += " UsesCallSizeGrid FROM WindowCallSizeAnswers WHERE ShortDescription = @ShortDescription";
                    if (isMySQL)
                    {
                        WhereClause += " LIMIT 1 ";
                    }

                    // The short description is passed as a string parameter rather than placed
                    // into the SQL text.
                    IDbDataParameter parameter = command.CreateParameter();
                    parameter.ParameterName = "@ShortDescription";
                    parameter.DbType = DbType.String;
                    parameter.Value = shortDescription;
                    command.Parameters.Add(parameter);

                    command.CommandText = WhereClause;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // Only the first row is read, which matches the single-row limit on the
                        // query.
                        if (reader.Read())
                        {
                            if (reader[0] != DBNull.Value)
                            {
                                value = Convert.ToBoolean(reader[0]);
                            }
                        }
                    }
                }
            }
            return value;
        }

        /// <summary>
        /// Works like UsesCallSizeGridForWindow, but reads from the windowset answers table.
        /// </summary>
        public static bool UsesCallSizeGridForWindowset(DataProviderType? providerType, DBSchemaVersions schemaVersion, IDbConnection connection, string shortDescription)
        {
            bool value = false;
            if ((int)schemaVersion >= 77)
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    bool isMySQL = false;

                    if (providerType.HasValue)
                    {
                        if (providerType == DataProviderType.MySql)
                        {
                            isMySQL = true;
                        }
                    }

                    string WhereClause = "SELECT ";
                    if (!isMySQL)
                    {
                        WhereClause += " TOP 1 ";
                    }
                    // The same single-row limit applies as for windows: TOP 1 for non-MySQL
                    // providers and LIMIT 1 for MySQL.
                    WhereClause += " UsesCallSizeGrid FROM WindowsetCallSizeAnswers WHERE ShortDescription = @ShortDescription";
                    if (isMySQL)
                    {
                        WhereClause += " LIMIT 1 ";
                    }

                    IDbDataParameter parameter = command.CreateParameter();
                    parameter.ParameterName = "@ShortDescription";
                    parameter.DbType = DbType.String;
                    parameter.Value = shortDescription;
                    command.Parameters.Add(parameter);

                    command.CommandText = WhereClause;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (reader[0] != DBNull.Value)
                            {
                                value = Convert.ToBoolean(reader[0]);
                            }
                        }
                    }
                }
            }
            // False unless schema version 77 or higher returned a row whose flag is non-null and
            // converts to true.
            return value;
        }
    }
}
