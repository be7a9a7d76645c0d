using System;

namespace ZALDETIA.EDMLCore
{
    /// <summary>
    /// All standard Value Types.
    /// </summary>
    public enum StandardValueTypes
    {
        /// <summary>
        /// The data types a standard value can hold. NotSpecified is the default (0) value.
        /// </summary>
        NotSpecified,
        [EnumDescription("String")]String,
        [EnumDescription("Double")]Double,
        [EnumDescription("Single")]Single,
    };
}
