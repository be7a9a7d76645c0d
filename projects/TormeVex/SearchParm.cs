namespace TormeVex
{
    /// <summary>One field of a contact search: the column and the text looked for (* is a wildcard).</summary>
    public class SearchParm
    {
        public SearchParm(string spValueName, string value)
        {
            SPValueName = spValueName;
            Value = value;
        }

        public string SPValueName { get; set; }
        public string Value { get; set; }
    }
}
