namespace ZALDETIA.EDMLCore
{
  /// <summary>Defines the ability to deep-copy references and values from one object instance to another.</summary>
  public interface IDeepCopyable
  {
    /// <summary>Defines the method in which the object is deep-copied.</summary>
    void DeepCopy( object SourceObject );
  }
}
