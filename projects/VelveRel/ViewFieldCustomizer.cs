/*
 * Reads encrypted settings once, when the customizer is built, and turns them into a SQL Server
 * connection string, then uses that string to load extra view fields from a stored procedure. The
 * constructor fills sConnectionStringMilenix, and GetAdditionalViewFields relies on it through
 * BuildCustomViewFields. If the file is absent or a step fails, the string stays null and no
 * fields are added. Errors go to a message box instead of the caller, with the process main window
 * as owner when it has one; WindowWrapper exists so a raw handle can serve as that owner.
 */
using TormeVex.Security;
using ZALDETIA.View;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace VelveRel
{
    /// <summary>
    /// Adapts a raw window handle to IWin32Window so MessageBox.Show can accept it as the dialog
    /// owner.
    /// </summary>
    public class WindowWrapper : IWin32Window
    {
        private IntPtr _hwnd;

        public WindowWrapper(IntPtr handle)
        {
            _hwnd = handle;
        }

        /// <summary>
        /// Windows Handle
        /// </summary>
        public IntPtr Handle
        {
            get
            {
                return _hwnd;
            }
        }

    }
    /// <summary>
    /// Customer Specific ViewField Customizer
    /// </summary>
    public class MilenixViewFieldCustomizer : ViewFieldCustomizer
    {
        private enum FENMEROEnvironment
        {
            Live = 0,
            Test = 1,
            Train = 2
        }

        /// <summary>
        /// A relative path, so File.Exists and the decryption resolve it against the process's
        /// current working directory, not the assembly folder.
        /// </summary>
        private const string sConfigENC = "MilenixSettings.config.enc";
        private FENMEROEnvironment CurrentEnvironment;
        /// <summary>
        /// Stays null unless loading finds both the connection setting and the credential;
        /// BuildCustomViewFields uses null to skip the database entirely.
        /// </summary>
        private string sConnectionStringMilenix = null;   

        #region Public Overridable Members
        /// <summary>
        /// Boot Strapping Constructor
        /// </summary>
        public MilenixViewFieldCustomizer()
        {
            // Settings load once per instance, so any configuration error appears as a message box
            // while the object is being constructed.
            LoadMilenixSettings();
        }

       /// <summary>
       /// Encreypted Settings for the provide connection to the Milenix Database
       /// </summary>
        void LoadMilenixSettings()
        {
            // With no settings file, nothing is loaded and GetAdditionalViewFields returns an
            // empty list without any message.
            if (File.Exists(sConfigENC))
            {
                XmlNode node;
                Encryption crypto = new Encryption();
                XmlDocument doc = new XmlDocument();
                // This sits outside the try below, so a failure to decrypt or parse the XML is not
                // shown in a message box but propagates out of the constructor.
                doc.LoadXml(crypto.Decrypt(sConfigENC));
                try
                {
                    node = null;
                    // By default, we assume that we are talking to TEST.
                    // This will cause an error is connection settings for TEST are missing.
                    // That ensures we always use TEST as the default. 
                    CurrentEnvironment = FENMEROEnvironment.Test;
                    // Can be redefined when LIVE is effectively used
                    node = doc.SelectSingleNode("/CONFIGURATION/GlobalSettings/config[@UsedForTesting='true'][1]");
                    // The environment becomes Test only when some GlobalSettings config element
                    // has UsedForTesting='true'; otherwise it is Live. For example, one such
                    // element selects the Test_Milenix key.
                    if (node == null)
                        CurrentEnvironment = FENMEROEnvironment.Live;

                    if (CurrentEnvironment == FENMEROEnvironment.Live)
                        node = doc.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Live_Milenix']");
                    else if (CurrentEnvironment == FENMEROEnvironment.Test)
                        node = doc.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Test_Milenix']");

                    if (node != null)
                    {
                        // With Server "S", Database "D", UserID "U" and Password "P", the result
                        // is "server=S;database=D;User=U;Password=P;". A missing attribute raises
                        // a NullReferenceException, which the catch below reports.
                        sConnectionStringMilenix = string.Format("server={0};database={1};", node.Attributes["Server"].Value, node.Attributes["Database"].Value);
                        node = doc.SelectSingleNode("/CONFIGURATION/Credentials/Credential[@Key='FENMERODatabaseAdmin']");
                        if (node == null) throw new Exception("FENMERO Database Admin credential not found.");
                        sConnectionStringMilenix += string.Format("User={0};Password={1};", node.Attributes["UserID"].Value, node.Attributes["Password"].Value);
                    }
                    else { throw new Exception("FENMERO connection setting not found."); }
                }
                catch (Exception ex)
                {
                        ShowMessageBox("Error Loading Milenix configuration file: \n\n" + ex.Message,
                                 "Programming Points Error",
                                  MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                                     MessageBoxDefaultButton.Button1);

                }
            }

        }
    
        /// <summary>
        /// Milenix provided view fields
        /// </summary>
        /// <param name="viewType">ViewTypes</param>
        /// <returns>List of Milenix provided view fields</returns>
        public override List<ViewField> GetAdditionalViewFields(ViewTypes viewType)
        {
            List<ViewField> availableColumns = new List<ViewField>();

            // The list starts empty, so inserting at index 0 gives the same result as appending;
            // the list holds only the database-defined fields.
            availableColumns.InsertRange(0, BuildCustomViewFields());
            return availableColumns;
        }

        #endregion Public Overridable Members
        #region Support

        /// <summary>
        /// Assemples Milenix custom view fields from the FenmeRo.Custom-View table
        /// </summary>
        /// <returns>List of Milenix provided view fields</returns>
        List<ViewField> BuildCustomViewFields()
        {
            List<ViewField> ViewFields = new List<ViewField>();

            try
            {
                if (sConnectionStringMilenix != null)
                {
                    // An invalid connection string makes this constructor throw, and the outer
                    // catch reports that error.
                    using (SqlConnection vConnection = new SqlConnection(sConnectionStringMilenix))
                    {
                        using (SqlCommand vCommand = new SqlCommand("[FENMERO].[Get-CustomViewFields]", vConnection))
                        {
                            vCommand.CommandType = CommandType.StoredProcedure;
                            try
                            {
                                vConnection.Open();
                                // The reader is not in a using block, so it is closed explicitly
                                // further down before the connection is closed.
                                SqlDataReader vReader = vCommand.ExecuteReader();

                                if (vReader.HasRows) //get the next row if there is one                                   
                                {
                                    while (vReader.Read())
                                    {
                                        // int.Parse throws on a non-numeric ColumnWidth; the inner
                                        // catch then stops the loop, and fields from earlier rows
                                        // are still returned. FieldType and DBTable keys are
                                        // matched without regard to case, and an unknown key gives
                                        // the enum's default value. Type.GetType returns null for
                                        // a type name it cannot resolve.
                                        ViewField field = ViewColumn.FillField(vReader["Name"].ToString(),
                                        vReader["BackendName"].ToString(),
                                        vReader["DBColumnName"].ToString(),
                                        int.Parse(vReader["ColumnWidth"].ToString()),
                                        EnumHelpers.GetEnumObjectByKey<ViewFieldType>(vReader["FieldType"].ToString()),
                                        EnumHelpers.GetEnumObjectByKey<ViewFieldDBTable>(vReader["DBTable"].ToString()),
                                        Type.GetType(vReader["ColumnType"].ToString()));
                                        field.CustomTableName = vReader["CustomTableName"].ToString();
                                        field.ColumnType = Type.GetType(vReader["ColumnType"].ToString());
                                        // An empty or unknown CustomForeignKeyTable gives
                                        // ViewFieldDBTable's default value rather than an error.
                                        field.CustomForeignKeyTable = EnumHelpers.GetEnumObjectByKey<ViewFieldDBTable>(vReader["CustomForeignKeyTable"].ToString());
                                        field.CustomForeignKeyColumnName = vReader["CustomForeignKeyColumnName"].ToString();
                                        
                                        ViewFields.Add(field);
                                    }
                                }

                                vReader.Close();
                           }
                            catch (Exception ex)
                            {
                                    ShowMessageBox("Error adding custom view field \n\n" + ex.Message,
                                     "Programming Points Error",
                                      MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                                         MessageBoxDefaultButton.Button1);

                            }
                            finally
                            {
                                // Runs on both success and failure; the enclosing using also
                                // disposes the connection.
                                if (vConnection.State != ConnectionState.Closed) vConnection.Close();
                            }

                        }
                    }
                }

            }
            catch (Exception ex)
            {
                    // Catches errors raised outside the inner try, such as a bad connection
                    // string. The text refers to the configuration file even when the failure
                    // happens here.
                    ShowMessageBox("Error Loading Milenix configuration file: \n\n" + ex.Message,
                             "Programming Points Error",
                              MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                                 MessageBoxDefaultButton.Button1);

            }

            return ViewFields;
        }


        /// <summary>
        /// Shows a message box owned by the current process' main window
        /// </summary>
        /// <param name="Message">Message</param>
        /// <param name="Caption">Caption</param>
        /// <param name="Buttons">MessageBoxButtons</param>
        /// <param name="Icon">MessageBoxIcon</param>
        /// <param name="DefaultButton">MessageBoxDefaultButton</param>
        /// <returns>Message Box result</returns>
        private static DialogResult ShowMessageBox(string Message, string Caption, MessageBoxButtons Buttons, MessageBoxIcon Icon, MessageBoxDefaultButton DefaultButton )
        {
                Process currProcess = Process.GetCurrentProcess();
                WindowWrapper win = null;
                // MainWindowHandle is IntPtr.Zero when the process has no main window (always under
                // Mono, whose message box refuses an owner with no window): the box then has no owner.
                if (currProcess != null && currProcess.MainWindowHandle != IntPtr.Zero)
                {
                    win = new WindowWrapper(currProcess.MainWindowHandle);
                }

                // When win is non-null the dialog is modal to the main window; otherwise it has no
                // owner.
                if (win != null)
                    return MessageBox.Show(win, Message, Caption, Buttons, Icon, DefaultButton);
                else
                    return MessageBox.Show(Message, Caption, Buttons, Icon, DefaultButton);
       }
        
      #endregion Support
    }
}
