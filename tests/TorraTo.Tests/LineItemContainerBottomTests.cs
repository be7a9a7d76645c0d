using TorraTo.LineItemContainerBottomModule;
using Xunit;

namespace TorraTo.Tests
{
    /// <summary>The line item container bottom: its plain-code parts (the view and SuggestionWhole hold WPF types, which Mono can't load).</summary>
    public class LineItemContainerBottomTests
    {
        [Fact]
        public void TheSuggestionsChangesAndTheFourthExtraFieldReadBackWhatTheyWrite()
        {
            var oAnswer = new SuggestionAnswerChange();
            oAnswer.LoadSerialization(new SuggestionAnswerChange { ABTestAction = "SHOW", QuestionName = "Jamb Extension", AnswerFromName = "No Extension", AnswerToName = "4-9/16\"" }.GetSerialization());
            Assert.Equal(new[] { "SHOW", "Jamb Extension", "No Extension", "4-9/16\"" }, new[] { oAnswer.ABTestAction, oAnswer.QuestionName, oAnswer.AnswerFromName, oAnswer.AnswerToName });
            var oSeries = new SuggestionSeriesChange();
            oSeries.LoadSerialization(new SuggestionSeriesChange { ABTestAction = "SHOW", SeriesFrom = "200", SeriesTo = "400" }.GetSerialization());
            Assert.Equal(new[] { "SHOW", "200", "400" }, new[] { oSeries.ABTestAction, oSeries.SeriesFrom, oSeries.SeriesTo });

            // Field 4: the value, then "|True" only when it is carried to child quotes.
            var oField4 = new AlvevioExtraField4Data("Created via suggestion: X|True");
            Assert.Equal("Created via suggestion: X", oField4.Value);
            Assert.True(oField4.PropagateValueToChildQuotes);
            oField4.PropagateValueToChildQuotes = false;
            Assert.Equal("Created via suggestion: X", oField4.ToString());
            Assert.False(new AlvevioExtraField4Data("abc|maybe").PropagateValueToChildQuotes);
        }
    }
}
