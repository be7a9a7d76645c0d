using System.Linq;

namespace WeltaRia
{
    public partial class AWindowset
    {
        /// <summary>Whether the user may delete the window set from its group.</summary>
        public bool AllowUserDelete { get; set; } = true;
        /// <summary>Whether the layout questions are asked when the window set is added.</summary>
        public bool ShowLayoutQuestions { get; set; } = true;

        /// <summary>How many of the layout questions are visible (hidden ones too when asked).</summary>
        public int VisibleLayoutQuestions(bool includeHidden)
        {
            int count = 0;
            foreach (Question question in LayoutQuestions)
            {
                if (includeHidden || question.Visible)
                    count++;
            }
            return count;
        }

        /// <summary>
        /// The points along the set's top that a unit stacked on it can align to: its two ends
        /// and, between them, the middle of each gap between the windows of its top row.
        /// </summary>
        public PointList StackingConnectionPoints
        {
            get
            {
                PointList points = new PointList();
                points.Add(new Point(StartX, StartY));
                if (Windows.Count > 0)
                {
                    float top = Windows.Min(w => w.StartY);
                    AWindow[] row = Windows.Where(w => w.StartY == top).OrderBy(w => w.StartX).ToArray();
                    for (int i = 0; i < row.Length - 1; i++)
                        points.Add(new Point((row[i].EndX + row[i + 1].StartX) / 2f, StartY));
                }
                points.Add(new Point(EndX, StartY));
                return points;
            }
        }
    }
}
