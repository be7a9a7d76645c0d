namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// CommonConstants' bow and bay angles and call size flags, which the brand's dimension logic
    /// (the brand's WindowDimensionLogic) reads by their names alone: the same values, in CommonConstants;
    /// and a unit's advanced drawing parametric, which it regenerates after a radius change.
    /// </summary>
    public partial class NonCS_DimensionLogic
    {
        protected static bool bMeIsnothing
        {
            get { return CommonConstants.bMeIsnothing; }
            set { CommonConstants.bMeIsnothing = value; }
        }

        protected static bool bDataAccessIsnothing
        {
            get { return CommonConstants.bDataAccessIsnothing; }
            set { CommonConstants.bDataAccessIsnothing = value; }
        }

        protected static bool bSourceWindowIsnothing
        {
            get { return CommonConstants.bSourceWindowIsnothing; }
            set { CommonConstants.bSourceWindowIsnothing = value; }
        }

        protected static float BB_GetAngleofDeflection(AWindowset windowset, bool ConvertToRadian)
        {
            return CommonConstants.BB_GetAngleofDeflection(windowset, ConvertToRadian);
        }

        protected static float BB_GetEdgeAngle(AWindowset windowset, bool ConvertToRadian)
        {
            Windowset edgeWindowset = (Windowset)windowset;
            return CommonConstants.BB_GetEdgeAngle(ref edgeWindowset, ref ConvertToRadian);
        }

        /// <summary>The unit's advanced drawing parametric (its ADP), or null when it has none.</summary>
        protected static AAdvacnedDrawingParametric GetADP(AWindow SourceWindow)
        {
            return SourceWindow.ADP as AAdvacnedDrawingParametric;
        }

        /// <summary>Regenerates the unit's advanced drawing parametric from the unit.</summary>
        protected static void GenerateFromWindow(AWindow SourceWindow)
        {
            GetADP(SourceWindow).GenerateFromWindow(SourceWindow);
        }
    }
}
