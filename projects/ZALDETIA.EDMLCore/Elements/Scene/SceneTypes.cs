namespace ZALDETIA.EDMLCore.Elements.Scene
{
  /// <summary>
  /// This enumeration identifies the defined scene types.
  /// </summary>
  public enum SceneTypes
  {
    /// <summary>
    /// The default value, used when no scene type has been chosen.
    /// </summary>
    NotSpecified,
    GenericScene
  }
}
