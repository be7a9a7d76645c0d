using System;
using System.Linq;
using System.Windows.Forms;
using WeltaRia.BusinessLogic;

namespace WeltaRia.DECGraphic
{
    /// <summary>
    /// The configurator's combined product selection and DEC dialog: it runs a configuration session
    /// over its configuration, lists the unit's questions and their answers, and finishes the line
    /// (the session fills the configuration's output lines) or cancels it. Constructed with no
    /// configuration it only preloads.
    /// </summary>
    public class CombinedProductSelectionAndDEC : Form, IConfigurationDEC
    {
        private readonly ListView questions = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
        private readonly ConfigurationSession session;

        public CombinedProductSelectionAndDEC()
        {
            Text = "Configure";
            Width = 640;
            Height = 480;
            questions.Columns.Add("Question", 280);
            questions.Columns.Add("Answer", 320);
            var finish = new Button { Text = "Finish", DialogResult = DialogResult.OK };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(finish);
            Controls.Add(questions);
            Controls.Add(buttons);
            AcceptButton = finish;
            CancelButton = cancel;
        }

        public CombinedProductSelectionAndDEC(CombinedProductSelectionAndDECConfiguration configuration, ConfigurationSessionContexts context)
            : this(configuration, context, null, null)
        {
        }

        public CombinedProductSelectionAndDEC(CombinedProductSelectionAndDECConfiguration configuration, ConfigurationSessionContexts context,
            AWindowGroup startingWindowGroup, TormeVex.Quotation.clsLineItemMaster startingLine)
            : this()
        {
            Text = configuration.FormTitle ?? Text;
            if (configuration.FormIcon != null)
            {
                Icon = configuration.FormIcon;
            }

            session = new ConfigurationSession(configuration, SessionContext(context));
            FormClosing += (s, e) => e.Cancel = !Close(DialogResult);
            Load += (s, e) => ShowQuestions();
        }

        /// <summary>The session's context for the flow the configurator names: a new line's or an edit's.</summary>
        private static ConfigurationSessionContexts SessionContext(ConfigurationSessionContexts context)
        {
            switch (context)
            {
                case ConfigurationSessionContexts.GeneralNewConfigurationFlow:
                    return ConfigurationSessionContexts.NewLine;
                case ConfigurationSessionContexts.GeneralEditConfigurationFlow:
                    return ConfigurationSessionContexts.EditLine;
                default:
                    return context;
            }
        }

        /// <summary>True once the line was finished, false once it was cancelled, null while the dialog is open.</summary>
        public bool? FormWasAccepted { get; private set; }

        private void ShowQuestions()
        {
            questions.Items.Clear();
            var windowGroup = session.WindowGroup;
            if (windowGroup == null)
            {
                return;
            }

            foreach (var question in windowGroup.GetAllWindows().Cast<AWindow>().Where(w => w.QuestionGroups != null).SelectMany(w => w.QuestionGroups.SelectMany(g => g.Questions)).Where(q => q.Visible))
            {
                questions.Items.Add(new ListViewItem(new[] { question.BackendName,
                    question.CurrentAnswer != null ? question.CurrentAnswer.BackendName : question.CurrentStringValue }));
            }
        }

        /// <summary>Finishes or cancels the line as the dialog closes; a finish the session refuses keeps the dialog open with its message.</summary>
        private bool Close(DialogResult result)
        {
            if (session == null || FormWasAccepted.HasValue)
            {
                return true;
            }

            if (result != DialogResult.OK)
            {
                session.CancelLine();
                FormWasAccepted = false;
                return true;
            }

            var message = session.PassesFinishValidationChecks(FinishTypes.FinishAndExit) ?? session.FinishLine(FinishTypes.FinishAndExit);
            if (!string.IsNullOrEmpty(message))
            {
                MessageBox.Show(this, message, Text);
                return false;
            }

            FormWasAccepted = true;
            return true;
        }
    }
}
