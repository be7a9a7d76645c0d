using System.Collections.Generic;
using Xunit;

namespace PKConformanceRulesLibrary.Tests
{
    public class ImageQueryTests
    {
        [Fact]
        public void TheWholePKImageQueriesReadTheColumnsThePKTablesHold()
        {
            // The answer tables name an answer by BackendName (as the configurator's and editor's
            // reads of Answers and DimensionAnswers do), and the InfoLink of a table is InfoLinkURL.
            ImageValidationHelper helper = new ImageValidationHelper();
            string message;
            Assert.True(helper.ValidateInputParamters(new Dictionary<string, decimal> { { "IgnoreUnansweredAnswers", 1 } }, out message));
            string answers = helper.GetAnswersSqlCommand(false, true);
            Assert.Contains("FROM dbo.Answers WITH (NOLOCK) WHERE HelpImage IS NOT NULL AND BackendName <> @Answer", answers);
            Assert.Contains("FROM dbo.DimensionAnswers WITH (NOLOCK) WHERE HelpImage IS NOT NULL AND BackendName <> @Dimension", answers);

            Assert.Contains("SELECT 'Product Tree' AS TableName, InfoLinkURL AS ImageName FROM dbo.Tree WITH (NOLOCK) WHERE InfoLinkURL IS NOT NULL",
                helper.GetInfoLinksSqlCommand(false));
        }
    }
}
