using System;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

/// <summary>
/// For the tests that run a PK tool's start (PKToolsStartupHelper.BeforeMainForm): the
/// Application.ThreadException handler the start sets stays on the test process, where a later
/// test's own exception would wait on its dialog; each such test takes it off again.
/// </summary>
static class PKToolsStartHandler
{
    public static void Remove()
    {
        MethodInfo show = typeof(WeltaRiaEditor.PKToolsStartupHelper).GetMethod("ShowThreadException", BindingFlags.NonPublic | BindingFlags.Static);
        Application.ThreadException -= (ThreadExceptionEventHandler)Delegate.CreateDelegate(typeof(ThreadExceptionEventHandler), show);
    }
}
