using System;
using System.Data.Common;
using System.IO;
using TormeVex.Security;
using WeltaRia;
using Xunit;

namespace WeltaRiaEditor.TemplatesLogicCore.Tests
{
    public class EditorAppObjectTests
    {
        [Fact]
        public void TheEditorAppObjectIsNotCreatedWhenItsPKDatabaseServerIsUnreachable()
        {
            // As PKTestAutomation's database tests create it: the PK tools config read from its folder, then the
            // shared instance for the signed-in user. The PK database points at this machine, on a
            // port no server listens on.
            string folder = Path.Combine(Path.GetTempPath(), "EditorAppObjectTests" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<pktools><config SqlServerConnectionString=\"Server=127.0.0.1,1;Database=PKPlus;User ID=editor;Password=editor;Connect Timeout=2\" /></pktools>",
                    Path.Combine(folder, "pktools.config.enc"));
                PKToolsConfig config = new PKToolsConfig(PKToolsConfig.PKTools.PKAutomation, folder);
                config.LoadConfiguration();
                ZALDETIA.User.clsUser user = new ZALDETIA.User.clsUser { UserID = Guid.NewGuid(), UserName = "demo" };

                Assert.ThrowsAny<DbException>(() => EditorAppObject.Instance(user, null, config));
                Exception ex = Assert.Throws<Exception>(() => EditorAppObject.Instance());
                Assert.Contains("needs to be initialized", ex.Message);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
