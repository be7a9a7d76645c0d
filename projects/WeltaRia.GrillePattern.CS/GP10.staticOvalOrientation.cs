
/*
 * Declares, inside the partial GP10 class, an oval orientation enum and a struct grouping grille
 * bar, coping offset, glass and surround settings.
 */
namespace WeltaRia.GrillePattern
{
    public partial class GP10 : clsGrillePattern
    {
        public enum staticOvalOrientation
        {
            /// <summary>
            /// Members are spaced by 5, so only the integers 0, 5 and 10 cast to named values.
            /// </summary>
            HeightGreaterThanWidth = 0,
            WidthGreaterThanHeight = 5,
            NoDifference = 10
        }

        public struct baseGrilleStructure
        {
            public bool DrawGrilleBars;
            public float BarThickness;
            public float CheckRailBarThickness;
            public bool DrawToCutLength;
            public float CopingOffset;
            public float CopingOffsetSide;
            public float CopingOffsetSill;
            public float CopingOffsetHead;
            public DivisionStartPointEnum CopingStartPoint;
            public Glass Glass;
            public GrilleBarList GBList;
            public SurroundSettings SurroundSettings;
        }
    }
}
