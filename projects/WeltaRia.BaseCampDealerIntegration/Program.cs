using TormeVex.Credentials;
using System;
using System.IO;
using System.Xml;

namespace WeltaRia.BaseCampDealerIntegration
{
    /// <summary>
    /// Separate application that takes the quote data from the client to the BOX.
    /// 
    /// The .NET Remoting Integration Handler uses this application to send the quote data to the BOX.  This application gets the user ID and
    /// password for the BOX and then reads data from the Inputs.xml file.  It then uses the QuoteProcessor to send the information.
    /// </summary>
    public class Program
    {
        #region --Main Logic--
        public static void Main(string[] args)
        {
            // With fewer than two arguments the process exits without writing Outputs.xml. The
            // first argument is the client directory and the second is the credential server ID.
            if (args != null && args.Length >= 2)
            {
                // Starts as failure so an early exception still reports a non-zero code.
                int ReturnCode = 1;
                string Error = string.Empty;
                string StandardQuoteSerialization = string.Empty;

                // Must run before DoMainLogic so the client's assemblies can be resolved while it
                // runs. The instance is kept alive by the event subscription.
                new AssemblyResolver(args[0]);

                //  Get the Current Directory for use in multiple spots.
                string CurrentDirectory = AssemblyResolver.CurrentDirectory;

                try
                {
                    DoMainLogic(CurrentDirectory, args[1], out ReturnCode, out Error, out StandardQuoteSerialization);
                }
                catch (Exception Ex)
                {
                    //  Fail - Set the error and return a non-zero result.
                    ReturnCode = 1;
                    // The full exception text, including the stack trace, goes into the Error
                    // attribute.
                    Error = Ex.ToString();
                }
                finally
                {
                    //  Fill in the Outputs.xml
                    try
                    {
                        XmlDocument OutputsXMLDoc = new XmlDocument();
                        XmlElement OutputsElement = OutputsXMLDoc.CreateElement("Outputs");
                        XmlAttribute OutputAttribute = OutputsXMLDoc.CreateAttribute("ReturnCode");
                        OutputAttribute.Value = ReturnCode.ToString();
                        OutputsElement.Attributes.Append(OutputAttribute);
                        OutputAttribute = OutputsXMLDoc.CreateAttribute("Error");
                        OutputAttribute.Value = Error;
                        OutputsElement.Attributes.Append(OutputAttribute);
                        OutputsXMLDoc.AppendChild(OutputsElement);

                        // Outputs.xml is written on both success and failure; the debug quote copy
                        // is written only when it is non-empty.
                        File.WriteAllText(Path.Combine(CurrentDirectory, "Outputs.xml"), OutputsXMLDoc.OuterXml);

                        if (!String.IsNullOrEmpty(StandardQuoteSerialization))
                        {
                            File.WriteAllText(Path.Combine(CurrentDirectory, "StandardQuoteSerialization.xml"), StandardQuoteSerialization);
                        }
                    }
                    catch
                    {
                        //  If we fail writing the file, it means the whole process failed, so do NOT overwrite what might be
                        //  in the Outputs.xml.  The .NET Remoting Integration Handler will error out with a timeout issue, which will be better.
                    }
                }
            }
        }

        #region --Subfunctions--
        /// <summary>
        /// Does the main logic, which gets the user info, reads the input file, and then sends it off to the BOX.
        /// </summary>
        /// <param name="CurrentDirectory">Directory the application is executing from.</param>
        /// <param name="ServerIDForUserCredentials">Server ID used for getting the user ID and password.</param>
        /// <param name="ReturnCode">Return code, which is 0 if successful.</param>
        /// <param name="Error">Error message, which is null or blank if successful.</param>
        /// <param name="StandardQuoteSerialization">Standard quote serialization for debugging purposes.</param>
        public static void DoMainLogic(string CurrentDirectory, string ServerIDForUserCredentials, out int ReturnCode, out string Error, out string StandardQuoteSerialization)
        {
            //  Get the User Credentials
            UserInfo Credentials = new NamedPipesCredentialsExchangeClient().ReadData(ServerIDForUserCredentials, 10000);

            //  Create the QuoteProcessor object, which does most of the work needed for this application..
            QuoteProcessor Processor = new QuoteProcessor(File.ReadAllText(Path.Combine(CurrentDirectory, "Inputs.xml")), Credentials.UserName, Credentials.Password);
            // 0 means success. A value that cannot convert throws here, and Main catches it as a
            // failure.
            ReturnCode = Convert.ToInt32(Processor.ReturnCode);
            Error = Processor.Error;
            StandardQuoteSerialization = Processor.StandardQuoteSerialization;
        }
        #endregion

        #endregion
    }
}
