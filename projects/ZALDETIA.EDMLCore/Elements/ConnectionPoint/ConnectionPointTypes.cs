/*
 * Lists connection point kinds, each one after NotSpecified carrying an EnumDescription label.
 */
namespace ZALDETIA.EDMLCore.Elements.ConnectionPoint
{
  public enum ConnectionPointTypes
  {
    NotSpecified,
    [EnumDescription( "Generic Connection Point" )]
    GenericConnectionPoint,
    [EnumDescription( "Anchor Connection Point" )]
    AnchorConnectionPoint
  }
}
