namespace TormeVex
{
    /// <summary>A server-wide setting (the GlobalSettings table): its name and value as text.</summary>
    public class GlobalSetting
    {
        public GlobalSetting(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; }
        public string Value { get; set; }
    }
}
