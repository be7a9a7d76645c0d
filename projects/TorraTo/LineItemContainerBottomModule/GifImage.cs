namespace TorraTo
{
    /// <summary>
    /// Written from LineItemContainerBottomControl.xaml: the image in the
    /// suggestion's collapsible area, which the control shows and hides. The control gives it no source.
    /// </summary>
    public class GifImage : System.Windows.Controls.Image
    {
    }
}
