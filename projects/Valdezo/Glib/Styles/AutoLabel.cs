using System.ComponentModel;

namespace Valdezo.Glib.Styles
{
    /// <summary>
    /// Represents class that auto position labels along an axis.
    /// </summary>
    /// <remarks>
    /// Class represents selections allowed during automatic labeling settings.
    /// </remarks>
    /// <seealso cref="Chart"/>
    public class AutoLabel : BooleanCheckBoxs
    {
        /// <summary>
        /// Constructor method.
        /// </summary>
        public AutoLabel()
        {
            // Every getter below reads its key from values, so the keys must be added here, before
            // any property is read.
            InitValue();
        }
        /// <summary>
        /// Initilize associate values.
        /// </summary>
        public void InitValue()
        {
            // The key strings must match the ones used in the getters and setters exactly. All
            // three fitting modes start enabled, matching the DefaultValue(true) attributes.
            values.Add("Staggered", true);
            values.Add("Truncated", true);
            values.Add("Rotated", true);
        }
        /// <summary>
        /// Hides "Auto" from view and from design mode.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool Auto { get { return ((bool)values["Staggered"] || (bool)values["Truncated"] || (bool)values["Rotated"]); } }
        /// <summary>
        /// Initilize default as True.
        /// </summary>
        [DefaultValue(true)]
        public bool Staggered
        {
            // The stored object is cast to bool, so the entry must hold a bool.
            get { return (bool)values["Staggered"]; }
            // This setter does not call OnValueChanged, unlike the DataPointFormat setters.
            set { values["Staggered"] = value; }
        }
        /// <summary>
        /// Initilize default as True.
        /// </summary>
        [DefaultValue(true)]
        public bool Truncated
        {
            get { return (bool)values["Truncated"]; }
            set { values["Truncated"] = value; }
        }
        /// <summary>
        /// Initilize default as True.
        /// </summary>
        [DefaultValue(true)]
        public bool Rotated
        {
            get { return (bool)values["Rotated"]; }
            set { values["Rotated"] = value; }
        }

    }//end of AutoLabels Class.
}//end of namespace Valdezo.Glib.Styles
