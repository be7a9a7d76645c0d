/*
 * Drives frmSearchReplace against an IEditorDataAccess built from a RealProxy that answers a fixed
 * set of methods by name. The proxy logs every call as a string. Open gives the form an
 * EditorAppObject, created without a constructor, whose private data access field holds the proxy,
 * then shows the form. Each test fills the search fields and clicks Find. It then either compares
 * the result grids as read by Rows, or selects one row and clicks Replace and asserts on the
 * logged call strings.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Runtime.Serialization;
using System.Windows.Forms;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using Xunit;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    public class SearchReplaceTests
    {
        /// <summary>
        /// The editor's data access with two BOM lookup tables holding "GL-1" (Glass, 5, and Screens, 6),
        /// two standard value BOM rules, and "GL-9" the one known part number; it records each search and update.
        /// </summary>
        private class BOMDataAccess : RealProxy
        {
            /// <summary>
            /// One entry per call: the method name, then its arguments joined by spaces. An empty
            /// argument leaves a double space, and booleans print as True or False.
            /// </summary>
            public readonly List<string> Calls = new List<string>();

            public BOMDataAccess() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                // Any method not named in the switch returns null.
                object result = null;
                switch (call.MethodName)
                {
                    case "GetPartNumbers":
                        result = new HashSet<string> { "GL-9" };
                        break;
                    case "GetStandardValueBOMRulesForValue":
                        result = new List<BOMRuleActionSearchResult>
                        {
                            new BOMRuleActionSearchResult { RuleID = 1, Description = "Sash glass", RuleListID = 3, Value = "GL-9" },
                            new BOMRuleActionSearchResult { RuleID = 2, Description = "Door glass", RuleListID = 3, Value = "GL-7" },
                        };
                        break;
                    case "GetBOMLookupTablesForAttributeValue":
                        result = new List<BOMLookupTableSearchResult>
                        {
                            new BOMLookupTableSearchResult { BomLookupTableID = 5, AttributeGroupID = 50, Name = "Glass", MatchingRowCount = 3 },
                            new BOMLookupTableSearchResult { BomLookupTableID = 6, AttributeGroupID = 60, Name = "Screens", MatchingRowCount = 1 },
                        };
                        break;
                    case "GetAllAttributeValueByGroupID":
                        // Group 50 (Glass) holds GL-9, GL-3 and GL-4, and every other group holds
                        // only GL-9; GL-9 is the one value GetPartNumbers knows.
                        result = (int)call.Args[0] == 50 ? new List<string> { "GL-9", "GL-3", "GL-4" } : new List<string> { "GL-9" };
                        break;
                    case "UpdateAttributeValuesForBOMLookupTable":
                    case "RemoveLock":
                        result = true;
                        break;
                    case "AddLock":
                        // AddLock reports success so that a replace can take the lock.
                        result = new LockResult { Succeeded = true };
                        break;
                    case "GetFullRule":
                        // A rule read back always has GL-7 as its standard value, whatever ID is
                        // asked for.
                        result = new RuleDefinition { RuleID = (int)call.Args[0], RuleListID = 3, ActionInformation = new BOMRuleAction { StandardValue = "GL-7" } };
                        break;
                    case "GetRuleListDetails":
                        result = new RuleListDetails();
                        break;
                }
                // The call is logged after its result is chosen, for every method, including those
                // the switch ignores.
                Calls.Add(call.MethodName + " " + string.Join(" ", call.Args));
                return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }

        private static T Field<T>(Form form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private static frmSearchReplace Open(BOMDataAccess data)
        {
            var appObject = (EditorAppObject)FormatterServices.GetUninitializedObject(typeof(EditorAppObject));
            typeof(EditorAppObject).GetField("m_oEditorDA", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(appObject, (IEditorDataAccess)data.GetTransparentProxy());
            var form = new frmSearchReplace(appObject);
            form.Show();
            return form;
        }

        /// <summary>
        /// Each grid row becomes an array of its cell values, so whole grids can be compared with
        /// one equality check.
        /// </summary>
        private static object[][] Rows(DataGridView grid)
        {
            return grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells.Cast<DataGridViewCell>().Select(c => c.Value).ToArray()).ToArray();
        }

        [Fact]
        public void FindListsTheTablesHoldingTheValueAndReplaceChangesOnlyTheSelectedOne()
        {
            var data = new BOMDataAccess();
            using (frmSearchReplace form = Open(data))
            {
                Field<TextBox>(form, "txtFind").Text = "GL-1";
                Field<CheckBox>(form, "chkSearch").Checked = true;
                Field<TextBox>(form, "txtReplace").Text = "GL-2";
                Field<Button>(form, "btnFind").PerformClick();

                // The table search gets the typed text and two false flags; the grid then shows
                // each table's ID, name and matching row count.
                Assert.Contains("GetBOMLookupTablesForAttributeValue GL-1 False False", data.Calls);
                DataGridView tables = Field<DataGridView>(form, "dgTables");
                Assert.Equal(new[] { new object[] { 5, "Glass", 3 }, new object[] { 6, "Screens", 1 } }, Rows(tables));

                Field<TabControl>(form, "tabSearchReplace").SelectedTab = Field<TabPage>(form, "tpTables");
                tables.ClearSelection();
                // Selecting one cell of the Screens row is enough to pick that table alone for
                // Replace.
                tables.Rows[1].Cells[1].Selected = true;
                Field<Button>(form, "btnReplace").PerformClick();

                // Only table 6 is updated, from GL-1 to GL-2, with a false flag.
                Assert.Equal(new[] { "UpdateAttributeValuesForBOMLookupTable 6 GL-1 GL-2 False" }, data.Calls.Where(c => c.StartsWith("Update")));
                // The replaced row turns yellow and the other keeps its colour.
                Assert.Equal(Color.Yellow, tables.Rows[1].DefaultCellStyle.BackColor);
                Assert.NotEqual(Color.Yellow, tables.Rows[0].DefaultCellStyle.BackColor);
            }
        }

        [Fact]
        public void ReplaceChangesTheRuleTheSearchFoundWhateverTheCaseTyped()
        {
            var data = new BOMDataAccess();
            using (frmSearchReplace form = Open(data))
            {
                Field<TextBox>(form, "txtFind").Text = "gl-7";
                Field<CheckBox>(form, "chkSearch").Checked = true;
                Field<TextBox>(form, "txtReplace").Text = "GL-8";
                Field<Button>(form, "btnFind").PerformClick();

                Field<TabControl>(form, "tabSearchReplace").SelectedTab = Field<TabPage>(form, "tpRules");
                DataGridView rules = Field<DataGridView>(form, "dgRules");
                rules.ClearSelection();
                // Rule 2 is found by the ID in its first cell, not by its row position.
                rules.Rows.Cast<DataGridViewRow>().Single(r => (int)r.Cells[0].Value == 2).Cells[1].Selected = true;
                Field<Button>(form, "btnReplace").PerformClick();

                // Exactly one SaveRule is expected. The selected rule's stored value GL-7 differs
                // only in case from the typed gl-7.
                Assert.Single(data.Calls.Where(c => c.StartsWith("SaveRule ")));
            }
        }

        [Fact]
        public void ValidatingFullPartCodesListsOnlyTheRulesAndTablesWithValuesThatAreNoPartNumber()
        {
            var data = new BOMDataAccess();
            using (frmSearchReplace form = Open(data))
            {
                // Turning validation on disables the find box, so Find runs with no search text.
                Field<CheckBox>(form, "chbxValidateFullPartCodes").Checked = true;
                Assert.False(Field<TextBox>(form, "txtFind").Enabled);
                Field<Button>(form, "btnFind").PerformClick();

                // The rule search gets an empty value and both flags true.
                Assert.Contains("GetStandardValueBOMRulesForValue  True True", data.Calls);
                // Only Door glass remains, because its value GL-7 is not the known part number
                // GL-9; Sash glass holds GL-9 and drops out.
                Assert.Equal(new[] { new object[] { 2, "Door glass", 3 } }, Rows(Field<DataGridView>(form, "dgRules")));
                // Glass keeps 2 of its 3 values (GL-3 and GL-4 are not GL-9), and Screens, holding
                // only GL-9, drops out.
                Assert.Equal(new[] { new object[] { 5, "Glass", 2 } }, Rows(Field<DataGridView>(form, "dgTables")));
            }
        }
    }
}
