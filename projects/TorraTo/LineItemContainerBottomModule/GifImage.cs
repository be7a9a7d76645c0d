namespace TorraTo
{
    /// <summary>
    /// Written from 078's LineItemContainerBottomControl.xaml (in no part): the image in the
    /// suggestion's collapsible area, which the control shows and hides. 078 gives it no source.
    /// </summary>
    public class GifImage : System.Windows.Controls.Image
    {
    }
}
