/*
 * Runs the receiving thresholds security dialog with only the procedure-level QuerySet and Execute
 * replaced. Queries are answered from fixed tables chosen by procedure name. Executes are recorded
 * as the procedure name followed by its parameters, with the fixed user and group Guids written as
 * Ann, Bob and Yard so that expected write lists stay readable. Assert.Equal compares those lists
 * element by element, so the order of writes is part of each check.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The receiving thresholds security dialog over the scheduler data access's own calls: the
    /// database's result sets come as a stored procedure gives them (Table, Table1) and the writes are kept.</summary>
    public class ReceivingThresholdsSecurityTests
    {
        private class ThresholdData : BaseDataAccess
        {
            /// <summary>
            /// Fresh Guids on each run, static so the derived data class and both tests share them.
            /// </summary>
            public static readonly Guid Ann = Guid.NewGuid(), Bob = Guid.NewGuid(), Yard = Guid.NewGuid();
            public List<string> Writes = new List<string>();

            /// <summary>
            /// Builds a named table from a comma-separated list of "name:kind" entries. ":id" gives
            /// a Guid column, ":n" an int column, and anything else, a bare name included, gives a
            /// string column.
            /// </summary>
            private static DataTable Table(string name, string columns, params object[][] rows)
            {
                DataTable table = new DataTable(name);
                foreach (string column in columns.Split(','))
                    table.Columns.Add(column.Split(':')[0], column.EndsWith(":id") ? typeof(Guid) : column.EndsWith(":n") ? typeof(int) : typeof(string));
                foreach (object[] row in rows)
                    table.Rows.Add(row);
                return table;
            }

            /// <summary>
            /// Any procedure not listed gets an empty DataSet. Accepting the changes leaves every
            /// returned row Unchanged.
            /// </summary>
            protected override DataSet QuerySet(string procedure, params object[] parameters)
            {
                DataSet result = new DataSet();
                if (procedure == "GetReceivingThresholds")
                    result.Tables.Add(Table("Table", "ReceivingThresholdID:n,Name,Description", new object[] { 1, "Small", "" }, new object[] { 2, "Large", "" }));
                else if (procedure == "GetManufacturerUsers")
                    result.Tables.Add(Table("Table", "UserID:id,Name", new object[] { Ann, "Ann" }, new object[] { Bob, "Bob" }));
                else if (procedure == "GetAllGroupsLimitedInfo")
                    result.Tables.Add(Table("Table", "GroupID:id,GroupName", new object[] { Yard, "Yard" }));
                else if (procedure == "GetReceivingThresholdAssociations")
                {
                    // Ann is linked to thresholds 1 and 2 and Bob to threshold 2, while the second
                    // result set links the Yard group to threshold 1 only.
                    result.Tables.Add(Table("Table", "UserID:id,ReceivingThresholdID:n", new object[] { Ann, 1 }, new object[] { Ann, 2 }, new object[] { Bob, 2 }));
                    result.Tables.Add(Table("Table1", "GroupID:id,ReceivingThresholdID:n", new object[] { Yard, 1 }));
                }
                result.AcceptChanges();
                return result;
            }

            protected override int Execute(string procedure, params object[] parameters)
            {
                // Guid parameters are written by name, with any Guid other than Ann's or Bob's
                // written as Yard. Every other parameter is written through ToString, so parameter
                // names and values alternate in the line.
                Writes.Add(string.Join(" ", new[] { procedure }.Concat(parameters.Select(p => p is Guid ? (p.Equals(Ann) ? "Ann" : p.Equals(Bob) ? "Bob" : "Yard") : p.ToString()))));
                // Reports one affected row for every write.
                return 1;
            }
        }

        [Fact]
        public void UntickedLinksOfAUserAndAGroupAreRemovedAndTheOthersKeptOnSave()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ThresholdData data = new ThresholdData();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            using (FormReceivingThresholdsSecurity form = new FormReceivingThresholdsSecurity())
            {
                form.Initialize(data, null);
                form.Show();
                DataTable users = (DataTable)((DataGridView)form.Controls.Find("dgvUserThresholds", true)[0]).DataSource;
                DataTable groups = (DataTable)((DataGridView)form.Controls.Find("dgvGroupThresholds", true)[0]).DataSource;
                // Ann holds both thresholds and the yard group the small one.
                Assert.Equal(new object[] { true, true }, users.Rows.Cast<DataRow>().Select(r => r["Access"]));
                Assert.Equal(new object[] { true, false }, groups.Rows.Cast<DataRow>().Select(r => r["Access"]));

                // Unticks Ann's threshold 2; the expected writes keep only her link to threshold
                // 1.
                users.Rows[1]["Access"] = false;
                // Choosing Bob keeps Ann's ticks and shows his own.
                ((ComboBox)form.Controls.Find("cboUsers", true)[0]).SelectedIndex = 1;
                // Bob's view shows only his own link, to threshold 2.
                Assert.Equal(new object[] { false, true }, users.Rows.Cast<DataRow>().Select(r => r["Access"]));
                // Unticking Yard's only link leaves no group association to save.
                groups.Rows[0]["Access"] = false;
                ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick();

                // The save is expected to clear all associations first, then write back only the
                // ticked user links and nothing for the group.
                Assert.Equal(new[] { "DeleteReceivingThresholdAssociations", "SaveReceivingThresholdUserAssociation @UserID Ann @ReceivingThresholdID 1",
                    "SaveReceivingThresholdUserAssociation @UserID Bob @ReceivingThresholdID 2" }, data.Writes);
            }
        }

        private class ThresholdDataWithoutGroups : ThresholdData
        {
            protected override DataSet QuerySet(string procedure, params object[] parameters)
            {
                // The group table keeps its columns but loses its rows, so the group list is empty
                // while the stored Yard link in the second result set remains.
                DataSet result = base.QuerySet(procedure, parameters);
                if (procedure == "GetAllGroupsLimitedInfo")
                    result.Tables[0].Rows.Clear();
                return result;
            }
        }

        [Fact]
        public void WithNoGroupsTheDialogOpensAndSavesTheUsersLinks()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ThresholdData data = new ThresholdDataWithoutGroups();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            using (FormReceivingThresholdsSecurity form = new FormReceivingThresholdsSecurity())
            {
                form.Initialize(data, null);
                // Saving with no edits is expected to write every stored link, with Bob's listed
                // before Ann's two.
                form.Show();
                ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick();

                // The users' links and the stored group link are written back.
                Assert.Equal(new[] { "DeleteReceivingThresholdAssociations", "SaveReceivingThresholdUserAssociation @UserID Bob @ReceivingThresholdID 2",
                    "SaveReceivingThresholdUserAssociation @UserID Ann @ReceivingThresholdID 1", "SaveReceivingThresholdUserAssociation @UserID Ann @ReceivingThresholdID 2",
                    "SaveReceivingThresholdAssociation @GroupID Yard @ReceivingThresholdID 1" }, data.Writes);
            }
        }
    }
}
