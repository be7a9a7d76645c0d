/*
 * Stores and reads unit configuration blobs and their attribute-history blobs in an Azure blob
 * container, each keyed by a hash code and a check digit. The constructor enables the class only
 * for a configured blob setting. Every public method returns early (false, null or nothing) when
 * disabled or when the hash code is null or empty. Before touching storage, each method calls
 * SetupContainers, which lazily splits Location into a container URL and a folder prefix once per
 * instance. SaveUnitConfigHash combines blob writes with caller-supplied callbacks and runs them
 * under a caller-supplied lock.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using Microsoft.Azure.Storage;
using Microsoft.Azure.Storage.Blob;

namespace FENMERO.UnitConfigurationDataAccess
{
    internal class DataAccessAzureBlob : IBlobDataAccess
    {
        /// <summary>
        /// Stays null until SetupContainers first runs on an enabled instance; every storage call
        /// goes through it.
        /// </summary>
        private CloudBlobContainer _container;
        /// <summary>
        /// Folder prefix for configuration blobs, for example "cusomter-dev/unitconfigurations/";
        /// the attribute prefix below differs only in its last folder.
        /// </summary>
        private string _folderConfig;
        private string _folderAttribute;
        private readonly Configuration.BlobConfiguration _configuration;
        /// <summary>
        /// Read once outside the lock as a fast path and again inside it, so only the first caller
        /// builds the container and prefixes.
        /// </summary>
        private bool _setupComplete;
        /// <summary>
        /// Metadata key holding the UTC time of the latest save in round-trip ("o") format.
        /// </summary>
        private const string LastSave = "lastsave";
        private const string UnitConfigurationStorage = "/unitconfigurations/";
        private const string AttributeXmlStorage = "/unitattributes/";
        private readonly object _setup = new object();

        public DataAccessAzureBlob(Configuration.BlobConfiguration configuration)
        {
            // A null or unconfigured setting leaves _configuration null and Enabled false, which
            // turns every public method into a no-op; IsConfigured itself throws for an unknown
            // provider type.
            if (configuration != null && configuration.IsConfigured)
            {
                _configuration = configuration;
                Enabled = true;
            }

        }

        public bool Enabled { get; }

        /// <summary>
        /// With checkAttributeXml true, both the configuration blob and the attribute blob must
        /// exist; otherwise only the configuration blob is checked.
        /// </summary>
        public bool UnitHashExists(string hashCode, int checkDigit, bool checkAttributeXml)
        {
            if (!Enabled)
            {
                return false;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return false;
            }

            SetupContainers();
            CloudBlockBlob blob = _container.GetBlockBlobReference(GenerateKeyForConfig(hashCode, checkDigit));
            if (checkAttributeXml)
            {

                CloudBlockBlob attributeBlob = _container.GetBlockBlobReference(GenerateKeyForAttribute(hashCode, checkDigit));
                // The && short-circuits, so the attribute blob is queried only when the
                // configuration blob exists.
                return blob.Exists() && attributeBlob.Exists();
            }

            return blob.Exists();
        }

        public bool UnitHashAttributeXmlExists(string hashCode, int checkDigit)
        {
            if (!Enabled)
            {
                return false;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return false;
            }

            SetupContainers();
            CloudBlockBlob attributeBlob = _container.GetBlockBlobReference(GenerateKeyForAttribute(hashCode, checkDigit));
            return attributeBlob.Exists();
        }

        public void SaveUnitConfigHash(bool isUnitConfigurationLoaded, string hashCode, int checkSum, byte[] unitConfigurationNative, Func<byte[]> historyData, string oldHashCode, int oldCheckSum, Action<string, int> updateLastModifiedDateForHash, Action<string, int, string, int> InsertMetaDataRecord, object syncLocker)
        {
            if (!Enabled)
            {
                return;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return;
            }
            SetupContainers();

            // Holding syncLocker makes the exists-check and the writes one step for every caller
            // that shares the same lock object.
            lock (syncLocker)
            {
                // When the configuration is not loaded, nothing is uploaded and historyData is
                // never invoked. Only the last-modified callback runs, and the lastsave metadata
                // of an existing blob is refreshed.
                if (!isUnitConfigurationLoaded)
                {
                    updateLastModifiedDateForHash(hashCode, checkSum);
                    CloudBlockBlob oldblob = _container.GetBlockBlobReference(GenerateKeyForConfig(hashCode, checkSum));
                    if (oldblob.Exists())
                    {
                        oldblob.Metadata[LastSave] = DateTime.UtcNow.ToString("o");
                        oldblob.SetMetadata();
                    }

                    return;
                }

                // New hash: history is fetched, the metadata callback receives the new and old
                // hash and checksum pairs, then both blobs are uploaded; this path returns before
                // updateLastModifiedDateForHash.
                if (!UnitHashExists(hashCode, checkSum, false))
                {
                    byte[] historydata = historyData();
                    InsertMetaDataRecord(hashCode, checkSum, oldHashCode, oldCheckSum);
                    AddUnitConfigHash(hashCode, checkSum, unitConfigurationNative, historydata);
                    return;
                }

                {
                    // Existing hash: refresh lastsave, then add history only when it is non-empty
                    // and no attribute blob exists yet, because uploads here never overwrite.
                    CloudBlockBlob oldblob = _container.GetBlockBlobReference(GenerateKeyForConfig(hashCode, checkSum));
                    if (oldblob.Exists())
                    {
                        oldblob.Metadata[LastSave] = DateTime.UtcNow.ToString("o");
                        oldblob.SetMetadata();
                    }

                    byte[] historydata = historyData();

                    if (historydata != null && historydata.Length > 0)
                        if (!UnitHashAttributeXmlExists(hashCode, checkSum))
                        {
                            AddAttributeHistoryXmlToUnitConfigHash(hashCode, checkSum, historydata);
                        }
                }

                // Reached only on the existing-hash path.
                updateLastModifiedDateForHash(hashCode, checkSum);
            }
        }

        /// <summary>
        /// Asynchronous version of LoadUnitConfigHash with the same key and the same null results.
        /// </summary>
        public async Task<byte[]> LoadUnitConfigHashAsync(string hashCode, int checkDigit)
        {
            if (!Enabled)
            {
                return null;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return null;
            }

            SetupContainers();
            CloudBlockBlob blob = _container.GetBlockBlobReference(GenerateKeyForConfig(hashCode, checkDigit));
            if (await blob.ExistsAsync().ConfigureAwait(false))
            {
                using (MemoryStream stream = new MemoryStream())
                {
                    await blob.DownloadToStreamAsync(stream).ConfigureAwait(false);
                    // An existing but zero-length blob also yields null, so callers cannot tell an
                    // empty blob from a missing one.
                    if (stream.CanRead && stream.Length > 0)
                    {
                        return stream.ToArray();
                    }
                }
            }

            return null;
        }
        public byte[] LoadUnitConfigHash(string hashCode, int checkDigit)
        {
            if (!Enabled)
            {
                return null;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return null;
            }

            SetupContainers();
            CloudBlockBlob blob = _container.GetBlockBlobReference(GenerateKeyForConfig(hashCode, checkDigit));
            if (blob.Exists())
            {
                using (MemoryStream stream = new MemoryStream())
                {
                    blob.DownloadToStream(stream);
                    if (stream.CanRead && stream.Length > 0)
                    {
                        return stream.ToArray();
                    }
                }
            }

            return null;
        }
        /// <summary>
        /// Reads from the attribute folder rather than the configuration folder; otherwise it
        /// behaves like LoadUnitConfigHash.
        /// </summary>
        public byte[] LoadAttributeHistoryXml(string hashCode, int checkDigit)
        {
            if (!Enabled)
            {
                return null;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return null;
            }

            SetupContainers();
            CloudBlockBlob blob = _container.GetBlockBlobReference(GenerateKeyForAttribute(hashCode, checkDigit));
            if (blob.Exists())
            {
                using (MemoryStream stream = new MemoryStream())
                {
                    blob.DownloadToStream(stream);
                    if (stream.CanRead && stream.Length > 0)
                    {
                        return stream.ToArray();
                    }
                }
            }

            return null;
        }

        public void AddUnitConfigHash(string hashCode, int checkDigit, byte[] unitConfiguration, byte[] historyData)
        {
            if (!Enabled)
            {
                return;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return;
            }

            // A null or empty configuration returns before the history step, so no attribute blob
            // is written either.
            if ((unitConfiguration == null) || (unitConfiguration.Length == 0))
            {
                return;
            }

            SetupContainers();
            CloudBlockBlob blob = _container.GetBlockBlobReference(GenerateKeyForConfig(hashCode, checkDigit));

            if (!blob.Exists())
            {
                // The if-not-exists condition makes the service reject the upload, rather than
                // overwrite, when another writer creates the blob between the Exists check and the
                // upload.
                var condition = AccessCondition.GenerateIfNotExistsCondition();
                blob.UploadFromByteArray(unitConfiguration, 0, unitConfiguration.Length, condition);
                // Metadata is set in a separate call after the upload, so a failure here leaves a
                // blob without lastsave.
                blob.Metadata[LastSave] = DateTime.UtcNow.ToString("o");
                blob.SetMetadata();
            }
            // History is attempted whether or not the configuration blob was newly uploaded.
            AddAttributeHistoryXmlToUnitConfigHash(hashCode, checkDigit, historyData);
        }

        public void AddAttributeHistoryXmlToUnitConfigHash(string hashCode, int checkDigit, byte[] data)
        {
            if (!Enabled)
            {
                return;
            }

            if (string.IsNullOrEmpty(hashCode))
            {
                return;
            }

            // Only null skips the upload; a zero-length array still creates an empty attribute
            // blob.
            if (data != null)
            {
                SetupContainers();
                CloudBlockBlob blob = _container.GetBlockBlobReference(GenerateKeyForAttribute(hashCode, checkDigit));

                if (!blob.Exists())
                {
                    var condition = AccessCondition.GenerateIfNotExistsCondition();
                    blob.UploadFromByteArray(data, 0, data.Length, condition);
                    blob.Metadata[LastSave] = DateTime.UtcNow.ToString("o");
                    blob.SetMetadata();
                }
            }
        }

        private void SetupContainers()
        {
            if (!Enabled)
            {
                return;
            }
            if (_setupComplete)
            {
                return;
            }
            lock (_setup)
            {
                if (_setupComplete)
                {
                    return;
                }

                // A leading "?" is dropped because one is added again when the container URL is
                // built below; IsConfigured guarantees Token is non-empty.
                string tokenSignature = _configuration.Token;
                if (tokenSignature.StartsWith("?"))
                {
                    tokenSignature = tokenSignature.Substring(1);
                }
                Uri uri = new Uri(_configuration.Location);
                bool invalid = false;
                if (uri.Segments.Length < 3)
                {
                    invalid = true;
                }
                else if (
                    (uri.Segments[0].Trim().Length == 0) ||
                    (uri.Segments[1].Trim().Length == 0) ||
                    (uri.Segments[2].Trim().Length == 0))
                {
                    invalid = true;
                }
                else if (uri.Segments[2].Trim() == "/")
                {
                    invalid = true;
                }

                if (invalid)
                {
                    throw new Exception($"{uri} does not appear to contain a sub-folder to store configurations. A container and a sub folder are required." + Environment.NewLine + "i.e." + Environment.NewLine + "https://azure/customer/cusomter-dev/");
                }

                string containerUrl = uri.Scheme + "://" + uri.Host + uri.Segments[0] + uri.Segments[1] + "?" + tokenSignature;
                Uri clierntUri = new Uri(containerUrl);
                _container = new CloudBlobContainer(clierntUri);
                string rest = string.Empty;
                for (int cnt = 2; cnt < uri.Segments.Length; cnt++)
                {
                    rest += uri.Segments[cnt];
                }

                // The trailing slash is removed because both storage constants start with "/",
                // which would otherwise double it.
                if (rest.EndsWith("/"))
                {
                    rest = rest.Substring(0, rest.Length - 1);
                }

                _folderConfig = rest + UnitConfigurationStorage;
                _folderAttribute = rest + AttributeXmlStorage;
                // Set last and inside the lock, so the fast-path check sees true only after the
                // container and both folders are assigned.
                _setupComplete = true;
            }
        }


        /// <summary>
        /// Builds a key such as "cusomter-dev/unitconfigurations/ab-7" for hash " ab " and check
        /// digit 7; the hash is trimmed but the check digit is used as given.
        /// </summary>
        private string GenerateKeyForConfig(string hashCode, int checkDigit)
        {
            return $"{_folderConfig}{hashCode.Trim()}-{checkDigit}";
        }

        private string GenerateKeyForAttribute(string hashCode, int checkDigit)
        {
            return $"{_folderAttribute}{hashCode.Trim()}-{checkDigit}";
        }
    }
}
