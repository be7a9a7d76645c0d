namespace WeltaRia
{
    /// <summary>A window set's name and IDs, as a list of window sets shows it.</summary>
    public class WindowSetInfo
    {

        public int WindowSetID { get; set; }

        public string WindowSetName { get; set; }
    }
}
