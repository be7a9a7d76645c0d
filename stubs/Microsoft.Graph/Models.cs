// Stand-in for the Microsoft Graph client library's SharePoint site, list and list item types,
// with only the members that EvtaNia reads and writes. Field values travel in AdditionalData.
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Microsoft.Graph
{
    public class Entity
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonExtensionData]
        public IDictionary<string, object> AdditionalData { get; set; }
    }

    public class Site : Entity { }

    public class List : Entity
    {
        [JsonProperty("columns")]
        public List<ColumnDefinition> Columns { get; set; } = new List<ColumnDefinition>();

        [JsonProperty("contentTypes")]
        public List<ContentType> ContentTypes { get; set; } = new List<ContentType>();
    }

    public class ColumnDefinition : Entity
    {
        [JsonProperty("name")]
        public string Name { get; set; }
    }

    public class ContentType : Entity
    {
        [JsonProperty("name")]
        public string Name { get; set; }
    }

    public class ContentTypeInfo
    {
        [JsonProperty("id")]
        public string Id { get; set; }
    }

    public class FieldValueSet : Entity { }

    public class ListItem : Entity
    {
        [JsonProperty("contentType")]
        public ContentTypeInfo ContentType { get; set; }

        [JsonProperty("fields")]
        public FieldValueSet Fields { get; set; }
    }
}
