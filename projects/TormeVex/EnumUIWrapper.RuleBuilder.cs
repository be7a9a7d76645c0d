using System;
using System.Resources;

namespace TormeVex
{
    /// <summary>
    /// An enum value as a list shows it: its text is the resource named after the enum and the
    /// member ("PriceModTypes_PerUnit", as the editor's Strings name TemplateTypes_ProductType),
    /// or the member's name where the resources have none. The list hands the value back by a cast.
    /// </summary>
    public class EnumUIWrapper<T> where T : struct
    {
        private readonly ResourceManager m_oResources;

        public EnumUIWrapper(T value, ResourceManager resources)
        {
            Value = value;
            m_oResources = resources;
        }

        public T Value { get; private set; }

        /// <summary>Each value of the enum, in its order, for a list.</summary>
        public static EnumUIWrapper<T>[] GetValues(ResourceManager resources)
        {
            T[] values = (T[])Enum.GetValues(typeof(T));
            return Array.ConvertAll(values, value => new EnumUIWrapper<T>(value, resources));
        }

        public static explicit operator T(EnumUIWrapper<T> wrapper)
        {
            return wrapper.Value;
        }

        /// <summary>Two wrappers of one value are one list item (a list selects a new wrapper of a stored value).</summary>
        public override bool Equals(object obj)
        {
            EnumUIWrapper<T> other = obj as EnumUIWrapper<T>;
            return other != null && Value.Equals(other.Value);
        }

        public override int GetHashCode()
        {
            return Value.GetHashCode();
        }

        public override string ToString()
        {
            string text = m_oResources == null ? null : m_oResources.GetString(typeof(T).Name + "_" + Value);
            return string.IsNullOrEmpty(text) ? Value.ToString() : text;
        }
    }
}
