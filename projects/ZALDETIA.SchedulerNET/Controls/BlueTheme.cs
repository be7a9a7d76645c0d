namespace ResourceSchedulingThemes
{
    /// <summary>The blue look of the scheduling calendars.</summary>
    public class BlueTheme : MindFusion.Scheduling.WinForms.Theme
    {
    }
}
