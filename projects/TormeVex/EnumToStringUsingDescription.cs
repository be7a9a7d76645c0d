/*
 * Converts an enum value to the text of its [Description] when a string is asked for, and leaves
 * every other conversion to EnumConverter.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;

namespace TormeVex
{
    /// <summary>Shows an enum value as the text of its [Description], or its name when it has none.</summary>
    public class EnumToStringUsingDescription : EnumConverter
    {
        public EnumToStringUsingDescription(Type type) : base(type) { }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value != null)
            {
                // Looks the member up as a public field by its name, so a combined flags value or
                // an undefined number has no such field and falls through to the base.
                FieldInfo field = value.GetType().GetField(value.ToString());
                if (field != null)
                {
                    DescriptionAttribute description = (DescriptionAttribute)Attribute.GetCustomAttribute(field, typeof(DescriptionAttribute));
                    if (description != null)
                    {
                        return description.Description;
                    }
                }
            }
            // The base gives the member's name or its number.
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
