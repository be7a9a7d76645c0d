/*
 * Reads extra view fields from a SQL Server stored procedure and adds them to the fields a view
 * offers. The constructor decrypts an XML settings file, picks the test or live connection
 * setting, appends credentials and stores the result in sConnectionStringMilenix. Each call to
 * GetAdditionalViewFields then runs the procedure with that string and turns every row into a
 * ViewField. When the settings fail to load, the string stays null and later calls return an empty
 * list without touching the database. Errors are reported through ShowMessageBox rather than
 * thrown, except those raised while decrypting or parsing the file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using TormeVex;
using EnumHelpers = TormeVex.CustomAttributes.EnumHelpers;
using TormeVex.Security;
using ZALDETIA.View;

namespace CydeTro
{
    public class MilenixViewFieldCustomizer : ViewFieldCustomizer
    {
        /// <summary>
        /// The name is relative, so the file is looked up in the process's current working
        /// directory.
        /// </summary>
        private const string sConfigENC = "MilenixSettings.config.enc";
        /// <summary>
        /// Stays null until the settings load completely; BuildCustomViewFields skips the database
        /// while it is null.
        /// </summary>
        private string sConnectionStringMilenix = null;

        private enum FENMEROEnvironment
        {
            Live,
            Test,
            Train
        }

        private FENMEROEnvironment CurrentEnvironment;

        /// <summary>
        /// Settings are read only once, here, so a bad or missing file leaves this instance without
        /// database fields for its whole life.
        /// </summary>
        public MilenixViewFieldCustomizer()
        {
            LoadMilenixSettings();
        }

        private void LoadMilenixSettings()
        {
            // When there is no settings file, nothing is loaded and no message is shown.
            if (System.IO.File.Exists(sConfigENC))
            {
                TormeVex.Security.Encryption encryption = new Encryption();
                // Decryption and XML parsing sit outside the try below, so their exceptions leave
                // the constructor.
                string sDecryptedContents = encryption.Decrypt(sConfigENC);

                XmlDocument doc = new XmlDocument();
                doc.LoadXml(sDecryptedContents);

                try
                {
                    XmlNode node = null;

                    //Get our connection strings.
                    //Are we using test data?
                    CurrentEnvironment = FENMEROEnvironment.Test;
                    // Test is assumed first; any config element with UsedForTesting set to 'true'
                    // keeps it, otherwise the environment falls back to Live.
                    node = doc.SelectSingleNode("/CONFIGURATION/GlobalSettings/config[@UsedForTesting='true'][1]");

                    //Not test? Use _Live string
                    if (node == null)
                    {
                        CurrentEnvironment = FENMEROEnvironment.Live;
                    }

                    //Live
                    if (CurrentEnvironment == FENMEROEnvironment.Live)
                    {
                        node = doc.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Live_Milenix']");
                    }
                    //Testing
                    else if (CurrentEnvironment == FENMEROEnvironment.Test)
                    {
                        node = doc.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Test_Milenix']");
                    }

                    if (node != null)
                    {
                        // For example, Server "srv1" and Database "quotes" give
                        // "server=srv1;database=quotes;". A missing attribute throws, and the
                        // catch turns that into a message.
                        sConnectionStringMilenix = string.Format("server={0};database={1};", node.Attributes["Server"].Value, node.Attributes["Database"].Value);

                        // Credentials are required once a connection setting is found; without
                        // them loading fails and the string is reset to null.
                        node = doc.SelectSingleNode("/CONFIGURATION/Credentials/Credential[@Key='FENMERODatabaseAdmin']");
                        if (node == null)
                        {
                            throw new Exception("FENMERO Database Admin credential not found.");
                        }

                        // Appended after the server part, giving for example
                        // "server=srv1;database=quotes;User=u;Password=p;".
                        sConnectionStringMilenix += string.Format("User={0};Password={1};", node.Attributes["UserID"].Value, node.Attributes["Password"].Value);
                    }
                    else
                    {
                        throw new Exception("FENMERO connection setting not found.");
                    }
                }
                catch (Exception ex)
                {
                    // Reset so that a half-built string, such as one without credentials, is never
                    // used for a query.
                    sConnectionStringMilenix = null;
                    ShowMessageBox("Error Loading Milenix configuration file: \n\n" + ex.Message, "Programming Points Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                }
            }
        }

        /// <summary>
        /// Builds a new list on every call, so the stored procedure runs each time fields are
        /// requested.
        /// </summary>
        public override List<ViewField> GetAdditionalViewFields(ViewTypes viewType)
        {
            List<ViewField> viewFields = new List<ViewField>();

            viewFields.InsertRange(0, BuildCustomViewFields());
            return viewFields;
        }

        /// <summary>
        /// Builds custom fields from FENMERO db
        /// </summary>
        /// <returns></returns>
        private List<ViewField> BuildCustomViewFields()
        {
            //Pull the additional fields from FENMERO.Get-CustomViewFields.
            List<ViewField> lstViewFields = new List<ViewField>();
            try
            {
                // Null here means the settings did not load, and an empty list is returned.
                if (sConnectionStringMilenix != null)
                {
                    using (SqlConnection connection = new SqlConnection(sConnectionStringMilenix))
                    {
                        using (SqlCommand command = new SqlCommand("[FENMERO].[Get-CustomViewFields]", connection))
                        {
                            command.CommandType = CommandType.StoredProcedure;

                            try
                            {
                                connection.Open();
                                SqlDataReader reader = command.ExecuteReader();

                                if (reader.HasRows)
                                {
                                    while (reader.Read())
                                    {
                                        // Each row must supply every column read here. An unknown
                                        // column name or a ColumnWidth that is not an integer
                                        // throws and ends the loop, but fields already added are
                                        // still returned. Type.GetType yields null for a type name
                                        // it cannot resolve.
                                        ViewField field = ViewColumn.FillField(reader["Name"].ToString(),
                                                                               reader["BackendName"].ToString(),
                                                                               reader["DBColumnName"].ToString(),
                                                                               Int32.Parse(reader["ColumnWidth"].ToString()),
                                                                               EnumHelpers.GetEnumObjectByKey<ViewFieldType>(reader["FieldType"].ToString()),
                                                                               EnumHelpers.GetEnumObjectByKey<ViewFieldDBTable>(reader["DBTable"].ToString()),
                                                                               Type.GetType(reader["ColumnType"].ToString()));

                                        field.CustomTableName = reader["CustomTableName"].ToString();
                                        field.ColumnType = Type.GetType(reader["ColumnType"].ToString());
                                        field.CustomForeignKeyTable = EnumHelpers.GetEnumObjectByKey<ViewFieldDBTable>(reader["CustomForeignKeyTable"].ToString());
                                        field.CustomForeignKeyColumnName = reader["CustomForeignKeyColumnName"].ToString();

                                        lstViewFields.Add(field);
                                    }
                                }
                                reader.Close();
                            }
                            catch (Exception ex)
                            {
                                // Reports the failure for the whole read, not just one row, since
                                // the loop cannot resume after the throw.
                                ShowMessageBox("Error adding custom view field \n\n" + ex.Message, "Programming Points Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            }
                            finally
                            {
                                // Closes the connection even after an error; the using blocks
                                // would also dispose it.
                                if (connection.State != ConnectionState.Closed)
                                    connection.Close();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches failures that happen before the inner try, such as a connection string
                // that the SqlConnection constructor rejects.
                ShowMessageBox("Error Loading Milenix configuration file: \n\n" + ex.Message, "Programming Points Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            }

            return lstViewFields;
        }

        /// <summary>
        /// Shows the box owned by the process's main window when there is one, so the dialog sits
        /// over the application.
        /// </summary>
        private static DialogResult ShowMessageBox(string Message, string Caption, MessageBoxButtons Buttons, MessageBoxIcon Icon, MessageBoxDefaultButton DefaultButton)
        {
            Process proc = Process.GetCurrentProcess();
            WindowWrapper wrapper = null;
            // MainWindowHandle is zero when the process has no main window (always under Mono,
            // whose message box refuses an owner with no window): the box then has no owner.
            if (proc != null && proc.MainWindowHandle != IntPtr.Zero)
            {
                wrapper = new WindowWrapper(proc.MainWindowHandle);
            }
            if (wrapper != null)
                return MessageBox.Show(wrapper, Message, Caption, Buttons, Icon, DefaultButton);
            else
                return MessageBox.Show(Message, Caption, Buttons, Icon, DefaultButton);
        }
    }
}
