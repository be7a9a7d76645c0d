using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// For the tests that link this file: runs an action that shows message boxes or dialogs, closes
/// them once they are open and returns what they said (Mono's box draws its text, held in a
/// private field).
/// </summary>
static class MessageBoxCloser
{
    public static string Run(Action action)
    {
        string text = null;
        Form[] before = Application.OpenForms.Cast<Form>().ToArray();
        Timer timer = new Timer { Interval = 50 };
        timer.Tick += (sender, e) =>
        {
            Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => !before.Contains(f));
            if (box != null)
            {
                timer.Stop();
                FieldInfo field = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                text = field != null ? (string)field.GetValue(box) : box.Text;
                box.Close();
            }
        };
        timer.Start();
        action();
        timer.Dispose();
        return text;
    }

    /// <summary>
    /// Runs act and closes each modal dialog it opens with the result that answer gives; returns
    /// what each dialog said (a message box's text, else its title).
    /// </summary>
    public static List<string> Answer(Action act, Func<Form, DialogResult> answer)
    {
        List<string> seen = new List<string>();
        HashSet<Form> handled = new HashSet<Form>();
        using (Timer timer = new Timer { Interval = 20 })
        {
            timer.Tick += (s, e) =>
            {
                foreach (Form dialog in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (dialog.Modal && dialog.Visible && handled.Add(dialog))
                    {
                        FieldInfo text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                        seen.Add(text != null ? (string)text.GetValue(dialog) : dialog.Text);
                        dialog.DialogResult = answer(dialog);
                    }
                }
            };
            timer.Start();
            act();
        }
        return seen;
    }
}
