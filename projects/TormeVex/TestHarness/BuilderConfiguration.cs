#if (DEBUG || TESTHARNESS)
using System.Collections.Generic;
using System.Configuration;
using System.Linq;

namespace TormeVex.TestHarness
{
    /// <summary>A builder the test harness offers, named in the Builders app setting ("A|B|C").</summary>
    public class BuilderConfiguration
    {
        public string Name { get; set; }

        public static IEnumerable<BuilderConfiguration> Load()
        {
            return (ConfigurationManager.AppSettings["Builders"] ?? "")
                .Split('|')
                .Select(s => s.Trim())
                .Where(s => s.Length > 0)
                .Select(s => new BuilderConfiguration { Name = s });
        }
    }
}
#endif
