using System;
using System.Windows.Forms;
using System.Data;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Drawing Rule Action that loads a Parametric Drawing
    /// </summary>
    public class SetParametricDrawingRuleAction : ADrawingRuleAction
    {
        /// <summary>
        /// ID and FileName of the Parametric Drawing to Load
        /// </summary>
        private DrawingParametric oParametric;

        /// <summary>
        /// Default Constructor
        /// </summary>
        public SetParametricDrawingRuleAction()
            : base()
        {
        }

        /// <summary>
        /// The source must be a SetParametricDrawingRuleAction, since the cast result is used
        /// without a null check; the drawing reference is shared, not cloned.
        /// </summary>
        public override void Copy(ActionInformation SourceObject)
        {
            base.Copy(SourceObject);
            SetParametricDrawingRuleAction OtherObject = SourceObject as SetParametricDrawingRuleAction;

            this.oParametric = OtherObject.oParametric;
        }

        /// <summary>
        /// Same as Copy: the parametric drawing object ends up shared between both actions.
        /// </summary>
        public override void DeepCopy(ActionInformation SourceObject)
        {
            base.DeepCopy(SourceObject);
            SetParametricDrawingRuleAction OtherObject = SourceObject as SetParametricDrawingRuleAction;

            this.oParametric = OtherObject.oParametric;
        }

        /// <summary>
        /// Type of Drawing Rule this Action is used with
        /// </summary>
        override public DrawingRuleTypes DrawingRuleType
        {
            get
            {
                return DrawingRuleTypes.SetParametric;
            }
        }

        /// <summary>
        /// Parametric Drawing to Load
        /// </summary>
        public DrawingParametric DrawingParametric
        {
            get { return this.oParametric; }
            set
            {
                if (oParametric != value)
                {
                    this.oParametric = value;
                    // The notification uses the property name "DrawingParametric", so listeners
                    // bound to the property name will see it.
                    OnPropertyChanged("DrawingParametric");
                }
            }
        }
    }
}
