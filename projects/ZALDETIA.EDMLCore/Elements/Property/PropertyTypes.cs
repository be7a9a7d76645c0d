/*
 * Lists property kinds; NotSpecified comes first, so it is zero and the default value.
 */
namespace ZALDETIA.EDMLCore.Elements.Property
{
  public enum PropertyTypes
  {
    NotSpecified,

    [EnumDescription( "Standard Property" )] 
    StandardProperty,

    [EnumDescription( "Custom Property" )]
    CustomProperty,

    [EnumDescription( "Generic Property" )]
    GenericProperty
  }
}
