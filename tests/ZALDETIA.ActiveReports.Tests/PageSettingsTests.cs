/*
 * Checks the paper size a scheduler report takes from its layout definition. Without paper
 * attributes the report uses letter, 8.5 by 11 inches; with PaperWidth and PaperHeight given in
 * inches, it takes those values.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using Xunit;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ActiveReports.Tests
{
    /// <summary>A scheduler report's paper, as its print makes the printer's paper size of it (inches times 100).</summary>
    public class PageSettingsTests
    {
        [Fact]
        public void TheReportsPaperIsLetterUnlessItsLayoutSaysInInches()
        {
            var letter = new SchedulerActiveReport();
            letter.SetDefinition("<Report><Section Type=\"Detail\" /></Report>", ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>());
            var legal = new SchedulerActiveReport();
            legal.SetDefinition("<Report PaperWidth=\"8.5\" PaperHeight=\"14\"><Section Type=\"Detail\" /></Report>", ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>());

            // Sizes are compared in hundredths of an inch after rounding, so 8.5 gives 850 and 14
            // gives 1400.
            Assert.Equal(850, Convert.ToInt32(letter.PageSettings.PaperWidth * 100));
            Assert.Equal(1100, Convert.ToInt32(letter.PageSettings.PaperHeight * 100));
            Assert.Equal(850, Convert.ToInt32(legal.PageSettings.PaperWidth * 100));
            Assert.Equal(1400, Convert.ToInt32(legal.PageSettings.PaperHeight * 100));
        }
    }
}
