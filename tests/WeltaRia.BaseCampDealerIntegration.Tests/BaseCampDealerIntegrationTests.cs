/*
 * Covers two parts. The first is BaseCampDealerIntegrationConfiguration, parsed from an XML string
 * with two flags that decide whether optional sections are read. The second is AssemblyResolver,
 * created over a client folder, which is expected to find assemblies in its subfolders, copy them
 * beside the program and load them. The resolver cases compile a tiny assembly under a unique name
 * into the client folder, and Dispose removes the copy and the folder afterwards.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.CSharp;
using Xunit;

namespace WeltaRia.BaseCampDealerIntegration.Tests
{
    public class BaseCampDealerIntegrationConfigurationTests
    {
        /// <summary>
        /// The custom fields mix usable names with ones that must be left out, and the extra data
        /// fields repeat a name.
        /// </summary>
        const string Xml =
            "<BaseCampDealerIntegration>" +
            "<CustomFields><QuoteField3/><LineItemField12/><LineItemNotes2/><ClientExtraField25/><QuoteCustomTiny1/>" +
            "<QuoteField2a/><NoSuchField4/><QuoteField/><quotefield1/></CustomFields>" +
            "<LineItemExtraDataFields><Field>Color</Field><Field>Color</Field></LineItemExtraDataFields>" +
            "<LineItemOptionsConfiguration AddLineItemOptions='true'/>" +
            "</BaseCampDealerIntegration>";

        [Fact]
        public void CustomFieldsSplitAtFirstDigitIntoQuoteAndLineItemLists()
        {
            var config = new BaseCampDealerIntegrationConfiguration(Xml, true, true);

            // Each name splits at its first digit into a field type and an index, so "QuoteField3"
            // becomes QuoteField and 3. "QuoteField2a", "NoSuchField4", "QuoteField" and
            // "quotefield1" appear in neither list.
            Assert.Equal(new[] { "QuoteField3", "ClientExtraField25", "QuoteCustomTiny1" },
                config.QuoteCustomFields.Select(f => f.FieldType.ToString() + f.Index));
            Assert.Equal(new[] { "LineItemField12", "LineItemNotes2" },
                config.LineItemCustomFields.Select(f => f.FieldType.ToString() + f.Index));
            // A repeated field name is kept, in order.
            Assert.Equal(new[] { "Color", "Color" }, config.LineItemExtraDataFields);
            Assert.NotNull(config.LineItemOptionsConfiguration);
        }

        [Fact]
        public void SectionsNotRequestedAreSkipped()
        {
            // With both flags false, the extra data fields and the options section are skipped,
            // but the custom fields are still read.
            var config = new BaseCampDealerIntegrationConfiguration(Xml, false, false);

            Assert.Null(config.LineItemOptionsConfiguration);
            Assert.Empty(config.LineItemExtraDataFields);
            Assert.Equal(3, config.QuoteCustomFields.Count);
        }
    }

    public class AssemblyResolverTests : IDisposable
    {
        /// <summary>
        /// The unique folder and assembly name keep Assembly.Load from finding an assembly left
        /// over from another run.
        /// </summary>
        readonly string m_sClient = Path.Combine(Path.GetTempPath(), "bcdi-client-" + Guid.NewGuid().ToString("N"));
        readonly string m_sName = "BcdiProbe" + Guid.NewGuid().ToString("N");

        void CompileInto(string sFolder)
        {
            Directory.CreateDirectory(sFolder);
            var oParameters = new CompilerParameters { OutputAssembly = Path.Combine(sFolder, m_sName + ".dll") };
            // Compiles a one-class assembly into the folder; any compiler error fails the case at
            // once.
            var oResults = new CSharpCodeProvider().CompileAssemblyFromSource(oParameters, "public class Probe { }");
            Assert.Empty(oResults.Errors);
        }

        [Fact]
        public void ClientAssemblyInASubfolderIsCopiedBesideTheProgramAndLoaded()
        {
            CompileInto(Path.Combine(m_sClient, "Lib"));
            // Creating the resolver is enough to have it take part in loading; the instance is not
            // kept.
            new AssemblyResolver(m_sClient);

            Assembly oLoaded = Assembly.Load(m_sName);

            string sCopy = Path.Combine(AssemblyResolver.CurrentDirectory, m_sName + ".dll");
            // The assembly is loaded from the copy beside the program, and the original stays in
            // the Lib subfolder.
            Assert.Equal(sCopy, oLoaded.Location);
            Assert.True(File.Exists(Path.Combine(m_sClient, "Lib", m_sName + ".dll")));
        }

        [Fact]
        public void ExcludedSubfoldersAreNotSearched()
        {
            // An assembly placed only in the Images subfolder is not found, so loading it throws
            // FileNotFoundException.
            CompileInto(Path.Combine(m_sClient, "Images"));
            new AssemblyResolver(m_sClient);

            Assert.Throws<FileNotFoundException>(() => Assembly.Load(m_sName));
        }

        /// <summary>
        /// File.Delete does not throw for a missing file, so cleanup also works in the
        /// excluded-folder case, where no copy is made.
        /// </summary>
        public void Dispose()
        {
            File.Delete(Path.Combine(AssemblyResolver.CurrentDirectory, m_sName + ".dll"));
            File.Delete(Path.Combine(AssemblyResolver.CurrentDirectory, m_sName + ".pdb"));
            Directory.Delete(m_sClient, true);
        }
    }
}
