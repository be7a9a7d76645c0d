using System;
using System.Windows.Forms;
using System.Windows.Forms.Integration;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// The WinForms window that hosts the rule view (the view's Tag names it): the view fills it,
    /// and the view's messages are shown over it, closing it when the view asks.
    /// </summary>
    public class FormRuleViewHost : Form
    {
        public FormRuleViewHost(System.Windows.FrameworkElement RuleView)
        {
            RuleView.Tag = this;
            Controls.Add(new ElementHost { Dock = DockStyle.Fill, Child = RuleView });
        }

        public void DisplayError(string Message, bool CloseWindow)
        {
            MessageBox.Show(this, Message, Strings.RuleBuilderTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            if (CloseWindow)
                Close();
        }
    }

    /// <summary>A window handle as the WinForms dialogs take their owner.</summary>
    public class WinFormsWindowHandleWrapper : IWin32Window
    {
        public WinFormsWindowHandleWrapper(IntPtr NewHandle)
        {
            Handle = NewHandle;
        }

        public IntPtr Handle { get; }
    }
}
