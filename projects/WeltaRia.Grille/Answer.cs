namespace WeltaRia
{
    public class Answer
    {
        public string DisplayName { get; set; }
        public bool Visible { get; set; } = true;
    }
}
