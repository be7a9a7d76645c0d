/*
 * Holds the description of one axis scale: its scale type, start and stop values, and a scale
 * factor. The type, start and stop are set only through the four-argument constructor and are
 * read-only afterwards. Scale, AutoIncrease and InitValue stay settable, and the parameterless
 * constructor leaves every field at its default.
 */
namespace Valdezo.Glib.Axis {
    public sealed class ScaleInfo {

        public ScaleInfo () {
        }

        public ScaleInfo (AxisScaleTypes scaleType, double start, double stop, double scale) {
            this.scaleType = scaleType;
            this.start = start;
            this.stop = stop;
            this.scale = scale;
        }

        public AxisScaleTypes ScaleType {
            get { return this.scaleType; }
        }

        public double Start {
            get { return this.start; }
        }

        public double Stop {
            get { return this.stop; }
        }

        public double Scale {
            get { return this.scale; }
            set { this.scale = value; }
        }

        public bool AutoIncrease {
            get { return this.autoIncrease; }
            set { this.autoIncrease = value; }
        }

        public object InitValue {
            get { return this.initValue; }
            set { this.initValue = value; }
        }

        /// <summary>
        /// With start 0, stop 10 and scale 2 this gives "Start : 0 , Stop : 10, Scale : 2", and the
        /// doubles are formatted with the current culture.
        /// </summary>
        public override string ToString () {
            return "Start : " + start + " , Stop : " + stop + ", Scale : " + scale;
        }

        private  AxisScaleTypes scaleType;        
        private  double start;
        private  double stop;
        private  double scale;
        private  bool autoIncrease;
        /// <summary>
        /// Untyped, so callers must know what kind of value is stored here.
        /// </summary>
        private object initValue;
           
    }
}
