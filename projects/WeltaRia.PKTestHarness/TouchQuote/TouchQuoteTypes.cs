using System;
using System.Windows;

namespace WeltaRia.TouchQuote
{
    /// <summary>Where the touch quote assessments window runs: on its own, or over the PK Test Harness's quote.</summary>
    public enum TouchQuoteAssessmentsContext
    {
        Standalone,
        SimulationMode
    }

    /// <summary>A view the assessments window shows in its content area.</summary>
    public interface ITouchQuoteForWindowsViewControl
    {
        bool IsDisplaying { get; set; }
        bool IsModal { get; }
    }

    /// <summary>Where the assessments window sites a modal user control; without the attribute, stretched.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class TouchQuoteModalUserControlAttribute : Attribute
    {
        public HorizontalAlignment HorizontalAlignmentWithinParent { get; set; } = HorizontalAlignment.Stretch;
        public VerticalAlignment VerticalAlignmentWithinParent { get; set; } = VerticalAlignment.Stretch;
        public bool AlignToOneSideHorizontally { get; set; }
        public bool KeepAboveTouchKeyboard { get; set; }
    }
}
