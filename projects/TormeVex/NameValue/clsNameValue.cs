/*
 * Holds a name and its text value; the parameterless constructor starts both as empty strings, not
 * null.
 */
namespace TormeVex.NameValue
{
    /// <summary>A name and its value as text.</summary>
    public class clsNameValue
    {
        public clsNameValue() : this(string.Empty, string.Empty) { }

        public clsNameValue(string Name, string Value)
        {
            this.Name = Name;
            this.Value = Value;
        }

        public string Name { get; set; }

        public string Value { get; set; }
    }
}
