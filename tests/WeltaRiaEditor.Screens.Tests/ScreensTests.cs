using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class ScreensTests
    {
        [Fact]
        public void ProgressDialogRunsTheWorkAndKeepsItsResult()
        {
            FormThreadedProgressDialog dialog = null;
            dialog = new FormThreadedProgressDialog((s, e) =>
            {
                int sum = 0;
                for (int i = 1; i <= (int)e.Argument; i++) { sum += i; dialog.ReportProgress(i); }
                e.Result = sum;
            }, null);
            dialog.Arguments = 100;
            dialog.ShowDialog();
            Assert.False(dialog.WasCancelled);
            Assert.Equal(5050, dialog.Result);
        }

        [Fact]
        public void ProgressDialogCancelledByTheWorkKeepsNoResult()
        {
            FormThreadedProgressDialog dialog = null;
            dialog = new FormThreadedProgressDialog((s, e) => { dialog.ProgrammaticCancel(null); e.Result = 1; }, null);
            dialog.ShowDialog();
            Assert.True(dialog.WasCancelled);
            Assert.Null(dialog.Result);
        }

        [Fact]
        public void ValidationRefusesBlankLongAndNonNumericFields()
        {
            Assert.Equal(TemplatesLogicCore.Strings.TheNameIsRequired, Assert.Throws<Exception>(() => Validation.ValidateTxtName("")).Message);
            Assert.Contains("50", Assert.Throws<Exception>(() => Validation.ValidateTxtName(new string('a', 51))).Message);
            Validation.ValidateTxtName(new string('a', 50));
            Validation.ValidateTxtSVal(new string('a', 200));
            Assert.Throws<Exception>(() => Validation.ValidateTxtSVal(new string('a', 201)));
            Assert.Throws<Exception>(() => Validation.ValidateTxtOrder(""));
            Assert.Throws<Exception>(() => Validation.ValidateTxtOrder("2.5"));
            Validation.ValidateTxtOrder("3");
        }

        [Fact]
        public void LeadTimeCodeDialogHandsBackTheCodeItWasGivenAndEdited()
        {
            var dialog = new AddLeadTimeCode { Code = "STD", Description = "Standard", LeadTime = 10, Type = 2 };
            dialog.Shown += (s, e) => { dialog.LeadTime = 14; dialog.AcceptButton.PerformClick(); };
            Assert.Equal(DialogResult.OK, dialog.ShowDialog());
            Assert.Equal(("STD", "Standard", 14, 2), (dialog.Code, dialog.Description, dialog.LeadTime, dialog.Type));
        }

        [Fact]
        public void NFRCChooserOffersTheChosenManufacturersProductLinesWithTheCurrentOnesChecked()
        {
            var values = new System.Collections.Generic.List<string> { "ABC-1", "ABC-2", "XYZ-1" };
            var lines = new FormNFRCChooseValues(null, new System.Collections.Generic.List<string> { "ABC" }, new System.Collections.Generic.List<string> { "ABC-2", "XYZ-1" }, false, values);
            Assert.Equal(new[] { "ABC-2" }, lines.SelectedItems);
            var makers = new FormNFRCChooseValues(null, new System.Collections.Generic.List<string> { "XYZ" }, new System.Collections.Generic.List<string> { "ABC-1" }, true, new System.Collections.Generic.List<string> { "ABC", "XYZ" });
            Assert.Equal(new[] { "XYZ" }, makers.SelectedItems);
        }

        [Fact]
        public void NFRCTesterRunsOnlyTheRulesOfTheChosenProductLine()
        {
            var rules = new System.Collections.Generic.List<ManufacturerProductCodeRule>
            {
                new ManufacturerProductCodeRule { SearchType = ManufacturerProductCodeRuleSearchType.StartsWith, SearchValue = "LE", DoReplacement = true, ExtraCodeNumber = 3, SaveType = ManufacturerProductCodeRuleSaveType.Found },
                new ManufacturerProductCodeRule { ProductLines = new System.Collections.Generic.List<string> { "XYZ-2" }, SearchType = ManufacturerProductCodeRuleSearchType.Global, ExtraCodeNumber = 4, SaveType = ManufacturerProductCodeRuleSaveType.Found },
            };
            var tester = new FormNFRCTestExtraCodes(null, new System.Collections.Generic.List<string> { "ABC-1", "XYZ-2" }, rules, null);
            tester.Show();
            tester.Controls["cboProductLine"].Text = "ABC-1";
            tester.Controls["txtCode"].Text = "LE-200";
            ((Button)tester.Controls["butTest"]).PerformClick();
            var results = ((ListBox)tester.Controls["lstResults"]).Items;
            Assert.Equal(new object[] { "Remainder: -200", "Extra code 3: LE" }, System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Cast<object>(results)));
            tester.Close();
        }

        [Fact]
        public void TableExportListsNoTablesWhenItsDatabaseCannotBeReached()
        {
            // The database is this machine's, on a port no server listens on.
            Exception error = null;
            System.Threading.ThreadExceptionEventHandler handler = (s, e) => error = e.Exception;
            Application.ThreadException += handler;
            try
            {
                using (var export = new frmExport("Server=127.0.0.1,1;Database=PKPlus;User ID=editor;Password=editor;Connect Timeout=2"))
                {
                    export.Show();
                    Assert.IsAssignableFrom<System.Data.Common.DbException>(error);
                    Assert.Empty(((ListBox)export.Controls["listTables"]).Items);
                }
            }
            finally
            {
                Application.ThreadException -= handler;
            }
        }

        [Fact]
        public void ClientToBrandMappingListsNothingWhenItsDatabasesCannotBeReached()
        {
            // Both databases are this machine's, on a port no server listens on.
            const string unreachable = "Server=127.0.0.1,1;Database=Parts;User ID=editor;Password=editor;Connect Timeout=2";
            Exception error = null;
            System.Threading.ThreadExceptionEventHandler handler = (s, e) => error = e.Exception;
            Application.ThreadException += handler;
            try
            {
                using (var mapping = new WeltaRiaEditor.Parts.ClientToBrandMappingForm(unreachable, unreachable, true))
                {
                    mapping.Show();
                    Assert.IsAssignableFrom<System.Data.Common.DbException>(error);
                    Assert.Empty(((ListBox)mapping.Controls["listBox_Clients"]).Items);
                    Assert.Empty(((ListBox)mapping.Controls["listBox_AvailableBrands"]).Items);
                }
            }
            finally
            {
                Application.ThreadException -= handler;
            }
        }

        [Fact]
        public void StatusMessageIndentsAppendsAndReplacesLines()
        {
            var list = new ListView();
            list.Columns.Add("Status");
            var status = new StatusMessage(list);
            status.Update("Importing");
            status.IncreaseIndent();
            status.Update("item 1");
            status.Update(" done", false, System.Drawing.Color.White, true);
            status.Update("item 2");
            status.Update("item 2 failed", false, System.Drawing.Color.OrangeRed);
            Assert.Equal(new[] { "Importing", "     item 1 done", "     item 2 failed" }, System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(System.Linq.Enumerable.Cast<ListViewItem>(list.Items), i => i.Text)));
            Assert.Equal(System.Drawing.Color.OrangeRed, list.Items[2].BackColor);
            status.Clear();
            status.Update("next");
            Assert.Equal("next", list.Items[0].Text);
        }

        private class ExtraFieldsDataAccess : System.Runtime.Remoting.Proxies.RealProxy
        {
            public readonly System.Collections.Generic.List<string> Calls = new System.Collections.Generic.List<string>();

            public ExtraFieldsDataAccess() : base(typeof(WeltaRiaEditor.Data.IEditorDataAccess)) { }

            public override System.Runtime.Remoting.Messaging.IMessage Invoke(System.Runtime.Remoting.Messaging.IMessage msg)
            {
                var call = (System.Runtime.Remoting.Messaging.IMethodCallMessage)msg;
                object result = null;
                if (call.MethodName == "LoadAllQuestionExtraFields")
                    result = new System.Collections.Generic.List<QuestionExtraField>
                    {
                        new QuestionExtraField { Name = "Finish", Required = false, Values = new System.Collections.Generic.List<QuestionExtraFieldValue> { new QuestionExtraFieldValue { Value = "Black" }, new QuestionExtraFieldValue { Value = "White" } } },
                        new QuestionExtraField { Name = "Code", Values = new System.Collections.Generic.List<QuestionExtraFieldValue>() },
                    };
                else if (call.MethodName == "GetQuestionExtraValues")
                    result = new QuestionExtraValueList
                    {
                        new QuestionExtraValue { QuestionID = Guid.Empty, FieldName = "Finish", Value = "White" },
                        new QuestionExtraValue { QuestionID = Guid.Empty, FieldName = "Code", Value = "C1" },
                        new QuestionExtraValue { QuestionID = Guid.NewGuid(), FieldName = "Finish", Value = "Black" },
                    };
                else
                    Calls.Add(call.MethodName + "(" + string.Join(", ", call.Args) + ")");
                return new System.Runtime.Remoting.Messaging.ReturnMessage(result, call.Args, call.Args.Length, call.LogicalCallContext, call);
            }
        }

        [Fact]
        public void MullTypeExtraFieldsFromTheMullSettingsAreReplacedByTheNonBlankValuesOfTheGrid()
        {
            // The editor's app object over a data access held in memory (its own needs a PK database server).
            var dataAccess = new ExtraFieldsDataAccess();
            var editor = (EditorAppObject)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(EditorAppObject));
            typeof(EditorAppObject).GetField("m_oEditorDA", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(editor, dataAccess.GetTransparentProxy());
            object[] shown = null;
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                // The mull settings dialog's extra fields dialog, once it is open.
                var form = Application.OpenForms.OfType<FormAssignExtraFields>().FirstOrDefault();
                if (form == null) return;
                timer.Stop();
                var grid = (DataGridView)form.Controls["panel1"].Controls["dgvExtraFields"];
                // A saved value that is no longer one of the field's values is still offered.
                shown = new[] { grid.Rows[0].Cells[1].Value, grid.Rows[1].Cells[1].Value, ((DataGridViewComboBoxCell)grid.Rows[1].Cells[1]).Items.Count };
                grid.Rows[0].Cells[1].Value = "";
                ((Button)form.Controls["panel2"].Controls["btnAccept"]).PerformClick();
            };
            using (var general = new frmMullGeneral(editor))
            {
                general.Show();
                timer.Start();
                ((Button)general.Controls.Find("btnMullTypeAssignExtraFields", true)[0]).PerformClick();
            }
            Assert.Equal(new object[] { "White", "C1", 2 }, shown);
            Assert.Equal(new[] { $"DeleteQuestionExtraValues({Guid.Empty}, {QuestionExtraFieldType.MullType}, 0)", $"AddEditQuestionExtraValues({Guid.Empty}, {QuestionExtraFieldType.MullType}, Code, C1, 0)" }, dataAccess.Calls);
        }
    }
}
