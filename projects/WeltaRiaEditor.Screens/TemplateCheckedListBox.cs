/*
 * Builds a drop-down checklist filter on a ContextMenuStrip, where each entry is a checkable menu
 * item whose Tag holds its key and whose Text is what is shown, with an optional "(All)" entry
 * kept at the top. Clicking an item's check box toggles it and keeps the menu open, while clicking
 * its text checks only that item and lets the menu close. Each user change reaches the callback
 * passed to Show as the checked keys from GetCheckedValues. Writes made by the code itself go
 * through SetItemCheckState so they raise no events, and any close clears every item and the
 * callback, so callers fill the list again before each Show.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public class TemplateCheckedListBox
    {
        #region Fields (3) 

        /// <summary>
        /// Callback given to Show; ExecuteCheckChanged calls it with the checked keys, and Clear
        /// sets it back to null.
        /// </summary>
        private Action<IEnumerable<string>> m_oCheckChangedAction;
        /// <summary>
        /// Set by item_MouseDown when a press lands outside the check box; while true,
        /// CheckStateChanged events skip the callback and the Closing handler lets the menu close.
        /// </summary>
        private bool m_bExclusiveClick;

        private readonly ContextMenuStrip m_oMenu = new ContextMenuStrip();

        #endregion Fields 

        #region Constructors (1) 

        public TemplateCheckedListBox()
        {
            // The custom renderer draws themed check boxes, so it is only used when visual styles
            // are on; otherwise the default renderer stays.
            if (Application.RenderWithVisualStyles)
                m_oMenu.Renderer = new FilterMenuRenderer();

            m_oMenu.ShowImageMargin = false;
            // A check margin with no image margin leaves room for the check box that the renderer
            // paints.
            m_oMenu.ShowCheckMargin = true;

            // Closing decides whether a click keeps the menu open, and clears the list when it
            // does close.
            m_oMenu.Closing += m_oMenu_Closing;

        }

        #endregion Constructors 

        #region Methods (20)

        #region Public Methods (12)

        public void Add(string text)
        {
            Add(text, text);
        }

        public void Add(string key, string text)
        {
            var item = new ToolStripMenuItem();

            // Only when both are empty does the shown text become "(Empty)"; the Tag still keeps
            // the empty or null key.
            if (string.IsNullOrEmpty(key) && string.IsNullOrEmpty(text))
                item.Text = "(Empty)";
            else
                item.Text = text;

            item.Tag = key;
            // CheckOnClick makes a click toggle the item, which raises CheckStateChanged and so
            // the callback.
            item.CheckOnClick = true;

            HandleEvents(item);
            m_oMenu.Items.Add(item);
        }

        public void AddAllItem()
        {
            // Find compares Tags ignoring case, so a second call adds nothing; inserting at 0
            // keeps All at the top.
            if (Find("(All)") == null)
            {
                var item = new ToolStripMenuItem();
                item.Text = "(All)";
                item.Tag = "(All)";
                item.CheckOnClick = true;

                HandleEvents(item);
                m_oMenu.Items.Insert(0, item);
            }
        }

        public void AddRange(IEnumerable<KeyValuePair<string, string>> items)
        {
            foreach (var item in items)
            {
                Add(item.Key, item.Value);
            }
        }

        public void AddRange(IEnumerable<string> items)
        {
            foreach (var item in items)
            {
                Add(item);
            }
        }

        public void CheckExclusive(ToolStripMenuItem itemToCheck)
        {
            // The cast expects every menu entry to be a ToolStripMenuItem, which holds because
            // only Add and AddAllItem add entries.
            foreach (ToolStripMenuItem oItem in m_oMenu.Items)
            {
                if (oItem != itemToCheck)
                    SetItemCheckState(oItem, CheckState.Unchecked);
            }
            // Set directly, not through SetItemCheckState, so CheckStateChanged fires when the
            // state changes: for All this checks every item, for any other item it recomputes All.
            itemToCheck.CheckState = CheckState.Checked;
            m_oMenu.Invalidate();
        }

        public void CheckItems(IEnumerable<string> text)
        {
            int iCnt = text.Count();
            foreach (ToolStripMenuItem oItem in m_oMenu.Items)
            {
                // Matches on Tag, the key, with default case-sensitive comparison, unlike Find.
                // States go through SetItemCheckState, so no callback fires, and All is then
                // recomputed from the other items.
                if (text.Contains(oItem.Tag.ToString()))
                    SetItemCheckState(oItem, CheckState.Checked);
                else
                    SetItemCheckState(oItem, CheckState.Unchecked);
            }
            CalculateAllCheckState();
            m_oMenu.Invalidate();
        }

        public void Clear()
        {
            // Dropping the callback first means no notification can fire while items are removed.
            m_oCheckChangedAction = null;

            // Handlers are detached before the items are removed so the removed items no longer
            // call back into this object.
            foreach (ToolStripMenuItem item in m_oMenu.Items)
                UnHandleEvents(item);

            m_oMenu.Items.Clear();

        }

        public void ClearCheckedItems()
        {
            // Unlike CheckItems, All is unchecked too rather than recomputed, and no callback
            // fires.
            foreach (var item in m_oMenu.Items.Cast<ToolStripMenuItem>())
                SetItemCheckState(item, CheckState.Unchecked);

            m_oMenu.Invalidate(true);
        }

        public ToolStripMenuItem Find(string text)
        {
            // Returns the first item whose Tag equals the text ignoring case, or null; each Tag
            // must be non-null here, since ToString is called on it.
            return m_oMenu.Items
                 .Cast<ToolStripMenuItem>()
                 .Where(m => m.Tag.ToString().Equals(text, System.StringComparison.OrdinalIgnoreCase))
                 .FirstOrDefault();
        }

        public IEnumerable<string> GetCheckedValues()
        {
            ToolStripMenuItem oAllItem = Find("(All)");

            // A checked All means no filtering, reported as an empty sequence rather than every
            // key.
            if (oAllItem != null && oAllItem.CheckState == CheckState.Checked)
                return new string[0];

            // The query is lazy, so it reads check states when enumerated, not when this returns;
            // All is skipped by its Text and keys come from Tag.
            return m_oMenu.Items
                 .Cast<ToolStripMenuItem>()
                 .Where(m => ! m.Text.Equals("(All)", System.StringComparison.OrdinalIgnoreCase) && m.CheckState == CheckState.Checked)
                 .Select(m => m.Tag.ToString());
        }

        public void Show(Control control, Point location, Action<IEnumerable<string>> checkChangedAction)
        {
            m_oCheckChangedAction = checkChangedAction;
            // Each showing starts in toggle mode until a press lands outside a check box.
            m_bExclusiveClick = false;
            m_oMenu.Show(control, location, ToolStripDropDownDirection.BelowRight);
        }

        #endregion Public Methods 

        #region Private Methods (8)

        private void CalculateAllCheckState()
        {
            ToolStripMenuItem oAllItem = Find("(All)");
            if (oAllItem == null)
                return;
            CheckState? foundState = null;
            // Example: with items Checked, Checked, Unchecked, the third differs from the first,
            // so All becomes Indeterminate and the loop stops.
            foreach (var oItem in m_oMenu.Items.Cast<ToolStripMenuItem>().Where(i => i != oAllItem))
            {
                if (foundState == null)
                    foundState = oItem.CheckState;
                else if (oItem.CheckState != foundState.Value)
                {
                    SetItemCheckState(oAllItem, CheckState.Indeterminate);
                    return;
                }
            }
            // If every other item shares one state, All takes that state. With no other items it
            // shows Indeterminate. Nothing is set when no All item exists.
            SetItemCheckState(oAllItem, foundState ?? CheckState.Indeterminate);
        }

        /// <summary>
        /// Does nothing when no callback is set, such as before Show or after Clear.
        /// </summary>
        void ExecuteCheckChanged()
        {
            if(m_oCheckChangedAction != null)
                m_oCheckChangedAction(GetCheckedValues());
        }

        private void HandleEvents(ToolStripMenuItem item)
        {
            item.MouseDown += item_MouseDown;
            item.CheckStateChanged += item_CheckStateChanged;
        }

        private void item_CheckStateChanged(object sender, System.EventArgs e)
        {
            var item = sender as ToolStripMenuItem;
            // All is recognised by Text here but by Tag in Find.
            if (item.Text == "(All)")
            {
                // The loop also covers All itself, which already holds that state;
                // SetItemCheckState keeps these writes from re-entering this handler.
                foreach (ToolStripMenuItem oItemLoop in m_oMenu.Items)
                {
                    SetItemCheckState(oItemLoop, item.CheckState);
                }
            }
            else
            {
                CalculateAllCheckState();
            }
            //For some reason, the backgroupd area of the menu doesn't refresh, so
            // force it.
            m_oMenu.Invalidate(true);
            // During an exclusive click, item_MouseDown raises the callback itself after
            // CheckExclusive, so it is skipped here.
            if (m_bExclusiveClick)
                return;

            ExecuteCheckChanged();
      }

        void item_MouseDown(object sender, MouseEventArgs e)
        {
            var item = sender as ToolStripMenuItem;
            if (item != null)
            {
                // The check box zone is a square as wide as the item is tall at its left edge, in
                // item coordinates; with Height 22, a press at X 30 is an exclusive click and one
                // at X 10 a toggle.
                var cboxSize = new Rectangle(0, 0, item.Height, item.Height);
                if (! cboxSize.Contains(e.Location))
                {
                    m_bExclusiveClick = true;

                    CheckExclusive(item);

                    ExecuteCheckChanged();
                }
                else 
                    m_bExclusiveClick = false;
            }
            else
                    m_bExclusiveClick = false;       
        }

        void m_oMenu_Closing(object sender, ToolStripDropDownClosingEventArgs e)
        {
            // A toggle click cancels the close so several items can be changed in one showing; any
            // other reason, an exclusive click included, closes the menu and clears it.
            if (e.CloseReason == ToolStripDropDownCloseReason.ItemClicked && !m_bExclusiveClick)
            {
                e.Cancel = true;
            }
            else
            {
                Clear();
            }
        }

        private void SetItemCheckState(ToolStripMenuItem item, CheckState state)
        {
            // Detaching first stops item_CheckStateChanged from running for this write, so no
            // callback or All recalculation follows; the handlers are attached again afterwards.
            UnHandleEvents(item);
            item.CheckState = state;
            HandleEvents(item);
        }

        private void UnHandleEvents(ToolStripMenuItem item)
        {
            item.MouseDown -= item_MouseDown;
            item.CheckStateChanged -= item_CheckStateChanged;
        }

        #endregion Private Methods 

        #endregion Methods 

        #region Classes (1) 

        /// <summary>
        /// Draws a themed check box glyph for each item in place of the standard check mark.
        /// </summary>
        private class FilterMenuRenderer : ToolStripProfessionalRenderer
        {
            #region Constructors (2) 

            public FilterMenuRenderer() 
                : base() { } 

            public FilterMenuRenderer(ProfessionalColorTable colors) : base(colors)
            { } 

            #endregion Constructors 

            #region Methods (3) 

            // Private Methods (1) 

            private void DrawCheckbox(ToolStripMenuItem item, Graphics graphics)
            {
                System.Windows.Forms.VisualStyles.CheckBoxState state;
                switch (item.CheckState)
                {
                    case CheckState.Checked:
                        state = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal;
                        break;
                    case CheckState.Indeterminate:
                        state = System.Windows.Forms.VisualStyles.CheckBoxState.MixedNormal;
                        break;
                    default:
                        state = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;
                        break;
                }
                var size = CheckBoxRenderer.GetGlyphSize(graphics, state);
                // Centres the glyph in the item's height plus one pixel; with Height 22 and a
                // 13-pixel glyph, x is (22 - 13) / 2 + 1 = 5 in integer division, used for both
                // coordinates.
                int x = (item.Height - size.Height) / 2 + 1;
                CheckBoxRenderer.DrawCheckBox(graphics, new Point(x, x), state);
            }

            // Protected Methods (2) 

            protected override void OnRenderItemCheck(ToolStripItemImageRenderEventArgs e)
            {
                var item = e.Item as ToolStripMenuItem;
                if (item != null)
                    DrawCheckbox(item, e.Graphics);
            } 

            protected override void OnRenderMenuItemBackground(ToolStripItemRenderEventArgs e)
            {
                // Drawing in the background pass as well as the check pass paints the box on each
                // background paint, whatever the item's check state.
                base.OnRenderMenuItemBackground(e);
                var item = e.Item as ToolStripMenuItem;
                if (item != null)
                    DrawCheckbox(item, e.Graphics);

            } 

            #endregion Methods 
        } 

        #endregion Classes 
    }
}
