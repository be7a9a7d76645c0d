/*
 * Saves, deletes and reorders centralized product filter rules in SQL Server through stored
 * procedures. Saving runs in one transaction: it upserts the rule row and reads back its ID and
 * order. For an existing rule it then clears the old client and grouping links, and it re-adds the
 * current links unless the rule applies to all clients. Delete and reorder are single procedure
 * calls with no explicit transaction.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using TormeVex.CentralizedProductFiltering;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL
    {

        public override int SaveCentralizedProductFilterRule(CentralizedProductFilterRule oRule, CentralizedProductFilterRuleForAdmin oAdminRule, int BrandID, out int RuleOrder)
        {
            // Stays -1 unless the upsert procedure returns an ID; -1 is also the incoming marker
            // for an unsaved rule.
            int RuleID = -1;

            // flag to determine if its a brand new rule
            bool isNewRule = (oRule.RuleID == -1);

            // BeginTransaction is called straight away, so GetSqlConnection must hand back an
            // already open connection. If anything throws before Commit, disposing the uncommitted
            // transaction rolls back every write below.
            using (SqlConnection conn = GetSqlConnection())
            using (SqlTransaction tran = conn.BeginTransaction())
            {

                // write rule to DB
                using (SqlCommand comm = new SqlCommand("AddEditCentralizedProductFilterRules", conn))
                {
                    // save the rule
                    comm.CommandType = CommandType.StoredProcedure;
                    // Every command in the save must be enlisted in the same transaction, or
                    // SqlClient refuses to run it on this connection.
                    comm.Transaction = tran;

                    comm.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                    comm.Parameters.AddWithValue("@BrandID", BrandID);

                    // InputOutput lets the procedure send back the order it actually stored, which
                    // is returned to the caller through RuleOrder.
                    SqlParameter ruleOrderParam = comm.Parameters.AddWithValue("@RuleOrder", oRule.RuleOrder);
                    ruleOrderParam.Direction = ParameterDirection.InputOutput;
                    comm.Parameters.AddWithValue("@TargetActionDescription", oAdminRule.TargetActionDescription);
                    comm.Parameters.AddWithValue("@ConditionDescription", oAdminRule.ConditionDescription);
                    comm.Parameters.AddWithValue("@ClientHierarchyID", oAdminRule.ClientHierarchyID);
                    comm.Parameters.AddWithValue("@AllClients", oAdminRule.AllClients);
                    // Only the calendar day is stored: an effective date of 14:30 on a given day
                    // is sent as midnight of that day.
                    comm.Parameters.AddWithValue("@EffectiveDate", oAdminRule.EffectiveDate.Date);
                    comm.Parameters.AddWithValue("@EndDate", oAdminRule.EndDate.Date);

                    // The enum values are sent as 16-bit integers rather than as enum objects.
                    comm.Parameters.AddWithValue("@TargetType", Convert.ToInt16(oRule.TargetType));
                    comm.Parameters.AddWithValue("@ActionType", Convert.ToInt16(oRule.ActionType));

                    // A missing object ID is sent as DBNull, because a parameter holding a CLR
                    // null would not be passed as SQL NULL.
                    if (oRule.ObjectIDGuid1 != null)
                        comm.Parameters.AddWithValue("@ObjectIDGuid1", oRule.ObjectIDGuid1);
                    else comm.Parameters.AddWithValue("@ObjectIDGuid1", System.DBNull.Value);

                    if (oRule.ObjectIDGuid2 != null)
                        comm.Parameters.AddWithValue("@ObjectIDGuid2", oRule.ObjectIDGuid2);
                    else comm.Parameters.AddWithValue("@ObjectIDGuid2", System.DBNull.Value);

                    if (oRule.ObjectIDInt1 != null)
                        comm.Parameters.AddWithValue("@ObjectIDInt1", oRule.ObjectIDInt1);
                    else comm.Parameters.AddWithValue("@ObjectIDInt1", System.DBNull.Value);

                    if (oRule.ObjectIDInt2 != null)
                        comm.Parameters.AddWithValue("@ObjectIDInt2", oRule.ObjectIDInt2);
                    else comm.Parameters.AddWithValue("@ObjectIDInt2", System.DBNull.Value);

                    // The first column of the first row returned is taken as the rule's ID. It is
                    // written back onto oRule, so the association steps below and the caller both
                    // see the saved ID.
                    RuleID = (int)comm.ExecuteScalar();
                    oRule.RuleID = RuleID;
                    // The output value is only available after the command has executed, so it is
                    // read here rather than earlier.
                    RuleOrder = Convert.ToInt32(ruleOrderParam.Value);
                }

                // save the involved client IDs and groups
                if (oRule.RuleID != -1)
                {

                    //Delete any clients or groups that might already be tied to the rule
                    if (!isNewRule)
                    {
                        // Editing replaces the rule's associations rather than merging them: all
                        // old links are removed before the current lists are inserted, inside the
                        // same transaction.
                        using (SqlCommand comm = new SqlCommand("DeleteAllCentralizedProductFilterRuleAssociations", conn))
                        {
                            comm.CommandType = CommandType.StoredProcedure;
                            comm.Transaction = tran;
                            comm.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                            comm.ExecuteNonQuery();
                        }
                    }

                    // When AllClients is set, no per-client or per-group rows are written. For an
                    // edited rule, any earlier links have already been deleted above.
                    if (!oAdminRule.AllClients)
                    {
                        if (oRule.ClientIds.Count > 0)
                        {
                            using (SqlCommand comm = new SqlCommand("AddCentralizedProductFilterRuleClient", conn))
                            {
                                comm.CommandType = CommandType.StoredProcedure;
                                comm.Transaction = tran;
                                comm.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                                // The typed parameter is created once and only its value changes
                                // in the loop, so one command inserts each client ID in turn.
                                comm.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);

                                foreach (Guid clientId in oRule.ClientIds)
                                {
                                    comm.Parameters["@ClientID"].Value = clientId;
                                    comm.ExecuteNonQuery();
                                }
                            }
                        }

                        // Groupings are handled independently of clients, so a rule can carry both
                        // lists, either one, or neither.
                        if (oRule.ClientGroupingIds.Count > 0)
                        {
                            using (SqlCommand comm = new SqlCommand("AddCentralizedProductFilterRuleClientGrouping", conn))
                            {
                                comm.CommandType = CommandType.StoredProcedure;
                                comm.Transaction = tran;
                                comm.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                                comm.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);

                                foreach (Guid groupingId in oRule.ClientGroupingIds)
                                {
                                    comm.Parameters["@ClientGroupingID"].Value = groupingId;
                                    comm.ExecuteNonQuery();
                                }
                            }
                        }
                    }
                }

                // Only here do the rule row and all its association changes become visible
                // together.
                tran.Commit();
            }

            return RuleID;
        }

        /// <summary>
        /// Runs a single procedure with no explicit transaction. Any cleanup of the rule's
        /// associations is left to that procedure.
        /// </summary>
        public override void DeleteCentralizedProductFilterRule(int RuleID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("DeleteCentralizedProductFilterRule", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.AddWithValue("@RuleID", RuleID);

                    comm.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Stores the given order for one rule without touching its other fields or links. Keeping
        /// the orders across rules consistent is up to the caller or the procedure.
        /// </summary>
        public override void UpdateCentralizedProductFilterRuleOrder(int ruleID, int ruleOrder)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("UpdateCentralizedProductFilterRuleOrder", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.AddWithValue("@RuleID", ruleID);
                    comm.Parameters.AddWithValue("@RuleOrder", ruleOrder);

                    comm.ExecuteNonQuery();
                }
            }
        }

    }
}
