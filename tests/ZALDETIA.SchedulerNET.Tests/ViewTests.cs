using System.Collections.Generic;
using Xunit;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ViewTests
    {
        [Fact]
        public void FilterClauseJoinsTheColumnsFiltersAndTurnsPlainValuesIntoLike()
        {
            ViewField field = new ViewField { Filters = new List<string> { "= 'a'", "OR", "'b%'", "AND", "IS 'null'" } };

            Assert.Equal("(NAME = 'A' OR NAME  LIKE 'B%' AND NAME IS NULL) ", ViewHelper.GenerateFilterClause(field, "Name"));
        }

        [Fact]
        public void AViewShowsTheRowsItsColumnFiltersJoinedByOrLetThrough()
        {
            ViewField field = new ViewField { Name = "Status" };
            using (FormAddViewFieldFilter dialog = new FormAddViewFieldFilter(field))
            {
                dialog.Filters = field.Filters;
                foreach (string criteria in new[] { "Open", "Hold" })
                {
                    ((System.Windows.Forms.TextBox)typeof(FormAddViewFieldFilter).GetField("textBoxCriteria", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(dialog)).Text = criteria;
                    typeof(FormAddViewFieldFilter).GetMethod("buttonAdd_Click", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(dialog, new object[] { null, System.EventArgs.Empty });
                }
                field.Filters = dialog.Filters;
                field.FilterOperand = dialog.FilterOperand;
            }
            BaseView view = new BaseView();
            view.Fields.Add(field);
            foreach (string status in new[] { "Open", "Closed", "Hold", "" })
            {
                ViewItem item = new ViewItem();
                item.Fields.Add(new ViewValue(status));
                view.ViewItems.Add(item);
            }

            Assert.Equal(new[] { "Open", "Hold" }, System.Linq.Enumerable.Select(view.GenerateToListViewItemCollection(true), row => row.Text));
            field.Filters = new List<string> { "IS NULL" };
            Assert.Equal(new[] { "" }, System.Linq.Enumerable.Select(view.GenerateToListViewItemCollection(true), row => row.Text));
        }

        [Fact]
        public void AnAssemblyTagsInstructionsComeBackFromItsSerialization()
        {
            AssemblyToScheduleViewTag tag = new AssemblyToScheduleViewTag();
            tag.AssemblyInstructions.Add(new TormeVex.Scheduling.Instruction { Name = "Glaze", Value = "Yes" });
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(tag.GetSerialization());

            AssemblyToScheduleViewTag loaded = new AssemblyToScheduleViewTag();
            Assert.Equal("", loaded.LoadSerialization(doc.DocumentElement));
            Assert.Equal("Yes", Assert.Single(loaded.AssemblyInstructions).Value);
        }
    }
}
