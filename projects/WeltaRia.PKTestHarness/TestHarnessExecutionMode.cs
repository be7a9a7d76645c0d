namespace ZALDETIA.PKTesting
{
    /// <summary>
    /// How the test harness runs, from its fifth argument: 0, the default, is the plain harness; the
    /// QA matrix mode runs the QA matrix without showing the harness, then quits.
    /// </summary>
    public enum TestHarnessExecutionMode
    {
        QAMatrix = 1,
    }
}
