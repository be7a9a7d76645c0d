/*
 * A ListView that inspects window messages after normal handling. On WM_NOTIFY it compares current
 * column widths with a cached copy and raises OnColumnWidthChanged when they differ; on horizontal
 * or vertical scroll messages it raises OnScroll.
 */
using System;
using System.Windows.Forms;

namespace ZALDETIA.ItemMasterControl
{
    public class InternalRequisitionPartListViewControl : ListView
    {
        /// <summary>
        /// Column widths as of the last raised width-change event, compared with the current widths
        /// on each WM_NOTIFY.
        /// </summary>
        int[] m_arWidths;

        public delegate void OnColumnWidthChangedHandler();
        public event OnColumnWidthChangedHandler OnColumnWidthChanged = null;

		public delegate void OnScrollHandler();
		public event OnScrollHandler OnScroll = null;
		System.ComponentModel.Container components;

		#region Component Designer generated code
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
		}
		#endregion

        public InternalRequisitionPartListViewControl()
        {
			InitializeComponent();

            // A newly constructed ListView has no columns, so this starts empty; the first
            // WM_NOTIFY after columns are added sees a length mismatch and reports a change.
            this.m_arWidths = new int[this.Columns.Count];
        }

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Base handling runs first, so the widths read below already reflect this message.
            base.WndProc(ref m);

            // Widths are compared and cached only while a handler is subscribed.
            if (m.Msg == 78 && OnColumnWidthChanged != null)//78 is WM_NOTIFY
            {
                bool bWidthChanged = false;
                // A different column count counts as a change even if every width matches, for
                // example a cache of 2 against 3 columns now.
                if (m_arWidths.Length != this.Columns.Count)
                {
                    m_arWidths = new int[this.Columns.Count];
                    bWidthChanged = true;
                }
                else
                {
                    for (int i = 0; i < this.Columns.Count; i++)
                    {
                        if (m_arWidths[i] != this.Columns[i].Width)
                        {
                            bWidthChanged = true;
                            break;
                        }
                    }
                }

                if (bWidthChanged)
                {
                    // Refreshing the cache before raising the event keeps the same widths from
                    // raising it again.
                    for (int i = 0; i < this.Columns.Count; i++)
                    {
                        m_arWidths[i] = this.Columns[i].Width;
                    }

                    OnColumnWidthChanged();

                    return;
                }
            }
            else if (m.Msg == 276 || m.Msg == 277) //WM_HSCROLL = 276, WM_VSCROLL = 277
			{
				if (OnScroll != null)
				{
					OnScroll();
				}
			}
        }


    }
}
