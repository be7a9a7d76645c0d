/*
 * Names window shapes with fixed integer values from 0 to 54 and no gaps, and adds three alias
 * names that reuse existing values instead of adding new ones.
 */
namespace WeltaRiaEditor
{
    /// <summary>
    /// Window types
    /// </summary>
    public enum WindowTypes
    {
        /// <summary>
        /// Zero is the value of default(WindowTypes) and is shared with the None alias.
        /// </summary>
        NotSet = 0,
        /// <summary>
        /// Each number is written out, so moving or inserting members does not renumber the ones
        /// already here.
        /// </summary>
        Rectangle = 1,
        Other = 2,
        Trapezoid = 3,
        Pentagon = 4,
        RightTriangle = 5,
        ClipCorner = 6,
        DoubleClipCorner = 7,
        Octagon = 8,
        PitchedParallelogram = 9,
        Parallelogram = 10,
        IsoscelesTriangle = 11,
        HalfRound = 12,
        QuarterRound = 13,
        HalfRoundAboveSpringline = 14,
        QuarterRoundAboveSpringline = 15,
        EyebrowAboveSpringline = 16,
        QuarterEyebrowAboveSpringline = 17,
        Eyebrow = 18,
        QuarterEyebrow = 19,
        FullCircle = 20,
        Ellipse = 21,
        EllipseAboveSpringline = 22,
        QuarterEllipse = 23,
        QuarterEllipseAboveSpringline = 24,
        FullOval = 25,
        GothicEyebrow = 26,
        GothicEyebrowAboveSpringline = 27,
        TruncatedHip = 28,
        Hexagon = 29,
        Diamond = 30,
        Quatrefoil = 31,
        PartialArch = 32,
        ReverseQuarterEyebrow = 33,
        ReverseQuarterEyebrowSpringline = 34,
        ReverseEyebrowSpringline = 35,
        OgeeEyebrow = 36,
        OgeeEyebrowSpringline = 37,
        Napoleon = 38,
        InvertedQuarterEyebrow = 39,
        OffsetDiamond = 40,
        OvalRaceTrack = 41,
        HalfOvalRaceTrack = 42,
        ClippedRightTriangle = 43,
        OffsetTriangle = 44,
        QuarterOvalRaceTrack = 45,
        // For WeltaRiaEditor: members of another version
        Triangle = 46,
        /// <summary>
        /// Casting any integer from 0 to 54 gives a named member, and Enum.IsDefined is false
        /// outside that range.
        /// </summary>
        ExtendedRectangularAboveSpringline = 47,
        ExtendedTriangleAboveSpringline = 48,
        ExtendedQuarterAboveSpringline = 49,
        ExtendedTrapezoidAboveSpringline = 50,
        ExtendedHalfRoundAboveSpringline = 51,
        ClippedCornerTopLeft = 52,
        ClippedCornerTopRight = 53,
        Fan = 54,
        // For WeltaRiaEditor.RuleBuilder.UI: a member of another version
        None = NotSet,
        /// <summary>
        /// Rectangular and Quarter equal Rectangle and QuarterRound, so comparisons treat them
        /// alike, a switch cannot list both names as cases, and ToString may return either name.
        /// </summary>
        Rectangular = Rectangle,
        Quarter = QuarterRound,
    }
}
