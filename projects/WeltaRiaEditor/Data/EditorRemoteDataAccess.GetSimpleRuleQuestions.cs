/*
 * Loads rule question records from the database and turns each row into a SimpleRuleQuestion,
 * keyed by its ID. GetSimpleRuleQuestions picks a WHERE filter from the use type, the rule load
 * parameters and the lookup table or price book ID. It appends that filter to a fixed SELECT that
 * LEFT JOINs every kind of record a question can point to and computes, for each question kind,
 * how many question-to-answer mappings match the stored answer name. Each row then goes through
 * ConstructSimpleRuleQuestion, which tests reference columns in a fixed priority order and stops
 * at the first match, using the Load…FromReader helpers for window, wrapping, grille app, grille
 * pattern and layout questions. A stored ID whose joined row is null is reported through
 * OnLookupErrorOccured, and an answer not mapped to its question is reported through
 * OnLookupWarningFound.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

using ZALDETIA.Services.Data;
using ZALDETIA.PKTools.BusinessLogic.Analysis;
using WeltaRiaEditor.BusinessLogic;
using WeltaRiaEditor.BusinessLogic.Admin;
using WeltaRiaEditor.PKToolsBusinessLogic;
using B = ZALDETIA.PKTools.BusinessLogic;

using XMLAccess = ZALDETIA.Services.Data.EditorXMLDataAccess;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// A data access provider into the Paradigm Plus Estimator's database.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {


        /// <summary>
        /// Constructs a set of SimpleRuleQuestion objects based on the SimpleRuleQuestion IDs in the database.
        /// </summary>
        /// <param name="pplusConn">The DB connection to use to retrieve the records.</param>
        /// <returns>enumerable set of SimpleRuleQuestion objects.</returns>
        static Dictionary<int, SimpleRuleQuestion> GetSimpleRuleQuestions(SqlConnection pplusConn, int priceBookID, RuleLoadParameters rlp, RuleLookupUseTypes useType, int lookupTableID)
        {
            // Keyed by the ID column of each row; Dictionary.Add throws ArgumentException if the
            // query ever yields the same ID twice.
            Dictionary<int, SimpleRuleQuestion> returned = new Dictionary<int, SimpleRuleQuestion>();

            // Every branch below assigns a filter, throws or returns early, so the query never
            // runs with this empty value.
            string whereStmt = "";

            // If we're looking for the lookup questions, we'll search the mapping table instead of doing the work the other way
            if (useType == RuleLookupUseTypes.PricingAdjustmentLookupTable)
            {
                // If we specified a certain lookuptable, include only those questions related to that. Otherwise, bring them all in for
                // the PriceBook

                whereStmt = " WHERE srq.ID IN (SELECT SimpleRuleQuestionID FROM PricingLookupQuestionsIdentityID ";
                // A nonzero lookupTableID wins over priceBookID; with both zero the subquery has
                // no WHERE and takes the questions of every pricing lookup table in the mapping
                // table. Example: lookupTableID 12 and priceBookID 3 give " WHERE PricingLookupID
                // = 12" and the price book is ignored.
                if (lookupTableID != 0)
                {
                    // Include only questions for the selected lookuptable
                    whereStmt = whereStmt + " WHERE PricingLookupID = " + lookupTableID.ToString();
                }
                else if (priceBookID != 0)
                {
                    // Include questions for all lookuptables in this pricebook
                    whereStmt = whereStmt + " WHERE PriceBookID = " + priceBookID.ToString();
                }

                // Closes the IN subquery opened above, whichever of the three filter forms was
                // chosen.
                whereStmt = whereStmt + ")";
            }
            else
            {
                // For any use type other than PricingAdjustmentLookupTable, non-null load
                // parameters take precedence, and useType and lookupTableID are not used at all.
                if (rlp != null)
                {
                    // Each case unions the target questions of rule actions with the source
                    // questions of rule conditions, so a question used on either side of a rule is
                    // loaded.
                    switch (rlp.Case)
                    {
                        // Limits the load to the questions of the one rule identified by RuleID.
                        case RuleLoadCases.SingleRule:
                            whereStmt = " WHERE srq.ID IN (SELECT TargetQuestionID FROM RuleActions WHERE RuleID = " + rlp.RuleID.Value.ToString() + " UNION SELECT SourceQuestionID FROM RuleConditions WHERE RuleID = " + rlp.RuleID.Value.ToString() + ")";
                            break;
                        // Same union as the single-rule case, but over every action and condition
                        // of the rule list given by RuleListID.
                        case RuleLoadCases.RuleList:
                            whereStmt = " WHERE srq.ID IN (SELECT TargetQuestionID FROM RuleActions WHERE RuleListID = " + rlp.RuleListID.Value.ToString() + " UNION SELECT SourceQuestionID FROM RuleConditions WHERE RuleListID = " + rlp.RuleListID.Value.ToString() + ")";
                            break;
                        case RuleLoadCases.RuleListsByType:
                            // The enum is cast to its numeric value because RuleList.RuleType is
                            // compared as a number; an enum member with value 2 produces "RuleType
                            // = 2".
                            string typeString = ((int)rlp.RuleListType.Value).ToString();
                            // Two nested subqueries resolve the rule lists of that type first,
                            // then collect their action targets and condition sources.
                            whereStmt = " WHERE srq.ID IN (SELECT TargetQuestionID FROM RuleActions WHERE RuleListID IN (SELECT RuleListID FROM RuleList WHERE RuleType = " + typeString + ") UNION SELECT SourceQuestionID FROM RuleConditions WHERE RuleListID IN (SELECT RuleListID FROM RuleList WHERE RuleType = " + typeString + "))";
                            break;
                        default:
                            // Any other RuleLoadCases value throws before any SQL is sent.
                            throw new NotImplementedException();
                    }
                }
                else
                {
                    // Lookup usage type
                    if (useType == RuleLookupUseTypes.Drawing)
                    {
                        // Zero means questions of all drawing parameter lookup columns; otherwise
                        // only the columns of that one lookup table.
                        if (lookupTableID == 0)
                        {
                            whereStmt = " WHERE srq.ID IN (SELECT SimpleRuleQuestionID FROM DrawingParameterLookupColumns)";
                        }
                        else
                        {
                            whereStmt = " WHERE srq.ID IN (SELECT SimpleRuleQuestionID FROM DrawingParameterLookupColumns WHERE DrawingParameterLookupColumns.LookupTableID = " + lookupTableID.ToString() + ")";
                        }
                    }
                    else if (useType == RuleLookupUseTypes.BOMDrivers)
                    {
                        // The BOM lookup columns table uses blc_-prefixed column names; the table
                        // filter is only added when lookupTableID is nonzero.
                        whereStmt = " WHERE srq.ID IN (SELECT blc_SimpleRuleQuestionID FROM BOM_LookupColumns";
                        if (lookupTableID != 0)
                        {
                            whereStmt = whereStmt + " WHERE blc_LookupTableID = " + lookupTableID.ToString();
                        }
                        // Closes the subquery whether or not the table filter was appended.
                        whereStmt = whereStmt + ")";
                    }
                    else if (useType != RuleLookupUseTypes.Calculations)
                    {
                        // Covers every remaining use type except Calculations, which goes to the
                        // else branch and returns the empty dictionary without querying. Rule
                        // lookup tables are matched on their numeric UseType, so a use type with
                        // value 4 produces "rlt.UseType = 4".
                        if (lookupTableID == 0)
                        {
                            whereStmt = " WHERE srq.ID IN (SELECT rlc.SimpleRuleQuestionID FROM RuleLookupColumns rlc INNER JOIN RuleLookupTables rlt on rlt.ID = rlc.LookupTableID WHERE rlt.UseType = " + ((int)useType).ToString()+ ")";
                        }
                        else
                        {
                            // Both the use type and the table ID must match, so passing the ID of
                            // a table with a different use type returns no questions.
                            whereStmt = " WHERE srq.ID IN (SELECT rlc.SimpleRuleQuestionID FROM RuleLookupColumns rlc INNER JOIN RuleLookupTables rlt on rlt.ID = rlc.LookupTableID WHERE rlt.UseType = " + ((int)useType).ToString() + " AND rlt.ID = " + lookupTableID.ToString() + ")";
                        }
                    }
                    else
                        return returned;
                }
            }

            // The column aliases defined here are the exact names ConstructSimpleRuleQuestion and
            // the helpers read by string, so renaming an alias requires changing the matching
            // reader lookup.
            StringBuilder sb = new StringBuilder();

            // QuestionConditionType is aliased QConditionType, which is the name read when the
            // condition type is loaded.
            sb.Append("SELECT srq.ID, srq.AnswerBackendName, srq.AnswerValue, srq.GrilleAppID, srq.GrillePatternID, srq.DimensionID, srq.QuestionConditionType as QConditionType");
            sb.Append(", srq.VisibilityCondition");
            sb.Append(",srq.SpecialType");
            sb.Append(", ga.GAI as SourceGAI, gp.GPI as SourceGPI");
            // Each reference kind returns two IDs: the joined one (QID) and the raw stored key
            // (OriginalQID). If the join finds nothing, the first is null while the second is not,
            // which the constructor treats as a record missing from the system.
            sb.Append(", q.QuestionID as QID, srq.QuestionID as OriginalQID, q.BackendName as QBack, q.DisplayName as QDisp, q.QuestionType as QType");
            sb.Append(", qg.GroupID as QGID, srq.QuestionGroupID as OriginalQGID, qg.BackendName as QGBack, qg.GroupName as QGDisp");
            sb.Append(", wq.QuestionID as WQID, srq.WrappingQuestionID as OriginalWQID, wq.BackendName as WQBack, wq.DisplayName as WQDisp, wq.QuestionType as WQType");
            sb.Append(", wqg.GroupID as WQGID, srq.WrappingQuestionGroupID as OriginalWQGID, wqg.BackendName as WQGBack, wqg.GroupName as WQGDisp");
            sb.Append(", gaq.QuestionID as GAQID, srq.GrilleAppQuestionID as OriginalGAQID, gaq.BackendName as GAQBack, gaq.DisplayName as GAQDisp, gaq.QuestionType as GAQType");
            sb.Append(", gpq.QuestionID as GPQID, srq.GrillePatternQuestionID as OriginalGPQID, gpq.BackendName as GPQBack, gpq.DisplayName as GPQDisp, gpq.QuestionType as GPQType");
            // WindowDimensions, Dimensions and WindowGroupDimensions each supply an ID, backend
            // name, display name and question type, read as the Dimension, WindowSetDimension and
            // WindowGroupDimension kinds.
            sb.Append(", wd.DimensionID as DID, srq.DimensionID as OriginalDID, wd.BackendName as DBack, wd.DisplayName as DDisp, wd.QuestionType as DType");
            sb.Append(",emq.QuestionID As EMQID, emq.BackendName as EMQBack,srq.ExtensibleMullQuestionID as OriginalEMQID,emq.DisplayName AS EMQDisp,emq.QuestionType as EMQType ");
            sb.Append(", wsd.DimensionID as WSDID, srq.WindowSetDimensionID as OriginalWSDID, wsd.BackendName as WSDBack, wsd.DisplayName as WSDDisp, wsd.QuestionType as WSDType");
            sb.Append(", wgd.DimensionID as WGDID, srq.WindowGroupDimensionID as OriginalWGDID, wgd.BackendName as WGDBack, wgd.DisplayName as WGDDisp, wgd.QuestionType as WGDType");
            sb.Append(", srq.GenericIntID, srq.RuleQuestionType");
            sb.Append(", lq.QuestionID as LQID, lq.BackendName as LQBack, lq.DisplayName as LQDisp, lq.QuestionType as LQType, srq.LayoutQuestionID as OriginalLQID");
            // Correlated subquery per row: counts mappings where the question is the stored one
            // and the answer's backend name equals AnswerBackendName. It yields NULL when there is
            // no question ID or the answer name is null or empty, and 0 when the answer name
            // exists but is not linked to that question.
            sb.Append(@", CASE
                    WHEN srq.QuestionID IS NOT NULL AND srq.AnswerBackendName IS NOT NULL AND srq.AnswerBackendName <> '' THEN (
                        SELECT COUNT(*)
                        FROM WindowQuestionsToAnswers wqta2
                        INNER JOIN Questions q2 ON wqta2.QuestionID = q2.QuestionID AND srq.QuestionID = q2.QuestionID
                        INNER JOIN Answers a2 ON wqta2.AnswerID = a2.AnswerID AND srq.AnswerBackendName = a2.BackendName
                        )
                    ELSE NULL
                END
                AS AnswerOnWindowQuestionCount ");
            // The same count pattern repeated for wrapping questions; the grille app, grille
            // pattern and layout columns below follow it too, each with its own mapping, question
            // and answer tables.
            sb.Append(@", CASE
                    WHEN srq.WrappingQuestionID IS NOT NULL AND srq.AnswerBackendName IS NOT NULL AND srq.AnswerBackendName <> '' THEN (
                        SELECT COUNT(*)
                        FROM WrapQuestionsToAnswers wqta3
                        INNER JOIN WrappingQuestions wq3 ON wqta3.QuestionID = wq3.QuestionID AND srq.WrappingQuestionID = wq3.QuestionID
                        INNER JOIN WrappingAnswers wa3 ON wqta3.AnswerID = wa3.AnswerID AND srq.AnswerBackendName = wa3.BackendName
                        )
                    ELSE NULL
                END
                AS AnswerOnWrappingQuestionCount ");
            // Read only by LoadGrilleAppQuestionFromReader, which turns a count of 0 into a
            // warning.
            sb.Append(@", CASE
                    WHEN srq.GrilleAppQuestionID IS NOT NULL AND srq.AnswerBackendName IS NOT NULL AND srq.AnswerBackendName <> '' THEN (
                        SELECT COUNT(*)
                        FROM GrilleAppQuestionToAnswer gaqta4
                        INNER JOIN GrilleAppQuestion gaq4 ON gaqta4.QuestionID = gaq4.QuestionID AND srq.GrilleAppQuestionID = gaq4.QuestionID
                        INNER JOIN GrilleAppAnswer gaa4 ON gaqta4.AnswerID = gaa4.AnswerID AND srq.AnswerBackendName = gaa4.BackendName
                        )
                    ELSE NULL
                END
                AS AnswerOnGrilleAppQuestionCount ");
            // Read only by LoadGrillePatternQuestionFromReader, which turns a count of 0 into a
            // warning.
            sb.Append(@", CASE
                    WHEN srq.GrillePatternQuestionID IS NOT NULL AND srq.AnswerBackendName IS NOT NULL AND srq.AnswerBackendName <> '' THEN (
                        SELECT COUNT(*)
                        FROM GrillePatternQuestionToAnswer gpqta5
                        INNER JOIN GrillePatternQuestion gpq5 ON gpqta5.QuestionID = gpq5.QuestionID AND srq.GrillePatternQuestionID = gpq5.QuestionID
                        INNER JOIN GrillePatternAnswer gpa5 ON gpqta5.AnswerID = gpa5.AnswerID AND srq.AnswerBackendName = gpa5.BackendName
                        )
                    ELSE NULL
                END
                AS AnswerOnGrillePatternQuestionCount ");
            // Read only by LoadLayoutQuestionFromReader, which turns a count of 0 into a warning.
            sb.Append(@", CASE
                    WHEN srq.LayoutQuestionID IS NOT NULL AND srq.AnswerBackendName IS NOT NULL AND srq.AnswerBackendName <> '' THEN (
                        SELECT COUNT(*)
                        FROM LayoutQuestionsToAnswers lqta6
                        INNER JOIN LayoutQuestions lq6 ON lqta6.QuestionID = lq6.QuestionID AND srq.LayoutQuestionID = lq6.QuestionID
                        INNER JOIN LayoutAnswers la6 ON lqta6.AnswerID = la6.AnswerID AND srq.AnswerBackendName = la6.BackendName
                        )
                    ELSE NULL
                END
                AS AnswerOnLayoutQuestionCount ");
            // Every join is a LEFT JOIN, so a question row is still returned when the record it
            // references has been deleted; that is what makes the Original… columns useful.
            sb.Append(" FROM SimpleRuleQuestions as srq");
            sb.Append(" LEFT JOIN Questions as q on q.QuestionID = srq.QuestionID");
            sb.Append(" LEFT JOIN QuestionGroups as qg on qg.GroupID = srq.QuestionGroupID");
            sb.Append(" LEFT JOIN WrappingQuestions as wq on wq.QuestionID = srq.WrappingQuestionID");
            sb.Append(" LEFT JOIN WrappingQuestionGroups as wqg on wqg.GroupID = srq.WrappingQuestionGroupID");
            sb.Append(" LEFT JOIN GrilleAppQuestion as gaq on gaq.QuestionID = srq.GrilleAppQuestionID");
            sb.Append(" LEFT JOIN WindowDimensions as wd on wd.DimensionID = srq.DimensionID");
            // GrilleApp and GrillePattern are joined only to detect whether the referenced grille
            // app or pattern still exists (SourceGAI, SourceGPI).
            sb.Append(" LEFT JOIN GrilleApp as ga on ga.GAI = srq.GrilleAppID");
            sb.Append(" LEFT JOIN GrillePattern as gp on gp.GPI = srq.GrillePatternID");
            sb.Append(" LEFT JOIN MullQuestions as emq on emq.QuestionID = srq.ExtensibleMullQuestionID");
            sb.Append(" LEFT JOIN Dimensions as wsd on wsd.DimensionID = srq.WindowSetDimensionID");
            sb.Append(" LEFT JOIN WindowGroupDimensions as wgd on wgd.DimensionID = srq.WindowGroupDimensionID");
            sb.Append(" LEFT JOIN GrillePatternQuestion as gpq on gpq.QuestionID = srq.GrillePatternQuestionID");
            sb.Append(" LEFT JOIN LayoutQuestions as lq on lq.QuestionID = srq.LayoutQuestionID");
            // The filter string starts with a space and is appended after the last JOIN, so it
            // becomes the WHERE clause of the outer query.
            using (SqlCommand comm = new SqlCommand(sb.ToString() + whereStmt, pplusConn))
            {
                // The connection belongs to the caller and must already be open; it is neither
                // opened nor closed here, only the reader and command are disposed.
                using (SqlDataReader r = comm.ExecuteReader())
                {
                    while (r.Read())
                    {
                        SimpleRuleQuestion ruleQuestion = ConstructSimpleRuleQuestion(r);
                        // The key is read from the reader again rather than from the returned
                        // object; both come from the same ID column.
                        if (ruleQuestion != null) returned.Add((int)r["ID"], ruleQuestion);
                    }
                }
            }

            return returned;
        }


        /// <summary>
        /// Tests reference columns in a fixed order and returns at the first match: grille app ID,
        /// grille pattern ID, dimension, window set dimension, window group dimension, layout
        /// question, grille app question, grille pattern question, question group, wrapping group,
        /// extensible mull question, special type, then rule question type with generic int ID. A
        /// row with both a dimension and a question group is therefore typed Dimension.
        /// </summary>
        private static SimpleRuleQuestion ConstructSimpleRuleQuestion(SqlDataReader r)
        {
            SimpleRuleQuestion returnValue = new SimpleRuleQuestion();

            returnValue.ID = (int)r["ID"];

            // A database NULL comes back as DBNull.Value, so only a non-null bit sets
            // CheckVisibility; otherwise it keeps its default.
            object obj = r["VisibilityCondition"];
            if (obj != null && obj != DBNull.Value)
                returnValue.CheckVisibility = (Boolean)r["VisibilityCondition"];

            // NOTE: Check GA/GP first, as they can co-exist with dimension and question info
            obj = r["GrilleAppID"];
            // A grille app ID wins over everything else. Its numeric ID becomes the answer value
            // as text, so the AnswerValue and AnswerBackendName columns are never read on this
            // path.
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.GrilleAppFormula;
                returnValue.AnswerValue = obj.ToString();

                // Check for a missing grille app
                if ((int)obj > 0)
                {
                    obj = r["SourceGAI"];
                    if (obj == DBNull.Value)
                        returnValue.SourceMissing = true;
                }

                return returnValue;
            }

            // Same handling for grille pattern IDs, reached only when GrilleAppID is null.
            obj = r["GrillePatternID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.GrillePatternFormula;
                returnValue.AnswerValue = obj.ToString();

                // Check for a missing grille pattern
                if ((int)obj > 0)
                {
                    obj = r["SourceGPI"];
                    if (obj == DBNull.Value)
                        returnValue.SourceMissing = true;
                }

                return returnValue;
            }

            // Answer value and name are read only for non-grille rows, since both grille branches
            // returned above.
            obj = r["AnswerValue"];
            if (obj != DBNull.Value)
                returnValue.AnswerValue = (String)obj;

            obj = r["AnswerBackendName"];
            if (obj != DBNull.Value)
                returnValue.AnswerName = (String)obj;

            // The condition type is read by ordinal as an Int32 and cast to the enum; a NULL
            // column falls back to And.
            if (Convert.IsDBNull(r["QConditionType"]) == false)
                returnValue.QuestionConditionType = (QuestionConditionTypes)r.GetInt32(r.GetOrdinal("QConditionType"));
            else
                returnValue.QuestionConditionType = QuestionConditionTypes.And; //set this value by default to and if it is not specified.

            // A non-null DID means the join found the dimension. Its name prefers the backend name
            // and falls back to the display name when the backend name is NULL.
            obj = r["DID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.Dimension;
                returnValue.DimensionID = (Guid)obj;

                obj = r["DBack"];
                if (obj == DBNull.Value)
                    obj = r["DDisp"];

                if (obj != DBNull.Value)
                    returnValue.DimensionName = (String)obj;

                // The question type is stored as an int and cast straight to QuestionTypes, so a
                // value outside the enum is kept as an unnamed enum value.
                obj = r["DType"];
                if (obj != DBNull.Value)
                    returnValue.QuestionType = (QuestionTypes)(int)obj;
                return returnValue;
            }

            // A stored dimension ID with no matching dimension row: the type and ID are kept so
            // the record can still be shown, but no name or question type is set and an error is
            // raised.
            obj = r["OriginalDID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.Dimension;
                returnValue.DimensionID = (Guid)obj;

                returnValue.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.DimensionMissingFromSystemID, obj.ToString()));

                return returnValue;
            }

            // Reached only when neither dimension column is set; the window set dimension is
            // handled the same way as a dimension, with a fallback from backend name to display
            // name.
            obj = r["WSDID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.WindowSetDimension;
                returnValue.DimensionID = (Guid)obj;

                obj = r["WSDBack"];
                if (obj == DBNull.Value)
                    obj = r["WSDDisp"];

                if (obj != DBNull.Value)
                    returnValue.DimensionName = (String)obj;

                obj = r["WSDType"];
                if (obj != DBNull.Value)
                    returnValue.QuestionType = (QuestionTypes)(int)obj;

                return returnValue;
            }

            // A dangling window set dimension ID is reported as missing, with the GUID in the
            // message.
            obj = r["OriginalWSDID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.WindowSetDimension;
                returnValue.DimensionID = (Guid)obj;

                returnValue.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.WindowSetDimensionMissingFromTheSystem, obj.ToString()));

                return returnValue;
            }

            // Window group dimensions follow the same found, then missing, pattern.
            obj = r["WGDID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.WindowGroupDimension;
                returnValue.DimensionID = (Guid)obj;

                obj = r["WGDBack"];
                if (obj == DBNull.Value)
                    obj = r["WGDDisp"];

                if (obj != DBNull.Value)
                    returnValue.DimensionName = (string)obj;

                obj = r["WGDType"];
                if (obj != DBNull.Value)
                    returnValue.QuestionType = (QuestionTypes)(int)obj;

                return returnValue;
            }

            // A dangling window group dimension ID is reported as missing, with the GUID in the
            // message.
            obj = r["OriginalWGDID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.WindowGroupDimension;
                returnValue.DimensionID = (Guid)obj;

                returnValue.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.WindowGroupDimensionMissingFromTheSystem, obj.ToString()));

                return returnValue;
            }

            // Each helper returns true both when it found the question and when it flagged it
            // missing, so a dangling layout reference still stops the search here instead of
            // falling through to later kinds.
            if (LoadLayoutQuestionFromReader(returnValue, r))
            {
                return returnValue;
            }

            if (LoadGrilleAppQuestionFromReader(returnValue, r))
            {
                return returnValue;
            }

            if (LoadGrillePatternQuestionFromReader(returnValue, r))
            {
                return returnValue;
            }

            // A question group takes priority over a plain question; the window question details
            // are then loaded into the same record by LoadWindowQuestionFromReader.
            obj = r["QGID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.StandardOptionGroup;

                returnValue.GroupID = (Guid)obj;

                obj = r["QGBack"];
                if (obj == DBNull.Value)
                    obj = r["QGDisp"];

                if (obj != DBNull.Value)
                    returnValue.GroupName = (String)obj;

                LoadWindowQuestionFromReader(returnValue, r);

                // OriginalQID is tested, not QID, so a row with a stored question whose record is
                // gone is not marked group-only; that missing question is reported by the helper
                // instead.
                obj = r["OriginalQID"];
                if (obj == DBNull.Value)
                    returnValue.QuestionGroupOnly = true;

                return returnValue;
            }

            // A missing question group still loads the question details, so an error on the group
            // can be accompanied by question data or by a second error for the question.
            obj = r["OriginalQGID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.StandardOptionGroup;
                returnValue.GroupID = (Guid)obj;

                returnValue.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.WindowQuestionGroupMissingFromTheSystem, obj.ToString()));

                LoadWindowQuestionFromReader(returnValue, r);

                return returnValue;
            }

            // Wrapping question groups mirror the window question group handling, with wrapping
            // question details loaded by LoadWrappingQuestionFromReader.
            obj = r["WQGID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.StandardOptionWrappingGroup;

                returnValue.GroupID = (Guid)obj;

                obj = r["WQGBack"];
                if (obj == DBNull.Value)
                    obj = r["WQGDisp"];

                if (obj != DBNull.Value)
                    returnValue.GroupName = (String)obj;

                LoadWrappingQuestionFromReader(returnValue, r);

                // Group-only is decided from the stored wrapping question ID, not from whether its
                // join succeeded.
                obj = r["OriginalWQID"];
                if (obj == DBNull.Value)
                    returnValue.QuestionGroupOnly = true;

                return returnValue;
            }

            // A dangling wrapping group ID is reported, then the wrapping question is still loaded
            // or reported on its own.
            obj = r["OriginalWQGID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.StandardOptionWrappingGroup;
                returnValue.GroupID = (Guid)obj;

                returnValue.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.WrappingQuestionGroupMissingFromTheSystem, obj.ToString()));

                LoadWrappingQuestionFromReader(returnValue, r);

                return returnValue;
            }

            // Convert.ToInt32 accepts any integer column type here, unlike the direct casts used
            // for the GUID keys.
            obj = r["EMQID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.ExtensibleMullQuestion;
                returnValue.ExtensibleMullQuestionID = Convert.ToInt32(obj);

                obj = r["EMQBack"];
                if (obj == DBNull.Value) obj = r["EMQDisp"];
                if (obj != DBNull.Value) returnValue.QuestionName = obj.ToString();


                obj = r["EMQType"];
                if (obj != DBNull.Value)
                    returnValue.QuestionType = (QuestionTypes)Convert.ToInt32(obj);

                return returnValue;
            }
            // A stored extensible mull question ID with no matching row is reported using the
            // converted integer ID.
            obj = r["OriginalEMQID"];
            if (obj != DBNull.Value)
            {
                returnValue.Type = SimpleRuleQuestionTypes.ExtensibleMullQuestion;
                returnValue.ExtensibleMullQuestionID = Convert.ToInt32(obj);

                returnValue.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.ExtensibleMullQuestionMissingFromTheSystem, returnValue.ExtensibleMullQuestionID.ToString()));

                return returnValue;
            }

            // Only SpecialType 1 is handled; any other value falls through to the rule question
            // type checks.
            obj = r["SpecialType"];
            if (obj != null && obj != DBNull.Value)
            {
                int specialTypeInt = Convert.ToInt32(obj);

                if (specialTypeInt == 1)
                {
                    returnValue.Type = SimpleRuleQuestionTypes.MULLGrilleValue;
                    returnValue.QuestionName = Strings.MullValueQuestionName;

                    return returnValue;
                }
            }

            // When RuleQuestionType is NULL, Type keeps whatever value the new object started
            // with.
            obj = r["RuleQuestionType"];
            if (obj != null && obj != DBNull.Value)
            {
                // only overwrite the type if the db value is actually not null - an empty rule question type probably signifies
                // a generic int question, but it's sloppy to assume that
                returnValue.Type = (SimpleRuleQuestionTypes)Convert.ToInt32(obj);
            }

            // A generic int ID ends the search; the type set just above (or the default) stays as
            // the record's type.
            obj = r["GenericIntID"];
            if (obj != null && obj != DBNull.Value)
            {
                returnValue.GenericIntID = Convert.ToInt32(obj);
                return returnValue;
            }

            // No reference column matched. The record is still returned and added to the
            // dictionary, carrying an error message that includes its ID.
            returnValue.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.QuestionAnswerInformationMissingForAtLeastOneRule, returnValue.ID));

            return returnValue;
        }

        /// <summary>
        /// Fills question ID, name and type but never sets Type; the group branches that call it
        /// set Type themselves. Answer names containing * or ? skip the exact-name count check.
        /// </summary>
        private static void LoadWindowQuestionFromReader(SimpleRuleQuestion record, SqlDataReader r)
        {
            object obj = r["QID"];
            if (obj != DBNull.Value)
            {
                record.QuestionID = (Guid)obj;
                obj = r["QBack"];
                if (obj == DBNull.Value)
                    obj = r["QDisp"];

                if (obj != DBNull.Value)
                    record.QuestionName = (String)obj;

                obj = r["QType"];
                if (obj != DBNull.Value)
                    record.QuestionType = (QuestionTypes)(int)obj;

                //check if answer is assigned to question.
                if (record.AnswerName.Contains("*") == false && record.AnswerName.Contains("?") == false)
                {
                    obj = r["AnswerOnWindowQuestionCount"];

                    if (obj != DBNull.Value)
                    {
                        // A count of 0 means the named answer is not linked to this question and
                        // raises a warning; a NULL count from the query skips the check.
                        record.AnswerOnWindowQuestionCount = (int?)obj;
                        if (record.AnswerOnWindowQuestionCount.Value == 0)
                        {
                            record.OnLookupWarningFound(String.Format(PKToolsBusinessLogic.Strings.AnswerNotAssignedToTheSelectedQuestion, record.QuestionName, record.AnswerName));
                        }
                    }
                }
            }
            else
            {
                // A stored question ID with no matching question row: the ID is kept and an error
                // raised, while name and type stay unset.
                obj = r["OriginalQID"];
                if (obj != DBNull.Value)
                {
                    record.QuestionID = (Guid)obj;

                    record.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.WindowQuestionMissingFromSystem, obj.ToString()));
                }
            }
        }

        /// <summary>
        /// Same steps as LoadWindowQuestionFromReader, using the wrapping question columns and the
        /// wrapping answer count.
        /// </summary>
        private static void LoadWrappingQuestionFromReader(SimpleRuleQuestion record, SqlDataReader r)
        {
            object obj = r["WQID"];
            if (obj != DBNull.Value)
            {
                record.QuestionID = (Guid)obj;

                obj = r["WQBack"];
                if (obj == DBNull.Value)
                    obj = r["WQDisp"];

                if (obj != DBNull.Value)
                    record.QuestionName = (String)obj;

                obj = r["WQType"];
                if (obj != DBNull.Value)
                    record.QuestionType = (QuestionTypes)(int)obj;

                // Check if answer is assigned to question.
                if (record.AnswerName.Contains("*") == false && record.AnswerName.Contains("?") == false)
                {
                    obj = r["AnswerOnWrappingQuestionCount"];

                    if (obj != DBNull.Value)
                    {
                        // Only a count of 0 warns; NULL means the query had no wrapping question
                        // ID or no answer name to check.
                        record.AnswerOnWrappingQuestionCount = (int?)obj;
                        if (record.AnswerOnWrappingQuestionCount.Value == 0)
                        {
                            record.OnLookupWarningFound(String.Format(PKToolsBusinessLogic.Strings.AnswerNotAssignedToSelectedWrappingQuestion, record.QuestionName, record.AnswerName));
                        }
                    }
                }
            }
            else
            {
                // A dangling wrapping question ID is reported as missing.
                obj = r["OriginalWQID"];
                if (obj != DBNull.Value)
                {
                    record.QuestionID = (Guid)obj;

                    record.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.WrappingQuestionMissingFromSystem, obj.ToString()));
                }
            }
        }

        /// <summary>
        /// Sets the type to GrilleAppQuestion and returns true when the row refers to a grille app
        /// question, found or missing; false lets the constructor continue with the next kind.
        /// </summary>
        private static bool LoadGrilleAppQuestionFromReader(SimpleRuleQuestion record, SqlDataReader r)
        {
            object obj = r["GAQID"];
            if (obj != DBNull.Value)
            {
                record.Type = SimpleRuleQuestionTypes.GrilleAppQuestion;
                record.QuestionID = (Guid)obj;

                obj = r["GAQBack"];
                if (obj == DBNull.Value)
                    obj = r["GAQDisp"];

                if (obj != DBNull.Value)
                    record.QuestionName = (String)obj;

                obj = r["GAQType"];
                if (obj != DBNull.Value)
                    record.QuestionType = (QuestionTypes)(int)obj;

                // Check if answer is assigned to question.
                if (record.AnswerName.Contains("*") == false && record.AnswerName.Contains("?") == false)
                {
                    obj = r["AnswerOnGrilleAppQuestionCount"];

                    if (obj != DBNull.Value)
                    {
                        // A count of 0 raises a warning that the answer is not assigned to the
                        // grille app question.
                        record.AnswerOnGrilleAppQuestionCount = (int?)obj;
                        if (record.AnswerOnGrilleAppQuestionCount.Value == 0)
                        {
                            record.OnLookupWarningFound(String.Format(PKToolsBusinessLogic.Strings.AnswerNotAssignedToSelectedGrilleAppQuestion, record.QuestionName, record.AnswerName));
                        }
                    }
                }

                return true;
            }

            // A stored grille app question ID with no matching row: keeps the ID, raises an error
            // and still claims the row.
            obj = r["OriginalGAQID"];
            if (obj != DBNull.Value)
            {
                record.Type = SimpleRuleQuestionTypes.GrilleAppQuestion;
                record.QuestionID = (Guid)obj;

                record.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.GrilleAppQuestionMissingFromSystem, obj.ToString()));

                return true;
            }

            return false;
        }

        /// <summary>
        /// Same contract as the grille app helper, for grille pattern questions.
        /// </summary>
        private static bool LoadGrillePatternQuestionFromReader(SimpleRuleQuestion record, SqlDataReader r)
        {
            object obj = r["GPQID"];
            if (obj != DBNull.Value)
            {
                record.Type = SimpleRuleQuestionTypes.GrillePatternQuestion;
                record.QuestionID = (Guid)obj;

                obj = r["GPQBack"];
                if (obj == DBNull.Value)
                    obj = r["GPQDisp"];

                if (obj != DBNull.Value)
                    record.QuestionName = (String)obj;

                obj = r["GPQType"];
                if (obj != DBNull.Value)
                    record.QuestionType = (QuestionTypes)(int)obj;

                //check if answer is assigned to question.
                if (record.AnswerName.Contains("*") == false && record.AnswerName.Contains("?") == false)
                {
                    obj = r["AnswerOnGrillePatternQuestionCount"];

                    if (obj != DBNull.Value)
                    {
                        // A count of 0 raises a warning that the answer is not assigned to the
                        // grille pattern question.
                        record.AnswerOnGrillePatternQuestionCount = (int?)obj;
                        if (record.AnswerOnGrillePatternQuestionCount.Value == 0)
                        {
                            record.OnLookupWarningFound(String.Format(PKToolsBusinessLogic.Strings.AnswerNotAssignedToSelectedGrillePatternQuestion, record.QuestionName, record.AnswerName));
                        }
                    }
                }

                return true;
            }

            // A dangling grille pattern question ID is reported and the row is still claimed.
            obj = r["OriginalGPQID"];
            if (obj != DBNull.Value)
            {
                record.Type = SimpleRuleQuestionTypes.GrillePatternQuestion;
                record.QuestionID = (Guid)obj;

                record.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.GrillePatternQuestionMissingFromSystem, obj.ToString()));

                return true;
            }

            return false;
        }

        /// <summary>
        /// Same contract as the grille helpers, for layout questions; the constructor calls it
        /// first of the three.
        /// </summary>
        private static bool LoadLayoutQuestionFromReader(SimpleRuleQuestion record, SqlDataReader r)
        {
            object obj = r["LQID"];
            if (obj != DBNull.Value)
            {
                record.Type = SimpleRuleQuestionTypes.LayoutQuestion;
                record.QuestionID = (Guid)obj;

                obj = r["LQBack"];
                if (obj == DBNull.Value)
                    obj = r["LQDisp"];

                if (obj != DBNull.Value)
                    record.QuestionName = (String)obj;

                obj = r["LQType"];
                if (obj != DBNull.Value)
                    record.QuestionType = (QuestionTypes)(int)obj;

                //check if answer is assigned to question.
                if (record.AnswerName.Contains("*") == false && record.AnswerName.Contains("?") == false)
                {
                    obj = r["AnswerOnLayoutQuestionCount"];

                    if (obj != DBNull.Value)
                    {
                        // A count of 0 raises a warning that the answer is not assigned to the
                        // layout question.
                        record.AnswerOnLayoutQuestionCount = (int?)obj;
                        if (record.AnswerOnLayoutQuestionCount.Value == 0)
                        {
                            record.OnLookupWarningFound(String.Format(PKToolsBusinessLogic.Strings.AnswerNotAssignedToSelectedLayoutQuestion, record.QuestionName, record.AnswerName));
                        }
                    }
                }

                return true;
            }

            // A dangling layout question ID is reported and the row is still claimed.
            obj = r["OriginalLQID"];
            if (obj != DBNull.Value)
            {
                record.Type = SimpleRuleQuestionTypes.LayoutQuestion;
                record.QuestionID = (Guid)obj;

                record.OnLookupErrorOccured(String.Format(PKToolsBusinessLogic.Strings.LayoutQuestionMissingFromSystem, obj.ToString()));

                return true;
            }

            return false;
        }

        /// <summary>
        /// Opens a new connection from the instance connection string for this one call and
        /// disposes it when the using block exits, so anything in the returned list must already be
        /// loaded.
        /// </summary>
        public CustomFunctionList GetCustomFunctions(List<CustomFunctionTypes> types, int priceBookID, bool loadDescriptions, bool orderByName)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Delegates to the overload that takes an already open connection, passing all
                // arguments through unchanged.
                return GetCustomFunctions(conn, types, priceBookID, loadDescriptions, orderByName);
            }
        }
    }
}
