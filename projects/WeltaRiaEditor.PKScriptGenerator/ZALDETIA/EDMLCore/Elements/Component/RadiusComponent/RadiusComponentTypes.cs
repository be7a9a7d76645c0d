/*
 * Lists the ways a radius component can be defined. Each named kind carries an EnumDescription
 * text listing its defining values, and NotSpecified, the first member, is the zero default.
 */
namespace ZALDETIA.EDMLCore.Elements.Component.RadiusComponent
{
    /// <summary>
    /// All Radius Component Types
    /// </summary>
    public enum RadiusComponentTypes
    {
        NotSpecified,
        [EnumDescription("Center Point / Radius / Start Angle / End Angle")]BrabeRenRadiusStartEndRadiusComponent,
        [EnumDescription("Start Point / Radius / End Point")]StartPointRadiusEndPointRadiusComponent,
        [EnumDescription("Last Point / Radius / End Point")]LastPointRadiusEndPointRadiusComponent,
        [EnumDescription("Last Point / Radius / Start Angle / End Angle")]LastPointRadiusStartAngleEndAngleRadiusComponent
    };
}
