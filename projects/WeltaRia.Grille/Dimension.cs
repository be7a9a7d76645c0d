// Stand-in for the quoting program's dimension model (not rebuilt): a named measure.
namespace WeltaRia
{
    public class Dimension
    {
        public string BackendName { get; set; }

        public string DisplayName { get; set; }

        public float Value { get; set; }
    }
}
