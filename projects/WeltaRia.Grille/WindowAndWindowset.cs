namespace WeltaRia
{
    /// <summary>A window set and the windows of it that are selected.</summary>
    public class WindowAndWindowset
    {
        public WindowAndWindowset(AWindowset Windowset, WindowList Windows)
        {
            this.Windowset = Windowset;
            this.Windows = Windows;
        }

        public AWindowset Windowset { get; }

        public WindowList Windows { get; }
    }
}
