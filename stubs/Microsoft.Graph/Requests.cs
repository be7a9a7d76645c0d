// Stand-in for the Microsoft Graph client library's request builders and requests on sites,
// lists and list items: each builder adds a path segment, each request adds OData query options.
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;
using Newtonsoft.Json;

namespace Microsoft.Graph
{
    public class SitesRequestBuilder
    {
        readonly GraphServiceClient client; readonly string url;
        internal SitesRequestBuilder(GraphServiceClient client, string url) { this.client = client; this.url = url; }

        public SiteRequestBuilder this[string id] => new SiteRequestBuilder(client, url + "/" + Uri.EscapeDataString(id));

        /// <summary>Addresses a site by host name and server-relative path: sites/{host}:/{path}.</summary>
        public SiteRequestBuilder GetByPath(string path, string hostname) =>
            new SiteRequestBuilder(client, url + "/" + hostname + ":/" + path.Trim('/') + ":");
    }

    public class SiteRequestBuilder
    {
        readonly GraphServiceClient client; readonly string url;
        internal SiteRequestBuilder(GraphServiceClient client, string url) { this.client = client; this.url = url; }

        public EntityRequest<Site> Request() => new EntityRequest<Site>(client, url);
        public ListsRequestBuilder Lists => new ListsRequestBuilder(client, url + "/lists");
    }

    public class ListsRequestBuilder
    {
        readonly GraphServiceClient client; readonly string url;
        internal ListsRequestBuilder(GraphServiceClient client, string url) { this.client = client; this.url = url; }

        public ListsCollectionRequest Request() => new ListsCollectionRequest(client, url);
        public ListRequestBuilder this[string id] => new ListRequestBuilder(client, url + "/" + Uri.EscapeDataString(id));
    }

    public class ListRequestBuilder
    {
        readonly GraphServiceClient client; readonly string url;
        internal ListRequestBuilder(GraphServiceClient client, string url) { this.client = client; this.url = url; }

        public ListItemsRequestBuilder Items => new ListItemsRequestBuilder(client, url + "/items");
    }

    public class ListItemsRequestBuilder
    {
        readonly GraphServiceClient client; readonly string url;
        internal ListItemsRequestBuilder(GraphServiceClient client, string url) { this.client = client; this.url = url; }

        public IListItemsCollectionRequest Request() => new ListItemsCollectionRequest(client, url);
        public ListItemRequestBuilder this[string id] => new ListItemRequestBuilder(client, url + "/" + Uri.EscapeDataString(id));
    }

    public class ListItemRequestBuilder
    {
        readonly GraphServiceClient client; readonly string url;
        internal ListItemRequestBuilder(GraphServiceClient client, string url) { this.client = client; this.url = url; }

        public EntityRequest<ListItem> Request() => new EntityRequest<ListItem>(client, url);
        public FieldsRequestBuilder Fields => new FieldsRequestBuilder(client, url + "/fields");
    }

    public class FieldsRequestBuilder
    {
        readonly GraphServiceClient client; readonly string url;
        internal FieldsRequestBuilder(GraphServiceClient client, string url) { this.client = client; this.url = url; }

        public EntityRequest<FieldValueSet> Request() => new EntityRequest<FieldValueSet>(client, url);
    }

    /// <summary>The URL and OData query options of one call; empty options are left out.</summary>
    public abstract class BaseRequest
    {
        protected readonly GraphServiceClient Client;
        readonly string url;
        readonly List<string> query = new List<string>();

        protected BaseRequest(GraphServiceClient client, string url) { Client = client; this.url = url; }

        protected void AddQuery(string name, string value)
        {
            if (!string.IsNullOrEmpty(value)) query.Add(name + "=" + Uri.EscapeDataString(value));
        }

        protected string RequestUrl => query.Count == 0 ? url : url + "?" + string.Join("&", query);
    }

    public class EntityRequest<T> : BaseRequest
    {
        internal EntityRequest(GraphServiceClient client, string url) : base(client, url) { }

        public EntityRequest<T> Select(string value) { AddQuery("$select", value); return this; }
        public EntityRequest<T> Expand(string value) { AddQuery("$expand", value); return this; }
        public Task<T> GetAsync() => Client.SendAsync<T>(HttpMethod.Get, RequestUrl, null);
        public Task<T> UpdateAsync(T value) => Client.SendAsync<T>(new HttpMethod("PATCH"), RequestUrl, value);
    }

    /// <summary>One page of a collection as Graph returns it: the values and the next page's link.</summary>
    class Page<T>
    {
        [JsonProperty("value")] public List<T> Value = new List<T>();
        [JsonProperty("@odata.nextLink")] public string NextLink;
    }

    public class ListsCollectionRequest : BaseRequest
    {
        internal ListsCollectionRequest(GraphServiceClient client, string url) : base(client, url) { }

        public ListsCollectionRequest Filter(string value) { AddQuery("$filter", value); return this; }
        public ListsCollectionRequest Select(string value) { AddQuery("$select", value); return this; }
        public ListsCollectionRequest Expand(string value) { AddQuery("$expand", value); return this; }
        public ListsCollectionRequest Top(int value) { AddQuery("$top", value.ToString()); return this; }

        /// <summary>
        /// Only the first page of lists comes back, because the next page's link in the response is
        /// dropped. The library's lists request instead returns a page whose NextPageRequest leads
        /// on to the remaining lists.
        /// </summary>
        public async Task<List<List>> GetAsync() =>
            (await Client.SendAsync<Page<List>>(HttpMethod.Get, RequestUrl, null).ConfigureAwait(false)).Value;
    }

    public interface IListItemsCollectionRequest
    {
        IListItemsCollectionRequest Select(string value);
        IListItemsCollectionRequest Expand(string value);
        IListItemsCollectionRequest Filter(string value);
        IListItemsCollectionRequest OrderBy(string value);
        IListItemsCollectionRequest Top(int value);
        Task<IListItemsCollectionPage> GetAsync();
        Task<ListItem> AddAsync(ListItem item);
    }

    public interface IListItemsCollectionPage : IList<ListItem>
    {
        /// <summary>The request for the next page, or null on the last page.</summary>
        IListItemsCollectionRequest NextPageRequest { get; }
    }

    class ListItemsCollectionPage : List<ListItem>, IListItemsCollectionPage
    {
        public IListItemsCollectionRequest NextPageRequest { get; set; }
    }

    class ListItemsCollectionRequest : BaseRequest, IListItemsCollectionRequest
    {
        internal ListItemsCollectionRequest(GraphServiceClient client, string url) : base(client, url) { }

        public IListItemsCollectionRequest Select(string value) { AddQuery("$select", value); return this; }
        public IListItemsCollectionRequest Expand(string value) { AddQuery("$expand", value); return this; }
        public IListItemsCollectionRequest Filter(string value) { AddQuery("$filter", value); return this; }
        public IListItemsCollectionRequest OrderBy(string value) { AddQuery("$orderby", value); return this; }
        public IListItemsCollectionRequest Top(int value) { AddQuery("$top", value.ToString()); return this; }

        public async Task<IListItemsCollectionPage> GetAsync()
        {
            Page<ListItem> page = await Client.SendAsync<Page<ListItem>>(HttpMethod.Get, RequestUrl, null).ConfigureAwait(false);
            var result = new ListItemsCollectionPage();
            result.AddRange(page.Value);
            if (page.NextLink != null) result.NextPageRequest = new ListItemsCollectionRequest(Client, page.NextLink);
            return result;
        }

        public Task<ListItem> AddAsync(ListItem item) => Client.SendAsync<ListItem>(HttpMethod.Post, RequestUrl, item);
    }
}
