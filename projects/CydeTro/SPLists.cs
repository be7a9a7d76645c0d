using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml;

namespace CydeTro.SPLists
{
    /// <summary>The lists web service (lists.asmx) of the site that holds the discounts list: its GetListItems call.</summary>
    [ServiceContract(Namespace = "http://schemas.microsoft.com/sharepoint/soap/", ConfigurationName = "SPLists.ListsSoap")]
    public interface ListsSoap
    {
        [OperationContract(Action = "http://schemas.microsoft.com/sharepoint/soap/GetListItems")]
        [XmlSerializerFormat]
        [return: MessageParameter(Name = "GetListItemsResult")]
        XmlElement GetListItems(string listName, string viewName, XmlElement query, XmlElement viewFields, string rowLimit, XmlElement queryOptions, string webID);
    }

    /// <summary>The client of the lists web service at the address given.</summary>
    public class ListsSoapClient : ClientBase<ListsSoap>, ListsSoap
    {
        public ListsSoapClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public XmlElement GetListItems(string listName, string viewName, XmlElement query, XmlElement viewFields, string rowLimit, XmlElement queryOptions, string webID)
        {
            return Channel.GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webID);
        }
    }
}
