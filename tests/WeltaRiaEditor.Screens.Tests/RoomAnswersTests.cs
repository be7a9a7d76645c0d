/*
 * Builds FormRoomQsToAs as an uninitialized instance, then runs the base Form constructor and the
 * designer's InitializeComponent through reflection, so its lists and buttons exist with nothing
 * loaded. Two answers are added by hand, one to each list, and the test checks that picking the
 * unassigned one clears the assigned selection and disables Edit.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class RoomAnswersTests
    {
        [Fact]
        public void ChoosingAnAnswerToAssignClearsTheAssignedAnswerChosenAndItsEdit()
        {
            // The screen as its designer lays it out (its constructor reads the answers from SQL Server).
            var form = (FormRoomQsToAs)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(FormRoomQsToAs));
            // The base Form constructor has to run before InitializeComponent adds controls to the
            // bare instance.
            typeof(Form).GetConstructor(Type.EmptyTypes).Invoke(form, null);
            typeof(FormRoomQsToAs).GetMethod("InitializeComponent", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, null);
            var assigned = (ListBox)form.Controls.Find("lstAssignedAnswers", true)[0];
            var unassigned = (ListBox)form.Controls.Find("lstUnAssignedAnswers", true)[0];
            assigned.Items.Add(new RoomAnswer { AnswerID = 1, DisplayName = "Kitchen" });
            unassigned.Items.Add(new RoomAnswer { AnswerID = 2, DisplayName = "Bath" });
            using (form)
            {
                form.Show();
                assigned.SelectedIndex = 0;
                // Choosing an assigned answer enables Edit, the state the second selection must
                // undo.
                Assert.True(form.Controls.Find("btnEditAnswer", true)[0].Enabled);

                unassigned.SelectedIndex = 0;
                Assert.Empty(assigned.SelectedItems);
                Assert.False(form.Controls.Find("btnEditAnswer", true)[0].Enabled);
            }
        }
    }
}
