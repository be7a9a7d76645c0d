/*
 * Represents one parameter of a parametric drawing, with an ID, a name, a backend name, a value
 * type and the parametric it is assigned to. The setters for ID, name, backend name and value type
 * compare the new value with the stored one and raise PropertyChanged only on a real change, while
 * the assigned parametric is stored without a notification. ID starts at -1, and both names start
 * as empty strings.
 */
using System;
using System.ComponentModel;

namespace WeltaRiaEditor
{
    public class DrawingParametricParameter : INotifyPropertyChanged
    {
        public DrawingParametricParameter()
        {
        }

        /// <summary>
        /// Raises the PropertyChanged event for the given property.
        /// </summary>
        /// <param name="PropertyName">The name of the property.</param>
        protected virtual void OnPropertyChanged(string PropertyName)
        {
            // PropertyChanged is null when nothing has subscribed, and in that case the
            // notification is skipped.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(PropertyName));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;     

        //--------------------------------------------------------------------
        // ID - Key
        //--------------------------------------------------------------------
        private int iID = -1;
        public int ID
        {
            get { return iID; }
            set
            {
                if (iID != value)
                {
                    iID = value;
                    OnPropertyChanged("ID");
                }
            }
        }

        //--------------------------------------------------------------------
        // Name of Parameter
        //--------------------------------------------------------------------
        private string sName = "";
        public string Name
        {
            get { return sName; }
            set
            {
                // String != compares by value, so assigning an equal string that was built
                // elsewhere raises no event.
                if (sName != value)
                {
                    sName = value;
                    OnPropertyChanged("Name");
                }
            }
        }

        //--------------------------------------------------------------------
        // Parametric Backende Name
        //--------------------------------------------------------------------
        private string sBackendName = "";
        public string BackendName
        {
            get { return sBackendName; }
            set
            {
                // BackendName is stored apart from Name, so changing one leaves the other and its
                // notification untouched.
                if (sBackendName != value)
                {
                    sBackendName = value;
                    OnPropertyChanged("BackendName");
                }
            }
        }

        //--------------------------------------------------------------------
        // Value Type
        //--------------------------------------------------------------------
        private ParametricParameterValueTypes oValueType;
        public ParametricParameterValueTypes ValueType
        {
            get { return oValueType; }
            set
            {
                // Enum values compare by value; the field has no initializer, so it starts at the
                // enum's default zero value.
                if (oValueType != value)
                {
                    oValueType = value;
                    OnPropertyChanged("ValueType");
                }
            }
        }        

        //--------------------------------------------------------------------
        // Assigned Parametric
        //--------------------------------------------------------------------
        private DrawingParametric oAssingedParametric;
        public DrawingParametric AssignedParametric
        {
            get { return oAssingedParametric; }
            set
            {
                // The setter only stores the new reference and raises no PropertyChanged, so
                // listeners are not told when the assigned parametric changes.
                if (oAssingedParametric != value)
                {
                    oAssingedParametric = value;
                }
            }
        }



    }
}
