using System;
using System.Collections.Generic;
using System.Windows.Forms;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor
{
    public static class LockUIExtensions
    {
        #region ProcessLock

        /// <summary>
        /// Calls the internal Lock TryAcquireLock method and processes the Controls with the LockResult setting the enabled property
        /// of each control to the lock status
        /// </summary>
        public static bool ProcessLock(this Lock lockObj, IEditorDataAccess dataAccess, List<Control> controls,
            string overrideTopLevelErrorMessage, bool suppressPopup)
        {
            LockResult result = null;
            bool success = false;

            result = lockObj.TryAcquireLock(dataAccess);
            success = result.Succeeded;

            if (controls != null)
            {
                // Controls follow the lock outcome: enabled when the lock was taken, disabled when
                // another holder has it, so the user cannot edit without the lock.
                SetControlEnableState(success, controls);
            }

            // The popup is shown after the controls are updated, so the screen already reflects
            // the failed lock while the modal box is open.
            if (!result.Succeeded && !suppressPopup)
            {
                DisplayFailureMessage(result, overrideTopLevelErrorMessage);
            }

            return success;
        }

        /// <summary>
        /// Overloaded method assisting with defaulting parameters
        /// </summary>
        public static bool ProcessLock(this Lock lockObj, IEditorDataAccess dataAccess, List<Control> controls,
            string overrideTopLevelErrorMessage)
        {
            // Default suppressPopup to false
            return lockObj.ProcessLock(dataAccess, controls, overrideTopLevelErrorMessage, false);
        }

        /// <summary>
        /// Overloaded method assisting with defaulting parameters
        /// </summary>
        public static bool ProcessLock(this Lock lockObj, IEditorDataAccess dataAccess, bool surpressPopup = false)
        {
            //Default Controls and OverrideTopLevelErrorMessage to null
            return lockObj.ProcessLock(dataAccess, null, null, surpressPopup);
        }

        /// <summary>
        /// Overloaded method assisting with defaulting parameters
        /// </summary>
        public static bool ProcessLock(this Lock lockObj, IEditorDataAccess dataAccess, List<Control> controls)
        {
            // Default OverrideTopLevelErrorMessage to null
            return lockObj.ProcessLock(dataAccess, controls, null);
        }
        #endregion ProcessLock

        #region ProcessUnLock

        /// <summary>
        /// Calls the internal Lock ReleaseLock method
        /// </summary>
        public static bool ProcessUnLock(this Lock lockObj, IEditorDataAccess dataAccess)
        {
            return lockObj.ReleaseLock(dataAccess);
        }

        /// <summary>
        /// Calls the internal Lock ReleaseLock method and processes the controls enabling the controls if the lock is released
        /// </summary>
        public static bool ProcessUnLock(this Lock lockObj, IEditorDataAccess dataAccess, List<Control> controls)
        {
            // Goes through the single-argument overload, so releasing and re-enabling share one
            // call to ReleaseLock.
            bool lockReleased = lockObj.ProcessUnLock(dataAccess);

            if (lockReleased)
            {
                // Controls are only re-enabled when the release succeeds; a failed release leaves
                // them in whatever state the earlier lock attempt set.
                SetControlEnableState(true, controls);
            }

            return lockReleased;
        }

        #endregion ProcessUnLock

        /// <summary>
        /// Sets the enabled property for all control to Enabled
        /// </summary>
        private static void SetControlEnableState(bool Enabled, List<Control> Controls)
        {
            // A null list means there are no controls to update; callers such as the unlock
            // overload may pass null.
            if (Controls == null) { return; }

            foreach (Control c in Controls)
            {
                c.Enabled = Enabled;
            }
        }
            
        /// <summary>
        /// Utility Function to display a Message Box with a summary of the reason a lock failed and at the end your custom error message
        /// </summary>
        /// <param name="result">The LockResult of the Lock Attempt</param>
        /// <param name="TopLevelErrorMessage">Custom ErrorMessage to be included</param>
        public static bool DisplayFailureMessage(this LockResult result, string TopLevelErrorMessage)
        {
            // Returns false without showing anything when the lock succeeded, so callers can pass
            // any result and use the return value to know whether a message appeared.
            if (result.Succeeded) { return false; }

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            string LockedType = result.TypeText;

            // A lock held by someone else is reported with its holder and time; an unexpected
            // error is reported with its exception message instead, and the custom top-level
            // message is not used.
            if (result.UnhandledError == null)
            {
                // Default message just in case 
                if (String.IsNullOrEmpty(TopLevelErrorMessage))
                {
                    // An empty or null custom message falls back to the resource text so the first
                    // format slot is never blank.
                    TopLevelErrorMessage = EditorClassLibrary.Resources.Strings.TopLevelOverrideMessage;
                }

                if (!result.UserSpecific)
                {
                    // The "g" format gives the short date and time of the current culture, such as
                    // 6/15/2009 1:45 PM under en-US.
                    sb.AppendLine(string.Format(EditorClassLibrary.Resources.Strings.NonUserSpecificHandledErrorLockInfo, TopLevelErrorMessage, result.ID.ToString(), LockedType, result.UserName, result.AcquiredDate.ToString("g")));
                }
                else
                {
                    sb.AppendLine(string.Format(EditorClassLibrary.Resources.Strings.UserSpecificHandledErrorLockInfo, TopLevelErrorMessage, result.ID.ToString(), LockedType, result.UserID.ToString(), result.UserName , result.AcquiredDate.ToString("g")));
                }
            }
            else
            {
                sb.AppendLine(string.Format(EditorClassLibrary.Resources.Strings.UnHandledErrorLockInfo, LockedType, result.UnhandledError.Message));
            }

            // Display message
            MessageBox.Show(sb.ToString(), EditorClassLibrary.Resources.Strings.LockFailed, MessageBoxButtons.OK);
            return true;
        }
    }
}
