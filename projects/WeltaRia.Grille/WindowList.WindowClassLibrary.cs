namespace WeltaRia
{
    public partial class WindowList
    {
        /// <summary>
        /// The flanker call-size values, as WeltaRia.WindowClassLibrary's window set reaches them through its windows
        /// (Windows.FlankerCallSizeAvailability.CanCallSize).
        /// </summary>
        public FlankerCallSizeAvailabilityValues FlankerCallSizeAvailability { get; } = new FlankerCallSizeAvailabilityValues();
    }

    public class FlankerCallSizeAvailabilityValues
    {
        /// <summary>Flankers can be call-sized: the default a window set's serialization leaves out.</summary>
        public FlankerCallSizeAvailability CanCallSize
        {
            get { return WeltaRia.FlankerCallSizeAvailability.CanCallSize; }
        }
    }
}
