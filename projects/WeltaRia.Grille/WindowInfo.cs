namespace WeltaRia
{
    /// <summary>A window's name and IDs, as a list of windows shows it.</summary>
    public class WindowInfo
    {

        public int WindowID { get; set; }

        public string WindowName { get; set; }
    }
}
