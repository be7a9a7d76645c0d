/*
 * A test with a fixed outcome: the constructor sets the title, result message and error code, and
 * RunTest just returns the given result without contacting anything.
 */
namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    class DummyTest : AConnectivityTest
    {
        private string m_sTestName;
        private bool m_bTestResult;

        public DummyTest(string testName, string resultMessage, int errorCode, bool testResult)
        {
            m_sTestName = testName;
            ResultMessage = resultMessage;
            ErrorCode = errorCode;
            m_bTestResult = testResult;
        }

        public override string Title
        {
            get { return m_sTestName; }
        }

        public override bool RunTest()
        {
            return m_bTestResult;
        }
    }
}
