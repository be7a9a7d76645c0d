#if (DEBUG || TESTHARNESS)
using System.Linq;
using System.Collections.Generic;
using System.Configuration;

namespace TormeVex.TestHarness
{
    public static class TestHarnessConfiguration
    {
        #region Methods (2)

        // Public Methods (2) 

        /// <summary>
        /// Gets the custom component names.
        /// </summary>
        /// <value>The custom components.</value>
        public static IEnumerable<string> CustomComponentNames
        {
            get
            {
                return (ConfigurationManager.AppSettings["CustomComponents"] ?? "").Split
                    (
                        new char[] { '|', '+' }
                    ).Select(s => s.Trim());
            }
        }

        public static List<BuilderConfiguration> BuilderSettings()
        {
            return BuilderConfiguration.Load().ToList();
        }
        #endregion Methods
    }
}
#endif
