using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using WeltaRia.BusinessLogic;

namespace WeltaRia.DECGraphic.Steps.Header
{
    public delegate void SelectStepEventHandler(object sender, SelectStepEventArgs e);

    /// <summary>The step the user picked in the bread crumb.</summary>
    public class SelectStepEventArgs : System.EventArgs
    {
        public SelectStepEventArgs(int selectedStepID, string selectedStepName)
        {
            SelectedStepID = selectedStepID;
            SelectedStepName = selectedStepName;
        }

        public int SelectedStepID { get; private set; }
        public string SelectedStepName { get; private set; }
    }

    /// <summary>The steps as a bread crumb of buttons, the current one marked; a click picks a step.</summary>
    public class StepsHeaderBreadCrumb : UserControl
    {
        private readonly StackPanel _steps = new StackPanel { Orientation = Orientation.Horizontal };

        public event SelectStepEventHandler SelectStep;

        public StepsHeaderBreadCrumb()
        {
            Content = _steps;
        }

        /// <summary>
        /// Shows the steps; a current step that is not among them (but the required mulling
        /// questions' step, -2) becomes the first step, or none when there are no steps.
        /// </summary>
        public void RefreshSteps(StepSetInformation steps, ref int? currentStepID, ref string selectedStepName, Collection<ResourceDictionary> dictionaries)
        {
            _steps.Children.Clear();
            var list = steps == null ? new System.Collections.Generic.List<StepInformation>() : steps.Steps;
            var id = currentStepID;
            if (id != -2 && !list.Any(s => s.ID == id))
            {
                currentStepID = list.Count > 0 ? list[0].ID : (int?)null;
                selectedStepName = list.Count > 0 ? list[0].DisplayName : null;
            }

            foreach (var step in list)
            {
                var button = new Button { Content = step.DisplayName, Tag = step, Margin = new Thickness(0, 0, 4, 0),
                    FontWeight = step.ID == currentStepID ? FontWeights.Bold : FontWeights.Normal };
                button.Click += (s, e) => SelectStep?.Invoke(this, new SelectStepEventArgs(step.ID, step.DisplayName));
                _steps.Children.Add(button);
            }
        }
    }
}
