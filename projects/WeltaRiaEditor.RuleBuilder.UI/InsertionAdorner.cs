using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// The line the rule view draws while rules are dragged, on the top or bottom edge of the item
    /// the drop goes before or after (RuleView makes one; no project holds it). It puts itself on the
    /// adorner layer it is given, and Detach takes it off.
    /// </summary>
    public class InsertionAdorner : Adorner
    {
        private readonly bool m_bIsInTop;
        private readonly AdornerLayer m_oLayer;
        private static readonly Pen ms_oPen = new Pen(Brushes.Black, 2);

        public InsertionAdorner(bool isInTop, UIElement adornedElement, AdornerLayer adornerLayer)
            : base(adornedElement)
        {
            m_bIsInTop = isInTop;
            m_oLayer = adornerLayer;
            IsHitTestVisible = false;
            if (m_oLayer != null)
            {
                m_oLayer.Add(this);
            }
        }

        public void Detach()
        {
            if (m_oLayer != null)
            {
                m_oLayer.Remove(this);
            }
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            double y = m_bIsInTop ? 0 : AdornedElement.RenderSize.Height;
            drawingContext.DrawLine(ms_oPen, new Point(0, y), new Point(AdornedElement.RenderSize.Width, y));
        }
    }
}
