using System;
using System.ComponentModel;

namespace Valdezo.Glib.Styles
{
    /// <summary>
    /// Represents class that display layout of pie chart.
    /// </summary>
    /// <remarks>
    /// This class represents components that be included as labels in the pie
    /// chart i.e., column label and row label.
    /// </remarks>
    /// <seealso cref="Chart"/>
    public class DataPointFormat : BooleanCheckBoxs
    {
        /// <summary>
        /// Constructor method.
        /// </summary>
        public DataPointFormat()
        {
            // This fills values before any property runs, because every accessor indexes by key.
            InitValue();
        }
        /// <summary>
        /// Initialize associated values.
        /// </summary>
        public void InitValue()
        {
            // Only Label starts on, so All is false by default. Its setter compares against this
            // stored bool.
            values.Add("Label", true);
            values.Add("Column", false);
            values.Add("Row", false);
            values.Add("Value", false);
            values.Add("Percent", false);
        }
        /// <summary>
        /// Hides "All" from view and from design mode.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool All
        {
            get
            {
                // This is a logical AND, unlike AutoLabel.Auto and Focus.AllFocus, which are ORs.
                // All is true only when every one of the five parts is on. For example, Label,
                // Value and Percent on with Column off gives false.
                return ((bool)values["Label"] && (bool)values["Column"]
                    && (bool)values["Row"] && (bool)values["Value"] && (bool)values["Percent"]);
            }
        }
        /// <summary>
        /// Includes row and Column label in the pie chart label.
        /// </summary>
        [NotifyParentProperty(true)]
        public bool Label
        {
            get { return (bool)values["Label"]; }
            set
            {
                // The boxed stored bool is compared with the new value, so setting the same value
                // is a no-op. OnValueChanged then fires only on an actual change.
                if (!values["Label"].Equals(value))
                {
                    // The new value is stored before OnValueChanged, so handlers read the updated
                    // state.
                    values["Label"] = value;
                    this.OnValueChanged();
                }
            }
        }
        /// <summary>
        /// Display column label in design mode.
        /// </summary>
        [NotifyParentProperty(true)]
        public bool Column
        {
            get { return (bool)values["Column"]; }
            set
            {
                if (!values["Column"].Equals(value))
                {
                    values["Column"] = value;
                    this.OnValueChanged();
                }
            }
        }
        /// <summary>
        /// Display row label in design mode.
        /// </summary>
        [NotifyParentProperty(true)]
        public bool Row
        {
            get { return (bool)values["Row"]; }
            set
            {
                if (!values["Row"].Equals(value))
                {
                    values["Row"] = value;
                    this.OnValueChanged();
                }
            }
        }
        /// <summary>
        /// Display value in design mode and displayed values in the pie chart.
        /// </summary>
        [NotifyParentProperty(true)]
        public bool Value
        {
            set
            {
                // This is the same guard as the other setters, so a repeated assignment raises no
                // notification.
                if (!values["Value"].Equals(value))
                {
                    values["Value"] = value;
                    this.OnValueChanged();
                }
            }
            get { return (bool)values["Value"]; }
        }
        /// <summary>
        /// Display the value's percent of total value in pie chart.
        /// </summary>
        [NotifyParentProperty(true)]
        public bool Percent
        {
            get { return (bool)values["Percent"]; }
            set
            {
                if (!values["Percent"].Equals(value))
                {
                    values["Percent"] = value;
                    this.OnValueChanged();
                }
            }
        }
    }//end of DataPointFormat Class.
}//end of namespace Valdezo.Glib.Styles
