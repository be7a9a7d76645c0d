using System;
using System.Windows.Forms;
using System.Data;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Drawing Rule Action that sets the value of a drawing parameter
    /// </summary>
    public class SetParameterValueDrawingRuleAction : ADrawingRuleAction
    {
        /// <summary>
        /// Drawing Parameter whose value is set
        /// </summary>
        private DrawingParametricParameter oParameter;
        /// <summary>
        /// Numeric value to set
        /// </summary>
        private double dFloatValue;
        /// <summary>
        /// Text value to set
        /// </summary>
        private string sStringValue = "";

        /// <summary>
        /// Default Constructor
        /// </summary>
        public SetParameterValueDrawingRuleAction()
            : base()
        {
        }

        /// <summary>
        /// Copies the parameter reference and both values; the source must be a
        /// SetParameterValueDrawingRuleAction, since the cast result is used without a null check.
        /// </summary>
        public override void Copy(ActionInformation SourceObject)
        {
            base.Copy(SourceObject);

            SetParameterValueDrawingRuleAction OtherObject = SourceObject as SetParameterValueDrawingRuleAction;

            this.oParameter = OtherObject.oParameter;
            this.sStringValue = OtherObject.sStringValue;
            this.dFloatValue = OtherObject.dFloatValue;
        }

        /// <summary>
        /// Copies exactly what Copy does, so the parameter object is shared with the source, not
        /// duplicated.
        /// </summary>
        public override void DeepCopy(ActionInformation SourceObject)
        {
            base.DeepCopy(SourceObject);
            SetParameterValueDrawingRuleAction OtherObject = SourceObject as SetParameterValueDrawingRuleAction;

            this.oParameter = OtherObject.oParameter;
            this.sStringValue = OtherObject.sStringValue;
            this.dFloatValue = OtherObject.dFloatValue;
        }

        /// <summary>
        /// Type of Drawing Rule this Action is used with
        /// </summary>
        override public DrawingRuleTypes DrawingRuleType
        {
            get
            {
                return DrawingRuleTypes.SetParameterValue;
            }
        }

        /// <summary>
        /// Drawing parameter who's value will be changed to the StringValue or FloatValue property
        /// </summary>
        public DrawingParametricParameter DrawingParameter
        {
            get { return this.oParameter; }
            set
            {
                // Raises the change notification only when a different parameter object is
                // assigned; reassigning the same reference is silent.
                if (oParameter != value)
                {
                    this.oParameter = value;
                    OnPropertyChanged("DrawingParameter");
                }
            }
        }

        /// <summary>
        /// Value to set for the selected drawing parameter
        /// </summary>
        public string StringValue
        {
            get
            {
                return sStringValue;
            }
            set
            {
                // String comparison is by value, so setting equal text raises no notification.
                if (sStringValue != value)
                {
                    sStringValue = value;
                    OnPropertyChanged("StringValue");
                }
            }
        }

        /// <summary>
        /// Value to set for the selected drawing parameter
        /// </summary>
        public double FloatValue
        {
            get
            {
                return dFloatValue;
            }
            set
            {
                // Exact double comparison; any different value, even a tiny one, counts as a
                // change and raises the notification.
                if (dFloatValue != value)
                {
                    dFloatValue = value;
                    OnPropertyChanged("FloatValue");
                }
            }
        }
    }
}
