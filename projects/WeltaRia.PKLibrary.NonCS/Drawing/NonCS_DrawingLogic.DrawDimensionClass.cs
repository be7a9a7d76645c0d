using System.Collections.Generic;
using System.Drawing;

namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic
    {
        /// <summary>
        /// One dimension line of a drawing: the span it measures (start and end along the measured
        /// axis), the row it stands on across that axis, its text and font, and the guide lines
        /// that lead from the measured element at each end to the row.
        /// </summary>
        public class DrawDimensionClass
        {
            public float StartCoordinate { get; set; }
            public float EndCoordinate { get; set; }
            public float LineCoordindate { get; set; }
            public string DisplayText { get; set; }
            public float TextOffset { get; set; }
            public float StartPointGuideLength { get; set; }
            public float EndPointGuideLength { get; set; }
            public int FontSize { get; set; }
            public string FontFamily { get; set; }
            public Color Color { get; set; }

            /// <summary>
            /// Two lines are the same line when they span the same start and end, within the
            /// tolerance, whatever row or text they carry.
            /// </summary>
            public class EqualityComparer : IEqualityComparer<DrawDimensionClass>
            {
                private readonly float tolerance;

                public EqualityComparer(float tolerance)
                {
                    this.tolerance = tolerance;
                }

                public bool Equals(DrawDimensionClass x, DrawDimensionClass y)
                {
                    if (ReferenceEquals(x, y)) return true;
                    if (x == null || y == null) return false;
                    return TormeVex.GeneralMath.EqualWithinTolerance(x.StartCoordinate, y.StartCoordinate, tolerance)
                        && TormeVex.GeneralMath.EqualWithinTolerance(x.EndCoordinate, y.EndCoordinate, tolerance);
                }

                // Equal lines may differ within the tolerance, so all lines share one hash and
                // Equals decides.
                public int GetHashCode(DrawDimensionClass obj)
                {
                    return 0;
                }
            }
        }
    }
}
