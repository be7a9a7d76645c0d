namespace WeltaRia
{
    public partial class Mull
    {
        /// <summary>
        /// The arc a radius head mull's top follows, as the wrapping's bill of materials works it
        /// out: its centre, radius and the angles where the mull meets it.
        /// </summary>
        public class Radius
        {
            public double XCenter { get; set; }
            public double YCenter { get; set; }
            public double MullRadius { get; set; }
            public double StartAngle { get; set; }
            public double EndAngle { get; set; }
        }
    }
}
