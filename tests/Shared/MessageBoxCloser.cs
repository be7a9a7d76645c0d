using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// For the tests that link this file: runs an action that shows a message box, closes the box
/// once it is open and returns its text (Mono's box draws its text, held in a private field).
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
}
