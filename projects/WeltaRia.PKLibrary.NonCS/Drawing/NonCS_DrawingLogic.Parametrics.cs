namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic
    {
        /// <summary>
        /// The unit's product and shape, which its parametric drawing is named and drawn by; a
        /// PK's drawing script then names the parametric by its rules.
        /// </summary>
        public virtual void GetParametricName(AWindow SourceWindow, ref DrawingInformation DrawingInfo)
        {
            DrawingInfo.ProductType = SourceWindow.ProductType;
            DrawingInfo.Shape = SourceWindow.Shape;
        }

        /// <summary>The standard parameters the unit's parametric is drawn with, which a PK's rules then set (by detail drawing from standard PK 1035.2.1.114).</summary>
        public virtual void GetParameters(AWindow SourceWindow, ref DrawingInformation DrawingInfo, int DetailDrawingID)
        {
            GetParameters(SourceWindow, ref DrawingInfo);
        }

        /// <summary>The form an earlier standard PK's drawing script overrides.</summary>
        public virtual void GetParameters(AWindow SourceWindow, ref DrawingInformation DrawingInfo)
        {
            if (DrawingInfo.Parameters == null)
                DrawingInfo.Parameters = new ParametricParameterList();
        }

        /// <summary>The drawings a unit is shown in: the elevation; a PK adds its detail drawings.</summary>
        public virtual DrawingSectionList GetDetailDrawings(AWindow SourceWindow)
        {
            return new DrawingSectionList { DrawingSection.GetApplicationDefault() };
        }
    }
}
