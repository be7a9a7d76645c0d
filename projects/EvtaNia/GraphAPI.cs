/*
 * Wraps a Microsoft Graph client for reading and writing SharePoint sites, lists and list items.
 * The constructor builds the client around an authentication provider made from a client ID and
 * secret, and every call goes through that one client. A caller resolves a site, then a list in it
 * by title, then reads, adds or updates items using the returned site and list IDs. Item queries
 * are paged: the public GetListItems follows next-page links with a pause between pages, and each
 * page request goes through a private helper that retries only on timeouts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Web;
using System.Threading.Tasks;
using System.Windows;
using System.Security.Cryptography;



using Microsoft.Graph;

namespace EvtaNia
{
    class GraphAPI
    {

        /// <summary>
        /// TimeoutBetweenRequests paces paging and TimeoutOnError is the wait before retrying a
        /// timed-out page request, both in milliseconds; MaxRetries counts every attempt, the first
        /// included.
        /// </summary>
        const int TimeoutBetweenRequests = 250;
        const int TimeoutOnError = 30000;
        const int MaxRetries = 3;


        Microsoft.Graph.GraphServiceClient Client;



        public GraphAPI(string ClientID, string ClientSecret)
        {
            MilenixAuthorizationProvider pr = new MilenixAuthorizationProvider(ClientID, ClientSecret);

            // Null is passed for the HTTP provider; each outgoing request is handed to the
            // provider for its authorization header.
            Client = new GraphServiceClient(pr, null);

        }

        public async Task<Microsoft.Graph.Site> GetSite(string relativePath, string hostName= "kolbekolbe.sharepoint.com")
        {
            Microsoft.Graph.Site oSite =
                await Client.Sites
                .GetByPath(relativePath,hostName)
                .Request()
                .GetAsync();
            return oSite;

        }

        public async Task<Microsoft.Graph.List> GetListByTitle(string SiteId, string ListTitle)
        {

            // Single quotes in the title are doubled to stay valid inside the OData string
            // literal, and a null title becomes an empty string, so Team's Tasks gives the filter
            // DisplayName eq 'Team''s Tasks'. Columns and content types are expanded so the caller
            // also gets the list schema, and null comes back when no list matches.
            return (await Client.Sites[SiteId].Lists.Request().Filter(string.Format("DisplayName eq '{0}'",(ListTitle ?? "").Replace("'", "''"))).Select("id,columns,contenttypes,DisplayName").Expand("columns,contenttypes").Top(1).GetAsync()).FirstOrDefault();
        }

        public async Task<Microsoft.Graph.ListItem> GetListItem(string SiteId, string ListId, string ItemId, string selectExpression, string expandExpression) {

            return await Client.Sites[SiteId].Lists[ListId].Items[ItemId].Request().Select(selectExpression).Expand(expandExpression).GetAsync();
        }

        public async Task<List<Microsoft.Graph.ListItem>> GetListItems(string SiteId, string ListId, string selectExpression, string expandExpression, string filterExpression, string orderByExpression, int TopN) {

            List<Microsoft.Graph.ListItem> retVal = new List<ListItem>();

            IListItemsCollectionPage colPage =
                await GetListItems(Client.Sites[SiteId].Lists[ListId].Items.Request()
                .Select(selectExpression)
                .Expand(expandExpression)
                .Filter(filterExpression)
                .OrderBy(orderByExpression)
                .Top(TopN));

            // Each pass adds a full page and returns early once TopN items are gathered; the last
            // page, which has no next link, is added after the loop. Because Top also sets the
            // page size, a first page of TopN items that has a next link already reaches the
            // limit.
            while (colPage.NextPageRequest != null)
            {
                retVal.AddRange(colPage.ToArray());
                if (retVal.Count >= TopN) { return retVal; }
                
                Thread.Sleep(TimeoutBetweenRequests);
                colPage = await GetListItems(colPage.NextPageRequest);
            }

            retVal.AddRange(colPage.ToArray());
            return retVal;

        }

        /// <summary>
        /// The named-argument form that QuoteHelpDialog calls: no expand, and at most 100 items
        /// unless top says otherwise.
        /// </summary>
        public Task<List<Microsoft.Graph.ListItem>> GetListItems(string SiteId, string ListId, string select = null, string filter = null, string orderBy = null, int top = 100) {
            return GetListItems(SiteId, ListId, select, null, filter, orderBy, top);
        }

        /// <summary>
        /// Retries only when the exception message contains the lowercase text timeout. Attempts 1
        /// and 2 that time out each wait 30 seconds, and a third timeout throws a new exception
        /// reading Request timed out 3 times. Any other error is rethrown at once.
        /// </summary>
        private async Task<IListItemsCollectionPage> GetListItems(IListItemsCollectionRequest request) {
            //retry up to 3 times if there is a listed timeout
            string sErrorMessage;
            int iTryCount = 0;
            IListItemsCollectionPage retVal;
            while (true) {
                try {
                    iTryCount += 1;
                    retVal = await request.GetAsync();
                    break;
                }
                catch (Exception ex) {
                    sErrorMessage = ex.Message;
                    if (sErrorMessage.Contains("timeout")) {
                        if (iTryCount >=MaxRetries) {
                            if (sErrorMessage.Contains("timeout")) {
                                throw new Exception(string.Format("Request timed out {0} times", iTryCount));
                            }
                            else {
                                throw;
                            }

                        }
                        else {
                            Thread.Sleep(TimeoutOnError);
                        }
                    }
                    else {
                        throw;
                    }

                }
                
            }

            return retVal;
        }

        public async Task<Microsoft.Graph.ListItem> AddListItem(string SiteId, string ListId, Microsoft.Graph.ListItem newItem) {

            return await Client.Sites[SiteId].Lists[ListId].Items.Request().AddAsync(newItem);

        }

        public async Task<Microsoft.Graph.FieldValueSet> UpdateListItem(string SiteId, string ListId, string ItemId, Microsoft.Graph.FieldValueSet UpdateFields) {
            // Patches only the item's field values rather than the item itself, and returns the
            // field set the service sends back.
            return await Client.Sites[SiteId].Lists[ListId].Items[ItemId].Fields.Request().UpdateAsync(UpdateFields);
        }

    }


}
