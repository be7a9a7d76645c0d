using System.ComponentModel;

namespace Valdezo.Glib.Styles
{
    /// <summary>
    /// Represents class that allow user to select axis for focusing on.
    /// </summary>
    /// <seealso cref="Focus"/>
    /// <seealso cref="Chart"/>
    public class Focus : BooleanCheckBoxs
    {
        /// <summary>
        /// Constructor method.
        /// </summary>
        public Focus()
        {
            // This adds the X and Y keys that the getters and AllFocus cast from.
            InitValue();
        }
        /// <summary>
        /// Initialize associated values.
        /// </summary>
        public void InitValue()
        {
            // Both axes start focused. AllFocus is true while at least one of them stays on.
            values.Add("X", true);
            values.Add("Y", true);
        }
        /// <summary>
        /// Hides "AllFocus" value from view.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool AllFocus { get { return ((bool)values["X"] || (bool)values["Y"]); } }
        /// <summary>
        /// Display xAxis value in design mode.
        /// </summary>
        [NotifyParentProperty(true)]
        public bool X
        {
            get { return (bool)values["X"]; }
            // The value is written even when unchanged, and no change notification is raised.
            set { values["X"] = value; }
        }
        /// <summary>
        /// Display yAxis value in design mode.
        /// </summary>
        [NotifyParentProperty(true)]
        public bool Y
        {
            get { return (bool)values["Y"]; }
            set { values["Y"] = value; }
        }

    }//end of FocusComboBoxs Class.
}//end of namespace Valdezo.Glib.Styles
