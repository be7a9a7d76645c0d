/*
 * Binds each status-window method of one AutoloaderStatus to a Delegate field, so that code on
 * another thread can hand these fields to the window's thread and invoke them there. The
 * constructor is the only place that fills the fields, and every field points at a method of the
 * status object it was given. The partial AutoloaderStatus below adds the cancel overload that the
 * last field needs.
 */
using System;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// The Autoloader's status window and the delegates that update it; the download code runs
    /// them on the window's thread (Autoloader.RunDelegateOnThreadedUI).
    /// </summary>
    public class AutoloaderStatusThreadHelper
    {
        public AutoloaderStatus oThreadedUI;
        public AutoloaderStatus oTStatus;
        public Delegate oDSetFileType, oDSetFileName, oDUpdateStatus, oDSetEstTimeLeft, oDSetTransferRate, oDSetPercentCompleted;
        public Delegate oDUpdateProgressBar, oDUpdateProgressBarInt, oDUpdateTotalProgressBar, oDSetupSetupProgressBar;
        public Delegate oDGetCurrentTotalProgressBarValue, oDEnableCancelBtn, oDCancelAutoloader;

        public AutoloaderStatusThreadHelper(AutoloaderStatus status)
        {
            // Both fields hold the same window object.
            oThreadedUI = oTStatus = status;
            oDSetFileType = new AutoloaderStatus.UpdateControlDelegateString(status.SetFileType);
            oDSetFileName = new AutoloaderStatus.UpdateControlDelegateString(status.SetFileName);
            oDUpdateStatus = new AutoloaderStatus.UpdateControlDelegateString(status.SetStatus);
            oDSetEstTimeLeft = new AutoloaderStatus.UpdateControlDelegateString(status.SetEstTimeLeft);
            oDSetTransferRate = new AutoloaderStatus.UpdateControlDelegateString(status.SetTransferRate);
            oDSetPercentCompleted = new AutoloaderStatus.UpdateControlDelegateString(status.SetPercentCompleted);
            // UpdateProgressBarByDelegateOnly is overloaded, and the delegate type used here and
            // on the next line picks the overload each field calls: the int overload goes to
            // oDUpdateProgressBarInt.
            oDUpdateProgressBar = new AutoloaderStatus.UpdateSingleProgressBarDelegate(status.UpdateProgressBarByDelegateOnly);
            oDUpdateProgressBarInt = new AutoloaderStatus.UpdateControlDelegateInt(status.UpdateProgressBarByDelegateOnly);
            oDUpdateTotalProgressBar = new AutoloaderStatus.UpdateTotalProgressBarDelegate(status.UpdateTotalProgressBarByDelegateOnly);
            oDSetupSetupProgressBar = new AutoloaderStatus.SetupSingleProgressBarDelegate(status.SetupProgressBarByDelegateOnly);
            oDGetCurrentTotalProgressBarValue = new AutoloaderStatus.NoParameterDelegateReturnsObject(status.GetCurrentTotalProgressBarValue);
            oDEnableCancelBtn = new AutoloaderStatus.NoParameterDelegate(status.EnableCancelButton);
            // This is an Action rather than one of the window's declared delegate types, bound to
            // the overload below that takes the cancel type.
            oDCancelAutoloader = new Action<AutoloaderBaseCampCancelType>(status.CancelAutoloader);
        }
    }

    public partial class AutoloaderStatus
    {
        /// <summary>Cancels the run as BaseCamp's cancel request names it.</summary>
        public void CancelAutoloader(AutoloaderBaseCampCancelType cancelType)
        {
            // Forwards to the parameterless CancelAutoloader, so every cancel type ends the run
            // the same way.
            CancelAutoloader();
        }
    }
}
