namespace ZALDETIA.EDMLCore
{
  /// <summary>Defines the ability to copy references and values from one object instance to another.</summary>
  public interface ICopyable
  {
    /// <summary>Defines the method in which the object is copied.</summary>
    void Copy( object SourceObject );
  }
}
