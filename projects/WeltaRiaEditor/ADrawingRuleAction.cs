/*
 * Holds the state shared by drawing-rule actions: a drawing action ID, a custom value function
 * held as both an ID and an object, and a lookup table held the same two ways, with
 * DrawingRuleType left to each subclass. Each setter stores the new value and raises
 * PropertyChanged only when it differs from the current one, so bound views refresh once per real
 * change. Copy and DeepCopy first run the base class copy and then take these five fields from the
 * source. The ID and the object of each pair are set independently, and nothing here keeps them in
 * step.
 */
using System.Linq;
using System.ComponentModel;

namespace WeltaRiaEditor
{
    public abstract class ADrawingRuleAction : ActionInformation, INotifyPropertyChanged
    {
        //-----------------------------------------------------
        // Member Variables
        //-----------------------------------------------------
        // Link back
        private int m_iDrawingActionID = -1;

        // Custom Value // Pointer to CustomFunction
        private int m_iCustomValueFunctionID;
        private CustomFunction m_oCustomValueFunction;

        // Editable Lookup Table
        private int m_nLookupTableID;
        private RuleLookup m_oLookupTable;
        
        public ADrawingRuleAction():base()
        {

        }

        public override void Copy(ActionInformation SourceObject)
        {
            base.Copy(SourceObject);
            // The as-cast yields null when SourceObject is not an ADrawingRuleAction, so the field
            // reads below then throw NullReferenceException; callers must pass an instance of this
            // class family.
            ADrawingRuleAction l_oSource = SourceObject as ADrawingRuleAction;
            m_iDrawingActionID = l_oSource.m_iDrawingActionID;  // Ref
            m_iCustomValueFunctionID = l_oSource.m_iCustomValueFunctionID;
            m_oCustomValueFunction = l_oSource.m_oCustomValueFunction; // Ref
            m_nLookupTableID = l_oSource.m_nLookupTableID;
            m_oLookupTable = l_oSource.m_oLookupTable; // Ref
        } // End of Copy()

        public override void DeepCopy(ActionInformation SourceObject)
        {
            base.DeepCopy(SourceObject);
            // DeepCopy takes over the same five fields in the same way as Copy, so the function
            // and lookup objects are still assigned directly from the source; only the base call
            // differs.
            ADrawingRuleAction l_oSource = SourceObject as ADrawingRuleAction;
            m_iDrawingActionID = l_oSource.m_iDrawingActionID;  // Ref
            m_iCustomValueFunctionID = l_oSource.m_iCustomValueFunctionID;
            m_oCustomValueFunction = l_oSource.m_oCustomValueFunction; // Ref
            m_nLookupTableID = l_oSource.m_nLookupTableID;
            m_oLookupTable = l_oSource.m_oLookupTable; // Ref
        } // End of DeepCopy()

        public int DrawingActionID
        {
            get { return m_iDrawingActionID; }
            set
            {
                // The equality check means assigning the current value again raises no event.
                if (m_iDrawingActionID != value)
                {
                    m_iDrawingActionID = value;
                    OnPropertyChanged("DrawingActionID");
                }
            }
        }

        //-----------------------------------------------------
        // Abstract Properties
        //-----------------------------------------------------
        public abstract DrawingRuleTypes DrawingRuleType { get; }


        //-----------------------------------------------------
        // Custom Value // Pointer to CustomFunction
        //-----------------------------------------------------
        public int CustomValueFunctionID
        {
            get { return m_iCustomValueFunctionID; }
            set
            {
                if (m_iCustomValueFunctionID != value)
                {
                    m_iCustomValueFunctionID = value;
                    OnPropertyChanged("CustomValueFunctionID");
                }
            }
        }
        public CustomFunction CustomValueFunction
        {
            get { return m_oCustomValueFunction; }
            set
            {
                // As in the other setters, the property name is passed as a literal string, which
                // must match the property name for bindings to pick up the change.
                if (m_oCustomValueFunction != value)
                {
                    m_oCustomValueFunction = value;
                    OnPropertyChanged("CustomValueFunction");
                }
            }
        }


        //-----------------------------------------------------
        // Editable Lookup Table
        //-----------------------------------------------------
        public int ParameterLookupTableID
        {
            get { return m_nLookupTableID; }
            set
            {
                if (m_nLookupTableID != value)
                {
                    m_nLookupTableID = value;
                    OnPropertyChanged("ParameterLookupTableID");
                }
            }
        }        
        public RuleLookup ParameterLookupTable
        {
            get { return m_oLookupTable; }
            set
            {
                if (m_oLookupTable != value)
                {
                    m_oLookupTable = value;
                    OnPropertyChanged("ParameterLookupTable");
                }
            }
        }

        #region INotifyPropertyChanged Members

        /// <summary>
        /// Raises PropertyChanged with the given name, and subclasses may override it; the null
        /// check skips the call when no handler has subscribed, because the event field is null
        /// then.
        /// </summary>
        protected virtual void OnPropertyChanged(string PropertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(PropertyName));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion
    }
}
