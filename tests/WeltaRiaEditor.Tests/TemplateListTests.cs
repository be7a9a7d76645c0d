using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class TemplateListTests
    {
        [Fact]
        public void ABoundGridSortsTemplatesByAColumnMostOfThemLeaveEmptyAndIsToldToRedraw()
        {
            // A grid's column header sorts through IBindingList.ApplySort; most templates have no
            // series family, and past 16 items List.Sort fails on a comparer that is not consistent.
            TemplateList templates = new TemplateList();
            for (int i = 1; i <= 20; i++)
            {
                templates.Add(new Template { ID = i, SeriesFamilyID = i % 4 == 0 ? (int?)(100 - i) : null });
            }
            List<ListChangedType> changes = new List<ListChangedType>();
            templates.ListChanged += (sender, e) => changes.Add(e.ListChangedType);

            ((IBindingList)templates).ApplySort(TypeDescriptor.GetProperties(typeof(Template))["SeriesFamilyID"], ListSortDirection.Ascending);

            Assert.All(templates.Take(15), t => Assert.Null(t.SeriesFamilyID));
            Assert.Equal(new int?[] { 80, 84, 88, 92, 96 }, templates.Skip(15).Select(t => t.SeriesFamilyID));
            Assert.Equal(ListChangedType.Reset, Assert.Single(changes));
        }
    }
}
