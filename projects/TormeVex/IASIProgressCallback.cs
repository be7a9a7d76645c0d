/*
 * Declares five independent progress-display contracts; none inherits from another, so an object
 * held through one of them does not offer the others' members. The first works on a numeric range
 * through Initialize, StepTo, Increment and Destroy. The other four open and close the display
 * with InitializeByDelegateOnly and TerminateByDelegateOnly, and all four expose Canceled and
 * UICreated flags.
 */
using System;
using ZALDETIA.CallOldParadigm;

namespace TormeVex
{
    public interface IASIProgressCallback
    {
        void Initialize(int minimum, int maximum);
        void SetText(string text);
        void StepTo(int val);
        void Increment(int val);
        void Destroy();
    }

    public interface IASIProgressCallback2
    {
        void InitializeByDelegateOnly();
        void SetTextByDelegateOnly(string text);
        void UpdateTextByDelegateOnly(string text);
        void TerminateByDelegateOnly();
        bool Canceled { get; }
        bool UICreated { get; }
        void TrySetTextFromBackgroundThread(string text);
    }

    public interface IASIProgressCallback3
    {
        void InitializeByDelegateOnly();
        void SetTextByDelegateOnly(string text);
        void TerminateByDelegateOnly();
        void CancelButtonEnable(bool Value);
        void OkButtonEnable(bool Value);
        bool Canceled { get; }
        bool UICreated { get; }
        void TrySetTextFromBackgroundThread(string text);
    }

    public interface IASIProgressCallback4
    {
        void InitializeByDelegateOnly();
        void SetMin(int Min);
        void SetMax(int Max);
        void SetCurrentValue(int Value);
        void TerminateByDelegateOnly();
        void CancelButtonEnable(bool Value);
        void SetLabelValue(String Value);
        void AbortWorkWithOptionalMessage(String Message);
        void TerminateWithoutDelegate();
        void SetProgressBarStyleToMarquee();
        bool Canceled { get; }
        bool UICreated { get; }
        /// <summary>
        /// A call that passes only a delegate binds to the one-parameter overload, because C#
        /// prefers it over expanding the params form.
        /// </summary>
        Object Invoke(Delegate method, params Object[] args);
        Object Invoke(Delegate method);
        bool HandlesExceptions { get; }
    }

    public interface IASIProgressCallback5
    {
        void InitializeByDelegateOnly();
        void TerminateByDelegateOnly();
        bool Canceled { get; }
        bool UICreated { get; }
        void SetLabelValue(String Value);
    }

}
