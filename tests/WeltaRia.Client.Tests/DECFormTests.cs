/*
 * Nests one Color question with three answers, the middle one hidden, in a window, set and window
 * group. It then opens DECForm over them and checks that the only answer combo box lists the two
 * visible answers in their original order.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.DEC;

namespace WeltaRia.Client.Tests
{
    /// <summary>The classic editing dialog WeltaRia.Client's CreateDec opens when the graphic one is not used.</summary>
    public class DECFormTests
    {
        [Fact]
        public void TheDialogOffersOnlyTheAnswersThePKLeftVisible()
        {
            var question = new Question { BackendName = "Color" };
            question.Answers.Add(new Answer { BackendName = "White" });
            // Only Bronze sets Visible to false; White and Tan keep Visible as constructed.
            question.Answers.Add(new Answer { BackendName = "Bronze", Visible = false });
            question.Answers.Add(new Answer { BackendName = "Tan" });
            var group = new QuestionGroup { BackendName = "Unit" };
            group.Questions.Add(question);
            var window = new Window();
            window.QuestionGroups.Add(group);
            var set = new Windowset();
            set.Windows.Add(window);
            var windowGroup = new WindowGroup();
            windowGroup.WindowSets.Add(set);

            using (var form = new DECForm(windowGroup, false, null, null, false, false, null, default(TormeVex.Quotation.SpecialOrderStatus), 1, false, 0, true, false, null, false, null))
            {
                // Single() fails unless the form holds exactly one layout panel with exactly one
                // combo box directly in it, so adding a question or panel breaks this lookup.
                ComboBox answers = form.Controls.OfType<TableLayoutPanel>().Single().Controls.OfType<ComboBox>().Single();
                Assert.Equal(new[] { "White", "Tan" }, answers.Items.Cast<Answer>().Select(a => a.BackendName));
            }
        }
    }
}
