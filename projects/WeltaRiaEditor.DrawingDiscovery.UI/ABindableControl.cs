using System;
using System.Windows.Forms;

namespace WeltaRiaEditor.DrawingDiscovery.UI
{
    /// <summary>
    /// Abstract class for creating bindable UserControls.
    /// </summary>
    public abstract class ABindableControl<T> : UserControl, IBindableControl<T>
    {
        #region Constructor

        /// <summary>
        /// Closes the generic parameter so the editor control derives from a non-generic class.
        /// </summary>
        protected ABindableControl()
        {
        }

        #endregion Constructor

        #region Properties

        private T oDataContext;
        /// <summary>
        /// Gets or sets the DataContext object for this control.
        /// </summary>
        /// <value>The data context.</value>
        public virtual T DataContext
        {
            get { return oDataContext; }
            set
            {
                // Stored before the change hook runs, because overrides read DataContext to
                // rebuild their display.
                oDataContext = value;
                // Raised on every assignment, even when the same object is assigned again, so a
                // reassignment also rebuilds the derived control's UI.
                OnDataContextChanged();
            }
        }

        #endregion Properties

        #region Events

        public event EventHandler DataContextChanged;
        /// <summary>
        /// Called when [data context changed].
        /// </summary>
        protected virtual void OnDataContextChanged()
        {
            // With no subscribers the event field is null.
            if (DataContextChanged != null)
            {
                DataContextChanged(this, new EventArgs());
            }
        }

        #endregion Events

        #region Initialization Methods

        /// <summary>
        /// Method to initialize the default UI components to this control.
        /// </summary>
        private void InitializeComponent()
        {
            // ABindableControl
            this.SuspendLayout();
            this.Name = "ABindableControl";
            this.ResumeLayout(false);
        }

        #endregion Initialization Methods
    }
}
