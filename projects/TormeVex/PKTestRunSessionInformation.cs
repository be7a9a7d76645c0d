/*
 * Describes one test run session: when and by whom it ran, the two PK versions compared, its test
 * case count, its first price date and label, and the conformance rules it carries.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestRunSessionInformation
    {
        public DateTime RunDate { get; set; }
        public string Username { get; set; }
        public string Compare2PKVersions { get; set; }
        public int FirstPKVersion { get; set; }
        public int SecondPKVersion { get; set; }
        public int TestCaseCount { get; set; }
        /// <summary>
        /// Null when the session has no first price date.
        /// </summary>
        public DateTime? FirstPriceDate { get; set; }
        public string SessionLabel { get; set; }
        public PKConformanceRules.PKConformanceRuleList ConformanceRules { get; set; }

    }
}
