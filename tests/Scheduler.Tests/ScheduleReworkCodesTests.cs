/*
 * Backs the rework code and back-order reason editors with keyed in-memory tables, records each
 * row save as a string in Saves, and tests what each editor's OK saves or refuses. Set and Keyed
 * build one-table DataSets whose first column is an auto-increment primary key, with the loaded
 * rows accepted. SaveRow answers every save with the next key from 40. The asserts show the editor
 * carrying a new row's key into the membership saved after it. ReasonData replaces the three
 * reason tables and runs under a main window of its own.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The rework code editor's calls: the codes, groups and memberships a test gives; the saves kept, a new row answered with the next key.</summary>
    public partial class ScreenData
    {
        /// <summary>
        /// Each save SaveRow records, in call order, so tests compare the exact sequence.
        /// </summary>
        public List<string> Saves = new List<string>();
        /// <summary>
        /// Keys handed out by SaveRow start at 40 and rise by one per saved row.
        /// </summary>
        private int m_iNextKey = 40;

        /// <summary>A table as the database gives it with its keys: the first column the identity key.</summary>
        private static DataSet Set(string name, params string[] intColumns)
        {
            DataTable table = new DataTable(name);
            foreach (string column in intColumns)
                table.Columns.Add(column, typeof(int));
            // The first column fills itself in for rows added with null there.
            table.Columns[0].AutoIncrement = true;
            table.PrimaryKey = new[] { table.Columns[0] };
            DataSet set = new DataSet();
            set.Tables.Add(table);
            return set;
        }

        public override DataSet LoadAllReworkCodes()
        {
            DataSet codes = Set("ReworkCodes", "ReworkID");
            codes.Tables[0].Columns.Add("Name");
            codes.Tables[0].Columns.Add("Description");
            codes.Tables[0].Rows.Add(4, "R1", "Scratch");
            // Accepting changes marks the loaded row unchanged, so only rows the test adds or
            // edits count as changes for OK to save.
            codes.AcceptChanges();
            return codes;
        }

        public override DataSet LoadReworkCodeGroups()
        {
            DataSet groups = Set("ReworkCodeGroups", "ReworkCodeGroupID");
            groups.Tables[0].Columns.Add("GroupName");
            groups.Tables[0].Columns.Add("ParentGroupID", typeof(int));
            groups.Tables[0].Rows.Add(2, "Glass", DBNull.Value);
            groups.AcceptChanges();
            return groups;
        }

        public override DataSet LoadReworkCodeGroupJoin()
        {
            DataSet join = Set("ReworkCodeGroupJoin", "ReworkCodeGroupJoinID", "ReworkCodeGroupID", "ReworkCodeID");
            // Join row 1 puts code 4 into group 2.
            join.Tables[0].Rows.Add(1, 2, 4);
            join.AcceptChanges();
            return join;
        }

        protected override object SaveRow(string Procedure, params object[] Parameters)
        {
            // Writes the procedure and its parameters space-separated, with DBNull shown as null,
            // as the asserts spell them.
            Saves.Add(Procedure + " " + string.Join(" ", Parameters.Select(p => p == DBNull.Value ? "null" : p.ToString())));
            // Post-increment answers 40 for the first saved row, then 41, and so on.
            return m_iNextKey++;
        }
    }

    /// <summary>Setup's rework codes (ReworkCodeSelectEditControl in Edit mode).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheReworkCodeEditorSavesANewCodeInANewSubgroupUnderTheKeysTheDatabaseGives()
        {
            using (Form editor = (Form)m_oWindow.OpenScreen("Setup/Rework Codes"))
            {
                DataTable codes = (DataTable)Find<DataGridView>(editor, "dgvCodes").DataSource;
                DataRow code = codes.Rows.Add(null, "R2", "Chipped");
                DataTable groups = codes.DataSet.Tables["ReworkCodeGroups"];
                // The new group is a subgroup of Glass, group 2.
                DataRow group = groups.Rows.Add(null, "Tempered", 2);
                // The membership links the new group and code by their temporary keys.
                codes.DataSet.Tables["ReworkCodeGroupJoin"].Rows.Add(null, group["ReworkCodeGroupID"], code["ReworkID"]);
                // Before OK, the new code and group are expected to hold negative temporary keys.
                Assert.True((int)code["ReworkID"] < 0 && (int)group["ReworkCodeGroupID"] < 0);

                editor.AcceptButton.PerformClick();

                // The code is saved first and gets 40, then the group gets 41, and the membership
                // is saved with those keys in place of the temporary ones.
                Assert.Equal(new[] { "SaveReworkCode @ReworkID null @Name R2 @Description Chipped",
                    "SaveReworkCodeGroup @ReworkCodeGroupID null @GroupName Tempered @ParentGroupID 2",
                    "SaveReworkCodeToGroup @ReworkCodeGroupID 41 @ReworkCodeID 40" }, m_oData.Saves);
            }
        }

        [Fact]
        public void TheReworkCodeEditorDeletesTheGroupDeletedInItsTree()
        {
            using (Form editor = (Form)m_oWindow.OpenScreen("Setup/Rework Codes"))
            {
                ToolStrip tools = Find<ToolStrip>(editor, "tsGroupTreeTools");
                tools.Items["tsbDeleteGroup"].PerformClick();

                editor.AcceptButton.PerformClick();

                // Deleting group 2 also deletes its one membership, code 4, and the group's delete
                // is recorded first.
                Assert.Equal(new[] { "DeleteReworkCodeGroup @ReworkCodeGroupID 2", "DeleteReworkCodeFromGroup @ReworkCodeGroupID 2 @ReworkCodeID 4" }, m_oData.Saves);
            }
        }

        [Fact]
        public void TheReworkCodeEditorsOkSavesTheCodeWhoseCellWasJustTyped()
        {
            using (Form editor = (Form)m_oWindow.OpenScreen("Setup/Rework Codes"))
            {
                // A typed cell reaches its row view as the grid commits it when OK takes the focus; the row is still in edit.
                DataGridView grid = Find<DataGridView>(editor, "dgvCodes");
                ((DataRowView)grid.Rows[0].DataBoundItem)["Description"] = "Cracked";

                editor.AcceptButton.PerformClick();

                // Only the edited row is saved, under its own key 4, with name R1 unchanged.
                Assert.Equal(new[] { "SaveReworkCode @ReworkID 4 @Name R1 @Description Cracked" }, m_oData.Saves);
            }
        }

        [Fact]
        public void TheReworkCodeEditorSavesNoMembershipFlaggedAsARepeat()
        {
            using (Form editor = (Form)m_oWindow.OpenScreen("Setup/Rework Codes"))
            {
                DataGridView groups = Find<DataGridView>(editor, "dgvGroups");
                ((DataTable)Find<DataGridView>(editor, "dgvCodes").DataSource).DataSet.Tables["ReworkCodeGroupJoin"].Rows.Add(null, 2, 4);
                // Sets the duplicate message on the last data row of dgvGroups, skipping the
                // placeholder row when users may add rows.
                groups.Rows[groups.Rows.Count - 1 - (groups.AllowUserToAddRows ? 1 : 0)].ErrorText = "You may add a rework code to each group only once.";

                editor.AcceptButton.PerformClick();

                // With the error showing, OK saves nothing at all, not even the added membership.
                Assert.Empty(m_oData.Saves);
            }
        }

        [Fact]
        public void TheReworkCodeEditorSavesNoCodeLeftWithoutAName()
        {
            using (Form editor = (Form)m_oWindow.OpenScreen("Setup/Rework Codes"))
            {
                ((DataTable)Find<DataGridView>(editor, "dgvCodes").DataSource).Rows.Add(null, "", "Chipped");

                editor.AcceptButton.PerformClick();

                // A code with an empty name keeps OK from saving.
                Assert.Empty(m_oData.Saves);
            }
        }
    }
}

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The back-order reason editor's calls: typed reasons, one group and no memberships yet.</summary>
    public class ReasonData : ScreenData
    {
        /// <summary>
        /// The first row names the columns and the rest are data. The first column becomes an
        /// auto-increment primary key, and the loaded rows are accepted, as in Set.
        /// </summary>
        private static DataSet Keyed(string name, params object[][] rows)
        {
            DataTable table = new DataTable(name);
            // Reason and GroupName are strings, ForSkippedDelivery a bool, and any other column an
            // int.
            foreach (object column in rows[0])
                table.Columns.Add((string)column, (string)column == "Reason" || (string)column == "GroupName" ? typeof(string) : (string)column == "ForSkippedDelivery" ? typeof(bool) : typeof(int));
            table.Columns[0].AutoIncrement = true;
            table.PrimaryKey = new[] { table.Columns[0] };
            foreach (object[] row in rows.Skip(1))
                table.Rows.Add(row);
            DataSet set = new DataSet();
            set.Tables.Add(table);
            set.AcceptChanges();
            return set;
        }

        public override DataSet LoadAllBackOrderReasons() { return Keyed("BackOrderReasons", new object[] { "BackOrderReasonID", "Reason", "ForSkippedDelivery" }, new object[] { 1, "Parts late", false }); }

        public override DataSet LoadBackOrderReasonGroups() { return Keyed("BackOrderReasonGroups", new object[] { "ID", "GroupName", "ParentGroupID" }, new object[] { 5, "Vendor", DBNull.Value }); }

        /// <summary>
        /// No memberships exist yet, so any membership saved comes from the test.
        /// </summary>
        public override DataSet LoadBackOrderReasonGroupJoin() { return Keyed("BackOrderReasonGroupJoin", new object[] { "JoinID", "BackOrderReasonGroupID", "BackOrderReasonID" }); }
    }

    public partial class ScreenTests
    {
        [Fact]
        public void TheBackOrderReasonEditorSavesANewReasonIntoAGroupUnderItsNewKey()
        {
            ReasonData data = new ReasonData();
            data.Initialize("", "", "", Guid.Empty, m_oData.SchedulerConfiguration, m_oData.User, "");
            // A main window of its own over ReasonData, with a fresh application object, so the
            // editor reads these reason tables and saves into data.Saves.
            using (FormScheduler window = new FormScheduler(new ZALDETIA.ApplicationObject.clsApplicationObject { User = m_oData.User, AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() }, data, m_oData.SchedulerConfiguration))
            using (Form editor = (Form)window.OpenScreen("Setup/Back Order Reasons"))
            {
                DataTable reasons = (DataTable)Find<DataGridView>(editor, "dgvReasons").DataSource;
                DataRow reason = reasons.Rows.Add(null, "Glass on order", true);
                reasons.DataSet.Tables["BackOrderReasonGroupJoin"].Rows.Add(null, 5, reason["BackOrderReasonID"]);

                editor.AcceptButton.PerformClick();

                // The reason is saved first and gets 40, which the membership then carries.
                Assert.Equal(new[] { "SaveBackOrderReason @BackOrderReasonID null @Reason Glass on order @ForSkippedDelivery True",
                    "SaveBackOrderReasonToGroup @BackOrderReasonGroupID 5 @BackOrderReasonID 40" }, data.Saves);
            }
        }

        [Fact]
        public void TheBackOrderReasonEditorSavesNoReasonLeftBlank()
        {
            ReasonData data = new ReasonData();
            data.Initialize("", "", "", Guid.Empty, m_oData.SchedulerConfiguration, m_oData.User, "");
            using (FormScheduler window = new FormScheduler(new ZALDETIA.ApplicationObject.clsApplicationObject { User = m_oData.User, AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() }, data, m_oData.SchedulerConfiguration))
            using (Form editor = (Form)window.OpenScreen("Setup/Back Order Reasons"))
            {
                ((DataTable)Find<DataGridView>(editor, "dgvReasons").DataSource).Rows.Add(null, " ", true);

                editor.AcceptButton.PerformClick();

                // A reason of a single space counts as blank, so OK saves nothing.
                Assert.Empty(data.Saves);
            }
        }
    }
}
