/*
 * Checks the configuration section classes that parse XML on their own. These cover translation
 * strings read from an encrypted per-culture file, an archive's connection string, quote header
 * fields, invoice measurement lists and new-quote questions. Each test builds a section from
 * literal XML and asserts what was parsed. The assertions include how comments, blanks, bad values
 * and missing required elements are handled.
 */
using System;
using System.IO;
using System.Linq;
using TormeVex.Security;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.ApplicationConfiguration.Tests
{
    public class ConfigurationSectionTests
    {
        [Fact]
        public void TranslationConfiguration_ReadsEncryptedStringsOfItsCulture()
        {
            // A random culture name gives a folder that no real localization or other run uses.
            // The path is relative, so the folder is made under the current directory, and the
            // finally block deletes it with its contents.
            string culture = "zz-" + Guid.NewGuid().ToString("N");
            string folder = Path.Combine("Localizations", culture);
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<TranslationStrings><config CreatingNewQuote=\"Nouveau devis\" ThisQuoteIsReadOnly2=\"Lecture seule\" /></TranslationStrings>",
                    Path.Combine(folder, "TranslationStrings.xml"));

                TranslationConfiguration strings = new TranslationConfiguration(culture);

                Assert.Equal("Nouveau devis", strings.CreatingNewQuote);
                Assert.Equal("Lecture seule", strings.ThisQuoteIsReadOnly2);
                // An attribute absent from the file reads back as an empty string, not null.
                Assert.Equal(string.Empty, strings.ThisQuoteIsReadOnly);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ArchiveConfiguraton_PointsConnectionStringAtArchiveDatabase()
        {
            ArchiveConfiguraton archive = new ArchiveConfiguraton(
                "<Archive><DisplayName>2019</DisplayName><ArchiveConnectionString>Server=A;Initial Catalog=Live;User=u</ArchiveConnectionString>" +
                "<ArchiveFENMERODatabase>Arch2019</ArchiveFENMERODatabase><SourceServerName>SRV1</SourceServerName></Archive>");

            // The expected string replaces only the Initial Catalog value with the
            // ArchiveFENMERODatabase value. The server and user parts of ArchiveConnectionString
            // are kept.
            Assert.Equal("Server=A;Initial Catalog=Arch2019;User=u", archive.ArchiveDatabaseConnectionString(ArchiveDatabaseType.TrackPoint));
            // The source server name comes back wrapped in square brackets.
            Assert.Equal("[SRV1]", archive.SourceServerName);
        }

        [Fact]
        public void BaseQuoteHeaderConfiguration_LoadsFieldsInOrder_WithResourceDefaults()
        {
            // Both ref arguments start null. The constructor fills sBusinessSegment from the
            // BusinessSegment field's Name, and sOrderType stays null because the XML has no
            // OrderType element.
            string sBusinessSegment = null, sOrderType = null;
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml("<Header><HideShipping>true</HideShipping>" +
                "<BusinessSegment><Visible>true</Visible><Name>Segment</Name><MaxLength>20</MaxLength></BusinessSegment>" +
                "<Configurable1><Visible>false</Visible><Name>Color</Name><ControlType>ComboBox</ControlType></Configurable1>" +
                "<CustomHeaderStringIntPairs><pair><string>Red</string><int>1</int></pair><pair><string>Bad</string><int>x</int></pair></CustomHeaderStringIntPairs></Header>");

            BaseQuoteHeaderConfiguration header = new BaseQuoteHeaderConfiguration(doc.DocumentElement, ref sBusinessSegment, ref sOrderType);

            Assert.True(header.HideShipping);
            Assert.Equal("Segment", sBusinessSegment);
            Assert.Null(sOrderType);
            // Order numbers count fields from 1 in document order, so the hidden Configurable1
            // still gets 2.
            Assert.Equal(new[] { 1, 2 }, new[] { header.ConfigValues["BusinessSegment"].Order, header.ConfigValues["Configurable1"].Order });
            Assert.Equal(BaseQuoteHeaderConfiguration.BaseQuoteHeaderFieldControlTypes.ComboBox, header.ConfigValues["Configurable1"].ControlType);
            // The XML sets no validation message, so a default message is expected.
            Assert.Equal("Purchase Order does not meet defined format.", header.ConfigValues["BusinessSegment"].ValidationRegExErrorMessage);
            Assert.Equal(1, header.StringIntPairs["Red"]);
            // The pair whose int is x is dropped rather than failing the load, which leaves only
            // Red.
            Assert.Single(header.StringIntPairs);

            // CloneFields returns writeable copies. Renaming the copy leaves the header's own
            // field named Segment, while copied values such as MaxLength 20 carry over.
            BaseQuoteHeaderFieldWriteable copy = header.CloneFields()["BusinessSegment"];
            copy.SetName("Changed");
            Assert.Equal(20, copy.MaxLength);
            Assert.Equal("Segment", header.ConfigValues["BusinessSegment"].Name);
        }

        [Fact]
        public void BaseQuoteHeaderConfiguration_PassesOverXmlComments()
        {
            BaseQuoteHeaderConfiguration header = new BaseQuoteHeaderConfiguration("<Header><!-- fields -->" +
                "<PONumber><Visible>true</Visible><Name>PO</Name></PONumber><!-- shipping -->" +
                "<ShippingTabConfiguration><Entry><Field>City</Field><MaxLength>30</MaxLength></Entry><!-- more later --></ShippingTabConfiguration></Header>");

            // Comments inside and between elements are skipped. They count neither as fields nor
            // as shipping entries, so PONumber is still order 1.
            Assert.Equal(1, header.ConfigValues["PONumber"].Order);
            Assert.Single(header.ConfigValues);
            Assert.Equal(30, header.ShippingFieldLength["City"]);
            Assert.Single(header.ShippingFieldLength);
        }

        [Fact]
        public void BaseQuoteHeaderField_WithoutVisible_Throws()
        {
            // Visible is required on every field, and a missing one is reported with the field's
            // element name. Assert.Throws expects the exact type Exception, not a subclass.
            Exception ex = Assert.Throws<Exception>(() => new BaseQuoteHeaderConfiguration("<Header><PONumber><Name>PO</Name></PONumber></Header>"));
            Assert.Contains("Visible field not specified for the PONumber", ex.Message);
        }

        [Fact]
        public void BaseQuoteHeaderField_WithAnUnknownDealerClientType_Throws()
        {
            // DealerClientTypes values are checked, and an unknown value throws a message naming
            // both the value and the field.
            Exception ex = Assert.Throws<Exception>(() => new BaseQuoteHeaderConfiguration("<Header><PONumber><Visible>true</Visible><Name>PO</Name>" +
                "<DealerClientTypes>Bilder</DealerClientTypes></PONumber></Header>"));
            Assert.Contains("Invalid DealerClientTypes value 'Bilder' for the PONumber", ex.Message);
        }

        [Fact]
        public void BaseInvoiceCreatorConfiguration_CollectsMeasurementsInDocumentOrder()
        {
            // ConvertMeasurement elements are found at any depth, including inside Group. Values
            // are trimmed, all-blank values are dropped and elements with other names are ignored,
            // which gives Width then Height.
            BaseInvoiceCreatorConfiguration invoice = new BaseInvoiceCreatorConfiguration(
                "<Invoice><!-- conversions --><ConvertMeasurement value=\" Width \" /><Group><ConvertMeasurement value=\"Height\" /></Group>" +
                "<ConvertMeasurement value=\" \" /><Other value=\"Area\" /></Invoice>");

            Assert.Equal(new[] { "Width", "Height" }, invoice.ConvertMeasurementList);
        }

        [Fact]
        public void NewQuoteQuestionsConfig_ReadsEachQuestion()
        {
            // The lowercase date still maps to the Date control type.
            NewQuoteQuestionsConfig questions = new NewQuoteQuestionsConfig(
                "<NewQuoteQuestions><Question><Key>InstallDate</Key><ControlType>date</ControlType><Caption>Install on</Caption>" +
                "<Required>True</Required><ControlSettings><ControlSetting>FutureOnly</ControlSetting><ControlSetting>Soon</ControlSetting></ControlSettings></Question>" +
                "<Question><Key>Color</Key><ControlType>DropDown</ControlType><Values><Value>Red</Value><Value></Value><Value>Blue</Value></Values></Question></NewQuoteQuestions>");

            NewQuoteQuestion date = questions.Questions[0];
            Assert.Equal(NewQuoteQuestionControlType.Date, date.ControlType);
            Assert.True(date.Required);
            // Only FutureOnly is kept; the unrecognized Soon is left out.
            Assert.Equal(new[] { NewQuoteQuestionControlSettings.FutureOnly }, date.ControlSettings);
            // The empty Value element is skipped, leaving Red and Blue.
            Assert.Equal(new[] { "Red", "Blue" }, questions.Questions[1].Values);
            // With no default answer in the XML, the default answer is an empty string.
            Assert.Equal(string.Empty, questions.Questions[1].DefaultAnswer);
        }
    }
}
