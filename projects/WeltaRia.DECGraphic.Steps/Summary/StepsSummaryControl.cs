/*
 * Shows a collapsible section for each step, each listing its questions with their current
 * answers. RefreshSummary rebuilds every section from scratch, and ExpandSectionForStep opens one
 * section by the step ID stored on it.
 */
using System.Windows.Controls;
using WeltaRia.BusinessLogic;

namespace WeltaRia.DECGraphic.Steps.Summary
{
    /// <summary>The configuration's summary: one section a step, listing its questions and their answers.</summary>
    public class StepsSummaryControl : UserControl
    {
        private readonly StackPanel _sections = new StackPanel();

        public StepsSummaryControl()
        {
            Content = new ScrollViewer { Content = _sections };
        }

        public void RefreshSummary(StepSetInformation steps)
        {
            // Every refresh starts from an empty panel; null steps leave the summary empty.
            _sections.Children.Clear();
            if (steps == null)
            {
                return;
            }

            foreach (var step in steps.Steps)
            {
                var answers = new StackPanel();
                foreach (var question in step.Questions)
                {
                    // A question with a list answer shows that answer's display name, for example
                    // "Color: White". With no list answer, it shows the question's typed string
                    // value.
                    answers.Children.Add(new TextBlock { Text = question.BackendName + ": " +
                        (question.CurrentAnswer != null ? question.CurrentAnswer.DisplayName : question.CurrentStringValue) });
                }

                // The step ID in Tag is what ExpandSectionForStep reads back.
                _sections.Children.Add(new Expander { Header = step.DisplayName, Content = answers, Tag = step.ID });
            }
        }

        /// <summary>Opens the step's section; the others close.</summary>
        public void ExpandSectionForStep(int stepID)
        {
            // The cast holds because RefreshSummary adds only Expanders, each with an int Tag. For
            // example, with sections for steps 4 and 7, calling this with 7 closes section 4 and
            // opens section 7.
            foreach (Expander section in _sections.Children)
            {
                section.IsExpanded = (int)section.Tag == stepID;
            }
        }
    }
}
