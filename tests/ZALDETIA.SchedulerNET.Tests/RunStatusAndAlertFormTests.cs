/*
 * Drives the run-status dialog and the alert editor through their controls, as a user would, and
 * checks what each hands back. Controls are looked up by name, and buttons are pressed with
 * PerformClick so that their handlers run. MessageBoxCloser answers the message boxes raised along
 * the way, so the tests do not block on them.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class RunStatusAndAlertFormTests
    {
        /// <summary>
        /// Searches every nested control by name. Indexing [0] throws IndexOutOfRangeException when
        /// no control has that name, and the cast throws if the control found is of another type.
        /// </summary>
        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void TheRunStatusChosenIsHandedBackWithTheWorkOrderChoice()
        {
            using (FormChangeRunStatus form = new FormChangeRunStatus())
            {
                // The form is shown before any property is set, so its controls exist and the
                // combo box can reflect the Status set next.
                form.Show();
                form.Status = ProductionRunStatus.Complete;
                Assert.Equal("Complete", Find<ComboBox>(form, "comboBoxStatus").Text);
                form.UpdateWOStatus = true;
                // Index 1 of the status list is expected to come back as InProduction once OK is
                // pressed. UpdateWOStatus was set true beforehand and is expected to survive the
                // click.
                Find<ComboBox>(form, "comboBoxStatus").SelectedIndex = 1;

                Find<Button>(form, "buttonOK").PerformClick();

                Assert.Equal(ProductionRunStatus.InProduction, form.Status);
                Assert.True(form.UpdateWOStatus);
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
        }

        [Fact]
        public void AnAlertShowsItsUsersRemovesOneAndIsNotSavedWithoutANameOrProcedure()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            // The staff user carries only a UniqUserID and the outside user only a UserID. They go
            // into SystemUsers and AlertSpecificUsers, and the grid is expected to list them in
            // that order, Lee then Ray.
            AlertUser staff = new AlertUser { UniqUserID = Guid.NewGuid(), FirstName = "Ann", LastName = "Lee", Email = "ann@example.com" };
            AlertUser outside = new AlertUser { UserID = 3, FirstName = "Bo", LastName = "Ray" };
            AlertType alert = new AlertType { AlertTypeID = 5, AlertName = "Late orders", RecurrenceType = AlertRecurrenceType.Weekly,
                StartDate = new DateTime(2026, 1, 5), StartTime = new DateTime(2026, 1, 5, 7, 30, 0) };
            alert.SystemUsers.Add(staff);
            alert.AlertSpecificUsers.Add(outside);

            using (FormAddEditAlert form = new FormAddEditAlert())
            {
                form.Show();
                // No server: the procedure and user loads each fail through the form's error dialog.
                Assert.Equal(new[] { "Error", "Error", "Error" },
                    MessageBoxCloser.Answer(() => form.Initialize(config.SchedulerConfiguration, alert), dialog => DialogResult.OK));
                DataGridView users = Find<DataGridView>(form, "dgvUsers");
                Assert.Equal(new[] { "Lee", "Ray" }, users.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells["chLastName"].Value));
                Assert.Equal("Late orders", Find<TextBox>(form, "txtName").Text);
                Assert.True(Find<RadioButton>(form, "optWeekly").Checked);

                // Removing the first row is expected to take the staff user out of the alert's own
                // SystemUsers list, not only out of the grid, and to leave the outside user as the
                // Tag of the one remaining row.
                users.Rows[0].Selected = true;
                Find<ToolStrip>(form, "tsUsers").Items["tsbtnRemove"].PerformClick();
                Assert.Empty(alert.SystemUsers);
                Assert.Same(outside, users.Rows.Cast<DataGridViewRow>().Single().Tag);

                Button accept = Find<Button>(form, "btnAccept");
                // With the name still set, the missing procedure is what stops the save. Once the
                // name is a single space, the name message shows even though the procedure is
                // still missing. So whitespace counts as no name, and the name is checked before
                // the procedure.
                Assert.Equal("A stored procedure is required.", MessageBoxCloser.Run(() => accept.PerformClick()));
                Find<TextBox>(form, "txtName").Text = " ";
                Assert.Equal("A name is required.", MessageBoxCloser.Run(() => accept.PerformClick()));
                // Neither rejected click closes the dialog, so DialogResult stays None.
                Assert.Equal(DialogResult.None, form.DialogResult);
            }
        }
    }
}
