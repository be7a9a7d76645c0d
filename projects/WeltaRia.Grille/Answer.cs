namespace WeltaRia
{
    public class Answer
    {
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public string HelpImage { get; set; }
        public string StringValue { get; set; }
        public bool Visible { get; set; } = true;

        public override string ToString()
        {
            return StringValue;
        }
    }
}
