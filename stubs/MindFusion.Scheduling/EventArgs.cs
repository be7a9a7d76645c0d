namespace MindFusion.Scheduling.WinForms
{
    public class DateChangedEventArgs : System.EventArgs { }
    public class ResourceDateEventArgs : System.EventArgs { }
    public class TooltipEventArgs : System.EventArgs { }
}
