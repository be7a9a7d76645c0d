/*
 * Adds synchronous SOAP calls to the AutoloaderServices client proxy, one method per web
 * operation. Each method packs its in and ref arguments into an object array in signature order
 * and passes it, with its own method name, to Invoke. It then unpacks the reply array. When the
 * method returns a value, that value is at index 0 and the ref and out values follow from index 1
 * in signature order; in a void method the ref values start at index 0. Every call sends the
 * ZALDETIASoapHeaderValue header and takes back the one the server returns. The methods share no
 * other state and impose no order of calls on each other.
 */
namespace ZALDETIA.AutoloaderLib.sAutoloader {
    using System.Web.Services.Protocols;
    using System.Web.Services.Description;
    using ZALDETIA.Autoloader;

    /// <summary>
    /// The web methods of the later AutoloaderServices that DataAccessManager calls and the
    /// proxy of AutoloaderLib lacks, in the style of the generated ones. The server can't be had
    /// here: Url comes from the Autoloader's config file.
    /// </summary>
    public partial class AutoloaderServices {

        /// <summary>
        /// Literal use and the wrapped style put all parameters inside one element named after the
        /// operation, each element named after its C# parameter, so renaming a parameter changes
        /// the XML the server receives. missingResults is a ref argument, so its current value is
        /// sent along with query, and the server's string then replaces the caller's variable.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/CheckBrandedDatabaseUpdate", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode CheckBrandedDatabaseUpdate(ref string missingResults, string query) {
            object[] results = this.Invoke("CheckBrandedDatabaseUpdate", new object[] {missingResults, query});
            // The reply holds the status code at results[0] and the single ref value at
            // results[1], so the ref value is read from index 1 and not index 0.
            missingResults = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        /// <summary>
        /// Same message shape as CheckBrandedDatabaseUpdate. The first argument of Invoke names
        /// this very method, so if the method is renamed that string must change with it.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/CheckDatabaseUpdate", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode CheckDatabaseUpdate(ref string missingResults, string query) {
            object[] results = this.Invoke("CheckDatabaseUpdate", new object[] {missingResults, query});
            missingResults = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/CheckSqlToAccessUpdate", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode CheckSqlToAccessUpdate(ref string tablesStruct, string tablesToGet, bool isInternalUser, bool populateCache) {
            // tablesStruct is the first parameter and so the first request element; the two bools
            // follow in signature order. Only tablesStruct comes back, at results[1].
            object[] results = this.Invoke("CheckSqlToAccessUpdate", new object[] {tablesStruct, tablesToGet, isInternalUser, populateCache});
            tablesStruct = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetAllRelatedVersions", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetAllRelatedVersions(ref System.Guid[] versionIDList, System.Guid configuratorID, System.Guid[] versionsToProcess) {
            object[] results = this.Invoke("GetAllRelatedVersions", new object[] {versionIDList, configuratorID, versionsToProcess});
            // The caller's array is not filled in place. The variable is replaced by the array
            // from the reply, so other references to the old array keep its old contents.
            versionIDList = ((System.Guid[])(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        /// <summary>
        /// Works on integer PK versions rather than the Guid version IDs of GetAllRelatedVersions.
        /// rootPKVersion goes in, and versionList comes back as an int array at results[1].
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetAllRelatedPKVersions", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetAllRelatedPKVersions(ref int[] versionList, System.Guid configuratorID, int rootPKVersion) {
            object[] results = this.Invoke("GetAllRelatedPKVersions", new object[] {versionList, configuratorID, rootPKVersion});
            versionList = ((int[])(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        /// <summary>
        /// Returns the related versions as one serialized string instead of an array.
        /// retrieveVersionIDs and pkVersions are passed through unchanged, and the server's reply
        /// decides what the string holds.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetAllRelatedVersions3", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetAllRelatedVersions3(ref string serializedVersionIDList, System.Guid configuratorID, int[] pkVersions, bool retrieveVersionIDs) {
            object[] results = this.Invoke("GetAllRelatedVersions3", new object[] {serializedVersionIDList, configuratorID, pkVersions, retrieveVersionIDs});
            serializedVersionIDList = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetAutoloaderThrottleClientExceptions", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public bool GetAutoloaderThrottleClientExceptions(string clientIds) {
            // The result is a plain bool with no status code, so results[0] is the answer itself.
            // A failed call reaches the caller only as an exception thrown by Invoke.
            object[] results = this.Invoke("GetAutoloaderThrottleClientExceptions", new object[] {clientIds});
            return ((bool)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetAutoloaderThrottleRecordCount", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public int GetAutoloaderThrottleRecordCount() {
            // The operation takes no arguments, so an empty array is sent, and the count is the
            // only reply value, at results[0].
            object[] results = this.Invoke("GetAutoloaderThrottleRecordCount", new object[] {});
            return ((int)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetAutoloaderThrottleSettings", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void GetAutoloaderThrottleSettings(ref int maxThrottleCount, ref string email, ref string throttleProfile, ref bool usingThrottling) {
            // In this void operation the four ref parameters make up the whole reply, so they fill
            // results[0] through results[3]. For example, maxThrottleCount is results[0] and
            // usingThrottling is results[3]. All four are also sent, so the caller must assign
            // them before the call.
            object[] results = this.Invoke("GetAutoloaderThrottleSettings", new object[] {maxThrottleCount, email, throttleProfile, usingThrottling});
            maxThrottleCount = ((int)(results[0]));
            email = ((string)(results[1]));
            throttleProfile = ((string)(results[2]));
            usingThrottling = ((bool)(results[3]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetBraberenDBPassword", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetBraberenDBPassword(out string encryptedPassword) {
            // encryptedPassword is out, so it stays out of the request, which is empty. The reply
            // puts the status at results[0] and the string at results[1]. The out value is
            // assigned whatever status comes back.
            object[] results = this.Invoke("GetBraberenDBPassword", new object[] {});
            encryptedPassword = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetBrandVersions", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetBrandVersions(ref string serializedBrandVersions, System.Guid configuratorID, int pkVersion, System.Guid userID) {
            // serializedBrandVersions is both sent and returned. configuratorID and userID travel
            // as Guids and pkVersion as an int.
            object[] results = this.Invoke("GetBrandVersions", new object[] {serializedBrandVersions, configuratorID, pkVersion, userID});
            serializedBrandVersions = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetCacheManagerPKTargets", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetCacheManagerPKTargets(string inputParams, ref string outputParams) {
            // Here the ref parameter is second in the signature and so second in the request
            // array. It is still read from results[1], because the reply lists only the return
            // value followed by the ref and out values.
            object[] results = this.Invoke("GetCacheManagerPKTargets", new object[] {inputParams, outputParams});
            outputParams = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetClients", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void GetClients(System.Guid userID, ref string clientsXML) {
            // There is no return value, so the only ref value, clientsXML, is at results[0].
            // Copying the index 1 used by the neighbouring methods would read past the end of the
            // reply.
            object[] results = this.Invoke("GetClients", new object[] {userID, clientsXML});
            clientsXML = ((string)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetClientsForUser", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public string GetClientsForUser(System.Guid userID) {
            // Returns the string directly at results[0], whereas GetClients delivers its string
            // through a ref parameter.
            object[] results = this.Invoke("GetClientsForUser", new object[] {userID});
            return ((string)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetCurrentConfiguratorPKInformation", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetCurrentConfiguratorPKInformation(ref int configuratorVersion, ref string workingPath, ref int pkVersion, ref bool userHasAccessToAllBrands, ref int[] userBrands, System.Guid configuratorID, System.Guid userID, bool checkTestPK) {
            // The five ref parameters come before the three inputs. They take request positions 0
            // to 4 and reply positions 1 to 5, and checkTestPK is the last request element.
            object[] results = this.Invoke("GetCurrentConfiguratorPKInformation", new object[] {configuratorVersion, workingPath, pkVersion, userHasAccessToAllBrands, userBrands, configuratorID, userID, checkTestPK});
            // results[1] to results[5] follow the signature order: configuratorVersion,
            // workingPath, pkVersion, userHasAccessToAllBrands, userBrands. Reordering the ref
            // parameters means renumbering every index here.
            configuratorVersion = ((int)(results[1]));
            workingPath = ((string)(results[2]));
            pkVersion = ((int)(results[3]));
            userHasAccessToAllBrands = ((bool)(results[4]));
            userBrands = ((int[])(results[5]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetCurrentTransformationPKInformation", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetCurrentTransformationPKInformation(ref string serializedList) {
            // serializedList is the only argument. It is sent with its current value and then
            // replaced by results[1].
            object[] results = this.Invoke("GetCurrentTransformationPKInformation", new object[] {serializedList});
            serializedList = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetCustomDBLastUpdate", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetCustomDBLastUpdate(string userID, ref System.DateTime lastUpdate) {
            // userID is a string here, not a Guid as in most other calls. lastUpdate is sent with
            // its current value and replaced by the server's DateTime at results[1].
            object[] results = this.Invoke("GetCustomDBLastUpdate", new object[] {userID, lastUpdate});
            lastUpdate = ((System.DateTime)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        /// <summary>
        /// Same shape as GetCustomDBLastUpdate, but the lookup is by a machineID string instead of
        /// a user ID.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetCustomDBLastUpdateForMachine", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetCustomDBLastUpdateForMachine(string machineID, ref System.DateTime lastUpdate) {
            object[] results = this.Invoke("GetCustomDBLastUpdateForMachine", new object[] {machineID, lastUpdate});
            lastUpdate = ((System.DateTime)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetImageReleaseVersions", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetImageReleaseVersions(string zipFileNames, ref string serializedImageReleaseVersions) {
            // zipFileNames goes in as one string, and the reply string at results[1] replaces
            // serializedImageReleaseVersions.
            object[] results = this.Invoke("GetImageReleaseVersions", new object[] {zipFileNames, serializedImageReleaseVersions});
            serializedImageReleaseVersions = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetListOfAllowablePK", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public int[] GetListOfAllowablePK() {
            // The int array is returned directly at results[0], with no status code.
            object[] results = this.Invoke("GetListOfAllowablePK", new object[] {});
            return ((int[])(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetListOfAutoloaderFilesWithVersions", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetListOfAutoloaderFilesWithVersions(ref string[] autoloaderFiles, ref string[] autoloaderFileVersions) {
            // Both arrays are ref, so both are sent and both are replaced: autoloaderFiles from
            // results[1] and autoloaderFileVersions from results[2]. They arrive as separate
            // elements, so pairing a file with its version by index depends entirely on the
            // server's reply.
            object[] results = this.Invoke("GetListOfAutoloaderFilesWithVersions", new object[] {autoloaderFiles, autoloaderFileVersions});
            autoloaderFiles = ((string[])(results[1]));
            autoloaderFileVersions = ((string[])(results[2]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetListOfXMLRowUpdates", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetListOfXMLRowUpdates(ref string xmlUpdatesCompressed, string databaseName, string tableName, bool isInternalUser, System.Guid filterRecord, int startingVersion, int endingVersion) {
            // The ref output comes first, followed by the six inputs in signature order, including
            // the startingVersion to endingVersion range. The reply is a single string, whereas
            // GetXMLRowUpdates returns a string array for the same inputs.
            object[] results = this.Invoke("GetListOfXMLRowUpdates", new object[] {xmlUpdatesCompressed, databaseName, tableName, isInternalUser, filterRecord, startingVersion, endingVersion});
            xmlUpdatesCompressed = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetReportingDBPassword", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetReportingDBPassword(out string password) {
            // Same out pattern as GetBraberenDBPassword: an empty request, the status at
            // results[0] and the string at results[1].
            object[] results = this.Invoke("GetReportingDBPassword", new object[] {});
            password = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetReportingDBVersionAndPKVendors", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void GetReportingDBVersionAndPKVendors(ref AutoloaderReturnCode reportingReturnCode, ref int reportingVersion, ref AutoloaderReturnCode vendorReturnCode, ref string[] vendorBackendNames) {
            // This void operation carries two status codes as ref values. reportingReturnCode
            // comes back at results[0] and vendorReturnCode at results[2], with reportingVersion
            // at results[1] and vendorBackendNames at results[3]. Each status belongs to the value
            // after it, so the two must be checked separately.
            object[] results = this.Invoke("GetReportingDBVersionAndPKVendors", new object[] {reportingReturnCode, reportingVersion, vendorReturnCode, vendorBackendNames});
            reportingReturnCode = ((AutoloaderReturnCode)(results[0]));
            reportingVersion = ((int)(results[1]));
            vendorReturnCode = ((AutoloaderReturnCode)(results[2]));
            vendorBackendNames = ((string[])(results[3]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetServerUnzippedPKManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetServerUnzippedPKManifest(ref string serverPKManifest, int configuratorVersion, string configuratorID, int pkVersion, string brand) {
            // configuratorID is a string in this call and in the two zipped PK manifest calls, not
            // a Guid. It is therefore serialized as whatever text the caller passes.
            object[] results = this.Invoke("GetServerUnzippedPKManifest", new object[] {serverPKManifest, configuratorVersion, configuratorID, pkVersion, brand});
            serverPKManifest = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetServerZippedManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetServerZippedManifest(ref string serverManifest, string fileName) {
            // Takes only fileName as input, and the manifest string comes back at results[1].
            object[] results = this.Invoke("GetServerZippedManifest", new object[] {serverManifest, fileName});
            serverManifest = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetServerZippedBrandPKManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetServerZippedBrandPKManifest(ref string serverPKManifest, int configuratorVersion, string configuratorID, int pkVersion, string brand) {
            // Same arguments and reply layout as GetServerUnzippedPKManifest, under a different
            // operation name.
            object[] results = this.Invoke("GetServerZippedBrandPKManifest", new object[] {serverPKManifest, configuratorVersion, configuratorID, pkVersion, brand});
            serverPKManifest = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetServerZippedPKPatchManifest", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetServerZippedPKPatchManifest(ref string serverPKPatchManifest, int configuratorVersion, string configuratorID, int pkVersion, string brand) {
            // Same layout again: serverPKPatchManifest is sent, then replaced by results[1].
            object[] results = this.Invoke("GetServerZippedPKPatchManifest", new object[] {serverPKPatchManifest, configuratorVersion, configuratorID, pkVersion, brand});
            serverPKPatchManifest = ((string)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetSqlToAccessFileChunkNZip", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public string GetSqlToAccessFileChunkNZip(string databaseName, string tableName, bool isInternalUser, System.Guid filterRecord, string version, int chunkNumber) {
            // Returns a bare string at results[0] with no status. Its inputs repeat those of
            // GetTotalFileChunkForSQLToAccess, plus chunkNumber.
            object[] results = this.Invoke("GetSqlToAccessFileChunkNZip", new object[] {databaseName, tableName, isInternalUser, filterRecord, version, chunkNumber});
            return ((string)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetSqlToAccessIncrementalUpdateChunkNZip", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public string GetSqlToAccessIncrementalUpdateChunkNZip(int updateID, int chunkNumber) {
            // The update is selected by updateID and the chunk by chunkNumber; the string comes
            // back directly at results[0].
            object[] results = this.Invoke("GetSqlToAccessIncrementalUpdateChunkNZip", new object[] {updateID, chunkNumber});
            return ((string)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetSqlToAccessIncrementalUpdateNoChunkNZip", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public string GetSqlToAccessIncrementalUpdateNoChunkNZip(int updateID) {
            // The form without a chunk number for the same updateID. It also returns the string at
            // results[0].
            object[] results = this.Invoke("GetSqlToAccessIncrementalUpdateNoChunkNZip", new object[] {updateID});
            return ((string)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetTotalFileChunkForSQLToAccess", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetTotalFileChunkForSQLToAccess(ref int totalChunk, string databaseName, string tableName, bool isInternalUser, System.Guid filterRecord, string version, out bool base64) {
            // base64 is out, so it is absent from the six-element request, while totalChunk, being
            // ref, is the first request element. In the reply, results[1] is totalChunk and
            // results[2] is base64, in their signature order.
            object[] results = this.Invoke("GetTotalFileChunkForSQLToAccess", new object[] {totalChunk, databaseName, tableName, isInternalUser, filterRecord, version});
            totalChunk = ((int)(results[1]));
            base64 = ((bool)(results[2]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetUserSettings", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public string GetUserSettings(string userID) {
            // userID is sent as a string, and the settings string is the sole reply value at
            // results[0].
            object[] results = this.Invoke("GetUserSettings", new object[] {userID});
            return ((string)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetXMLRowUpdates", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetXMLRowUpdates(ref string[] xmlUpdates, string databaseName, string tableName, bool isInternalUser, System.Guid filterRecord, int startingVersion, int endingVersion) {
            // The string array at results[1] replaces xmlUpdates as a whole, whatever its length.
            object[] results = this.Invoke("GetXMLRowUpdates", new object[] {xmlUpdates, databaseName, tableName, isInternalUser, filterRecord, startingVersion, endingVersion});
            xmlUpdates = ((string[])(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/InsertAutoloaderServerSideRecords", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void InsertAutoloaderServerSideRecords(string serializedRecords) {
            // The reply carries no values, so results is assigned but never read. The call still
            // blocks until the server answers, and a SOAP fault from the server surfaces from
            // Invoke as an exception.
            object[] results = this.Invoke("InsertAutoloaderServerSideRecords", new object[] {serializedRecords});
        }

        [SoapDocumentMethod("http://tempuri.org/InsertAutoloaderSession", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void InsertAutoloaderSession(System.Guid userID, System.Guid machineID, System.DateTime startTime) {
            // The three values are sent in signature order, and nothing is read from the reply.
            object[] results = this.Invoke("InsertAutoloaderSession", new object[] {userID, machineID, startTime});
        }

        [SoapDocumentMethod("http://tempuri.org/InsertOrUpdateAutoloaderThrottleRecord", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void InsertOrUpdateAutoloaderThrottleRecord(string machineID, int progress) {
            // progress is sent as a plain int, and nothing is read back.
            object[] results = this.Invoke("InsertOrUpdateAutoloaderThrottleRecord", new object[] {machineID, progress});
        }

        [SoapDocumentMethod("http://tempuri.org/IsUserInternal", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode IsUserInternal(string userID, ref bool isInternal) {
            // isInternal is sent with its current value and overwritten by results[1]. The status
            // at results[0] is returned separately, so isInternal is assigned even when the status
            // is not Success.
            object[] results = this.Invoke("IsUserInternal", new object[] {userID, isInternal});
            isInternal = ((bool)(results[1]));
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/SaveAutoLoaderUpdateLogging", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode SaveAutoLoaderUpdateLogging(string serializedLog) {
            // The log travels as one serialized string, and only the status comes back, at
            // results[0].
            object[] results = this.Invoke("SaveAutoLoaderUpdateLogging", new object[] {serializedLog});
            return ((AutoloaderReturnCode)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/UpdateAutoloaderSession", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void UpdateAutoloaderSession(int status, System.DateTime endTime) {
            // status is a plain int here, not an AutoloaderReturnCode, and the reply is not read.
            object[] results = this.Invoke("UpdateAutoloaderSession", new object[] {status, endTime});
        }

        [SoapDocumentMethod("http://tempuri.org/WriteCacheManagerSessionData", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public void WriteCacheManagerSessionData(System.DateTime startTime, System.DateTime endTime, System.Guid userID, System.Guid machineID, string cacheDirectory) {
            // The five values go in signature order, with cacheDirectory as a string, and nothing
            // is read back.
            object[] results = this.Invoke("WriteCacheManagerSessionData", new object[] {startTime, endTime, userID, machineID, cacheDirectory});
        }

        [SoapDocumentMethod("http://tempuri.org/AddMachineInformation", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public ReturnCodes AddMachineInformation(System.Guid userID, System.Guid machineID, string machineName, string machineInfo, string internalIPAddress) {
            object[] results = this.Invoke("AddMachineInformation", new object[] {userID, machineID, machineName, machineInfo, internalIPAddress});
            // The result is cast to ReturnCodes, a different type from AutoloaderReturnCode, so
            // callers compare it against ReturnCodes members.
            return ((ReturnCodes)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/AddDownloadInformation", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public ReturnCodes AddDownloadInformation(System.Guid userID, System.Guid machineID, int autoloaderStatus, float avgTransferRate, string errorDetail, int cacheRole, string upgraderVersion) {
            // The seven inputs go in signature order; avgTransferRate is a float and cacheRole an
            // int. Only the ReturnCodes value comes back.
            object[] results = this.Invoke("AddDownloadInformation", new object[] {userID, machineID, autoloaderStatus, avgTransferRate, errorDetail, cacheRole, upgraderVersion});
            return ((ReturnCodes)(results[0]));
        }
        [SoapDocumentMethod("http://tempuri.org/GetConfiguratorVersionID", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        [SoapHeader("ZALDETIASoapHeaderValue", Direction=SoapHeaderDirection.InOut)]
        public AutoloaderReturnCode GetConfiguratorVersionID(ref System.Guid versionID, ref string clientVersion, System.Guid configuratorID, int configuratorVersion, int pkVersion, ref int manifestVersion, ref int requiresConfigUpdate, ref int percentage, ref string resultsInfo, ref int parentLevel, ref string pkDependencies, ref System.DateTime sourceCreatedDate) {
            // Ref and input parameters are interleaved here. Request positions 0 and 1 are
            // versionID and clientVersion, positions 2 to 4 are the inputs configuratorID,
            // configuratorVersion and pkVersion, and positions 5 to 11 are the remaining ref
            // values.
            object[] results = this.Invoke("GetConfiguratorVersionID", new object[] {versionID, clientVersion, configuratorID, configuratorVersion, pkVersion, manifestVersion, requiresConfigUpdate, percentage, resultsInfo, parentLevel, pkDependencies, sourceCreatedDate});
            // The reply has no slots for the three inputs. So results[1] is versionID and
            // results[2] is clientVersion, but results[3] is manifestVersion, the sixth parameter,
            // and so on up to results[9] for sourceCreatedDate.
            versionID = ((System.Guid)(results[1]));
            clientVersion = ((string)(results[2]));
            manifestVersion = ((int)(results[3]));
            requiresConfigUpdate = ((int)(results[4]));
            percentage = ((int)(results[5]));
            resultsInfo = ((string)(results[6]));
            parentLevel = ((int)(results[7]));
            pkDependencies = ((string)(results[8]));
            sourceCreatedDate = ((System.DateTime)(results[9]));
            return ((AutoloaderReturnCode)(results[0]));
        }
    }
}
