using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Diagnostics.CodeAnalysis;

namespace ZALDETIA.Controls.VirtualListView
{
    /// <summary>
    /// Represents a Windows list view control.
    /// </summary>
    public partial class VirtualListView : System.Windows.Forms.ListView
    {
        #region Public Delegates
        /// <summary>
        /// Represents the method that will handle when an item is being called (when in Virtual Mode)
        /// </summary>
        public delegate void QueryItemHandler(int idx, out ListViewItem item);
        #endregion

        #region Private Constants
        /// <summary>
        /// Reflected notification code the parent bounces back to this control; list view
        /// notifications such as cache hint, custom draw and click arrive here, not as WM_NOTIFY.
        /// </summary>
        private const int OCM_NOTIFY = 0x204E;
        private const int WM_VSCROLL = 0x0115;
        private const int SB_LINEUP = 0;
        private const int SB_LINEDOWN = 1;
        private const int SB_PAGEUP = 2;
        private const int SB_PAGEDOWN = 3;
        private const int SB_ENDSCROLL = 8;
        /// <summary>
        /// Owner data style makes the native control hold no items; it knows only a count and asks
        /// for every row it shows.
        /// </summary>
        private const int LVS_OWNERDATA = 0x1000;
        /// <summary>
        /// Keeps the control from sending creation and destruction notices to its parent window.
        /// </summary>
        private const int WS_EX_NOPARENTNOTIFY = 0x0004;
        private const int LVS_EX_CHECKBOXES = 0x0004;
        private const uint LVIS_SELECTED = 0x0002;
        private const int LVIR_BOUNDS = 0;
        private const int LVIR_ICON = 1;
        #endregion

        #region Private Enumerations

        /// <summary>
        /// Records what kind of data the item collection holds; the Add methods refuse to mix kinds
        /// once one is set.
        /// </summary>
        internal enum CollectionType
        {
            Blank,
            ListViewItemCollection,
            ObjectArray,
            ArrayList,
            /// <summary>
            /// Rows come only from the QueryItem event; Count then reports the stored virtual
            /// count, not the inner list size.
            /// </summary>
            QueryFromClient
        }
        #endregion

        #region Private Structures
        #endregion

        #region PInvoke Declares
        #endregion

        #region Private Members
        /// <summary>
        /// Scroll thumb position from the latest scroll message, kept until the scroll ends.
        /// </summary>
        private int m_TempHiWord;
        /// <summary>
        /// Thumb position at the last finished scroll; a larger new value means the list moved
        /// down.
        /// </summary>
        private int m_HiWord;
        /// <summary>
        /// Set by line or page scrolling, so the end of the scroll raises ScrollChangeData even
        /// when the thumb was not dragged.
        /// </summary>
        private bool m_TempKey;
        private IntPtr _header = IntPtr.Zero;

        private ListViewItemCollection myItems;
        private SelectedListViewItemCollection mySelectedItems;
        private CheckedIndexCollection myCheckedIdxs;
        private bool inUpdate;

        private StringFormat _format = new StringFormat(StringFormatFlags.NoWrap);

        /// <summary>
        /// Row fetched when column 0 is drawn; columns 1 and up reuse it, so column 0 of a row must
        /// always be drawn before its other columns.
        /// </summary>
        private ListViewItem _lastItem;
        /// <summary>
        /// Selection of the row in _lastItem, read at column 0 and reused for that row's other
        /// columns.
        /// </summary>
        private bool _isSelected;
        /// <summary>
        /// Marlett is the symbol font used to draw the check mark glyph.
        /// </summary>
        private Font marlettFont = new Font("Marlett", 10);

        private System.ComponentModel.Container components;
        private LVITEM lviLParam;
        /// <summary>
        /// Unmanaged buffer reused by SetItemActiveState for every call, so no allocation happens
        /// per call.
        /// </summary>
        private IntPtr lvPtr = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(LVITEM)));
        #endregion

        #region Constructor/Destructors

        /// <summary>
        /// Class Construction
        /// </summary>
        public VirtualListView()
        {
            // Turns off double buffering because OnPaint does its own off-screen drawing to a
            // bitmap.
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, false);
            InitializeComponent();

            myItems = new ListViewItemCollection(this);
            // Clearing the items also clears the checked index table, so no stale checks stay on
            // rows that no longer exist.
            myItems.Cleared += new ListItemCollectionBase.ClearHandler(ItemsCleared);
            mySelectedItems = new SelectedListViewItemCollection(this);
            myCheckedIdxs = new CheckedIndexCollection(this);

            // NoWrap and LineLimit keep each cell on one line; Trimming adds an ellipsis to text
            // that does not fit.
            _format.FormatFlags |= StringFormatFlags.NoWrap | StringFormatFlags.LineLimit;
            _format.Trimming = StringTrimming.EllipsisCharacter;
        }

        /// <summary>
        /// Disposes the object.
        /// </summary>
        /// <param name="disposing">A <see cref="System.Boolean"/> indicating if resources should be cleaned up or not.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                myItems = null;
                mySelectedItems = null;
            }
            base.Dispose(disposing);
            if (lvPtr != IntPtr.Zero)
            {
                Marshal.FreeHGlobal(lvPtr);
                lvPtr = IntPtr.Zero;
            }
        }

        #endregion

        #region Control Initialization

        /// <summary>
        /// Initializes the component.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        /// <summary>
        /// Overridden. Gets the creation parameters, turning on the owner data (virtual) style.
        /// </summary>
        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams cp = base.CreateParams;
                // Adding owner data on every handle creation keeps the control virtual even when
                // the handle is recreated.
                cp.Style = cp.Style | LVS_OWNERDATA;
                cp.ExStyle = cp.ExStyle | WS_EX_NOPARENTNOTIFY;
                return cp;
            }
        }

        #endregion

        #region Private OnXXX functions

        /// <summary>
        /// Overridden. Raises the <see cref="HandleCreated"/> event.
        /// </summary>
        /// <param name="e">An <see cref="System.Windows.Forms.EventArgs"/> that contains the event data.</param>
        protected override void OnHandleCreated(System.EventArgs e)
        {
            base.OnHandleCreated(e);
            // Header handle is stored for GetSubItemBounds, which reads column widths from it.
            _header = (IntPtr)WindowsFunction.SendMessage(Handle, LVM.GETHEADER, 0, 0);

            // Set the virtual item count if we are in virtual mode
            myItems.SetVirtualItemCount();
        }

        /// <summary>
        /// Overridden. Raises the <see cref="OnHandleDestroyed"/> event.
        /// </summary>
        /// <param name="e">An <see cref="System.Windows.Forms.EventArgs"/> that contains the event data.</param>
        protected override void OnHandleDestroyed(System.EventArgs e)
        {
            // Clearing items here also clears checked states and refreshes the control, before the
            // base class drops the handle.
            if (myItems != null)
                myItems.Clear();
            base.OnHandleDestroyed(e);
        }

        /// <summary>
        /// Overridden. Raises the <see cref="KeyDown"/> event.
        /// </summary>
        /// <param name="e">An <see cref="KeyEventArgs"/> that contains the event data.</param>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);

            // Ctrl+A selects every row; index -1 applies the state to all items.
            if ((e.Control) && e.KeyCode == Keys.A)
            {
                SetItemActiveState(-1, true);
            }
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets a value indicating the the listview's view mode
        /// </summary>
        /// <remarks>Virtual Mode only applies to Details-layout</remarks>
        public new View View
        {
            get
            {
                // Always reports Details, whatever value was set.
                return View.Details;
            }
            set
            {
                // Any value assigned is replaced by Details, the only layout this control draws.
                base.View = View.Details;
            }
        }

        #endregion

        #region Virtual Mode

        /// <summary>
        /// Performs a signed bitwise right shift of the specified value by the specified number of bits.
        /// </summary>
        /// <param name="Number"></param>
        /// <returns></returns>
        protected int HiWord(int Number)
        {
            // Example: 0x00050002 gives 5, the scroll position carried in the upper 16 bits.
            return ((Number >> 16) & 0xffff);
        }

        /// <summary>
        /// protected int LoWord
        /// Performs a Bitwise Shift Operation.
        /// </summary>
        /// <param name="Number"></param>
        /// <returns></returns>
        protected int LoWord(int Number)
        {
            // Example: 0x00050002 gives 2, the scroll code carried in the lower 16 bits.
            return (Number & 0xffff);
        }

        /// <summary>
        /// Overriden. Windows Forms event handler.
        /// </summary>
        /// <param name="m">A Windows <see cref="System.Windows.Forms.Message"/>.</param>
        protected override void WndProc(ref Message m)
        {
            // When set, the message counts as fully handled and base.WndProc is skipped.
            bool HandleProcessing = false;

            // Messages that arrive while disposing go straight to the base handler.
            if (!this.Disposing)
            {
                switch (m.Msg)
                {
                    case OCM_NOTIFY:
                        int nCode = ((NMHDR)(m.GetLParam(typeof(NMHDR)))).code;
                        switch (nCode)
                        {
                            case LVN.CACHEHINT:
                                // Cache hints are answered with zero; rows are fetched one at a
                                // time when drawn.
                                OnCacheHint(ref m);
                                HandleProcessing = true;
                                break;
                            case NM.CUSTOMDRAW:
                                OnCustomDraw(ref m);
                                HandleProcessing = true;
                                break;
                            case NM.CLICK:
                                // Not marked handled, so the base control also sees the click
                                // after the check box toggle.
                                OnClick(ref m);
                                break;
                        }
                        break;
                    case WM_VSCROLL:

                        // The whole word is compared to the SB_ codes, so a code only matches when
                        // its upper word is zero.
                        int word = m.WParam.ToInt32();

                        if (word != SB_ENDSCROLL)
                        {
                            // Position from thumb messages; ENDSCROLL carries none, so the last
                            // position stays kept.
                            m_TempHiWord = HiWord(word);
                        }
                        if (word == SB_LINEUP)
                        {
                            m_TempKey = true;
                        }
                        else if (word == SB_PAGEUP)
                        {
                            m_TempKey = true;
                        }
                        else if (word == SB_LINEDOWN)
                        {
                            m_TempKey = true;
                        }
                        else if (word == SB_PAGEDOWN)
                        {
                            m_TempKey = true;
                        }

                        if (word == SB_ENDSCROLL)
                        {
                            if (m_TempKey)
                            {
                                // Line and page scrolling carry no position, so the position is
                                // read from the scroll bar itself.
                                int scrollPos = WindowsFunction.GetScrollPos(m.HWnd,
                                    WindowsFunction.ScrollBar.Vertical);
                                OnScrollChangeData(scrollPos);
                                HandleProcessing = true;
                            }
                            //We're going to go down, so notify that we 
                            //want to scroll
                            if (m_TempHiWord > 0)
                            {
                                // Only a downward move is reported; a move up or to the same place
                                // raises nothing.
                                if (m_TempHiWord > (int)m_HiWord)
                                {
                                    int scrollPos = WindowsFunction.GetScrollPos(m.HWnd,
                                        WindowsFunction.ScrollBar.Vertical);
                                    OnScrollChangeData(scrollPos);
                                    HandleProcessing = true;
                                }

                                // Remembered so the next scroll is compared with where this one
                                // ended.
                                m_HiWord = m_TempHiWord;

                            }
                            // Reset so a later thumb drag does not count as a line or page scroll.
                            m_TempKey = false;

                        }
                        break;
                    case WM.PAINT:
                        OnPaint(ref m);
                        HandleProcessing = true;
                        break;
                    case WM.ERASEBKGND:
                        HandleProcessing = true;
                        // A nonzero result tells Windows the background is erased; OnPaint fills
                        // it, which avoids flicker.
                        m.Result = new IntPtr(1);
                        break;
                }
            }

            if (!HandleProcessing)
            {
                // Exceptions from the base handler are swallowed so a failed message does not
                // bring down the host.
                try { 
                    base.WndProc(ref m); 
                } 
                catch { }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether check boxes are displayed next to the items in the control.
        /// </summary>
        public new bool CheckBoxes
        {
            get
            {
                return base.CheckBoxes;
            }
            set
            {
                base.CheckBoxes = value;
                // With no handle yet, only the base property changes; the native style is left to
                // the base control.
                if (!this.IsHandleCreated)
                    return;
                if (value)
                {
                    // The extended style is set directly so the native control shows check box
                    // space and state icons.
                    WindowsFunction.SendMessage(Handle, LVM.SETEXTENDEDLISTVIEWSTYLE, LVS_EX_CHECKBOXES, LVS_EX_CHECKBOXES);
                }
                else
                {
                    WindowsFunction.SendMessage(Handle, LVM.SETEXTENDEDLISTVIEWSTYLE, LVS_EX_CHECKBOXES, 0);
                }
            }
        }

        /// <summary>
        /// Raises the <see cref="ScrollChangeData"/> event.
        /// </summary>
        /// <param name="positionScroll">An <see cref="System.Int32"/> represents the position scrol.</param>
        protected void OnScrollChangeData(int positionScroll)
        {
            if (ScrollChangeData != null) ScrollChangeData(positionScroll);
        }

        /// <summary>
        /// Raises when the <see cref="ListView"/> control handles the cache.
        /// </summary>
        /// <param name="m">A Windows <see cref="Message"/>.</param>
        protected void OnCacheHint(ref Message m)
        {
            // We do not process this message.
            NMLVCACHEHINT cache = (NMLVCACHEHINT)m.GetLParam(typeof(NMLVCACHEHINT));
            // Zero tells the control the hint was received; nothing is cached.
            m.Result = System.IntPtr.Zero;
        }

        /// <summary>
        /// Prevents the Listview from sending a check state changed
        /// message for multiple rows when only one was changed.  
        /// </summary>
        protected void OnClick(ref Message m)
        {
            // With no check boxes there is nothing to toggle, and the click goes on as usual.
            if (!this.CheckBoxes)
                return;
            // Handle NM_CLICK
            NMLISTVIEW nm = (NMLISTVIEW)m.GetLParam(typeof(NMLISTVIEW));
            LVHITTESTINFO lvhi;
            lvhi = new LVHITTESTINFO();
            lvhi.pt = nm.ptAction;

            // The hit test struct must be passed in unmanaged memory; it is freed right after the
            // result is read.
            IntPtr ptrht =
                Marshal.AllocHGlobal(Marshal.SizeOf(typeof(LVHITTESTINFO)));
            Marshal.StructureToPtr(lvhi, ptrht, true);
            WindowsFunction.SendMessagePtr(Handle, LVM.HITTEST, 0, ptrht);
            lvhi = (LVHITTESTINFO)Marshal.PtrToStructure(ptrht, typeof(LVHITTESTINFO));
            Marshal.FreeHGlobal(ptrht);
            // Toggles only on a click on the state icon of column 0 of a real row; -1 means no row
            // was hit.
            if ((lvhi.iSubItem == 0) && (lvhi.iItem > -1) && (lvhi.flags == LVHITTEST.ONITEMSTATEICON))
            {
                ToggleCheckBox(lvhi.iItem);
                m.Result = IntPtr.Zero;
            }
        }

        /// <summary>
        /// Raises when the <see cref="ListView"/> control is about to be drawn.
        /// </summary>
        /// <param name="m">A Windows <see cref="Message"/>.</param>
        protected void OnPaint(ref Message m)
        {
            PAINTSTRUCT ps = new PAINTSTRUCT();
            WindowsFunction.BeginPaint(Handle, ref ps);
            int cItems = 0;
            Rectangle clip = ps.rcPaint;
            if (!clip.IsEmpty)
            {
                cItems = myItems.Count;
                int itemTop = WindowsFunction.SendMessage(Handle, LVM.GETTOPINDEX, 0, 0);
                int cVisible = WindowsFunction.SendMessage(Handle, LVM.GETITEMSPERPAGE, 0, 0);
                // Example: top 40, 20 per page and 100 rows gives 61, one more row so a half-shown
                // last row is drawn too.
                int visibleTop = itemTop + cVisible;
                if (visibleTop > cItems)
                    visibleTop = cItems;  // dont give too much time
                else if (visibleTop < cItems)
                    visibleTop += 1; // add one item so we can get changes starting on a visible item that are only half visible

                // we need to craete a bitmap and draw on the graphics of it, so we dont get an endless loop
                Bitmap bmp = new Bitmap(clip.Width, clip.Height);
                Graphics g = Graphics.FromImage(bmp);

                // make it all one colour
                g.FillRectangle(SystemBrushes.Window, 0, 0, bmp.Width, bmp.Height);
                // Moves the origin so brushes line up with the clip area and not the bitmap
                // corner.
                g.RenderingOrigin = new Point(-clip.Left, -clip.Top);
                g.TranslateTransform(-clip.Left, -clip.Top);

                if (cItems > 0)
                {
                    // paint only in the clipping area
                    for (int i = itemTop; i < visibleTop; i++)
                    {
                        // Rows outside the area to repaint are skipped, so each paint draws only a
                        // few rows.
                        if (GetItemBounds(i).IntersectsWith(clip))
                        {
                            // Columns run from 0 up so column 0 sets _lastItem before the other
                            // columns read it.
                            for (int x = 0; x < Columns.Count; x++)
                            {
                                DrawListItemDetailsView(g, i, x);
                            }
                        }
                    }
                }
                g.RenderingOrigin = new Point(0, 0);

                // put the bitmap on the screen
                Graphics captialGraphics = Graphics.FromHdc(ps.hdc);
                // The bitmap has the size of the clip and goes to the clip's top-left corner.
                captialGraphics.DrawImage(bmp, clip.Left, clip.Top);
                captialGraphics.Dispose();

                g.Dispose();
                bmp.Dispose();
            }
            // EndPaint must always pair BeginPaint, also when the clip is empty, or Windows keeps
            // asking for a repaint.
            WindowsFunction.EndPaint(Handle, ref ps);

            m.Result = System.IntPtr.Zero;
        }

        /// <summary>
        /// Raises the <see cref="QueryItem"/> event.
        /// </summary>
        /// <param name="index">An <see cref="System.Int32"/> represents the index item of the <see cref="ListView"/> control</param>
        /// <param name="item">A <see cref="ListViewItem"/>.</param>
        public virtual void OnQueryItem(int index, out ListViewItem item)
        {
            // Null tells the item collection the host gave no row, and it falls back to its own
            // stored data.
            item = null;
            if (!this.Disposing)
            {
                if (QueryItem != null) QueryItem(index, out item);
            }
        }

        /// <summary>
        /// Raises the <see cref="VirtualListView.ItemCheck"/> event.
        /// </summary>
        /// <param name="ea">An <see cref="ItemCheckEventArgs"/> that contains the event data.</param>
        public virtual void OnItemCheck(ItemCheckEventArgs ea)
        {
            if (ItemCheck != null) ItemCheck(this, ea);
        }

        /// <summary>
        /// Raises the <see cref="VirtualListView.ItemCheckAll"/> event.
        /// </summary>
        /// <param name="state">The <see cref="CheckState"/> of all items.</param>
        public virtual void OnItemCheckAll(CheckState state)
        {
            if (ItemCheckAll != null) ItemCheckAll(state);
        }

        #endregion

        #region Custom Drawn

        private void ItemsCleared()
        {
            myCheckedIdxs.Clear();
        }

        private void ToggleCheckBox(int row)
        {
            ItemCheckEventArgs ea = null;
            // The new state is the opposite of the clicked row's state; the other rows take that
            // same state.
            bool bCheck = !myItems.GetCheckedState(row);
            // A click on a row inside a selection of more than one row applies to the whole
            // selection.
            if (this.SelectedIndices.Count > 1 && this.SelectedIndices.IndexOf(row) > -1)
            {
                for (int i = 0; i < SelectedIndices.Count; i++)
                {
                    myItems.SetCheckedState(SelectedIndices[i], bCheck);
                    // One ItemCheck event is raised for each row whose state was set.
                    ea = new ItemCheckEventArgs(SelectedIndices[i],
                        (bCheck) ? CheckState.Checked : CheckState.Unchecked, (bCheck) ? CheckState.Unchecked : CheckState.Checked);
                    OnItemCheck(ea);

                }
                this.Invalidate();
            }
            else
            {
                myItems.SetCheckedState(row, bCheck);
                // Only the first cell is repainted, as only the check box changed.
                this.Invalidate(GetSubItemBounds(row, 0));
                ea = new ItemCheckEventArgs(row,
                    (bCheck) ? CheckState.Checked : CheckState.Unchecked, (bCheck) ? CheckState.Unchecked : CheckState.Checked);
                OnItemCheck(ea);
            }
        }

        protected void OnCustomDraw(ref Message m)
        {
            NMCUSTOMDRAW nmcd = new NMCUSTOMDRAW();
            nmcd = (NMCUSTOMDRAW)m.GetLParam(typeof(NMCUSTOMDRAW));
            // Notices from other windows, such as the header, are left to default drawing.
            if (nmcd.hdr.hwndFrom != Handle)
                return;

            switch (nmcd.dwDrawStage)
            {
                case (int)CustomDrawDrawStateFlags.PREPAINT: //stage 1
                    // Asks for a notice for each item.
                    m.Result = (IntPtr)CustomDrawReturnFlags.NOTIFYITEMDRAW;
                    return;
                case (int)CustomDrawDrawStateFlags.ITEMPREPAINT: //stage 1|0x10000
                    // Asks for a notice for each cell, so every column is drawn by
                    // DrawListItemDetailsView.
                    m.Result = (IntPtr)CustomDrawReturnFlags.NOTIFYSUBITEMDRAW;
                    return;
                case (int)CustomDrawDrawStateFlags.ITEMPREPAINT | (int)CustomDrawDrawStateFlags.SUBITEM: //stage 1|0x10000 | 0x20000
                    NMLVCUSTOMDRAW nmlvcd = (NMLVCUSTOMDRAW)m.GetLParam(typeof(NMLVCUSTOMDRAW));
                    Graphics g = Graphics.FromHdc(nmlvcd.nmcd.hdc);
                    // The native control sends cells in column order, so column 0 sets _lastItem
                    // first.
                    DrawListItemDetailsView(g, (int)nmlvcd.nmcd.dwItemSpec, nmlvcd.iSubItem);
                    g.Dispose();
                    // The cell is drawn here, so the native control must not draw it again.
                    m.Result = (IntPtr)CustomDrawReturnFlags.SKIPDEFAULT;
                    return;
                default:
                    m.Result = (IntPtr)CustomDrawReturnFlags.SKIPDEFAULT;
                    return;
            }
        }

        private void DrawListItemDetailsView(Graphics g, int row, int col)
        {
            RectangleF rc;
            Brush brushBack, brushFore;
            string txt = string.Empty;
            bool customBrushes = false;

            // For column 0 this already includes room for the check box to the left of the icon.
            rc = (RectangleF)GetSubItemBounds(row, col);

            if (col == 0)
            {
                // Goes through the collection indexer, which may raise QueryItem for the host's
                // row.
                _lastItem = Items[row];
                txt = _lastItem.Text;

                int itemState = WindowsFunction.SendMessage(Handle, LVM.GETITEMSTATE, row, (int)ValuesMask.LVNI_SELECTED);
                _isSelected = (itemState == (int)ValuesMask.LVNI_SELECTED);
            }
            else
            {
                // Rows with fewer subitems than columns leave the cell empty.
                if (_lastItem.SubItems.Count > col)
                    txt = _lastItem.SubItems[col].Text;
            }
            if (_isSelected)
            {
                // An unfocused selection uses the control colours so it looks inactive.
                if (Focused)
                {
                    brushBack = SystemBrushes.Highlight;
                    brushFore = SystemBrushes.HighlightText;
                }
                else
                {
                    brushBack = SystemBrushes.Control;
                    brushFore = SystemBrushes.ControlText;
                }
            }
            else
            {
                // Brushes made for this cell are disposed at the end; system brushes must not be.
                brushBack = new SolidBrush(_lastItem.BackColor);
                brushFore = new SolidBrush(_lastItem.ForeColor);
                customBrushes = true;
            }
            if (col == 0)
            {
                int imgIdx = _lastItem.StateImageIndex;
                if (StateImageList != null)
                {
                    // Out of range indexes draw no image but keep the space, so text lines up
                    // across rows.
                    if ((imgIdx >= 0) && (imgIdx < StateImageList.Images.Count))
                        StateImageList.Draw(g, (int)rc.X, (int)rc.Y, 16, 16, imgIdx);
                    // Each Inflate and Offset pair moves the left edge 20 pixels right and keeps
                    // the right edge; example: X 0, width 100 becomes X 20, width 80.
                    rc.Inflate(-10, 0);
                    rc.Offset(10, 0);
                }
                else if (CheckBoxes)
                {
                    //draw the check box ourselves
                    g.DrawRectangle(SystemPens.WindowFrame, rc.X + 3, rc.Y + 2, 12, 12);
                    if (myItems.GetCheckedState(row))
                    {
                        // In Marlett, "a" draws a check mark glyph.
                        g.DrawString("a", marlettFont, SystemBrushes.ControlText, rc.X + 1, rc.Y + 1);
                    }
                    rc.Inflate(-10, 0);
                    rc.Offset(10, 0);
                }
            }
            if (col == 0 && SmallImageList != null)
            {
                int imgIdx = _lastItem.ImageIndex;

                if ((imgIdx >= 0) && (imgIdx < SmallImageList.Images.Count))
                    SmallImageList.Draw(g, (int)rc.X, (int)rc.Y, 16, 16, imgIdx);
                rc.Inflate(-10, 0);
                rc.Offset(10, 0);
            }

            // Background is filled after the icons and check box, over the area that is left, so
            // it does not cover them.
            g.FillRectangle(brushBack, rc);
            if (txt.Length > 0)
                g.DrawString(txt, _lastItem.Font, brushFore, rc, _format);

            if (customBrushes)
            {
                brushBack.Dispose();
                brushFore.Dispose();
            }
        }
        private Rectangle GetItemBounds(int row)
        {
            RECT r = new RECT();
            // The rect is passed in unmanaged memory; left is LVIR_BOUNDS, 0, asking for the whole
            // row.
            IntPtr ptrRect = Marshal.AllocHGlobal(Marshal.SizeOf(r));
            r.left = 0;
            Marshal.StructureToPtr(r, ptrRect, true);
            WindowsFunction.SendMessagePtr(Handle, LVM.GETITEMRECT, row, ptrRect);
            r = (RECT)Marshal.PtrToStructure(ptrRect, typeof(RECT));
            Marshal.FreeHGlobal(ptrRect);
            return Rectangle.FromLTRB(r.left, r.top, r.right, r.bottom);
        }

        private Rectangle GetSubItemBounds(int row, int col)
        {
            //This function allocates no resources and does not need LocalFree:

            int width = 0;
            RECT r = new RECT();
            if (col == 0)
            {
                // Width of column 0 comes from the header; the row rect from the list view gives
                // only the icon area.
                WindowsFunction.SendMessage(_header, HDM.GETITEMRECT, col, ref r);
                width = r.right - r.left;  // on center aligned columns left can be negative

                // For GETITEMRECT, left picks the part to measure; LVIR_ICON gives the icon's left
                // edge.
                r.top = col;
                r.left = LVIR_ICON;
                WindowsFunction.SendMessage(Handle, LVM.GETITEMRECT, row, ref r);

                if (CheckBoxes)
                    r.left -= 20;

                // Example: icon left 24, check boxes on, width 120 gives left 4 and right 124.
                r.right = r.left + width;
            }
            else
            {
                r.top = col;
                // For GETSUBITEMRECT, top holds the column and left the part, here the whole cell.
                r.left = LVIR_BOUNDS;
                WindowsFunction.SendMessage(Handle, LVM.GETSUBITEMRECT, row, ref r);
            }
            return Rectangle.FromLTRB(r.left, r.top, r.right, r.bottom);
        }
        #endregion

        #region Public Members

        /// <summary>
        /// Gets the items in the listview.
        /// </summary>
        /// <value>A <see cref="System.Windows.Forms.ListView.ListViewItemCollection"/> that contains the items in the listview.</value>
        [Category("Appearance")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ListViewItemCollection Items
        {
            get { return myItems; }
        }

        /// <summary>
        /// Gets a collection containing the currently selected items in the listview.
        /// </summary>
        /// <value>A <see cref="System.Windows.Forms.ListView.SelectedListViewItemCollection"/> containing the currently selected items in the listview.</value>
        [Browsable(false)]
        public SelectedListViewItemCollection SelectedItems
        {
            get
            {
                // The collection is refilled from the native control on every read, so an earlier
                // result is not kept up to date.
                mySelectedItems.Clear();
                if (!this.Disposing)
                {
                    int cnt = WindowsFunction.SendMessage(Handle, LVM.GETSELECTEDCOUNT, 0, 0);

                    int stidx = -1;
                    for (int i = 0; i < cnt; i++)
                    {
                        // Each call looks for the next selected row after stidx; -1 starts from
                        // the top.
                        stidx = WindowsFunction.SendMessage(Handle, LVM.GETNEXTITEM, stidx, (int)ValuesMask.LVNI_SELECTED);
                        mySelectedItems.Add(myItems[stidx]);
                    }
                }
                return mySelectedItems;
            }
        }

        /// <summary>
        /// Gets a collection containing the currently selected item idx in the listview.
        /// </summary>
        /// <value>A <see cref="ZALDETIA.Controls.VirtualListView.VirtualListView.CheckedIndexCollection"/> containing the currently selected items idx in the listview.</value>
        [Browsable(false)]
        public CheckedIndexCollection CheckedIndices
        {
            get
            {
                // This is the item collection's own table, the one set by SetCheckedState, not the
                // myCheckedIdxs field.
                return myItems._checkedStates;
            }
        }

        /// <summary>
        /// Maps the names of the properties of an arraylist to the listview columns
        /// </summary>
        /// <value>An array of properties names</value>
        /// <remarks> Only applies when using an arraylist of custom classes</remarks>
        public string[] MappingNames
        {
            get
            {
                return myItems.mapNames;
            }
            set
            {
                myItems.mapNames = value;
            }
        }

        /// <summary>
        /// Sets the virtual size of the list/>.
        /// </summary>
        public void SetItemCount(int count)
        {
            //This message is only processed when in virtual mode. 
            //count Integer that specifies the new virtual list item count. 
            ListViewItemCollection items = Items;
            // From here on rows come only from QueryItem, and Count reports this number.
            items.TypeOfCollection = CollectionType.QueryFromClient;
            items.SetVirtualItemCount(count);
        }

        /// <summary>
        /// Sets the specified items status to active and deselected all other items
        /// </summary>
        /// <param name="index">An index of -1 will mark all items as active</param>
        /// <param name="active">A <see cref="System.Boolean"/> indicated is the item should be active</param>
        /// <remarks>
        /// Active state is a highlighted state where all columns are drawn, but only the 
        /// text portion of the first item is displayed
        /// </remarks>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", MessageId = "ZALDETIA.Controls.VirtualListView.VirtualListView.#SetItemActiveState(System.Int32,System.Boolean)", Justification = "By design")]
        public void SetItemActiveState(int index, bool active)
        {
            // Save memory by reusing a LVITEM struct
            if (active)
                lviLParam.state = LVIS_SELECTED;
            else
                lviLParam.state = 0;


            lviLParam.stateMask = LVIS_SELECTED;
            lviLParam.mask = LVIF.STATE;
            // The struct is copied into the shared buffer each call; with index -1 the native
            // control sets every row.
            Marshal.StructureToPtr(lviLParam, lvPtr, true);
            WindowsFunction.SendMessagePtr(Handle, LVM.SETITEMSTATE, index, lvPtr);
        }

        /// <summary>
        /// Sets the check state of items
        /// </summary>
        /// <param name="index">An index of -1 will mark all items as active</param>
        /// <param name="bChecked">A <see cref="System.Boolean"/> indicated if the item should be checked</param>
        /// <remarks>
        /// Active state is a highlighted state where all columns are drawn, but only the 
        /// text portion of the first item is displayed
        /// </remarks>
        public void SetItemCheckedState(int index, bool bChecked)
        {
            // An index of -1 or less sets every row and raises ItemCheckAll; a single row raises
            // no event.
            if (index > -1)
                myItems.SetCheckedState(index, bChecked);
            else
            {
                myItems.SetAllCheckedState(bChecked);
                OnItemCheckAll((bChecked)?CheckState.Checked:CheckState.Unchecked);
            }
            // Refresh repaints at once, so the new check boxes show right away.
            this.Refresh();

        }

        /// <summary>
        /// Begins the update.
        /// </summary>
        public void BeginUpdate()
        {
            // While set, item count changes are stored but not sent to the native control.
            inUpdate = true;
        }

        /// <summary>
        /// Ends the update.
        /// </summary>
        public void EndUpdate()
        {
            inUpdate = false;
            // The count kept during the update is sent once here.
            myItems.SetVirtualItemCount();
        }

        /// <summary>
        /// Ensures the visible.
        /// </summary>
        /// <param name="row">The row.</param>
        public void EnsureVisible(int row)
        {
            WindowsFunction.SendMessage(Handle, LVM.ENSUREVISIBLE, row, 0);
        }
        #endregion

        #region Sorting Methods
        /// <summary>
        /// Perform sorting
        /// </summary>
        /// <param name="comp">Pass How to Compare 2 list view items</param>
        /// <remarks>
        /// Declare a class inheriting <see cref="IComparer"/> to set a custom comparer or use
        /// existing comparer available in .NET framework : <see cref="CaseInsensitiveComparer"/>
        /// ie. myListView.Sort(new CaseInsensitiveComparer()); 
        /// </remarks>
        public new void Sort(IComparer comp)
        {
            myItems.Sort(comp);
        }
        #endregion

        /// <summary>
        /// Occurs when the <see cref="ZALDETIA.Controls.VirtualListView.VirtualListView"/> gets a callback request regarding an item.
        /// </summary>
        public event QueryItemHandler QueryItem;

        /// <summary>
        /// Represents the method that will handle when the scroll change.
        /// </summary>
        public delegate void ScrollChangeDataHandler(int positionScroll);
        /// <summary>
        /// Occurs when the <see cref="VirtualListView"/> is performing a scroll.
        /// </summary>
        public event ScrollChangeDataHandler ScrollChangeData;
        
        /// <summary>
        /// Represents the method that will handle when the check state is change.
        /// </summary>
        public delegate void ItemCheckEventHandler(object sender, ItemCheckEventArgs e);
        /// <summary>
        /// Occurs when the check state of an item changes.
        /// </summary>
        public event ItemCheckEventHandler ItemCheck;
        /// <summary>
        /// Represents the method that will handle when the check state of all items changes.
        /// </summary>
        /// <param name="state">The CheckState</param>
        public delegate void ItemCheckAllHandler(CheckState state);
        /// <summary>
        /// Occurs when the check state of all items changed
        /// </summary>
        public event ItemCheckAllHandler ItemCheckAll;
    }
}
