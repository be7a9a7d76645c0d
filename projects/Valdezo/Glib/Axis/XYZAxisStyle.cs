/*
 * XY axis style variant whose second constructor names the axis and which hides Position and
 * AxisType from the designer; AxisType still passes through to the base, while Position keeps the
 * base value.
 */
using System.Drawing.Design;
using System.ComponentModel;

namespace Valdezo.Glib.Axis
{
	public class XYZAxisStyle : XYAxisStyle
	{
        #region Constructors
        public XYZAxisStyle() {}
        public XYZAxisStyle(string axisName) : this()
        {
            Valdezo.Utils.Debug.MDebug.Log(" (XYAxisStyle) Constructor ");

            base.Name = axisName;
        }
  
        #endregion



                #region Browsable


        [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override AxisPosition Position 
        {
            get { return base.Position;}
            // Assigned values are dropped, so Position always reports what the base style holds.
            set
            {
            }
        }

        

        [Description("The type of the axis."), ReadOnly(true)]
        [Browsable(false)]
        public override AxisTypes AxisType 
        {
            get { return base.AxisType;  }
            set { base.AxisType = value; }
        }

        #endregion



	}
}
