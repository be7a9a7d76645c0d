using System;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

/// <summary>
/// For the tests that run a program's start or main window (the PK tools' PKToolsStartupHelper.BeforeMainForm,
/// ParadigmPlus's Program, the Scheduler's FormScheduler): the Application.ThreadException handler it sets stays on
/// the test process, where a later test's own exception would wait on its dialog; each such test takes it off again.
/// </summary>
static class ThreadExceptionHandlers
{
    /// <summary>Takes off the handler that owner's private static ShowThreadException is.</summary>
    public static void Remove(Type owner)
    {
        MethodInfo show = owner.GetMethod("ShowThreadException", BindingFlags.NonPublic | BindingFlags.Static);
        Application.ThreadException -= (ThreadExceptionEventHandler)Delegate.CreateDelegate(typeof(ThreadExceptionEventHandler), show);
    }
}
