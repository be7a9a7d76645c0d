/*
 * Lists connection point kinds: NotSpecified as the zero default, then generic and anchor kinds
 * with EnumDescription texts.
 */
namespace ZALDETIA.EDMLCore.Elements.ConnectionPoint
{
    /// <summary>
    /// All Connection Point Types
    /// </summary>
    public enum ConnectionPointTypes
    {
        NotSpecified,
        [EnumDescription("Generic Connection Point")]
        GenericConnectionPoint,
        [EnumDescription("Anchor Connection Point")]
        AnchorConnectionPoint
    };
}
