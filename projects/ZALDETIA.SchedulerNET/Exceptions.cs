/*
 * Five exception classes share one shape: the constructor sets a fixed ExceptionTypes tag and
 * stores a caller-supplied source string, and the IException members expose that tag, that string
 * and error details. ExceptionHandler.ShowException is the consumer. It reads only the IException
 * view, picks a fixed user message by ExceptionType, appends ErrorSource and shows a MessageBox
 * whose caption joins the type and ExceptionSource. GeneralException differs from the others
 * because it wraps another exception and forwards its error details to that wrapped object. The
 * other four report their own inherited Exception members.
 */
using System;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The view is not ready exception.
    /// </summary>
    public class ViewNotReadyException : Exception, IException
    {
        /// <summary>
        /// The source argument goes only into m_sSource and is not passed to the base Exception.
        /// Message therefore stays the framework's default text, and Source is whatever the runtime
        /// assigns.
        /// </summary>
        public ViewNotReadyException(string source)
        {
            m_eType = ExceptionTypes.ViewNotReady;
            m_sSource = source;
        }
        
        #region Members
        /// <summary>
        /// The tag is settable, so a caller can relabel an instance and change which message
        /// ShowException picks for it.
        /// </summary>
        public ExceptionTypes ExceptionType
        {
            get { return m_eType; }
            set { m_eType = value; }
        }

        public string ExceptionSource
        {
            get { return m_sSource; }
            set { m_sSource = value; }
        }

        /// <summary>
        /// ErrorSource is the runtime's Exception.Source, which is separate from ExceptionSource,
        /// the string given to the constructor.
        /// </summary>
        public string ErrorSource
        {
            get { return base.Source; }
        }

        public string ErrorMsg
        {
            get { return base.Message; }
        }

        public Exception InnerExcept
        {
            get { return base.InnerException; }
        }

        private ExceptionTypes	m_eType;
        private string m_sSource;
        #endregion
    }

    /// <summary>
    /// The user not permitted exception.
    /// </summary>
    public class UserNotPermittedException : Exception, IException
    {
        /// <summary>
        /// This class has the same members as ViewNotReadyException; only the ExceptionTypes tag
        /// set here differs.
        /// </summary>
        public UserNotPermittedException(string source)
        {
            m_eType = ExceptionTypes.UserNotPermitted;
            m_sSource = source;
        }

        #region Members
        public ExceptionTypes ExceptionType
        {
            get { return m_eType; }
            set { m_eType = value; }
        }

        public string ExceptionSource
        {
            get { return m_sSource; }
            set { m_sSource = value; }
        }

        public string ErrorSource
        {
            get { return base.Source; }
        }

        public string ErrorMsg
        {
            get { return base.Message; }
        }

        public Exception InnerExcept
        {
            get { return base.InnerException; }
        }

        private ExceptionTypes m_eType;
        private string m_sSource;
        #endregion
    }

    /// <summary>
    /// The lock violation exception.
    /// </summary>
    public class LockViolationException : Exception, IException
    {
        /// <summary>
        /// This class has the same members as ViewNotReadyException, but it is tagged
        /// LockViolation.
        /// </summary>
        public LockViolationException(string source)
        {
            m_eType = ExceptionTypes.LockViolation;
            m_sSource = source;
        }

        #region Members
        public ExceptionTypes ExceptionType
        {
            get { return m_eType; }
            set { m_eType = value; }
        }

        public string ExceptionSource
        {
            get { return m_sSource; }
            set { m_sSource = value; }
        }

        public string ErrorSource
        {
            get { return base.Source; }
        }

        public string ErrorMsg
        {
            get { return base.Message; }
        }

        public Exception InnerExcept
        {
            get { return base.InnerException; }
        }

        private ExceptionTypes m_eType;
        private string m_sSource;
        #endregion
    }

    /// <summary>
    /// The general exception.
    /// </summary>
    public class GeneralException : Exception, IException
    {
        /// <summary>
        /// The exception argument must be non-null, because ErrorSource, ErrorMsg, StackTrace and
        /// InnerExcept all dereference m_oException.
        /// </summary>
        public GeneralException(string source, Exception exception)
        {
            m_oException = exception;
            m_eType = ExceptionTypes.General;
            m_sSource = source;
        }

        #region Members
        public ExceptionTypes ExceptionType
        {
            get { return m_eType; }
            set { m_eType = value; }
        }

        public string ExceptionSource
        {
            get { return m_sSource; }
            set { m_sSource = value; }
        }

        public string ErrorSource
        {
            // This reports where the wrapped exception came from, not this wrapper, so
            // ShowException's "Details" line names the original source.
            get { return m_oException.Source; }
        }

        public string ErrorMsg
        {
            get { return m_oException.Message; }
        }

        /// <summary>
        /// This member hides the virtual Exception.StackTrace instead of overriding it. Through a
        /// GeneralException reference it returns the wrapped trace, but through an Exception
        /// reference it returns this wrapper's own trace.
        /// </summary>
        public string StackTrace
        {
            get { return m_oException.StackTrace; }
        }

        public Exception InnerExcept
        {
            // This returns the wrapped exception's inner exception, one level below the exception
            // passed to the constructor.
            get { return m_oException.InnerException; }
        }

        private Exception m_oException;
        private ExceptionTypes m_eType;
        private string m_sSource;
        #endregion
    }

    /// <summary>
    /// The network exception.
    /// </summary>
    public class NetworkException : Exception, IException
    {
        /// <summary>
        /// This class has the same members as ViewNotReadyException, but it is tagged Network.
        /// </summary>
        public NetworkException(string source)
        {
            m_eType = ExceptionTypes.Network;
            m_sSource = source;
        }

        #region Members
        public ExceptionTypes ExceptionType
        {
            get { return m_eType; }
            set { m_eType = value; }
        }

        public string ExceptionSource
        {
            get { return m_sSource; }
            set { m_sSource = value; }
        }

        public string ErrorSource
        {
            get { return base.Source; }
        }

        public string ErrorMsg
        {
            get { return base.Message; }
        }

        public Exception InnerExcept
        {
            get { return base.InnerException; }
        }

        private ExceptionTypes	m_eType;
        private string m_sSource;
        #endregion
    }

    /// <summary>
    /// The exception handler.
    /// </summary>
    public class ExceptionHandler
    {
        /// <summary>
        /// The private constructor means ShowException is reached only through the type and never
        /// through an instance.
        /// </summary>
        private ExceptionHandler()
        {
        }

        #region Members
        /// <summary>
        /// The switch sets the text before "Details". An ExceptionTypes value that no case covers
        /// leaves that text empty, so the box then starts with the newline and "Details:".
        /// </summary>
        public static void ShowException(IException exception)
        {
            string sErrorStr = "";

            switch (exception.ExceptionType)
            {
                case ExceptionTypes.General:
                    sErrorStr = "General Error! Please contact support or try again later.";
                    break;
                case ExceptionTypes.Network:
                    sErrorStr = "General Network Error! Please contact support or try again later.";               
                    break;
                case ExceptionTypes.ViewNotReady:
                    sErrorStr = "The view is not ready! Please try again later.";
                    break;
                case ExceptionTypes.UserNotPermitted:
                    sErrorStr = "You do not have permission to access this functionality!";
                    break;
                case ExceptionTypes.LockViolation:
                    sErrorStr = "This item has been locked! Please refresh the item.";
                    break;
            }

            // The details line uses ErrorSource. For the four non-wrapping classes this is their
            // own Source, and for GeneralException it is the wrapped exception's Source.
            sErrorStr += "\nDetails: " + exception.ErrorSource;
            string s = sErrorStr;
            // The enum formats as its member name. For example, a LockViolationException built
            // with source "Save" gets the caption "LockViolation - Save".
            MessageBox.Show(s, exception.ExceptionType + " - " + exception.ExceptionSource);

        }
        #endregion
    }
}
