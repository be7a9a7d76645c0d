namespace ZALDETIA.EDMLCore.Elements.Component
{
  /// <summary>
  /// This enumeration identifies the defined Standard Component types within ZALDETIA Graph.
  /// Although each component type can have one of many variations, all variations are
  /// shared within the below definitions.
  /// </summary>
  public enum ComponentTypes
  {
    /// <summary>
    /// The default value, used when no component type has been chosen.
    /// </summary>
    NotSpecified,
    
    /// <summary>
    /// The description text is the name shown for each component type.
    /// </summary>
    [EnumDescription( "Line Component" )]
    LineComponent,

    [EnumDescription( "Radius Component" )]
    RadiusComponent,

    [EnumDescription( "Text Component" )]
    TextComponent,
    
    [EnumDescription( "Region Component" )]
    RegionComponent
  }
}
