namespace ZALDETIA.EDMLCore
{
  /// <summary>
  /// Identifies the different Standard types of values.
  /// </summary>
  public enum StandardValueTypes
  {
    /// <summary>
    /// The default value, used when no standard value type has been chosen.
    /// </summary>
    NotSpecified,

    [EnumDescription("String")] 
    String,

    [EnumDescription("Double")] 
    Double,

    [EnumDescription("Single")] 
    Single
  }
} 
