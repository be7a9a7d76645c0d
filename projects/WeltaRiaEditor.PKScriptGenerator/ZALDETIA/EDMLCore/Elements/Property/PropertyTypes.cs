/*
 * Lists property kinds: NotSpecified as the zero default, then standard, custom and generic, each
 * with an EnumDescription text.
 */
namespace ZALDETIA.EDMLCore.Elements.Property
{
    /// <summary>
    /// All Property Types.
    /// </summary>
    public enum PropertyTypes
    {
        NotSpecified,
        [EnumDescription("Standard Property")]StandardProperty,
        [EnumDescription("Custom Property")]CustomProperty,
        [EnumDescription("Generic Property")]GenericProperty,
    };
}
