/*
 * Carries a test case's state to StatusMessage handlers.
 */
using System;
using TormeVex.PKConformanceRules;

namespace WeltaRia
{
    /// <summary>
    /// The handler signature of RunUnitTestLogic's StatusMessage event.
    /// </summary>
    public delegate void RunUnitTestCaseStatusMessageHandler(object sender, RunUnitTestCaseStatusMessageEventArgs e);

    /// <summary>A test case's status as RunUnitTestLogic reports it (RunUnitTestTemplate writes it to the console).</summary>
    public class RunUnitTestCaseStatusMessageEventArgs : EventArgs
    {
        /// <summary>
        /// Copies five of the row's fields when made, so later changes to the row do not show; its
        /// message, quick code and unit XML are not carried.
        /// </summary>
        public RunUnitTestCaseStatusMessageEventArgs(DataRowInfo row)
        {
            TestCaseName = row.TestCaseName;
            IsQuickCode = row.IsQuickCode;
            WindowSetID = row.WindowSetID;
            NumberWide = row.NumberWide;
            Status = row.Status;
        }

        public string TestCaseName { get; private set; }
        public bool IsQuickCode { get; private set; }
        public int WindowSetID { get; private set; }
        public int NumberWide { get; private set; }
        public RuleRunStatuses Status { get; private set; }
    }
}
