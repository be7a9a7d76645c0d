using System;
using System.Data.Common;
using System.IO;
using System.Xml;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// The database update step of AutoloaderProcess.dll, which the Autoloader (ZALDETIA.AutoloaderLib's
    /// UpdateBraberenDB) loads from its folder and the terminal-server start (TerminalServicesStartup) calls. Brings
    /// one schema set of a local database up to a version: it runs, in version order, the Update
    /// statements of each Version of that set (Database/Versions set="N", Version Number="n") from
    /// DBSchemaUpdater.xml, then those of DBRowsUpdater.xml when it is there, and records in
    /// DatabaseVersion the next version to apply (endingVersion + 1).
    /// </summary>
    public class PostProcess : IAutoloaderProcess
    {
        /// <summary>As the Autoloader calls it: no localization, as TerminalServicesStartup hands none for the Autoloader.</summary>
        public bool RunProcess(string databaseLocation, string rowsUpdaterXmlFilePath, string schemaUpdaterXmlFilePath,
            int startingVersion, int endingVersion, int setNumber, object status)
        {
            return RunProcess(databaseLocation, rowsUpdaterXmlFilePath, schemaUpdaterXmlFilePath, startingVersion, endingVersion, setNumber, status, string.Empty);
        }

        /// <summary>True when every statement ran; a statement that fails throws, and the database is left as it was.</summary>
        public bool RunProcess(string databaseLocation, string rowsUpdaterXmlFilePath, string schemaUpdaterXmlFilePath,
            int startingVersion, int endingVersion, int setNumber, object status, string localization)
        {
            DataProviderType providerType;
            using (DbConnection connection = DBFactory.OpenConnection(databaseLocation, out providerType))
            {
                using (DbTransaction transaction = connection.BeginTransaction())
                {
                    RunUpdates(connection, transaction, providerType, schemaUpdaterXmlFilePath, startingVersion, endingVersion, setNumber);
                    if (File.Exists(rowsUpdaterXmlFilePath))
                    {
                        RunUpdates(connection, transaction, providerType, rowsUpdaterXmlFilePath, startingVersion, endingVersion, setNumber);
                    }

                    DbCommand update = DBFactory.GetCommand(providerType, "UPDATE DatabaseVersion SET CurrentVersion = @CurrentVersion WHERE SetNumber = @SetNumber", connection);
                    update.Transaction = transaction;
                    update.Parameters.Add(DBFactory.GetParameter(providerType, "@CurrentVersion", endingVersion + 1));
                    update.Parameters.Add(DBFactory.GetParameter(providerType, "@SetNumber", setNumber));
                    if (update.ExecuteNonQuery() == 0)
                    {
                        DbCommand insert = DBFactory.GetCommand(providerType, "INSERT INTO DatabaseVersion (CurrentVersion, SetNumber) VALUES (@CurrentVersion, @SetNumber)", connection);
                        insert.Transaction = transaction;
                        insert.Parameters.Add(DBFactory.GetParameter(providerType, "@CurrentVersion", endingVersion + 1));
                        insert.Parameters.Add(DBFactory.GetParameter(providerType, "@SetNumber", setNumber));
                        insert.ExecuteNonQuery();
                    }
                    transaction.Commit();
                    return true;
                }
            }
        }

        private static void RunUpdates(DbConnection connection, DbTransaction transaction, DataProviderType providerType, string xmlFilePath,
            int startingVersion, int endingVersion, int setNumber)
        {
            XmlDocument document = new XmlDocument { XmlResolver = null };
            document.Load(xmlFilePath);
            foreach (XmlElement versions in document.DocumentElement.SelectNodes("Database/Versions"))
            {
                // As the Autoloader reads the file: no set attribute is set 0.
                int set = 0;
                if (versions.HasAttribute("set") && !int.TryParse(versions.GetAttribute("set"), out set) || set != setNumber)
                    continue;
                foreach (XmlElement version in versions.SelectNodes("Version"))
                {
                    int number = int.Parse(version.GetAttribute("Number"));
                    if (number < startingVersion || number > endingVersion)
                        continue;
                    foreach (XmlElement statement in version.SelectNodes("Update"))
                    {
                        DbCommand command = DBFactory.GetCommand(providerType, statement.InnerText, connection);
                        command.Transaction = transaction;
                        command.ExecuteNonQuery();
                    }
                }
            }
        }
    }
}
