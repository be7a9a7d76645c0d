/*
 * Declares the component kinds and the anchor options. Each component kind except NotSpecified
 * carries an EnumDescription text, and the first member of each enum is the zero default.
 */
namespace ZALDETIA.EDMLCore.Elements.Component
{
    /// <summary>
    /// All Component Types
    /// </summary>
    public enum ComponentTypes
    {
        NotSpecified,
        [EnumDescription("Line Component")]
        LineComponent,
        [EnumDescription("Radius Component")]
        RadiusComponent,
        [EnumDescription("Text Component")]
        TextComponent,
        [EnumDescription("Region Component")]
        RegionComponent,
    };
    
    /// <summary>
    /// All anchor options
    /// </summary>
    public enum AnchorOptions
    {
        None,
        StartPoint,
        EndPoint
    };
}
