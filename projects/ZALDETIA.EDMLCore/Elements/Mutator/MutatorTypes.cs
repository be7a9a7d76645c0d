namespace ZALDETIA.EDMLCore.Elements.Mutator
{
  /// <summary>
  /// Specifies the type of mutator available to the ZALDETIA EDML Writer application.
  /// </summary>
  public enum MutatorTypes
  {
    /// <summary>
    /// Specifies that the mutator type has not been set.
    /// </summary>
    NotSpecified,

    /// <summary>
    /// Specifies that the mutator type has been set as a blank mutator, which does nothing.
    /// </summary>
    [EnumDescription("Blank Mutator")] 
    BlankMutator,

    /// <summary>
    /// Specifies that the mutator type has been set as a property mutator, which holds a bindable
    /// reference and a value(s) to be determined by the model.
    /// </summary>
    [EnumDescription("Property Mutator")] 
    PropertyMutator
  }
}
