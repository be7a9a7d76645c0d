namespace ZALDETIA.EDMLCore.Elements.Component.LineComponent
{
  /// <summary>
  /// This enumeration identifies the different variations of the ALineComponent object.
  /// Each variable gives the list of properties found on each variation.
  /// </summary>
  public enum LineComponentTypes
  {
    /// <summary>
    /// This variable infers that no type has been specified.
    /// </summary>
    NotSpecified,

    /// <summary>
    /// Specifies properties: Start Point, End Point, with Length and Angle calculated values.
    /// This is a variation of the ALineComponent object.
    /// </summary>
    [EnumDescription("Start Point / End Point")] 
    StartPointEndPoint,

    /// <summary>
    /// Specifies properties: Start Point, Length, and Angle, with End Point calculated.
    /// This is a variation of the ALineComponent object.
    /// </summary>
    [EnumDescription("Start Point / Length / Angle")] 
    StartPointLengthAngle,

    /// <summary>
    /// Specifies properties: Last Point, Length, and Angle, with Current End Point (new last point) calculated.
    /// This is a variation of the ALineComponent object.
    /// </summary>
    [EnumDescription( "Last Point / Length / Angle" )]
    LastPointLengthAngle
  }
}
