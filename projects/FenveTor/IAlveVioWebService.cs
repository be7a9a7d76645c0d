/*
 * Declares the HTTP contract of a WCF web service. Each of the nine business operations is reached
 * by POST at a path equal to its method name, takes one parameter object and returns a response
 * object. One GET operation answers a liveness check. Clients build their URLs and bodies from
 * these attributes, so the attributes fix the wire format.
 */
using System;
using System.Runtime.Serialization.Json;
using System.ServiceModel;
using System.ServiceModel.Web;

namespace FenveTor {
	/// <summary>
	/// Defines the Contract for the WebService
	/// </summary>
    [ServiceContract(Namespace = "http://vendor.example/contract")]
    public interface IAlveVioWebService {
        /// <summary>
        /// With the wrapped body style, the request body carries the argument under the member name
        /// "param" and the result under a name built from the operation, so renaming a parameter or
        /// method changes what clients must send and read.
        /// </summary>
        [OperationContract]
        [WebInvoke(UriTemplate = "GetDeliveryZones",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        GetDeliveryZoneResponse GetDeliveryZones(GetDeliveryZoneInputParam param);

        [OperationContract]
        [WebInvoke(UriTemplate = "SetLastUpdateCheck",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        SetLastUpdateCheckResponse SetLastUpdateCheck(LastUpdateCheckInputParam param);

        /// <summary>
        /// Reuses SetLastUpdateCheckResponse, so any change to that type alters the replies of both
        /// this operation and SetLastUpdateCheck.
        /// </summary>
        [OperationContract]
        [WebInvoke(UriTemplate = "SetConfirmedDeliveryDate",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        SetLastUpdateCheckResponse SetConfirmedDeliveryDate(SetConfirmedDeliveryDateParameters param);

        [OperationContract]
        [WebInvoke(UriTemplate = "GetQuoteTasksForUser",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        GetQuoteTasksForUserResponse GetQuoteTasksForUser(GetQuoteTasksForUserParameters param);

        [OperationContract]
        [WebInvoke(UriTemplate = "GetClientPrepayStatus",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        GetClientPrepayStatusResponse GetClientPrepayStatus(GetClientPrepayStatusParameters param);

        [OperationContract]
        [WebInvoke(UriTemplate = "GetWorkflow",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        GetWorkflowResponse GetWorkflow(GetWorkflowParameters param);

        [OperationContract]
        [WebInvoke(UriTemplate = "UpdateWFTriggers",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        UpdateWFTriggersResponse UpdateWFTriggers(UpdateWFTriggersParameters param);

        [OperationContract]
        [WebInvoke(UriTemplate = "InsertIntoProcessQueue",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        InsertIntoProcessQueueResponse InsertIntoProcessQueue(InsertIntoProcessQueueParameters param);

        [OperationContract]
        [WebInvoke(UriTemplate = "DeleteProcessQueue",
            Method = "POST",
            BodyStyle = WebMessageBodyStyle.Wrapped)]
        DeleteProcessQueueResponse DeleteProcessQueue(DeleteProcessQueueParameters param);

        #region ECP Test Methods

        /// <summary>
        /// The only GET operation; it takes no body or parameters, and the template's trailing
        /// slash is part of the path clients call.
        /// </summary>
        [OperationContract]
        [WebGet(UriTemplate = "IsAlive/")]
        bool IsAlive();

        #endregion
    }
}
