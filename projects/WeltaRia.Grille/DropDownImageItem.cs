namespace ZALDETIA.Controls.PropControl
{
    /// <summary>The text of a DropDownImageList row and the index of its icon.</summary>
    public class DropDownImageItem
    {
        public DropDownImageItem(string text, int imageIndex)
        {
            Text = text;
            ImageIndex = imageIndex;
        }

        public string Text { get; }
        public int ImageIndex { get; }
    }
}
