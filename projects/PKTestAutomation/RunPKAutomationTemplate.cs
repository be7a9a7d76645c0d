/*
 * Console entry point that runs one test template, chosen by the integer ID given as the only
 * command-line argument. It sets up logging and the application object, then loads the template
 * from the remote database. It stops with a logged message when the argument, the template, the
 * active flag or the run-as user cannot be used; from the active check onward, each of these stops
 * also sends an error e-mail through the helper. For database conformance rule templates it hands
 * the run to RunPKDatabaseTests and logs success when that returns true.
 */
using System;
using System.IO;
using System.Reflection;
using ZALDETIA.ApplicationObject;
using WeltaRia.Log;
using TormeVex;
using System.Data.SqlClient;
using WeltaRia;
using TormeVex.Brands;
using TormeVex.Configurator;

namespace PKTestAutomation
{
    class RunPKAutomationTemplate
    {
        #region enums
        #endregion enums


        #region methods
        static void Main(string[] args)
        {
            // have to do this to load correctly
            Directory.SetCurrentDirectory((new FileInfo(Assembly.GetExecutingAssembly().Location)).Directory.FullName);

            WeltaRia.Log.LogUtility log = null;
            clsApplicationObject app = null;
            bool success = false;

            try
            {
                // create logging object
                log = new WeltaRia.Log.LogUtility(Directory.GetCurrentDirectory(), "RunPKTestTemplate.log");
                log.PostMessage(Strings.BeginRunPKTestTemplateProcess);

                // setup app object
                app = new clsApplicationObject(Directory.GetCurrentDirectory());
                // Sets the version from the newest local PK configurator version before the remote
                // SQL data access is created on the next line.
                app.VersionIDNoAppDomain = app.LocalDataAccess.GetNewestVersion(app.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.PK), true, false).Version;
                app.CreateRemoteDataAccessSQL(true);


                // get the template
                PKTestTemplate template;
                int templateID = -1;
                string message = string.Empty;
                string errmessage = string.Empty;
                // Any argument count other than one ends the run, and so does a non-integer
                // argument. No e-mail is sent in either case because no template has been loaded
                // yet.
                if (args.Length == 1)
                {
                    if (!int.TryParse(args[0], out templateID))
                    {
                        log.PostMessage(Strings.PKTestTemplateIDMustBeProvidedInIntegerFormat);
                        return;
                    }
                }
                else
                {
                    errmessage = Strings.ConformanceRuleTemplateNotSpecifiedPleaseSeeTheDocumentation;
                    log.PostMessage(errmessage);
                    return;
                }

                // load the template
                template = app.RemoteDataAccessSQL.GetPKTestTemplate(templateID);
                if (template == null)
                {
                    errmessage = Strings.InvalidTemplateIdUnableToLoadTemplateFromDatabase;
                    log.PostMessage(errmessage);
                    return;
                }
                                                
                // create the automation helper to send emails
                PKAutomationHelper helper = new PKAutomationHelper(app, log, template);

                // check if the template is active
                if (!template.Active)
                {
                    errmessage = Strings.TemplateIsInactiveUnableToProceedWithRunningTemplate;
                    log.PostMessage(errmessage);
                    helper.SendErrorEmail(errmessage);
                    return;
                }

                // setup the user information
                if (template.RunAsUser != Guid.Empty)
                {
                    // Looks the user up by the template's run-as GUID; an empty user name
                    // afterwards is treated as user not found.
                    app.FillUserFromSqlServer(template.RunAsUser, null);
                    if (string.IsNullOrEmpty(app.User.UserName))
                    {
                        errmessage = Strings.UnableToFindUserSpecifiedInTemmplateUnableToProceedWithTesting;
                        log.PostMessage(errmessage);
                        helper.SendErrorEmail(errmessage);
                        return;
                    }
                    else
                    {
                        // Both data access objects get the user ID, so later local and remote
                        // calls run as the template's user.
                        app.LocalDataAccess.UserID = app.User.UserID;
                        app.RemoteDataAccessSQL.UserID = app.User.UserID;
                    }
                }
                else
                {
                    errmessage = Strings.InvalidUserSpecifiedUnableToProceedWithTesting;
                    log.PostMessage(errmessage);
                    helper.SendErrorEmail(errmessage);
                    return;
                }
                               
                // run the test
                if (template.Type == PKAutomationTemplateTypeEnum.DatabaseConformanceRules)
                {
                    // run a database only set of tests
                    RunPKDatabaseTests databaseTests = new RunPKDatabaseTests(app, template, log, helper);

                    // For any other template type, success stays false and no success message is
                    // logged.
                    success = databaseTests.RunLogic();
                }

                if (success)
                {
                    message = string.Format(Strings.PKAutomationCompletedSuccessfullyForTemplate0, template.Name);
                    log.PostMessage(message);
                }
            }

            catch (Exception ex)
            {
                // If the log constructor itself threw, log is still null and the exception is
                // written to standard error instead.
                if (log != null)
                    log.PostMessage(ex);
                else
                    Console.Error.WriteLine(ex);
            }

            finally
            {
                // Because this is in finally, the completion message is also logged after each
                // early return above.
                if (log != null)
                    log.PostMessage(Strings.PKAutomationComplete);
            }
        }
        #endregion methods
    }
}
