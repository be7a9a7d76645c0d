/*
 * Drives the discount bucket edit form and the bucket list form through their controls, which are
 * found by name, to check what the forms show and what they write back to the DiscountBucket they
 * were given. Each test builds a form over a bucket and shows it. It then sets control values,
 * presses a button with PerformClick, and asserts on the form's DialogResult and the bucket's
 * fields. Message boxes raised by a click are answered or closed through MessageBoxCloser, whose
 * Run returns the text that was shown.
 */
using System;
using System.Windows.Forms;
using ObbeLor;
using PrineDex;
using TormeVex;
using Xunit;


namespace ObbeLor.Tests
{
    public class DiscountBucketTests
    {
        /// <summary>
        /// Searches the form's whole control tree, since the true argument makes Find descend into
        /// child containers, and takes the first match. A name with no match throws an index
        /// exception rather than giving null, and a control of another type fails the cast.
        /// </summary>
        private static T Find<T>(Form form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true)[0];
        }

        // Mono's date picker takes text only in its own display format, so the buckets here start
        // without dates (the form then leaves the pickers' text alone).
        private static DiscountBucket Bucket()
        {
            // The low threshold of 10 is left untouched by the edit test, so it must come back as
            // 10 after OK. The high threshold of 50 and the 2.5 percent are replaced with 100 and
            // 7.5.
            return new DiscountBucket { DiscountBucketID = 5, Name = "Volume", LowThreshold = 10, HighThreshold = 50, DiscountPercent = 2.5f };
        }

        [Fact]
        public void EditingABucketShowsItsValuesAndOkWritesTheEntriesBack()
        {
            DiscountBucket bucket = Bucket();
            using (FormEditDiscountBucket form = new FormEditDiscountBucket(bucket, string.Empty, null))
            {
                // The form is shown before any control is read, and the asserts that follow expect
                // the bucket's values to be in the boxes by then.
                form.Show();
                Assert.Equal("Volume", Find<TextBox>(form, "txtName").Text);
                Assert.Equal("2.5", Find<TextBox>(form, "txtAmount").Text);
                Assert.False(Find<CheckBox>(form, "cbUseDateRange").Checked);
                // With no dates on the bucket, the range box starts unticked and the start picker
                // starts disabled; ticking the box below must enable it.
                Assert.False(Find<DateTimePicker>(form, "dtStartDate").Enabled);

                Find<TextBox>(form, "txtName").Text = "Large orders";
                Find<TextBox>(form, "txtHighValue").Text = "100";
                Find<TextBox>(form, "txtAmount").Text = "7.5";
                // Ticking the range box is what enables the start picker, checked just after, and
                // what lets OK copy the picker dates into the bucket.
                Find<CheckBox>(form, "cbUseDateRange").Checked = true;
                Assert.True(Find<DateTimePicker>(form, "dtStartDate").Enabled);
                Find<DateTimePicker>(form, "dtStartDate").Value = new DateTime(2024, 3, 1);
                Find<DateTimePicker>(form, "dtEndDate").Value = new DateTime(2024, 9, 30);
                // PerformClick runs the OK handler, which writes into the same bucket object the
                // test holds, so the asserts read the bucket rather than the form.
                Find<Button>(form, "butOK").PerformClick();

                Assert.Equal(DialogResult.OK, form.DialogResult);
                Assert.Equal("Large orders", bucket.Name);
                Assert.Equal(10f, bucket.LowThreshold);
                Assert.Equal(100f, bucket.HighThreshold);
                Assert.Equal(7.5f, bucket.DiscountPercent);
                // Only the date part is compared, so any time of day that the picker value carries
                // is ignored.
                Assert.Equal(new DateTime(2024, 3, 1), bucket.StartDate.Date);
                Assert.Equal(new DateTime(2024, 9, 30), bucket.EndDate.Date);
            }
        }

        [Fact]
        public void WithTheDateRangeUntickedOkClearsTheBucketsDates()
        {
            // Both dates are set on this bucket, and the test expects OK with the range not ticked
            // to overwrite them with DateTime.MinValue.
            DiscountBucket bucket = new DiscountBucket { Name = "Copy", StartDate = new DateTime(2024, 1, 1), EndDate = new DateTime(2024, 12, 31) };
            using (FormEditDiscountBucket form = new FormEditDiscountBucket(bucket, string.Empty, null))
            {
                form.Show();
                // A name is entered so the name check passes and OK gets as far as the date
                // handling.
                Find<TextBox>(form, "txtName").Text = "Copy";
                Find<Button>(form, "butOK").PerformClick();

                Assert.Equal(DateTime.MinValue, bucket.StartDate);
                Assert.Equal(DateTime.MinValue, bucket.EndDate);
            }
        }

        [Fact]
        public void ABucketWithoutANameIsRefusedWithTheFormsMessage()
        {
            DiscountBucket bucket = Bucket();
            using (FormEditDiscountBucket form = new FormEditDiscountBucket(bucket, string.Empty, null))
            {
                form.Show();
                Find<TextBox>(form, "txtName").Text = string.Empty;
                Find<TextBox>(form, "txtAmount").Text = "9";
                // The box raised inside the click is closed and its text handed back, so the exact
                // wording can be compared with no user present.
                string message = MessageBoxCloser.Run(() => Find<Button>(form, "butOK").PerformClick());

                Assert.Equal("Please enter a name for this discount bucket.", message);
                // A refused OK must leave the bucket as it was: the entered amount 9 has not
                // replaced 2.5 and the name is still Volume.
                Assert.NotEqual(DialogResult.OK, form.DialogResult);
                Assert.Equal("Volume", bucket.Name);
                Assert.Equal(2.5f, bucket.DiscountPercent);
            }
        }

        [Fact]
        public void CancellingACopyLeavesTheSourceRowsBucketAlone()
        {
            DiscountBucket bucket = Bucket();
            using (FormDiscountBuckets form = new FormDiscountBuckets(new Discount(), string.Empty, null))
            {
                form.Show();
                DataGridView grid = Find<DataGridView>(form, "dgvBucketList");
                // The bucket goes into the new row's Tag and the row is selected, which gives Copy
                // a source row without loading buckets from a discount.
                grid.Rows[grid.Rows.Add()].Tag = bucket;
                grid.Rows[0].Selected = true;

                // The dialog that Copy opens is answered with Cancel; the source bucket's name
                // must then still be Volume.
                MessageBoxCloser.Answer(() => Find<Button>(form, "butCopy").PerformClick(), dialog => DialogResult.Cancel);

                Assert.Equal("Volume", bucket.Name);
            }
        }
    }
}
