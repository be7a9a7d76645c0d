using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text;

namespace WeltaRia
{
    public abstract partial class AGrillePattern
    {
        /// <summary>The bars as the pattern first laid them, before any was truncated.</summary>
        public GrilleBarList GrilleBarsOriginal { get; set; } = new GrilleBarList();

        /// <summary>For each truncation, the indexes of the child bars it deleted.</summary>
        public ArrayList TruncationHistory { get; set; } = new ArrayList();

        /// <summary>The connection points the user chose on the pattern.</summary>
        public ConnectionPointList SelectedConnectionPoints { get; set; } = new ConnectionPointList();
    }

    public class ConnectionPointList : List<Point>
    {
        /// <summary>The points as a window's serialization embeds them.</summary>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder("<connectionpoints>");
            foreach (Point p in this)
                sb.Append("<connectionpoint X=\"").Append(p.X).Append("\" Y=\"").Append(p.Y).Append("\" />");
            return sb.Append("</connectionpoints>").ToString();
        }
    }
}
