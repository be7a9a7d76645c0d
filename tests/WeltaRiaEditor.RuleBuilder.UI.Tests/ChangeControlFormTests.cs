/*
 * These tests drive three rule builder forms: the change history viewer, the change comment dialog
 * and the question type picker. The first two get a PKChangeControl built on a RealProxy for
 * IEditorDataAccess. The proxy records every call, answers SearchChangeControlHistory by filtering
 * its in-memory Changes list, and returns default values for anything else. Each test finds
 * widgets by name and asserts on grid rows, text boxes, the dialog result or the arguments of a
 * recorded call.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.RuleBuilder.UI.Forms;
using WeltaRiaEditor.TemplatesLogicCore;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class ChangeControlFormTests
    {
        /// <summary>The editor's data access holding a change history: a search hands back the
        /// changes after the filter's start date whose record is the filter's; each call is kept.</summary>
        private class HistoryDataAccess : RealProxy
        {
            public readonly List<ChangeControlChange> Changes = new List<ChangeControlChange>();
            public readonly List<IMethodCallMessage> Calls = new List<IMethodCallMessage>();

            public HistoryDataAccess() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                // Every call is kept in order, so a test can pick one out afterwards by method
                // name and read its arguments.
                Calls.Add(call);
                var returnType = ((MethodInfo)call.MethodBase).ReturnType;
                // A non-void value type gets its zero value, while void and reference return types
                // get null unless the search branch below replaces it.
                object result = returnType.IsValueType && returnType != typeof(void) ? Activator.CreateInstance(returnType) : null;
                if (call.MethodName == "SearchChangeControlHistory")
                {
                    var filter = (ChangeControlSearchFilter)call.Args[0];
                    var found = new ChangeControlChangeList();
                    // A change matches when its date is on or after the filter's start date and
                    // its record is the filter's. A null filter RecordID matches every record.
                    foreach (var change in Changes.Where(c => c.ChangeDate >= filter.StartDate && (filter.RecordID == null || c.RecordID == filter.RecordID)))
                        found.Add(change);
                    result = found;
                }
                return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            // This takes the first match from a search of all descendants, so a missing name
            // throws on the [0] index.
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void TheHistoryOfARuleOpenedFromTheRuleViewListsItsChangesAndShowsTheSelectedOnesDetails()
        {
            var dataAccess = new HistoryDataAccess();
            dataAccess.Changes.Add(new ChangeControlChange { ChangeDate = DateTime.Today, RecordID = 7, Action = ChangeControlActions.Modified, FENMEROUserName = "jdoe", WindowsMachineName = "PC1", Details = "Price changed", Comments = "Per dealer" });
            dataAccess.Changes.Add(new ChangeControlChange { ChangeDate = DateTime.Today, RecordID = 8, Details = "Other rule" });
            // Of the three changes, only the first should be listed: the second belongs to record
            // 8 and this one is a year old. The one-row assertion depends on the form's search
            // excluding both.
            dataAccess.Changes.Add(new ChangeControlChange { ChangeDate = DateTime.Today.AddYears(-1), RecordID = 7, Details = "Too old" });
            var changeControl = new PKChangeControl(2, Guid.NewGuid(), "jdoe", (IEditorDataAccess)dataAccess.GetTransparentProxy());
            using (var form = new FormChangeControlViewHistory())
            {
                // The form is opened for record 7 with no owner and ChangeControlObjectTypes.None.
                form.Initialize(null, changeControl, ChangeControlObjectTypes.None, 7, true);
                form.Show();
                var grid = Find<iGrid>(form, "iGridViewHistory");

                Assert.Equal(1, grid.Rows.Count);
                Assert.Equal("PC1", grid.Rows[0].Cells["WindowMachineName"].Value);
                // Selecting the first cell is expected to fill the details and comments boxes from
                // that row's change.
                grid.Cells[0, 0].Selected = true;
                Assert.Equal("Price changed", Find<TextBox>(form, "txtDetails").Text);
                Assert.Equal("Per dealer", Find<TextBox>(form, "txtComments").Text);
            }
        }

        [Fact]
        public void ACommentWithItsProjectIsSavedThroughTheChangeControl()
        {
            var dataAccess = new HistoryDataAccess();
            var changeControl = new PKChangeControl(2, Guid.NewGuid(), "jdoe", (IEditorDataAccess)dataAccess.GetTransparentProxy());
            using (var form = new FormChangeControlComments())
            {
                form.Initialize(changeControl);
                form.Show();
                Find<TextBox>(form, "txtProjectID").Text = "P-12";
                Find<TextBox>(form, "txtComments").Text = "New grille prices";
                Find<Button>(form, "btnSave").PerformClick();

                Assert.Equal(DialogResult.OK, form.DialogResult);
                // Single requires exactly one SaveChangeControlComment call to have been recorded.
                var save = dataAccess.Calls.Single(c => c.MethodName == "SaveChangeControlComment");
                // Skip(3) drops the leading arguments, and the project and comment are expected to
                // be the last two, in that order.
                Assert.Equal(new object[] { "P-12", "New grille prices" }, save.Args.Skip(3).ToArray());
                // Saving is also expected to store the project on the change control itself.
                Assert.Equal("P-12", changeControl.ProjectID);
            }
        }

        [Fact]
        public void TheQuestionTypeChosenInTheListIsTheOneHandedBack()
        {
            using (var form = new SelectQuestionTypeForm())
            {
                form.AvailableQuestionTypes.Add(new KeyValuePair<string, QuestionConditionTypes>("Multiple choice", QuestionConditionTypes.MultiChoiceAnswer));
                form.AvailableQuestionTypes.Add(new KeyValuePair<string, QuestionConditionTypes>("Free text", QuestionConditionTypes.FreeText));
                form.Show();
                var list = Find<DataGridView>(form, "dgvQuestionTypes");
                // Moving the current cell to row 1 selects the second entry, "Free text", with no
                // click needed.
                list.CurrentCell = list.Rows[1].Cells[0];

                Assert.Equal(QuestionConditionTypes.FreeText, form.SelectedQuestionConditionType);
            }
        }
    }
}
