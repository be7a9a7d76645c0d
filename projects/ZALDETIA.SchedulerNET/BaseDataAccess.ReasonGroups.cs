using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of ZALDETIA.SchedulerNET's rework code and back-order reason editors
    /// (ReworkCodeSelectEditControl, BackOrderReasonSelectEditControl): the codes or reasons, their
    /// groups (a tree by ParentGroupID), and which codes or reasons each group holds.</summary>
    public partial class BaseDataAccess
    {
        public virtual DataSet LoadAllReworkCodes() { return NamedSet("LoadAllReworkCodes", "ReworkCodes"); }

        public virtual DataSet LoadReworkCodeGroups() { return NamedSet("LoadReworkCodeGroups", "ReworkCodeGroups"); }

        public virtual DataSet LoadReworkCodeGroupJoin() { return NamedSet("LoadReworkCodeGroupJoin", "ReworkCodeGroupJoin"); }

        /// <summary>Every group with its codes, and the codes in no group, as one table.</summary>
        public virtual DataSet LoadReworkCodeGroupsAndCodes() { return NamedSet("LoadReworkCodeGroupsAndCodes", "ReworkCodeGroupsAndCodes"); }

        public virtual DataSet LoadBackOrderReasonGroups() { return NamedSet("LoadBackOrderReasonGroups", "BackOrderReasonGroups"); }

        public virtual DataSet LoadBackOrderReasonGroupJoin() { return NamedSet("LoadBackOrderReasonGroupJoin", "BackOrderReasonGroupJoin"); }

        public virtual DataSet LoadBackOrderReasonGroupsAndReasons() { return NamedSet("LoadBackOrderReasonGroupsAndReasons", "BackOrderReasonGroupsAndReasons"); }

        public virtual void SaveReworkCodes(DataSet Codes)
        {
            SaveKeyedRows(Codes.Tables["ReworkCodes"], "ReworkID", null, "SaveReworkCode", "Name", "Description");
        }

        public virtual void SaveReworkCodeGroups(DataTable Groups)
        {
            SaveKeyedRows(Groups, "ReworkCodeGroupID", "ParentGroupID", "SaveReworkCodeGroup", "GroupName");
        }

        public virtual void SaveReworkCodesToGroups(DataTable Join)
        {
            SaveJoinRows(Join, "ReworkCodeGroupID", "ReworkCodeID", "SaveReworkCodeToGroup", "DeleteReworkCodeFromGroup");
        }

        public virtual void SaveBackOrderReasons(DataSet Reasons)
        {
            SaveKeyedRows(Reasons.Tables["BackOrderReasons"], "BackOrderReasonID", null, "SaveBackOrderReason", "Reason", "ForSkippedDelivery");
        }

        public virtual void SaveBackOrderReasonGroups(DataTable Groups)
        {
            SaveKeyedRows(Groups, "ID", "ParentGroupID", "SaveBackOrderReasonGroup", "GroupName");
        }

        public virtual void SaveBackOrderReasonsToGroups(DataTable Join)
        {
            SaveJoinRows(Join, "BackOrderReasonGroupID", "BackOrderReasonID", "SaveBackOrderReasonToGroup", "DeleteBackOrderReasonFromGroup");
        }

        /// <summary>The procedure's rows with their keys: the editors find rows by primary key, and
        /// a new row takes the next key of the identity column (AutoIncrement).</summary>
        private DataSet NamedSet(string ProcedureName, string TableName)
        {
            using (SqlConnection connection = GetFENMEROConn())
            {
                DataSet result = new DataSet();
                new SqlDataAdapter(Procedure(connection, ProcedureName)) { MissingSchemaAction = MissingSchemaAction.AddWithKey }.Fill(result);
                if (result.Tables.Count > 0)
                    result.Tables[0].TableName = TableName;
                return result;
            }
        }

        /// <summary>Deletes the deleted rows (the editors delete a group from the tree, and a code or
        /// reason whose name is cleared) through the procedure's Delete form, then saves the added
        /// and changed rows through the procedure, which answers the row's key. An added row holds a negative key
        /// until then and takes the database's, which the data set's cascading relations carry into
        /// the rows that name it; a group is saved after the new parent group it names.</summary>
        private void SaveKeyedRows(DataTable Table, string KeyColumn, string ParentColumn, string Procedure, params string[] Columns)
        {
            foreach (DataRow row in Table.Rows.Cast<DataRow>().Where(r => r.RowState == DataRowState.Deleted).ToList())
                SaveRow("Delete" + Procedure.Substring("Save".Length), "@" + KeyColumn, row[KeyColumn, DataRowVersion.Original]);
            List<DataRow> pending = Table.Rows.Cast<DataRow>().Where(r => r.RowState == DataRowState.Added || r.RowState == DataRowState.Modified).ToList();
            while (pending.Count > 0)
            {
                DataRow row = pending.FirstOrDefault(r => ParentColumn == null || r[ParentColumn] == DBNull.Value || Convert.ToInt32(r[ParentColumn]) >= 0) ?? pending[0];
                pending.Remove(row);
                List<object> parameters = new List<object> { "@" + KeyColumn, Convert.ToInt32(row[KeyColumn]) < 0 ? (object)DBNull.Value : row[KeyColumn] };
                foreach (string column in ParentColumn == null ? Columns : Columns.Concat(new[] { ParentColumn }))
                    parameters.AddRange(new[] { "@" + column, row[column] });
                object key = SaveRow(Procedure, parameters.ToArray());
                if (Convert.ToInt32(row[KeyColumn]) < 0)
                    row[KeyColumn] = Convert.ToInt32(key);
            }
            Table.AcceptChanges();
        }

        /// <summary>Adds the added group memberships and removes the deleted ones.</summary>
        private void SaveJoinRows(DataTable Join, string GroupColumn, string ItemColumn, string SaveProcedure, string DeleteProcedure)
        {
            if (Join == null)
                return;
            foreach (DataRow row in Join.Rows.Cast<DataRow>().ToList())
            {
                if (row.RowState == DataRowState.Deleted)
                    SaveRow(DeleteProcedure, "@" + GroupColumn, row[GroupColumn, DataRowVersion.Original], "@" + ItemColumn, row[ItemColumn, DataRowVersion.Original]);
                else if (row.RowState == DataRowState.Added || row.RowState == DataRowState.Modified)
                    SaveRow(SaveProcedure, "@" + GroupColumn, row[GroupColumn], "@" + ItemColumn, row[ItemColumn]);
            }
            Join.AcceptChanges();
        }

        /// <summary>Runs a save procedure of the editors; its answer (a saved row's key).</summary>
        protected virtual object SaveRow(string Procedure, params object[] Parameters)
        {
            return Scalar(Procedure, Parameters);
        }
    }
}
