namespace WeltaRia
{
    /// <summary>One limitation a unit, window set or group breaks: its message, how hard it stops the order, its kind and what it is about.</summary>
    public partial class Limitations
    {
        public string Message { get; set; }
        public LimitationLevels LimitationLevel { get; set; }
        public LimitationTypes LimitationType { get; set; }
        public object ReferenceToSource { get; set; }
    }
}
