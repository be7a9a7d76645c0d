/*
 * Saves PK test results and PK test templates to SQL Server and reads templates back, as part of
 * the RemoteDataAccessSQL partial class. The bulk saves share one pattern: a zero-row SELECT fills
 * a DataSet with the table's columns, one DataRow is added per item, and SqlDataAdapter.Update
 * turns each added row into an insert. That insert is either a command generated by
 * SqlCommandBuilder or a stored procedure wired in as the InsertCommand. Client results are saved
 * one at a time through stored procedures, and their child price mods and attributes are keyed by
 * the ID the parent procedure returns. Template reads go through GetPKTestTemplates, which loads
 * template rows and then attaches conformance rules. SavePKTestTemplate writes a template and then
 * reconciles its rule links by inserting missing ones and deleting stale ones.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    #region default using statements

    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using System.Web;

    using System.Xml.XPath;
    using System.Xml.Serialization;

    using TormeVex;
    using ZALDETIA.IDataAccess;

    #endregion

    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Inherited Methods

        /// <summary>
        /// Writes a batch of test-case results into five tables in turn over one connection: the
        /// result rows, then price-mod errors, QA differences, BOM differences and dealer-discount
        /// errors. Each stage walks the same results collection again. Each child table gets a
        /// fresh DataSet and adapter, and its rows carry the session ID and test-case ID of their
        /// parent result.
        /// </summary>
        public override void SavePKTestResultInformation(PKTestCaseResultsList results)
        {
            DataSet results_dataset = new DataSet();
            DataRow results_row;

            // The WHERE 1=0 filter returns no rows, so Fill only builds the DataTable's columns
            // from the table's schema; every row added afterwards is in the Added state and Update
            // sends it as an insert.
            string query = "SELECT * FROM PKTestSessionResults WHERE 1=0";
            using (SqlConnection sql_conn = GetSqlConnection())
            {
                using (SqlDataAdapter results_adapter = new SqlDataAdapter(query, sql_conn))
                {
                    // The command builder only supplies commands the adapter lacks, so once
                    // InsertCommand is assigned below, inserts go through the stored procedure
                    // instead of a generated INSERT.
                    SqlCommandBuilder results_commandBuilder = new SqlCommandBuilder(results_adapter);
                    results_adapter.Fill(results_dataset, "PKTestSessionResults");
                    // A batch size of 0 lets SqlDataAdapter put as many inserts into one round
                    // trip as the server accepts, instead of one round trip per row.
                    results_adapter.UpdateBatchSize = 0;

                    results_adapter.InsertCommand = new SqlCommand("dbo.SavePKTestSessionResults");
                    results_adapter.InsertCommand.CommandType = CommandType.StoredProcedure;
                    // Batched updates need UpdatedRowSource set to None or OutputParameters; None
                    // also means nothing the procedure returns is copied back into the DataRow.
                    results_adapter.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
                    // Each parameter's source column maps a DataRow column onto a procedure
                    // argument, and the names differ: the PKTestSessionID column feeds @SessionID
                    // and the PKTestCase column feeds @PKTestID.
                    results_adapter.InsertCommand.Parameters.AddRange(new SqlParameter[] {
                        new SqlParameter("@Type", SqlDbType.Int, 32, "Type" ),
                        new SqlParameter("@ErrorDescription", SqlDbType.VarChar, -1, "ErrorDescription" ),
                        new SqlParameter("@SessionID", 
                        SqlDbType.Int, 32, "PKTestSessionID" ),
                        new SqlParameter("@PKTestID", SqlDbType.Int, 32, "PKTestCase" ),
                        new SqlParameter("@PKConformanceRule", SqlDbType.Int, 32, "PKConformanceRule")
                        });

                    //Fill the datatable for save
                    foreach (PKTestCaseResults result in results)
                    {
                        results_row = results_dataset.Tables[0].NewRow();
                        // The enum is stored as its integer value to match the Int parameter.
                        results_row["Type"] = (int)result.Type;
                        results_row["ErrorDescription"] = result.ErrorDescription;
                        results_row["PKTestSessionID"] = result.SessionID;
                        results_row["PKTestCase"] = result.PKTestCaseID;
                        results_row["PKConformanceRule"] = result.PKConformanceRuleID;

                        results_dataset.Tables[0].Rows.Add(results_row);
                    }
                    // Sends every row added above; with an empty results collection there are no
                    // added rows and nothing is sent.
                    results_adapter.Update(results_dataset, "PKTestSessionResults");
                }

                // Price-mod errors from both the customer list and the regular list go into this
                // one table, told apart by the IsFromCustomerListPrice flag.
                query = "SELECT * FROM PKTestSessionResultPriceMods WHERE 1=0";
                results_dataset = new DataSet();
                using (SqlDataAdapter adapter = new SqlDataAdapter(query, sql_conn))
                {
                    // No InsertCommand is assigned for this table, so the builder derives a plain
                    // INSERT from the SELECT's metadata; the same holds for the QA, BOM and
                    // discount tables below.
                    SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
                    adapter.Fill(results_dataset, "PKTestSessionResultPriceMods");
                    adapter.UpdateBatchSize = 0;

                    foreach (PKTestCaseResults result in results)
                    {
                        // A null or empty list adds no rows for this result.
                        if (result.CustomerPriceModErrors != null && result.CustomerPriceModErrors.Count > 0)
                        {
                            // ModNumber is the 1-based position within one list of one result and
                            // restarts for each list. A result with two customer mods and three
                            // regular mods yields numbers 1 and 2 flagged true and 1, 2 and 3
                            // flagged false.
                            int modNumber = 1;
                            foreach (PKTestCaseModError error in result.CustomerPriceModErrors)
                            {
                                results_row = results_dataset.Tables[0].NewRow();
                                results_row["PKTestSessionID"] = result.SessionID;
                                // This table names the test-case column PKTestCaseID, while the QA
                                // and BOM tables below name it PKTestID.
                                results_row["PKTestCaseID"] = result.PKTestCaseID;
                                results_row["ModNumber"] = modNumber;
                                results_row["ModName"] = error.ModName;
                                results_row["PreviousValue"] = error.PreviousValue;
                                results_row["CurrentValue"] = error.CurrentValue;
                                results_row["IsFromCustomerListPrice"] = true;

                                results_dataset.Tables[0].Rows.Add(results_row);

                                modNumber++;
                            }
                        }

                        if (result.PriceModErrors != null && result.PriceModErrors.Count > 0)
                        {
                            int modNumber = 1;
                            foreach (PKTestCaseModError error in result.PriceModErrors)
                            {
                                results_row = results_dataset.Tables[0].NewRow();
                                results_row["PKTestSessionID"] = result.SessionID;
                                results_row["PKTestCaseID"] = result.PKTestCaseID;
                                results_row["ModNumber"] = modNumber;
                                results_row["ModName"] = error.ModName;
                                results_row["PreviousValue"] = error.PreviousValue;
                                results_row["CurrentValue"] = error.CurrentValue;
                                results_row["IsFromCustomerListPrice"] = false;

                                results_dataset.Tables[0].Rows.Add(results_row);

                                modNumber++;
                            }
                        }
                    }

                    adapter.Update(results_dataset, "PKTestSessionResultPriceMods");
                }

                // QA differences are numbered per result and have their display names cut to a
                // fixed length before saving.
                query = "SELECT * FROM PKTestSessionResultQADifferences WHERE 1=0";
                results_dataset = new DataSet();
                using (SqlDataAdapter adapter = new SqlDataAdapter(query, sql_conn))
                {
                    SqlCommandBuilder builder = new SqlCommandBuilder(adapter);

                    adapter.Fill(results_dataset, "PKTestSessionResultQADifferences");
                    adapter.UpdateBatchSize = 0;

                    foreach (PKTestCaseResults result in results)
                    {
                        if (result.QADifferences != null && result.QADifferences.Count > 0)
                        {
                            // QANumber counts the differences of one result from 1 upwards.
                            int QANumber = 1;
                            foreach (PKTestingQAError error in result.QADifferences)
                            {
                                results_row = results_dataset.Tables[0].NewRow();
                                results_row["PKTestSessionID"] = result.SessionID;
                                results_row["PKTestID"] = result.PKTestCaseID;
                                results_row["QANumber"] = QANumber;
                                // Display names longer than 50 characters keep only their first
                                // 50; a null or empty name leaves the column unassigned, so the
                                // row keeps that column's default value.
                                if (!string.IsNullOrEmpty(error.AnswerDisplayName))
                                {
                                    if (error.AnswerDisplayName.Length > 50)
                                    {
                                        results_row["AnswerDisplayName"] = error.AnswerDisplayName.Substring(0, 50);
                                    }
                                    else
                                    {
                                        results_row["AnswerDisplayName"] = error.AnswerDisplayName;
                                    }
                                }

                                // An answer ID is only written when it is present and not
                                // Guid.Empty; otherwise the column stays unassigned like a missing
                                // name.
                                if (error.AnswerID != null)
                                {
                                    if (error.AnswerID.Value != Guid.Empty)
                                    {
                                        results_row["AnswerID"] = error.AnswerID.Value;
                                    }
                                }
                                results_row["ErrorType"] = error.ErrorType;
                                if (!string.IsNullOrEmpty(error.PreviousAnswerDisplayName))
                                {
                                    if (error.PreviousAnswerDisplayName.Length > 50)
                                    {
                                        results_row["PreviousAnswerDisplayName"] = error.PreviousAnswerDisplayName.Substring(0, 50);
                                    }
                                    else
                                    {
                                        results_row["PreviousAnswerDisplayName"] = error.PreviousAnswerDisplayName;
                                    }
                                }

                                if (error.PreviousAnswerID != null)
                                {
                                    if (error.PreviousAnswerID.Value != Guid.Empty)
                                    {
                                        results_row["PreviousAnswerID"] = error.PreviousAnswerID.Value;
                                    }
                                }
                                if (error.QuestionDisplayName.Length > 50)
                                {
                                    results_row["QuestionDisplayName"] = error.QuestionDisplayName.Substring(0, 50);
                                }
                                else
                                {
                                    results_row["QuestionDisplayName"] = error.QuestionDisplayName;
                                }
                                if (error.QuestionGroupDisplayName.Length > 50)
                                {
                                    results_row["QuestionGroupDisplayName"] = error.QuestionGroupDisplayName.Substring(0, 50);
                                }
                                else
                                {
                                    results_row["QuestionGroupDisplayName"] = error.QuestionGroupDisplayName;
                                }
                                results_row["QuestionID"] = error.QuestionID;
                                results_row["QuestionType"] = error.QuestionType;
                                results_row["WindowsetID"] = error.WindowSetID;
                                results_dataset.Tables[0].Rows.Add(results_row);

                                QANumber++;
                            }

                            // Update runs once per result that has differences. After a successful
                            // Update the adapter accepts the sent rows, so they become Unchanged
                            // and each later call inserts only the rows added since.
                            adapter.Update(results_dataset, "PKTestSessionResultQADifferences");
                        }
                    }
                }

                // BOM differences follow the QA pattern, including a QANumber column counted from
                // 1 per result and an Update after each such result.
                query = "SELECT * FROM PKTestSessionResultBOMDifferences WHERE 1=0";
                results_dataset = new DataSet();
                using (SqlDataAdapter adapter = new SqlDataAdapter(query, sql_conn))
                {
                    SqlCommandBuilder builder = new SqlCommandBuilder(adapter);

                    adapter.Fill(results_dataset, "PKTestSessionResultBOMDifferences");
                    adapter.UpdateBatchSize = 0;

                    foreach (PKTestCaseResults result in results)
                    {
                        if (result.BOMDifferences != null && result.BOMDifferences.Count > 0)
                        {
                            int QANumber = 1;
                            foreach (PKTestingBOMCompareDifference error in result.BOMDifferences)
                            {
                                results_row = results_dataset.Tables[0].NewRow();
                                results_row["PKTestSessionID"] = result.SessionID;
                                results_row["PKTestID"] = result.PKTestCaseID;
                                results_row["QANumber"] = QANumber;
                                results_row["ErrorType"] = error.ErrorType;
                                // Assembly, part, instruction and property names are cut to their
                                // first 50 characters, and null or empty strings leave the column
                                // unassigned.
                                if (!string.IsNullOrEmpty(error.AssemblyName))
                                {
                                    if (error.AssemblyName.Length > 50)
                                    {
                                        results_row["AssemblyName"] = error.AssemblyName.Substring(0, 50);
                                    }
                                    else
                                    {
                                        results_row["AssemblyName"] = error.AssemblyName;
                                    }
                                }
                                if (!string.IsNullOrEmpty(error.PartName))
                                {
                                    if (error.PartName.Length > 50)
                                    {
                                        results_row["PartName"] = error.PartName.Substring(0, 50);
                                    }
                                    else
                                    {
                                        results_row["PartName"] = error.PartName;
                                    }
                                }
                                if (!string.IsNullOrEmpty(error.InstructionName))
                                {
                                    if (error.InstructionName.Length > 50)
                                    {
                                        results_row["InstructionName"] = error.InstructionName.Substring(0, 50);
                                    }
                                    else
                                    {
                                        results_row["InstructionName"] = error.InstructionName;
                                    }
                                }
                                if (!string.IsNullOrEmpty(error.PropertyName))
                                {
                                    if (error.PropertyName.Length > 50)
                                    {
                                        results_row["PropertyName"] = error.PropertyName.Substring(0, 50);
                                    }
                                    else
                                    {
                                        results_row["PropertyName"] = error.PropertyName;
                                    }
                                }
                                // The value fields and ParentAssemblyName allow 500 characters
                                // before being cut, so a 620-character value keeps its first 500.
                                if (!string.IsNullOrEmpty(error.PreviousValue))
                                {

                                    if (error.PreviousValue.Length > 500)
                                    {
                                        results_row["PreviousValue"] = error.PreviousValue.Substring(0, 500);
                                    }
                                    else
                                    {
                                        results_row["PreviousValue"] = error.PreviousValue;
                                    }
                                }
                                if (!string.IsNullOrEmpty(error.CurrentValue))
                                {
                                    if (error.CurrentValue.Length > 500)
                                    {
                                        results_row["CurrentValue"] = error.CurrentValue.Substring(0, 500);
                                    }
                                    else
                                    {
                                        results_row["CurrentValue"] = error.CurrentValue;
                                    }
                                }
                                if (!string.IsNullOrEmpty(error.ParentAssemblyName))
                                {
                                    if (error.ParentAssemblyName.Length > 500)
                                    {
                                        results_row["ParentAssemblyName"] = error.ParentAssemblyName.Substring(0, 500);
                                    }
                                    else
                                    {
                                        results_row["ParentAssemblyName"] = error.ParentAssemblyName;
                                    }
                                }

                                results_row["IsOnCommon"] = error.IsOnCommon;

                                results_dataset.Tables[0].Rows.Add(results_row);

                                QANumber++;
                            }

                            adapter.Update(results_dataset, "PKTestSessionResultBOMDifferences");
                        }
                    }
                }

                // Dealer-discount errors use the same row shape as the price mods but without the
                // customer-list flag.
                query = "SELECT * FROM PKTestSessionResultDiscounts WHERE 1=0";
                results_dataset = new DataSet();
                using (SqlDataAdapter adapter = new SqlDataAdapter(query, sql_conn))
                {
                    SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
                    adapter.Fill(results_dataset, "PKTestSessionResultDiscounts");
                    adapter.UpdateBatchSize = 0;

                    foreach (PKTestCaseResults result in results)
                    {
                        if (result.DealerDiscountErrors != null && result.DealerDiscountErrors.Count > 0)
                        {
                            // Numbered from 1 within each result's discount list.
                            int modNumber = 1;
                            foreach (PKTestCaseModError error in result.DealerDiscountErrors)
                            {
                                results_row = results_dataset.Tables[0].NewRow();
                                results_row["PKTestSessionID"] = result.SessionID;
                                results_row["PKTestCaseID"] = result.PKTestCaseID;
                                results_row["ModNumber"] = modNumber;
                                results_row["ModName"] = error.ModName;
                                results_row["PreviousValue"] = error.PreviousValue;
                                results_row["CurrentValue"] = error.CurrentValue;

                                results_dataset.Tables[0].Rows.Add(results_row);

                                modNumber++;
                            }
                        }
                    }

                    adapter.Update(results_dataset, "PKTestSessionResultDiscounts");
                }
            }
        }

        /// <summary>
        /// Saves each client result inside its own TransactionScope, with a connection obtained
        /// inside that scope. Within it, the parent row is written first through
        /// dbo.SavePKTestSessionClientResult, and its price mods and attributes follow on the same
        /// connection. Each result's work is bracketed separately, so results already completed are
        /// not affected by a later one failing.
        /// </summary>
        public override void SavePKTestSessionClientResults(PKTestSessionClientResultList results)
        {
            foreach (PKTestSessionClientResult result in results)
            {
                using (var scope = new System.Transactions.TransactionScope())
                {
                    using (SqlConnection conn = GetSqlConnection())
                    {
                        using (SqlCommand command = new SqlCommand("dbo.SavePKTestSessionClientResult", conn))
                        {
                            command.CommandType = CommandType.StoredProcedure;

                            command.Parameters.AddWithValue("@SessionID", result.SessionID);
                            command.Parameters.AddWithValue("@PKTestID", result.TestCaseID);
                            command.Parameters.AddWithValue("@ClientID", result.ClientID);
                            // @Price is only sent when the result has a price, and @Messages only
                            // when the message is non-empty. An omitted argument leaves the
                            // procedure to use its own default, if it declares one.
                            if (result.Price != null) { command.Parameters.AddWithValue("@Price", result.Price.Value); }
                            command.Parameters.AddWithValue("@IsAvailable", result.IsAvailable);
                            if (result.Message.Length > 0) { command.Parameters.AddWithValue("@Messages", result.Message); }

                            int clientResultID;
                            // The first column of the first row returned is taken as the new
                            // client-result ID. It goes through ToString and int.TryParse, so any
                            // value whose text is an integer is accepted; a null, DBNull or
                            // non-integer result skips saving the children.
                            var returnValue = command.ExecuteScalar();
                            if (returnValue != null && returnValue != DBNull.Value && int.TryParse(returnValue.ToString(), out clientResultID))
                            {
                                SavePKTestSessionClientResultPriceMods(conn, clientResultID, result.PriceMods);
                                SavePKTestSessionClientResultAttributes(conn, clientResultID, result.Attributes);
                            }
                            // Complete runs whenever the procedure call returned without throwing,
                            // even when no ID came back; an exception leaves the scope incomplete,
                            // so disposing it rolls the transaction back.
                            scope.Complete();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Inserts one row per price mod for the given client result, running each command on the
        /// caller's connection. priceMods must not be null, since it is enumerated directly, unlike
        /// the attributes list below.
        /// </summary>
        private void SavePKTestSessionClientResultPriceMods(SqlConnection conn, int clientResultID, PKTestPriceModList priceMods)
        {
            foreach (PKTestPriceMod priceMod in priceMods)
            {
                using (SqlCommand cmd = new SqlCommand("dbo.SavePKTestSessionClientResultPriceMod", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientResultID", clientResultID);
                    cmd.Parameters.AddWithValue("@ModName", priceMod.ModName);
                    cmd.Parameters.AddWithValue("@ModValue", priceMod.ModValue);
                    cmd.Parameters.AddWithValue("@ModOrder", priceMod.ModOrder);
                    cmd.Parameters.AddWithValue("@LineItemNumber", priceMod.LineItemNumber);

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Inserts one row per attribute on the caller's connection; a null list is allowed and
        /// saves nothing.
        /// </summary>
        private void SavePKTestSessionClientResultAttributes(SqlConnection conn, int clientResultID, PKTestAttributeList attributes)
        {
            if (attributes != null)
            {
                foreach (PKTestAttribute attribute in attributes)
                {
                    using (SqlCommand cmd = new SqlCommand("dbo.SavePKTestSessionClientResultAttribute", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@ClientResultID", clientResultID);
                        cmd.Parameters.AddWithValue("@Name", attribute.Name);
                        cmd.Parameters.AddWithValue("@Value", attribute.Value);
                        cmd.Parameters.AddWithValue("@LineItemNumber", attribute.LineItemNumber);

                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Looks up one template with full details through GetPKTestTemplates. That helper filters
        /// by ID only when the ID is above zero. For 0 or less it returns PKTesting templates
        /// instead, and the result is only returned if one of them has exactly that ID; otherwise
        /// null.
        /// </summary>
        public override PKTestTemplate GetPKTestTemplate(int templateID)
        {
            Dictionary<int, PKTestTemplate> templates = GetPKTestTemplates(templateID, PKAutomationTemplateTypeEnum.PKTesting, false);

            if (templates.ContainsKey(templateID)) { return templates[templateID]; }
            return null;
        }

        /// <summary>
        /// Inserts or updates a template through dbo.SavePKTestTemplate and stores the ID the
        /// procedure hands back. It then makes the template's rows in
        /// PKAutomationTemplateConformanceRules match DatabaseConformanceRules. Link rows that
        /// already exist are left alone, missing ones are inserted through a stored procedure, and
        /// rows whose rule is no longer wanted are deleted in one statement.
        /// </summary>
        public override void SavePKTestTemplate(PKTestTemplate template)
        {
            int templateID = -1;
            // An ID of -1 marks a new template; this is read before the ID is replaced by the
            // procedure's output, after which the template always holds its stored ID.
            bool bNewRow = template.ID == -1;

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand command = new SqlCommand("dbo.SavePKTestTemplate", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    // The template type is sent as a byte, matching the GetByte read in
                    // GetPKTestTemplateFromReader; @ReportID is read from EmailReport, so the
                    // template needs a report object.
                    command.Parameters.AddRange(new SqlParameter[] {
                                                new SqlParameter("@ID", template.ID),
                                                new SqlParameter("@Name", template.Name),
                                                new SqlParameter("@RunAsUser", template.RunAsUser),
                                                new SqlParameter("@FromEmailAddress", template.EmailFromAddress),
                                                new SqlParameter("@EmailSubject", template.EmailSubject),
                                                new SqlParameter("@ToEmailAddress", template.EmailToAddress),
                                                new SqlParameter("@TemplateType", (byte)template.Type),
                                                new SqlParameter("@Active", template.Active),
                                                new SqlParameter("@ReportID", template.EmailReport.ID),
                                                new SqlParameter("@BrandID", template.BrandID)
                    });

                    // @OutID carries the template's ID back for both new and existing templates.
                    SqlParameter outputParameter = new SqlParameter("@OutID", SqlDbType.Int);
                    outputParameter.Direction = ParameterDirection.Output;
                    command.Parameters.Add(outputParameter);

                    command.ExecuteNonQuery();
                    // The cast requires the procedure to set @OutID to a non-null int.
                    templateID = (int)(command.Parameters["@OutID"].Value);
                }

                // Set before the rule links are read so they are loaded and written under the
                // stored ID, which for a new template replaces -1.
                template.ID = templateID;

                // desiredRules starts as every wanted rule keyed by its ID and ends as only the
                // rules that still need a link row; a rule ID listed twice makes Add throw.
                Dictionary<int?, TormeVex.PKConformanceRules.PKConformanceRule> desiredRules = new Dictionary<int?, TormeVex.PKConformanceRules.PKConformanceRule>();
                foreach (TormeVex.PKConformanceRules.PKConformanceRule rule in template.DatabaseConformanceRules)
                {
                    desiredRules.Add(rule.ID, rule);
                }
                List<int?> rulesToRemove = new List<int?>();

                var conformance_DataSet = new DataSet();
                // Loads this template's existing link rows, which stay Unchanged and so are not
                // re-sent by Update.
                string query = "Select * from PKAutomationTemplateConformanceRules where PKAutomationTemplateID = " + template.ID.ToString();
                using (SqlDataAdapter conformanceAdapter = new SqlDataAdapter(query, conn))
                {
                    SqlCommandBuilder conformanceBuilder = new SqlCommandBuilder(conformanceAdapter);
                    conformanceAdapter.Fill(conformance_DataSet, "PKAutomationTemplateConformanceRules");
                    conformanceAdapter.UpdateBatchSize = 0;

                    conformanceAdapter.InsertCommand = new SqlCommand("dbo.SavePKTestTemplateConformanceRules");
                    conformanceAdapter.InsertCommand.CommandType = CommandType.StoredProcedure;
                    conformanceAdapter.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
                    conformanceAdapter.InsertCommand.Parameters.AddRange(new SqlParameter[] {
                    new SqlParameter("@PKAutomationTemplateID", SqlDbType.Int, 32, "PKAutomationTemplateID" ),
                    new SqlParameter("@ConformanceRuleID", 
                                SqlDbType.Int, 32, "ConformanceRuleID" )
                });

                    // For an existing template each stored link is checked against the wanted set.
                    // A rule already linked is dropped from desiredRules so it is not inserted
                    // twice, and a linked rule that is no longer wanted goes into rulesToRemove.
                    // With stored rules 1, 2 and 3 and wanted rules 2, 3 and 5, rule 5 is inserted
                    // and rule 1 is removed; a new template skips this check and inserts every
                    // wanted rule.
                    if (!bNewRow && conformance_DataSet.Tables[0].Rows.Count > 0)
                    {
                        foreach (DataRow dbRow in conformance_DataSet.Tables[0].Rows)
                        {
                            int? dbRuleID = (int?)(dbRow["ConformanceRuleID"]);
                            if (desiredRules.ContainsKey(dbRuleID))
                            {
                                desiredRules.Remove(dbRuleID);
                            }
                            else
                            {
                                rulesToRemove.Add(dbRuleID);
                            }
                        }
                    }

                    //Fill the datatable for save
                    foreach (int? id in desiredRules.Keys)
                    {
                        int ruleID = id.Value;

                        DataRow row = conformance_DataSet.Tables[0].NewRow();
                        row["PKAutomationTemplateID"] = template.ID;
                        row["ConformanceRuleID"] = ruleID;

                        conformance_DataSet.Tables[0].Rows.Add(row);
                    }

                    // Sends only the link rows added in the loop above, each through
                    // dbo.SavePKTestTemplateConformanceRules.
                    conformanceAdapter.Update(conformance_DataSet, "PKAutomationTemplateConformanceRules");
                }

                if (rulesToRemove.Count > 0)
                {
                    // Builds an IN list from the IDs to delete. For 4 and 7 the loop gives "(4, 7,
                    // ", TrimEnd removes the trailing comma and space to leave "(4, 7", and the
                    // closing bracket completes "(4, 7)".
                    string ruleIDs = "(";
                    foreach (int? id in rulesToRemove)
                    {
                        ruleIDs += id.ToString() + ", ";
                    }

                    if (ruleIDs.EndsWith(", ")) { ruleIDs = ruleIDs.TrimEnd(',', ' '); }
                    ruleIDs += ")";

                    // Runs after the inserts and removes only this template's links to the listed
                    // rules.
                    using (SqlCommand removeConformanceRulesCommand = new SqlCommand("Delete From PKAutomationTemplateConformanceRules where PKAutomationTemplateID = @ID and ConformanceRuleID in " + ruleIDs, conn))
                    {
                        removeConformanceRulesCommand.Parameters.AddWithValue("@ID", template.ID);
                        removeConformanceRulesCommand.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Returns every template of the given type by passing -1, which makes GetPKTestTemplates
        /// filter on type rather than ID; limitedInfo selects the short column list and skips
        /// loading conformance rules.
        /// </summary>
        public override PKTestTemplateList GetAllPKTestTemplates(PKAutomationTemplateTypeEnum type, bool limitedInfo)
        {
            PKTestTemplateList templates = new PKTestTemplateList();
            foreach (PKTestTemplate template in GetPKTestTemplates(-1, type, limitedInfo).Values)
            {
                templates.Add(template);
            }

            return templates;
        }

        /// <summary>
        /// Reads templates either by ID, when id is above zero, or by template type, all on one
        /// connection, and keys the result by template ID. Each row becomes a template through
        /// GetPKTestTemplateFromReader, whose column ordinals depend on the order of the SELECT
        /// list built here. Unless limited info is asked for, a second query loads the rule links
        /// for all returned template IDs and attaches the matching rule objects.
        /// </summary>
        private Dictionary<int, PKTestTemplate> GetPKTestTemplates(int id, PKAutomationTemplateTypeEnum oType, bool bLimitedInfo)
        {
            var oRet = new Dictionary<int, PKTestTemplate>();
            // Collects the returned IDs as a SQL IN list, which is closed after the reader loop.
            string templateIDs = "(";

            System.Text.StringBuilder oStringBuilder = new System.Text.StringBuilder();
            if (bLimitedInfo)
            {
                oStringBuilder.Append("Select [ID], [Name], [TemplateType], [Active] from PKAutomationTemplate");
            }
            else
            {
                oStringBuilder.Append("Select [ID], [Name], [TemplateType], [Active], [RunAsUser], [FromEmailAddress], [EmailSubject], [ToEmailAddress], [ReportID], [BrandID] from PKAutomationTemplate");
            }
            // When filtering by ID the type argument is not used in the query; it is still passed
            // to each template's constructor, but the TemplateType column read from the row
            // replaces it.
            if (id > 0)
            {
                oStringBuilder.Append(" where ID = @ID");
            }
            else
            {
                oStringBuilder.Append(" where TemplateType = @Type");
            }
            oStringBuilder.Append(" order by [ID]");

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand command = new SqlCommand(oStringBuilder.ToString(), conn))
                {
                    if (id > 0)
                    {
                        command.Parameters.AddWithValue("@ID", id);
                    }
                    else
                    {
                        // TemplateType is stored as a byte, so the enum is cast to byte to match.
                        command.Parameters.AddWithValue("@Type", (byte)oType);
                    }
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PKTestTemplate template = GetPKTestTemplateFromReader(reader, oType, bLimitedInfo);
                            oRet.Add(template.ID, template);
                            templateIDs += template.ID.ToString() + ", ";
                        }
                    }

                    // With templates 3 and 8 the list reads "(3, 8)"; with no rows it would be
                    // "()", but the rule query below only runs when at least one template was
                    // read.
                    if (templateIDs.EndsWith(", ")) { templateIDs = templateIDs.TrimEnd(',', ' '); }
                    templateIDs += ")";

                    if (!bLimitedInfo && oRet.Count > 0)
                    {
                        oStringBuilder = new System.Text.StringBuilder();
                        oStringBuilder.Append("select ConformanceRuleID, PKAutomationTemplateID from PKAutomationTemplateConformanceRules where PKAutomationTemplateID in ");
                        oStringBuilder.Append(templateIDs);

                        using (SqlCommand ruleCommand = new SqlCommand(oStringBuilder.ToString(), conn))
                        {
                            using (SqlDataReader ruleReader = ruleCommand.ExecuteReader())
                            {
                                // The rule list for the PKTest context is fetched once and indexed
                                // by ID, so each link row resolves to its rule object with a
                                // dictionary lookup.
                                TormeVex.PKConformanceRules.PKConformanceRuleList allRules = GetPKConformanceRules(true, TormeVex.PKConformanceRules.AvailableRuleContexts.PKTest);
                                Dictionary<int, TormeVex.PKConformanceRules.PKConformanceRule> oAllRules = new Dictionary<int, TormeVex.PKConformanceRules.PKConformanceRule>();
                                foreach (TormeVex.PKConformanceRules.PKConformanceRule rule in allRules)
                                {
                                    oAllRules.Add(rule.ID.Value, rule);
                                }

                                while (ruleReader.Read())
                                {
                                    int conformanceRuleID = ruleReader.GetInt32(0);
                                    int templateID = ruleReader.GetInt32(1);

                                    // Link rows whose rule is not in the fetched list, or whose
                                    // template was not read above, are skipped; one rule object
                                    // can be attached to several templates.
                                    if (oAllRules.ContainsKey(conformanceRuleID) && oRet.ContainsKey(templateID))
                                    {
                                        oRet[templateID].DatabaseConformanceRules.Add(oAllRules[conformanceRuleID]);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return oRet;
        }

        /// <summary>
        /// Maps one reader row to a template. ID, Name and TemplateType are read without null
        /// checks, so those columns need values, while the other columns are only applied when
        /// non-null. Ordinals 4 to 9 exist only in the full SELECT, which is why they are read only
        /// when limitedInfo is false.
        /// </summary>
        private PKTestTemplate GetPKTestTemplateFromReader(SqlDataReader reader, PKAutomationTemplateTypeEnum type, bool limitedInfo)
        {
            PKTestTemplate template = new PKTestTemplate(type);

            template.ID = reader.GetInt32(0);
            template.Name = reader.GetString(1);
            template.Type = (PKAutomationTemplateTypeEnum)reader.GetByte(2);
            // A NULL Active column leaves the template's Active value unchanged.
            if (!reader.IsDBNull(3)) { template.Active = reader.GetBoolean(3); }

            if (!limitedInfo)
            {
                if (!reader.IsDBNull(4)) { template.RunAsUser = reader.GetGuid(4); }
                if (!reader.IsDBNull(5)) { template.EmailFromAddress = reader.GetString(5); }
                if (!reader.IsDBNull(6)) { template.EmailSubject = reader.GetString(6); }
                if (!reader.IsDBNull(7)) { template.EmailToAddress = reader.GetString(7); }
                // The stored report ID is matched against the report list for the template's type,
                // comparing each report's string ID with the number's text, so report 12 matches
                // an ID of "12". The list is fetched again for every row that has a report, and if
                // nothing matches, EmailReport keeps its prior value.
                if (!reader.IsDBNull(8))
                {
                    ActiveReportList reports;
                    if (template.Type == PKAutomationTemplateTypeEnum.PKTesting)
                    {
                        reports = GetAllPKTestActiveReports();
                    }
                    else
                    {
                        reports = GetAllConformanceTestActiveReports();
                    }

                    int reportID = reader.GetInt32(8);
                    foreach (var report in reports)
                    {
                        if (report.ID == reportID.ToString()) { template.EmailReport = report; break; }
                    }
                }
                if (!reader.IsDBNull(9)) { template.BrandID = reader.GetInt32(9); }
            }

            return template;
        }

        /// <summary>
        /// Sets the Active flag of each template in the dictionary. The zero-row SELECT on
        /// PKAutomationTemplate supplies a table with the template columns, and one new row is
        /// added per entry with only ID and Active filled. Because the adapter's InsertCommand is
        /// dbo.UpdatePKTestTemplateActiveStatus, each added row calls that procedure rather than
        /// inserting a template. An empty dictionary sends nothing.
        /// </summary>
        public override void SavePKTestTemplateActiveStatus(Dictionary<int, bool> templatesToUpdate)
        {
            var results_dataset = new DataSet();
            DataRow results_row;

            string query = "Select * from PKAutomationTemplate where 1=0";
            using (SqlConnection sql_conn = GetSqlConnection())
            {
                using (var results_adapter = new SqlDataAdapter(query, sql_conn))
                {
                    SqlCommandBuilder results_commandBuilder = new SqlCommandBuilder(results_adapter);
                    results_adapter.Fill(results_dataset, "PKAutomationTemplate");
                    results_adapter.UpdateBatchSize = 0;

                    results_adapter.InsertCommand = new SqlCommand("dbo.UpdatePKTestTemplateActiveStatus");
                    results_adapter.InsertCommand.CommandType = CommandType.StoredProcedure;
                    results_adapter.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
                    // Only ID and Active are mapped, so the other columns of the added rows are
                    // never sent to the procedure.
                    results_adapter.InsertCommand.Parameters.AddRange(new SqlParameter[] {
                        new SqlParameter("@ID", SqlDbType.Int, 32, "ID" ),
                        new SqlParameter("@Active", SqlDbType.Bit, 32, "Active" ),
                    });

                    //Fill the datatable for save
                    foreach (var kvp in templatesToUpdate)
                    {
                        results_row = results_dataset.Tables[0].NewRow();
                        results_row["ID"] = kvp.Key;
                        results_row["Active"] = kvp.Value;

                        results_dataset.Tables[0].Rows.Add(results_row);
                    }
                    results_adapter.Update(results_dataset, "PKAutomationTemplate");
                }
            }
        }
        #endregion
    }
}
