/*
 * Covers the ways VirtualListView is given rows: a set item count answered by the QueryItem event,
 * object arrays, objects shown through MappingNames, and ListViewItems or strings. The tests also
 * follow how checked states track rows through removal, clearing, check-all and sorting. A view
 * takes rows of one kind, and adding a different kind throws ArgumentException.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.Controls.VirtualListView;

namespace ZALDETIA.Controls.VirtualListView.Tests
{
    public class VirtualListViewTests
    {
        /// <summary>
        /// Its Name and City properties are the ones MappingNames refers to in the mapped-list
        /// test.
        /// </summary>
        public class Person
        {
            public string Name { get; set; }
            public string City { get; set; }
        }

        [Fact]
        public void InQueryModeRowsComeFromTheHostPageByPage()
        {
            using (VirtualListView view = new VirtualListView())
            {
                // SetItemCount makes Count report 1000 while no rows are stored. Reading a row
                // before QueryItem has a handler throws Exception.
                view.SetItemCount(1000);
                Assert.Equal(1000, view.Items.Count);
                Assert.Throws<Exception>(() => view.Items[10]);

                int asked = -1;
                // The handler gets the index being read and builds its item on demand, so reading
                // row 500 asks for exactly 500.
                view.QueryItem += (int idx, out ListViewItem item) => { asked = idx; item = new ListViewItem("Row " + idx); };
                Assert.Equal("Row 500", view.Items[500].Text);
                Assert.Equal(500, asked);
            }
        }

        [Fact]
        public void ObjectArraysBecomeItemsAndDoNotMixWithListViewItems()
        {
            using (VirtualListView view = new VirtualListView())
            {
                // The first element becomes the item text. Null becomes an empty sub-item and 3
                // becomes "3", giving three sub-items in all.
                view.Items.Add(new object[] { "a", null, 3 });

                ListViewItem item = view.Items[0];
                Assert.Equal("a", item.Text);
                Assert.Equal(3, item.SubItems.Count);
                Assert.Equal("", item.SubItems[1].Text);
                Assert.Equal("3", item.SubItems[2].Text);
                Assert.Throws<ArgumentException>(() => view.Items.Add(new ListViewItem("b")));
                Assert.Throws<ArgumentException>(() => view.Items.Add("c"));
            }
        }

        [Fact]
        public void ListsAreShownThroughTheirMappedPropertiesAndKeepOneType()
        {
            using (VirtualListView view = new VirtualListView())
            {
                view.Items.AddRange(new ArrayList { new Person { Name = "Ann", City = "Oslo" } });
                // Until MappingNames is set the view cannot turn a Person into an item, so reading
                // it throws. Afterwards column 0 shows Name and column 1 shows City.
                Assert.Throws<Exception>(() => view.Items[0]);

                view.MappingNames = new[] { "Name", "City" };
                Assert.Equal("Ann", view.Items[0].Text);
                Assert.Equal("Oslo", view.Items[0].SubItems[1].Text);

                // A view holding Person objects rejects an object array.
                Assert.Throws<ArgumentException>(() => view.Items.Add(new object[] { "x" }));
            }
        }

        [Fact]
        public void CheckedStatesFollowTheRowsAndAreDroppedWithThem()
        {
            using (VirtualListView view = new VirtualListView())
            {
                view.Items.Add("zero");
                view.Items.Add("one");
                view.Items.Add("two");

                // Index 1 checks only that row. After RemoveAt(1), the former row 2 moves up
                // unchecked, so the check left with the removed row.
                view.SetItemCheckedState(1, true);
                Assert.True(view.Items[1].Checked);
                Assert.False(view.Items[2].Checked);

                view.Items.RemoveAt(1);
                Assert.False(view.Items[1].Checked);

                CheckState all = CheckState.Indeterminate;
                view.ItemCheckAll += s => all = s;
                // Index -1 checks every row and raises ItemCheckAll with CheckState.Checked.
                view.SetItemCheckedState(-1, true);
                Assert.Equal(CheckState.Checked, all);
                Assert.True(view.Items[0].Checked && view.Items[1].Checked);

                // Clear drops the check states as well as the rows, so a row added afterwards at
                // index 0 starts unchecked. The object array is accepted even though strings were
                // added before the clear.
                view.Items.Clear();
                Assert.Equal(0, view.Items.Count);
                view.Items.Add(new object[] { "after clear" });
                Assert.False(view.Items[0].Checked);
            }
        }

        [Fact]
        public void SortingOrdersRowsByTheChosenColumn()
        {
            using (VirtualListView view = new VirtualListView())
            {
                // The third row has no second column; sorting by column 1 puts "apple" before
                // "pear", and where the short row lands is not asserted.
                view.Items.AddRange(new[] { new ListViewItem(new[] { "1", "pear" }), new ListViewItem(new[] { "2", "apple" }), new ListViewItem("3") });

                view.Items.Sort(new GenericComparer { SortByColumn = 1 });

                Assert.Equal("2", view.Items[0].Text);
                Assert.Equal("1", view.Items[1].Text);
            }
        }

        [Fact]
        public void ChecksMoveWithTheirRowsWhenRowsAboveAreRemovedOrSorted()
        {
            using (VirtualListView view = new VirtualListView())
            {
                view.Items.AddRange(new[] { new ListViewItem(new[] { "1", "pear" }), new ListViewItem(new[] { "2", "kiwi" }), new ListViewItem(new[] { "3", "apple" }) });
                // Worked: "3"/apple is checked at index 2. Removing index 0 moves it to index 1,
                // and sorting by column 1 gives apple then kiwi, so the check moves to index 0.
                view.SetItemCheckedState(2, true);

                view.Items.RemoveAt(0);
                Assert.True(view.Items[1].Checked);

                view.Items.Sort(new GenericComparer { SortByColumn = 1 });
                Assert.Equal(new[] { true, false }, new[] { view.Items[0].Checked, view.Items[1].Checked });
            }
        }
    }
}
