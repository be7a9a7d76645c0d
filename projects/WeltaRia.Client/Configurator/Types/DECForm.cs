using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.PerformanceData;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.BusinessLogic;
using ZALDETIA.User;

namespace ZALDETIA.DEC
{
    /// <summary>
    /// The configurator's classic editing dialog (DEC): one row a visible question of each window of
    /// the group, whose answer is chosen from the question's visible answers (the window tracks the change as
    /// the user's); OK, Accept New and Cancel end it with the result WindowAndDoorConfigurator reads. A read-only dialog
    /// offers no choice.
    /// </summary>
    public class DECForm : Form, IDecInterface
    {
        private readonly Button partsButton = new Button { Text = "Parts", Visible = false };
        private readonly Button acceptNewButton = new Button { Text = "Accept New", Visible = false };

        public DECForm(AWindowGroup windowGroup, bool addingStandard, NumericDisplayParameters numericDisplayParameters, Icon formIcon, bool debug,
            bool addingWindowsetStandard, clsUser user, SpecialOrderStatus status, int pkVersion, bool readOnly, int tokenID, bool edit,
            bool disableAddDelete, ConfiguratorAppObject configAppObject, bool preLoading, ConfigurationSessionPerformanceInfo performance)
        {
            Width = 560;
            Height = 520;
            if (formIcon != null)
            {
                Icon = formIcon;
            }

            var rows = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true };
            foreach (var window in windowGroup == null ? Enumerable.Empty<AWindow>() : windowGroup.GetAllWindows().Cast<AWindow>())
            {
                foreach (var question in window.QuestionGroups.SelectMany(g => g.Questions).Where(q => q.Visible))
                {
                    var answers = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 260, Enabled = !readOnly, DisplayMember = "BackendName" };
                    answers.Items.AddRange(question.GetVisibleAnswers().Cast<object>().ToArray());
                    answers.SelectedItem = question.CurrentAnswer;
                    var owner = window;
                    var asked = question;
                    answers.SelectionChangeCommitted += (s, e) => owner.TrackQuestionChange(asked, (Answer)answers.SelectedItem, AnsweredBy.User);
                    rows.Controls.Add(new Label { Text = question.BackendName, AutoSize = true });
                    rows.Controls.Add(answers);
                }
            }

            var ok = new Button { Text = "OK" };
            ok.Click += (s, e) => End(DecDialogResults.OK, DialogResult.OK);
            acceptNewButton.Click += (s, e) => End(DecDialogResults.AcceptNew, DialogResult.OK);
            var cancel = new Button { Text = "Cancel" };
            cancel.Click += (s, e) => End(DecDialogResults.Cancel, DialogResult.Cancel);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            buttons.Controls.AddRange(new Control[] { cancel, ok, acceptNewButton, partsButton });
            Controls.Add(rows);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            DecDialogResult = DecDialogResults.Cancel;
        }

        public bool PartsButtonVisible { set { partsButton.Visible = value; } }
        public bool AcceptNewVisible { set { acceptNewButton.Visible = value; } }
        public DecDialogResults DecDialogResult { get; private set; }

        /// <summary>The dialog applies no preferences: none are counted.</summary>
        public int GrillePrefsUsed { get { return 0; } }
        public int WindowPrefsUsed { get { return 0; } }

        /// <summary>The dialog offers no switch to another configurator.</summary>
        public string QuickCodeForSwitch { get { return null; } }
        public ConfiguratorTypes TypeForSwitch { get { return default(ConfiguratorTypes); } }

        private void End(DecDialogResults result, DialogResult dialogResult)
        {
            DecDialogResult = result;
            DialogResult = dialogResult;
        }
    }
}
