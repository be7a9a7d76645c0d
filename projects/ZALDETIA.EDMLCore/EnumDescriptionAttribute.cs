using System;

namespace ZALDETIA.EDMLCore
{
    /// <summary>The name an EDML type enum value is shown under.</summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class EnumDescriptionAttribute : Attribute
    {
        public EnumDescriptionAttribute(string Description)
        {
            this.Description = Description;
        }

        public string Description { get; }
    }
}
