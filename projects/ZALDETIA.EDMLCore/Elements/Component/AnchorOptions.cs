namespace ZALDETIA.EDMLCore.Elements.Component
{
  /// <summary>
  /// Specifies which point of a component is used as its anchor.
  /// </summary>
  public enum AnchorOptions
  {
    /// <summary>
    /// Specifies that no anchor point has been set.
    /// </summary>
    None,

    /// <summary>
    /// Specifies the StartPoint property should be used for anchor options.
    /// </summary>
    StartPoint,

    /// <summary>
    /// Specifies the EndPoint property should be used for anchor options.
    /// </summary>
    EndPoint
  }
}
