/*
 * Writes status lines into a ListView and prefixes each new line with five spaces per indent
 * level. Every Update overload ends in the four-argument Update, which reruns itself on the
 * control's thread through Invoke when called from another thread. The exception overload writes
 * red headings and values and recurses into inner exceptions one level deeper. ListView must be
 * assigned before Clear or Update run, because both use it directly.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;


namespace WeltaRiaEditor
{
    public class StatusMessage : IStatusMessage
    {
        public delegate void ClearDelegate();
        public delegate void UpdateDelegate(string Message, bool NewLine, Color BackColor, bool Append);

        /// <summary>
        /// Current indent level: DecreaseIndent stops it at zero, and Clear resets it.
        /// </summary>
        private int m_iIndentCount;
        public enum EndState
        {
            Complete,
            Canceled,
            Failed
        }
        public ListView ListView { get; set; }

        /// <summary>
        /// Leaves ListView null, so the property must be set before any output method is called.
        /// </summary>
        public StatusMessage()
            : this(null)
        {
        }

        public StatusMessage(ListView oListView)
        {
            this.ListView = oListView;
            m_iIndentCount = 0;
        }

        public void Clear()
        {
            // Calls itself again on the UI thread, where InvokeRequired is false, so the else
            // branch does the work; Invoke waits until that finishes.
            if (ListView.InvokeRequired)
            {
                ClearDelegate cd = new ClearDelegate(Clear);
                ListView.Invoke(cd);
            }
            else
            {
                ListView.Items.Clear();
                ResetIndent();
            }
        }
        
        public void DecreaseIndent()
        {
            if (m_iIndentCount > 0)
            {
                m_iIndentCount--;
            }
        }

        public void IncreaseIndent()
        {
            m_iIndentCount++;
        }

        public void ResetIndent()
        {
            m_iIndentCount = 0;
        }

        public void Update(Exception ex)
        {
            Update(string.Empty, ex);
        }

        public void Update(string Message, Exception ex)
        {
            // Indent rises before each heading and its value, and each value indent is undone. The
            // first increase is undone at the end, so every call leaves the indent as it found it,
            // and each inner exception nests one level further.
            if (!string.IsNullOrEmpty(Message)) { Update(Message, true, Color.OrangeRed); }
            IncreaseIndent();
            Update("Error message:", true, Color.OrangeRed);
            IncreaseIndent();
            Update(ex.Message, true, Color.OrangeRed);
            DecreaseIndent();
            Update("Error source:", true, Color.OrangeRed);
            IncreaseIndent();
            Update(ex.Source, true, Color.OrangeRed);
            DecreaseIndent();
            Update("Stack trace:", true, Color.OrangeRed);
            IncreaseIndent();
            Update(ex.StackTrace, true, Color.OrangeRed);
            DecreaseIndent();
            if (ex.InnerException != null)
            {
                // Goes through the overload with an empty message, so the inner exception gets no
                // heading line; the outer first increase is still active, so its lines sit one
                // level deeper.
                Update(ex.InnerException);
            }
            DecreaseIndent();
        }

        public void Update(string Message)
        {
            Update(Message, true, Color.White, false);
        }

        public void Update(string Message, bool NewLine)
        {
            Update(Message, NewLine, Color.White, false);
        }

        public void Update(string Message, bool NewLine, Color BackColor)
        {
            Update(Message, NewLine, BackColor, false);
        }

        /// <summary>
        /// NewLine adds an item. Otherwise the last item is replaced: Append keeps its old text and
        /// adds Message without the current indent, while the other path rewrites it as indent plus
        /// Message. Both replacing paths need at least one item already in the list.
        /// </summary>
        public void Update(string Message, bool NewLine, Color BackColor, bool Append)
        {

            if (ListView.InvokeRequired)
            {
                // Boxes the arguments so the same overload runs on the UI thread.
                UpdateDelegate ud = new UpdateDelegate(this.Update);
                object[] parameters = new object[] { Message, NewLine, BackColor, Append };
                ListView.Invoke(ud, parameters);
            }
            else
            {
                ListViewItem lvi;
                if (NewLine)
                {
                    lvi = new ListViewItem(GetIndent() + Message, -1);
                    ListView.Items.Add(lvi);
                }
                else if (Append)
                {
                    lvi = new ListViewItem(ListView.Items[ListView.Items.Count - 1].Text + Message, -1);
                    ListView.Items[ListView.Items.Count - 1] = lvi;
                }
                else
                {
                    lvi = new ListViewItem(GetIndent() + Message, -1);
                    ListView.Items[ListView.Items.Count - 1] = lvi;
                }

                // Replacing an item also replaces its color, so an appended line takes on the new
                // BackColor.
                lvi.BackColor = BackColor;

                // Adjust the column width so the user can see all the text
                ListView.Columns[0].Width = -1;

                // Ensure that the status message window is scrolled to the bottom
                ListView.EnsureVisible(ListView.Items.Count - 1);
                // Repaints at once, so messages show while the UI thread is busy with long work.
                ListView.Update();
            }
        }

        /// <summary>
        /// Adds five spaces per level, so a count of 3 gives 15 spaces and a count of 0 gives an
        /// empty string.
        /// </summary>
        private string GetIndent()
        {
            string strIndent = string.Empty;

            if (m_iIndentCount > 0)
            {
                for (int i = 0; i < m_iIndentCount; i++)
                {
                    strIndent += "     ";
                }
            }

            return strIndent;
        }
    }
}
