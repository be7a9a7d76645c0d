// Stand-in for the report designer library's bound fields (no package serves it): called members only.
using System.Collections.ObjectModel;

namespace DataDynamics.ActiveReports
{
    public class Field
    {
        public Field(string name) { Name = name; }
        public string Name { get; set; }
        public object Value { get; set; }
    }

    /// <summary>The report's fields; the indexer throws past the last one.</summary>
    public class FieldCollection : Collection<Field> { }
}
