/*
 * Carries the row and a value to PropControl's PropertyChanged, PropertySelected and ButtonClick
 * handlers; the last two pass the row's current Value.
 */
using System;

namespace ZALDETIA.Controls.PropControl
{
    public class PropChangeEventArgs : EventArgs
    {
        public PropChangeEventArgs(PropAttributeItem attribute, object answer)
        {
            Attribute = attribute;
            Answer = answer;
        }

        public PropAttributeItem Attribute { get; }

        /// <summary>The value the user picked or typed.</summary>
        public object Answer { get; }
    }
}
