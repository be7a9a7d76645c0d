using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// The touch screens' scroll viewer (the PK test harness's touch quote assessments, ParadigmPlus's line images): a user control
    /// holding a ScrollViewer, whose content the screen hands in once its panel is out of its grid.
    /// </summary>
    public class ucScrollViewerTouch : UserControl
    {
        public ScrollViewer ScrollViewer { get; private set; }

        public ucScrollViewerTouch()
        {
            ScrollViewer = new ScrollViewer { VerticalScrollBarVisibility = ScrollBarVisibility.Auto };
            Content = ScrollViewer;
        }

        public void SetScrollViewerContent(UIElement content)
        {
            ScrollViewer.Content = content;
        }

        /// <summary>Styles the scroll viewer; on a touch machine it pans by touch.</summary>
        public void Initialize(Style style, bool touchMode)
        {
            ScrollViewer.Style = style;
            ScrollViewer.PanningMode = touchMode ? PanningMode.VerticalOnly : PanningMode.None;
        }
    }

    /// <summary>A touch screen's button (the assessments' bottom buttons); its look is the style it is given.</summary>
    public class AssessmentButton : Button
    {
    }

    /// <summary>
    /// A user control a touch screen sites over itself as a modal dialog: the host waits on ResetEvent,
    /// sizes it by ExpandToHeightWidthRatio (null: its own size) and hands it a click outside it.
    /// </summary>
    public interface IModalUserControl
    {
        double? ExpandToHeightWidthRatio { get; }
        ManualResetEvent ResetEvent { get; set; }
        void HandleClickOutsideBounds();
    }

    /// <summary>The touch screen that sites the modal user controls and shows their messages.</summary>
    public interface ITouchQuoteForWindowHost
    {
        Task<System.Windows.Forms.DialogResult> ShowMessageBoxAsync(string Message, System.Windows.Forms.MessageBoxButtons Buttons);
    }
}
