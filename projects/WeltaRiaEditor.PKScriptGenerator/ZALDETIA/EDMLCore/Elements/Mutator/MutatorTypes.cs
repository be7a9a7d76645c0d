/*
 * Lists mutator kinds; NotSpecified is the zero default, followed by blank and property mutators.
 */
namespace ZALDETIA.EDMLCore.Elements.Mutator
{
    /// <summary>
    /// All Mutator Types
    /// </summary>
    public enum MutatorTypes
    {
        NotSpecified,
        [EnumDescription("Blank Mutator")]BlankMutator,
        [EnumDescription("Property Mutator")]PropertyMutator
    };
}
