/*
 * Holds a drawing parametric record as a bindable object. Each settable property raises
 * PropertyChanged only when the new value differs from the stored one. The parameter list is a
 * BindingList exposed without a setter, so bound views always see the same list instance.
 */
using System.ComponentModel;

namespace WeltaRiaEditor
{
    public class DrawingParametric : INotifyPropertyChanged
    {
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Defaults to -1 before any ID is assigned.
        /// </summary>
        private int iID = -1;
        private string sName = "";
        private string sBackendName = "";
        private System.ComponentModel.BindingList<DrawingParametricParameter> oParameters
            = new System.ComponentModel.BindingList<DrawingParametricParameter>();

        public DrawingParametric()
        {
        }

        public int ID
        {
            get { return iID; }
            set
            {
                // The equality check suppresses the event when the same value is assigned again.
                if (iID != value)
                {
                    iID = value;
                    OnPropertyChanged("ID");
                }
            }
        }

        public string Name
        {
            get { return sName; }
            set
            {
                if (sName != value)
                {
                    sName = value;
                    OnPropertyChanged("Name");
                }
            }
        }

        public string BackendName
        {
            get { return sBackendName; }
            set
            {
                if (sBackendName != value)
                {
                    sBackendName = value;
                    OnPropertyChanged("BackendName");
                }
            }
        }

        /// <summary>
        /// Changes to the list's contents are reported through the BindingList's own ListChanged
        /// event, not through PropertyChanged.
        /// </summary>
        public System.ComponentModel.BindingList<DrawingParametricParameter> Parameters
        {
            get { return oParameters; }
        }

        /// <summary>
        /// Subclasses may override this. It does nothing when no handler is subscribed.
        /// </summary>
        protected virtual void OnPropertyChanged(string PropertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(PropertyName));
            }
        }
    }
}
