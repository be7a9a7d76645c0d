/*
 * Sorts each detailed window shape into one of four general shape kinds: rectangle, polygon,
 * radius or special.
 */
namespace WeltaRiaEditor
{
    public class WindowTypesStatic
    {
        /// <summary>
        /// The switch has a default, so every input, even an integer cast to WindowTypes outside
        /// its members, gets a result and nothing throws.
        /// </summary>
        public static GeneralShapeTypesApp GetGeneralShape(WindowTypes Shape)
        {
            GeneralShapeTypesApp retval;
            switch (Shape)
            {
                case WindowTypes.Rectangle: retval = GeneralShapeTypesApp.Rectangle; break;

                // These twelve shapes map to Polygon.
                case WindowTypes.Trapezoid:
                case WindowTypes.Pentagon:
                case WindowTypes.RightTriangle:
                case WindowTypes.ClipCorner:
                case WindowTypes.DoubleClipCorner:
                case WindowTypes.Octagon:
                case WindowTypes.PitchedParallelogram:
                case WindowTypes.Parallelogram:
                case WindowTypes.IsoscelesTriangle:
                case WindowTypes.TruncatedHip:
                case WindowTypes.Hexagon:
                case WindowTypes.ClippedRightTriangle:
                    retval = GeneralShapeTypesApp.Polygon; break;

                // Round, eyebrow, ellipse, oval and race track shapes map to Radius.
                case WindowTypes.HalfRound:
                case WindowTypes.QuarterRound:
                case WindowTypes.HalfRoundAboveSpringline:
                case WindowTypes.QuarterRoundAboveSpringline:
                case WindowTypes.EyebrowAboveSpringline:
                case WindowTypes.QuarterEyebrowAboveSpringline:
                case WindowTypes.Eyebrow:
                case WindowTypes.QuarterEyebrow:
                case WindowTypes.FullCircle:
                case WindowTypes.Ellipse:
                case WindowTypes.EllipseAboveSpringline:
                case WindowTypes.QuarterEllipse:
                case WindowTypes.QuarterEllipseAboveSpringline:
                case WindowTypes.FullOval:
                case WindowTypes.GothicEyebrow:
                case WindowTypes.GothicEyebrowAboveSpringline:
                case WindowTypes.OvalRaceTrack:
                case WindowTypes.HalfOvalRaceTrack:
                case WindowTypes.QuarterOvalRaceTrack:
                    retval = GeneralShapeTypesApp.Radius; break;

                // Any value not listed, including a WindowTypes member without a case here, falls
                // to Special, so a shape needs its own case to be grouped any other way.
                default: retval = GeneralShapeTypesApp.Special; break;
            }
            return retval;
        }
    }
}
