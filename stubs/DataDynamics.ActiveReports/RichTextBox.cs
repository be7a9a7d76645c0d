// Stand-in for the report designer library's rich text control (no package serves it): called members only.
using System.Collections.Generic;
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    /// <summary>
    /// Text with formatted runs: the Selection* setters format the selected range, the getters
    /// read the format at SelectionStart (the last run laid over it wins).
    /// </summary>
    public class RichTextBox : ARControl
    {
        private class Run
        {
            public int Start, Length;
            public Font Font;
            public Color? Color, BackColor;
        }

        private readonly List<Run> runs = new List<Run>();

        public string Text { get; set; } = "";
        public Font Font { get; set; } = new Font(FontFamily.GenericSansSerif, 8);
        public Color ForeColor { get; set; } = Color.Black;
        public int SelectionStart { get; set; }
        public int SelectionLength { get; set; }

        public void Clear()
        {
            Text = "";
            runs.Clear();
            SelectionStart = SelectionLength = 0;
        }

        private Run RunAt(int index)
        {
            for (int i = runs.Count - 1; i >= 0; i--)
                if (index >= runs[i].Start && index < runs[i].Start + runs[i].Length)
                    return runs[i];
            return null;
        }

        private void Format(Font font, Color? color, Color? backColor)
        {
            Run at = RunAt(SelectionStart);
            runs.Add(new Run
            {
                Start = SelectionStart,
                Length = SelectionLength,
                Font = font ?? at?.Font,
                Color = color ?? at?.Color,
                BackColor = backColor ?? at?.BackColor
            });
        }

        public Font SelectionFont
        {
            get { return RunAt(SelectionStart)?.Font ?? Font; }
            set { Format(value, null, null); }
        }

        public Color SelectionColor
        {
            get { return RunAt(SelectionStart)?.Color ?? ForeColor; }
            set { Format(null, value, null); }
        }

        public Color SelectionBackColor
        {
            get { return RunAt(SelectionStart)?.BackColor ?? BackColor; }
            set { Format(null, null, value); }
        }
    }
}
