/*
 * Lists value kinds; NotSpecified is zero and so the default, and every later kind carries an
 * EnumDescription label.
 */
namespace ZALDETIA.EDMLCore.Elements.Value
{
  public enum ValueTypes
  {
    NotSpecified,

    [EnumDescription( "Static Value" )]
    StaticValue,

    [EnumDescription( "Property Binding" )]
    PropertyBinding,

    [EnumDescription( "Set Value" )]
    SetValue,

    [EnumDescription( "Formula" )]
    Formula,

    [EnumDescription( "New Instance" )]
    NewInstance
  }
}
