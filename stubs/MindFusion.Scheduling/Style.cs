// Stand-in for MindFusion Scheduling's style of a calendar element (see Contact.cs).
using MindFusion.Drawing;

namespace MindFusion.Scheduling.WinForms
{
    public class Style
    {
        public Brush Brush { get; set; }

        public System.Drawing.Font HeaderFont { get; set; }
    }
}
