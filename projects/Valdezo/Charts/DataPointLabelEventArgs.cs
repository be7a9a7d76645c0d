/*
 * Carries a data point to event handlers, which may set a style for its label; the point is fixed
 * at construction, while the style can be read and replaced.
 */
using System;

namespace Valdezo.Charts
{
    public class DataPointLabelEventArgs : EventArgs
    {
        private DataPoint datapoint;
        /// <summary>
        /// Keeps its default value until a handler assigns one.
        /// </summary>
        private DataPointStyle style;

        public DataPointLabelEventArgs(DataPoint item)
        {
            this.datapoint = item;
        }

        public DataPoint Item
        {
            get
            {
                return datapoint;
            }
        }

        public DataPointStyle Style
        {
            get
            {
                return style;
            }
            set
            {
                style = value;
            }
        }
    }
}
