// Stand-in for the quoting program's mull window group (not rebuilt): windows mulled together
// and the wrapping class that covers them.
namespace WeltaRia
{
    public class AMullWindowGroup
    {
        public AVSAWrapping WrappingDLL { get; set; }
    }
}
