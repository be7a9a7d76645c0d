/*
 * Checks that NumberParser turns a bare fraction, a mixed number and a feet-and-inches text into
 * inches.
 */
using Xunit;

namespace TormeVex.Tests
{
    public class NumberParserTests
    {
        [Fact]
        public void ParseToInches_ReadsAFractionOfTwoDigitsWhole()
        {
            // WeltaRia.Grille's grille wizard reads a numeric answer this way.
            NumberParser parser = new NumberParser();

            Assert.Equal(0.9375f, parser.ParseToInches("15/16"));
            Assert.Equal(1.6875f, parser.ParseToInches("1 11/16"));
            // 2 feet give 24 inches, plus 6 1/2, so 30.5.
            Assert.Equal(30.5f, parser.ParseToInches("2' 6-1/2\""));
        }
    }
}
