/*
 * Lists how a value can be supplied, from a static value to a new instance; NotSpecified, the
 * first member, is the zero default.
 */
namespace ZALDETIA.EDMLCore.Elements.Value
{
    /// <summary>
    /// All standard Value Types.
    /// </summary>
    public enum ValueTypes
    {
        NotSpecified,
        [EnumDescription("Static Value")]StaticValue, 
        [EnumDescription("Property Binding")]PropertyBinding, 
        [EnumDescription("Set Value")]SetValue,
        [EnumDescription("Formula")]Formula, 
        [EnumDescription("New Instance")]NewInstance, 
    };

}
