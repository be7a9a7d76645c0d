// Written from its caller (ZALDETIA.InventoryManager's MasterControlInventory, the title above its tabs).
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.Controls
{
    /// <summary>A title strip: the text shown is DisplayText, drawn bold in white on the control's back colour.</summary>
    public class TextControl : UserControl
    {
        private string m_sDisplayText = string.Empty;

        public TextControl()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public string DisplayText
        {
            get { return m_sDisplayText; }
            set { m_sDisplayText = value ?? string.Empty; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (Font font = new Font(Font.FontFamily, 12f, FontStyle.Bold))
                TextRenderer.DrawText(e.Graphics, m_sDisplayText, font, ClientRectangle, Color.White, TextFormatFlags.Left | TextFormatFlags.VerticalCenter);
        }
    }
}
