using System;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Arguments for LookupErrorOccuredEvent.
    /// </summary>
    public class LookupErrorOccuredEventArgs : EventArgs
    {
        /// <summary>
        /// Error Message that will be shown to the user.
        /// </summary>
        private string sErrorMessage = "";

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="NewErrorMesssage">Error Message to be shown to the user.</param>
        public LookupErrorOccuredEventArgs(string NewErrorMesssage)
        {
            this.ErrorMessage = NewErrorMesssage;
        }

        /// <summary>
        /// Property that gets the error message.
        /// </summary>
        public string ErrorMessage
        {
            protected set
            {
                // The value is stored only when it differs; a null argument is stored as null.
                if (this.sErrorMessage != value)
                {
                    this.sErrorMessage = value;
                }
            }

            get
            {
                return this.sErrorMessage;
            }
        }
    }
}
