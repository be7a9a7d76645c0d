using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Security.Principal;
using System.ServiceProcess;
using ZALDETIA.Autoloader;
using ZALDETIA.Autoloader.Shared;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>The members of AutoloaderLib that its pieces call and none of them holds.</summary>
    public partial class AutoloaderLib
    {
        /// <summary>Skips the cache checks of the manifest comparison (not set by the config: false).</summary>
        private bool SkipManifestCacheCheck { get; set; }

        /// <summary>The user is an internal one (the Autoloader reads it by this name before the global data cache checks).</summary>
        public bool IsInternalUser
        {
            get { return InternalUser; }
        }

        /// <summary>A Windows path (as the server's manifests name files) in the separators of this machine.</summary>
        public static string ToLocalPath(string path)
        {
            return Path.DirectorySeparatorChar == '\\' ? path : path.Replace('\\', Path.DirectorySeparatorChar);
        }

        /// <summary>Joins two parts of a Windows path with one backslash.</summary>
        private static string CombinePath(string path1, string path2)
        {
            return path1.TrimEnd('\\') + "\\" + path2.TrimStart('\\');
        }

        public bool WriteFileToCache(string relativePath, string fileData)
        {
            return m_oDataAccessModule.WriteFileToCache(relativePath, fileData);
        }

        public bool WriteFileToCache(string relativePath, byte[] data)
        {
            return m_oDataAccessModule.WriteFileToCache(relativePath, data);
        }

        private bool ClearOldCacheLocks()
        {
            return m_oDataAccessModule.ClearOldCacheLocks();
        }

        public bool RemoveLock(string lockFile)
        {
            return m_oDataAccessModule.RemoveLock(lockFile);
        }

        /// <summary>
        /// The session is valid where the server finds it logged in; else the user signs in again
        /// at the secure service with the name and password of the Autoloader.
        /// </summary>
        public bool IsSessionIdValid(string bestServer)
        {
            if (LoggedInRemotely(bestServer))
                return true;
            if (m_oDataAccessModule == null)
                InitDataAccessModule();
            Guid userID = Guid.Empty;
            DateTime expiration;
            bool authenticated = false;
            try
            {
                authenticated = m_oDataAccessModule.AuthenticateUserSimple(sUsername, sPassword, ref userID, ref SessionID, WebAuthenticationKey, out expiration);
            }
            catch (System.Net.WebException ex)
            {
                PostMessageToLogFile("Cannot reach the secure service: " + ex.Message, "AutoloaderLib.IsSessionIdValid");
            }
            if (authenticated)
                UserID = userID.ToString();
            else
                PostMessageToLogFile("SessionID has expired, it is either due to invalid username/password or the server is down!", "AutoloaderLib.IsSessionIdValid");
            return authenticated;
        }

        /// <summary>The DataAccessManager here keeps no version state: there is nothing to hand on.</summary>
        private void InitializeVersioning()
        {
        }

        /// <summary>Checks the data cache for a database that is downloaded whole.</summary>
        private bool CheckCacheForDatabase(DBStruct db, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            int totalChunk = 0;
            if (!GetTotalFileChunk(ref totalChunk, db.DBPath, 0, db.DBVersion))
                return false;
            List<string> errors = new List<string>();
            bool valid = m_oDataAccessModule.IsCacheDataValid(@"\Braberen\" + db.DBName + @"\" + db.DBVersion, db.DBName + ".zip.", totalChunk, db.DBVersion, null, ref errors, false) == AutoloaderCacheCode.Valid;
            if (cacheValidationErrors != null)
                foreach (string error in errors)
                    cacheValidationErrors.RecordUpdateError(cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(UpdateTypes.CacheValidation)), error);
            return valid;
        }

        /// <summary>Reads rows of PKVersion, BrandPKVersion and BrandID into the brands of each PK version.</summary>
        private bool RunPKBrandDependenciesQuery(DbConnection connection, string sql, out PKBrandDependenciesList result)
        {
            result = new PKBrandDependenciesList();
            try
            {
                using (DbCommand command = DBFactory.GetCommand(m_eDataProviderType, sql, connection))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                        result.AddBrands(Convert.ToInt32(reader["PKVersion"]), new[] { Convert.ToInt32(reader["BrandID"]) });
                }
                return true;
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.RunPKBrandDependenciesQuery");
                return false;
            }
        }

        private object QueryVersions(string column, Guid configuratorID, int pkVersion)
        {
            using (DbConnection connection = DBFactory.GetConnection(m_eDataProviderType, Connection_String))
            {
                connection.Open();
                DbCommand command = DBFactory.GetCommand(m_eDataProviderType, "select " + column + " from Versions where ConfiguratorID = @ConfiguratorID and PKVersion = @PKVersion", connection);
                command.Parameters.Add(DBFactory.GetParameter(m_eDataProviderType, "@ConfiguratorID", configuratorID.ToString()));
                command.Parameters.Add(DBFactory.GetParameter(m_eDataProviderType, "@PKVersion", pkVersion));
                return command.ExecuteScalar();
            }
        }

        private bool PKVersionExists(Guid configuratorID, int pkVersion)
        {
            return Convert.ToInt32(QueryVersions("count(*)", configuratorID, pkVersion)) > 0;
        }

        private string GetWorkingPath(Guid configuratorID, int pkVersion)
        {
            object workingPath = QueryVersions("WorkingPath", configuratorID, pkVersion);
            return workingPath == null || workingPath is DBNull ? string.Empty : workingPath.ToString();
        }

        /// <summary>Deletes the files of a PK version and its rows in Versions and BrandVersions.</summary>
        private void DeletePK(Guid configuratorID, int pkVersion, string workingPath)
        {
            string pkFolder = RootDirectory + "\\" + workingPath + "\\pk" + pkVersion;
            if (Directory.Exists(pkFolder))
                Directory.Delete(pkFolder, true);
            using (DbConnection connection = DBFactory.GetConnection(m_eDataProviderType, Connection_String))
            {
                connection.Open();
                foreach (string sql in new[] { "delete from Versions where ConfiguratorID = @ConfiguratorID and PKVersion = @PKVersion",
                                               "delete from BrandVersions where ConfiguratorType = @ConfiguratorType and PKVersion = @PKVersion" })
                {
                    DbCommand command = DBFactory.GetCommand(m_eDataProviderType, sql, connection);
                    command.Parameters.Add(DBFactory.GetParameter(m_eDataProviderType, "@PKVersion", pkVersion));
                    if (sql.Contains("@ConfiguratorID"))
                        command.Parameters.Add(DBFactory.GetParameter(m_eDataProviderType, "@ConfiguratorID", configuratorID.ToString()));
                    if (sql.Contains("@ConfiguratorType"))
                        command.Parameters.Add(DBFactory.GetParameter(m_eDataProviderType, "@ConfiguratorType", GetConfiguratorType(configuratorID)));
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Uses the global data cache where the config enables it and names no local one; the data
        /// access module, made when the config was read, is made again to check that folder.
        /// </summary>
        private void LoadDataCacheOptions(Guid userID, Guid machineID, bool runningFromService)
        {
            if (m_bGlobalCacheEnabled && string.IsNullOrEmpty(DataCacheDirectory))
            {
                DataCacheDirectory = m_sGlobalCacheLocation;
                InitDataAccessModule();
            }
        }

        private static bool IsBaseCampInstalled()
        {
            try
            {
                return ServiceController.GetServices().Any(s => s.ServiceName == "MelviNia Base Camp");
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static bool IsAnAdministrator()
        {
            return new WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>A reporting database update is due where the server's version is newer than the local one.</summary>
        private bool CheckForReportingDatabaseUpdate(int newVersion, ref int currentVersion, ref bool downloadsAvailable, ref string errorMessages,
            ref AutoloaderSectionsThatCanFail failedSections, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            currentVersion = GetCurrentReportingDBVersion();
            bool update = newVersion > currentVersion;
            downloadsAvailable |= update;
            return update;
        }

        /// <summary>A new Braberen password is waiting in Braberen-temp.dat.</summary>
        private bool CheckForBraberenDBPasswordChanged()
        {
            return File.Exists(RootDirectory + BRABEREN_DB_PASSWORD_FILE_TEMP);
        }

        /// <summary>The local Braberen database is still the Access file and may be converted.</summary>
        private bool CheckForBraberenDBConversion()
        {
            return m_bAllowConversionOfBraberenDatabase && File.Exists(RootDirectory + BRABEREN_DB_ACCESS) && !File.Exists(RootDirectory + BRABEREN_DB_SQLCE);
        }

        /// <summary>The installers (.swu, .exe) waiting in the Installs folder.</summary>
        private bool CheckApplicationInstalls(ref ApplicationInstalls appInstalls)
        {
            appInstalls = new ApplicationInstalls();
            string folder = RootDirectory + "\\Installs";
            if (Directory.Exists(folder))
                appInstalls.AddRange(Directory.GetFiles(folder).Where(f => f.EndsWith(".swu", StringComparison.OrdinalIgnoreCase) || f.EndsWith(".exe", StringComparison.OrdinalIgnoreCase)).Select(Path.GetFileName));
            return appInstalls.Count > 0;
        }
    }

    /// <summary>Installers of the Installs element of the Autoloader manifest.</summary>
    public class ApplicationInstalls : List<string>
    {
        public string GetSerialization()
        {
            return string.Concat(this.Select(f => "<Install file=\"" + System.Security.SecurityElement.Escape(f) + "\" />"));
        }
    }
}

namespace ZALDETIA.AutoloaderLib.Shared
{
    public static class NodeTypesExtensions
    {
        /// <summary>The element of AutoloaderStatus.xml that records a node type.</summary>
        public static string GetNodeName(this NodeTypes nodeType)
        {
            switch (nodeType)
            {
                case NodeTypes.PK: return "ProductKnowledge";
                case NodeTypes.Databases: return "DBIntegration";
                case NodeTypes.SqlToAccessDatabases: return "SqlToAccess";
                default: return nodeType.ToString();
            }
        }
    }
}

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// The database update step of AutoloaderProcess.dll (type ZALDETIA.Autoloader.PostProcess),
    /// which the Autoloader loads from its folder and which ships apart from it.
    /// </summary>
    public interface IAutoloaderProcess
    {
        bool RunProcess(string databaseLocation, string rowsUpdaterXmlFilePath, string schemaUpdaterXmlFilePath, int startingVersion, int endingVersion, int setNumber, object status);
    }
}
