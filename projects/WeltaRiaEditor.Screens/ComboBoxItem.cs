namespace WeltaRiaEditor
{
    /// <summary>
    /// An entry of a screen's combo box (the editor's window and window set pickers): the text it shows
    /// and the value it stands for; the screens key their id tables on the entry itself.
    /// </summary>
    public class ComboBoxItem
    {
        public ComboBoxItem(string text, string value)
        {
            Text = text;
            Value = value;
        }

        public string Text { get; }

        public string Value { get; }

        public override string ToString()
        {
            return Text;
        }
    }
}
