namespace ZALDETIA.EDMLCore.Elements.Model
{
  /// <summary>
  /// This enumeration identifies the defined model types.
  /// </summary>
  public enum ModelTypes
  {
    /// <summary>
    /// Indicates that no model type has been specified.  Code generation will not occur if this
    /// value is specified.
    /// </summary>
    NotSpecified,

    /// <summary>
    /// Model Type that supports zero or one definition.  Simple models allow the generation of
    /// a single code-statement.  The source object that defines the properties is the only line
    /// of code generated for this model type.
    /// </summary>
    SimpleModel,

    /// <summary>
    /// Model Type that supports zero or many definitions.  Complex models allow the generation of
    /// multiple code-statements and variable(s).  The source object is assigned to a variable which
    /// can be defined as many times as needed by the user.
    /// </summary>
    ComplexModel
  }
}
