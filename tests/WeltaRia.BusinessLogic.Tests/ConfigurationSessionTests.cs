/*
 * Starts new-line configuration sessions through the public constructor and checks the
 * product-selection questions and starts from a favorite. BrandThree is a remoting proxy for the
 * data access interface. It answers the brand ID, app config, product tree and window set images,
 * and gives every other call a default value. The two favorite tests back the application object
 * with a server data access subclass and with a local SQLite store. Each holds a brand 3 favorite
 * without a unit configuration, and both tests expect the same rejection message.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>A configuration session (WeltaRia.BusinessLogic) as the configurator (WeltaRia.Client) starts one.</summary>
    public class ConfigurationSessionTests
    {
        /// <summary>Brand 3's data access: its product tree is two categories, the first offering window set 5.</summary>
        private class BrandThree : RealProxy
        {
            /// <summary>
            /// Built once per proxy, so get_ParadigmPlusAppConfig returns the same object on every
            /// call.
            /// </summary>
            private readonly ParadigmPlusAppConfig _appConfig = new ParadigmPlusAppConfig(string.Empty, System.IO.Path.GetTempPath());

            public BrandThree() : base(typeof(IAppDataAccess))
            {
            }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                // The default is set first and the switch overrides it by method name. Property
                // reads arrive as their get_ accessor names.
                object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                switch (call.MethodName)
                {
                    case "get_CurrentBrandID":
                        value = 3;
                        break;
                    case "get_ParadigmPlusAppConfig":
                        value = _appConfig;
                        break;
                    case "BuildProductTreeList":
                        value = new TreeNodeList
                        {
                            new NormalTreeNode { ID = 1, BrandID = 3, DisplayName = "Windows", NodeType = TreeNodeType.Category },
                            new NormalTreeNode { ID = 2, BrandID = 3, DisplayName = "Doors", NodeType = TreeNodeType.Category },
                        };
                        break;
                    case "GetWindowSetImages":
                        value = new WindowSetImagesList();
                        // Only category 1 (Windows) yields an image: window set 5, named Casement.
                        // Any other node ID gets an empty list.
                        if ((int)call.Args[0] == 1)
                            ((WindowSetImagesList)value).Add(new WindowSetImages { BrandID = 3, WindowSetID = 5, Name = "Casement" });
                        break;
                }
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        [Fact]
        public void ANewLineStartsOnProductSelectionOfferingTheBrandsProductTreeNodeByNode()
        {
            // The group takes its config through the proxy's own property, which returns the
            // proxy's shared object.
            var dataAccess = (IAppDataAccess)new BrandThree().GetTransparentProxy();
            var group = new WindowGroup { DataAccess = dataAccess, ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig };
            // The same data access is passed twice, once directly and once wrapped in
            // MultiBrandDataAccess, along with the name "Main".
            var configInfo = new ConfigurationSessionParameters(null, null, null, new clsQuotation(), false, false, dataAccess, new MultiBrandDataAccess(dataAccess), "Main",
                ManufacturerMeasurementTypes.English, 0.125f, false, false, null, false, 1, false, false, false, false, null, null, null, null,
                null, group, null, false, null, false, null, null, null, false, null, null, false);

            var session = new ConfigurationSession(configInfo, ConfigurationSessionContexts.NewLine);

            // A new line begins in product selection, with one section holding a single top-level
            // question.
            Assert.Equal(CurrentConfiguratorState.ProductSelectionForNewLine, session.CurrentConfiguratorState);
            var top = session.QuestionSections.Single().SubQuestions.Single();
            Assert.Equal(BusinessLogicQandA.TOP_LEVEL_PRODUCT_SELECTION_QUESTION_ID, top.UniqueIdentifier);
            // The answers are the two category nodes in tree order, and none is selected.
            var answers = session.GetAnswerTagsForQuestion(top, false, false, out var selected).ToList();
            Assert.Equal(new[] { "Windows", "Doors" }, answers.Select(a => a.TreeNode.DisplayName));
            Assert.Null(selected);

            // Choosing Windows returns null and adds a second sub-question for the Windows node.
            // Its answers come from GetWindowSetImages called with node ID 1.
            Assert.Null(session.ApplyMultichoiceAnswer(top, answers[0], false));

            var windows = session.QuestionSections.Single().SubQuestions[1];
            Assert.Equal("Windows", windows.TreeNode.DisplayName);
            var image = session.GetAnswerTagsForQuestion(windows, false, false, out selected).Single();
            Assert.Equal(ProductTreeImageType.WindowSet, image.ProductTreeImageKind);
            Assert.Equal(5, ((WindowSetImages)image.ProductTreeImage).WindowSetID);
        }

        /// <summary>The server database, holding the user's favorite of brand 3, saved with no line.</summary>
        private class FavoriteWithoutLine : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            /// <summary>
            /// Returns a favorite with the requested ID and brand 3 and nothing else, whatever
            /// loadUnitConfiguration is.
            /// </summary>
            public override Favorite GetUserFavorite(int favoriteID, bool loadUnitConfiguration)
            {
                return new Favorite { FavoriteID = favoriteID, BrandID = 3 };
            }
        }

        /// <summary>A configuration that names no favorite calls it a My Favorite, the ApplicationConfiguration assembly's own name for it, when a new line can't start from it.</summary>
        [Fact]
        public void AFavoriteANewLineCannotStartFromIsNamedAMyFavoriteWhenTheConfigurationNamesNone()
        {
            var dataAccess = (IAppDataAccess)new BrandThree().GetTransparentProxy();
            var group = new WindowGroup { DataAccess = dataAccess, ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig };
            // The application object pairs a default application configuration with the server
            // data access, and is passed in the parameters' application slot.
            var app = new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration(), DataAccess = new FavoriteWithoutLine() };
            var configInfo = new ConfigurationSessionParameters(null, null, null, new clsQuotation(), false, false, dataAccess, new MultiBrandDataAccess(dataAccess), "Main",
                ManufacturerMeasurementTypes.English, 0.125f, false, false, null, false, 1, false, false, false, false, app, null, null, null,
                null, group, null, false, null, false, null, null, null, false, null, null, false);
            var session = new ConfigurationSession(configInfo, ConfigurationSessionContexts.NewLine);

            // The method returns a message string. With a default configuration, the favorite is
            // named "My Favorite".
            Assert.Equal("This My Favorite is not valid for the current quote.", session.TryInitiateSessionFromMyFavorite(7));
        }

        /// <summary>On the local store, the favorite the user saved there is found (it was said not to exist); saved with no line, no line can start from it.</summary>
        [Fact]
        public void AFavoriteSavedInTheLocalStoreIsFoundByItsID()
        {
            // Each run uses a unique temp folder ending in a separator, because the database path
            // below is built by concatenation.
            string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "favorite" + Guid.NewGuid().ToString("N")) + System.IO.Path.DirectorySeparatorChar;
            System.IO.Directory.CreateDirectory(folder);
            try
            {
                // An SQLite store in that folder. The favorite is saved under the store's own
                // UserID, so it belongs to the current user.
                var local = new ZALDETIA.LocalDataAccess.clsDataAccess(TormeVex.Brands.BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.NewGuid(), null, null);
                local.SaveFavorite(new Favorite { FavoriteID = 7, UserID = local.UserID, BrandID = 3, Name = "Casement" });
                var dataAccess = (IAppDataAccess)new BrandThree().GetTransparentProxy();
                var group = new WindowGroup { DataAccess = dataAccess, ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig };
                var app = new ZALDETIA.ApplicationObject.clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration(), DataAccess = local };
                var configInfo = new ConfigurationSessionParameters(null, null, null, new clsQuotation(), false, false, dataAccess, new MultiBrandDataAccess(dataAccess), "Main",
                    ManufacturerMeasurementTypes.English, 0.125f, false, false, null, false, 1, false, false, false, false, app, null, null, null,
                    null, group, null, false, null, false, null, null, null, false, null, null, false);
                var session = new ConfigurationSession(configInfo, ConfigurationSessionContexts.NewLine);

                // The favorite is found but has no line, so the same rejection message is
                // expected.
                Assert.Equal("This My Favorite is not valid for the current quote.", session.TryInitiateSessionFromMyFavorite(7));
            }
            finally
            {
                // Pooled connections can hold the database file open, so the pools are cleared
                // before the folder is deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                System.IO.Directory.Delete(folder, true);
            }
        }
    }
}
