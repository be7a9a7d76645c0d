/*
 * Wraps a SOAP web service for an autoloader as a client class: each server operation is offered
 * as a blocking method and as a Begin/End pair for asynchronous use. Every method builds an object
 * array of its arguments in declared order and hands it, with the operation's name, to the base
 * class's Invoke, BeginInvoke or EndInvoke. The reply comes back as an object array holding the
 * return value at index 0, followed by the ref or out values in the order those parameters are
 * declared. State shared across calls is the endpoint Url, set in the constructor, and the
 * ZALDETIASoapHeaderValue field, which is read and rewritten by every operation marked with the
 * header attribute. Callers set Url and the header field before the first call, and pass each
 * Begin call's IAsyncResult to the matching End method on the same instance.
 */
namespace ZALDETIA.AutoloaderLib.sAutoloader {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="AutoloaderServicesSoap", Namespace="http://tempuri.org/")]
    public partial class AutoloaderServices : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        public ZALDETIASoapHeader ZALDETIASoapHeaderValue;
        /// <summary>
        /// Sets only the endpoint address; timeout, credentials and other transport settings keep
        /// the base class defaults, and the header field starts as null.
        /// </summary>
        public AutoloaderServices() {
            // The address is a fixed default. A caller that targets another server assigns Url
            // after construction and before the first call, because each request reads Url when it
            // is sent.
            this.Url = "http://localhost/EagleWebServices/AutoloaderServices.asmx";
        }

        /// <summary>
        /// Takes no arguments, so an empty array is passed. The reply's only element is the boolean
        /// return value.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IsLoggedInRemotely", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public bool IsLoggedInRemotely() {
            // ZALDETIASoapHeaderValue is written into this request. Because the header is InOut,
            // the field can be replaced by the header the server returns. If the field is null, no
            // header element is sent. Calls on one instance share this field, so concurrent Begin
            // calls overwrite each other's returned header.
            object[] results = this.Invoke("IsLoggedInRemotely", new object[0]);
            // Index 0 of the reply always holds the operation's return value; here it is unboxed
            // to bool.
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginIsLoggedInRemotely(System.AsyncCallback callback, object asyncState) {
            // Returns as soon as the request is started. The callback runs when the call
            // completes, and asyncState is handed back through IAsyncResult.AsyncState.
            // BeginInvoke finds the operation by this name string, so the SOAP and header
            // attributes on the blocking method apply to the asynchronous path as well.
            return this.BeginInvoke("IsLoggedInRemotely", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public bool EndIsLoggedInRemotely(System.IAsyncResult asyncResult) {
            // EndInvoke waits if the call has not finished yet. It rethrows any SOAP fault or
            // transport error from the call, so failures show up here rather than in Begin.
            object[] results = this.EndInvoke(asyncResult);
            // Same unboxing as the blocking version, because the reply layout doesn't depend on
            // how the call was started.
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetServerManifest(ref string serverManifest) {
            // The ref string's current value is serialized into the request as well, so whatever
            // the caller holds in serverManifest is sent to the server before it is replaced.
            object[] results = this.Invoke("GetServerManifest", new object[] {
                        serverManifest});
            // Index 1 is the first ref parameter's returned value, since index 0 is reserved for
            // the return value.
            serverManifest = ((string)(results[1]));
            // serverManifest is reassigned before this status is returned, so the caller's
            // variable changes whatever code the server reports.
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetServerManifest(string serverManifest, System.AsyncCallback callback, object asyncState) {
            // The asynchronous form takes serverManifest by value, because a ref cannot be written
            // back after Begin returns. The updated value is delivered as an out parameter of
            // EndGetServerManifest.
            return this.BeginInvoke("GetServerManifest", new object[] {
                        serverManifest}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetServerManifest(System.IAsyncResult asyncResult, out string serverManifest) {
            // Blocks until the call started by BeginGetServerManifest completes, and throws if
            // that call failed.
            object[] results = this.EndInvoke(asyncResult);
            // Index 1 is the same slot the blocking method reads, since both paths share one reply
            // layout.
            serverManifest = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetUserSecurity", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetUserSecurity(ref string userSecurity, System.Guid UserID) {
            // Array order must follow the declared parameter order, userSecurity then UserID,
            // because the values are matched to the operation's parameters by position.
            object[] results = this.Invoke("GetUserSecurity", new object[] {
                        userSecurity,
                        UserID});
            // Only userSecurity is ref, so the reply has two entries: status at 0 and userSecurity
            // at 1. UserID is sent but not echoed back.
            userSecurity = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetUserSecurity(string userSecurity, System.Guid UserID, System.AsyncCallback callback, object asyncState) {
            // userSecurity is passed by value here; its updated value comes out of
            // EndGetUserSecurity.
            return this.BeginInvoke("GetUserSecurity", new object[] {
                        userSecurity,
                        UserID}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetUserSecurity(System.IAsyncResult asyncResult, out string userSecurity) {
            // Throws any fault or transport error from the call before the out value is assigned.
            object[] results = this.EndInvoke(asyncResult);
            // Same slot as the blocking method: the single returned value sits at index 1.
            userSecurity = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerConfiguratorManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetServerConfiguratorManifest(ref string manifest, ref string configuratorPath, ref System.Guid configuratorVersionID, string configuratorID, int configuratorVersion, int pkVersion) {
            // Sends six values in declared order. The first three are ref and are both sent and
            // replaced; the last three are inputs only.
            object[] results = this.Invoke("GetServerConfiguratorManifest", new object[] {
                        manifest,
                        configuratorPath,
                        configuratorVersionID,
                        configuratorID,
                        configuratorVersion,
                        pkVersion});
            // The reply's ref slots follow ref parameter order: manifest 1, configuratorPath 2,
            // configuratorVersionID 3. The by-value configuratorID, configuratorVersion and
            // pkVersion get no slot.
            manifest = ((string)(results[1]));
            configuratorPath = ((string)(results[2]));
            // A Guid is a value type, so it is unboxed here rather than reference-cast.
            configuratorVersionID = ((System.Guid)(results[3]));
            // All three ref values are assigned before the status is returned, so they change even
            // when the code reports a failure.
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetServerConfiguratorManifest(string manifest, string configuratorPath, System.Guid configuratorVersionID, string configuratorID, int configuratorVersion, int pkVersion, System.AsyncCallback callback, object asyncState) {
            // The three ref values of the blocking method become plain inputs here; their updated
            // values come from EndGetServerConfiguratorManifest.
            return this.BeginInvoke("GetServerConfiguratorManifest", new object[] {
                        manifest,
                        configuratorPath,
                        configuratorVersionID,
                        configuratorID,
                        configuratorVersion,
                        pkVersion}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetServerConfiguratorManifest(System.IAsyncResult asyncResult, out string manifest, out string configuratorPath, out System.Guid configuratorVersionID) {
            // Blocks until the call finishes and throws if it failed, before any out value is
            // assigned.
            object[] results = this.EndInvoke(asyncResult);
            // Slots 1 to 3 match the blocking method's layout, so the two paths give identical out
            // values for the same reply.
            manifest = ((string)(results[1]));
            configuratorPath = ((string)(results[2]));
            configuratorVersionID = ((System.Guid)(results[3]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerPKManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetServerPKManifest(ref string serverPKManifest, int configuratorVersion, string configuratorID, int pkVersion) {
            // The input order here is configuratorVersion then configuratorID, unlike
            // GetServerConfiguratorManifest, where configuratorID comes first; the array follows
            // this method's own declared order.
            object[] results = this.Invoke("GetServerPKManifest", new object[] {
                        serverPKManifest,
                        configuratorVersion,
                        configuratorID,
                        pkVersion});
            // Only serverPKManifest is ref, so it occupies index 1. The three inputs are not
            // returned.
            serverPKManifest = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetServerPKManifest(string serverPKManifest, int configuratorVersion, string configuratorID, int pkVersion, System.AsyncCallback callback, object asyncState) {
            // serverPKManifest is sent by value; EndGetServerPKManifest returns the server's copy.
            return this.BeginInvoke("GetServerPKManifest", new object[] {
                        serverPKManifest,
                        configuratorVersion,
                        configuratorID,
                        pkVersion}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetServerPKManifest(System.IAsyncResult asyncResult, out string serverPKManifest) {
            // Throws any error from the call started by BeginGetServerPKManifest.
            object[] results = this.EndInvoke(asyncResult);
            serverPKManifest = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerZippedPKManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetServerZippedPKManifest(ref string serverPKManifest, int configuratorVersion, string configuratorID, int pkVersion) {
            // Has the same parameters as GetServerPKManifest and differs only in the operation
            // name sent to the server; the result is still carried in a string.
            object[] results = this.Invoke("GetServerZippedPKManifest", new object[] {
                        serverPKManifest,
                        configuratorVersion,
                        configuratorID,
                        pkVersion});
            // The reply string is assigned as received; no decompression or decoding happens here.
            serverPKManifest = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetServerZippedPKManifest(string serverPKManifest, int configuratorVersion, string configuratorID, int pkVersion, System.AsyncCallback callback, object asyncState) {
            // serverPKManifest is sent by value; its returned value comes from
            // EndGetServerZippedPKManifest.
            return this.BeginInvoke("GetServerZippedPKManifest", new object[] {
                        serverPKManifest,
                        configuratorVersion,
                        configuratorID,
                        pkVersion}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetServerZippedPKManifest(System.IAsyncResult asyncResult, out string serverPKManifest) {
            // Waits for the reply and rethrows any failure from the call.
            object[] results = this.EndInvoke(asyncResult);
            serverPKManifest = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetCurrentConfiguratorVersion", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetCurrentConfiguratorVersion(ref int configuratorVersion, ref string workingPath, System.Guid configuratorID, System.Guid UserID) {
            // Here configuratorID is a Guid, while the manifest operations above take it as a
            // string, so a caller moving between them must convert the value itself.
            object[] results = this.Invoke("GetCurrentConfiguratorVersion", new object[] {
                        configuratorVersion,
                        workingPath,
                        configuratorID,
                        UserID});
            // Two ref parameters come back in declared order: configuratorVersion at 1 and
            // workingPath at 2. The Guid inputs take no slot.
            configuratorVersion = ((int)(results[1]));
            workingPath = ((string)(results[2]));
            // Both ref values are assigned before this status is returned.
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetCurrentConfiguratorVersion(int configuratorVersion, string workingPath, System.Guid configuratorID, System.Guid UserID, System.AsyncCallback callback, object asyncState) {
            // configuratorVersion and workingPath are sent as plain inputs; their updated values
            // come from EndGetCurrentConfiguratorVersion.
            return this.BeginInvoke("GetCurrentConfiguratorVersion", new object[] {
                        configuratorVersion,
                        workingPath,
                        configuratorID,
                        UserID}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetCurrentConfiguratorVersion(System.IAsyncResult asyncResult, out int configuratorVersion, out string workingPath) {
            // Throws any failure from the call before the out parameters are set.
            object[] results = this.EndInvoke(asyncResult);
            // Indices 1 and 2 mirror the blocking method: an int, then a string.
            configuratorVersion = ((int)(results[1]));
            workingPath = ((string)(results[2]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetCurrentPKVersion", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetCurrentPKVersion(ref int pkVersion, System.Guid configuratorID, System.Guid UserID, bool CheckTestPK) {
            // CheckTestPK is serialized as a boolean element after the two Guids, and pkVersion is
            // the only value that comes back.
            object[] results = this.Invoke("GetCurrentPKVersion", new object[] {
                        pkVersion,
                        configuratorID,
                        UserID,
                        CheckTestPK});
            // pkVersion is the first and only ref parameter, so it sits at index 1.
            pkVersion = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetCurrentPKVersion(int pkVersion, System.Guid configuratorID, System.Guid UserID, bool CheckTestPK, System.AsyncCallback callback, object asyncState) {
            // pkVersion is sent by value; EndGetCurrentPKVersion returns the server's value as
            // out.
            return this.BeginInvoke("GetCurrentPKVersion", new object[] {
                        pkVersion,
                        configuratorID,
                        UserID,
                        CheckTestPK}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetCurrentPKVersion(System.IAsyncResult asyncResult, out int pkVersion) {
            // Waits for completion and rethrows any error from the call.
            object[] results = this.EndInvoke(asyncResult);
            pkVersion = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetPKVersion", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetPKVersion(ref System.Guid configuratorID, ref string workingPath, ref int configuratorVersion, ref int pkVersion, System.Guid versionID, ref int LocalDataAccessType, ref int PKType) {
            // Sends seven values. versionID is the only by-value one among them; the other six are
            // ref and are all replaced from the reply.
            object[] results = this.Invoke("GetPKVersion", new object[] {
                        configuratorID,
                        workingPath,
                        configuratorVersion,
                        pkVersion,
                        versionID,
                        LocalDataAccessType,
                        PKType});
            // Ref slots follow declared ref order, skipping versionID. For example,
            // LocalDataAccessType is the sixth declared parameter but lands at index 5, because
            // versionID, the fifth, takes no slot.
            configuratorID = ((System.Guid)(results[1]));
            workingPath = ((string)(results[2]));
            configuratorVersion = ((int)(results[3]));
            pkVersion = ((int)(results[4]));
            // Worked from the rule above: configuratorID 1, workingPath 2, configuratorVersion 3,
            // pkVersion 4, LocalDataAccessType 5 and PKType 6, so the reply has seven entries.
            LocalDataAccessType = ((int)(results[5]));
            PKType = ((int)(results[6]));
            // Every ref value is reassigned before the status is returned, whatever code the
            // server sends.
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetPKVersion(System.Guid configuratorID, string workingPath, int configuratorVersion, int pkVersion, System.Guid versionID, int LocalDataAccessType, int PKType, System.AsyncCallback callback, object asyncState) {
            // All seven values are passed by value in the same order as the blocking call.
            return this.BeginInvoke("GetPKVersion", new object[] {
                        configuratorID,
                        workingPath,
                        configuratorVersion,
                        pkVersion,
                        versionID,
                        LocalDataAccessType,
                        PKType}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetPKVersion(System.IAsyncResult asyncResult, out System.Guid configuratorID, out string workingPath, out int configuratorVersion, out int pkVersion, out int LocalDataAccessType, out int PKType) {
            // Blocks for the reply and throws on failure before assigning the six out values.
            object[] results = this.EndInvoke(asyncResult);
            // The out slots use the same numbering as the blocking method: 1 through 6 in declared
            // out order.
            configuratorID = ((System.Guid)(results[1]));
            workingPath = ((string)(results[2]));
            configuratorVersion = ((int)(results[3]));
            pkVersion = ((int)(results[4]));
            LocalDataAccessType = ((int)(results[5]));
            PKType = ((int)(results[6]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetVersionID", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetVersionID(ref System.Guid versionID, ref string workingPath, System.Guid configuratorID, int configuratorVersion, int pkVersion, ref int LocalDataAccessType, ref int PKType) {
            // Has the reverse shape of GetPKVersion: versionID and workingPath are ref,
            // configuratorID, configuratorVersion and pkVersion are by-value inputs, and
            // LocalDataAccessType and PKType are ref again.
            object[] results = this.Invoke("GetVersionID", new object[] {
                        versionID,
                        workingPath,
                        configuratorID,
                        configuratorVersion,
                        pkVersion,
                        LocalDataAccessType,
                        PKType});
            // The reply has five entries. LocalDataAccessType is at 3 and PKType at 4 because the
            // three by-value parameters between workingPath and them take no slots.
            versionID = ((System.Guid)(results[1]));
            workingPath = ((string)(results[2]));
            LocalDataAccessType = ((int)(results[3]));
            PKType = ((int)(results[4]));
            // The four ref values are written before this status is returned.
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetVersionID(System.Guid versionID, string workingPath, System.Guid configuratorID, int configuratorVersion, int pkVersion, int LocalDataAccessType, int PKType, System.AsyncCallback callback, object asyncState) {
            // Every value, including the ones that are ref in the blocking method, is sent by
            // value here.
            return this.BeginInvoke("GetVersionID", new object[] {
                        versionID,
                        workingPath,
                        configuratorID,
                        configuratorVersion,
                        pkVersion,
                        LocalDataAccessType,
                        PKType}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetVersionID(System.IAsyncResult asyncResult, out System.Guid versionID, out string workingPath, out int LocalDataAccessType, out int PKType) {
            // Throws any fault from the call before the four out values are set.
            object[] results = this.EndInvoke(asyncResult);
            // Slots 1 to 4 match the blocking method: Guid, string, int, int.
            versionID = ((System.Guid)(results[1]));
            workingPath = ((string)(results[2]));
            LocalDataAccessType = ((int)(results[3]));
            PKType = ((int)(results[4]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetCurrentBraberenDBVersion", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetCurrentBraberenDBVersion(ref int dbVersion) {
            // dbVersion's incoming value is sent as part of the request, and the server's value
            // replaces it.
            object[] results = this.Invoke("GetCurrentBraberenDBVersion", new object[] {
                        dbVersion});
            // The only ref parameter sits at index 1.
            dbVersion = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetCurrentBraberenDBVersion(int dbVersion, System.AsyncCallback callback, object asyncState) {
            // dbVersion is sent by value; EndGetCurrentBraberenDBVersion returns the server's
            // value.
            return this.BeginInvoke("GetCurrentBraberenDBVersion", new object[] {
                        dbVersion}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetCurrentBraberenDBVersion(System.IAsyncResult asyncResult, out int dbVersion) {
            // Rethrows any failure from the asynchronous call.
            object[] results = this.EndInvoke(asyncResult);
            dbVersion = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetCurrentReportingDBVersion", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetCurrentReportingDBVersion(ref int dbVersion) {
            // This has the same shape as GetCurrentBraberenDBVersion: one int round-trips at
            // index 1.
            object[] results = this.Invoke("GetCurrentReportingDBVersion", new object[] {
                        dbVersion});
            dbVersion = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetCurrentReportingDBVersion(int dbVersion, System.AsyncCallback callback, object asyncState) {
            // dbVersion is passed by value; the server's value comes out of
            // EndGetCurrentReportingDBVersion.
            return this.BeginInvoke("GetCurrentReportingDBVersion", new object[] {
                        dbVersion}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetCurrentReportingDBVersion(System.IAsyncResult asyncResult, out int dbVersion) {
            // Blocks until the call completes and throws if it failed.
            object[] results = this.EndInvoke(asyncResult);
            dbVersion = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAutoloaderFileSize", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ReturnCodes GetAutoloaderFileSize(ref int size, string filename) {
            // This method carries no SoapHeader attribute, so ZALDETIASoapHeaderValue is neither
            // sent nor updated. The same holds for GetAutoloaderFileChunk,
            // GetListOfAutoloaderFiles, IsAlive, AreFilesExist, IsFileExist and FilesCount.
            object[] results = this.Invoke("GetAutoloaderFileSize", new object[] {
                        size,
                        filename});
            // size is returned as an int, so values above 2,147,483,647 cannot be represented
            // here. GetDotNetFrameworkVersion, by contrast, reports its fileSize as a long.
            size = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAutoloaderFileSize(int size, string filename, System.AsyncCallback callback, object asyncState) {
            // size is sent by value; EndGetAutoloaderFileSize delivers the returned size.
            return this.BeginInvoke("GetAutoloaderFileSize", new object[] {
                        size,
                        filename}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetAutoloaderFileSize(System.IAsyncResult asyncResult, out int size) {
            // Rethrows any error from the call before size is assigned.
            object[] results = this.EndInvoke(asyncResult);
            size = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetPKSize", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetPKSize(ref int size, string filename) {
            // Same parameters and reply layout as GetAutoloaderFileSize, but this operation
            // carries and updates ZALDETIASoapHeaderValue.
            object[] results = this.Invoke("GetPKSize", new object[] {
                        size,
                        filename});
            // size sits at index 1, after the status.
            size = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetPKSize(int size, string filename, System.AsyncCallback callback, object asyncState) {
            // size is passed by value; the server's value comes back through EndGetPKSize.
            return this.BeginInvoke("GetPKSize", new object[] {
                        size,
                        filename}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetPKSize(System.IAsyncResult asyncResult, out int size) {
            // Waits for the reply and throws on failure.
            object[] results = this.EndInvoke(asyncResult);
            size = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFileSize", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetFileSize(ref int size, string filename) {
            // Same shape as GetPKSize under a different operation name, with the header attached.
            object[] results = this.Invoke("GetFileSize", new object[] {
                        size,
                        filename});
            // The single ref value, size, sits at index 1.
            size = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetFileSize(int size, string filename, System.AsyncCallback callback, object asyncState) {
            // size is sent by value; EndGetFileSize returns the updated value.
            return this.BeginInvoke("GetFileSize", new object[] {
                        size,
                        filename}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetFileSize(System.IAsyncResult asyncResult, out int size) {
            // Throws any failure from the call started by BeginGetFileSize.
            object[] results = this.EndInvoke(asyncResult);
            size = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetTotalFileChunk", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetTotalFileChunk(ref int totalChunk, string filename) {
            // The server's count replaces totalChunk at index 1; the value the caller held is sent
            // first.
            object[] results = this.Invoke("GetTotalFileChunk", new object[] {
                        totalChunk,
                        filename});
            totalChunk = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetTotalFileChunk(int totalChunk, string filename, System.AsyncCallback callback, object asyncState) {
            // totalChunk is passed by value; EndGetTotalFileChunk returns the count as out.
            return this.BeginInvoke("GetTotalFileChunk", new object[] {
                        totalChunk,
                        filename}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetTotalFileChunk(System.IAsyncResult asyncResult, out int totalChunk) {
            // Blocks until completion and rethrows any error.
            object[] results = this.EndInvoke(asyncResult);
            totalChunk = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFile", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public string GetFile(string fileName) {
            // Returns no status code. The string at index 0 is the only output, so a failure can
            // surface only as an exception from Invoke or as whatever string the server sends.
            object[] results = this.Invoke("GetFile", new object[] {
                        fileName});
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetFile(string fileName, System.AsyncCallback callback, object asyncState) {
            // Only the file name is sent; EndGetFile returns the string.
            return this.BeginInvoke("GetFile", new object[] {
                        fileName}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndGetFile(System.IAsyncResult asyncResult) {
            // Throws any fault or transport error raised during the call.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAutoloaderFileChunk", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetAutoloaderFileChunk(string fileName, int offset, int length) {
            // The caller picks each offset and length. This class keeps no read position between
            // calls, so a download loop must advance offset itself.
            object[] results = this.Invoke("GetAutoloaderFileChunk", new object[] {
                        fileName,
                        offset,
                        length});
            // The chunk string at index 0 is returned without any decoding.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAutoloaderFileChunk(string fileName, int offset, int length, System.AsyncCallback callback, object asyncState) {
            // Sends the same three values as the blocking call; the chunk comes from
            // EndGetAutoloaderFileChunk.
            return this.BeginInvoke("GetAutoloaderFileChunk", new object[] {
                        fileName,
                        offset,
                        length}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndGetAutoloaderFileChunk(System.IAsyncResult asyncResult) {
            // Waits for the chunk and rethrows any error from the call.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFileChunk", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public string GetFileChunk(string fileName, int offset, int length) {
            // This has the same arguments as GetAutoloaderFileChunk, but it carries
            // ZALDETIASoapHeaderValue. The chunk comes back as a string and is passed to the caller
            // unchanged.
            object[] results = this.Invoke("GetFileChunk", new object[] {
                        fileName,
                        offset,
                        length});
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetFileChunk(string fileName, int offset, int length, System.AsyncCallback callback, object asyncState) {
            // The header attribute on GetFileChunk also covers this path, because the operation is
            // looked up by name.
            return this.BeginInvoke("GetFileChunk", new object[] {
                        fileName,
                        offset,
                        length}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndGetFileChunk(System.IAsyncResult asyncResult) {
            // Rethrows any failure before the chunk string is returned.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFileChunkNZip", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public string GetFileChunkNZip(string fileName) {
            // Sends only the file name: no offset, length or index goes with the request.
            object[] results = this.Invoke("GetFileChunkNZip", new object[] {
                        fileName});
            // The string at index 0 is passed back unchanged; nothing here unzips it.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetFileChunkNZip(string fileName, System.AsyncCallback callback, object asyncState) {
            // Only fileName is sent; EndGetFileChunkNZip returns the result.
            return this.BeginInvoke("GetFileChunkNZip", new object[] {
                        fileName}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndGetFileChunkNZip(System.IAsyncResult asyncResult) {
            // Blocks for the reply and throws on failure.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFileChunkNCompress", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public string GetFileChunkNCompress(string fileName, int index) {
            // Selects a chunk by an int index rather than a byte offset and length; the index is
            // sent after the file name.
            object[] results = this.Invoke("GetFileChunkNCompress", new object[] {
                        fileName,
                        index});
            // The returned string is handed to the caller as received; no decompression is done
            // here.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetFileChunkNCompress(string fileName, int index, System.AsyncCallback callback, object asyncState) {
            // The file name and index go in the same order as the blocking call.
            return this.BeginInvoke("GetFileChunkNCompress", new object[] {
                        fileName,
                        index}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndGetFileChunkNCompress(System.IAsyncResult asyncResult) {
            // Rethrows any error from the asynchronous call.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AddMachineInfo", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes AddMachineInfo(System.Guid userID, System.Guid machineID, string machineName, string machineInfo) {
            // All four arguments are by-value inputs, so the reply holds only the status at index
            // 0.
            object[] results = this.Invoke("AddMachineInfo", new object[] {
                        userID,
                        machineID,
                        machineName,
                        machineInfo});
            // The status is the only feedback on whether the server accepted the record.
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAddMachineInfo(System.Guid userID, System.Guid machineID, string machineName, string machineInfo, System.AsyncCallback callback, object asyncState) {
            // Takes the same four inputs; EndAddMachineInfo returns the status.
            return this.BeginInvoke("AddMachineInfo", new object[] {
                        userID,
                        machineID,
                        machineName,
                        machineInfo}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndAddMachineInfo(System.IAsyncResult asyncResult) {
            // Throws any failure from the call before the status is read.
            object[] results = this.EndInvoke(asyncResult);
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AddDownloadInfo", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes AddDownloadInfo(System.Guid userID, System.Guid machineID, int autoloaderStatus, float avgTransferRate) {
            // autoloaderStatus is sent as an int and avgTransferRate as a single-precision float;
            // none of the four values is returned.
            object[] results = this.Invoke("AddDownloadInfo", new object[] {
                        userID,
                        machineID,
                        autoloaderStatus,
                        avgTransferRate});
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAddDownloadInfo(System.Guid userID, System.Guid machineID, int autoloaderStatus, float avgTransferRate, System.AsyncCallback callback, object asyncState) {
            // The same four inputs in the same order as the blocking call.
            return this.BeginInvoke("AddDownloadInfo", new object[] {
                        userID,
                        machineID,
                        autoloaderStatus,
                        avgTransferRate}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndAddDownloadInfo(System.IAsyncResult asyncResult) {
            // Waits for completion and rethrows any error.
            object[] results = this.EndInvoke(asyncResult);
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetTotalFileChunk2", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetTotalFileChunk2(ref int totalChunk, string filename, long version) {
            // Like GetTotalFileChunk, with a long version appended after filename; the array order
            // is totalChunk, filename, version.
            object[] results = this.Invoke("GetTotalFileChunk2", new object[] {
                        totalChunk,
                        filename,
                        version});
            // totalChunk is the only ref parameter, so it sits at index 1; filename and version
            // are not returned.
            totalChunk = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetTotalFileChunk2(int totalChunk, string filename, long version, System.AsyncCallback callback, object asyncState) {
            // totalChunk is sent by value; EndGetTotalFileChunk2 returns the count.
            return this.BeginInvoke("GetTotalFileChunk2", new object[] {
                        totalChunk,
                        filename,
                        version}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetTotalFileChunk2(System.IAsyncResult asyncResult, out int totalChunk) {
            // Blocks until the call finishes and throws if it failed.
            object[] results = this.EndInvoke(asyncResult);
            totalChunk = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerConfigurators", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetServerConfigurators(ref string[] data, System.Guid UserID) {
            // The string array the caller holds is serialized into the request along with UserID.
            object[] results = this.Invoke("GetServerConfigurators", new object[] {
                        data,
                        UserID});
            // data is reassigned to the array read from the reply; this code does not write into
            // the array the caller passed in.
            data = ((string[])(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetServerConfigurators(string[] data, System.Guid UserID, System.AsyncCallback callback, object asyncState) {
            // data is passed by value; the server's array comes back through
            // EndGetServerConfigurators.
            return this.BeginInvoke("GetServerConfigurators", new object[] {
                        data,
                        UserID}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetServerConfigurators(System.IAsyncResult asyncResult, out string[] data) {
            // Rethrows any fault from the call before data is assigned.
            object[] results = this.EndInvoke(asyncResult);
            data = ((string[])(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerConfigurator", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetServerConfigurator(ref string[] data, System.Guid configuratorID) {
            // Same layout as GetServerConfigurators, but the second input is a configurator Guid
            // rather than a user Guid.
            object[] results = this.Invoke("GetServerConfigurator", new object[] {
                        data,
                        configuratorID});
            // As with GetServerConfigurators, data is replaced by the array from the reply rather
            // than filled in place.
            data = ((string[])(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetServerConfigurator(string[] data, System.Guid configuratorID, System.AsyncCallback callback, object asyncState) {
            // data is sent by value; EndGetServerConfigurator returns the array.
            return this.BeginInvoke("GetServerConfigurator", new object[] {
                        data,
                        configuratorID}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetServerConfigurator(System.IAsyncResult asyncResult, out string[] data) {
            // Waits for the reply and throws on failure.
            object[] results = this.EndInvoke(asyncResult);
            data = ((string[])(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAuthenticationTicket", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetAuthenticationTicket(ref string ticket) {
            // ticket's current value is sent, and after the call it holds the string the server
            // returned.
            object[] results = this.Invoke("GetAuthenticationTicket", new object[] {
                        ticket});
            // The only ref value sits at index 1.
            ticket = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAuthenticationTicket(string ticket, System.AsyncCallback callback, object asyncState) {
            // ticket is passed by value; the new ticket comes out of EndGetAuthenticationTicket.
            return this.BeginInvoke("GetAuthenticationTicket", new object[] {
                        ticket}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetAuthenticationTicket(System.IAsyncResult asyncResult, out string ticket) {
            // Throws any failure before the out ticket is set.
            object[] results = this.EndInvoke(asyncResult);
            ticket = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetServerManifestForUser", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetServerManifestForUser(ref string xmlApplications, System.Guid userID) {
            // xmlApplications is sent and replaced; userID is an input only and is not echoed
            // back.
            object[] results = this.Invoke("GetServerManifestForUser", new object[] {
                        xmlApplications,
                        userID});
            // The reply string is assigned as received; it is not parsed here even though the
            // parameter name suggests XML.
            xmlApplications = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetServerManifestForUser(string xmlApplications, System.Guid userID, System.AsyncCallback callback, object asyncState) {
            // xmlApplications is sent by value; EndGetServerManifestForUser returns the server's
            // string.
            return this.BeginInvoke("GetServerManifestForUser", new object[] {
                        xmlApplications,
                        userID}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetServerManifestForUser(System.IAsyncResult asyncResult, out string xmlApplications) {
            // Blocks until completion and rethrows any error.
            object[] results = this.EndInvoke(asyncResult);
            xmlApplications = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetApplicationName", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetApplicationName(ref string applicationName, System.Guid applicationID) {
            // applicationName is sent and replaced; applicationID is an input only.
            object[] results = this.Invoke("GetApplicationName", new object[] {
                        applicationName,
                        applicationID});
            // The name sits at index 1, after the status.
            applicationName = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetApplicationName(string applicationName, System.Guid applicationID, System.AsyncCallback callback, object asyncState) {
            // applicationName is passed by value; the result comes back through
            // EndGetApplicationName.
            return this.BeginInvoke("GetApplicationName", new object[] {
                        applicationName,
                        applicationID}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetApplicationName(System.IAsyncResult asyncResult, out string applicationName) {
            // Rethrows any error from the call.
            object[] results = this.EndInvoke(asyncResult);
            applicationName = ((string)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetListOfAutoloaderFiles", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ReturnCodes GetListOfAutoloaderFiles(ref string[] autoloaderFiles) {
            // The caller's array is sent, and the reply's array replaces the reference at index 1.
            object[] results = this.Invoke("GetListOfAutoloaderFiles", new object[] {
                        autoloaderFiles});
            // autoloaderFiles is reassigned to the array read from the reply rather than filled in
            // place.
            autoloaderFiles = ((string[])(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetListOfAutoloaderFiles(string[] autoloaderFiles, System.AsyncCallback callback, object asyncState) {
            // The array is passed by value; EndGetListOfAutoloaderFiles returns the server's list.
            return this.BeginInvoke("GetListOfAutoloaderFiles", new object[] {
                        autoloaderFiles}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetListOfAutoloaderFiles(System.IAsyncResult asyncResult, out string[] autoloaderFiles) {
            // Waits for the reply and throws on failure.
            object[] results = this.EndInvoke(asyncResult);
            autoloaderFiles = ((string[])(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IsAlive", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool IsAlive() {
            // Takes no arguments and sends no header, so it can be called before
            // ZALDETIASoapHeaderValue is set.
            object[] results = this.Invoke("IsAlive", new object[0]);
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginIsAlive(System.AsyncCallback callback, object asyncState) {
            // Starts the no-argument call; EndIsAlive returns the boolean.
            return this.BeginInvoke("IsAlive", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public bool EndIsAlive(System.IAsyncResult asyncResult) {
            // A transport failure is rethrown here rather than reported as false.
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AreFilesExist", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool AreFilesExist(string[] arFiles, bool autoloderFiles) {
            // Gives one boolean for the whole array; the reply doesn't say which names were found.
            // autoloderFiles is sent as a boolean after the array.
            object[] results = this.Invoke("AreFilesExist", new object[] {
                        arFiles,
                        autoloderFiles});
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAreFilesExist(string[] arFiles, bool autoloderFiles, System.AsyncCallback callback, object asyncState) {
            // Sends the array and the flag in the same order as the blocking call.
            return this.BeginInvoke("AreFilesExist", new object[] {
                        arFiles,
                        autoloderFiles}, callback, asyncState);
        }
        
        /// <remarks/>
        public bool EndAreFilesExist(System.IAsyncResult asyncResult) {
            // Rethrows any failure before the boolean is returned.
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IsFileExist", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool IsFileExist(string file, bool autoloderFile) {
            // The single-name form of AreFilesExist: a file name and a flag, with one boolean
            // back.
            object[] results = this.Invoke("IsFileExist", new object[] {
                        file,
                        autoloderFile});
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginIsFileExist(string file, bool autoloderFile, System.AsyncCallback callback, object asyncState) {
            // The same two inputs; EndIsFileExist returns the result.
            return this.BeginInvoke("IsFileExist", new object[] {
                        file,
                        autoloderFile}, callback, asyncState);
        }
        
        /// <remarks/>
        public bool EndIsFileExist(System.IAsyncResult asyncResult) {
            // Blocks until the call completes and throws on error.
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FilesCount", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int FilesCount(string folder) {
            // The count at index 0 is a plain int with no separate status code, so the caller
            // cannot tell a failure code apart from a real count using this value alone.
            object[] results = this.Invoke("FilesCount", new object[] {
                        folder});
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginFilesCount(string folder, System.AsyncCallback callback, object asyncState) {
            // Only the folder name is sent; EndFilesCount returns the count.
            return this.BeginInvoke("FilesCount", new object[] {
                        folder}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndFilesCount(System.IAsyncResult asyncResult) {
            // Throws any fault or transport error from the call.
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDotNetFrameworkVersion", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetDotNetFrameworkVersion(ref float version, ref string basePath, ref string fileName, ref long fileSize, ref int totalChunks) {
            // All five parameters are ref, so each is sent with its current value and each is
            // replaced from the reply.
            object[] results = this.Invoke("GetDotNetFrameworkVersion", new object[] {
                        version,
                        basePath,
                        fileName,
                        fileSize,
                        totalChunks});
            // Slots run in declared order: version 1, basePath 2, fileName 3, fileSize 4 and
            // totalChunks 5, so the reply has six entries including the status.
            version = ((float)(results[1]));
            basePath = ((string)(results[2]));
            fileName = ((string)(results[3]));
            // fileSize is unboxed as a long and totalChunks as an int; the two use different
            // integer widths.
            fileSize = ((long)(results[4]));
            totalChunks = ((int)(results[5]));
            // All five values are assigned before the status is returned.
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetDotNetFrameworkVersion(float version, string basePath, string fileName, long fileSize, int totalChunks, System.AsyncCallback callback, object asyncState) {
            // The five values, ref in the blocking method, are sent by value here in the same
            // order.
            return this.BeginInvoke("GetDotNetFrameworkVersion", new object[] {
                        version,
                        basePath,
                        fileName,
                        fileSize,
                        totalChunks}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetDotNetFrameworkVersion(System.IAsyncResult asyncResult, out float version, out string basePath, out string fileName, out long fileSize, out int totalChunks) {
            // Blocks for the reply and throws on failure before any out value is set.
            object[] results = this.EndInvoke(asyncResult);
            // The same slot numbering as the blocking method: float, string, string, long, int.
            version = ((float)(results[1]));
            basePath = ((string)(results[2]));
            fileName = ((string)(results[3]));
            fileSize = ((long)(results[4]));
            totalChunks = ((int)(results[5]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetUserPermissionList", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ZALDETIASoapHeaderValue", Direction=System.Web.Services.Protocols.SoapHeaderDirection.InOut)]
        public ReturnCodes GetUserPermissionList(string userID, int BatchType, ref int UserBatchList) {
            // userID is a string here, unlike the Guid user IDs of the other operations.
            // UserBatchList is the third declared parameter but the only ref one, so it returns at
            // index 1.
            object[] results = this.Invoke("GetUserPermissionList", new object[] {
                        userID,
                        BatchType,
                        UserBatchList});
            // Only UserBatchList comes back; userID and BatchType are not echoed.
            UserBatchList = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetUserPermissionList(string userID, int BatchType, int UserBatchList, System.AsyncCallback callback, object asyncState) {
            // UserBatchList is sent by value; EndGetUserPermissionList returns the server's value.
            return this.BeginInvoke("GetUserPermissionList", new object[] {
                        userID,
                        BatchType,
                        UserBatchList}, callback, asyncState);
        }
        
        /// <remarks/>
        public ReturnCodes EndGetUserPermissionList(System.IAsyncResult asyncResult, out int UserBatchList) {
            // Rethrows any error from the call before UserBatchList is assigned.
            object[] results = this.EndInvoke(asyncResult);
            UserBatchList = ((int)(results[1]));
            return ((ReturnCodes)(results[0]));
        }
    }
}
