namespace ZALDETIA.EDMLCore
{
  /// <summary>Defines the ability to deep-clone references and values from one object instance to another.</summary>
  public interface IDeepClonable
  {
    /// <summary>Defines the method in which the object is copied.</summary>
    object DeepClone();
  }
}
