/*
 * Checks that an error dialog built from a chain of seven nested exceptions reports only the
 * outermost five, each with its message and type. It also checks that the dialog fills in the
 * machine name and the environment variable list. Controls are looked up by name anywhere inside
 * the dialog, and a missing name yields null instead of throwing, which the last assert relies on.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.Errorhandler.Tests
{
    public class ErrorHandlerTests
    {
        /// <summary>
        /// Builds from the innermost level outward, so Chain(7) returns level 1 wrapping level 2,
        /// and so on down to level 7. Only level 2 is an ArgumentException, and a depth of 0
        /// returns null.
        /// </summary>
        private static Exception Chain(int depth)
        {
            Exception error = null;
            for (int i = depth; i >= 1; i--)
                error = i == 2 ? new ArgumentException("level " + i, error) : new InvalidOperationException("level " + i, error);
            return error;
        }

        private static Control Find(Control parent, string name)
            => parent.Controls.Find(name, true).FirstOrDefault();

        [Fact]
        public void ErrorDialog_ShowsTheFirstFiveExceptions_AndTheEnvironment()
        {
            // The dialog is built but never shown; its controls already exist for the checks.
            using (var dialog = new ErrorHandler(Chain(7)))
            {
                var text = Find(dialog, "textError").Text;
                Assert.Equal(5, Regex.Matches(text, "Error Message : ").Count);
                Assert.Contains("Error Message : level 1", text);
                Assert.Contains("Error Type : System.ArgumentException", text);
                Assert.Contains("Error Message : level 5", text);
                Assert.DoesNotContain("level 6", text);

                Assert.Equal(Environment.MachineName, Find(dialog, "textMachineName").Text);
                Assert.True(((ListView)Find(dialog, "listViewEnvVar")).Items.Count > 0);
                // No support contacts are configured, so there is no Support tab.
                Assert.Null(Find(dialog, "linkLabelEmail"));
            }
        }
    }
}
