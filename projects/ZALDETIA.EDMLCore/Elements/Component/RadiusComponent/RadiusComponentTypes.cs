namespace ZALDETIA.EDMLCore.Elements.Component.RadiusComponent
{
  /// <summary>
  /// This enumeration identifies the different variations of the ARadiusComponent object.
  /// Each variable gives the list of properties found on each variation.
  /// </summary>
  public enum RadiusComponentTypes
  {
    /// <summary>
    /// This variable infers that no type has been specified.
    /// </summary>
    NotSpecified,

    /// <summary>
    /// Specifies properties: Center Point, Radius, Start Angle, End Angle, with Start and End Point calculated values.
    /// This is a variation of the ARadiusComponent object.
    /// </summary>
    [EnumDescription( "Center Point / Radius / Start Angle / End Angle" )]
    BrabeRenRadiusStartEndRadiusComponent,

    /// <summary>
    /// Specifies properties: Start Point, Radius, End Point, with Center Point calculated.
    /// This is a variation of the ARadiusComponent object.
    /// </summary>
    [EnumDescription( "Start Point / Radius / End Point" )]
    StartPointRadiusEndPointRadiusComponent,

    /// <summary>
    /// Specifies properties: Last Point, Radius, End Point, with Center Point calculated.
    /// This is a variation of the ARadiusComponent object.
    /// </summary>
    [EnumDescription( "Last Point / Radius / End Point" )]
    LastPointRadiusEndPointRadiusComponent,

    /// <summary>
    /// Specifies properties: Last Point, Radius, Start Angle, End Angle, with Start and End Point calculated.
    /// This is a variation of the ARadiusComponent object.
    /// </summary>
    [EnumDescription( "Last Point / Radius / Start Angle / End Angle" )]
    LastPointRadiusStartAngleEndAngleRadiusComponent
  }
}
