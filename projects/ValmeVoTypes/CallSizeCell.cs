namespace ValmeVoTypes
{
    /// <summary>A cell of the call size grid: the width header at Column and the height header at Row.</summary>
    public class CallSizeCell : ASelectableItem
    {
        public int Column { get; set; }
        public int Row { get; set; }
    }
}
