/*
 * Lists the ways a line component can be defined, each with an EnumDescription text; NotSpecified
 * is the zero default.
 */
namespace ZALDETIA.EDMLCore.Elements.Component.LineComponent
{
    /// <summary>
    /// All Line Component Types.
    /// </summary>
    public enum LineComponentTypes
    {
        NotSpecified,
        [EnumDescription("Start Point / End Point")]StartPointEndPoint,
        [EnumDescription("Start Point / Length / Angle")]StartPointLengthAngle,
        [EnumDescription("Last Point / Length / Angle")]LastPointLengthAngle
    };
}
